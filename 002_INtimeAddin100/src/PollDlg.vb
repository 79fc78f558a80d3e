Partial Friend Class PollDlg
    Inherits Dlg

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' The tag selects the poll sections in the header and main source.
        m_sTag = CppWiz.TAG_POLL
    End Sub

    Public Overrides Sub Add(ByRef parent As MenuDlg)
        m_si = New STEPINFO()
        m_menu = parent
        m_bNew = True
        With m_si
            .name = UniqueName("Poll")
            .iType = MenuDlg.TYPE_POLL
            .prio = 160
            .stacksize = 4096
            ' A new poll thread defaults to priority 160, a 4096-byte stack and a period of 100.
            .period = 100
        End With
    End Sub

    Public Overrides Function CheckParams() As Boolean
        CheckParams = False
        With m_si
            ' CheckThread fills in the priority and the stack size, turning KB into bytes, before
            ' the period is checked. A failure at any step makes Dlg_FormClosing cancel the close.
            If Not CheckThread(IDC_PRIO, IDC_STACKSIZE) Then Exit Function
            ' The period runs from 1 to 65535, so 0 is refused. -1 marks a failed entry.
            .period = CheckNum(IDC_PERIOD, "Please enter a decimal or hexadecimal value" + Environment.NewLine + "between 1 and 65535.", 1, 65535)
            If .period = -1 Then Exit Function
            .name = IDC_NAME.Text
        End With
        CheckParams = True
    End Function

    Public Overrides Sub AddSources()
        AddThreadLines("DECLARE_POLL", CreateLine())
        ' This writes class "CI" + name, derived from CIPollThread with OnPoll(void) overruled.
        ' Files that already exist are not overwritten.
        WriteThreadSources("CIPollThread", "OnPoll(void)")
    End Sub

    Public Overrides Sub Remove(ByRef parent As MenuDlg, ByRef si As STEPINFO)
        ' This removes the include, the DECLARE_POLL members line (matched by "(name)"), the
        ' create line and both thread files.
        RemoveThreadSources(si)
    End Sub

    ''' <summary>
    ''' Example: "  CREATE_POLL(Poll1, 100, 160, 4096)": name, period, priority and stack size.
    ''' </summary>
    Protected Overrides Function CreateLine() As String
        With m_si
            CreateLine = "  CREATE_POLL(" + .name + ", " + .period.ToString + ", " + .prio.ToString + ", " + .stacksize.ToString + ")"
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
        IDC_PERIOD.Text = m_si.period.ToString
        IDC_PRIO.Text = m_si.prio.ToString
        ' The stack is shown in KB, rounded up to whole 4 KB steps, so a 4096-byte stack shows as
        ' 4.
        IDC_STACKSIZE.Text = (((m_si.stacksize + 4095) \ 4096) * 4).ToString
        IDC_NAME.Select()
    End Sub
End Class
