Imports OutlookArchivERAddin

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs every window on one thread with its own message loop, starts the Outlook host stand-in
''' in this process or as its own process, and makes the mailboxes the tests read.
''' </summary>
Public NotInheritable Class TestHost

    Private Shared objInvoker As Form
    ''' <summary>The texts of the message boxes that were shown, and closed, since the last check.</summary>
    Private Shared ReadOnly colMessages As New List(Of String)
    ''' <summary>The answers for message boxes by the start of their text, and the texts of the boxes so answered.</summary>
    Private Shared ReadOnly dicAnswers As New Dictionary(Of String, DialogResult)
    Public Shared ReadOnly colAnswered As New List(Of String)

    Shared Sub New()
        Dim objReady As New Threading.ManualResetEvent(False)
        Dim frmInvoker As Form = Nothing
        Dim exStart As Exception = Nothing
        ' The thread reaches this class's members only from its message loop, once this constructor no longer waits for it.
        Dim objThread As New Threading.Thread(Sub()
                                                  Try
                                                      frmInvoker = New Form()
                                                      Dim hwnd As IntPtr = frmInvoker.Handle
                                                      ' Nobody answers a message box here: it is noted and closed.
                                                      Dim tmrWatch As New Timer With {.Interval = 250, .Enabled = True}
                                                      AddHandler tmrWatch.Tick, Sub() CloseMessageBoxes()
                                                  Catch ex As Exception
                                                      exStart = ex
                                                  End Try
                                                  objReady.Set()
                                                  If exStart Is Nothing Then System.Windows.Forms.Application.Run()
                                              End Sub)
        objThread.SetApartmentState(Threading.ApartmentState.STA)
        objThread.IsBackground = True
        objThread.Start()
        objReady.WaitOne()
        If exStart IsNot Nothing Then Throw New InvalidOperationException("The window thread did not start", exStart)
        objInvoker = frmInvoker
        Environment.SetEnvironmentVariable("MONO_IOMAP", "all")
        Environment.SetEnvironmentVariable("PATH", Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/shell")) & ":" & Environment.GetEnvironmentVariable("PATH"))
    End Sub

    Private Shared Sub CloseMessageBoxes()
        For Each frmBox As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name.Contains("MessageBox")).ToList()
            Dim fldText As Reflection.FieldInfo = frmBox.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Dim strText As String = If(fldText Is Nothing, "", CStr(fldText.GetValue(frmBox)))
            SyncLock colMessages
                Dim strKey As String = dicAnswers.Keys.FirstOrDefault(Function(k) strText.StartsWith(k))
                If strKey Is Nothing Then
                    colMessages.Add(frmBox.Text & ": " & strText)
                    frmBox.Close()
                Else
                    colAnswered.Add(strText)
                    frmBox.DialogResult = dicAnswers(strKey)
                End If
            End SyncLock
        Next
    End Sub

    ''' <summary>Until the next Close, a message box whose text starts with strText is answered with the result.</summary>
    Public Shared Sub Answer(ByVal strText As String, ByVal objResult As DialogResult)
        SyncLock colMessages
            dicAnswers(strText) = objResult
        End SyncLock
    End Sub

    ''' <summary>Fails when a message box was shown since the last check.</summary>
    Public Shared Sub AssertNoMessageBox()
        SyncLock colMessages
            Dim strShown As String = String.Join(" | ", colMessages)
            colMessages.Clear()
            Assert.True(strShown = "", "A message box was shown: " & strShown)
        End SyncLock
    End Sub

    ''' <summary>Runs the function on the window thread; after two minutes it fails rather than waits on.</summary>
    Public Shared Function Ui(Of T)(ByVal f As Func(Of T)) As T
        If Not objInvoker.InvokeRequired Then Return f()
        Dim objResult As IAsyncResult = objInvoker.BeginInvoke(f)
        If Not objResult.AsyncWaitHandle.WaitOne(120000) Then Throw New TimeoutException("The window thread did not answer")
        Return CType(objInvoker.EndInvoke(objResult), T)
    End Function

    Public Shared Sub Ui(ByVal a As Action)
        Ui(Function()
               a()
               Return True
           End Function)
    End Sub

    ''' <summary>Once a window of type T opens (a modal one too), hands it to the action.</summary>
    Public Shared Sub WhenShown(Of T As Form)(ByVal a As Action(Of T))
        Ui(Sub()
               Dim tmrWait As New Timer With {.Interval = 100}
               AddHandler tmrWait.Tick, Sub()
                                            Dim frmFound As T = System.Windows.Forms.Application.OpenForms.OfType(Of T)().FirstOrDefault()
                                            If frmFound IsNot Nothing AndAlso frmFound.Visible Then
                                                tmrWait.Stop()
                                                a(frmFound)
                                            End If
                                        End Sub
               tmrWait.Start()
           End Sub)
    End Sub

    ''' <summary>A new temporary folder; STANDIN_LOG names a file in it.</summary>
    Public Shared Function NewFolder() As String
        Dim strPath As String = Path.Combine(Path.GetTempPath(), "archiver-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(strPath)
        Environment.SetEnvironmentVariable("STANDIN_LOG", Path.Combine(strPath, "standin.log"))
        Return strPath
    End Function

    ''' <summary>Whether a stand-in of stubs/shell said the text, within 10 seconds.</summary>
    Public Shared Function StandInSaid(ByVal strText As String) As Boolean
        Dim strLog As String = Environment.GetEnvironmentVariable("STANDIN_LOG")
        For i As Integer = 1 To 100
            If File.Exists(strLog) AndAlso File.ReadAllText(strLog).Contains(strText) Then Return True
            Threading.Thread.Sleep(100)
        Next
        Return False
    End Function

    ''' <summary>Two stores, nested folders, items of several types and dates (an appointment next week), an attachment.</summary>
    Public Shared Function MakeMailbox() As String
        Dim strBox As String = Path.Combine(NewFolder(), "mailbox")
        Dim strRecent As String = Format(Now.AddDays(-1), "yyyy-MM-dd HH:mm")
        Item(strBox, "Personal Folders/Inbox/0001.item", "MailItem", "Subject: Quarterly report", "SenderName: Doe, John", "To: me@example.org", "ReceivedTime: " & strRecent, "TransportMessageHeaders: Received: from mail.example.org" & vbLf & " by mx.example.org")
        File.WriteAllText(Path.Combine(strBox, "Personal Folders/Inbox/0001.item.attachments/report.txt"), "1 2 3")
        Item(strBox, "Personal Folders/Inbox/0002.item", "MailItem", "Subject: Lunch?", "SenderName: Roe, Jane", "ReceivedTime: 2001-05-10 12:00")
        Item(strBox, "Personal Folders/Inbox/Projects/0001.item", "PostItem", "Subject: Project notes", "CreationTime: " & strRecent)
        Item(strBox, "Personal Folders/Calendar/0001.item", "AppointmentItem", "Subject: Review of v1.5", "Start: " & Format(Now.AddDays(7), "yyyy-MM-dd HH:mm"), "Location: Room 1")
        File.WriteAllText(Path.Combine(strBox, "Personal Folders/Calendar/.folder"), "DefaultItemType: 1")
        Item(strBox, "Personal Folders/Contacts/0001.item", "ContactItem", "FullName: Ann B. Smith", "Email1Address: john@example.org", "CreationTime: " & strRecent)
        File.WriteAllText(Path.Combine(strBox, "Personal Folders/Contacts/.folder"), "DefaultItemType: 2")
        Item(strBox, "Personal Folders/Deleted Items/0001.item", "MailItem", "Subject: Trash", "ReceivedTime: " & strRecent)
        Item(strBox, "Archive Folders/Old Mail/0001.item", "MailItem", "Subject: Old news", "ReceivedTime: 2001-01-05 10:00")
        Item(strBox, "Public Folders/All Public Folders/0001.item", "PostItem", "Subject: Notice", "CreationTime: " & strRecent)
        Environment.SetEnvironmentVariable("OUTLOOK_MAILBOX", strBox)
        Return strBox
    End Function

    Private Shared Sub Item(ByVal strBox As String, ByVal strFile As String, ByVal strType As String, ByVal ParamArray arrHeaders() As String)
        Dim strPath As String = Path.Combine(strBox, strFile)
        Directory.CreateDirectory(Path.GetDirectoryName(strPath))
        Directory.CreateDirectory(strPath & ".attachments")
        File.WriteAllText(strPath, "Type: " & strType & vbLf & String.Join(vbLf, arrHeaders) & vbLf & vbLf & "Body of " & strFile & vbLf)
    End Sub

    ''' <summary>Saved settings are cleared, so that each start begins from the defaults.</summary>
    Public Shared Sub ClearSettings()
        Try
            DeleteSetting("ArchivER")
        Catch ex As ArgumentException
        End Try
    End Sub

    ''' <summary>Starts the host stand-in in this process and shows its explorer window.</summary>
    Public Shared Function Start(ByVal strBox As String) As OutlookHost.ExplorerWindow
        GetType(frmMain).Assembly.GetType("OutlookArchivERAddin.Globals").GetField("_ThisApplication", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, Nothing)
        Return Ui(Function()
                      Dim objWindow As OutlookHost.ExplorerWindow = OutlookHost.Host.Start(strBox)
                      objWindow.Show()
                      Return objWindow
                  End Function)
    End Function

    ''' <summary>Closes the add-in's forms, then the explorer window; fails when a message box was shown.</summary>
    Public Shared Sub Close(ByVal objWindow As OutlookHost.ExplorerWindow)
        Ui(Sub()
               For Each frmOpen As frmMain In System.Windows.Forms.Application.OpenForms.OfType(Of frmMain)().ToList()
                   frmOpen.Close()
               Next
               objWindow.Close()
           End Sub)
        SyncLock colMessages
            dicAnswers.Clear()
            colAnswered.Clear()
        End SyncLock
        AssertNoMessageBox()
    End Sub

    ''' <summary>Clicks the entry of the explorer's menu or toolbar with that text path.</summary>
    Public Shared Sub Click(ByVal objWindow As OutlookHost.ExplorerWindow, ByVal ParamArray arrPath() As String)
        Ui(Sub() Find(objWindow, arrPath).PerformClick())
    End Sub

    Public Shared Function Find(ByVal objWindow As OutlookHost.ExplorerWindow, ByVal ParamArray arrPath() As String) As ToolStripItem
        Return Ui(Function()
                      Dim colStrips As IEnumerable(Of ToolStrip) = objWindow.Controls.OfType(Of MenuStrip)().Cast(Of ToolStrip)().Concat(objWindow.Controls.OfType(Of FlowLayoutPanel)().First().Controls.OfType(Of ToolStrip)())
                      Dim colItems As IEnumerable(Of ToolStripItem) = colStrips.SelectMany(Function(ts) ts.Items.Cast(Of ToolStripItem)())
                      Dim tsItem As ToolStripItem = Nothing
                      For Each strText As String In arrPath
                          tsItem = colItems.FirstOrDefault(Function(i) i.Text = strText)
                          If tsItem Is Nothing Then Return Nothing
                          If TypeOf tsItem Is ToolStripMenuItem Then colItems = CType(tsItem, ToolStripMenuItem).DropDownItems.Cast(Of ToolStripItem)()
                      Next
                      Return tsItem
                  End Function)
    End Function

    Public Shared Function OpenForm() As frmMain
        Return Ui(Function() System.Windows.Forms.Application.OpenForms.OfType(Of frmMain)().LastOrDefault())
    End Function

    ''' <summary>Runs the host stand-in as its own process, as the README's start does.</summary>
    Public Shared Function RunHost(ByVal strArgs As String) As Integer
        ' Mono reads a backslash in the arguments as an escape, as a shell does.
        Dim objStart As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "OutlookHost.exe") & """ " & strArgs.Replace("\", "\\"))
        objStart.UseShellExecute = False
        Using objProcess As Process = Process.Start(objStart)
            If Not objProcess.WaitForExit(120000) Then
                objProcess.Kill()
                Throw New TimeoutException("The host did not end: " & strArgs)
            End If
            Return objProcess.ExitCode
        End Using
    End Function

End Class
