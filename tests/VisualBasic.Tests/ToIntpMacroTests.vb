''' <summary>
''' 003's macros, run by the stand-in macro host on solutions made for each test.
''' </summary>
Public Class ToIntpMacroTests
    ''' <summary>
    ''' The macros are passed to the host as the file path of the assembly that holds
    ''' ToIntp._ApplicationObjects.
    ''' </summary>
    Private ReadOnly macros As String = GetType(ToIntp._ApplicationObjects).Assembly.Location
    ''' <summary>
    ''' Fixed GUID for app so it can be matched in app.intp; lib is written without one.
    ''' </summary>
    Private Const Guid1 As String = "{11111111-2222-3333-4444-555555555555}"

    <Fact>
    Public Sub ToIntpConvertsEveryProject()
        Dim sln As New SampleSolution("app", "lib")
        sln.AddProject("app", Guid1, "rt.lib ecpp.lib ciff3m.lib")
        ' Options are kept per project: app's default /X gains /SAFESEH:NO and becomes "/X
        ' /SAFESEH:NO", while lib keeps "/SAFESEH:NO" alone.
        sln.AddProject("lib", "", "ecppe.lib", options:="/SAFESEH:NO")
        ' The macro name follows the assembly path directly, with no --command as in the add-in
        ' runs.
        Dim printed As String = sln.Run("--command-window", "--macro", macros, "ToIntp")

        Assert.Contains("Conversion of app completed", printed)
        Assert.DoesNotContain("[General]", printed)
        Assert.Contains("Reopening the solution", printed)
        Dim app As String = sln.Read(sln.ProjectFile("app"))
        Assert.Contains("Name=""Debug|Win32""", app)
        Assert.Contains("Name=""Release|Win32""", app)
        ' rt.lib is left as is, while ecpp.lib and ciff3m.lib are renamed. Without an e-suffixed
        ' library, app gets ExceptionHandling 0.
        Assert.Contains("AdditionalDependencies=""rt.lib ecpp7.lib ciff3m8.lib""", app)
        Assert.Contains("AdditionalOptions=""/X /SAFESEH:NO""", app)
        Assert.Contains("ExceptionHandling=""0""", app)
        Assert.Contains("""NestedProjectID"" = """ & Guid1 & """", sln.Read(Path.Combine(sln.Folder, "app", "app.intp")))

        Dim library As String = sln.Read(sln.ProjectFile("lib"))
        Assert.Contains("ExceptionHandling=""1""", library)
        Assert.Contains("AdditionalOptions=""/SAFESEH:NO""", library)
        ' The GUID the conversion wrote into lib.vcproj is taken from the regex group and must be
        ' the one named in lib.intp.
        Dim made As String = System.Text.RegularExpressions.Regex.Match(library, "ProjectGUID=""(\{[0-9a-f-]{36}\})""").Groups(1).Value
        Assert.Contains(made, sln.Read(Path.Combine(sln.Folder, "lib", "lib.intp")))

        Dim solution As String = sln.Read(sln.File)
        Assert.Contains("""app\app.intp""", solution)
        Assert.Contains("""lib\lib.intp""", solution)
        ' Once every project is converted, no .vcproj entry may remain in the solution file.
        Assert.DoesNotContain(".vcproj", solution)
    End Sub

    <Fact>
    Public Sub ToIntpSelectedConvertsOnlyTheOneSelectedProject()
        Dim sln As New SampleSolution("app", "lib")
        sln.AddProject("app", Guid1, "ecpp7e.lib")
        sln.AddProject("lib", "", "ecpp7")
        ' Only lib is selected, so app's solution entry stays and no app.intp is made.
        sln.Run("--select", "lib", "--macro", macros, "ToIntpSelected")
        Assert.Contains("""app\app.vcproj""", sln.Read(sln.File))
        Assert.Contains("""lib\lib.intp""", sln.Read(sln.File))
        Assert.False(File.Exists(Path.Combine(sln.Folder, "app", "app.intp")))

        ' The snapshot is taken after the first conversion, so the refused two-project selection
        ' can be shown to change nothing.
        Dim before As String = sln.Read(sln.File)
        Assert.Contains("Exactly one project should be selected", sln.Run("--select", "app,lib", "--macro", macros, "ToIntpSelected"))
        Assert.Equal(before, sln.Read(sln.File))
    End Sub

    <Fact>
    Public Sub ProjectsThatArentOldStyleAreLeftAlone()
        ' Each entry is skipped for a different reason: old has linker version 8.0, done.intp
        ' already has the .intp extension, and web.csproj has an extension that isn't handled.
        ' Only old gets a project file.
        Dim sln As New SampleSolution("old", "done.intp", "web.csproj")
        sln.AddProject("old", Guid1, "", version:="8.0")
        Dim before As String = sln.Read(sln.File)
        Dim printed As String = sln.Run("--macro", macros, "ToIntp")
        Assert.Contains("old does not look like an (old style) INtime project", printed)
        Assert.Contains("done.intp is already an .intp project, no action required", printed)
        Assert.Contains("web.csproj is not recognized, ignored", printed)
        ' With nothing converted, the solution is not closed and reopened, and the files stay
        ' exactly as they were.
        Assert.DoesNotContain("Closing the solution", printed)
        Assert.Equal(before, sln.Read(sln.File))
        Assert.DoesNotContain("Debug|Win32", sln.Read(sln.ProjectFile("old")))

        ' Main is called directly with "-" where the solution path would be, since Run would
        ' prepend its own solution. Console.Out is therefore swapped by hand, and the command must
        ' still exit with 0 after reporting that no solution is open.
        Dim none As New StringWriter(), stdout As TextWriter = Console.Out
        Console.SetOut(none)
        Try
            Assert.Equal(0, VsHost.DevEnv.Main(New String() {"-", "--macro", macros, "ToIntpSelected"}))
        Finally
            Console.SetOut(stdout)
        End Try
        Assert.Contains("No open solution", none.ToString())
    End Sub
End Class
