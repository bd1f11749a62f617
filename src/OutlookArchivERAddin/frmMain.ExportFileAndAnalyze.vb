' Exports a single Outlook item or attachment to disk, and runs the analysis pass over the folders
' checked in the tree. ExportThisFile optionally looks up a matching CDO message through oCDO,
' then saves the item in the requested SaveAs format. If that save fails, it falls back from RTF
' to HTML to TXT and finally to MSG. It applies the existing-file option buttons, passes both
' objects to WriteItemAttributeToExtendedFile, and stamps the file's last-write time with the item
' date. Command2_Click starts or stops an analysis session, and the form-level flags bolArchiving
' and bolAnalyzing decide which applies. A session loads the invalid-character settings, copies
' the checked nodes into TreeViewList and calls AnalyzeSubFolders for each one, then shows the
' running totals in labels and progress bars.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Outlook = Microsoft.Office.Interop.Outlook

Partial Public Class frmMain


    ''' <summary>
    ''' FileName is ByRef, so the caller gets back the path actually used. That path may have gained
    ''' an extension, a sequence number, a subject-based name or a fallback extension.
    ''' </summary>
    Public Sub ExportThisFile(ByRef oInFolderItem As Object, ByRef FileName As String, ByVal FileType As Long, ByVal dItemDate As System.DateTime)

        ' Failing COM calls fall through silently, so success is judged by checking Err.Number and
        ' whether the file exists, never by exceptions.
        On Error Resume Next

        Dim oEntryItem, oCDOEntryItem As Object

        oEntryItem = Nothing
        oCDOEntryItem = Nothing

        oEntryItem = oInFolderItem

        Err.Clear()

        ' There are three lookups, each tried only while the previous one returned Nothing: the
        ' item's StoreID, then the parent folder's StoreID, then EntryID alone. A call that raises
        ' leaves oCDOEntryItem as Nothing.
        If Not oCDO Is Nothing Then
            oCDOEntryItem = oCDO.GetMessage(oEntryItem.EntryID, oEntryItem.StoreID)

            If oCDOEntryItem Is Nothing Then
                oCDOEntryItem = oCDO.GetMessage(oEntryItem.EntryID, oEntryItem.Parent.StoreID)
            End If

            If oCDOEntryItem Is Nothing Then
                oCDOEntryItem = oCDO.GetMessage(oEntryItem.EntryID)
            End If
        End If

        If TypeName(oEntryItem) = "DocumentItem" Then
            ' The name becomes the folder part of FileName plus the subject with invalid
            ' characters replaced. For example, subject "Q1: plan?" gives "Q1_ plan_".
            FileName = FilePathOnly(FileName, "\") & "\" & ToFileNamePart(CStr(oEntryItem.Subject))
            oEntryItem.Attachments(1).SaveAsFile(FileName)
            ' If saving the first attachment produced no file, the document item itself is saved
            ' with its default format.
            If Not My.Computer.FileSystem.FileExists(FileName) Then
                oEntryItem.SaveAs(FileName)
            End If
        Else
            If TypeName(oEntryItem) = "Attachment" Then

                ' The attachment is first written out byte for byte under the given name.
                oEntryItem.SaveAsFile(FileName)

                Select Case LCase(FileExtensionOnly(FileName))
                    ' These Office files are kept as written and the method returns at once. It
                    ' skips the attribute file and the date stamp.
                    Case "xls", "xlt", "doc", "ppt", "dot"
                        oEntryItem = Nothing
                        Exit Sub
                    Case Else
                        oEntryItem = Nothing
                        ' Any other attachment is reopened as an Outlook item so it can be
                        ' re-saved in FileType. If that fails, the method returns and leaves the
                        ' raw file.
                        oEntryItem = _AppOutlook.CreateItemFromTemplate(FileName)
                        If oEntryItem Is Nothing Then Exit Sub 'Let the next procedure handle the error
                        If FileType <> Outlook.OlSaveAsType.olMSG Then
                            Kill(FileName)
                            ' Err is cleared after Kill so that a failed delete is not mistaken
                            ' for a failed save at the Err test below.
                            Err.Clear()
                            FileName = FileNameOnly(FileName) & strSuffix
                            oEntryItem.SaveAs(FileName, FileType)
                        End If
                End Select
            Else

                ' An extension is appended only when the name has none, and olTemplate adds
                ' nothing. For example, "Inbox\Report" with olHTML becomes "Inbox\Report.html".
                If FileExtensionOnly(FileName) = "" Then
                    Select Case FileType
                        Case Outlook.OlSaveAsType.olRTF
                            FileName = FileName & ".rtf"
                        Case Outlook.OlSaveAsType.olTXT
                            FileName = FileName & ".txt"
                        Case Outlook.OlSaveAsType.olMSG
                            FileName = FileName & ".msg"
                        Case Outlook.OlSaveAsType.olDoc
                            FileName = FileName & ".doc"
                        Case Outlook.OlSaveAsType.olHTML
                            FileName = FileName & ".html"
                        Case Outlook.OlSaveAsType.olVCard
                            FileName = FileName & ".vcf"
                        Case Outlook.OlSaveAsType.olVCal
                            FileName = FileName & ".vcs"
                        Case Outlook.OlSaveAsType.olICal
                            FileName = FileName & ".ics"
                        Case Outlook.OlSaveAsType.olTemplate
                    End Select
                End If

                If My.Computer.FileSystem.FileExists(FileName) Then
                    ' optExistingFiles1 deletes the old file and optExistingFiles2 skips the item,
                    ' returning before the attribute write and date stamp. Otherwise
                    ' GetNextFileNameSequence is applied until an unused name turns up. The two
                    ' fallbacks below repeat the same policy.
                    If optExistingFiles1.Checked Then
                        Kill(FileName)
                        ' Log lines show FileName only from character intArchDirLen onward.
                        WriteLog("Deleted existing file: [" & Mid(FileName, intArchDirLen) & "].")
                    ElseIf optExistingFiles2.Checked Then
                        'Skipping existing files
                        WriteLog("Skipping existing file: [" & Mid(FileName, intArchDirLen) & "].")
                        Exit Sub
                    Else
                        'Write another file
                        Do While My.Computer.FileSystem.FileExists(FileName)
                            FileName = GetNextFileNameSequence(FileName)
                        Loop
                    End If
                End If

                ' Clearing here makes the Err test below reflect this SaveAs alone.
                Err.Clear()
                oEntryItem.SaveAs(FileName, FileType)

            End If

            If Err.Number <> 0 Then
                ' Only an RTF target has a retry chain. A failure with any other type goes
                ' straight to the existence check that leads to MSG.
                Select Case FileType
                    Case Outlook.OlSaveAsType.olRTF
                        Err.Clear()
                        WriteLog("Warning: Could not save [" & Mid(FileName, intArchDirLen) & "] as an RTF file, trying as a HTML file.")
                        ' Replace changes every ".rtf" in the whole path, not just the trailing
                        ' extension.
                        FileName = Replace(FileName, ".rtf", ".html")
                        If My.Computer.FileSystem.FileExists(FileName) Then
                            If optExistingFiles1.Checked Then
                                Kill(FileName)
                                WriteLog("Deleted existing file: [" & Mid(FileName, intArchDirLen) & "].")
                            ElseIf optExistingFiles2.Checked Then
                                'Skipping existing files
                                WriteLog("Skipping existing file: [" & Mid(FileName, intArchDirLen) & "].")
                                Exit Sub
                            Else
                                'Write another file
                                Do While My.Computer.FileSystem.FileExists(FileName)
                                    FileName = GetNextFileNameSequence(FileName)
                                Loop
                            End If
                        End If
                        oEntryItem.SaveAs(FileName, Outlook.OlSaveAsType.olHTML)
                        ' Err is not rechecked after the HTML save, so the only success test is
                        ' whether the file now exists.
                        If My.Computer.FileSystem.FileExists(FileName) Then
                            WriteLog("Success: Saved [" & Mid(FileName, intArchDirLen) & "].")
                        Else
                            WriteLog("Warning: Could not save [" & Mid(FileName, intArchDirLen) & "] as an HTML file, trying as a TXT file.")
                            ' This retry saves the item as plain text.
                            FileName = Replace(FileName, ".html", ".txt")
                            If My.Computer.FileSystem.FileExists(FileName) Then
                                If optExistingFiles1.Checked Then
                                    Kill(FileName)
                                    WriteLog("Deleted existing file: [" & Mid(FileName, intArchDirLen) & "].")
                                ElseIf optExistingFiles2.Checked Then
                                    'Skipping existing files
                                    WriteLog("Skipping existing file: [" & Mid(FileName, intArchDirLen) & "].")
                                    Exit Sub
                                Else
                                    'Write another file
                                    Do While My.Computer.FileSystem.FileExists(FileName)
                                        FileName = GetNextFileNameSequence(FileName)
                                    Loop
                                End If
                            End If
                            oEntryItem.SaveAs(FileName, Outlook.OlSaveAsType.olTXT)
                            If My.Computer.FileSystem.FileExists(FileName) Then
                                WriteLog("Success: Saved [" & Mid(FileName, intArchDirLen) & "].")
                            Else
                                WriteLog("Error: Could not save [" & Mid(FileName, intArchDirLen) & "].")
                            End If
                        End If
                End Select

            End If

            ' This is the last resort whenever no file exists, including after a failed TXT
            ' attempt above. .txt, .rtf and .oft are mapped to .msg by substring, and any other
            ' name is kept but saved in MSG format. For example, "Note.txt" becomes "Note.msg".
            ' The existing-file options are not consulted here.
            If Not My.Computer.FileSystem.FileExists(FileName) Then
                If InStr(FileName, ".txt") > 0 Then
                    WriteLog("Warning: Could not save [" & Mid(FileName, intArchDirLen) & "] as an TXT file, trying as a MSG file.")
                    FileName = Replace(FileName, ".txt", ".msg")
                ElseIf InStr(FileName, ".rtf") > 0 Then
                    WriteLog("Warning: Could not save [" & Mid(FileName, intArchDirLen) & "] as an RTF file, trying as a MSG file.")
                    FileName = Replace(FileName, ".rtf", ".msg")
                ElseIf InStr(FileName, ".oft") > 0 Then
                    WriteLog("Warning: Could not save [" & Mid(FileName, intArchDirLen) & "] as an OFT file, trying as a MSG file.")
                    FileName = Replace(FileName, ".oft", ".msg")
                End If
                oEntryItem.SaveAs(FileName, Outlook.OlSaveAsType.olMSG)
                If My.Computer.FileSystem.FileExists(FileName) Then
                    WriteLog("Success: Saved [" & Mid(FileName, intArchDirLen) & "].")
                Else
                    WriteLog("Error: Could not save [" & Mid(FileName, intArchDirLen) & "].")
                End If
            End If
        End If

        ' For a converted attachment, oEntryItem is the item created from the template, not the
        ' original attachment.
        WriteItemAttributeToExtendedFile(oEntryItem, oCDOEntryItem, FileName)

        oCDOEntryItem = Nothing

        On Error Resume Next

        'Change the date modified
        If dItemDate.Date.Ticks = 0 Then
            ' A date whose Date part has zero ticks, that is the first day of year 1 such as
            ' DateTime.MinValue, counts as no date. The file keeps the timestamp it was written
            ' with.
            WriteLog("Invalid Date: Could not set date for [" & Mid(FileName, intArchDirLen) & "].")
            Exit Sub
        End If

        Err.Clear()
        ' A .NET exception from SetLastWriteTime is caught by Resume Next and shows up in
        ' Err.Number.
        IO.File.SetLastWriteTime(FileName, dItemDate)

        If Err.Number <> 0 Then
            WriteLog("Error: Could not set date for [" & Mid(FileName, intArchDirLen) & "] to " & dItemDate & ".  Error # " & Err.Number & ".")
        End If


    End Sub

    ''' <summary>
    ''' Each character in GetInvalidFileNameChars is swapped for an underscore, so the length is
    ''' unchanged and an empty subject stays empty.
    ''' </summary>
    Private Function ToFileNamePart(ByVal strName As String) As String
        Dim sb As New System.Text.StringBuilder(strName)
        For Each c As Char In IO.Path.GetInvalidFileNameChars()
            sb.Replace(c, "_"c)
        Next
        Return sb.ToString()
    End Function

    Private Sub Command2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Command2.Click
        'Analyzes the checked folders and counts
        'their folders, items, attachments and size

        Dim lngIndex As Long
        Dim tnItem As TreeNode
        Dim StartTime, EndTime As DateTime

        ' A running archive session blocks analysis entirely.
        If bolArchiving Then Exit Sub
        ' The button caption is the session state: "A&nalyze" starts a run, and any other caption
        ' means a run is active and this click asks to stop it.
        If Command2.Text = "A&nalyze" Then
            Command2.Text = "&Stop"
            bolAnalyzing = True
            ' The box holds a positive number: its TextChanged resets any other text to 255.
            intMaxSubjectLen = CInt(txtMaxSubjectLen.Text)

            ' The setting is a comma list, and numeric entries are turned into the character with
            ' that code. For example, "47,58,x" becomes "/", ":" and "x". An empty setting leaves
            ' the array Nothing.
            strInvalidCharsStrip = GetSetting(strAppName, "Settings", "InvalidCharsStrip", "")
            If strInvalidCharsStrip = "" Then
                arrInvalidCharsStrip = Nothing
            Else
                arrInvalidCharsStrip = Split(strInvalidCharsStrip, ",")
                On Error Resume Next
                Err.Clear()
                ' UBound is probed under Resume Next; the entries are converted only if it succeeds.
                lngIndex = UBound(arrInvalidCharsStrip)
                If Err.Number = 0 Then
                    For lngIndex = LBound(arrInvalidCharsStrip) To UBound(arrInvalidCharsStrip)
                        If IsNumeric(arrInvalidCharsStrip(lngIndex)) Then
                            arrInvalidCharsStrip(lngIndex) = Chr(CInt(arrInvalidCharsStrip(lngIndex)))
                        End If
                    Next
                End If
                ' Errors raise normally again for the rest of the handler.
                On Error GoTo 0
            End If

            ' The blank-replacement list is parsed the same way as the strip list.
            strInvalidCharsBlank = GetSetting(strAppName, "Settings", "InvalidCharsBlank", "")
            If strInvalidCharsBlank = "" Then
                arrInvalidCharsBlank = Nothing
            Else
                arrInvalidCharsBlank = Split(strInvalidCharsBlank, ",")
                On Error Resume Next
                Err.Clear()
                lngIndex = UBound(arrInvalidCharsBlank)
                If Err.Number = 0 Then
                    For lngIndex = LBound(arrInvalidCharsBlank) To UBound(arrInvalidCharsBlank)
                        If IsNumeric(arrInvalidCharsBlank(lngIndex)) Then
                            arrInvalidCharsBlank(lngIndex) = Chr(CInt(arrInvalidCharsBlank(lngIndex)))
                        End If
                    Next
                End If
                On Error GoTo 0
            End If
        Else
            ' This click arrives through DoEvents while the folder loop below is still running.
            ' Clearing bolAnalyzing ends that loop after its current folder, and this invocation
            ' returns at once.
            If vbYes = MsgBox("Are you sure you want to stop this Analyzing session?", vbQuestion + vbYesNo) Then
                bolAnalyzing = False
                Command2.Text = "A&nalyze"
                Me.Cursor = Cursors.Default
                Exit Sub
            Else
                Exit Sub
            End If
        End If
        Me.Cursor = Cursors.WaitCursor

        TabControl1.SelectTab(1)
        InitFormItems()

        Me.Refresh() 'updates the form
        System.Windows.Forms.Application.DoEvents()
        StartTime = Now
        TreeViewList.Nodes.Clear()
        ' TreeViewList is filled from the checked nodes of TreeView1, and its count sets the
        ' folder progress range.
        GetCheckedNodes(TreeView1.Nodes, TreeViewList.Nodes)
        ToolStripProgressBar1.Maximum = TreeViewList.Nodes.Count
        ProgressBar1.Maximum = TreeViewList.Nodes.Count
        ProgressBar1.Value = 0
        ProgressBar2.Value = 0
        ProgressBar3.Value = 0
        ProgressBar4.Value = 0
        ProgressBar5.Value = 0
        ToolStripProgressBar1.Value = 0
        LabelStatus1.Text = "Folders (0/" & Format(TreeViewList.Nodes.Count, "#,##0") & ")"
        For Each tnItem In TreeViewList.Nodes
            TreeView1.SelectedNode = tnItem
            tnItem.EnsureVisible()
            ' Pumping messages keeps the form responsive and is what lets a Stop click get
            ' through.
            System.Windows.Forms.Application.DoEvents()
            oSubFolder = Nothing
            oSubFolder = GetSelectedTreeFolder(tnItem)
            If Not oSubFolder Is Nothing Then
                AnalyzeSubFolders(oSubFolder)
            End If
            ' Cancellation is checked only between folders, so a large folder finishes first.
            If Not bolAnalyzing Then Exit For 'user clicked cancel
        Next


        TreeViewList.Nodes.Clear()
        LabelStatus1.Text = "Folders (" & Format(CurrFolder, "#,##0") & "/" & Format(TotalFolders, "#,##0") & ")"
        LabelStatus2.Text = "Items (" & Format(CurrItem, "#,##0") & "/" & Format(TotalItems, "#,##0") & ")"
        LabelStatus3.Text = "Attachments (" & Format(CurrAttachment, "#,##0") & "/" & Format(TotalAttachments, "#,##0") & ")"
        ' Bytes are shown as megabytes. For example, 5,242,880 / 1024 / 1024 gives 5.00.
        LabelStatus4.Text = "MB (" & Format((CurrByte / 1024 / 1024), "#,##0.00") & "/" & Format(TotalBytes / 1024 / 1024, "#,##0.00") & ")"
        LabelStatus5.Text = "Access Failures (" & Format(CurrAccessDenied, "#,##0") & "/" & Format(TotalAccessDenied, "#,##0") & ")"

        ' A zero total is replaced by 1 so each bar keeps a non-empty range. Bar 4 is measured in
        ' megabytes.
        ProgressBar1.Maximum = IIf(TotalFolders = 0, 1, TotalFolders)
        ProgressBar2.Maximum = IIf(TotalItems = 0, 1, TotalItems)
        ProgressBar3.Maximum = IIf(TotalAttachments = 0, 1, TotalAttachments)
        ProgressBar4.Maximum = IIf(TotalBytes = 0, 1, TotalBytes / 1024 / 1024)
        ProgressBar5.Maximum = IIf(TotalAccessDenied = 0, 1, TotalAccessDenied)

        ProgressBar1.Value = 0
        ProgressBar2.Value = 0
        ProgressBar3.Value = 0
        ProgressBar4.Value = 0
        ProgressBar5.Value = 0
        ToolStripProgressBar1.Value = 0

        If bolArchiveAll Then
            StatusMsg.Text = "Analysis of ALL Items in the Selected Folders is Complete!"
        Else
            StatusMsg.Text = "Analysis of Items dated " & Format(DateTimePicker1.Value, "MMM d, yyyy") & " through " & Format(DateTimePicker2.Value, "MMM d, yyyy") & " in the Selected Folders is Complete!"
        End If

        bolAnalyzing = False
        Command2.Text = "A&nalyze"
        ' The current directory is reset to the application folder after the run.
        ChDir(My.Application.Info.DirectoryPath)
        Me.Cursor = Cursors.Default
        EndTime = Now
    End Sub

    Private Sub Command3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Command3.Click
        Dim AboutBox As New AboutBox1
        AboutBox.ShowDialog()

        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
        AboutBox.Dispose()
        AboutBox = Nothing

    End Sub


End Class
