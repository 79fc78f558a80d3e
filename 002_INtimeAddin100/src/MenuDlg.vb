' Keeps a list view of named elements of five kinds, each row carrying a STEPINFO record. Add
' takes the kind from the checked radio option and lets that kind's dialog fill a record, which is
' then listed. Edit, Delete, double-click and the Delete key act on the first selected row and use
' the dialog in m_dlg at the record's iType. Load creates those dialogs, so the buttons depend on
' Load having run. A column-header click sorts the rows by that column's text, and FindName
' reports whether a name is already listed.
Imports System.Windows.Forms
Imports INtimeAddin100.My.Resources

Public Class MenuDlg
    ''' <summary>
    ''' Order must match the TYPE_ constants: index 2 (TYPE_INT) gives IDS_INT, which becomes the
    ''' record's sType and the row's Type column text.
    ''' </summary>
    Dim Strings As String() = {IDS_SERVER, IDS_POLL, _
        IDS_INT, IDS_MEM, IDS_CLIENT}

    Public Const TYPE_SERVER As Integer = 0
    Public Const TYPE_POLL As Integer = 1
    Public Const TYPE_INT As Integer = 2
    Public Const TYPE_MEM As Integer = 3
    Public Const TYPE_CLIENT As Integer = 4

    ''' <summary>
    ''' Holds one dialog per kind, created once in Dlg_Load and reused for every add, edit and
    ''' delete.
    ''' </summary>
    Public m_dlg(6) As Dlg
    Sub New()
        ' This call is required by Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' STEPINFO is a class, so setting iType, sType and name here also changes the caller's object.
    ''' The new row goes at the end, or in sort order once a column header was clicked, so its second
    ''' column gets the type text that the Type sort uses before the row is inserted.
    ''' </summary>
    Public Sub AddToElements(ByVal nType As Integer, ByVal name As String, ByVal pStep As STEPINFO)
        pStep.iType = nType
        pStep.sType = Strings(nType)
        pStep.name = name
        Dim NewItem As MyElement
        NewItem = New MyElement()
        NewItem.Text = name
        NewItem.si = pStep
        Dim nIndex As Integer
        nIndex = IDC_ELEMENTS.Items.Count
        NewItem.SubItems.Add(pStep.sType)
        IDC_ELEMENTS.Items.Insert(nIndex, NewItem)
    End Sub

    ''' <summary>
    ''' Options are tested in this order and the first checked one wins. If none is checked nothing
    ''' happens, though Load checks the server option.
    ''' </summary>
    Private Sub Dlg_ADD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IDC_ADD.Click
        Dim nType As Integer
        If IDC_MENUSERVER.Checked = True Then
            nType = TYPE_SERVER
        ElseIf IDC_MENUPOLL.Checked = True Then
            nType = TYPE_POLL
        ElseIf IDC_MENUINT.Checked = True Then
            nType = TYPE_INT
        ElseIf IDC_MENUMEM.Checked = True Then
            nType = TYPE_MEM
        ElseIf IDC_MENUCLIENT.Checked = True Then
            nType = TYPE_CLIENT
        Else
            Return
        End If

        ' Add(Me) prepares the dialog before it is shown. Its m_si is read back only on OK, so
        ' cancelling adds no row.
        m_dlg(nType).Add(Me)
        If m_dlg(nType).ShowDialog() = DialogResult.OK Then
            AddToElements(nType, m_dlg(nType).m_si.name, m_dlg(nType).m_si)
        End If
    End Sub

    Private Sub Dlg_DELELEMENT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IDC_DELELEMENT.Click
        Dim pStep As STEPINFO = Nothing
        Dim nIndex As Integer
        nIndex = -1
        ' Only the first selected row is used. Leaving nIndex at -1 when nothing is selected stops
        ' the code below from reading a Nothing pStep.
        If IDC_ELEMENTS.SelectedIndices.Count > 0 Then
            nIndex = IDC_ELEMENTS.SelectedIndices(0)
            pStep = CType(IDC_ELEMENTS.Items.Item(nIndex), MyElement).si
        End If
        If nIndex = -1 Then
            Return ' no selection
        End If
        Dim s As String
        s = "Are you sure you want to remove " + pStep.sType + " " + pStep.name + "?"
        If MessageBox.Show(s, Connect.gName, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> DialogResult.Yes Then
            Return
        End If
        ' The kind's dialog is told about the removal, with the record, before the row leaves the
        ' list. Answering No above leaves both untouched.
        m_dlg(pStep.iType).Remove(Me, pStep)
        IDC_ELEMENTS.Items.RemoveAt(nIndex)
    End Sub

    Private Sub Dlg_EDIT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IDC_EDIT.Click
        Dim pStep As STEPINFO = Nothing
        Dim nIndex As Integer
        nIndex = -1
        If IDC_ELEMENTS.SelectedIndices.Count > 0 Then
            nIndex = IDC_ELEMENTS.SelectedIndices(0)
            pStep = CType(IDC_ELEMENTS.Items.Item(nIndex), MyElement).si
        End If
        If nIndex = -1 Then
            Return 'no selection
        End If

        m_dlg(pStep.iType).Edit(Me, pStep)
        If m_dlg(pStep.iType).ShowDialog() = DialogResult.OK Then
            CType(IDC_ELEMENTS.Items.Item(nIndex), MyElement).si = pStep
        End If
    End Sub

    ''' <summary>
    ''' A ListViewItem's SubItems always include its own text, so any selected row enables both
    ''' buttons and an empty selection disables them.
    ''' </summary>
    Private Sub Dlg_ELEMENTS_Changed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IDC_ELEMENTS.SelectedIndexChanged
        Dim bEnable As Boolean
        bEnable = False
        If IDC_ELEMENTS.SelectedItems.Count > 0 Then
            Dim NewItem As ListViewItem
            NewItem = IDC_ELEMENTS.SelectedItems(0)
            If NewItem.SubItems.Count > 0 Then
                bEnable = True
            End If
        End If
        IDC_EDIT.Enabled = bEnable
        IDC_DELELEMENT.Enabled = bEnable
    End Sub

    Private Sub Dlg_ELEMENTS_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles IDC_ELEMENTS.ColumnClick
        ' Setting ListViewItemSorter sorts the rows at once. Column 0 sorts by name and column 1
        ' by type. Every click sorts ascending, so clicking the same header again does not reverse
        ' the order.
        IDC_ELEMENTS.ListViewItemSorter = New ElementsComparer(e.Column)
    End Sub

    Private Sub Dlg_ELEMENTS_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IDC_ELEMENTS.DoubleClick
        ' The Edit and Delete handlers never read sender or e, so passing Nothing is enough to
        ' reuse them.
        Dlg_EDIT_Click(Nothing, Nothing)
    End Sub

    Private Sub Dlg_ELEMENTS_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles IDC_ELEMENTS.KeyUp
        If e.KeyCode = Keys.Delete Then
            Dlg_DELELEMENT_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub Dlg_Help(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IDC_MYHELP.Click
        Help.ShowHelp(Me, Connect.gHelp)
    End Sub

    ''' <summary>
    ''' F1 reaches this handler even when the list has focus because Load sets KeyPreview.
    ''' </summary>
    Private Sub MenuDlg_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If (e.KeyCode = Keys.F1) Then
            Dlg_Help(Nothing, Nothing)
        End If
    End Sub

    Private Sub Dlg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        KeyPreview = True
        IDC_ELEMENTS.View = View.Details
        ' Splits the width between the two columns. A width of 301 gives 150.5, which CInt rounds
        ' to even as 150, so each column is 148.
        Dim ColumnWidth As Integer = CInt(IDC_ELEMENTS.Width / 2) - 2
        IDC_ELEMENTS.Columns.Add(IDS_NAME, ColumnWidth, HorizontalAlignment.Left)
        IDC_ELEMENTS.Columns.Add(IDS_TYPE, ColumnWidth, HorizontalAlignment.Left)

        CppWiz.GetServers()
        CppWiz.GetPolls()
        CppWiz.GetInts()
        CppWiz.GetMems()
        CppWiz.GetClients()

        IDC_EDIT.Enabled = False
        IDC_DELELEMENT.Enabled = False
        IDC_MENUSERVER.Checked = True

        ' Every add, edit and delete picks its dialog by the element's TYPE_ index. Slots 5 and 6
        ' stay Nothing.
        m_dlg(TYPE_SERVER) = New ServerDlg()
        m_dlg(TYPE_POLL) = New PollDlg()
        m_dlg(TYPE_INT) = New IntDlg()
        m_dlg(TYPE_MEM) = New MemDlg()
        m_dlg(TYPE_CLIENT) = New ClientDlg()
    End Sub

    ''' <summary>
    ''' A linear, case-sensitive match on row text. It returns False for an empty list, and "Abc"
    ''' does not match "abc".
    ''' </summary>
    Public Function FindName(ByVal name As String) As Boolean
        Dim found As Boolean = False
        Dim FindItem As ListViewItem

        For Each FindItem In IDC_ELEMENTS.Items 'find the name in list of others
            If name = FindItem.Text Then
                found = True
                Exit For
            End If
        Next
        FindName = found
    End Function

    ''' <summary>
    ''' Same lookup as Edit and Delete. It returns Nothing when no row is selected.
    ''' </summary>
    Private Function GetCurrentStep() As STEPINFO
        Dim pStep As STEPINFO = Nothing
        If IDC_ELEMENTS.SelectedIndices.Count > 0 Then
            Dim nIndex As Integer = IDC_ELEMENTS.SelectedIndices(0)
            pStep = CType(IDC_ELEMENTS.Items.Item(nIndex), MyElement).si
        End If
        Return pStep
    End Function

End Class

''' <summary>
''' iType indexes both Strings and m_dlg, so it must be one of the five TYPE_ values, 0 to 4.
''' </summary>
Public Class STEPINFO
    Public sType As String
    Public name As String
    Public iType As Integer
    Public type As Integer
	Public prio As Integer 
	Public size As Integer 
	Public stacksize As Integer 
	Public period As Integer 
	Public msgsize As Integer 
	Public qsize As Integer 
	Public irq As Integer
    Public maxint As Integer 
	Public ven As String
    Public dev As String
    Public timeout As String
End Class

''' <summary>
''' A list row that carries its record, so a row found by index gives back the STEPINFO it was built
''' from.
''' </summary>
Public Class MyElement
    Inherits ListViewItem
    Public si As STEPINFO 
End Class

Friend Class ElementsComparer
    Implements IComparer
    Private col As Integer
    Sub New()
        col = 0
    End Sub
    Sub New(ByVal column As Integer)
        col = column
    End Sub

    ''' <summary>
    ''' Compares the chosen column's text with String.Compare, which is culture-aware and
    ''' case-sensitive. Column 1 works because AddToElements gives every row a type sub-item.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Return [String].Compare(CType(x, ListViewItem).SubItems(col).Text, CType(y, ListViewItem).SubItems(col).Text)
    End Function
End Class
