''' <summary>
''' 001's add-in, loaded by the stand-in host from its .AddIn file, its commands run by name.
''' </summary>
Public Class INtimeAddinTests
    ''' <summary>
    ''' The .AddIn file is looked up in the test run's base directory, next to the test assembly.
    ''' </summary>
    Private ReadOnly addIn As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "INtimeAddin.AddIn")
    ''' <summary>
    ''' Fixed GUID given to app so it can be found again as NestedProjectID in app.intp; a project
    ''' written with an empty GUID gets a new one from the conversion, which is checked only by its
    ''' pattern.
    ''' </summary>
    Private Const Guid1 As String = "{11111111-2222-3333-4444-555555555555}"

    Private Function Command(ByVal name As String) As String
        ' Commands are addressed by their full name, e.g. Command("ToIntpSolution") gives
        ' "INtimeAddin.Connect.ToIntpSolution".
        Return "INtimeAddin.Connect." & name
    End Function

    <Fact>
    Public Sub ToIntpSolutionConvertsEveryProject()
        ' done.intp is listed in the solution but no project is written for it; the run must
        ' report it as already converted and go on.
        Dim sln As New SampleSolution("app", "library", "done.intp")
        ' The asserts below expect ecppe.lib to become ecpp7e.lib and ciff3m.lib to become
        ' ciff3m8.lib. Across these tests, a project with the e-suffixed library ends with
        ' ExceptionHandling 1 and one without it ends with 0.
        sln.AddProject("app", Guid1, "ecppe.lib ciff3m.lib")
        sln.AddProject("library", "", "ecpp")
        Dim printed As String = sln.Run("--command-window", "--addin", addIn, "--command", Command("ToIntpSolution"))
        Assert.Contains("done.intp is already an .intp project, no action required", printed)
        Assert.Contains("Reopening the solution", printed)

        Dim app As String = sln.Read(sln.ProjectFile("app"))
        Assert.Contains("AdditionalDependencies=""ecpp7e.lib ciff3m8.lib""", app)
        Assert.Contains("ExceptionHandling=""1""", app)
        Assert.Contains("Name=""Release|Win32""", app)
        Dim intp As String = sln.Read(Path.Combine(sln.Folder, "app", "app.intp"))
        Assert.Contains("""NestedProjectID"" = """ & Guid1 & """", intp)
        Assert.Contains("""Debug|win32""", intp)
        Assert.Contains("""Release|win32""", intp)
        Assert.Contains("""app.vcproj""", intp)

        Dim library As String = sln.Read(sln.ProjectFile("library"))
        Assert.Contains("ExceptionHandling=""0""", library)
        Assert.Contains("AdditionalDependencies=""ecpp7""", library)
        ' library was written without a GUID, so the conversion must have created one; only its
        ' lowercase, braced, 36-character form is checked.
        Assert.Matches("ProjectGUID=""\{[0-9a-f-]{36}\}""", library)
        Assert.Contains("""library\library.intp""", sln.Read(sln.File))
    End Sub

    <Fact>
    Public Sub ToIntpSelectedConvertsTheOneSelectedProjectOnly()
        Dim sln As New SampleSolution("app", "library")
        sln.AddProject("app", Guid1, "ecpp7e.lib")
        sln.AddProject("library", "", "")
        ' Selecting two projects must be refused with a message and must leave the solution file
        ' untouched, which shows as no .intp entry in it.
        Assert.Contains("Exactly one project should be selected", _
            sln.Run("--select", "app,library", "--addin", addIn, "--command", Command("ToIntpSelected")))
        Assert.DoesNotContain(".intp", sln.Read(sln.File))

        ' With only app selected, app is converted and library keeps its .vcproj entry.
        sln.Run("--select", "app", "--addin", addIn, "--command", Command("ToIntpSelected"))
        Assert.Contains("ExceptionHandling=""1""", sln.Read(sln.ProjectFile("app")))
        Assert.Contains("""app\app.intp""", sln.Read(sln.File))
        Assert.Contains("""library\library.vcproj""", sln.Read(sln.File))
    End Sub
End Class
