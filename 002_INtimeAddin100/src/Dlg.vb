''' <summary>
''' The base of the element dialogs: the element being added or edited (m_si), the wizard that
''' opened it (m_menu), whether it is new (m_bNew) and the tag of its kind's sections (m_sTag).
''' OK checks the entries and keeps the dialog open when they fail; otherwise it writes the sources
''' of a new element or changes those of an edited one.
''' </summary>
Public Class Dlg
    Inherits System.Windows.Forms.Form

    Public m_si As STEPINFO
    Public m_menu As MenuDlg
    Public m_bNew As Boolean
    Public m_sTag As String

    Public Overridable Sub Add(ByRef parent As MenuDlg)
    End Sub

    Public Overridable Sub Edit(ByRef parent As MenuDlg, ByRef si As STEPINFO)
        m_si = si
        m_menu = parent
        m_bNew = False
    End Sub

    Public Overridable Sub Remove(ByRef parent As MenuDlg, ByRef si As STEPINFO)
    End Sub

    Public Overridable Sub AddSources()
    End Sub

    ''' <summary>
    ''' Rewrites the element's create line, the one line that its editable values change.
    ''' </summary>
    Public Overridable Sub EditSources()
        ReplaceMain(m_si.name, CreateLine())
    End Sub

    ''' <summary>
    ''' The element's line in its kind's create section.
    ''' </summary>
    Protected Overridable Function CreateLine() As String
        CreateLine = ""
    End Function

    ''' <summary>
    ''' Reads a thread's priority and its stack size in kilobytes into m_si; False when one is bad.
    ''' </summary>
    Protected Function CheckThread(ByVal prio As TextBox, ByVal stacksize As TextBox) As Boolean
        m_si.prio = CheckPrio(prio)
        If m_si.prio = -1 Then Return False
        m_si.stacksize = CheckPrio(stacksize)
        If m_si.stacksize = -1 Then Return False
        m_si.stacksize *= 1024
        Return True
    End Function

    Public Overridable Function CheckParams() As Boolean
        CheckParams = True
    End Function

    Private Sub Dlg_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If DialogResult <> DialogResult.OK Then
            Return
        End If
        If Not CheckParams() Then
            e.Cancel = True
            DialogResult = DialogResult.None
        ElseIf m_bNew Then
            AddSources()
        Else
            EditSources()
        End If
    End Sub

    ''' <summary>
    ''' The first of prefix1, prefix2, ... that no element has yet.
    ''' </summary>
    Protected Function UniqueName(ByVal prefix As String) As String
        Dim nr As Integer = 0
        Do
            nr += 1
        Loop Until m_menu.FindName(prefix & nr.ToString) = False
        UniqueName = prefix & nr.ToString
    End Function

    ''' <summary>
    ''' A thread priority or a stack size in kilobytes: 0 to 255.
    ''' </summary>
    Protected Function CheckPrio(ByVal box As TextBox) As Integer
        CheckPrio = CheckNum(box, "Please enter a decimal or hexadecimal value" + Environment.NewLine + "between 0 and 255.", 0, 255)
    End Function

    ''' <summary>
    ''' Reads a decimal or hexadecimal (0x...) value between min and max. A bad one shows the
    ''' message, puts the focus on the field and gives -1.
    ''' </summary>
    Protected Function CheckNum(ByVal box As TextBox, ByVal message As String, ByVal min As Integer, ByVal max As Integer) As Integer
        Dim text As String = box.Text.Trim()
        Dim value As Long
        Dim ok As Boolean
        If text.StartsWith("0x", StringComparison.OrdinalIgnoreCase) Then
            ok = Long.TryParse(text.Substring(2), Globalization.NumberStyles.AllowHexSpecifier, Nothing, value)
        Else
            ok = Long.TryParse(text, Globalization.NumberStyles.None, Nothing, value)
        End If
        If ok And value >= min And value <= max Then
            Return CInt(value)
        End If
        MessageBox.Show(message, Connect.gName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        box.Focus()
        box.SelectAll()
        Return -1
    End Function

    Protected Sub InsertInHeader(ByVal section As String, ByVal text As String)
        Insert(CppWiz.HeaderFile(), section, text)
    End Sub

    Protected Sub InsertInMain(ByVal section As String, ByVal text As String)
        Insert(CppWiz.MainFile(), section, text)
    End Sub

    Protected Sub RemoveFromHeader(ByVal section As String, ByVal key As String)
        Replace(CppWiz.HeaderFile(), section, key, Nothing)
    End Sub

    Protected Sub RemoveFromMain(ByVal section As String, ByVal key As String)
        Replace(CppWiz.MainFile(), section, key, Nothing)
    End Sub

    ''' <summary>
    ''' Replaces the create line of the element of that name.
    ''' </summary>
    Protected Sub ReplaceMain(ByVal name As String, ByVal text As String)
        Replace(CppWiz.MainFile(), "create", "(" + name + ",", text)
    End Sub

    ''' <summary>
    ''' Reads the file's lines and the section's bounds; shows a message when there is no such section.
    ''' </summary>
    Private Function ReadSection(ByVal file As String, ByVal section As String, ByRef first As Integer, ByRef last As Integer) As List(Of String)
        Dim lines As New List(Of String)
        If System.IO.File.Exists(file) Then
            lines.AddRange(System.IO.File.ReadAllLines(file))
        End If
        If CppWiz.FindSection(lines, m_sTag, section, first, last) Then
            Return lines
        End If
        MessageBox.Show("The section """ + m_sTag + section + """ is missing in " + file + ".", Connect.gName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Return Nothing
    End Function

    Private Sub Insert(ByVal file As String, ByVal section As String, ByVal text As String)
        Dim first, last As Integer
        Dim lines As List(Of String) = ReadSection(file, section, first, last)
        If lines Is Nothing Then Return
        lines.Insert(last, text.TrimEnd(Chr(13), Chr(10)))
        System.IO.File.WriteAllLines(file, lines)
    End Sub

    ''' <summary>
    ''' Replaces the section's first line that holds key with text, or drops it when text is Nothing.
    ''' </summary>
    Private Sub Replace(ByVal file As String, ByVal section As String, ByVal key As String, ByVal text As String)
        Dim first, last As Integer
        Dim lines As List(Of String) = ReadSection(file, section, first, last)
        If lines Is Nothing Then Return
        Dim i As Integer = lines.FindIndex(first + 1, last - first - 1, Function(l) l.Contains(key))
        If i < 0 Then Return
        If text Is Nothing Then
            lines.RemoveAt(i)
        Else
            lines(i) = text.TrimEnd(Chr(13), Chr(10))
        End If
        System.IO.File.WriteAllLines(file, lines)
    End Sub

    ''' <summary>
    ''' Writes the header and the main file of thread class "CI" + the element's name, derived from
    ''' sBase with sMethod overruled, for example "OnPoll(void)".
    ''' </summary>
    Protected Sub WriteThreadSources(ByVal sBase As String, ByVal sMethod As String)
        Dim sClass As String = "CI" + m_si.name
        Dim file As StreamWriter = CppWiz.NewProjectFile(m_si.name + ".h")
        If Not file Is Nothing Then
            file.WriteLine("// class definition for the " + sClass + " class")
            file.WriteLine("")
            file.WriteLine("class" + vbTab + sClass + vbTab + ": public " + sBase)
            file.WriteLine("{")
            file.WriteLine("public:")
            file.WriteLine(vbTab + sClass + "(void);")
            file.WriteLine(vbTab + "~" + sClass + "(void);")
            file.WriteLine("")
            file.WriteLine(vbTab + "// overruled function of baseclass")
            file.WriteLine(vbTab + "virtual BOOL" + vbTab + sMethod + ";")
            file.WriteLine("};")
            file.Close()
        End If
        file = CppWiz.NewProjectFile(m_si.name + ".cpp")
        If Not file Is Nothing Then
            file.WriteLine("// " + m_si.name + ".cpp: thread class " + sClass)
            file.WriteLine("")
            file.WriteLine("#include """ + CppWiz.m_sProj + ".h""")
            file.WriteLine("")
            file.WriteLine(sClass + "::" + sClass + "() : " + sBase + "()")
            file.WriteLine("{")
            file.WriteLine(vbTab + "// TODO: any further initialization")
            file.WriteLine("}")
            file.WriteLine("")
            file.WriteLine(sClass + "::~" + sClass + "()")
            file.WriteLine("{")
            file.WriteLine("}")
            file.WriteLine("")
            file.WriteLine("BOOL " + sClass + "::" + sMethod)
            file.WriteLine("{")
            file.WriteLine(vbTab + "// TODO: the thread's work")
            file.WriteLine("")
            file.WriteLine(vbTab + "return TRUE;")
            file.WriteLine("}")
            file.Close()
        End If
    End Sub

    ''' <summary>
    ''' Takes away what AddSources added for a thread element: its include, its members line, its
    ''' create line and its two files.
    ''' </summary>
    Protected Sub RemoveThreadSources(ByVal si As STEPINFO)
        RemoveFromHeader("includes", """" + si.name + ".h""")
        RemoveFromHeader("members", "(" + si.name + ")")
        RemoveFromMain("create", "(" + si.name + ",")
        CppWiz.RemoveProjectFile(si.name + ".cpp")
        CppWiz.RemoveProjectFile(si.name + ".h")
    End Sub

    ''' <summary>
    ''' Adds a thread element's include, members line ("  " + sDeclare + "(name)") and create line.
    ''' </summary>
    Protected Sub AddThreadLines(ByVal sDeclare As String, ByVal sCreate As String)
        InsertInHeader("includes", "#include """ + m_si.name + ".h""")
        InsertInHeader("members", "  " + sDeclare + "(" + m_si.name + ")")
        InsertInMain("create", sCreate)
    End Sub

    Protected Sub ShowHelp()
        Help.ShowHelp(Me, Connect.gHelp)
    End Sub
End Class
