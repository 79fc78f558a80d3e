' Converts Visual C++ projects whose linker tool reports one particular version string into
' ".intp" projects. ToIntpSolution walks every project in the open solution, and ToIntpSelected
' takes the single selected one; both hand each project to ConvertProject. ConvertProject checks
' the project, renames its configurations and lets ConvertDebug or ConvertRelease rewrite the
' compiler and linker settings of each one. It then saves the project, writes a matching .intp
' text file beside it and swaps the project for that file in the solution. When at least one
' project was converted, the caller closes and reopens the solution so the change is loaded.
Imports EnvDTE
Imports Microsoft.VisualStudio.VCProjectEngine
Public Class ToIntp
    ''' <summary>
    ''' Project file suffix. ConvertProject uses it both to match project names and to work out the
    ''' .intp file name from its length.
    ''' </summary>
    Public Shared gVCProj As String = ".vcproj"

    ''' <summary>
    ''' Turns off buffer checks, RTTI, incremental linking, delay-loaded DLLs and the manifest. C++
    ''' exceptions are switched back on only when the ecpp library name in the dependencies is
    ''' followed by "E".
    ''' </summary>
    Public Shared Sub ConvertDebug(ByVal cfg As VCConfiguration)
        Dim i As Integer
        Dim extdeps As String
        Dim compiler As VCCLCompilerTool
        Dim linker As VCLinkerTool
        compiler = cfg.Tools.Item("VCCLCompilerTool")
        'Debug|Win32
        compiler.BufferSecurityCheck = False
        compiler.ExceptionHandling = cppExceptionHandling.cppExceptionHandlingNo
        compiler.RuntimeTypeInfo = False
        linker = cfg.Tools.Item("VCLinkerTool")
        linker.LinkIncremental = linkIncrementalType.linkIncrementalNo
        linker.DelayLoadDLLs = "$(NOINHERIT)"
        linker.GenerateManifest = False
        extdeps = linker.AdditionalDependencies
        If extdeps Is Nothing Then
            extdeps = ""
        End If
        ' Mid is 1-based like InStr, so Mid(extdeps, i + 5, 1) is the character right after the
        ' matched "ecpp7", or "" when the name ends the string. The search runs on the lowercased
        ' copy, but the original string is read.
        i = InStr(extdeps.ToLower, "ecpp7")
        If i > 0 Then
            If UCase(Mid(extdeps, i + 5, 1)) = "E" Then
                compiler.ExceptionHandling = cppExceptionHandling.cppExceptionHandlingYes
            End If
        Else
            ' Only the first match is rewritten. For example, "ecppe.lib x.lib" matches at 1 and
            ' enables exceptions, then becomes "ecpp7" & "e.lib x.lib" = "ecpp7e.lib x.lib".
            i = InStr(extdeps.ToLower, "ecpp")
            If i > 0 Then
                If UCase(Mid(extdeps, i + 4, 1)) = "E" Then
                    compiler.ExceptionHandling = cppExceptionHandling.cppExceptionHandlingYes
                End If
                extdeps = Left(extdeps, i - 1) & "ecpp7" & Mid(extdeps, i + 4)
                linker.AdditionalDependencies = extdeps
            End If
        End If
        ' Searches extdeps, which already holds any ecpp rewrite, so both edits end up in the
        ' saved value. Adding 10 skips exactly the matched 10-character name.
        i = InStr(extdeps.ToLower, "ciff3m.lib")
        If i > 0 Then
            extdeps = Left(extdeps, i - 1) & "ciff3m8.lib" & Mid(extdeps, i + 10)
            linker.AdditionalDependencies = extdeps
        End If
        ' Unlike the dependency searches, this match is case-sensitive, so a lowercase
        ' "/safeseh:no" would be appended again.
        i = InStr(linker.AdditionalOptions, "/SAFESEH:NO")
        If i = 0 Then
            linker.AdditionalOptions += " /SAFESEH:NO"
        End If
    End Sub

    ''' <summary>
    ''' Same steps as ConvertDebug, applied to release configurations.
    ''' </summary>
    Public Shared Sub ConvertRelease(ByVal cfg As VCConfiguration)
        Dim i As Integer
        Dim extdeps As String
        Dim compiler As VCCLCompilerTool
        Dim linker As VCLinkerTool
        compiler = cfg.Tools.Item("VCCLCompilerTool")
        'Release|Win32
        compiler.BufferSecurityCheck = False
        compiler.ExceptionHandling = cppExceptionHandling.cppExceptionHandlingNo
        compiler.RuntimeTypeInfo = False
        linker = cfg.Tools.Item("VCLinkerTool")
        linker.LinkIncremental = linkIncrementalType.linkIncrementalNo
        linker.DelayLoadDLLs = "$(NOINHERIT)"
        linker.GenerateManifest = False
        extdeps = linker.AdditionalDependencies
        If extdeps Is Nothing Then
            extdeps = ""
        End If
        i = InStr(extdeps.ToLower, "ecpp7")
        If i > 0 Then
            If UCase(Mid(extdeps, i + 5, 1)) = "E" Then
                compiler.ExceptionHandling = cppExceptionHandling.cppExceptionHandlingYes
            End If
        Else
            i = InStr(extdeps.ToLower, "ecpp")
            If i > 0 Then
                If UCase(Mid(extdeps, i + 4, 1)) = "E" Then
                    compiler.ExceptionHandling = cppExceptionHandling.cppExceptionHandlingYes
                End If
                extdeps = Left(extdeps, i - 1) & "ecpp7" & Mid(extdeps, i + 4)
                linker.AdditionalDependencies = extdeps
            End If
        End If
        i = InStr(extdeps.ToLower, "ciff3m.lib")
        If i > 0 Then
            extdeps = Left(extdeps, i - 1) & "ciff3m8.lib" & Mid(extdeps, i + 10)
            linker.AdditionalDependencies = extdeps
        End If
        i = InStr(linker.AdditionalOptions, "/SAFESEH:NO")
        If i = 0 Then
            linker.AdditionalOptions += " /SAFESEH:NO"
        End If
    End Sub

    ''' <summary>
    ''' Returns 1 once a project has been converted and 0 when it was skipped, so callers can sum
    ''' the results to count conversions.
    ''' </summary>
    Public Shared Function ConvertProject(ByVal sol As EnvDTE.Solution, ByVal proj As EnvDTE.Project) As Integer
        Dim projname, projguid As String
        Dim verstr As String
        Dim projobj As VCProject
        Dim cfg As VCConfiguration
        Dim linker As VCLinkerTool
        ConvertProject = 0
        If String.Compare(Right(proj.UniqueName, 5), ".intp", True) = 0 Then
            Connect.MsgWin(proj.Name & " is already an .intp project, no action required")
            Exit Function
        End If
        If String.Compare(Right(proj.UniqueName, gVCProj.Length), gVCProj, True) = 0 Then
            projname = Left(proj.FullName, proj.FullName.Length - (gVCProj.Length - 1))
        Else
            Connect.MsgWin(proj.Name & " is not recognized, ignored")
            Exit Function
        End If
        projobj = proj.Object
        ' Only the first configuration is inspected to decide whether the project qualifies.
        cfg = projobj.Configurations.Item(1)
        linker = cfg.Tools.Item("VCLinkerTool")
        If linker Is Nothing Then
            Connect.MsgWin(proj.Name & " does not look like an (old style) INtime project")
            Exit Function
        End If
        verstr = linker.Version
        ' Any other linker version stops the conversion before anything has been modified.
        If verstr <> "21076.20052" Then
            Connect.MsgWin(proj.Name & " does not look like an (old style) INtime project")
            Exit Function
        End If
        Connect.MsgWin("Converting " & proj.Name)
        ' Bare "debug" or "release" names get a "|Win32" platform first. Dispatch then works by
        ' substring, with "debug" tested first, and configurations containing neither word are
        ' left as they are.
        For Each cfg In projobj.Configurations
            If cfg.ConfigurationName.ToLower = "debug" Then
                cfg.ConfigurationName = "Debug|Win32"
            End If
            If cfg.ConfigurationName.ToLower = "release" Then
                cfg.ConfigurationName = "Release|Win32"
            End If
            If InStr(cfg.ConfigurationName.ToLower, "debug") > 0 Then
                ConvertDebug(cfg)
            ElseIf InStr(cfg.ConfigurationName.ToLower, "release") > 0 Then
                ConvertRelease(cfg)
            End If
        Next
        ' now write the .intp project file
        Dim intpfile As String
        intpfile = projname & "intp"
        ' File number 1 is hard-coded, and Output mode overwrites any existing .intp file.
        FileOpen(1, intpfile, OpenMode.Output)
        PrintLine(1, """General""")
        PrintLine(1, "{")
        PrintLine(1, """ProjFileMajorVersion"" = ""8""")
        PrintLine(1, """ProjFileMinorVersion"" = ""0""")
        If projobj.ProjectGUID = "" Then
            projguid = "{" & Guid.NewGuid.ToString() & "}"
        Else
            projguid = projobj.ProjectGUID
        End If
        PrintLine(1, """NestedProjectID"" = """ & projguid & """")
        PrintLine(1, "}")
        PrintLine(1, """Configurations""")
        PrintLine(1, "{")
        ' Debug|win32
        PrintLine(1, "    ""Debug|win32""")
        PrintLine(1, "    {")
        PrintLine(1, "    ""Args"" = """"")
        PrintLine(1, "    ""DbgAttach"" = ""0""")
        PrintLine(1, "    ""DbgCmd"" = """"")
        PrintLine(1, "    ""Dseg"" = ""0""")
        PrintLine(1, "    ""Node"" = ""Local""")
        PrintLine(1, "    ""Odir"" = ""32""")
        PrintLine(1, "    }")
        ' Release|win32
        PrintLine(1, "    ""Release|win32""")
        PrintLine(1, "    {")
        PrintLine(1, "    ""Args"" = """"")
        PrintLine(1, "    ""DbgAttach"" = ""0""")
        PrintLine(1, "    ""DbgCmd"" = """"")
        PrintLine(1, "    ""Dseg"" = ""0""")
        PrintLine(1, "    ""Node"" = ""Local""")
        PrintLine(1, "    ""Odir"" = ""32""")
        PrintLine(1, "    }")
        'all first level configurations
        PrintLine(1, "}")
        ' Files
        PrintLine(1, """Files""")
        PrintLine(1, "{")
        ' The file list holds just the .vcproj itself, by name only, so it must stay in the same
        ' folder as the .intp.
        PrintLine(1, "    """ & System.IO.Path.GetFileName(proj.FullName) & """")
        PrintLine(1, "    {")
        PrintLine(1, "    ""ProjRelPath"" = ""T""")
        PrintLine(1, "    }")
        PrintLine(1, "}")
        ' Startup services
        PrintLine(1, """ProjStartupServices""")
        PrintLine(1, "{")
        PrintLine(1, "}")
        'Solution globals
        PrintLine(1, """Globals""")
        PrintLine(1, "{")
        PrintLine(1, "}")
        FileClose(1)
        ' Set the new project GUID
        projobj.ProjectGUID = projguid
        projobj.OwnerKey = "{D987F051-CB2C-4081-A03B-E8D10A4A0B36}"
        ' Saved now: the changes of a project removed from the solution would be lost.
        projobj.Save()
        Connect.MsgWin("Updating solution file " & sol.FullName)
        Dim projNameSav As String
        projNameSav = proj.Name
        ' The name is saved before the removal because proj is no longer usable afterwards. If
        ' AddFromFile fails, only its message is shown and the project still counts as converted.
        sol.Remove(proj)
        Try
            sol.AddFromFile(intpfile, False)
        Catch e As Exception
            Connect.MsgWin("Exception while adding .intp: " & e.Message)
        End Try
        Connect.MsgWin("Conversion of " & projNameSav & " completed")
        ConvertProject = 1
    End Function

    ''' <summary>
    ''' Converts every project in the open solution. When at least one changed, the solution is
    ''' closed and reopened.
    ''' </summary>
    Public Shared Sub ToIntpSolution()
        Dim proj As EnvDTE.Project
        Dim sol As EnvDTE.Solution = Connect._DTE.Solution
        Dim solFilename As String = sol.FullName
        ' FullName is empty when no solution is open.
        If solFilename = "" Then
            Connect.MsgWin("No open solution")
            Exit Sub
        End If
        Dim changed As Integer
        changed = 0
        Connect.MsgWin("")
        ' A conversion removes and adds projects, so the loop walks a copy of the collection.
        For Each proj In sol.Projects.Cast(Of EnvDTE.Project)().ToList()
            changed += ConvertProject(sol, proj)
        Next

        If changed > 0 Then
            Connect.MsgWin("Closing the solution")
            Connect._DTE.ExecuteCommand("File.CloseSolution", "")
            Connect.MsgWin("Reopening the solution")
            ' Quotes keep a path that contains spaces as a single command argument.
            solFilename = """" & solFilename & """"
            Connect._DTE.ExecuteCommand("File.OpenProject", solFilename)
        End If
        Connect.MsgWin("Done")
    End Sub
    ''' <summary>
    ''' Same flow as ToIntpSolution, but limited to the one project selected in Solution Explorer.
    ''' </summary>
    Public Shared Sub ToIntpSelected()
        Dim proj As EnvDTE.Project
        Dim sol As EnvDTE.Solution = Connect._DTE.Solution
        Dim solFilename As String = sol.FullName
        If solFilename = "" Then
            Connect.MsgWin("No open solution")
            Exit Sub
        End If
        Dim changed As Integer
        changed = 0
        Connect.MsgWin("")
        Dim vProjs As System.Array
        vProjs = Connect._DTE.ActiveSolutionProjects
        ' Zero selected projects or a multiple selection both stop here before anything is
        ' changed.
        If vProjs.Length <> 1 Then
            Connect.MsgWin("Exactly one project should be selected")
            Exit Sub
        End If
        proj = vProjs.GetValue(0)
        changed += ConvertProject(sol, proj)
        If changed > 0 Then
            Connect.MsgWin("Closing the solution")
            Connect._DTE.ExecuteCommand("File.CloseSolution", "")
            Connect.MsgWin("Reopening the solution")
            solFilename = """" & solFilename & """"
            Connect._DTE.ExecuteCommand("File.OpenProject", solFilename)
        End If
        Connect.MsgWin("Done")

    End Sub

End Class
