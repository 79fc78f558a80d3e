''' <summary>
''' The real-time process project that the wizard changes: its files, and the elements that its main
''' source already creates. Each kind of element has its tagged sections in the project's header
''' (&lt;project&gt;.h) and main source (&lt;project&gt;.cpp); a section runs from the line holding the
''' tag and the section's name to the next line that begins with //}}.
''' </summary>
Public Module CppWiz
    Public Const TAG_SERVER As String = "//{{MBXSEMS : "
    Public Const TAG_POLL As String = "//{{POLLS : "
    Public Const TAG_INT As String = "//{{INTS : "
    Public Const TAG_MEM As String = "//{{MEMS : "
    Public Const TAG_CLIENT As String = "//{{CLIENTS : "

    Public m_sProj As String
    Public m_sFolder As String
    Private m_project As VCProject
    Private m_menu As MenuDlg

    Public Sub Open(ByVal project As EnvDTE.Project, ByVal menu As MenuDlg)
        m_project = CType(project.Object, VCProject)
        m_sProj = project.Name
        m_sFolder = Path.GetDirectoryName(project.FullName)
        m_menu = menu
    End Sub

    Public Function HeaderFile() As String
        Return Path.Combine(m_sFolder, m_sProj + ".h")
    End Function

    Public Function MainFile() As String
        Return Path.Combine(m_sFolder, m_sProj + ".cpp")
    End Function

    ''' <summary>
    ''' A new file in the project's folder, added to the project; Nothing when it exists already.
    ''' </summary>
    Public Function NewProjectFile(ByVal name As String) As StreamWriter
        Dim sPath As String = Path.Combine(m_sFolder, name)
        If File.Exists(sPath) Then
            Return Nothing
        End If
        Dim writer As New StreamWriter(sPath)
        m_project.AddFile(sPath)
        Return writer
    End Function

    Public Sub RemoveProjectFile(ByVal name As String)
        Dim item As Object = m_project.Files.Item(name)
        If Not item Is Nothing Then
            m_project.RemoveFile(item)
        End If
        File.Delete(Path.Combine(m_sFolder, name))
    End Sub

    ''' <summary>
    ''' Finds a section in lines: first is its tag line, last the line that closes it; False when the
    ''' file has no such section.
    ''' </summary>
    Public Function FindSection(ByVal lines As List(Of String), ByVal sTag As String, ByVal section As String, ByRef first As Integer, ByRef last As Integer) As Boolean
        first = lines.FindIndex(Function(l) l.Contains(sTag + section))
        If first < 0 Then
            Return False
        End If
        last = lines.FindIndex(first + 1, Function(l) l.StartsWith("//}}"))
        Return last > first
    End Function

    ''' <summary>
    ''' The create lines of one kind of element, each as the name of its macro after "CREATE_"
    ''' followed by its arguments, for example {"POLL", "Poll1", "100", "160", "4096"}.
    ''' </summary>
    Private Function Creates(ByVal sTag As String) As List(Of String())
        Dim found As New List(Of String())
        Dim first, last As Integer
        If Not File.Exists(MainFile()) Then
            Return found
        End If
        Dim lines As New List(Of String)(File.ReadAllLines(MainFile()))
        If FindSection(lines, sTag, "create", first, last) Then
            For i As Integer = first + 1 To last - 1
                Dim line As String = lines(i).Trim()
                Dim open As Integer = line.IndexOf("(")
                If line.StartsWith("CREATE_") And open > 0 And line.EndsWith(")") Then
                    Dim args As New List(Of String)
                    args.Add(line.Substring(7, open - 7))
                    For Each arg As String In line.Substring(open + 1, line.Length - open - 2).Split(","c)
                        args.Add(arg.Trim())
                    Next
                    found.Add(args.ToArray())
                End If
            Next
        End If
        Return found
    End Function

    Public Sub GetServers()
        Dim kinds() As String = {"MBXSEM_DMBX", "MBXSEM_OMBX", "MBXSEM_UMBX", "MBXSEM_SEM", "MBXSEM_USEM"}
        For Each args As String() In Creates(TAG_SERVER)
            Dim si As New STEPINFO
            si.type = Array.IndexOf(kinds, args(0))
            If si.type < 0 Then Continue For
            If si.type = PROCTYPE.LLMBX Then
                si.msgsize = CInt(args(2))
                si.qsize = CInt(args(3))
            End If
            si.prio = CInt(args(args.Length - 2))
            si.stacksize = CInt(args(args.Length - 1))
            m_menu.AddToElements(MenuDlg.TYPE_SERVER, args(1), si)
        Next
    End Sub

    Public Sub GetPolls()
        For Each args As String() In Creates(TAG_POLL)
            Dim si As New STEPINFO
            si.period = CInt(args(2))
            si.prio = CInt(args(3))
            si.stacksize = CInt(args(4))
            m_menu.AddToElements(MenuDlg.TYPE_POLL, args(1), si)
        Next
    End Sub

    Public Sub GetInts()
        For Each args As String() In Creates(TAG_INT)
            Dim si As New STEPINFO
            si.irq = CInt(args(2))
            si.maxint = CInt(args(3))
            si.ven = args(4)
            si.dev = args(5)
            si.prio = CInt(args(6))
            si.stacksize = CInt(args(7))
            m_menu.AddToElements(MenuDlg.TYPE_INT, args(1), si)
        Next
    End Sub

    Public Sub GetMems()
        For Each args As String() In Creates(TAG_MEM)
            Dim si As New STEPINFO
            si.size = CInt(args(2))
            m_menu.AddToElements(MenuDlg.TYPE_MEM, args(1), si)
        Next
    End Sub

    Public Sub GetClients()
        For Each args As String() In Creates(TAG_CLIENT)
            Dim si As New STEPINFO
            si.timeout = args(2)
            si.prio = CInt(args(3))
            si.stacksize = CInt(args(4))
            m_menu.AddToElements(MenuDlg.TYPE_CLIENT, args(1), si)
        Next
    End Sub
End Module
