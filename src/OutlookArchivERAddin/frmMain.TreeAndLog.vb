' Fills a tree view with Outlook folders, maps tree nodes back to Outlook folders, spreads check
' marks through branches, and enables the archive commands to match the checked folders and the
' chosen directory. Each folder node's Name and Tag hold the folder's EntryID, which lets a reload
' find existing nodes and lets GetSelectedTreeFolder open the folder directly. When the EntryID
' lookup fails, it falls back to matching the node's path against the folders in oFolders.
' LoadSelectedFolder and SelectSubFolders both rely on TreeView1.SelectedNode, so the node being
' worked on must be selected first. The log writer, body-format probe and file-name sequencer
' support the archiving pass.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports System.Security.AccessControl
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.IO


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Resets every counter to zero and puts each bar at 0 of 1. Minimum is set first, then a
    ''' Maximum of 1, then Value 0, so each assignment stays inside the bar's range.
    ''' </summary>
    Public Sub InitFormItems()

        'startup values
        TotalFolders = 0
        TotalItems = 0
        TotalAttachments = 0
        TotalBytes = 0
        TotalAccessDenied = 0
        CurrFolder = 0
        CurrItem = 0
        CurrAttachment = 0
        CurrByte = 0
        CurrAccessDenied = 0

        'mimimum values
        ProgressBar1.Minimum = 0
        ProgressBar2.Minimum = 0
        ProgressBar3.Minimum = 0
        ProgressBar4.Minimum = 0
        ProgressBar5.Minimum = 0

        'maximum values - prevents dividing by zero
        ProgressBar1.Maximum = 1
        ProgressBar2.Maximum = 1
        ProgressBar3.Maximum = 1
        ProgressBar4.Maximum = 1
        ProgressBar5.Maximum = 1


        'current values
        ProgressBar1.Value = 0
        ProgressBar2.Value = 0
        ProgressBar3.Value = 0
        ProgressBar4.Value = 0
        ProgressBar5.Value = 0

        'Status display
        LabelStatus1.Text = "Folders (" & Format(CurrFolder, "#,##0") & "/" & Format(TotalFolders, "#,##0") & ")"
        LabelStatus2.Text = "Items (" & Format(CurrItem, "#,##0") & "/" & Format(TotalItems, "#,##0") & ")"
        LabelStatus3.Text = "Attachments (" & Format(CurrAttachment, "#,##0") & "/" & Format(TotalAttachments, "#,##0") & ")"
        ' Byte counts are shown in megabytes with two decimals, for example 1,572,864 bytes / 1024
        ' / 1024 gives "1.50".
        LabelStatus4.Text = "MB (" & Format(CurrByte / 1024 / 1024, "#,##0.00") & "/" & Format(TotalBytes / 1024 / 1024, "#,##0.00") & ")"
        LabelStatus5.Text = "Access Failures (" & Format(CurrAccessDenied, "#,##0") & "/" & Format(TotalAccessDenied, "#,##0") & ")"

        ' Because the totals were just zeroed, every bar ends with a Maximum of 1 here. A zero
        ' total is mapped to 1 so a bar never has a zero range.
        ProgressBar1.Maximum = CInt(IIf(TotalFolders = 0, 1, TotalFolders))
        ProgressBar2.Maximum = CInt(IIf(TotalItems = 0, 1, TotalItems))
        ProgressBar3.Maximum = CInt(IIf(TotalAttachments = 0, 1, TotalAttachments))
        ProgressBar4.Maximum = CInt(IIf(TotalBytes = 0, 1, TotalBytes / 1024 / 1024))
        ProgressBar5.Maximum = CInt(IIf(TotalAccessDenied = 0, 1, TotalAccessDenied))
    End Sub

    Public Sub CloseOutlook()
        oFolders = Nothing
    End Sub

#Region "Treeview Functions"
    'Add Outlook folders to the Treeview

    Public Function LoadSubFolders(ByRef oInFolder As Outlook.MAPIFolder, ByRef oInNode As TreeNode) As Long
        Dim i As Long
        Dim strNodeKey As String
        Dim strFldrs As String
        Dim ltraversal As Long
        Dim ldepth As Long
        Dim oNode As TreeNode


        'turn on error handling
        On Error Resume Next

        StatusMsg.Text = "Loading folder " & oInFolder.Name & "..."

        ' Reads the R, L and N values from the parent node's FullPath through GetItem. A value
        ' that is absent comes back as "0", so a node with no markers gives depth 1 and traversal
        ' 0.
        strFldrs = GetItem("R", oInNode)
        ldepth = CLng(GetItem(".L", oInNode) + 1)
        ltraversal = CLng(GetItem(".N", oInNode))


        For i = 1 To oInFolder.Folders.Count

            strNodeKey = "R" & strFldrs & ".I" & Format(ltraversal, "") & ".L" & Format(ldepth, "") & ".N" & Format(i, "") & ".U" & Format(GetTickCount, "")

            ' The key that is used is the child folder's EntryID. Looking it up in the parent's
            ' Nodes finds a node added by an earlier load, so reloading a folder reuses its nodes
            ' instead of duplicating them.
            strNodeKey = oInFolder.Folders(i).EntryID

            'clear error
            Err.Clear()

            oNode = Nothing

            'search for node
            oNode = oInNode.Nodes(strNodeKey)

            ' Under Resume Next, a failed lookup leaves oNode as Nothing and a new node is added.
            ' If the add also fails, the error text is shown and the property assignments below
            ' fail silently.
            If oNode Is Nothing Then oNode = oInNode.Nodes.Add(strNodeKey, oInFolder.Folders(i).Name)
            If oNode Is Nothing Then MsgBox(Err.Description)

            ' Mail folders get image 6 to 10, chosen by their display name. Other folders use the
            ' numeric value of DefaultItemType as the image index.
            If oInFolder.Folders(i).DefaultItemType = Outlook.OlItemType.olMailItem Then
                Select Case oInFolder.Folders(i).Name
                    Case "Deleted Items"
                        oNode.ImageIndex = 6
                    Case "Inbox"
                        oNode.ImageIndex = 7
                    Case "Outbox"
                        oNode.ImageIndex = 8
                    Case "Sent Items"
                        oNode.ImageIndex = 9
                    Case Else
                        oNode.ImageIndex = 10
                End Select
            Else
                oNode.ImageIndex = oInFolder.Folders(i).DefaultItemType
            End If

            oNode.Expand()

            ' Tag keeps the EntryID so GetSelectedTreeFolder can open the folder with
            ' GetFolderFromID.
            oNode.Tag = oInFolder.Folders(i).EntryID

            ' A node that is already checked stays checked, so a reload can add check marks when
            ' bolAutoSelect is set but never removes them.
            If Not oNode.Checked Then oNode.Checked = bolAutoSelect

            ' With bolAutoRecurse set, the whole subtree is loaded depth-first. DoEvents after
            ' each child keeps the form responsive during a long load.
            If bolAutoRecurse Then
                LoadSubFolders(oInFolder.Folders(i), oNode)
                System.Windows.Forms.Application.DoEvents()
            End If

        Next i

        System.Windows.Forms.Application.DoEvents()

        StatusMsg.Text = "Loading folder " & oInFolder.Name & "... Complete!"

    End Function

    ''' <summary>
    ''' Returns the text after the first match of Instring in the node's FullPath, skipping one
    ''' character and stopping before the next ".". For "R5.I1" and "R", the match is at 1, Mid from
    ''' 2 gives "5.I1", and it returns "5". If nothing follows up to a dot, or the dot comes first,
    ''' the whole remainder is returned. If there is no match, the result is "0".
    ''' </summary>
    Public Function GetItem(ByVal Instring As String, ByRef x As TreeNode) As String
        Dim strPath As String
        Dim lngStart As Long
        Dim lngEnd As Long
        Dim strTemp As String

        'get FullPath of treenode passed
        strPath = x.FullPath

        'search FullPath for key string passed parm
        lngStart = InStr(strPath, Instring)

        If lngStart > 0 Then
            lngStart = lngStart + 1
            strTemp = Mid(strPath, lngStart)
            lngEnd = InStr(strTemp, ".") - 1

            If lngEnd > 0 Then
                GetItem = strTemp.Remove(lngEnd)
            Else
                GetItem = strTemp
            End If

        Else
            'Find did not find, 
            ' either this is the Root node or the search term did not exist 
            GetItem = "0"
        End If

    End Function

    ''' <summary>
    ''' Strips a size suffix from a folder caption. "Inbox (1.2 MB)" contains both " (" and "B)", so
    ''' the text is cut at the first " (" and gives "Inbox". Names without both markers come back
    ''' unchanged.
    ''' </summary>
    Public Function CleanFolderName(ByVal InFolder As String) As String
        Dim X As Long

        CleanFolderName = InFolder
        If InStr(InFolder, " (") > 0 And InStr(InFolder, "B)") > 0 Then
            X = InStr(InFolder, " (")
            If X > 0 Then CleanFolderName = InFolder.Remove(X - 1)
        End If
    End Function

    ''' <summary>
    ''' Sets Checked on oInNode and on every sibling after it, following NextNode, and recurses into
    ''' each one's first child, so whole branches change together.
    ''' </summary>
    Public Function SelectSubFolders(ByRef oInNode As TreeNode, ByVal Selected As Boolean) As Long
        Dim X As TreeNode
        Dim objFolder As Outlook.MAPIFolder

        'turn on error handling
        On Error Resume Next

        X = oInNode
        StatusMsg.Text = "Selecting folder " & oInNode.Text & "..."
        Do Until X Is Nothing
            X.Checked = Selected
            If Selected Then
                TreeView1.SelectedNode = X
                objFolder = Nothing
                objFolder = GetSelectedTreeFolder(X)
                If Not objFolder Is Nothing Then
                    ' When checking, the node is selected first so the click handler and
                    ' GetSelectedTreeFolder work on it. The handler runs only when the Outlook
                    ' folder has subfolders and that count differs from the node's direct
                    ' children.
                    If (objFolder.Folders.Count > 0) And Not (objFolder.Folders.Count = X.GetNodeCount(False)) Then
                        Text1ToolStripMenuItem_Click(Nothing, Nothing)
                    End If
                    If X.GetNodeCount(False) > 0 Then SelectSubFolders(X.FirstNode, Selected)
                End If
            Else
                ' Unchecking needs no Outlook lookup and only walks the existing child nodes.
                If X.GetNodeCount(False) > 0 Then SelectSubFolders(X.FirstNode, Selected)
            End If
            System.Windows.Forms.Application.DoEvents()
            X = X.NextNode
        Loop

    End Function

#End Region

    ''' <summary>
    ''' With no argument, the selected node's Tag is used, and only when it is non-empty. Otherwise
    ''' inNode's Tag is used. All errors are ignored, so a failure shows up only as a Nothing
    ''' result.
    ''' </summary>
    Public Function GetSelectedTreeFolder(Optional ByVal inNode As TreeNode = Nothing) As Outlook.MAPIFolder

        Dim ltraversal As Long
        Dim lChildtraversal As Long
        Dim oSFolder As Outlook.MAPIFolder
        Dim oCFolder As Outlook.MAPIFolder

        oSFolder = Nothing
        oCFolder = Nothing

        'turn on error handling
        On Error Resume Next
        If inNode Is Nothing Then
            If TreeView1.SelectedNode.Tag <> "" Then oSFolder = oNameSpc.GetFolderFromID(TreeView1.SelectedNode.Tag)
        Else
            oSFolder = oNameSpc.GetFolderFromID(inNode.Tag)
        End If

        ' The fallback always splits TreeView1.SelectedNode's path, even when inNode was passed.
        ' For "Mailbox\Inbox\Projects", it finds the top-level folder named "Mailbox" that has a
        ' child "Inbox", then descends by name through Inbox and Projects.
        If oSFolder Is Nothing Then

            Dim aryPath() As String

            'split selected FullPath in treeview
            aryPath = Split(TreeView1.SelectedNode.FullPath, "\")

            'loop to find toplevel node
            For ltraversal = 1 To oFolders.Count
                If oFolders.Item(ltraversal).Name = aryPath(0) Then
                    'find child node 
                    For lChildtraversal = 1 To oFolders.Item(ltraversal).Folders.Count
                        If oFolders.Item(ltraversal).Folders.Item(lChildtraversal).Name = aryPath(1) Then
                            oSFolder = oFolders.Item(ltraversal)
                            Exit For
                        End If
                    Next
                    ' The inner loop leaves its counter within range only when it exits early on a
                    ' match, so this test stops the search at the first top-level folder that has
                    ' the wanted child.
                    If lChildtraversal <= oFolders.Item(ltraversal).Folders.Count Then Exit For
                End If
            Next

            If UBound(aryPath) > 0 Then
                'loop to find sub-child node
                For ltraversal = LBound(aryPath) + 1 To UBound(aryPath)
                    oCFolder = Nothing
                    oCFolder = oSFolder.Folders.Item(aryPath(ltraversal))
                    ' A missing name at any level discards the partial match and returns Nothing.
                    If oCFolder Is Nothing Then
                        oSFolder = Nothing
                        Exit For
                    Else
                        oCFolder = Nothing
                        oSFolder = oSFolder.Folders.Item(aryPath(ltraversal))
                    End If
                Next
            End If
        End If

        GetSelectedTreeFolder = oSFolder

    End Function

    Public Sub LoadSelectedFolder(Optional ByVal inNode As TreeNode = Nothing)

        Dim objFolder As Outlook.MAPIFolder
        Dim objViewFolder As Outlook.MAPIFolder

        Me.Cursor = Cursors.WaitCursor

        objViewFolder = Nothing

        ' Children are loaded under TreeView1.SelectedNode, not under inNode, so a caller passing
        ' inNode should have that node selected.
        objFolder = GetSelectedTreeFolder(inNode)

        If objFolder Is Nothing Then
            'Could not find folder
            MsgBox(Err.Description)
        Else
            'Process Selected Folder
            LoadSubFolders(objFolder, TreeView1.SelectedNode)
            System.Windows.Forms.Application.DoEvents()
        End If

        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Rebuilds TreeViewList from the checked nodes of TreeView1, then works out which buttons to
    ''' enable and which status to show.
    ''' </summary>
    Public Sub CheckSetButtons()
        CurrCheckedItems = 0

        'clear selected objects
        TreeViewList.Nodes.Clear()
        GetCheckedNodes(TreeView1.Nodes, TreeViewList.Nodes)
        If TreeViewList.Nodes IsNot Nothing Then CurrCheckedItems = TreeViewList.Nodes.Count

        ' Both buttons start disabled. Each early exit below, taken when no archiving date is set,
        ' leaves them that way.
        Command2.Enabled = False
        CommandButton1.Enabled = False
        ' With nothing checked but a date chosen, the method continues so the directory check
        ' still runs. Command2 stays disabled because the count is zero.
        If CurrCheckedItems = 0 Then
            If bolDateSelected Then
                StatusMsg.Text = "Could not find ANY selected folders!"
            Else
                StatusMsg.Text = "No folders are selected and an archiving date has not been selected!"
                Exit Sub
            End If
        Else
            If bolDateSelected Then
                StatusMsg.Text = "Ready !!!!"
            Else
                StatusMsg.Text = "An archiving date has not been selected!"
                Exit Sub
            End If
        End If

        Command2.Enabled = CurrCheckedItems > 0

        If Command2.Enabled Then
            ' Errors from Select are ignored, and normal error handling is restored right after.
            On Error Resume Next
            Command2.Select()
            On Error GoTo 0
        End If

        If TextBox1.TextLength > 0 Then
            If Not My.Computer.FileSystem.DirectoryExists(TextBox1.Text) Then
                ' A missing archive directory is created before the test below. CommandButton1 is
                ' enabled only if the directory exists afterwards and at least one folder is
                ' checked.
                CreatePath(TextBox1.Text)
            End If

            CommandButton1.Enabled = CurrCheckedItems > 0 And My.Computer.FileSystem.DirectoryExists(TextBox1.Text)

        Else 'textbox was empty
            If CurrCheckedItems > 0 Then
                ' No prompt is shown while the Settings tab is displayed.
                If TabControl1.SelectedIndex <> Tabs.Settings Then
                    If MsgBoxResult.Yes = MsgBox("You need to set the Archive directory to enable Archiving.  Do you want to set it now?", MsgBoxStyle.YesNo Or MsgBoxStyle.Information) Then
                        CommandButton2_Click(Nothing, Nothing)
                    End If
                End If
            End If


        End If

    End Sub

#Region "Log file functions"
    ''' <summary>
    ''' Appends one line made of the current date and time, ": " and the text. An empty log file
    ''' name turns logging off.
    ''' </summary>
    Public Sub WriteLog(ByVal szItem As String)
        Dim bNow As Boolean

        If strAppLogFileName = "" Then Exit Sub

        If objLogFile Is Nothing Then
            'open log file
            objLogFile = My.Computer.FileSystem.OpenTextFileWriter(strAppLogFileName, True)
            ' bNow records that this call opened the writer, so this call closes it. A writer that
            ' was already open is left open for its owner.
            bNow = Not (objLogFile Is Nothing)
        End If

        objLogFile.Write(Now & ": " & szItem)
        objLogFile.WriteLine()

        If bNow Then
            'close file if not already open
            objLogFile.Close()
            objLogFile = Nothing
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Returns True when the folder's EntryID matches a direct child of any top-level folder in
    ''' oFolders. Nothing as input returns False.
    ''' </summary>
    Public Function IsFirstLevel(ByRef objInObject As Outlook.MAPIFolder) As Boolean
        Dim lCount As Long
        Dim lTraversal As Long
        Dim bReturn As Boolean

        bReturn = False
        On Error Resume Next

        If objInObject Is Nothing Then Exit Function

        For lTraversal = 1 To oFolders.Count
            'clear error
            Err.Clear()
            lCount = oFolders.Item(lTraversal).Folders.Count

            ' A top-level folder whose Folders collection cannot be read is skipped, and the
            ' search goes on with the next one.
            If Err.Number = 0 Then
                For lCount = 1 To oFolders.Item(lTraversal).Folders.Count
                    If oFolders.Item(lTraversal).Folders.Item(lCount).EntryID = objInObject.EntryID Then
                        bReturn = True
                        Exit For
                    End If
                Next
            End If
        Next

        IsFirstLevel = bReturn

    End Function

    ''' <summary>
    ''' Works through late binding, so any item type can be passed. Errors are suppressed, and error
    ''' 438 is the signal that the object has no BodyFormat.
    ''' </summary>
    Public Function BodyFormat(ByVal inObject As Object) As Outlook.OlBodyFormat
        Dim lReturn As Long
        Dim strBody As String

        On Error Resume Next

        Err.Clear()

        lReturn = inObject.BodyFormat
        ' olFormatUnspecified, or error 438 (property not supported), falls back to probing the
        ' body properties.
        If Err.Number = 438 Or lReturn = Outlook.OlBodyFormat.olFormatUnspecified Then
            'if subject is not a mailitem or does not suppord the bodyformat
            'then, check for htmlbody and then assign to format variable
            Err.Clear()
            strBody = inObject.HTMLBody

            If Err.Number = 0 Then
                ' HTML is assumed whenever HTMLBody can be read.
                lReturn = Outlook.OlBodyFormat.olFormatHTML
            Else
                strBody = inObject.Body
                ' When HTMLBody cannot be read, a body containing "{\rtf" is treated as rich text
                ' and anything else as plain text.
                If InStr(strBody, "{\rtf") > 0 Then
                    lReturn = Outlook.OlBodyFormat.olFormatRichText
                Else
                    lReturn = Outlook.OlBodyFormat.olFormatPlain
                End If
            End If
        Else
            ' When BodyFormat was readable and specified, that value is returned unchanged.
            lReturn = inObject.BodyFormat
        End If

        BodyFormat = lReturn

    End Function

    ''' <summary>
    ''' Adds or increments a "(n)" counter just before the extension, used to avoid file name
    ''' clashes.
    ''' </summary>
    Public Function GetNextFileNameSequence(ByVal strFileName As String) As String
        Dim iPosition As Double
        Dim jPosition As Long

        Dim iSequenceNumber As Double
        iSequenceNumber = -1
        jPosition = InStrRev(strFileName, ").")
        If jPosition > 0 Then
            iPosition = InStrRev(strFileName, "(", jPosition)
            If jPosition > iPosition Then
                ' For "report(3).msg", ")." is at 9 and "(" at 7. Mid(8, 1) is "3", so the counter
                ' becomes 4. Remove(7) keeps "report(", and appending "4" and ").msg" gives
                ' "report(4).msg".
                If IsNumeric(Mid(strFileName, CInt(iPosition + 1), CInt(jPosition - (iPosition + 1)))) Then
                    iSequenceNumber = CDbl(Mid(strFileName, CInt(iPosition + 1), CInt(jPosition - (iPosition + 1)))) + 1
                    strFileName = strFileName.Remove(CInt(iPosition)) & Format(iSequenceNumber, "") & Mid(strFileName, CInt(jPosition))
                End If
            End If
        End If

        ' When there is no numeric counter, "(1)" is inserted before the last dot: "report.msg"
        ' becomes "report(1).msg", and "a(x).msg" becomes "a(x)(1).msg". A name with no dot just
        ' gets "(1)" appended.
        If iSequenceNumber = -1 Then
            Dim lPosition As Long

            lPosition = InStrRev(strFileName, ".")
            If lPosition > 0 Then
                strFileName = strFileName.Remove(CInt(lPosition - 1)) & "(1)" & Mid(strFileName, lPosition)
            Else
                strFileName = strFileName & "(1)"
            End If

        End If

        GetNextFileNameSequence = strFileName
    End Function

    
End Class
