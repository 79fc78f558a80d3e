Partial Friend Class IntDlg
    Inherits Dlg

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' The tag selects the interrupt sections in the header and main source.
        m_sTag = CppWiz.TAG_INT
    End Sub

    Public Overrides Sub Add(ByRef parent As MenuDlg)
        m_si = New STEPINFO()
        m_menu = parent
        m_bNew = True
        With m_si
            .name = UniqueName("Interrupt")
            .iType = MenuDlg.TYPE_INT
            ' Interrupt threads default to priority 130, while the poll and client defaults are
            ' 160.
            .prio = 130
            .stacksize = 4096
            ' Defaults are level 5, one queued interrupt, and "0" for both vendor and device.
            .irq = 5
            .maxint = 1
            .ven = "0"
            .dev = "0"
        End With
    End Sub

    ''' <summary>
    ''' The interrupt level, or the PCI vendor and device IDs of the device whose interrupt it is
    ''' (0 for none); at most maxint interrupts are queued.
    ''' </summary>
    Public Overrides Function CheckParams() As Boolean
        CheckParams = False
        Dim message As String = "Please enter a decimal or hexadecimal value" + Environment.NewLine + "between {0} and {1}."
        With m_si
            If Not CheckThread(IDC_PRIO, IDC_STACKSIZE) Then Exit Function
            ' Each value gets its own range, and String.Format fills the message. For maxint, {0}
            ' and {1} become 1 and 255.
            .irq = CheckNum(IDC_IRQ, String.Format(message, 0, 255), 0, 255)
            If .irq = -1 Then Exit Function
            .maxint = CheckNum(IDC_MAXINT, String.Format(message, 1, 255), 1, 255)
            If .maxint = -1 Then Exit Function
            ' Vendor and device are only checked to lie between 0 and 0xFFFF; the parsed number is
            ' thrown away.
            If CheckNum(IDC_VEN, String.Format(message, 0, "0xFFFF"), 0, &HFFFF) = -1 Then Exit Function
            If CheckNum(IDC_DEV, String.Format(message, 0, "0xFFFF"), 0, &HFFFF) = -1 Then Exit Function
            ' The trimmed text is kept instead of the number, so an entry such as 0x1A2B stays
            ' hexadecimal in the CREATE_INT line and is shown again as typed.
            .ven = IDC_VEN.Text.Trim()
            .dev = IDC_DEV.Text.Trim()
            .name = IDC_NAME.Text
        End With
        CheckParams = True
    End Function

    Public Overrides Sub AddSources()
        ' AddThreadLines first adds the include, the DECLARE_INT members line and the create line
        ' into the existing sections. WriteThreadSources then creates Name.h and Name.cpp,
        ' skipping any of the two that already exists.
        AddThreadLines("DECLARE_INT", CreateLine())
        WriteThreadSources("CIInterruptThread", "OnInterrupt(void)")
    End Sub

    Public Overrides Sub Remove(ByRef parent As MenuDlg, ByRef si As STEPINFO)
        RemoveThreadSources(si)
    End Sub

    ''' <summary>
    ''' Example: "  CREATE_INT(Interrupt1, 5, 1, 0, 0, 130, 4096)": name, level, queued interrupts,
    ''' vendor and device IDs, priority and stack size.
    ''' </summary>
    Protected Overrides Function CreateLine() As String
        With m_si
            CreateLine = "  CREATE_INT(" + .name + ", " + .irq.ToString + ", " + .maxint.ToString + ", " + .ven + ", " + .dev + _
                ", " + .prio.ToString + ", " + .stacksize.ToString + ")"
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
        IDC_IRQ.Text = m_si.irq.ToString
        IDC_MAXINT.Text = m_si.maxint.ToString
        IDC_VEN.Text = m_si.ven
        IDC_DEV.Text = m_si.dev
        IDC_PRIO.Text = m_si.prio.ToString
        ' The stack is shown in KB, rounded up to a whole 4 KB step, so a 4096-byte stack shows as
        ' 4.
        IDC_STACKSIZE.Text = (((m_si.stacksize + 4095) \ 4096) * 4).ToString
        IDC_NAME.Select()
    End Sub
End Class
