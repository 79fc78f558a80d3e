<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A solution in a folder of its own with old-style projects, and the stand-in host run on it.
''' </summary>
Public Class SampleSolution
    ''' <summary>
    ''' Each instance gets its own folder under the temp path, named from a new GUID, so the tests
    ''' never share files.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "sln-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly File As String

    ''' <summary>
    ''' Writes only demo.sln, which lists each name as name\name plus .vcproj unless the name
    ''' already has an extension: "app" gives app\app.vcproj and "done.intp" gives
    ''' done.intp\done.intp. The project files come from AddProject.
    ''' </summary>
    Public Sub New(ByVal ParamArray projects() As String)
        Directory.CreateDirectory(Folder)
        File = Path.Combine(Folder, "demo.sln")
        Dim text As String = "Microsoft Visual Studio Solution File, Format Version 8.00" & vbCrLf
        For Each name As String In projects
            ' The project-type GUID is the same for every entry; each entry gets a new uppercase
            ' GUID in braces.
            text &= "Project(""{8BC9CEB8-8B4A-11D0-8D11-00A0C91BC942}"") = """ & name & """, """ & name & "\" & name & _
                If(name.Contains("."), "", ".vcproj") & """, ""{" & Guid.NewGuid().ToString().ToUpper() & "}""" & vbCrLf & "EndProject" & vbCrLf
        Next
        System.IO.File.WriteAllText(File, text & "Global" & vbCrLf & "EndGlobal" & vbCrLf)
    End Sub

    ''' <summary>Writes an old-style project: Debug and Release, each with its compiler and linker.</summary>
    Public Sub AddProject(ByVal name As String, ByVal guid As String, ByVal depends As String, _
                          Optional ByVal version As String = "21076.20052", Optional ByVal options As String = "/X")
        Directory.CreateDirectory(Path.Combine(Folder, name))
        Dim config As String = ""
        ' Both configurations get identical tools and are named without a platform; the tests then
        ' expect the conversion to rename them Debug|Win32 and Release|Win32.
        For Each cfg As String In New String() {"Debug", "Release"}
            ' version goes on the linker tool. With the default value the project is converted;
            ' ProjectsThatArentOldStyleAreLeftAlone passes 8.0 to get a project that is refused.
            config &= "<Configuration Name=""" & cfg & """><Tool Name=""VCCLCompilerTool"" BufferSecurityCheck=""TRUE""/>" & _
                "<Tool Name=""VCLinkerTool"" Version=""" & version & """ AdditionalDependencies=""" & depends & _
                """ AdditionalOptions=""" & options & """/></Configuration>"
        Next
        ' An empty guid leaves the ProjectGUID attribute out altogether, so the conversion has to
        ' make one.
        System.IO.File.WriteAllText(ProjectFile(name), "<VisualStudioProject Name=""" & name & """" & _
            If(guid = "", "", " ProjectGUID=""" & guid & """") & "><Configurations>" & config & "</Configurations><Files/></VisualStudioProject>")
    End Sub

    Public Function ProjectFile(ByVal name As String) As String
        ' Uses the same name\name.vcproj layout as the solution entries, so it only fits names
        ' without an extension.
        Return Path.Combine(Folder, name, name & ".vcproj")
    End Function

    Public Function Read(ByVal name As String) As String
        Return System.IO.File.ReadAllText(name)
    End Function

    ''' <summary>Runs the stand-in host with these arguments after the solution; gives what it printed.</summary>
    Public Function Run(ByVal ParamArray args() As String) As String
        ' Console.Out is process-wide, which is why the assembly turns off parallel test runs. The
        ' previous writer is put back in Finally, even when the host throws or the assert fails.
        Dim before As TextWriter = Console.Out
        Dim printed As New StringWriter()
        Console.SetOut(printed)
        Try
            Dim all As New List(Of String)(args)
            ' The solution path always goes first, so callers pass only the options and the
            ' command.
            all.Insert(0, File)
            ' A nonzero exit code fails the calling test. The assert sits inside Try, so
            ' Console.Out is still restored.
            Assert.Equal(0, VsHost.DevEnv.Main(all.ToArray()))
        Finally
            Console.SetOut(before)
        End Try
        Return printed.ToString()
    End Function
End Class
