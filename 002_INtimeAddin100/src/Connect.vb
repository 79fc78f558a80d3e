''' <summary>
''' The add-in class that Visual Studio loads: its one command opens the wizard (MenuDlg) on the
''' selected real-time process project.
''' </summary>
Public Class Connect
    Implements IDTExtensibility2
    Implements IDTCommandTarget

    Public Shared _DTE As EnvDTE._DTE
    ''' <summary>
    ''' This title is used by the command and as the caption of every message box that the wizard
    ''' and its dialogs show.
    ''' </summary>
    Public Shared gName As String = "INtime Change RT Process"
    ''' <summary>
    ''' The help page is looked for beside the add-in's own assembly, whatever the current directory
    ''' is.
    ''' </summary>
    Public Shared gHelp As String = Path.Combine(Path.GetDirectoryName(GetType(Connect).Assembly.Location), "INtimeAddin100.html")
    Private _addInInstance As AddIn

    Private Const CmdWizard As String = "ChangeRTProcess"

    Public Sub OnConnection(ByVal application As Object, ByVal connectMode As ext_ConnectMode, ByVal addInInst As Object, ByRef custom As Array) Implements IDTExtensibility2.OnConnection
        _DTE = CType(application, EnvDTE._DTE)
        _addInInstance = CType(addInInst, AddIn)
        ' The command is registered only in the UI-setup connect mode. Later connects just keep
        ' the environment and the add-in instance.
        If connectMode = ext_ConnectMode.ext_cm_UISetup Then
            Dim contextGUIDS() As Object = New Object() {}
            _DTE.Commands.AddNamedCommand(_addInInstance, CmdWizard, gName, "Adds, edits and deletes the elements of a real-time process", _
                True, 59, contextGUIDS, vsCommandStatus.vsCommandStatusSupported + vsCommandStatus.vsCommandStatusEnabled)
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
        ' And does not short-circuit here, but both operands are plain comparisons, so only the
        ' status of this add-in's command is set.
        If neededText = vsCommandStatusTextWanted.vsCommandStatusTextWantedNone And commandName = _addInInstance.ProgID & "." & CmdWizard Then
            status = CType(vsCommandStatus.vsCommandStatusEnabled + vsCommandStatus.vsCommandStatusSupported, vsCommandStatus)
        End If
    End Sub

    ''' <summary>
    ''' Opens the wizard on the one selected project; none or several selected are refused.
    ''' </summary>
    Public Sub Exec(ByVal commandName As String, ByVal executeOption As vsCommandExecOption, ByRef varIn As Object, ByRef varOut As Object, ByRef handled As Boolean) Implements IDTCommandTarget.Exec
        handled = False
        ' Any other command or execute option returns with handled still False.
        If executeOption <> vsCommandExecOption.vsCommandExecOptionDoDefault Or commandName <> _addInInstance.ProgID & "." & CmdWizard Then
            Return
        End If
        handled = True
        Dim selected As Array = _DTE.ActiveSolutionProjects
        ' Both no selection and several selected projects are refused, because the wizard works on
        ' exactly one project.
        If selected.Length <> 1 Then
            MessageBox.Show("Please select the real-time process project to change.", gName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        Dim menu As New MenuDlg()
        ' Open must run before the dialog is shown. It sets the project, folder, name and menu
        ' that CppWiz's file paths and element readers use.
        CppWiz.Open(selected.GetValue(0), menu)
        menu.ShowDialog()
    End Sub
End Class

''' <summary>
''' The kinds of object that a mailbox or semaphore thread waits at, in IDC_TYPE's order.
''' </summary>
Public Enum PROCTYPE
    ''' <summary>
    ''' The values 0 to 4 match the positions of the kinds array in CppWiz.GetServers, which stores
    ''' Array.IndexOf as the type. LLMBX (2) is the one whose create line also carries a message
    ''' size and a queue size.
    ''' </summary>
    DATAMBX
    OBJECTMBX
    LLMBX
    SEMAPHORE
    LLSEMAPHORE
End Enum
