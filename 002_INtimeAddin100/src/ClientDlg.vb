Partial Friend Class ClientDlg
    Inherits Dlg

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' The tag selects the client sections of the header and main source that the base class's
        ' insert, replace and remove helpers search for.
        m_sTag = CppWiz.TAG_CLIENT
    End Sub

    Public Overrides Sub Add(ByRef parent As MenuDlg)
        m_si = New STEPINFO()
        m_menu = parent
        m_bNew = True
        With m_si
            .name = UniqueName("Client")
            .iType = MenuDlg.TYPE_CLIENT
            ' These are the defaults for a new client: priority 160, a 4096-byte stack and an
            ' infinite timeout. Dlg_Load shows that stack as 4 (KB).
            .prio = 160
            .stacksize = 4096
            .timeout = "INFINITE"
        End With
    End Sub

    ''' <summary>
    ''' The timeout is INFINITE or a number of milliseconds.
    ''' </summary>
    Public Overrides Function CheckParams() As Boolean
        CheckParams = False
        With m_si
            If Not CheckThread(IDC_PRIO, IDC_STACKSIZE) Then Exit Function
            ' The comparison ignores case, so "infinite" is accepted and written back as
            ' "INFINITE".
            If String.Compare(IDC_TIMEOUT.Text.Trim(), "INFINITE", True) = 0 Then
                .timeout = "INFINITE"
            Else
                ' CheckNum returns -1 for a bad entry, which the next line tests. The timeout is
                ' kept as text so that the create line carries either the number or INFINITE.
                Dim timeout As Integer = CheckNum(IDC_TIMEOUT, "Please enter INFINITE or a decimal or hexadecimal value" + Environment.NewLine + "between 0 and 2147483646.", 0, 2147483646)
                If timeout = -1 Then Exit Function
                .timeout = timeout.ToString
            End If
            ' The name is read last, after every check has passed. Its box is disabled when
            ' editing, so an edited client keeps the name by which ReplaceMain finds its create
            ' line.
            .name = IDC_NAME.Text
        End With
        CheckParams = True
    End Function

    Public Overrides Sub AddSources()
        AddThreadLines("DECLARE_CLIENT", CreateLine())
        WriteThreadSources("CIClientThread", "Execute(void)")
    End Sub

    Public Overrides Sub Remove(ByRef parent As MenuDlg, ByRef si As STEPINFO)
        RemoveThreadSources(si)
    End Sub

    ''' <summary>
    ''' Example: "  CREATE_CLIENT(Client1, INFINITE, 160, 4096)": name, timeout, priority and stack size.
    ''' </summary>
    Protected Overrides Function CreateLine() As String
        With m_si
            CreateLine = "  CREATE_CLIENT(" + .name + ", " + .timeout + ", " + .prio.ToString + ", " + .stacksize.ToString + ")"
        End With
    End Function

    Private Sub Dlg_Help(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IDC_MYHELP.Click
        ShowHelp()
    End Sub

    Private Sub Dlg_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If e.KeyCode = Keys.F1 Then ShowHelp()
    End Sub

    Private Sub Dlg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        KeyPreview = True
        IDC_NAME.Text = m_si.name
        IDC_NAME.Enabled = m_bNew
        IDC_TIMEOUT.Text = m_si.timeout
        IDC_PRIO.Text = m_si.prio.ToString
        ' Stack bytes are rounded up to whole 4 KB steps and shown in KB: 4096 gives (8191 \ 4096)
        ' * 4 = 4, and 6144 gives (10239 \ 4096) * 4 = 8.
        IDC_STACKSIZE.Text = (((m_si.stacksize + 4095) \ 4096) * 4).ToString
        IDC_NAME.Select()
    End Sub
End Class
