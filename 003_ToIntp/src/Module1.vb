Imports EnvDTE
Imports System
Imports System.Data
Imports System.Diagnostics
Imports System.Windows.Forms
Imports Microsoft.VisualStudio.VCProjectEngine


Public Module Module1

''' <summary>
''' Writes one line to the command window if it is active, otherwise to the output window's
''' "General" pane, creating that pane if it does not exist.
''' </summary>
Sub MsgWin(ByVal msg As String)
    Dim CommandWindow As EnvDTE.CommandWindow
    Dim sw As EnvDTE.Window
    Dim ow As EnvDTE.Window
    Dim owin As EnvDTE.OutputWindow
    Dim panefound As Boolean
    Dim i As Integer
    Dim panel As EnvDTE.OutputWindowPane

    ow = _ApplicationObjects.DTE.Windows.Item("{34E76E81-EE4A-11D0-AE2E-00A0C90FFFC3}")
    sw = _ApplicationObjects.DTE.Windows.Item("{28836128-FC2C-11D2-A433-00C04F72D18A}")
    owin = ow.Object
    commandwindow = sw.Object

    'find general pane or add new one
    panefound = False
    ' When the command window is active, the message goes there and the output pane is left alone.
    If _ApplicationObjects.DTE.ActiveWindow Is sw Then
        commandwindow.OutputString(msg & Chr(13) & Chr(10))
        Exit Sub
    Else
        ' After Exit For, i still holds the index of the found pane. If no pane is found the loop
        ' ends with i past Count, so panefound is needed to tell the two cases apart.
        For i = 1 To owin.OutputWindowPanes.Count
            If owin.OutputWindowPanes.Item(i).Name = "General" Then
                panefound = True
                Exit For
            End If
        Next
        If panefound = True Then
            panel = owin.OutputWindowPanes.Item(i)
        Else
            panel = owin.OutputWindowPanes.Add("General")
        End If
    End If
    ow.Visible = True
    panel.Activate()
    panel.OutputString(msg & Chr(13) & Chr(10))
End Sub

'conversion util for debug release configs
Sub ConvertDebug(ByVal cfg As Microsoft.VisualStudio.VCProjectEngine.VCConfiguration)
    Dim stpos As Integer
    Dim depend As String
    Dim linker As VCLinkerTool
    Dim compiler As VCCLCompilerTool

    compiler = CType(cfg.Tools.Item("VCCLCompilerTool"), VCCLCompilerTool)

	'turn off buffer security checks
    compiler.BufferSecurityCheck = False
	'check attribute settings for exception handling
	'NO means exceptions are disabled - property value disableExceptions 0
	'SYNC means sync exception handling is enabled - property value synchronous 1
	compiler.ExceptionHandling = cppExceptionHandling.cppExceptionHandlingNo
	'runtime type info is not supported
	compiler.RuntimeTypeInfo = False

	'look at libs on additional dependencies line
	'look for ecppe and, if necessary, replace it with ecpp7
	'look for ciff3m.lib and, if necessary, replace it with ciff3m8.lib
    linker = CType(cfg.Tools.Item("VCLinkerTool"), VCLinkerTool)
	linker.LinkIncremental = linkIncrementalType.linkIncrementalNo
	linker.DelayLoadDLLs = "$(NOINHERIT)"
	linker.GenerateManifest = False
	depend = linker.AdditionalDependencies
    ' The check for "ecpp7" comes first so that an already converted name is left alone and not
    ' rewritten to "ecpp77".
    stpos = InStr(depend.ToLower(), "ecpp7")
    If stpos > 0 Then
        ' Mid is one-based like InStr, so Mid(depend, stpos + 5, 1) is the character right after
        ' "ecpp7", or "" at the end. A name like "ecpp7e" overrides the No setting made above.
        If UCase(Mid(depend, stpos + 5, 1)) = "E" Then compiler.ExceptionHandling = cppExceptionHandling.cppExceptionHandlingYes
    Else
        stpos = InStr(depend.ToLower(), "ecpp")
        If stpos > 0 Then
            If UCase(Mid(depend, stpos + 4, 1)) = "E" Then compiler.ExceptionHandling = cppExceptionHandling.cppExceptionHandlingYes
            ' For example, "ecppe.lib" gives stpos 1 and becomes "ecpp7" + Mid(depend, 5) =
            ' "ecpp7e.lib". Only the first match is replaced, and the new text is lower case.
            depend = Left(depend, stpos - 1) + "ecpp7" + Mid(depend, stpos + 4)
            linker.AdditionalDependencies = depend
        End If
    End If
    stpos = InStr(depend.ToLower(), "ciff3m.lib")
    If stpos > 0 Then
        ' "ciff3m.lib" is 10 characters long. For example, "a.lib ciff3m.lib" gives stpos 7 and
        ' becomes "a.lib " + "ciff3m8.lib" + "". Only the first match is replaced.
        depend = Left(depend, stpos - 1) + "ciff3m8.lib" + Mid(depend, stpos + 10)
        linker.AdditionalDependencies = depend
    End If

	'look on the linker line for /SAFESEH:NO, if necessary
	'add it to AdditionalOptions
    stpos = InStr(linker.AdditionalOptions, "/SAFESEH:NO")
    ' The search is case-sensitive, so a lowercase "/safeseh:no" does not count and the option is
    ' appended again.
    If stpos = 0 Then
        linker.AdditionalOptions = linker.AdditionalOptions + " /SAFESEH:NO"
    End If

End Sub

'conversion util for debug release configs
Sub ConvertRelease(ByVal cfg As Microsoft.VisualStudio.VCProjectEngine.VCConfiguration)
    Dim stpos As Integer
    Dim depend As String
    Dim linker As VCLinkerTool
    Dim compiler As VCCLCompilerTool

    compiler = CType(cfg.Tools.Item("VCCLCompilerTool"), VCCLCompilerTool)

	'turn off buffer security checks
    compiler.BufferSecurityCheck = False
	'check attribute settings for exception handling
	'NO means exceptions are disabled - property value disableExceptions 0
	'SYNC means sync exception handling is enabled - property value synchronous 1
	compiler.ExceptionHandling = cppExceptionHandling.cppExceptionHandlingNo
	'runtime type info is not supported
	compiler.RuntimeTypeInfo = False

	'look at libs on additional dependencies line
	'look for ecppe and, if necessary, replace it with ecpp7
	'look for ciff3m.lib and, if necessary, replace it with ciff3m8.lib
    linker = CType(cfg.Tools.Item("VCLinkerTool"), VCLinkerTool)
	linker.LinkIncremental = linkIncrementalType.linkIncrementalNo
	linker.DelayLoadDLLs = "$(NOINHERIT)"
	linker.GenerateManifest = False
	depend = linker.AdditionalDependencies
    stpos = InStr(depend.ToLower(), "ecpp7")
    If stpos > 0 Then
        If UCase(Mid(depend, stpos + 5, 1)) = "E" Then compiler.ExceptionHandling = cppExceptionHandling.cppExceptionHandlingYes
    Else
        stpos = InStr(depend.ToLower(), "ecpp")
        If stpos > 0 Then
            ' The same steps as ConvertDebug. Change both routines together.
            If UCase(Mid(depend, stpos + 4, 1)) = "E" Then compiler.ExceptionHandling = cppExceptionHandling.cppExceptionHandlingYes
            depend = Left(depend, stpos - 1) + "ecpp7" + Mid(depend, stpos + 4)
            linker.AdditionalDependencies = depend
        End If
    End If
    stpos = InStr(depend.ToLower(), "ciff3m.lib")
    If stpos > 0 Then
        depend = Left(depend, stpos - 1) + "ciff3m8.lib" + Mid(depend, stpos + 10)
        linker.AdditionalDependencies = depend
    End If

	'look on the linker line for /SAFESEH:NO, if necessary
	'add it to AdditionalOptions
    stpos = InStr(linker.AdditionalOptions, "/SAFESEH:NO")
    If stpos = 0 Then
        linker.AdditionalOptions = linker.AdditionalOptions + " /SAFESEH:NO"
    End If

End Sub

''' <summary>
''' Converts one project in place and swaps the new wrapper into the solution in place of the
''' original project.
''' </summary>
Function ConvertProject(ByVal sol As Solution, ByVal proj As Project) As Integer
    Dim cfg As Microsoft.VisualStudio.VCProjectEngine.VCConfiguration

    Dim linker As VCLinkerTool
    Dim filename As String
    Dim intpfile As String
    Dim vcproj As VCProject
    Dim myguid As String

    ' Returns 0 for every skipped project and 1 only after a full conversion. The callers add
    ' these up to decide whether to reopen the solution.
    ConvertProject = 0

	'must be an old style INtime project (vcproj) - can't be an intp project already
    If String.Compare(Right(proj.UniqueName, 5), ".intp", True) = 0 Then
        MsgWin(proj.Name + " is already an .intp project, no action required")
        Exit Function
    End If

    If String.Compare(Right(proj.UniqueName, 7), ".vcproj", True) <> 0 Then
        MsgWin(proj.Name + " is not recognized, ignored")
        Exit Function
    End If

    vcproj = CType(proj.Object, VCProject)
    ' Only the first configuration's linker is examined to decide whether the project qualifies.
    cfg = CType(vcproj.Configurations.Item(1), VCConfiguration)
    linker = CType(cfg.Tools.Item("VCLinkerTool"), VCLinkerTool)

	'inspect to see if it looks like a VS2003-style INtime project
    If linker Is Nothing Then
        MsgWin(proj.Name + " does not look like an (old style) INtime project")
        Exit Function

    ElseIf linker.Version <> "21076.20052" Then
        MsgWin(proj.Name + " does not look like an (old style) INtime project")
        Exit Function
    End If

    MsgWin("Converting " + proj.Name)

	'go through config names - convert debug to debug|Win32 and convert release to Release|Win32
	'converts all debug configs into a VS2005 compatible format
    For Each cfg In vcproj.Configurations
        If cfg.ConfigurationName.ToLower = "debug" Then cfg.ConfigurationName = "Debug|Win32"
        If cfg.ConfigurationName.ToLower = "release" Then cfg.ConfigurationName = "Release|Win32"
        ' Names renamed above still match here. "debug" is tested first, so a name containing both
        ' words gets the debug conversion. Names with neither word are left untouched.
        If InStr(cfg.ConfigurationName.ToLower, "debug") > 0 Then
            ConvertDebug(cfg)
        ElseIf InStr(cfg.ConfigurationName.ToLower, "release") > 0 Then
            ConvertRelease(cfg)
        End If
    Next

	'create the skeleton .intp file that points to the .vcproj file

    filename = vcproj.ProjectFile
    ' Removes the 6 characters "vcproj" and keeps the dot, so "app.vcproj" becomes "app.intp".
    intpfile = Left(filename, filename.Length - 6) + "intp"

    MsgWin("Creating .intp file named " + intpfile)
    ' File number 1 is fixed. OpenMode.Output replaces any existing file of the same name.
    FileOpen(1, intpfile, OpenMode.Output)
    PrintLine(1, Chr(34) + "General" + Chr(34))
    PrintLine(1, "{")
    PrintLine(1, Chr(34) + "ProjFileMajorVersion" + Chr(34) + " = " + Chr(34) + "8" + Chr(34))
    PrintLine(1, Chr(34) + "ProjFileMinorVersion" + Chr(34) + " = " + Chr(34) + "0" + Chr(34))

    'reuse old guid if present
    If vcproj.ProjectGUID = "" Then
        ' Guid.ToString gives no braces, so they are added to match the form of an existing
        ' ProjectGUID.
        myguid = "{" + Guid.NewGuid.ToString + "}"
    Else
        myguid = vcproj.ProjectGUID
    End If

    PrintLine(1, Chr(34) + "NestedProjectID" + Chr(34) + " = " + Chr(34) + myguid + Chr(34))

    PrintLine(1, "}")
    PrintLine(1, Chr(34) + "Configurations" + Chr(34))
    PrintLine(1, "{")
    PrintLine(1, "    " + Chr(34) + "Debug|INtime" + Chr(34))
    PrintLine(1, "    {")
    PrintLine(1, "    " + Chr(34) + "Args" + Chr(34) + " = " + Chr(34) + Chr(34))
    PrintLine(1, "    " + Chr(34) + "Dseg" + Chr(34) + " = " + Chr(34) + "0" + Chr(34))
    PrintLine(1, "    " + Chr(34) + "Node" + Chr(34) + " = " + Chr(34) + "Local" + Chr(34))
    PrintLine(1, "    " + Chr(34) + "Odir" + Chr(34) + " = " + Chr(34) + "0" + Chr(34))
    PrintLine(1, "    " + Chr(34) + "Pmin" + Chr(34) + " = " + Chr(34) + "0" + Chr(34))
    PrintLine(1, "    " + Chr(34) + "Vseg" + Chr(34) + " = " + Chr(34) + "0" + Chr(34))
    PrintLine(1, "    }")
    PrintLine(1, "    " + Chr(34) + "Release|INtime" + Chr(34))
    PrintLine(1, "    {")
    PrintLine(1, "    " + Chr(34) + "Args" + Chr(34) + " = " + Chr(34) + Chr(34))
    PrintLine(1, "    " + Chr(34) + "Dseg" + Chr(34) + " = " + Chr(34) + "0" + Chr(34))
    PrintLine(1, "    " + Chr(34) + "Node" + Chr(34) + " = " + Chr(34) + "Local" + Chr(34))
    PrintLine(1, "    " + Chr(34) + "Odir" + Chr(34) + " = " + Chr(34) + "0" + Chr(34))
    PrintLine(1, "    " + Chr(34) + "Pmin" + Chr(34) + " = " + Chr(34) + "0" + Chr(34))
    PrintLine(1, "    " + Chr(34) + "Vseg" + Chr(34) + " = " + Chr(34) + "0" + Chr(34))
    PrintLine(1, "    }")
    PrintLine(1, "}")
    PrintLine(1, Chr(34) + "Files" + Chr(34))
    PrintLine(1, "{")
    PrintLine(1, "    " + Chr(34) + System.IO.Path.GetFileName(filename) + Chr(34))
    PrintLine(1, "    {")
    PrintLine(1, "    " + Chr(34) + "ProjRelPath" + Chr(34) + " = " + Chr(34) + "T" + Chr(34))
    PrintLine(1, "    }")
    PrintLine(1, "}")
    PrintLine(1, Chr(34) + "ProjStartupServices" + Chr(34))
    PrintLine(1, "{")
    PrintLine(1, "}")
    PrintLine(1, Chr(34) + "Globals" + Chr(34))
    PrintLine(1, "{")
    PrintLine(1, "}")
    FileClose(1)

	'force the GUID of the .vcproj to be the same as that in the .intp file
    vcproj.ProjectGUID = myguid
    vcproj.OwnerKey = Chr(123) + Chr(68) + Chr(57) + Chr(56) + Chr(55) + Chr(70) + Chr(48) + Chr(53) + Chr(49) + Chr(45) + Chr(67) + Chr(66) + Chr(50) + Chr(67) + Chr(45) + Chr(52) + Chr(48) + Chr(56) + Chr(49) + Chr(45) + Chr(65) + Chr(48) + Chr(51) + Chr(66) + Chr(45) + Chr(69) + Chr(56) + Chr(68) + Chr(49) + Chr(48) + Chr(65) + Chr(52) + Chr(65) + Chr(48) + Chr(66) + Chr(51) + Chr(54) + Chr(125)


    'save the changes, which a project removed from the solution would lose
    vcproj.Save()

    MsgWin("Updating solution file " + sol.FullName)
    ' The name is read before the project is removed, after which it can no longer be read.
    Dim projName As String = proj.Name
    sol.Remove(proj)
    sol.AddFromFile(intpfile, False)

    MsgWin("Conversion of " + projName + " completed")
    ConvertProject = 1

End Function

''' <summary>
''' Converts every project in the open solution.
''' </summary>
Sub ToIntp()
    Dim sol As Solution
    Dim solname As String
    Dim proj As Project
    Dim convert_count As Integer

    sol = _ApplicationObjects.DTE.Solution
    solname = sol.FullName
    If solname = "" Then
        MsgWin("No open solution")
        Exit Sub
    End If

	'go through each project in the solution file, converting any which need it
    convert_count = 0
    ' Writes an empty line to separate this run's messages from earlier output.
    MsgWin("")
    ' A conversion removes and adds projects, so the loop walks a copy of the collection.
    For Each proj In sol.Projects.Cast(Of Project)().ToList()
        convert_count = convert_count + ConvertProject(sol, proj)
    Next


	'save and close
    If convert_count > 0 Then
        MsgWin("Closing the solution")
        ' The solution is closed and reopened only when at least one project changed.
        _ApplicationObjects.DTE.ExecuteCommand("File.CloseSolution", "")
        MsgWin("Reopening the solution")
        ' solname was read before the solution closed. The quotes keep a path with spaces as one
        ' argument.
        solname = Chr(34) + solname + Chr(34)
        _ApplicationObjects.DTE.ExecuteCommand("File.OpenProject", solname)
    End If
    MsgWin("Done")
End Sub

''' <summary>
''' Converts only the single selected project.
''' </summary>
Sub ToIntpSelected()
    Dim sol As Solution
    Dim solname As String
    Dim proj As Project
    Dim selected As Array
    Dim convert_count As Integer

    sol = _ApplicationObjects.DTE.Solution
    solname = sol.FullName
    If solname = "" Then
        MsgWin("No open solution")
        Exit Sub
    End If

    convert_count = 0
    MsgWin("")
    selected = _ApplicationObjects.DTE.ActiveSolutionProjects
    ' Both zero selected projects and several selected projects are refused.
    If selected.Length <> 1 Then
        MsgWin("Exactly one project should be selected")
        Exit Sub
    End If

    ' The returned array is zero-based.
    proj = selected.GetValue(0)
    convert_count = convert_count + ConvertProject(sol, proj)


	'save and close
    If convert_count > 0 Then
        MsgWin("Closing the solution")
        _ApplicationObjects.DTE.ExecuteCommand("File.CloseSolution", "")
        MsgWin("Reopening the solution")
        solname = Chr(34) + solname + Chr(34)
        _ApplicationObjects.DTE.ExecuteCommand("File.OpenProject", solname)
    End If
    MsgWin("Done")

End Sub


End Module

''' <summary>
''' ContextStatic gives each context its own DTE. Every routine here dereferences it, so it has to
''' be set before they run.
''' </summary>
Public Module _ApplicationObjects

   'DTE - Core Visual Studio automation object
   <System.ContextStatic()> _
   Public DTE As EnvDTE._DTE

End Module
