Partial Friend Class MemDlg
    Inherits Dlg

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' The tag selects the memory sections (externs, globals, create) that AddSources and
        ' Remove work in.
        m_sTag = CppWiz.TAG_MEM
    End Sub

    Public Overrides Sub Add(ByRef parent As MenuDlg)
        m_si = New STEPINFO()
        m_menu = parent
        m_bNew = True
        m_si.name = UniqueName("Memory")
        m_si.iType = MenuDlg.TYPE_MEM
        ' The default size is 4096 bytes, which Dlg_Load shows as 4 KB.
        m_si.size = 4096
    End Sub

    Public Overrides Function CheckParams() As Boolean
        CheckParams = False
        ' The size is entered in KB between 1 and 65535. The largest, 65535 * 1024 = 67,107,840
        ' bytes, still fits in an Integer.
        Dim size As Integer = CheckNum(IDC_SIZE, "Please enter a decimal or hexadecimal value" + Environment.NewLine + "between 1 and 65535.", 1, 65535)
        If size = -1 Then Exit Function
        ' The size is stored in bytes: an entry of 4 becomes 4096, the number written into
        ' CREATE_MEM.
        m_si.size = size * 1024
        m_si.name = IDC_NAME.Text
        CheckParams = True
    End Function

    ''' <summary>
    ''' A shared memory object is a global of the main source, with its extern in the header; it has
    ''' no thread and no files of its own.
    ''' </summary>
    Public Overrides Sub AddSources()
        InsertInHeader("externs", "extern CISharedMemory" + vbTab + m_si.name + ";")
        InsertInMain("globals", "CISharedMemory" + vbTab + m_si.name + ";")
        InsertInMain("create", CreateLine())
    End Sub

    Public Overrides Sub Remove(ByRef parent As MenuDlg, ByRef si As STEPINFO)
        ' The keys end in tab, name and semicolon, so removing Memory1 does not hit Memory10. Its
        ' create line is matched by "(Memory1," for the same reason.
        RemoveFromHeader("externs", vbTab + si.name + ";")
        RemoveFromMain("globals", vbTab + si.name + ";")
        RemoveFromMain("create", "(" + si.name + ",")
    End Sub

    ''' <summary>
    ''' Example: "  CREATE_MEM(Memory1, 4096)": name and size in bytes.
    ''' </summary>
    Protected Overrides Function CreateLine() As String
        CreateLine = "  CREATE_MEM(" + m_si.name + ", " + m_si.size.ToString + ")"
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
        ' Bytes are rounded up to whole KB: 4096 gives (5119 \ 1024) = 4, and 4097 gives 5.
        IDC_SIZE.Text = ((m_si.size + 1023) \ 1024).ToString
        IDC_NAME.Select()
    End Sub
End Class
