''' <summary>
''' The add-in class that Visual Studio loads: it registers the two conversions as commands and runs
''' them through ToIntp.
''' </summary>
Public Class Connect
    Implements IDTExtensibility2
    Implements IDTCommandTarget

    ''' <summary>
    ''' Shared so that the Shared MsgWin can reach the environment. It stays Nothing until
    ''' OnConnection has run, so MsgWin works only after the add-in is connected.
    ''' </summary>
    Public Shared _DTE As EnvDTE._DTE
    Private _addInInstance As AddIn

    ''' <summary>
    ''' These are short command names. Visual Studio knows each command as the add-in's ProgID, a
    ''' dot and this name, and QueryStatus and Exec compare against that full form.
    ''' </summary>
    Private Const CmdSolution As String = "ToIntpSolution"
    Private Const CmdSelected As String = "ToIntpSelected"

    Public Sub OnConnection(ByVal application As Object, ByVal connectMode As ext_ConnectMode, ByVal addInInst As Object, ByRef custom As Array) Implements IDTExtensibility2.OnConnection
        _DTE = CType(application, EnvDTE._DTE)
        _addInInstance = CType(addInInst, AddIn)
        ' The commands are registered only in the UI-setup connect mode. Every other connect just
        ' keeps the environment and the add-in instance for later calls.
        If connectMode = ext_ConnectMode.ext_cm_UISetup Then
            Dim contextGUIDS() As Object = New Object() {}
            ' Supported and enabled are separate flag bits, so adding them gives the same value as
            ' combining them with Or.
            Dim status As Integer = vsCommandStatus.vsCommandStatusSupported + vsCommandStatus.vsCommandStatusEnabled
            _DTE.Commands.AddNamedCommand(_addInInstance, CmdSolution, "Convert solution to .intp", _
                "Converts every project of the solution to an .intp project", True, 59, contextGUIDS, status)
            _DTE.Commands.AddNamedCommand(_addInInstance, CmdSelected, "Convert project to .intp", _
                "Converts the selected project to an .intp project", True, 59, contextGUIDS, status)
        End If
    End Sub

    Public Sub OnDisconnection(ByVal disconnectMode As ext_DisconnectMode, ByRef custom As Array) Implements IDTExtensibility2.OnDisconnection
    End Sub

    Public Sub OnAddInsUpdate(ByRef custom As Array) Implements IDTExtensibility2.OnAddInsUpdate
    End Sub

    Public Sub OnStartupComplete(ByRef custom As Array) Implements IDTExtensibility2.OnStartupComplete
    End Sub

    Public Sub OnBeginShutdown(ByRef custom As Array) Implements IDTExtensibility2.OnBeginShutdown
    End Sub

    Public Sub QueryStatus(ByVal commandName As String, ByVal neededText As vsCommandStatusTextWanted, ByRef status As vsCommandStatus, ByRef commandText As Object) Implements IDTCommandTarget.QueryStatus
        ' Only the plain status query is answered. Requests for a name or description text leave
        ' status untouched.
        If neededText = vsCommandStatusTextWanted.vsCommandStatusTextWantedNone Then
            If commandName = _addInInstance.ProgID & "." & CmdSolution Or commandName = _addInInstance.ProgID & "." & CmdSelected Then
                status = CType(vsCommandStatus.vsCommandStatusEnabled + vsCommandStatus.vsCommandStatusSupported, vsCommandStatus)
            End If
        End If
    End Sub

    Public Sub Exec(ByVal commandName As String, ByVal executeOption As vsCommandExecOption, ByRef varIn As Object, ByRef varOut As Object, ByRef handled As Boolean) Implements IDTCommandTarget.Exec
        ' This stays False for any other command or execute option, so Visual Studio does not
        ' treat the command as done here.
        handled = False
        If executeOption = vsCommandExecOption.vsCommandExecOptionDoDefault Then
            If commandName = _addInInstance.ProgID & "." & CmdSolution Then
                ToIntp.ToIntpSolution()
                handled = True
            ElseIf commandName = _addInInstance.ProgID & "." & CmdSelected Then
                ToIntp.ToIntpSelected()
                handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes one line to the command window if it is active, otherwise to the output window's
    ''' "General" pane, creating that pane if it does not exist.
    ''' </summary>
    Public Shared Sub MsgWin(ByVal msg As String)
        ' This is the window whose object is cast to OutputWindow below; sw is the one whose
        ' object is cast to CommandWindow.
        Dim ow As Window = _DTE.Windows.Item("{34E76E81-EE4A-11D0-AE2E-00A0C90FFFC3}")
        Dim sw As Window = _DTE.Windows.Item("{28836128-FC2C-11D2-A433-00C04F72D18A}")
        ' The comparison is by reference, so the command window gets the line only while it is the
        ' active window.
        If _DTE.ActiveWindow Is sw Then
            CType(sw.Object, CommandWindow).OutputString(msg & vbCrLf)
            Exit Sub
        End If
        Dim panes As OutputWindowPanes = CType(ow.Object, OutputWindow).OutputWindowPanes
        Dim panel As OutputWindowPane = Nothing
        ' The pane collection is 1-based, so the loop runs from 1 to Count, and the first pane
        ' named "General" wins.
        For i As Integer = 1 To panes.Count
            If panes.Item(i).Name = "General" Then
                panel = panes.Item(i)
                Exit For
            End If
        Next
        If panel Is Nothing Then
            panel = panes.Add("General")
        End If
        ' Making the window visible and activating the pane shows the line even when the output
        ' window was hidden.
        ow.Visible = True
        panel.Activate()
        panel.OutputString(msg & vbCrLf)
    End Sub
End Class
