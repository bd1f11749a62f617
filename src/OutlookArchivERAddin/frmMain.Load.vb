' Fills the main form's controls from saved settings first, then lets command-line switches
' override them, so a switch that is given wins over the stored value. Between those two passes it
' shows the form, loads the Outlook folder tree when the Archive tab is selected and the tree is
' empty, and creates the archive directory if it is missing. Switches can choose the save format,
' the option boxes, a date range and the folders to check in the tree. With /an the form's button
' handlers run without user input, and /anx then quits Outlook. AllNodes flattens the tree for the
' folder lookups and is rebuilt on every call, so the next search sees nodes added while folders
' are expanded.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The wait cursor stays on for the whole load and is restored at the end. Many control values
    ''' are set twice, once from settings and later from switches.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Cursor = Cursors.WaitCursor
        Dim aStr() As String
        Dim aFolders() As String
        Dim bolFoundFolder As Boolean
        Dim lngCount As Long
        Dim lngCount2 As Long
        Dim i As Integer
        Dim lngDaysBack As Long
        Dim strTmp As String
        strTmp = GetSetting(strAppName, "Settings", "DefaultSave", 1)
        SetNumeric(txtMaxSubjectLen.Handle)
        TreeView1.TreeViewNodeSorter = New TreeNodeSorter
        Status_Folder = txtData1
        Status_Item = txtData2
        Status_Attachment = txtData3
        ' StatusMsg is the third item of the status strip (index 2). It receives the Ready message
        ' once loading is done.
        StatusMsg = StatusStrip1.Items(2)

        If bolAuthorized Then
            If CLng(GetSetting(strAppName, "Settings", "ShowSplash", 1)) = 1 Then
            End If
        End If
        ComboBox1.Items.Add("Text Only (*.txt)")
        ComboBox1.Items.Add("RTF Text Format (*.rtf)")
        ComboBox1.Items.Add("Outlook Template (*.oft)")
        ComboBox1.Items.Add("Message Format (*.msg)")
        ComboBox1.Items.Add("HTML Text Format (*.rtf)")
        ComboBox1.SelectedIndex = 1

        ' The saved DefaultSave index replaces the index 1 chosen just above. It is a position
        ' among the five entries added here, 0 for text through 4 for HTML.
        ComboBox1.SelectedIndex = CLng(GetSetting(strAppName, "Settings", "DefaultSave", 1))

        ' Nine flags are made, indexes 0 to 8. Indexes 0 to 3 follow the combo order (txt, rtf,
        ' oft, msg), 4 to 7 take doc, html, vcard and vcal, and index 8 stays False. Each flag is
        ' set when its -s switch appears anywhere in the command line, in any case.
        ReDim bolShowExportedFile(8)
        bolShowExportedFile(4) = InStr(LCase(Command), "-sdoc") > 0
        bolShowExportedFile(5) = InStr(LCase(Command), "-shtml") > 0
        bolShowExportedFile(3) = InStr(LCase(Command), "-smsg") > 0
        bolShowExportedFile(1) = InStr(LCase(Command), "-srtf") > 0
        bolShowExportedFile(2) = InStr(LCase(Command), "-soft") > 0
        bolShowExportedFile(0) = InStr(LCase(Command), "-stxt") > 0
        bolShowExportedFile(7) = InStr(LCase(Command), "-svcal") > 0
        bolShowExportedFile(6) = InStr(LCase(Command), "-svcard") > 0
        ' Stored values come back as strings and are converted here. A default applies when a key
        ' has never been saved, such as 255 for the subject length.
        intMaxSubjectLen = CLng(GetSetting(strAppName, "Settings", "MaxSubjectLen", 255))
        txtMaxSubjectLen.Text = intMaxSubjectLen
        chkEnablePublicFolders.Checked = CBool(GetSetting(strAppName, "Settings", "EnablePublicFolders", False))
        chkDeleteAttachments.Checked = CBool(GetSetting(strAppName, "Settings", "RemoveAttachments", True))
        chkDeleteMsg1.Checked = CBool(GetSetting(strAppName, "Settings", "DeleteItems", True))
        chkDeleteMsg2.Checked = CBool(GetSetting(strAppName, "Settings", "DeleteFolders", True))
        chkExtractAttachments.Checked = CBool(GetSetting(strAppName, "Settings", "ExtractAttachments", True))
        chkRecurseFolders.Checked = CBool(GetSetting(strAppName, "Settings", "AutoRecurse", True))
        chkIncludeSenderName1.Checked = CBool(GetSetting(strAppName, "Settings", "IncludeSenderName", True))
        chkIncludeSenderName2.Checked = CBool(GetSetting(strAppName, "Settings", "PrefixSenderName", True))
        chkVCardCal.Checked = CBool(GetSetting(strAppName, "Settings", "UseVCalVCard", True))
        txtExtendedAttributesCfgFile.Text = GetSetting(strAppName, "Settings", "ExtAttrCfgFile", "")
        chkCreateExtendedAttributesFile.Checked = CBool(GetSetting(strAppName, "Settings", "ExtractExtAttr", True))
        ' ExistingFile selects one of three option buttons. A stored value outside 0 to 2 leaves
        ' all of them as designed.
        Select Case CLng(GetSetting(strAppName, "Settings", "ExistingFile", 2))
            Case 0
                optExistingFiles1.Checked = True
            Case 1
                optExistingFiles2.Checked = True
            Case 2
                optExistingFiles3.Checked = True
        End Select
        ' MaxDate is set before any Value, so a start later than the current moment cannot be
        ' picked.
        DateTimePicker1.MaxDate = Now
        'relative to Jan 1 of last year
        If DateDiff("d", DateSerial(Year(Now), 1, 1), Now) < 30 Then
            'if there are less tha 30 days this year use last year
            DateTimePicker1.Value = DateSerial(Year(Now) - 1, 1, 1)
        Else
            ' For example, on the 20th of January the difference is 19 days, under 30, so the
            ' start is January 1 of last year. On the 15th of February it is 45 days, so January 1
            ' of this year is used.
            DateTimePicker1.Value = DateSerial(Year(Now), 1, 1)
        End If

        'relative to end of today
        DateTimePicker2.MaxDate = Now.AddMonths(1)
        ' MaxDate was raised a month just above so that the current moment cannot fall past a
        ' MaxDate left from an earlier time and be rejected. The cap to Now that follows reads a
        ' slightly later Now, which is not before this Value.
        DateTimePicker2.Value = Now
        DateTimePicker2.MaxDate = Now

        SetDatePicker()

        Call InitFormItems()
        ' The resize handlers are called directly with Nothing for both arguments, so they must
        ' not rely on sender or e.
        Call Panel1_Resize(Nothing, Nothing)
        Call TabPage1_Resize(Nothing, Nothing)
        ' Showing the form and pumping messages lets it paint before the folder load, which may
        ' take a while.
        Me.Show()
        Application.DoEvents()
        TextBox1.Text = GetSetting(strAppName, "Settings", "Location", "")

        TabControl1.SelectTab(SelectedTab)
        Application.DoEvents()
        If SelectedTab = Tabs.Archive And TreeView1.Nodes.Count = 0 Then
            ' bolAnalyzing is True only while LoadOutlookFolders runs.
            bolAnalyzing = True
            LoadOutlookFolders()
            bolAnalyzing = False
            Application.DoEvents()
            Me.Refresh()
        End If

        If Trim(strArchiveDirectory) <> "" Then
            If Not My.Computer.FileSystem.DirectoryExists(strArchiveDirectory) Then
                My.Computer.FileSystem.CreateDirectory(strArchiveDirectory)
            End If

            ' Existence is checked again after the creation attempt. If the folder is still
            ' missing, a message is shown, but loading continues.
            If Not My.Computer.FileSystem.DirectoryExists(strArchiveDirectory) Then
                MsgBox("Error creating Mail Archive Directory " & strArchiveDirectory & ".  Please make sure you have the proper permission or you are logged onto the network if using a network share.", MsgBoxStyle.Critical, "Outlook Archiver")
            End If
        End If
        ' TextBox1 ends up holding strArchiveDirectory, replacing the stored Location read
        ' earlier, even when it is blank.
        TextBox1.Text = strArchiveDirectory
        StatusMsg.Text = "Ready!"

        bolDateSelected = False
        If InStr(LCase(Command), "/rm") > 0 Then
            Me.WindowState = FormWindowState.Minimized
        End If
        ' GetArg reports whether the named switch is present and leaves its value in strTmp, which
        ' the branches below read.
        If GetArg("al", strTmp, "/") Then
            TextBox1.Text = strTmp
        End If
        ' The format may be given as an index or an extension. Anything else, such as 4 or html,
        ' falls back to index 1, RTF.
        If GetArg("fmt", strTmp, "/") Then
            If strTmp = "0" Or strTmp = "txt" Then
                ComboBox1.SelectedIndex = 0
            ElseIf strTmp = "1" Or strTmp = "rtf" Then
                ComboBox1.SelectedIndex = 1
            ElseIf strTmp = "2" Or strTmp = "oft" Then
                ComboBox1.SelectedIndex = 2
            ElseIf strTmp = "3" Or strTmp = "msg" Then
                ComboBox1.SelectedIndex = 3
            Else
                ComboBox1.SelectedIndex = 1
            End If
        End If
        ' InStr finds a switch anywhere, so /ax also matches /axn. Each negative form is tested
        ' after its positive one, which leaves the box cleared with /axn. The same order holds for
        ' /ak, /ds, /df and /as.
        If InStr(LCase(Command), "/ax") > 0 Then
            chkExtractAttachments.Checked = True
        End If

        If InStr(LCase(Command), "/axn") > 0 Then
            chkExtractAttachments.Checked = False
        End If

        If InStr(LCase(Command), "/ak") > 0 Then
            chkDeleteAttachments.Checked = True
        End If

        If InStr(LCase(Command), "/akn") > 0 Then
            chkDeleteAttachments.Checked = False
        End If

        If InStr(LCase(Command), "/ds") > 0 Then
            chkDeleteMsg1.Checked = True
        End If

        If InStr(LCase(Command), "/dsn") > 0 Then
            chkDeleteMsg1.Checked = False
        End If

        If InStr(LCase(Command), "/df") > 0 Then
            chkDeleteMsg2.Checked = True
        End If

        If InStr(LCase(Command), "/dfn") > 0 Then
            chkDeleteMsg2.Checked = False
        End If

        If InStr(LCase(Command), "/as") > 0 Then
            chkRecurseFolders.Checked = True
        End If

        If InStr(LCase(Command), "/asn") > 0 Then
            chkRecurseFolders.Checked = False
        End If

        ' /sn also matches /snn and /snp. With /snn this block first sets the boxes and the next
        ' block clears both. /snp turns the prefix box on, and plain /sn turns it off.
        If InStr(LCase(Command), "/sn") > 0 Then
            chkIncludeSenderName1.Checked = True
            If InStr(LCase(Command), "/snp") > 0 Then
                chkIncludeSenderName2.Checked = True
            Else
                chkIncludeSenderName2.Checked = False
            End If
        End If

        If InStr(LCase(Command), "/snn") > 0 Then
            chkIncludeSenderName1.Checked = False
            chkIncludeSenderName2.Checked = False
        End If

        ' When both are given, /fr wins, because /fs is tested only in the ElseIf.
        If InStr(LCase(Command), "/fr") > 0 Then
            optExistingFiles1.Checked = True
        ElseIf InStr(LCase(Command), "/fs") > 0 Then
            optExistingFiles2.Checked = True
        End If

        ' /aa ignores /ads and /ade and runs both dates out to the pickers' limits.
        If InStr(LCase(Command), "/aa") > 0 Then
            DateTimePicker1.Value = DateTimePicker1.MinDate
            DateTimePicker2.Value = DateTimePicker2.MaxDate
            bolDateSelected = True
            SetDatePicker()
        Else
            ' -1 means no day count was given. A numeric /ads is stored as its absolute value, so
            ' 7 and -7 both mean seven days back.
            lngDaysBack = -1
            If GetArg("ads", strTmp, "/") Then
                If IsDate(strTmp) Then
                    ' A date is accepted only as month-day-year split by hyphens: parts 0, 1 and 2
                    ' become month, day and year. A date that passes IsDate but uses another
                    ' separator yields fewer than three parts and gets the error below.
                    aStr = Split(strTmp, "-")
                    ' On Error Resume Next stays in force for the rest of this procedure. Any
                    ' later run-time error, such as a value outside a picker's range, is skipped
                    ' and the next statement runs.
                    On Error Resume Next
                    lngCount = UBound(aStr)
                    If lngCount = 2 Then
                        strTmp = DateSerial(aStr(2), aStr(0), aStr(1))
                        If IsDate(strTmp) Then
                            DateTimePicker1.Value = strTmp
                            bolDateSelected = True
                        Else
                            MsgBox("Error:  /ads is an invalid Date", MsgBoxStyle.OkOnly)
                        End If
                    Else
                        MsgBox("Error:  /ads is an invalid Date or number", MsgBoxStyle.OkOnly)
                    End If
                ElseIf IsNumeric(strTmp) Then
                    lngDaysBack = Math.Abs(CLng(strTmp))
                Else
                    MsgBox("Error:  /ads is an invalid Date or number", MsgBoxStyle.OkOnly)
                End If
            End If

            If GetArg("ade", strTmp, "/") Then
                If IsDate(strTmp) Then
                    aStr = Split(strTmp, "-")
                    On Error Resume Next
                    lngCount = UBound(aStr)
                    If lngCount = 2 Then
                        strTmp = DateSerial(aStr(2), aStr(0), aStr(1))
                        If IsDate(strTmp) Then
                            DateTimePicker2.Value = strTmp
                            bolDateSelected = True
                        Else
                            MsgBox("Error:  /ade is an invalid Date", MsgBoxStyle.OkOnly)
                        End If
                        If lngDaysBack > -1 Then
                            ' A numeric /ads counts back from the end date chosen by /ade.
                            DateTimePicker1.Value = DateAdd("d", -lngDaysBack, DateTimePicker2.Value)
                        End If
                    Else
                        MsgBox("Error:  /ade is an invalid Date or number", MsgBoxStyle.OkOnly)
                    End If
                ElseIf IsNumeric(strTmp) Then
                    ' With /ads 7 and /ade 1, the end is one day back and the start is eight days
                    ' back. The days count back from MaxDate, the current moment, as a later Now
                    ' could already be past it.
                    DateTimePicker2.Value = DateAdd("d", -Math.Abs(CLng(strTmp)), DateTimePicker2.MaxDate)
                    If lngDaysBack > -1 Then
                        DateTimePicker1.Value = DateAdd("d", -lngDaysBack, DateTimePicker2.Value)
                    End If
                Else
                    MsgBox("Error:  /ade is an invalid Date or number", MsgBoxStyle.OkOnly)
                End If
            ElseIf lngDaysBack > -1 Then
                ' With /ads alone, the start is that many days before the end picker's value,
                ' which is the current moment set earlier. For example, /ads 30 gives a 30-day
                ' range ending now.
                DateTimePicker1.Value = DateAdd("d", -lngDaysBack, DateTimePicker2.Value)
            End If

            ' A reversed range is only reported. Both pickers keep their values.
            If DateTimePicker1.Value > DateTimePicker2.Value Then
                MsgBox("Error:  Invalid Date range. /ads value is greater than the /ade value.")
            End If
            SetDatePicker()
        End If

        If GetArg("af", strTmp, "/") Then
            ' Folders are separated by "|" and matched against the paths of all nodes without regard
            ' to case.
            aFolders = Split(strTmp, "|")
            For lngCount = LBound(aFolders) To UBound(aFolders)
                If Trim(aFolders(lngCount)) <> "" Then
                    bolFoundFolder = False
                    ' AllNodes() rebuilds the whole list on each call: once for this loop bound,
                    ' which VB evaluates once, and again for every indexed access.
                    For i = 0 To AllNodes().Count - 1
                        If LCase(AllNodes()(i).FullPath) = LCase(aFolders(lngCount)) Then
                            AllNodes()(i).Checked = True
                            bolFoundFolder = True
                            ' SelectedNode is set first; the handler gets Nothing for its sender.
                            If chkRecurseFolders.Checked Then
                                TreeView1.SelectedNode = AllNodes()(i)
                                Call TreeView1_AfterCheck(Nothing, New TreeViewEventArgs(TreeView1.SelectedNode))
                            End If
                        End If
                    Next i
                    If Not bolFoundFolder Then
                        ' When no node has the full path, the path is walked prefix by prefix,
                        ' split on the backslash that TreeView uses by default in FullPath. A\B\C
                        ' tries A, then A\B, then A\B\C, and every prefix found is checked.
                        aStr = Split(aFolders(lngCount), "\")
                        For lngCount2 = LBound(aStr) To UBound(aStr)
                            If lngCount2 = LBound(aStr) Then
                                strTmp = aStr(lngCount2)
                            Else
                                strTmp = strTmp & "\" & aStr(lngCount2)
                            End If
                            For i = 0 To AllNodes().Count - 1
                                If LCase(AllNodes()(i).FullPath) = LCase(strTmp) Then
                                    AllNodes()(i).Checked = True
                                    ' This is True only when the matched prefix is the whole
                                    ' requested path.
                                    bolFoundFolder = lngCount2 = UBound(aStr)
                                    ' A matched prefix that is not the last and has no child nodes
                                    ' is selected and passed to the double-click handler. The next
                                    ' prefix is then searched in a freshly built list, so any
                                    ' nodes added by then can match.
                                    If Not bolFoundFolder And AllNodes()(i).GetNodeCount(False) = 0 Then
                                        TreeView1.SelectedNode = AllNodes()(i)
                                        Call TreeView1_DoubleClick(Nothing, Nothing)
                                    End If
                                    If chkRecurseFolders.Checked Then
                                        ' Only the node for the full path gets the AfterCheck
                                        ' call, not its ancestors.
                                        If bolFoundFolder Then
                                            TreeView1.SelectedNode = AllNodes()(i)
                                            Call TreeView1_AfterCheck(Nothing, New TreeViewEventArgs(TreeView1.SelectedNode))
                                        End If
                                    End If
                                End If
                            Next i
                        Next lngCount2
                    End If
                End If
            Next
        End If

        ' /an is also a substring of /anx and /anl, so either of those alone triggers this block.
        ' Nothing runs unless Command2 is enabled after CheckSetButtons. /anl adds a Command2
        ' click before CommandButton1, and /anx adds CommandButton3 and then quits the Outlook
        ' instance held in _AppOutlook.
        If InStr(LCase(Command), "/an") > 0 Or InStr(LCase(Command), "/anx") > 0 Then
            CheckSetButtons()
            If Command2.Enabled Then
                If InStr(LCase(Command), "/anl") > 0 Then
                    Command2_Click(Nothing, Nothing)
                End If
                Call CommandButton1_Click(Nothing, Nothing)
                If InStr(LCase(Command), "/anx") > 0 Then
                    CommandButton3_Click(Nothing, Nothing)
                    CType(_AppOutlook, Microsoft.Office.Interop.Outlook._Application).Quit()
                End If
            End If
        End If
        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' All nodes of the folder tree, each before its subfolders.
    ''' </summary>
    Private Function AllNodes(Optional ByVal colNodes As TreeNodeCollection = Nothing) As List(Of TreeNode)
        ' The function name serves as the result variable. The call with an argument below is a
        ' recursive call, not the variable.
        AllNodes = New List(Of TreeNode)
        ' With no argument, the walk starts at the tree's root nodes.
        For Each tvwNode As TreeNode In If(colNodes, TreeView1.Nodes)
            AllNodes.Add(tvwNode)
            AllNodes.AddRange(AllNodes(tvwNode.Nodes))
        Next
    End Function

End Class
