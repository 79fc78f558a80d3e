' Dialog for configuring a server step of a generated C++ project, which is a mailbox or semaphore
' thread with a priority and a stack size. Add or Edit fills m_si and sets the owning menu before
' the form loads; Dlg_Load copies m_si into the controls, and CheckParams copies validated entries
' back. AddSources then inserts declaration and create lines into the project's header and main
' sources and writes a new .cpp and .h pair for the thread class. EditSources rewrites only the
' create line, and Remove deletes the same lines by matching the name. The PROCTYPE value doubles
' as the combo box index and as the index into sServerClass.
Partial Friend Class ServerDlg
    Inherits Dlg

    ''' <summary>
    ''' Base classes for the generated thread class, looked up with the PROCTYPE value as the index,
    ''' so the order here must follow the PROCTYPE numbering.
    ''' </summary>
    Private sServerClass() As String = { _
                "CIDataMbxThread", _
                "CIObjectMbxThread", _
                "CILLMbxThread", _
                "CISemaphoreThread", _
                "CILLSemaphoreThread" _
                }

    ''' <summary>
    ''' Prepares a fresh STEPINFO for a new step; setting m_bNew to True unlocks the name and type
    ''' fields in Dlg_Load.
    ''' </summary>
    Public Overrides Sub Add(ByRef parent As MenuDlg)
        m_si = New STEPINFO()
        m_menu = parent
        m_bNew = True

        'default to a unique name
        With m_si
            .name = UniqueName("Server")

            'default to a data mailbox
            .iType = MenuDlg.TYPE_SERVER
            .type = PROCTYPE.DATAMBX
            ' Stack size is kept in bytes, and Dlg_Load shows these 4096 bytes as 4. The 16-byte
            ' message and 16-entry queue defaults only matter if the user switches to the low
            ' level mailbox.
            .prio = 160
            .stacksize = 4096
            .msgsize = 16
            .qsize = 16
        End With
    End Sub

    Public Overrides Sub AddSources()
        Dim text As String

        ' Only the low level types get an extern and a global object. Remove deletes
        ' these under the same condition.
        With m_si
            If .type = PROCTYPE.LLMBX Then
                'with a low level message mailbox
                'insert "extern"
                text = "extern CILLMbx" + vbTab + .name + ";" + Environment.NewLine
                InsertInHeader("externs", text)
                'create the global
                text = "CILLMbx" + vbTab + .name + ";" + Environment.NewLine
                InsertInMain("globals", text)
            ElseIf .type = PROCTYPE.LLSEMAPHORE Then
                'with a low level semaphore
                'insert "extern"
                text = "extern CILLSemaphore" + vbTab + .name + ";" + Environment.NewLine
                InsertInHeader("externs", text)
                'create the global
                text = "CILLSemaphore" + vbTab + .name + ";" + Environment.NewLine
                InsertInMain("globals", text)
            End If
            'add the include
            text = "#include """ + .name + ".h""" + Environment.NewLine
            InsertInHeader("includes", text)
            'add the declare macro
            text = "  DECLARE_MBXSEM(" + .name + ")" + Environment.NewLine
            ' Remove finds this line again by searching for "(" + name + ")", which matches the
            ' DECLARE_MBXSEM text written here.
            InsertInHeader("members", text)

            ' TextCreate builds the line from m_si, so type, priority and sizes must already be
            ' set by CheckParams; Remove finds it again by searching for "(" + name + ",".
            text = TextCreate(.name)
            InsertInMain("create", text)
            ' Writes the .cpp and .h files last; if NewProjectFile returns Nothing, either writer
            ' exits without writing while the inserted lines stay.
            TextMain(.name)
            TextHeader(.name)
        End With
    End Sub

    Public Overrides Function CheckParams() As Boolean
        ' Returns False as soon as an entry fails a check; name and type are copied into m_si only
        ' after every check has passed.
        CheckParams = False
        'check the parameters and ask the user to redo them
        With m_si
            ' The user enters the stack size in kilobytes, so an entry of 4 becomes 4096 bytes.
            If Not CheckThread(IDC_PRIO, IDC_STACKSIZE) Then
                Exit Function
            End If
            ' Reads the combo box rather than .type, because .type is only updated at the end of
            ' this function. Message and queue sizes are checked only for the low level mailbox,
            ' the one type whose create line uses them.
            If IDC_TYPE.SelectedIndex = PROCTYPE.LLMBX Then
                .msgsize = CheckNum(IDC_MAXMSG, "Please enter a decimal or hexadecimal value" + Environment.NewLine + "between 1 and 256.", 1, 256)
                ' The code treats -1 from CheckNum as a rejected entry and stops validating.
                If .msgsize = -1 Then
                    Exit Function
                End If
                .qsize = CheckNum(IDC_QSIZE, "Please enter a decimal or hexadecimal value" + Environment.NewLine + "between 1 and 256.", 1, 256)
                If .qsize = -1 Then
                    Exit Function
                End If
            End If
            .name = IDC_NAME.Text
            .type = IDC_TYPE.SelectedIndex

        End With
        CheckParams = True
    End Function

    Private Sub Dlg_Help(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IDC_MYHELP.Click
        Help.ShowHelp(Me, Connect.gHelp)
    End Sub

    Private Sub MenuDlg_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If e.KeyCode = Keys.F1 Then
            Dlg_Help(Nothing, Nothing)
        End If
    End Sub

    Private Sub Dlg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' KeyPreview lets the form see key presses first, so F1 reaches MenuDlg_KeyUp whichever
        ' control has focus.
        KeyPreview = True
        IDC_TYPE.SelectedIndex = m_si.type
        IDC_TYPE.Select()
        IDC_NAME.Text = m_si.name
        ' Name and type are locked when editing, since EditSources rewrites only the create line
        ' and does not rename or regenerate the class files.
        IDC_NAME.Enabled = m_bNew
        IDC_TYPE.Enabled = m_bNew
        IDC_PRIO.Text = m_si.prio.ToString
        ' Converts bytes to the kilobyte entry, rounding up to whole 4096-byte blocks: 4096 gives
        ' (8191 \ 4096) * 4 = 4, and 5000 gives (9095 \ 4096) * 4 = 8.
        IDC_STACKSIZE.Text = (((m_si.stacksize + 4095) \ 4096) * 4).ToString
        IDC_MAXMSG.Text = m_si.msgsize.ToString
        IDC_QSIZE.Text = m_si.qsize.ToString
        ' Called directly so the size fields match the loaded type even if setting SelectedIndex
        ' raised no change event.
        TypeChanged(Nothing, Nothing)
    End Sub

    Public Overrides Sub Edit(ByRef parent As MenuDlg, ByRef si As STEPINFO)
        ' Stores the passed STEPINFO and sets m_bNew to False, which locks name and type in
        ' Dlg_Load.
        m_si = si
        m_menu = parent
        m_bNew = False
    End Sub

    Public Overrides Sub EditSources()
        Dim text As String
        ' Only the create line depends on the editable values (priority, stack size, message and
        ' queue sizes), so it is the only text regenerated; ReplaceMain is given the name to
        ' locate the old line.
        text = TextCreate(m_si.name)
        ReplaceMain(m_si.name, text)
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        m_sTag = CppWiz.TAG_SERVER
    End Sub

    Public Overrides Sub Remove(ByRef parent As MenuDlg, ByRef si As STEPINFO)
        With si
            ' Uses the passed si rather than m_si. Each search text mirrors what AddSources
            ' inserted: the bare name for the include, "(name)" for the DECLARE_MBXSEM line and
            ' "(name," for the create line.
            RemoveFromHeader("includes", .name)
            RemoveFromHeader("members", "(" + .name + ")")
            RemoveFromMain("create", "(" + .name + ",")
            ' Same condition as AddSources, so externs and globals are removed only for the low
            ' level types.
            If .type = PROCTYPE.LLMBX Or .type = PROCTYPE.LLSEMAPHORE Then
                RemoveFromHeader("externs", .name)
                RemoveFromMain("globals", .name)
            End If
            ' Deletes the two files that TextMain and TextHeader generated.
            CppWiz.RemoveProjectFile(.name + ".cpp")
            CppWiz.RemoveProjectFile(.name + ".h")
        End With
    End Sub

    ''' <summary>
    ''' Builds one create macro line from m_si, with the type-specific part first and priority and
    ''' stack size appended. A data mailbox named Server1 with the defaults gives "
    ''' CREATE_MBXSEM_DMBX(Server1, 160, 4096)", while a low level mailbox inserts message and queue
    ''' sizes: "  CREATE_MBXSEM_UMBX(Server1, 16, 16, 160, 4096)".
    ''' </summary>
    Private Function TextCreate(ByVal sName As String) As String
        Dim text As String = ""
        With m_si
            Select Case .type
                Case PROCTYPE.DATAMBX
                    text = "  CREATE_MBXSEM_DMBX(" + .name

                Case PROCTYPE.OBJECTMBX
                    text = "  CREATE_MBXSEM_OMBX(" + .name

                Case PROCTYPE.LLMBX
                    text = "  CREATE_MBXSEM_UMBX(" + .name + ", " + .msgsize.ToString + ", " + .qsize.ToString

                Case PROCTYPE.SEMAPHORE
                    text = "  CREATE_MBXSEM_SEM(" + .name

                Case PROCTYPE.LLSEMAPHORE
                    text = "  CREATE_MBXSEM_USEM(" + .name

            End Select
            text += ", " + .prio.ToString + ", " + .stacksize.ToString + ")" + Environment.NewLine
        End With
        TextCreate = text
    End Function

    Private Sub TextHeader(ByVal sName As String)
        Dim file As System.IO.StreamWriter
        Dim sClass, sProjFile As String

        With m_si
            sProjFile = .name + ".h"
            ' The generated class is named CI plus the step name, so Server1 becomes CIServer1,
            ' and it derives from the base class chosen by type.
            sClass = "CI" + .name
            ' If NewProjectFile returns Nothing, the method ends without writing; otherwise the
            ' whole header is written and the file is closed at the end.
            file = CppWiz.NewProjectFile(sProjFile)
            If file Is Nothing Then Exit Sub
            file.WriteLine("// class definition for the " + sClass + " class")
            file.WriteLine("")
            file.WriteLine("")
            file.WriteLine("///////////////////////////////////////////////////////////////////////")
            file.WriteLine("///////////////////////////////////////////////////////////////////////")
            file.WriteLine("// the " + sClass + " class")
            file.WriteLine("")
            file.WriteLine("class" + vbTab + sClass)
            file.WriteLine(vbTab + vbTab + vbTab + vbTab + vbTab + vbTab + ": public " + sServerClass(.type))
            file.WriteLine("{")
            file.WriteLine("public:")
            file.WriteLine(vbTab + "// constructor")
            file.WriteLine(vbTab + sClass + "(void);")
            file.WriteLine(vbTab + "~" + sClass + "(void);")
            file.WriteLine("")
            file.WriteLine(vbTab + "// overruled functions of baseclass")
            ' Declares the OnReceive override whose signature fits the chosen base class; TextMain
            ' writes the matching definitions, so both Select blocks must stay in step.
            Select Case .type
                Case PROCTYPE.DATAMBX
                    file.WriteLine(vbTab + "virtual BOOL" + vbTab + "OnReceive(BYTE * pBuffer, WORD wLen);")

                Case PROCTYPE.OBJECTMBX
                    file.WriteLine(vbTab + "virtual BOOL" + vbTab + "OnReceive(CIObject * pObject, CIObject * pReply);")

                Case PROCTYPE.LLMBX
                    file.WriteLine(vbTab + "virtual BOOL" + vbTab + "OnReceive(BYTE * pBuffer, DWORD dwLen);")

                Case PROCTYPE.SEMAPHORE
                    file.WriteLine(vbTab + "virtual BOOL" + vbTab + "OnReceive(void);")

                Case PROCTYPE.LLSEMAPHORE
                    file.WriteLine(vbTab + "virtual BOOL" + vbTab + "OnReceive(void);")

            End Select
            file.WriteLine("")
            file.WriteLine("private:")
            file.WriteLine("};")
        End With
        file.Close()
    End Sub

    Private Sub TextMain(ByVal sName As String)
        Dim file As System.IO.StreamWriter
        Dim sClass, sProjFile As String

        With m_si
            sProjFile = .name + ".cpp"
            ' The class name must equal the one TextHeader declares, CI plus the step name, or the
            ' definitions will not match the declaration.
            sClass = "CI" + sName
            file = CppWiz.NewProjectFile(sProjFile)
            If file Is Nothing Then Exit Sub
            file.WriteLine("/*****************************************************************************")
            file.WriteLine("*")
            file.WriteLine("* FILE NAME:    " + sName + ".cpp")
            file.WriteLine("*")
            file.WriteLine("* DESCRIPTION:  This is thread class " + sName + ".")
            file.WriteLine("*")
            file.WriteLine("\*****************************************************************************/")
            file.WriteLine("")
            file.WriteLine("#include """ + CppWiz.m_sProj + ".h""")
            file.WriteLine("")
            file.WriteLine("")
            file.WriteLine("///////////////////////////////////////////////////////////////////////")
            file.WriteLine("///////////////////////////////////////////////////////////////////////")
            file.WriteLine("// the " + sClass + " class")
            file.WriteLine("")
            file.WriteLine("///////////////////////////////////////////////////////////////////////")
            file.WriteLine("// constructor")
            file.WriteLine("")
            file.WriteLine(sClass + "::" + vbTab + sClass + "()")
            ' The constructor only chains to the default constructor of the same base class named
            ' in the header.
            file.WriteLine(vbTab + ": " + sServerClass(.type) + "()")
            file.WriteLine("{")
            file.WriteLine(vbTab + "// TODO: any further initialization")
            file.WriteLine("}")
            file.WriteLine("")
            file.WriteLine("")
            file.WriteLine("///////////////////////////////////////////////////////////////////////")
            file.WriteLine("// destructor")
            file.WriteLine("")
            file.WriteLine(sClass + "::" + vbTab + "~" + sClass + "()")
            file.WriteLine("{")
            file.WriteLine("}")
            file.WriteLine("")
            file.WriteLine("")
            file.WriteLine("///////////////////////////////////////////////////////////////////////")
            file.WriteLine("// overruled receive function")
            file.WriteLine("")
            ' Each signature here must be identical to the declaration that TextHeader writes for
            ' the same type.
            Select Case .type
                Case PROCTYPE.DATAMBX
                    file.WriteLine("BOOL " + sClass + "::OnReceive(BYTE * pBuffer, WORD wLen)")

                Case PROCTYPE.OBJECTMBX
                    file.WriteLine("BOOL " + sClass + "::OnReceive(CIObject * pObject, CIObject * pReply)")

                Case PROCTYPE.LLMBX
                    file.WriteLine("BOOL " + sClass + "::OnReceive(BYTE * pBuffer, DWORD dwLen)")

                Case PROCTYPE.SEMAPHORE
                    file.WriteLine("BOOL " + sClass + "::OnReceive(void)")

                Case PROCTYPE.LLSEMAPHORE
                    file.WriteLine("BOOL " + sClass + "::OnReceive(void)")

            End Select
            file.WriteLine("{")
            file.WriteLine(vbTab + "// TODO react to the received event")
            file.WriteLine("")
            file.WriteLine(vbTab + "return TRUE;")
            file.WriteLine("}")
        End With
        file.Close()
    End Sub

    Private Sub TypeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles IDC_TYPE.SelectedIndexChanged
        ' Starts as False, so every type other than the low level mailbox hides the message and
        ' queue size controls.
        Dim bVisible As Boolean = False
        ' The low level mailbox is the only type with message and queue sizes.
        If IDC_TYPE.SelectedIndex = PROCTYPE.LLMBX Then
            bVisible = True
        End If
        IDC_CMAXMSG.Visible = bVisible
        IDC_MAXMSG.Visible = bVisible
        IDC_CQSIZE.Visible = bVisible
        IDC_QSIZE.Visible = bVisible
    End Sub
End Class
