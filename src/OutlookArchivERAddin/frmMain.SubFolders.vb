' Counts and then saves the items of one Outlook folder, using form-level counters that the two
' passes share. AnalyzeSubFolders adds up the items, bytes, attachments and access failures that
' would be archived, and these become the Total figures. ExportSubFolders saves those items and
' adds to the matching Curr counters, so every label reads "current/total" and is complete only
' after analysis has run. Both passes choose items by the same rule, the type's date within the
' two pickers or every item when bolArchiveAll is set, and both name files through ItemName. Each
' loop calls DoEvents and then rechecks bolAnalyzing or bolArchiving, so clearing the flag ends
' the folder after the current item.
Imports BrariRio.libhash
Imports BrariRio.libtea
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports PriteZa = OutlookArchivERAddin
Imports Microsoft.Office.Interop
Imports OADInterop = Microsoft.Vbe.Interop
Imports OADOffice = Microsoft.Office.Core
Imports Microsoft.Office.Interop.Outlook

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Counts only the items directly in oInFolder and does not walk its subfolders. The top
    ''' progress bar advances by one step for each call.
    ''' </summary>
    Public Sub AnalyzeSubFolders(ByRef oInFolder As Outlook.MAPIFolder)
        Dim i As Long
        Dim x As String
        Dim ItemType As String
        Dim lngSize As Long
        Dim bolWillArchive As Boolean
        Dim intTries As Integer

        'make sure analyze is still checked
        If bolAnalyzing = False Then Exit Sub

        ' Keeps the increment inside the bar's range: Value 5 with Maximum 5 raises Maximum to 6
        ' before Value becomes 6.
        If ToolStripProgressBar1.Value + 1 > ToolStripProgressBar1.Maximum Then
            ToolStripProgressBar1.Maximum = ToolStripProgressBar1.Value + 1
        End If
        ToolStripProgressBar1.Value = ToolStripProgressBar1.Value + 1
        ProgressBar1.Value = ToolStripProgressBar1.Value

        ProgressBar2.Maximum = oInFolder.Items.Count
        Status_Folder.Text = TreeView1.SelectedNode.FullPath

        ' Outlook item collections are 1-based. An empty folder skips the loop and leaves
        ' ProgressBar2 at Maximum 0.
        For i = 1 To oInFolder.Items.Count
            ProgressBar2.Value = i

            On Error Resume Next
            ItemType = ""
            ' Seeding Err.Number with 1 makes the loop run at least once. It then retries TypeName
            ' until the read succeeds, at most 10 times, with DoEvents between tries to keep the form
            ' responsive. An item that is never read is counted as an access failure below.
            Err.Number = 1
            intTries = 0
            Do While Err.Number <> 0 And intTries < 10
                intTries += 1
                Err.Clear()
                ItemType = TypeName(oInFolder.Items(i))
                System.Windows.Forms.Application.DoEvents()
            Loop
            Err.Clear()

            ' With bolArchiveAll the date test is skipped and every item is counted, which matches
            ' ExportSubFolders.
            If bolArchiveAll Then
                lngSize = oInFolder.Items(i).Size
                bolWillArchive = True
            Else

                ' Mail uses its received time, appointments their start, and every other type its
                ' creation time. Both ends are inclusive, so an item dated exactly
                ' DateTimePicker2.Value is counted.
                Select Case ItemType
                    Case "MailItem"
                        bolWillArchive = (oInFolder.Items(i).ReceivedTime >= DateTimePicker1.Value) And (oInFolder.Items(i).ReceivedTime <= DateTimePicker2.Value)
                    Case "AppointmentItem"
                        bolWillArchive = (oInFolder.Items(i).Start >= DateTimePicker1.Value) And (oInFolder.Items(i).Start <= DateTimePicker2.Value)
                    Case "ContactItem"
                        bolWillArchive = (oInFolder.Items(i).CreationTime >= DateTimePicker1.Value) And (oInFolder.Items(i).CreationTime <= DateTimePicker2.Value)
                    Case "NoteItem", "PostItem"
                        bolWillArchive = (oInFolder.Items(i).CreationTime >= DateTimePicker1.Value) And (oInFolder.Items(i).CreationTime <= DateTimePicker2.Value)
                    Case "TaskItem"
                        bolWillArchive = (oInFolder.Items(i).CreationTime >= DateTimePicker1.Value) And (oInFolder.Items(i).CreationTime <= DateTimePicker2.Value)
                    Case "OfficeDocumentItem"
                        bolWillArchive = (oInFolder.Items(i).CreationTime >= DateTimePicker1.Value) And (oInFolder.Items(i).CreationTime <= DateTimePicker2.Value)
                    Case Else
                        bolWillArchive = (oInFolder.Items(i).CreationTime >= DateTimePicker1.Value) And (oInFolder.Items(i).CreationTime <= DateTimePicker2.Value)
                End Select
            End If

            ' Resume Next is still on, so any failed read of a date since the Err.Clear above
            ' marks the item as skipped rather than stopping the whole analysis.
            If Err.Number <> 0 Then
                bolWillArchive = False
                WriteLog("Skipping: " & ItemType & " Item " & oInFolder.Items(i).Subject & ".  Could not process/access the item.")
                TotalAccessDenied += 1
            End If

            ' From here errors are raised again. Each risky read below turns Resume Next back on
            ' just around itself.
            On Error GoTo 0

            If bolWillArchive Then
                StatusMsg.Text = "Analyzing item " & Format(i) & "/" & Format(oInFolder.Items.Count) & " in folder " & oInFolder.Name & "..."
                x = ItemName(oInFolder.Items(i), ItemType)
                Status_Item.Text = x

                On Error Resume Next
                ' Guarded on its own, so an item whose Size cannot be read still counts toward
                ' TotalItems.
                TotalBytes += oInFolder.Items(i).Size
                On Error GoTo 0
                TotalItems += 1

                If chkExtractAttachments.Checked Then
                    ' Attachments are not counted for DocumentItem when OutLookVersion is 9 or
                    ' more, or for OfficeDocumentItem when it is 8.
                    If (ItemType <> "DocumentItem" And OutLookVersion >= 9) Or (ItemType <> "OfficeDocumentItem" And OutLookVersion = 8) Then
                        On Error Resume Next
                        If oInFolder.Items(i).Attachments IsNot Nothing Then
                            If oInFolder.Items(i).Attachments.Count > 0 Then
                                TotalAttachments = TotalAttachments + oInFolder.Items(i).Attachments.Count
                            End If
                        End If
                    End If
                End If
                ' Turns error raising back on whichever branch above ran, because the Resume Next
                ' at the attachment check can still be in effect.
                On Error GoTo 0

            Else
                StatusMsg.Text = "Skipping item " & Format(i) & "/" & Format(oInFolder.Items.Count) & " in folder " & oInFolder.Name & "..."
            End If
            ' Lets the form repaint and lets a stop request clear bolAnalyzing. On a stop the
            ' folder totals below are not updated.
            System.Windows.Forms.Application.DoEvents()

            If bolAnalyzing = False Then
                Status_Folder.Text = ""
                Status_Item.Text = ""
                Status_Attachment.Text = ""
                Exit Sub

            End If
            ' During analysis nothing has been archived, so the current side of each label is
            ' fixed at 0. MB is bytes divided by 1024 twice, so 5,242,880 bytes shows as "5.00".
            LabelStatus2.Text = "Items (0/" & Format(TotalItems, "#,##0") & ")"
            LabelStatus3.Text = "Attachments (0/" & Format(TotalAttachments, "#,##0") & ")"
            LabelStatus4.Text = "MB (0/" & Format(TotalBytes / 1024 / 1024, "#,##0.00") & ")"
            LabelStatus5.Text = "Access Failures (0/" & Format(TotalAccessDenied, "#,##0") & ")"
        Next

        Status_Folder.Text = ""
        Status_Item.Text = ""
        Status_Attachment.Text = ""

        TotalFolders += oInFolder.Folders.Count
        TotalFolders = CurrCheckedItems
        LabelStatus1.Text = "Folders (0/" & Format(TotalFolders, "#,##0") & ")"

        ' At the end of the folder, the labels pair any Curr counts from archiving with the new
        ' totals.
        LabelStatus2.Text = "Items (" & Format(CurrItem) & "/" & Format(TotalItems, "#,##0") & ")"
        LabelStatus3.Text = "Attachments (" & Format(CurrAttachment) & "/" & Format(TotalAttachments, "#,##0") & ")"
        LabelStatus4.Text = "MB (" & Format(CurrByte / 1024 / 1024, "#,##0.00") & "/" & Format(TotalBytes / 1024 / 1024, "#,##0.00") & ")"
        LabelStatus5.Text = "Access Failures (" & Format(CurrAccessDenied, "#,##0") & "/" & Format(TotalAccessDenied, "#,##0") & ")"

        ' Forces a repaint so the final counts show before the caller moves on.
        Refresh()
    End Sub


    ''' <summary>
    ''' Saves one folder's items in the date range, or all of them when bolArchiveAll is set, under
    ''' the archive directory in a path made from the folder's own path, named as AnalyzeSubFolders
    ''' names them. It returns at once, or after the current item, once bolArchiving is cleared or
    ''' intMaxItems items have been archived.
    ''' </summary>
    Public Sub ExportSubFolders(ByVal strInArchiveDirectory As String, ByRef oInFolder As Outlook.MAPIFolder)
        Dim i As Long
        Dim j As Long
        Dim x As String
        Dim ItemType As String
        Dim oInItem As Object
        Dim strFolderPath As String
        Dim strFileName As String
        Dim lngFileType As Long
        Dim dItemDate As Date
        Dim bolWillArchive As Boolean

        'make sure archive is still checked
        If bolArchiving = False Then Exit Sub
        ' intMaxItems of 0 means no limit. With a limit of 100 and CurrItem already at 100, the
        ' folder is not entered at all.
        If intMaxItems > 0 And CurrItem >= intMaxItems Then Exit Sub

        ' Counts every folder that is entered, even if none of its items are saved. ProgressBar1
        ' and the Folders label show this count.
        CurrFolder += 1
        ' Each part of the folder's path becomes one directory, e.g. "\\Personal Folders\Inbox"
        ' gives "<archive>\Personal Folders\Inbox".
        strFolderPath = ""
        ' Mid(…, 3) drops the leading "\\" of FolderPath, so Split does not produce empty leading
        ' parts.
        For Each x In Split(Mid(oInFolder.FolderPath, 3), "\")
            strFolderPath = strFolderPath & "\" & CleanName(x)
        Next
        strFolderPath = strInArchiveDirectory & CleanPath(strFolderPath)
        ' My.Computer.FileSystem.CreateDirectory also creates any missing parent directories, so
        ' the whole nested path is made in one call.
        If Not My.Computer.FileSystem.DirectoryExists(strFolderPath) Then
            My.Computer.FileSystem.CreateDirectory(strFolderPath)
        End If

        Status_Folder.Text = oInFolder.FolderPath

        ' Backwards, so that deleting an archived item does not move the ones still to come.
        For i = oInFolder.Items.Count To 1 Step -1
            ' Everything from reading the item to adding up its size runs under Resume Next. Any
            ' failure is caught by the Err check further down.
            On Error Resume Next
            Err.Clear()
            ' Reset first, because with Resume Next a failed Items(i) read would otherwise leave
            ' the previous item in oInItem.
            oInItem = Nothing
            oInItem = oInFolder.Items(i)
            ItemType = TypeName(oInItem)

            ' The same dates as AnalyzeSubFolders: mail is received, appointments start, the rest
            ' are created.
            dItemDate = Nothing
            Select Case ItemType
                Case "MailItem"
                    dItemDate = oInItem.ReceivedTime
                Case "AppointmentItem"
                    dItemDate = oInItem.Start
                Case Else
                    dItemDate = oInItem.CreationTime
            End Select
            ' The Err.Clear discards an error from reading the date, which is not used in this
            ' mode, so only a failed Size read counts as an access failure.
            If bolArchiveAll Then
                Err.Clear()
                CurrByte += oInItem.Size
                bolWillArchive = True
            Else
                bolWillArchive = (dItemDate >= DateTimePicker1.Value) And (dItemDate <= DateTimePicker2.Value)
                ' Bytes are added before saving, so CurrByte also includes items whose save fails
                ' later.
                If bolWillArchive Then CurrByte += oInItem.Size
            End If

            If Err.Number <> 0 Then
                bolWillArchive = False
                WriteLog("Error: Could not process/access " & ItemType & " Item " & oInItem.Subject & ".  " & Err.Description)
                CurrAccessDenied += 1
            End If
            On Error GoTo 0

            If bolWillArchive Then
                StatusMsg.Text = "Archiving item " & Format(i) & "/" & Format(oInFolder.Items.Count) & " in folder " & oInFolder.Name & "..."
                x = ItemName(oInItem, ItemType)
                ' For non-mail types ItemName can return an empty name, so the fallback is applied
                ' again here. An appointment with no subject is saved as "(No Subject)" plus its
                ' suffix.
                If x = "" Then x = "(No Subject)"
                If x.Length > intMaxSubjectLen Then x = x.Remove(intMaxSubjectLen)
                Status_Item.Text = x

                ' Contacts and appointments as vCard and vCal take the suffixes ExportThisFile gives them.
                lngFileType = intFileSaveType
                ' The default save format and suffix come from intFileSaveType and strSuffix. Only
                ' contacts and appointments are switched to vCard and vCal when chkVCardCal is
                ' checked.
                strFileName = strFolderPath & "\" & x & strSuffix
                If chkVCardCal.Checked And ItemType = "ContactItem" Then
                    lngFileType = Outlook.OlSaveAsType.olVCard
                    strFileName = strFolderPath & "\" & x & ".vcf"
                ElseIf chkVCardCal.Checked And ItemType = "AppointmentItem" Then
                    lngFileType = Outlook.OlSaveAsType.olVCal
                    strFileName = strFolderPath & "\" & x & ".vcs"
                End If

                ExportThisFile(oInItem, strFileName, lngFileType, dItemDate)
                ' Success is judged by whether the file exists after ExportThisFile, not by a
                ' return value.
                If My.Computer.FileSystem.FileExists(strFileName) Then
                    WriteLog("Success: Saved [" & Mid(strFileName, intArchDirLen) & "].")
                    CurrItem += 1
                    ' bolShowExportedFile is indexed by the save type and decides whether the
                    ' saved file is opened with MyStart.
                    If bolShowExportedFile(lngFileType) Then MyStart(strFileName, "")
                Else
                    WriteLog("Error: Could not save [" & Mid(strFileName, intArchDirLen) & "].")
                    CurrAccessDenied += 1
                End If

                ' Attachments are saved beside the item as "<item> - <attachment name>", and are
                ' removed from the item only when each of them was saved.
                If chkExtractAttachments.Checked And ItemType <> "DocumentItem" And My.Computer.FileSystem.FileExists(strFileName) Then
                    ' bolWillArchive is reused from here on to mean "every attachment was saved".
                    ' One failed attachment clears it, and then no attachment is deleted.
                    bolWillArchive = True
                    For j = 1 To oInItem.Attachments.Count
                        x = FileNameOnly(strFileName) & " - " & CleanName(oInItem.Attachments(j).FileName)
                        Status_Attachment.Text = oInItem.Attachments(j).FileName
                        ExportThisFile(oInItem.Attachments(j), x, intFileSaveType, dItemDate)
                        If My.Computer.FileSystem.FileExists(x) Then
                            WriteLog("Success: Saved [" & Mid(x, intArchDirLen) & "].")
                            CurrAttachment += 1
                        Else
                            WriteLog("Error: Could not save [" & Mid(x, intArchDirLen) & "].")
                            CurrAccessDenied += 1
                            bolWillArchive = False
                        End If
                    Next
                    If chkDeleteAttachments.Checked And bolWillArchive Then
                        ' Deletes from the highest index down, so removing attachment j leaves the
                        ' lower indexes unchanged.
                        For j = oInItem.Attachments.Count To 1 Step -1
                            oInItem.Attachments(j).Delete()
                        Next
                    End If
                End If

                ' Only the item's own file is checked, so the item is deleted even when some of
                ' its attachments failed to save.
                If chkDeleteMsg1.Checked And My.Computer.FileSystem.FileExists(strFileName) Then
                    oInItem.Delete()
                    WriteLog("Deleted: " & ItemType & " Item [" & Status_Item.Text & "] from " & oInFolder.FolderPath & ".")
                End If
            Else
                StatusMsg.Text = "Skipping item " & Format(i) & "/" & Format(oInFolder.Items.Count) & " in folder " & oInFolder.Name & "..."
            End If

            ' Each Maximum is raised to at least the current count, so setting Value never goes
            ' past it. For ProgressBar4, CInt rounds the MB figure, so 2.6 MB shows as 3 and 2.5
            ' MB as 2 (banker's rounding).
            ToolStripProgressBar1.Maximum = Math.Max(ToolStripProgressBar1.Maximum, CurrItem)
            ToolStripProgressBar1.Value = CurrItem
            ProgressBar1.Maximum = Math.Max(ProgressBar1.Maximum, CurrFolder)
            ProgressBar1.Value = CurrFolder
            ProgressBar2.Maximum = Math.Max(ProgressBar2.Maximum, CurrItem)
            ProgressBar2.Value = CurrItem
            ProgressBar3.Maximum = Math.Max(ProgressBar3.Maximum, CurrAttachment)
            ProgressBar3.Value = CurrAttachment
            ProgressBar4.Maximum = Math.Max(ProgressBar4.Maximum, CInt(CurrByte / 1024 / 1024))
            ProgressBar4.Value = CInt(CurrByte / 1024 / 1024)
            ProgressBar5.Maximum = Math.Max(ProgressBar5.Maximum, CurrAccessDenied)
            ProgressBar5.Value = CurrAccessDenied
            LabelStatus1.Text = "Folders (" & Format(CurrFolder, "#,##0") & "/" & Format(TotalFolders, "#,##0") & ")"
            LabelStatus2.Text = "Items (" & Format(CurrItem, "#,##0") & "/" & Format(TotalItems, "#,##0") & ")"
            LabelStatus3.Text = "Attachments (" & Format(CurrAttachment, "#,##0") & "/" & Format(TotalAttachments, "#,##0") & ")"
            LabelStatus4.Text = "MB (" & Format(CurrByte / 1024 / 1024, "#,##0.00") & "/" & Format(TotalBytes / 1024 / 1024, "#,##0.00") & ")"
            LabelStatus5.Text = "Access Failures (" & Format(CurrAccessDenied, "#,##0") & "/" & Format(TotalAccessDenied, "#,##0") & ")"

            ' DoEvents lets a stop request clear bolArchiving before the check below.
            System.Windows.Forms.Application.DoEvents()
            If bolArchiving = False Or (intMaxItems > 0 And CurrItem >= intMaxItems) Then Exit For
        Next

        ' Runs both when the folder is finished and when a stop or the item limit ends the loop
        ' early.
        Status_Folder.Text = ""
        Status_Item.Text = ""
        Status_Attachment.Text = ""
        Refresh()
    End Sub

    ''' <summary>
    ''' The file name of an item: the topic or subject (a contact's full name), with the sender after
    ''' or before it as the two checkboxes say, cut to intMaxSubjectLen.
    ''' </summary>
    Private Function ItemName(ByVal oItem As Object, ByVal ItemType As String) As String
        Dim x As String
        Dim SenderName As String

        ' For mail the conversation topic is preferred, because it is the subject without reply or
        ' forward prefixes. Other types fall back to Subject, and contacts use FullName.
        Select Case ItemType
            Case "MailItem"
                If oItem.ConversationTopic <> "" Then
                    x = Trim(CleanName(oItem.ConversationTopic))
                Else
                    x = Trim(CleanName(oItem.Subject))
                End If
                ' The mail subject is cut before the sender is added. The final cut below then
                ' applies to the combined name.
                If x = "" Then
                    x = "(No Subject)"
                Else
                    If x.Length > intMaxSubjectLen Then x = x.Remove(intMaxSubjectLen)
                End If

                ' With a subject of "Budget" and a sender of "Sales Team", checking
                ' chkIncludeSenderName2 gives "Sales Team [Budget]". Otherwise the result is
                ' "Budget [Sales Team]".
                If chkIncludeSenderName1.Checked Then
                    On Error Resume Next
                    SenderName = oItem.SenderName
                    On Error GoTo 0
                    If CleanName(SenderName) <> "" Then
                        If chkIncludeSenderName2.Checked Then
                            x = CleanName(SenderName) & " [" & x & "]"
                        Else
                            x = x & " [" & CleanName(SenderName) & "]"
                        End If
                    End If
                End If
            Case "AppointmentItem"
                x = Trim(CleanName(oItem.Subject))
            Case "ContactItem"
                x = Trim(CleanName(oItem.FullName))
            Case "NoteItem", "PostItem"
                x = Trim(CleanName(oItem.Subject))
            Case "TaskItem"
                x = Trim(CleanName(oItem.Subject))
            Case "OfficeDocumentItem"
                x = Trim(CleanName(oItem.Subject))
            Case "ReportItem"
                x = Trim(CleanName(oItem.Subject))
            Case "MeetingItem"
                x = Trim(CleanName(oItem.Subject))
            Case "TaskRequestItem"
                x = Trim(CleanName(oItem.Subject))
            Case Else
                x = Trim(CleanName(oItem.Subject))
        End Select

        ' The final cut counts the sender part too. With intMaxSubjectLen 20, "Sales Team
        ' [Quarterly Budget]" becomes "Sales Team [Quarterl".
        If x.Length > intMaxSubjectLen Then x = x.Remove(intMaxSubjectLen)
        ItemName = x
    End Function

End Class
