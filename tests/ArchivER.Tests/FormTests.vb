Imports OutlookArchivERAddin

''' <summary>frmMain as the explorer's toolbar and menus open it on the mailbox.</summary>
Public Class FormTests

    ''' <summary>
    ''' Settings are reset and a fresh mailbox is made. The archive folder is created and saved as
    ''' Location before the host starts, so the form opens with it. objWindow is ByRef so each test
    ''' can close the host in Finally even when an assert fails.
    ''' </summary>
    Private Shared Function OpenFromToolbar(ByVal strButton As String, ByRef objWindow As OutlookHost.ExplorerWindow) As frmMain
        TestHost.ClearSettings()
        Dim strBox As String = TestHost.MakeMailbox()
        Dim strArchive As String = Path.Combine(Path.GetDirectoryName(strBox), "archive")
        Directory.CreateDirectory(strArchive)
        SaveSetting("ArchivER", "Settings", "Location", strArchive)
        objWindow = TestHost.Start(strBox)
        TestHost.Click(objWindow, strButton)
        Return TestHost.OpenForm()
    End Function

    Private Shared Function Node(ByVal frm As frmMain, ByVal strPath As String) As TreeNode
        ' The search runs on the UI thread through TestHost.Ui. It matches on FullPath (store and
        ' folders joined by backslashes) and gives Nothing when no node matches, which lets tests
        ' assert that a folder is gone.
        Return TestHost.Ui(Function() AllNodes(frm.TreeView1.Nodes).FirstOrDefault(Function(n) n.FullPath = strPath))
    End Function

    ''' <summary>Selects the folder, then Select All of the tree's menu.</summary>
    Private Shared Sub SelectAllUnder(ByVal frm As frmMain, ByVal strPath As String)
        ' Text1 (the tree menu's reload) is clicked before Select All. That loads the subfolders
        ' of the selected folder first, so Select All also reaches folders that were not yet
        ' shown.
        TestHost.Ui(Sub()
                        frm.TreeView1.SelectedNode = Node(frm, strPath)
                        frm.Text1ToolStripMenuItem.PerformClick()
                        frm.SelectAllToolStripMenuItem.PerformClick()
                    End Sub)
    End Sub

    Private Shared Sub DoubleClick(ByVal frm As frmMain, ByVal strPath As String)
        TestHost.Ui(Sub()
                        frm.TreeView1.SelectedNode = Node(frm, strPath)
                        ' OnDoubleClick is protected, so it is called by reflection to raise
                        ' DoubleClick without a real mouse.
                        GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frm.TreeView1, {EventArgs.Empty})
                    End Sub)
    End Sub

    ''' <summary>Clicks the folder's checkbox: it takes the state, then the tree raises NodeMouseClick.</summary>
    Private Shared Sub ClickCheckBox(ByVal frm As frmMain, ByVal strPath As String, ByVal bolChecked As Boolean)
        ' The node's Checked state is set first and only then is NodeMouseClick raised. This is
        ' the order of a real checkbox click, so the handler sees the new state.
        TestHost.Ui(Sub()
                        Dim tnFolder As TreeNode = Node(frm, strPath)
                        tnFolder.Checked = bolChecked
                        GetType(TreeView).GetMethod("OnNodeMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frm.TreeView1, {New TreeNodeMouseClickEventArgs(tnFolder, MouseButtons.Left, 1, 0, 0)})
                    End Sub)
    End Sub

    Private Shared Function AllNodes(ByVal colNodes As TreeNodeCollection) As IEnumerable(Of TreeNode)
        ' Flattens the tree depth-first, each node before its children. Node and the Checked
        ' checks use it to search every level.
        Return colNodes.Cast(Of TreeNode)().SelectMany(Function(n) {n}.Concat(AllNodes(n.Nodes)))
    End Function

    <Fact>
    Public Sub SelectionTabLoadsTheStoresAndFolders()
        Dim objWindow As OutlookHost.ExplorerWindow = Nothing
        Dim frm As frmMain = OpenFromToolbar("Archive", objWindow)
        Try
            ' The Archive button opens the form on tab 0, the selection tab.
            Assert.Equal(0, TestHost.Ui(Function() frm.TabControl1.SelectedIndex))
            ' Stores are listed in alphabetical order.
            Assert.Equal({"Archive Folders", "Personal Folders"}, TestHost.Ui(Function() frm.TreeView1.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray()))
            Assert.Equal({"Calendar", "Contacts", "Deleted Items", "Inbox"}, TestHost.Ui(Function() frm.TreeView1.Nodes(1).Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray()))
            ' Each folder's image shows its kind: store 11, Inbox 7, Deleted Items 6, Calendar 1,
            ' Contacts 2.
            Assert.Equal(11, Node(frm, "Personal Folders").ImageIndex)
            Assert.Equal(7, Node(frm, "Personal Folders\Inbox").ImageIndex)
            Assert.Equal(6, Node(frm, "Personal Folders\Deleted Items").ImageIndex)
            Assert.Equal(1, Node(frm, "Personal Folders\Calendar").ImageIndex)
            Assert.Equal(2, Node(frm, "Personal Folders\Contacts").ImageIndex)

            ' Public Folders only with its checkbox.
            TestHost.Ui(Sub()
                            ' Setting the checkbox alone is not enough; Command1 reloads the
                            ' stores, and only then does Public Folders appear.
                            frm.chkEnablePublicFolders.Checked = True
                            frm.Command1.PerformClick()
                        End Sub)
            Assert.NotNull(Node(frm, "Public Folders"))
        Finally
            TestHost.Close(objWindow)
        End Try
    End Sub

    <Fact>
    Public Sub TreeMenuExpandsSelectsDeselectsAndReloads()
        Dim objWindow As OutlookHost.ExplorerWindow = Nothing
        Dim frm As frmMain = OpenFromToolbar("Archive", objWindow)
        Try
            ' Subfolders are loaded only on demand, so Inbox starts with no child nodes.
            Assert.Empty(Node(frm, "Personal Folders\Inbox").Nodes)
            ' A double-click on a folder with no subfolders shown loads them.
            DoubleClick(frm, "Personal Folders\Inbox")
            Assert.NotNull(Node(frm, "Personal Folders\Inbox\Projects"))
            ' Again, answered Yes: the folders are loaded once more, not twice. On a store, its folders gone from the mailbox go.
            TestHost.Answer("Reload the folders?", DialogResult.Yes)
            DoubleClick(frm, "Personal Folders\Inbox")
            ' Single proves the reload replaced Projects rather than adding a second copy.
            Assert.Single(Node(frm, "Personal Folders\Inbox").Nodes)
            ' Removing the folder from disk and double-clicking the store shows that a reload also
            ' drops nodes whose folder no longer exists.
            Directory.Delete(Path.Combine(Environment.GetEnvironmentVariable("OUTLOOK_MAILBOX"), "Personal Folders/Deleted Items"), True)
            DoubleClick(frm, "Personal Folders")
            Assert.Null(Node(frm, "Personal Folders\Deleted Items"))
            ' A folder whose node has no usable Tag is found by its path.
            Assert.Equal("\\Personal Folders\Inbox", TestHost.Ui(Function()
                                                                     frm.TreeView1.SelectedNode = Node(frm, "Personal Folders\Inbox")
                                                                     ' An empty Tag makes GetSelectedTreeFolder fall back
                                                                     ' to the node's path. The result's FolderPath has
                                                                     ' two leading backslashes.
                                                                     frm.TreeView1.SelectedNode.Tag = ""
                                                                     Return frm.GetSelectedTreeFolder().FolderPath
                                                                 End Function))
            ' With no folder selected, Select All and Reload do nothing.
            TestHost.Ui(Sub()
                            frm.TreeView1.SelectedNode = Nothing
                            ' With no selected node, both menu items must return without error and
                            ' change nothing.
                            frm.SelectAllToolStripMenuItem.PerformClick()
                            frm.Text1ToolStripMenuItem.PerformClick()
                        End Sub)

            SelectAllUnder(frm, "Personal Folders")
            Assert.True(Node(frm, "Personal Folders\Inbox\Projects").Checked)
            Assert.True(Node(frm, "Personal Folders\Calendar").Checked)
            ' The third status-strip item reports Ready once Select All has finished.
            Assert.Contains("Ready", TestHost.Ui(Function() frm.StatusStrip1.Items(2).Text))

            TestHost.Ui(Sub() frm.DeSelectAllToolStripMenuItem.PerformClick())
            Assert.False(AllNodes(frm.TreeView1.Nodes).Any(Function(n) n.Checked))

            ' With Auto Recurse, checking a folder checks its subfolders.
            TestHost.Ui(Sub() frm.chkRecurseFolders.Checked = True)
            ' With Auto Recurse on, checking Inbox also checks the loaded Projects subfolder.
            ClickCheckBox(frm, "Personal Folders\Inbox", True)
            Assert.True(Node(frm, "Personal Folders\Inbox\Projects").Checked)

            ' Without it, a folder clicked off and the box answered Yes de-selects its subfolders; so does one
            ' unchecked after an archive was not confirmed.
            TestHost.Answer("De-select ALL Folders", DialogResult.Yes)
            TestHost.Answer("Are you sure you want to archive", DialogResult.No)
            TestHost.Ui(Sub() frm.chkRecurseFolders.Checked = False)
            ClickCheckBox(frm, "Personal Folders\Inbox", False)
            Assert.False(Node(frm, "Personal Folders\Inbox\Projects").Checked)
            SelectAllUnder(frm, "Personal Folders\Inbox")
            TestHost.Ui(Sub()
                            ' After the archive is declined, Inbox is unchecked in code rather
                            ' than by a click. This still raises the de-select prompt.
                            frm.CommandButton1.PerformClick()
                            Node(frm, "Personal Folders\Inbox").Checked = False
                        End Sub)
            ' The prompt is counted twice: once for the click at 544 and once for the uncheck at
            ' 549.
            Assert.Equal(2, TestHost.colAnswered.Where(Function(s) s.StartsWith("De-select ALL Folders and Items below 'Inbox'")).Count())
            Assert.False(Node(frm, "Personal Folders\Inbox\Projects").Checked)

            ' Refresh rebuilds the tree, so Projects, which was loaded on demand, is no longer
            ' there.
            TestHost.Ui(Sub() frm.RefreshToolStripMenuItem.PerformClick())
            Assert.Null(Node(frm, "Personal Folders\Inbox\Projects"))
        Finally
            TestHost.Close(objWindow)
        End Try
    End Sub

    <Fact>
    Public Sub StopEndsTheSessionPartWay()
        Dim objWindow As OutlookHost.ExplorerWindow = Nothing
        Dim frm As frmMain = OpenFromToolbar("Archive", objWindow)
        Dim strBox As String = Environment.GetEnvironmentVariable("OUTLOOK_MAILBOX")
        Dim strArchive As String = GetSetting("ArchivER", "Settings", "Location", "")
        ' 300 extra items dated yesterday make the archive long enough to be stopped part-way.
        ' Their names end in ".item", so the count at 594 includes them.
        For i As Integer = 1 To 300
            File.WriteAllText(Path.Combine(strBox, "Archive Folders/Old Mail/" & i & ".mail.item"), "Type: MailItem" & vbLf & "Subject: Mail " & i & vbLf & "ReceivedTime: " & Format(Now.AddDays(-1), "yyyy-MM-dd HH:mm") & vbLf & vbLf & "Body" & vbLf)
        Next
        Try
            ' Three answers: Yes to start the archive, Yes to confirm the stop, and OK to the
            ' closing message.
            TestHost.Answer("Are you sure you want to archive", DialogResult.Yes)
            TestHost.Answer("Are you sure you want to stop", DialogResult.Yes)
            TestHost.Answer("Archiving selected folders to", DialogResult.OK)
            ' Old Mail comes first; Stop is clicked once 20 of its items are archived, so Calendar is not reached.
            SelectAllUnder(frm, "Archive Folders\Old Mail")
            SelectAllUnder(frm, "Personal Folders\Calendar")
            TestHost.Ui(Sub()
                            ' The timer is started before the Archive click so it can fire while
                            ' the archive runs. Every 20 ms it checks whether the button reads
                            ' &Stop and at least 20 items are done, then clicks once more to stop.
                            Dim tmrStop As New Timer With {.Interval = 20}
                            AddHandler tmrStop.Tick, Sub()
                                                         If frm.CommandButton1.Text = "&Stop" And frm.ProgressBar2.Value >= 20 Then
                                                             tmrStop.Stop()
                                                             frm.CommandButton1.PerformClick()
                                                         End If
                                                     End Sub
                            tmrStop.Start()
                            frm.CommandButton1.PerformClick()
                        End Sub)
            Assert.Contains(TestHost.colAnswered, Function(s) s.StartsWith("Are you sure you want to stop"))
            Assert.Contains(TestHost.colAnswered, Function(s) s.StartsWith("Archiving selected folders to"))
            Assert.Equal("&Archive", TestHost.Ui(Function() frm.CommandButton1.Text))
            Assert.True(TestHost.Ui(Function() frm.TreeView1.Enabled And frm.TextBox1.Enabled))
            Dim intArchived As Integer = Directory.GetFiles(Path.Combine(strArchive, "Archive Folders/Old Mail")).Length
            ' At least the 20 items before the stop are saved, and fewer than all of Old Mail.
            Assert.InRange(intArchived, 20, 290)
            ' 301 is the 300 added items plus the one item Old Mail already holds. For example, 50
            ' archived leaves 251, which shows each saved item was removed from the source.
            Assert.Equal(301 - intArchived, Directory.GetFiles(Path.Combine(strBox, "Archive Folders/Old Mail"), "*.item").Length)
            ' The stop came before Calendar, so no Personal Folders folder exists in the archive
            ' and its item stays.
            Assert.False(Directory.Exists(Path.Combine(strArchive, "Personal Folders")))
            Assert.True(File.Exists(Path.Combine(strBox, "Personal Folders/Calendar/0001.item")))
            ' The log is closed: every saved file is in it.
            Dim strLog As String = File.ReadAllText(Directory.GetFiles(strArchive, "ArchivER_*.log")(0))
            ' Splitting on the marker gives one more piece than it occurs; for example, 3 entries
            ' give 4 pieces.
            Assert.Equal(intArchived, strLog.Split({"Success: Saved"}, StringSplitOptions.None).Length - 1)
            Assert.Single(Directory.GetFiles(strArchive, "ArchivER_*.xml"))
        Finally
            TestHost.Close(objWindow)
        End Try
    End Sub

    <Fact>
    Public Sub AnalyzeCountsTheCheckedFoldersInTheDateRange()
        Dim objWindow As OutlookHost.ExplorerWindow = Nothing
        Dim frm As frmMain = OpenFromToolbar("Archive", objWindow)
        ' An item that cannot be read at all.
        File.WriteAllText(Path.Combine(Environment.GetEnvironmentVariable("OUTLOOK_MAILBOX"), "Personal Folders/Inbox/0003.item"), "Type: Unknown" & vbLf & vbLf & "Body" & vbLf)
        Try
            SelectAllUnder(frm, "Personal Folders\Inbox")
            TestHost.Ui(Sub()
                            ' Analyze replaces the non-numeric maximum subject length "abc" with
                            ' 255.
                            frm.txtMaxSubjectLen.Text = "abc"
                            frm.Command2.PerformClick()
                        End Sub)
            ' Each label shows a count in the form "(0/n)", where n is what Analyze found in the
            ' checked folders.
            Assert.Equal("Folders (0/2)", TestHost.Ui(Function() frm.LabelStatus1.Text))
            Assert.Equal("Items (0/2)", TestHost.Ui(Function() frm.LabelStatus2.Text))
            Assert.Equal("Attachments (0/1)", TestHost.Ui(Function() frm.LabelStatus3.Text))
            Assert.Equal("Access Failures (0/1)", TestHost.Ui(Function() frm.LabelStatus5.Text))
            Assert.Equal("255", TestHost.Ui(Function() frm.txtMaxSubjectLen.Text))
            Assert.Equal("A&nalyze", TestHost.Ui(Function() frm.Command2.Text))
            ' After Analyze the button is reset and the form is on tab 1.
            Assert.Equal(1, TestHost.Ui(Function() frm.TabControl1.SelectedIndex))
        Finally
            TestHost.Close(objWindow)
        End Try
    End Sub

    <Fact>
    Public Sub SettingsAreSavedOnCloseAndRestoredAndItsButtonsWork()
        Dim objWindow As OutlookHost.ExplorerWindow = Nothing
        ' The Properties button opens the form on tab 2, the settings tab.
        Dim frm As frmMain = OpenFromToolbar("Properties", objWindow)
        Dim strArchive As String = GetSetting("ArchivER", "Settings", "Location", "")
        Dim strAbout As String = Nothing
        Try
            Assert.Equal(2, TestHost.Ui(Function() frm.TabControl1.SelectedIndex))
            Assert.Equal(strArchive, TestHost.Ui(Function() frm.TextBox1.Text))
            ' A typed archive folder that does not exist yet is made.
            TestHost.Ui(Sub()
                            ' CheckSetButtons creates a typed archive folder that does not exist,
                            ' two levels deep. The text is then put back so the saved Location is
                            ' unchanged.
                            frm.TextBox1.Text = Path.Combine(strArchive, "new", "folder")
                            frm.CheckSetButtons()
                            frm.TextBox1.Text = strArchive
                        End Sub)
            Assert.True(Directory.Exists(Path.Combine(strArchive, "new", "folder")))
            TestHost.Ui(Sub()
                            frm.chkVCardCal.Checked = False
                            frm.txtMaxSubjectLen.Text = "40"
                            frm.ComboBox1.SelectedIndex = 0
                            frm.optExistingFiles2.Checked = True
                            frm.Command4.PerformClick()
                            frm.Command5.PerformClick()
                        End Sub)
            Assert.True(TestHost.StandInSaid("Explorer.exe /e, " & strArchive))
            Assert.True(TestHost.StandInSaid("open http://www.archiver-vendor.example/Help/ArchivER/2.1.x/ArchivER.htm"))
            ' The handler is registered before the click so that it reads the About box's title
            ' and closes it as soon as the box is shown.
            TestHost.WhenShown(Of AboutBox1)(Sub(frmAbout)
                                                 strAbout = frmAbout.Text
                                                 frmAbout.Close()
                                             End Sub)
            TestHost.Ui(Sub() frm.Command3.PerformClick())
            Assert.Equal("About OutlookArchivERAddin", strAbout)
            ' CommandButton3 closes the form, which saves the settings. OpenForm then finds no
            ' form.
            TestHost.Ui(Sub() frm.CommandButton3.PerformClick())
            Assert.Null(TestHost.OpenForm())

            ' Opening from the Tools menu makes a new form, which must show each value saved at
            ' close.
            TestHost.Click(objWindow, "&Tools", "Arc&hivER Properties...")
            frm = TestHost.OpenForm()
            Assert.False(TestHost.Ui(Function() frm.chkVCardCal.Checked))
            Assert.Equal("40", TestHost.Ui(Function() frm.txtMaxSubjectLen.Text))
            Assert.Equal(0, TestHost.Ui(Function() frm.ComboBox1.SelectedIndex))
            Assert.True(TestHost.Ui(Function() frm.optExistingFiles2.Checked))
        Finally
            TestHost.Close(objWindow)
        End Try
    End Sub

    <Fact>
    Public Sub AuthorizationTabWithNoSavedCodeAndClear()
        Dim objWindow As OutlookHost.ExplorerWindow = Nothing
        Dim frm As frmMain = OpenFromToolbar("Properties", objWindow)
        Try
            ' Tab 3 is the authorization tab.
            TestHost.Ui(Sub() frm.TabControl1.SelectTab(3))
            Assert.Equal("", TestHost.Ui(Function() frm.txtAuthorizationCode.Text))
            ' With no saved code, the add-in's bolAuthorized flag stays False.
            Assert.False(bolAuthorized)
            TestHost.Ui(Sub()
                            frm.txtAuthorizationCode.Text = "0123456789ABCDEF"
                            ' Clear empties whatever was typed.
                            frm.btnClear.PerformClick()
                        End Sub)
            Assert.Equal("", TestHost.Ui(Function() frm.txtAuthorizationCode.Text))
        Finally
            TestHost.Close(objWindow)
        End Try
    End Sub

End Class
