' Handles the main form's buttons: opening the archive folder in Explorer, opening the help page,
' running or stopping an archive session, choosing the archive directory and closing the form. The
' archive handler reads the invalid-character settings, records the session options in an XML
' document, opens a timestamped log and an optional extended-attributes CSV, and then exports each
' checked tree folder through ExportSubFolders. The form-level flags bolArchiving, bolAnalyzing
' and bolProcessEvents link these handlers. While a session or an analysis runs, the directory and
' close buttons do nothing. The Archive button doubles as Stop, clearing bolArchiving so the
' export loops leave at their next check.
Imports System.Xml
Imports Microsoft.Office.Interop

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Command4_Click() -- Open Archive Folder"

    ''' <summary>
    ''' Opens the directory typed in TextBox1 in Windows Explorer. Only Win32Exception is caught,
    ''' and the cursor is reset both inside the Catch and after the Try, so it returns to normal on
    ''' success and on those failures.
    ''' </summary>
    Private Sub Command4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Command4.Click
        Dim objProcess As New Process

        ' A path that does not exist gets a critical message, and no process is started.
        If My.Computer.FileSystem.DirectoryExists(TextBox1.Text) Then
            Me.Cursor = Cursors.WaitCursor

            Try
                objProcess.StartInfo.FileName = "explorer.exe"
                ' The path is wrapped in quotes so a directory with spaces reaches Explorer as one
                ' argument, e.g. C:\My Archive becomes /e, "C:\My Archive".
                objProcess.StartInfo.Arguments = "/e, """ & TextBox1.Text & """"

                ' Verbs are actions that can be applied to the document.
                ' For example: print, open, read, write, etc.
                ' See this article for a list of the verbs available for Office programs.
                ' 	Description and Programmatic Identifiers of Shell Verbs
                ' 	http://support.microsoft.com/kb/904984

                objProcess.StartInfo.Verb = "open"
                objProcess.StartInfo.CreateNoWindow = False

                ' Start a Normal window, visible to user with focus
                ' Other choices:  Maximized, Minimized, Hidden
                objProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal

                ' Start the process
                objProcess.Start()

            Catch ex As System.ComponentModel.Win32Exception
                ' The cursor is reset before any message box, so the wait cursor is not shown
                ' while the user reads the error.
                Me.Cursor = Cursors.Default

                ' The Win32 API has a System Error Code (SEC) that can be trapped ex.NativeErrorCode
                ' and displayed in lieu of the ex.Message.  You should refer to the Win32 API Specifications
                ' to determine if you cannot find the program to resolve.
                If (ex.NativeErrorCode = ERROR_FILE_NOT_FOUND) Then
                    ' Native error codes other than these two fall through with no message, and
                    ' the failure is silently ignored.
                    MsgBox(ex.Message + ". Check the path.")
                ElseIf (ex.NativeErrorCode = ERROR_ACCESS_DENIED) Then
                    MsgBox(ex.Message + ". You do not have permission to print this file.")
                End If
            End Try
            Me.Cursor = Cursors.Default
        Else
            MsgBox(TextBox1.Text & " does not exist!", vbCritical)
        End If
    End Sub
#End Region
#Region "Command5_Click() -- Open Help"
    ''' <summary>
    ''' Opens the help page, preferring the copy under the application's Help folder and falling
    ''' back to a web address only when that file is missing. Opening an .htm file or an address
    ''' works through shell execution, which is the default for ProcessStartInfo in the .NET
    ''' Framework.
    ''' </summary>
    Private Sub Command5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Command5.Click
        Dim objProcess As New Process

        Me.Cursor = Cursors.WaitCursor

        Try
            If My.Computer.FileSystem.FileExists(My.Application.Info.DirectoryPath & "\Help\ArchivER.htm") Then
                objProcess.StartInfo.FileName = My.Application.Info.DirectoryPath & "\Help\ArchivER.htm"
            Else
                ' A failure to open this address comes back as a Win32Exception and is handled the
                ' same way as for the local file.
                objProcess.StartInfo.FileName = "http://www.archiver-vendor.example/Help/ArchivER/2.1.x/ArchivER.htm"
            End If

            ' Verbs are actions that can be applied to the document.
            ' For example: print, open, read, write, etc.
            ' See this article for a list of the verbs available for Office programs.
            '   Description and Programmatic Identifiers of Shell Verbs
            '   http://support.microsoft.com/kb/904984

            objProcess.StartInfo.Verb = "open"
            objProcess.StartInfo.CreateNoWindow = False

            ' Start a Normal window, visible to user with focus
            ' Other choices:  Maximized, Minimized, Hidden
            objProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal

            ' Start the process
            objProcess.Start()

        Catch ex As System.ComponentModel.Win32Exception
            Me.Cursor = Cursors.Default

            ' The Win32 API has a System Error Code (SEC) that can be trapped ex.NativeErrorCode
            ' and displayed in lieu of the ex.Message.  You should refer to the Win32 API Specifications
            ' to determine if you cannot find the program to resolve.
            If (ex.NativeErrorCode = ERROR_FILE_NOT_FOUND) Then
                MsgBox(ex.Message + ". Check the path.")
            ElseIf (ex.NativeErrorCode = ERROR_ACCESS_DENIED) Then
                MsgBox(ex.Message + ". You do not have permission to print this file.")
            End If
        End Try
        Me.Cursor = Cursors.Default
    End Sub
#End Region

    ''' <summary>
    ''' Starts an archive session, or, when the button reads Stop, offers to end the running one.
    ''' Starting has these steps: confirm, load the character lists, reset counters, open the log
    ''' and the optional CSV, export Deleted Items first and then the other checked folders, and run
    ''' a folder cleanup pass. It then saves the session XML and restores the form.
    ''' </summary>
    Private Sub CommandButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandButton1.Click
        'Archive Command Button

        Dim arrArgs() As String
        Dim intParm As Integer
        Dim bolLogFileOK As Boolean
        Dim xElemSub As XmlElement
        Dim xElemSubParent As XmlElement
        Dim fntNode As Font
        Dim colFoundNodes() As TreeNode
        Dim oNode As TreeNode
        Dim bolAccessDenied As Boolean
        Dim strExtendedAttributesSection As String
        Dim strExtendedAttributesKeysSection As String
        Dim xDoc As XmlDocument
        Dim xRoot As XmlNode
        Dim dtStartTime As Date
        Dim dtEndTime As Date

        strExtendedAttributesKeysSection = ""
        strExtendedAttributesSection = ""
        oNode = Nothing

        'Create the XML Document
        xDoc = New XmlDocument()

        ' During an analysis the click is ignored before bolProcessEvents is touched, so event
        ' handling stays as it was.
        If bolAnalyzing Then
            Exit Sub
        End If
        ' Event processing stays off for the whole session. Both the cancelled confirmation and
        ' the normal end set it back to True.
        bolProcessEvents = False

        If CommandButton1.Text = "&Archive" Then

            ' A command line containing /an (which also matches /anx) skips this confirmation and
            ' the closing message at the end.
            If InStr(LCase(Command()), "/an") = 0 And InStr(LCase(Command()), "/anx") = 0 Then
                ' The prompt names either ALL Items or the picker range, with dates formatted as
                ' short month name, day and four-digit year.
                If (vbNo = MsgBox("Are you sure you want to archive " & IIf(bolArchiveAll, "ALL Items", "all Items between " & Format(DateTimePicker1.Value, "MMM d, yyyy") & " and " & Format(DateTimePicker2.Value, "MMM d, yyyy")) & " in the selected Folders?", vbYesNo + vbQuestion)) Then
                    bolProcessEvents = True
                    Exit Sub
                End If
            End If

            ' From here on a second click takes the Else branch below, which can clear
            ' bolArchiving while the export loops run.
            CommandButton1.Text = "&Stop"
            bolArchiving = True
            intMaxSubjectLen = txtMaxSubjectLen.Text
            ' The setting is a comma-separated list. Numeric entries are character codes turned
            ' into characters with Chr, and the rest are kept literally; e.g. "65,#" becomes "A"
            ' and "#".
            strInvalidCharsStrip = GetSetting(strAppName, "Settings", "InvalidCharsStrip", "")
            If strInvalidCharsStrip = "" Then
                arrInvalidCharsStrip = Nothing
            Else
                arrInvalidCharsStrip = Split(strInvalidCharsStrip, ",")
                ' Resume Next guards the UBound call on the split result, and the conversion loop
                ' runs only when UBound succeeded.
                On Error Resume Next
                Err.Clear()
                intParm = UBound(arrInvalidCharsStrip)
                If (Err.Number = 0) Then
                    For intParm = LBound(arrInvalidCharsStrip) To UBound(arrInvalidCharsStrip)
                        If (IsNumeric(arrInvalidCharsStrip(intParm))) Then
                            arrInvalidCharsStrip(intParm) = Chr(arrInvalidCharsStrip(intParm))
                        End If
                    Next
                End If
                On Error GoTo 0
            End If

            ' Same parsing as the strip list, applied to the characters that are to be blanked
            ' instead of removed.
            strInvalidCharsBlank = GetSetting(strAppName, "Settings", "InvalidCharsBlank", "")
            If strInvalidCharsBlank = "" Then
                arrInvalidCharsBlank = Nothing
            Else
                arrInvalidCharsBlank = Split(strInvalidCharsBlank, ",")
                On Error Resume Next
                Err.Clear()
                intParm = UBound(arrInvalidCharsBlank)
                If (Err.Number = 0) Then
                    For intParm = LBound(arrInvalidCharsBlank) To UBound(arrInvalidCharsBlank)
                        If (IsNumeric(arrInvalidCharsBlank(intParm))) Then
                            arrInvalidCharsBlank(intParm) = Chr(arrInvalidCharsBlank(intParm))
                        End If
                    Next
                End If
                On Error GoTo 0
            End If
        Else
            'Stop the archiving process
            If (vbYes = MsgBox("Are you sure you want to stop this archiving session?", vbYesNo + vbQuestion)) Then
                ' Only the flag and the button change here. The running loops below see
                ' bolArchiving = False after their current folder and exit, and then the normal
                ' end-of-session code runs.
                bolArchiving = False
                CommandButton1.Text = "&Archive"
                Me.Cursor = Cursors.Default
            End If
            Exit Sub
        End If

        ' Shows the second tab. Because the button now reads Stop, the directory box and the
        ' folder tree are disabled until the end.
        TabControl1.SelectTab(1)
        TextBox1.Enabled = (CommandButton1.Text = "&Archive")
        TreeView1.Enabled = TextBox1.Enabled
        Me.Cursor = Cursors.WaitCursor

        ' All progress counters and bars start from zero for each session.
        CurrFolder = 0
        CurrItem = 0
        CurrAttachment = 0
        CurrByte = 0
        CurrAccessDenied = 0
        ProgressBar1.Value = 0
        ProgressBar2.Value = 0
        ProgressBar3.Value = 0
        ProgressBar4.Value = 0
        ProgressBar5.Value = 0
        ToolStripProgressBar1.Value = 0
        ' When all totals are still zero, Command2_Click is run first so the totals are filled
        ' before archiving.
        If TotalFolders = 0 And TotalItems = 0 And TotalAttachments = 0 Then
            'No folders have been counted yet!
            Call Command2_Click(Nothing, Nothing)
        End If
        ' Closes any log writer left open from an earlier session before a new log is opened.
        If Not (objLogFile Is Nothing) Then
            objLogFile.Close()
        End If

        ' Resume Next stays in effect through the XML building and the log and CSV setup, so
        ' failures there are skipped rather than raised.
        On Error Resume Next
        ' The session XML has a Session root with a Folders child, which later receives one Folder
        ' element per exported folder path, followed by one element per option.
        xDoc.LoadXml("<Session></Session>")
        xRoot = xDoc.DocumentElement
        xElemSub = xDoc.CreateElement("Folders")
        xElemSubParent = xRoot.AppendChild(xElemSub)

        xElemSub = xDoc.CreateElement("Directory")
        xElemSub.InnerText = strArchiveDirectory
        xRoot.AppendChild(xElemSub)

        xElemSub = xDoc.CreateElement("Format")
        ' Stores the format index 0 to 3, the same index that picks the file suffix and save type
        ' below.
        xElemSub.InnerText = ComboBox1.SelectedIndex
        xRoot.AppendChild(xElemSub)

        xElemSub = xDoc.CreateElement("MaxSubjectLen")
        xElemSub.InnerText = intMaxSubjectLen
        xRoot.AppendChild(xElemSub)

        xElemSub = xDoc.CreateElement("EnablePublicFolders")
        xElemSub.InnerText = chkEnablePublicFolders.Checked
        xRoot.AppendChild(xElemSub)

        xElemSub = xDoc.CreateElement("RemoveAttachments")
        xElemSub.InnerText = chkDeleteAttachments.Checked
        xRoot.AppendChild(xElemSub)

        xElemSub = xDoc.CreateElement("DeleteItems")
        xElemSub.InnerText = chkDeleteMsg1.Checked
        xRoot.AppendChild(xElemSub)

        xElemSub = xDoc.CreateElement("DeleteFolders")
        xElemSub.InnerText = chkDeleteMsg2.Checked
        xRoot.AppendChild(xElemSub)

        xElemSub = xDoc.CreateElement("ExtractAttachments")
        xElemSub.InnerText = chkExtractAttachments.Checked
        xRoot.AppendChild(xElemSub)

        xElemSub = xDoc.CreateElement("AutoRecurse")
        xElemSub.InnerText = chkRecurseFolders.Checked
        xRoot.AppendChild(xElemSub)

        xElemSub = xDoc.CreateElement("IncludeSenderName")
        xElemSub.InnerText = chkIncludeSenderName1.Checked
        xRoot.AppendChild(xElemSub)

        xElemSub = xDoc.CreateElement("PrefixSenderName")
        xElemSub.InnerText = chkIncludeSenderName2.Checked
        xRoot.AppendChild(xElemSub)

        xElemSub = xDoc.CreateElement("UseVCalVCard")
        xElemSub.InnerText = chkVCardCal.Checked
        xRoot.AppendChild(xElemSub)

        xElemSub = xDoc.CreateElement("ExistingFile")
        ' Stores 0, 1 or 2 for the three existing-file options. If none is checked, the element
        ' stays empty.
        Select Case True
            Case optExistingFiles1.Checked
                xElemSub.InnerText = 0
            Case optExistingFiles2.Checked
                xElemSub.InnerText = 1
            Case optExistingFiles3.Checked
                xElemSub.InnerText = 2
        End Select
        xRoot.AppendChild(xElemSub)

        xElemSub = xDoc.CreateElement("From")
        xElemSub.InnerText = DateTimePicker1.Value.ToString()
        xRoot.AppendChild(xElemSub)

        xElemSub = xDoc.CreateElement("Thru")
        xElemSub.InnerText = DateTimePicker2.Value.ToString()
        xRoot.AppendChild(xElemSub)

        Err.Clear()
        ' The name follows the pattern <archive dir>\<app name>_<yyyyMMdd>_<HHmmss>.log. The CSV
        ' and XML file names are built from it by replacing ".log".
        strAppLogFileName = strArchiveDirectory & "\" & strAppName & "_" & Format(Now(), "yyyyMMdd_HHmmss") & ".log"
        ' The log is opened in append mode, and a failure is detected through Err because Resume
        ' Next is active.
        objLogFile = My.Computer.FileSystem.OpenTextFileWriter(strAppLogFileName, True)
        ' bolLogFileOK becomes False only when the user answers No. In that case no folders are
        ' archived, but the session XML is still saved and the form is reset below.
        bolLogFileOK = True
        If Err.Number <> 0 Then
            If vbNo = MsgBox("The log file could not be opened or created.  Error: " & Err.Description & "." & vbCrLf & vbCrLf & "Do you want to continue without a log file?", vbYesNo + vbQuestion) Then
                bolLogFileOK = False
            End If
        End If

        If chkCreateExtendedAttributesFile.Checked Then
            strExtendedAttributesKeysSection = txtExtendedAttributesCfgFile.Text
            ' GetPKeySection's result is split on null characters into key=value entries, and an
            ' empty result skips the CSV entirely.
            strExtendedAttributesSection = GetPKeySection("Extended Attributes", strExtendedAttributesKeysSection)
            If Not strExtendedAttributesSection = "" Then
                arrArgs = Split(strExtendedAttributesSection, vbNullChar)
                Err.Clear()
                intParm = UBound(arrArgs)
                If (Err.Number = 0) Then
                    strExtendedOutputFile = strAppLogFileName.Replace(".log", ".csv")
                    ' An existing CSV of the same name is deleted, and the writer is opened
                    ' without append, so each session starts a fresh file.
                    If My.Computer.FileSystem.FileExists(strExtendedOutputFile) Then
                        FileSystem.Kill(strExtendedOutputFile)
                    End If

                    objExtendedOutputFile = My.Computer.FileSystem.OpenTextFileWriter(strExtendedOutputFile, False)
                    ReDim strCDOItems(UBound(arrArgs))

                    ' Builds the CSV header and the value list together. E.g. entries "Subject=A"
                    ' and "Size=B" give the header FileName,StoreID,EntryID,Subject,Size and
                    ' strCDOItems = {"A","B"}.
                    strExtendedAttributesKeysSection = "FileName,StoreID,EntryID"
                    For intParm = LBound(arrArgs) To UBound(arrArgs)
                        ' InStr is 1-based, so InStr - 1 is the zero-based index of the first "=",
                        ' and Remove keeps only the key before it.
                        strExtendedAttributesKeysSection = strExtendedAttributesKeysSection & "," & arrArgs(intParm).Remove(InStr(arrArgs(intParm), "=") - 1)
                        strCDOItems(intParm) = Mid(arrArgs(intParm), (InStr(arrArgs(intParm), "=") + 1))
                    Next

                    objExtendedOutputFile.Write(strExtendedAttributesKeysSection)
                    objExtendedOutputFile.WriteLine()

                    ' The CDO session is created once and kept in oCDO for later sessions. Logon
                    ' uses no profile name, shows the profile dialog, and does not force a new
                    ' session.
                    If oCDO Is Nothing Then
                        oCDO = New MAPI.Session()
                        If oCDO Is Nothing Then
                            MsgBox("Could not create CDO instance")
                            MsgBox("Error connecting to the Microsoft Mail Object interface ('MAPI').  Please verify it is correctly installed and registered.", vbCritical)
                        Else
                            oCDO.Logon("", "", True, False)
                        End If
                    End If
                End If
            End If
        End If
        If bolLogFileOK Then

            ' Maps the chosen format to the file suffix and the Outlook save type used for each
            ' exported item.
            Select Case ComboBox1.SelectedIndex
                Case 0 'TXT File
                    strSuffix = ".txt"
                    intFileSaveType = Outlook.OlSaveAsType.olTXT
                Case 1 'RTF File
                    strSuffix = ".rtf"
                    intFileSaveType = Outlook.OlSaveAsType.olRTF
                Case 2 'OFT File
                    strSuffix = ".oft"
                    intFileSaveType = Outlook.OlSaveAsType.olTemplate
                Case 3 'MSG File
                    strSuffix = ".msg"
                    intFileSaveType = Outlook.OlSaveAsType.olMSG
            End Select

            dtStartTime = Now ' Start time

            'ProgressBar1
            On Error Resume Next

            ToolStripProgressBar1.Value = 0
            ' The status bar progress runs from zero up to the item total counted earlier.
            ToolStripProgressBar1.Maximum = CInt(TotalItems)

            TreeViewList.Nodes.Clear()
            ' TreeViewList is filled with the checked nodes of TreeView1 and serves as the work
            ' list for both export passes.
            Call GetCheckedNodes(TreeView1.Nodes, TreeViewList.Nodes)

            'Process Node Selection List starting and list of all selected items
            For Each oNode In TreeViewList.Nodes
                oSubFolder = Nothing
                oSubFolder = GetSelectedTreeFolder(oNode)
                If Not (oSubFolder Is Nothing) Then
                    'Process Subfolders
                    If IsFirstLevel(oSubFolder) And oSubFolder.Name = "Deleted Items" Then
                        xElemSub = xDoc.CreateElement("Folder")
                        xElemSub.InnerText = oSubFolder.FolderPath
                        xElemSubParent.AppendChild(xElemSub)

                        Call ExportSubFolders(strArchiveDirectory, oSubFolder)

                        'Make folder unchecked
                        colFoundNodes = TreeView1.Nodes.Find(oNode.Name, True)
                        colFoundNodes(0).Checked = False
                    End If
                End If
                ' The stop request is checked after each folder, so Stop takes effect between
                ' folders, not inside one.
                If Not bolArchiving Then Exit For
            Next

            For Each oNode In TreeViewList.Nodes
                oSubFolder = Nothing
                oSubFolder = GetSelectedTreeFolder(oNode)
                If Not (oSubFolder Is Nothing) Then
                    'Process Subfolders
                    If Not (IsFirstLevel(oSubFolder) And oSubFolder.Name = "Deleted Items") Then
                        xElemSub = xDoc.CreateElement("Folder")
                        xElemSub.InnerText = oSubFolder.FolderPath
                        xElemSubParent.AppendChild(xElemSub)

                        Call ExportSubFolders(strArchiveDirectory, oSubFolder)

                        'Make folder unchecked
                        colFoundNodes = TreeView1.Nodes.Find(oNode.Name, True)
                        colFoundNodes(0).Checked = False
                    End If
                End If
                If Not bolArchiving Then Exit For
            Next

            ' The work list is emptied before the cleanup loop, which therefore works on nodes
            ' placed in TreeViewList after this point.
            TreeViewList.Nodes.Clear()
            On Error GoTo 0

            Call CheckSetButtons()
            bolAccessDenied = False
            'Process All Nodes
            Do While CurrCheckedItems > 0
                Do While TreeViewList.Nodes.Count > 0
                    oNode = TreeViewList.Nodes(TreeViewList.Nodes.Count - 1)
                    'Do recursively as we add checked subfolders to end of node list
                    oSubFolder = Nothing
                    oSubFolder = GetSelectedTreeFolder(oNode)
                    If Not (oSubFolder Is Nothing) Then
                        ' With DeleteFolders on, a first-level folder with no subfolders and no
                        ' items is only unchecked, while a deeper one is deleted from Outlook. A
                        ' folder that still holds items, or has tagged subfolders, is unchecked
                        ' and flagged in bolAccessDenied.
                        If (chkDeleteMsg2.Checked) Then
                            colFoundNodes = TreeView1.Nodes.Find(oNode.Name, True)
                            If (oSubFolder.Folders.Count = 0) Then
                                'No subfolders...
                                If oSubFolder.Items.Count = 0 Then
                                    'No items...
                                    If IsFirstLevel(oSubFolder) Then
                                        'Do not delete the first level folder
                                        colFoundNodes(0).Checked = False
                                    Else
                                        'No items in this folder so delete it
                                        StatusMsg.Text = "Deleteing Folder '" & oSubFolder.Name & "' ..."
                                        On Error Resume Next
                                        Err.Clear()
                                        ' A failed delete is logged, and its node stays in the
                                        ' tree.
                                        oSubFolder.Delete()
                                        If (Err.Number = 0) Then
                                            TreeView1.Nodes.Remove(oNode)
                                        Else
                                            Call WriteLog("Error: [" & Err.Description & "], Could not delete folder [" & oSubFolder.Name & "].")
                                        End If
                                    End If
                                Else
                                    'Folder has no subfolders but has items
                                    colFoundNodes(0).Checked = False
                                    bolAccessDenied = True
                                End If
                            Else
                                'There are subfolders...
                                colFoundNodes(0).Checked = False
                                If colFoundNodes(0).Tag = "" Then
                                    fntNode = colFoundNodes(0).NodeFont
                                    colFoundNodes(0).NodeFont = fntNode
                                Else
                                    'Folder has subfolders
                                    bolAccessDenied = True
                                End If
                            End If
                        Else
                            ' Without DeleteFolders, SetCheckedNode is called with the node's name
                            ' instead of any deletion.
                            Call SetCheckedNode(TreeView1.Nodes, oNode.Name)
                        End If
                    End If
                    ' A single remaining node is cleared directly. Otherwise the search from the
                    ' end removes the last node with the same name.
                    If TreeViewList.Nodes.Count = 1 Then
                        'Clear the nodes because there is nothing left!
                        TreeViewList.Nodes.Clear()
                    End If
                    'Remove it from this date range
                    For intParm = (TreeViewList.Nodes.Count - 1) To 0 Step -1
                        If TreeViewList.Nodes(intParm).Name = oNode.Name Then
                            TreeViewList.Nodes.Remove(TreeViewList.Nodes(intParm))
                            Exit For
                        End If
                    Next intParm
                    If Not bolArchiving Then Exit Do

                    Call CheckSetButtons()
                Loop
                If Not bolArchiving Then Exit Do
            Loop
        End If
        ' The session XML replaces any earlier file of that name and is saved even when the
        ' session was stopped or ran without a log.
        If My.Computer.FileSystem.FileExists(strAppLogFileName.Replace(".log", ".xml")) Then
            My.Computer.FileSystem.DeleteFile(strAppLogFileName.Replace(".log", ".xml"))
        End If
        xDoc.Save(strAppLogFileName.Replace(".log", ".xml"))

        'End this process
        bolArchiving = False
        TreeView1.Enabled = True
        TextBox1.Enabled = True
        CommandButton1.Text = "&Archive"
        ' Resets the working directory to the application folder after the export.
        ChDir(My.Application.Info.DirectoryPath)
        bolProcessEvents = True ' Enable events again...
        StatusMsg.Text = "Archiving selected folders complete!"
        Me.Cursor = Cursors.Default
        dtEndTime = Now ' Stop time

        ' A positive intMaxItems caps the run, and the notice appears only when the item counter
        ' reached that cap.
        If intMaxItems > 0 Then
            If CurrItem >= intMaxItems Then
                MsgBox("Maximum items of " & intMaxItems & " has been reached.  Use a small data set to fully test this utility.  Create mulitple folders and include Mail Messages, Outlook Posts, Contacts, Calendar Items, Tasks, Notes, and attach some files to some of these entries.  You can also drag and drop EXEs, BMPs or any other types of files in a folder and have this utility process those files.", vbExclamation, "Outlook Archiver")
            End If
        End If

        Dim strMsg As String
        strMsg = ""
        ' Access problems add a warning to the final message and switch its icon from information
        ' to critical.
        If bolAccessDenied Then
            strMsg = vbNewLine + vbNewLine + "Could not archive all the items.  There were some access errors.  The items have NOT been deleted nor has the folders that contains it.  The folder is marked in BOLD letters in the Folder List above.  You must manually process the errant item(s)."
        End If

        ' The closing message is skipped for /an and /anx runs, and its wording depends on whether
        ' DeleteFolders was on.
        If InStr(LCase(Command()), "/an") = 0 And InStr(LCase(Command()), "/anx") = 0 Then
            If chkDeleteMsg2.Checked Then
                MsgBox("Archiving selected folders to " & strArchiveDirectory & " is complete." & vbNewLine & vbNewLine & "Please be sure to delete your Deleted Items from the Deleted Items Folder(s)." & strMsg, IIf(strMsg = "", vbInformation, vbCritical), "Outlook Archiver")
            Else
                MsgBox("Archiving selected folders to " & strArchiveDirectory & " is complete." & vbNewLine & vbNewLine & "The archived items are still in the Archive Folder(s).  It is your responsibility to delete these Items from the Archive Folder and then the Deleted Items Folder(s)." & strMsg, IIf(strMsg = "", vbInformation, vbCritical), "Outlook Archiver")
            End If
        End If

        ' The CSV writer is closed after the session whether or not the extended attributes option
        ' was used this time.
        If Not (objExtendedOutputFile Is Nothing) Then
            objExtendedOutputFile.Close()
        End If

        ' The log is closed and released, so the next session opens its own writer.
        If Not (objLogFile Is Nothing) Then
            'Close the logging file
            objLogFile.Close()
            objLogFile = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Ignored while archiving or analyzing. A chosen path is shown and saved under
    ''' Settings\Location, while an empty path leaves the setting unchanged.
    ''' </summary>
    Private Sub CommandButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandButton2.Click
        'Select Archive Directory
        If bolArchiving Or bolAnalyzing Then Exit Sub

        FolderBrowserDialog1.RootFolder = Environment.SpecialFolder.Desktop
        FolderBrowserDialog1.ShowNewFolderButton = True
        FolderBrowserDialog1.Description = "Please select an Archive Folder ..."
        FolderBrowserDialog1.ShowDialog()

        If FolderBrowserDialog1.SelectedPath <> "" Then
            TextBox1.Text = FolderBrowserDialog1.SelectedPath.ToString()
            SaveSetting(strAppName, "Settings", "Location", TextBox1.Text)
            Call CheckSetButtons()
        End If
    End Sub

    ''' <summary>
    ''' Closing is refused while a session or an analysis is running, so those loops are never cut
    ''' off by the form going away.
    ''' </summary>
    Private Sub CommandButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandButton3.Click
        'Close
        If bolArchiving Or bolAnalyzing Then Exit Sub

        Me.Close()
        Me.Dispose()
    End Sub

End Class
