''' <summary>
''' 002's wizard, opened by the stand-in host through the add-in's command on a real-time process
''' project with the tagged sections; each step acts on the window that is open at that time.
''' </summary>
Public Class WizardTests
    ''' <summary>
    ''' This is a different add-in file from the one INtimeAddinTests uses, also read from the test
    ''' run's base directory.
    ''' </summary>
    Private ReadOnly addIn As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "INtimeAddin100.AddIn")
    ''' <summary>
    ''' xUnit creates the class once per test, so each test gets a fresh solution folder and a fresh
    ''' rtproc project.
    ''' </summary>
    Private ReadOnly sln As New SampleSolution("rtproc")
    ''' <summary>
    ''' Steps run strictly in order. Each one pairs a window's type name with the action to take
    ''' once that window is the topmost visible form.
    ''' </summary>
    Private ReadOnly steps As New Queue(Of KeyValuePair(Of String, Action(Of Form)))
    ''' <summary>
    ''' Values read inside the steps, kept for the asserts made after the host returns.
    ''' </summary>
    Private ReadOnly seen As New List(Of String)
    ''' <summary>
    ''' Exceptions thrown by steps run through BeginInvoke would otherwise go unseen; RunWizard
    ''' fails the test if any were caught.
    ''' </summary>
    Private ReadOnly failures As New List(Of Exception)

    Public Sub New()
        ' Builds a minimal rtproc project: a .vcproj that lists no files, plus rtproc.h and
        ' rtproc.cpp with the //{{TAG : section ... //}}TAG markers the wizard reads and edits.
        Dim folder As String = Path.Combine(sln.Folder, "rtproc")
        Directory.CreateDirectory(folder)
        ' No files are listed, so any generated .cpp that later appears in it was added by the
        ' wizard.
        File.WriteAllText(sln.ProjectFile("rtproc"), "<VisualStudioProject Name=""rtproc""><Files/></VisualStudioProject>")
        Dim headerText As String = "", mainText As String = "  CREATE_MBXSEM_UMBX(Server1, 16, 32, 160, 4096)" & vbLf
        ' The header gets empty includes and members sections for four tags, then externs sections
        ' for MBXSEMS and MEMS.
        For Each tag As String In New String() {"MBXSEMS", "POLLS", "INTS", "CLIENTS"}
            headerText &= "//{{" & tag & " : includes" & vbLf & "//}}" & tag & vbLf & "//{{" & tag & " : members" & vbLf & "//}}" & tag & vbLf
        Next
        For Each tag As String In New String() {"MBXSEMS", "MEMS"}
            headerText &= "//{{" & tag & " : externs" & vbLf & "//}}" & tag & vbLf
        Next
        ' The create sections hold one element each for MBXSEMS, POLLS and MEMS (Server1, Poll1
        ' and Shared1), which the wizard lists when it opens. New names continue their default
        ' prefix: Server2 and Poll2 after Server1 and Poll1, but Memory1 despite Shared1.
        mainText = "//{{MBXSEMS : globals" & vbLf & "//}}MBXSEMS" & vbLf & "//{{MEMS : globals" & vbLf & "//}}MEMS" & vbLf & _
            "//{{MBXSEMS : create" & vbLf & mainText & "//}}MBXSEMS" & vbLf & _
            "//{{POLLS : create" & vbLf & "  CREATE_POLL(Poll1, 100, 160, 4096)" & vbLf & "//}}POLLS" & vbLf & _
            "//{{INTS : create" & vbLf & "//}}INTS" & vbLf & "//{{MEMS : create" & vbLf & "  CREATE_MEM(Shared1, 8192)" & vbLf & "//}}MEMS" & vbLf & _
            "//{{CLIENTS : create" & vbLf & "//}}CLIENTS" & vbLf
        File.WriteAllText(Header(), headerText)
        File.WriteAllText(Main(), mainText)
    End Sub

    Private Function Header() As String
        Return Path.Combine(sln.Folder, "rtproc", "rtproc.h")
    End Function

    Private Function Main() As String
        Return Path.Combine(sln.Folder, "rtproc", "rtproc.cpp")
    End Function

    ''' <summary>Queues a step for the window of that name (a message box is "MessageBoxForm").</summary>
    Private Sub [On](ByVal window As String, ByVal act As Action(Of Form))
        steps.Enqueue(New KeyValuePair(Of String, Action(Of Form))(window, act))
    End Sub

    ''' <summary>Runs the wizard's command with the project selected, taking the steps as windows open.</summary>
    Private Sub RunWizard()
        ' A Windows Forms timer ticks on this thread. The modal dialogs' message loops keep
        ' dispatching it while sln.Run blocks, so the steps can act on the dialogs.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   ' Only visible forms count, and the last one in
                                   ' Application.OpenForms is taken to be the one on top.
                                   Dim forms = Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible).ToList()
                                   ' A step runs only when the top window's type name matches the
                                   ' head of the queue. On a mismatch nothing happens and the next
                                   ' tick tries again, so a window that never reaches the top
                                   ' leaves its step queued.
                                   If steps.Count > 0 AndAlso forms.Count > 0 AndAlso forms.Last().GetType().Name = steps.Peek().Key Then
                                       ' The step is dequeued before its action runs, so a later
                                       ' tick can't start the same step again while the
                                       ' BeginInvoke is pending.
                                       Dim act As Action(Of Form) = steps.Dequeue().Value, top As Form = forms.Last()
                                       ' BeginInvoke runs the action after the tick handler
                                       ' returns, so a click that opens another modal dialog
                                       ' doesn't block inside the timer callback.
                                       top.BeginInvoke(Sub()
                                                           Try
                                                               act(top)
                                                           Catch failure As Exception
                                                               failures.Add(failure)
                                                           End Try
                                                       End Sub)
                                   End If
                               End Sub
        timer.Start()
        Try
            ' Blocks until the wizard is closed. The command runs with rtproc selected.
            sln.Run("--select", "rtproc", "--addin", addIn, "--command", "INtimeAddin100.Connect.ChangeRTProcess")
        Finally
            ' Disposed in Finally so no tick fires after the host returns, even when Run throws.
            timer.Dispose()
        End Try
        ' Failures are checked first, then that every queued step was used.
        Assert.Empty(failures)
        Assert.Empty(steps)
    End Sub

    Private Shared Function Control(Of T As System.Windows.Forms.Control)(ByVal f As Form, ByVal name As String) As T
        ' Find also searches nested controls and takes the first match. A missing name throws
        ' inside the step, and RunWizard records that as a failure.
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    Private Shared Function Elements(ByVal f As Form) As ListView
        Return Control(Of ListView)(f, "IDC_ELEMENTS")
    End Function

    ''' <summary>Calls a handler of the form's own, as the event would.</summary>
    Private Shared Sub Raise(ByVal f As Form, ByVal handler As String, ByVal ParamArray args() As Object)
        ' Handlers are private instance methods looked up by name; if none has that name,
        ' GetMethod returns Nothing and the call throws.
        f.GetType().GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, args)
    End Sub

    Private Shared Function Rows(ByVal f As Form) As String
        ' Each row is written as name/type, e.g. "Server1/Mailbox or semaphore thread", joined by
        ' commas in the list's current order, which the sort test relies on.
        Return String.Join(",", Elements(f).Items.Cast(Of ListViewItem)().Select(Function(i) i.Text & "/" & i.SubItems(1).Text))
    End Function

    Private Shared Sub Click(ByVal f As Form, ByVal name As String)
        Control(Of Button)(f, name).PerformClick()
    End Sub

    Private Shared Sub SetText(ByVal f As Form, ByVal name As String, ByVal text As String)
        Control(Of TextBox)(f, name).Text = text
    End Sub

    Private Shared Sub SelectRow(ByVal f As Form, ByVal name As String)
        For Each item As ListViewItem In Elements(f).Items
            ' Selects the exactly named row and clears every other selection, so Edit and Delete
            ' act on that row alone.
            item.Selected = item.Text = name
        Next
    End Sub

    ''' <summary>
    ''' Queues two steps: choose the element kind on the main dialog and press Add, then fill in
    ''' that kind's dialog and press OK.
    ''' </summary>
    Private Sub AddElement(ByVal radio As String, ByVal dialog As String, ByVal fill As Action(Of Form))
        [On]("MenuDlg", Sub(f)
                            Control(Of RadioButton)(f, radio).Checked = True
                            Click(f, "IDC_ADD")
                        End Sub)
        [On](dialog, Sub(f)
                         fill(f)
                         Click(f, "IDOK")
                     End Sub)
    End Sub

    ''' <summary>
    ''' Meant to be queued last: Cancel on the main dialog ends the wizard and so the host run. The
    ''' click sits in Finally, so a failing check still closes the wizard.
    ''' </summary>
    Private Sub CloseWizard(Optional ByVal check As Action(Of Form) = Nothing)
        [On]("MenuDlg", Sub(f)
                            Try
                                If check IsNot Nothing Then check(f)
                            Finally
                                Click(f, "IDCANCEL")
                            End Try
                        End Sub)
    End Sub

    <Fact>
    Public Sub WizardListsWhatTheProjectHolds()
        ' The list is read when it first appears, before anything changes, so it shows the three
        ' elements from the create sections.
        CloseWizard(Sub(f) seen.Add(Rows(f)))
        RunWizard()
        Assert.Equal("Server1/Mailbox or semaphore thread,Poll1/Polling thread,Shared1/Shared memory", seen(0))
    End Sub

    <Fact>
    Public Sub AddsAMailboxThread()
        AddElement("IDC_MENUSERVER", "ServerDlg", Sub(f)
                                                      ' With type index 4, the asserts expect a
                                                      ' CILLSemaphore extern and a CREATE_MBXSEM_USEM
                                                      ' line, which has no queue sizes unlike Server1's
                                                      ' UMBX line. The proposed name is recorded before
                                                      ' OK.
                                                      Control(Of ComboBox)(f, "IDC_TYPE").SelectedIndex = 4
                                                      seen.Add(Control(Of TextBox)(f, "IDC_NAME").Text)
                                                  End Sub)
        ' Items(3) is the fourth row, the new element after the three existing ones.
        CloseWizard(Sub(f) seen.Add(Elements(f).Items(3).Text))
        RunWizard()
        Assert.Equal(New String() {"Server2", "Server2"}, seen.ToArray())
        Assert.Contains("#include ""Server2.h""", File.ReadAllText(Header()))
        Assert.Contains("extern CILLSemaphore" & vbTab & "Server2;", File.ReadAllText(Header()))
        Assert.Contains("  CREATE_MBXSEM_USEM(Server2, 160, 4096)", File.ReadAllText(Main()))
        ' A Server2.h and Server2.cpp pair is generated, and the .cpp is added to the project
        ' file.
        Assert.Contains(": public CILLSemaphoreThread", File.ReadAllText(Path.Combine(sln.Folder, "rtproc", "Server2.h")))
        Assert.Contains("Server2.cpp", File.ReadAllText(sln.ProjectFile("rtproc")))
    End Sub

    <Fact>
    Public Sub AddsAPollingThreadAndRefusesABadEntry()
        AddElement("IDC_MENUPOLL", "PollDlg", Sub(f)
                                                  ' The priority is left empty and the period is
                                                  ' entered in hex. OK then brings up a message box,
                                                  ' and PollDlg stays open for a second try.
                                                  SetText(f, "IDC_PRIO", "")
                                                  SetText(f, "IDC_PERIOD", "0x20")
                                              End Sub)
        ' Closing the message box returns to PollDlg, which the next step matches again.
        [On]("MessageBoxForm", Sub(f) f.Close())
        [On]("PollDlg", Sub(f)
                            SetText(f, "IDC_PRIO", "0x80")
                            Click(f, "IDOK")
                        End Sub)
        CloseWizard()
        RunWizard()
        ' Hex input is written in decimal: period 0x20 becomes 32 and priority 0x80 becomes 128.
        Assert.Contains("  CREATE_POLL(Poll2, 32, 128, 4096)", File.ReadAllText(Main()))
        Assert.Contains("  DECLARE_POLL(Poll2)", File.ReadAllText(Header()))
        Assert.Contains("::OnPoll(void)", File.ReadAllText(Path.Combine(sln.Folder, "rtproc", "Poll2.cpp")))
    End Sub

    <Fact>
    Public Sub AddsInterruptHandling()
        ' Only the vendor field is set; the other CREATE_INT arguments are the dialog's defaults.
        AddElement("IDC_MENUINT", "IntDlg", Sub(f) SetText(f, "IDC_VEN", "0x8086"))
        CloseWizard()
        RunWizard()
        Assert.Contains("  CREATE_INT(Interrupt1, 5, 1, 0x8086, 0, 130, 4096)", File.ReadAllText(Main()))
        Assert.Contains("  DECLARE_INT(Interrupt1)", File.ReadAllText(Header()))
        Assert.True(File.Exists(Path.Combine(sln.Folder, "rtproc", "Interrupt1.h")))
    End Sub

    <Fact>
    Public Sub AddsSharedMemory()
        ' A size of 2 is written as 2048, so the field counts units of 1024.
        AddElement("IDC_MENUMEM", "MemDlg", Sub(f) SetText(f, "IDC_SIZE", "2"))
        CloseWizard()
        RunWizard()
        Assert.Contains("  CREATE_MEM(Memory1, 2048)", File.ReadAllText(Main()))
        ' Shared memory is defined in the .cpp globals section and declared extern in the header.
        Assert.Contains("CISharedMemory" & vbTab & "Memory1;", File.ReadAllText(Main()))
        Assert.Contains("extern CISharedMemory" & vbTab & "Memory1;", File.ReadAllText(Header()))
    End Sub

    <Fact>
    Public Sub AddsAClientThread()
        ' The timeout is written as typed, as CREATE_CLIENT's second argument.
        AddElement("IDC_MENUCLIENT", "ClientDlg", Sub(f) SetText(f, "IDC_TIMEOUT", "500"))
        CloseWizard()
        RunWizard()
        Assert.Contains("  CREATE_CLIENT(Client1, 500, 160, 4096)", File.ReadAllText(Main()))
        Assert.Contains("::Execute(void)", File.ReadAllText(Path.Combine(sln.Folder, "rtproc", "Client1.cpp")))
    End Sub

    <Fact>
    Public Sub EditsAnElementByButtonAndDoubleClick()
        [On]("MenuDlg", Sub(f)
                            SelectRow(f, "Server1")
                            Click(f, "IDC_EDIT")
                        End Sub)
        [On]("ServerDlg", Sub(f)
                              ' An existing element shows its queue size (32, the second number on
                              ' Server1's line), and its name box is disabled.
                              seen.Add(Control(Of TextBox)(f, "IDC_QSIZE").Text & "," & Control(Of TextBox)(f, "IDC_NAME").Enabled.ToString)
                              SetText(f, "IDC_QSIZE", "64")
                              Click(f, "IDOK")
                          End Sub)
        [On]("MenuDlg", Sub(f)
                            SelectRow(f, "Shared1")
                            ' Edit by double-click: the handler gets Nothing for both arguments,
                            ' so only the selection tells it which row to open.
                            Raise(f, "Dlg_ELEMENTS_DoubleClick", Nothing, Nothing)
                        End Sub)
        [On]("MemDlg", Sub(f)
                           SetText(f, "IDC_SIZE", "16")
                           Click(f, "IDOK")
                       End Sub)
        CloseWizard()
        RunWizard()
        Assert.Equal("32,False", seen(0))
        ' Only Server1's second size changes, from 32 to 64; Shared1 grows from 8192 to 16 × 1024
        ' = 16384.
        Assert.Contains("  CREATE_MBXSEM_UMBX(Server1, 16, 64, 160, 4096)", File.ReadAllText(Main()))
        Assert.Contains("  CREATE_MEM(Shared1, 16384)", File.ReadAllText(Main()))
    End Sub

    <Fact>
    Public Sub DeletesAnElementAfterAsking()
        ' Server2 is added first, so the delete removes an element that has generated files.
        AddElement("IDC_MENUSERVER", "ServerDlg", Sub(f) Control(Of ComboBox)(f, "IDC_TYPE").SelectedIndex = 4)
        [On]("MenuDlg", Sub(f)
                            ' Confirms Server2 reached the .cpp before the delete, so its absence
                            ' later shows it was removed.
                            seen.Add(File.ReadAllText(Main()).Contains("CILLSemaphore" & vbTab & "Server2;").ToString)
                            SelectRow(f, "Server2")
                            Click(f, "IDC_DELELEMENT")
                        End Sub)
        ' Answering No keeps Server2; setting DialogResult closes the modal message box.
        [On]("MessageBoxForm", Sub(f) f.DialogResult = DialogResult.No)
        [On]("MenuDlg", Sub(f)
                            SelectRow(f, "Server2")
                            Elements(f).Focus()
                            ' The second try uses the Delete key through the list's KeyUp handler,
                            ' with focus on the list as a real key press would have it.
                            Raise(f, "Dlg_ELEMENTS_KeyUp", Nothing, New KeyEventArgs(Keys.Delete))
                        End Sub)
        [On]("MessageBoxForm", Sub(f) f.DialogResult = DialogResult.Yes)
        CloseWizard(Sub(f) seen.AddRange(Elements(f).Items.Cast(Of ListViewItem)().Select(Function(i) i.Text)))
        RunWizard()
        ' seen holds "True" from the file check, then the rows left after the delete: the original
        ' three.
        Assert.Equal(New String() {"True", "Server1", "Poll1", "Shared1"}, seen.ToArray())
        ' Server2 must be gone from the source, the header and the project file, and its generated
        ' files must be deleted from the folder.
        For Each name As String In New String() {Main(), Header(), sln.ProjectFile("rtproc")}
            Assert.DoesNotContain("Server2", File.ReadAllText(name))
        Next
        Assert.Empty(Directory.GetFiles(Path.Combine(sln.Folder, "rtproc"), "Server2.*"))
    End Sub

    <Fact>
    Public Sub SortsByEitherColumnAlsoWhileAdding()
        ' Sorts by the type column first, then by name. Each pass then adds a client with its
        ' dialog left at the defaults.
        For Each column As Integer In New Integer() {1, 0}
            ' Each queued lambda captures sortBy, which is declared inside the loop, so it keeps
            ' its own pass's column.
            Dim sortBy As Integer = column
            [On]("MenuDlg", Sub(f)
                                Raise(f, "Dlg_ELEMENTS_ColumnClick", Elements(f), New ColumnClickEventArgs(sortBy))
                                seen.Add(Rows(f))
                            End Sub)
            AddElement("IDC_MENUCLIENT", "ClientDlg", Sub(f)
                                                      End Sub)
        Next
        CloseWizard(Sub(f) seen.Add(Rows(f)))
        RunWizard()
        ' Sorting the unchanged list by type gives its original order. After Client1 is added,
        ' sorting by name puts it first. Client2, added while the list is sorted by name, is
        ' placed in order rather than at the end.
        Assert.Equal(New String() {"Server1/Mailbox or semaphore thread,Poll1/Polling thread,Shared1/Shared memory", _
                                   "Client1/Client thread,Poll1/Polling thread,Server1/Mailbox or semaphore thread,Shared1/Shared memory", _
                                   "Client1/Client thread,Client2/Client thread,Poll1/Polling thread,Server1/Mailbox or semaphore thread,Shared1/Shared memory"}, _
                     seen.ToArray())
    End Sub

    <Fact>
    Public Sub HelpOpensByButtonAndF1()
        ' The help viewer is replaced by a shell script that appends its arguments to help.log, so
        ' each help request becomes one line.
        Dim log As String = Path.Combine(sln.Folder, "help.log"), viewer As String = Path.Combine(sln.Folder, "viewer.sh")
        File.WriteAllText(viewer, "#!/bin/sh" & vbLf & "echo ""$@"" >> '" & log & "'" & vbLf)
        ' The script has to be executable; the test then points MONO_HELP_VIEWER at it for this
        ' process.
        Diagnostics.Process.Start("chmod", "+x " & viewer).WaitForExit()
        Environment.SetEnvironmentVariable("MONO_HELP_VIEWER", viewer)
        ' Each window is asked for help twice: by its Help button and by F1 through its OnKeyUp.
        Dim help As Action(Of Form) = Sub(f)
                                          Click(f, "IDC_MYHELP")
                                          Raise(f, "OnKeyUp", New KeyEventArgs(Keys.F1))
                                      End Sub
        ' The main dialog and both sub-dialogs give 3 windows × 2 requests = 6 lines expected in
        ' the log.
        [On]("MenuDlg", help)
        For Each kind As String() In New String()() {New String() {"IDC_MENUSERVER", "ServerDlg"}, New String() {"IDC_MENUPOLL", "PollDlg"}}
            [On]("MenuDlg", Sub(f)
                                Control(Of RadioButton)(f, kind(0)).Checked = True
                                Click(f, "IDC_ADD")
                            End Sub)
            [On](kind(1), Sub(f)
                              help(f)
                              ' Cancel closes the sub-dialog without adding anything, which the
                              ' final check on Server2 confirms.
                              Click(f, "IDCANCEL")
                          End Sub)
        Next
        CloseWizard()
        RunWizard()
        ' The viewer runs as separate processes that may finish after the wizard closes, so the
        ' log is polled for up to 10 seconds until it has 6 lines.
        Dim until As DateTime = DateTime.Now.AddSeconds(10)
        While (Not File.Exists(log) OrElse File.ReadAllLines(log).Length < 6) And DateTime.Now < until
            Threading.Thread.Sleep(50)
        End While
        ' Each line must end with the help page name, so every request pointed at
        ' INtimeAddin100.html.
        Assert.Equal(6, File.ReadAllLines(log).Count(Function(l) l.EndsWith("INtimeAddin100.html")))
        Assert.DoesNotContain("Server2", File.ReadAllText(Main()))
    End Sub
End Class
