' Writes one comma-separated row of Outlook item attributes per call to an already open extended
' output file, and handles the frmMain events for the archive date range, the archive directory,
' the subject-length box and the folder tree. Each row starts with the quoted file path, the store
' ID and the entry ID. One more column follows for each entry in strCDOItems, in array order; an
' entry is either a numeric field index read from the CDO item or a property name read from the
' Outlook item. The two date pickers bound each other through SetDatePicker, which sets
' bolDateSelected and bolArchiveAll and then calls CheckSetButtons. Checking or clicking tree
' nodes routes through the Select All and De-select All menu handlers, which cascade the check
' state to subfolders.
Imports System.IO
Imports System.IO.Path
Imports System.Runtime.InteropServices

Imports Microsoft.Office.Interop

Imports Outlook = Microsoft.Office.Interop.Outlook

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Appends one row to objExtendedOutputFile, for example
    ''' `"C:\x.msg",&lt;storeid&gt;,&lt;entryid&gt;,&lt;to&gt;,&lt;categories&gt;` when strCDOItems
    ''' holds "To" and "Categories". When objCDOItem is Nothing, the store ID column and every
    ''' CDO-only column are left empty, while Outlook properties are still read.
    ''' </summary>
    Public Sub WriteItemAttributeToExtendedFile(ByRef objOutlookItem As Object, ByRef objCDOItem As Object,
        ByVal strFilePath As String)

        ' Resume Next is what keeps a row going when an item type lacks a property or a getter
        ' throws. The assignment then fails, strCellValue keeps the empty string set for that
        ' column, and the column is still written.
        On Error Resume Next

        Dim lngCDOLBound As Long

        Dim lngCDOUBound As Long
        Dim lngCDO As Long

        Dim objProperty As Object

        ' No extended file is open, so nothing is written and the item is skipped silently.
        If objExtendedOutputFile Is Nothing Then Exit Sub

        Dim strHeaderFile As String
        Dim strOutputLine As String
        Dim strCDOItemID As String

        Dim strCellValue As String

        strCDOItemID = ""
        ' The path is always wrapped in quotes, so a comma inside it does not split the column.
        strOutputLine = """" & strFilePath & """"
        strOutputLine = strOutputLine & ","

        Err.Clear()

        If objCDOItem Is Nothing Then
            strOutputLine = strOutputLine & ""
            strCDOItemID = ""
        Else
            ' The store ID is appended unquoted, after the comma already added for the path
            ' column.
            strOutputLine = strOutputLine & objCDOItem.StoreID
        End If

        Err.Clear()

        strCellValue = CallByName(objOutlookItem, "EntryId", CallType.Get)

        ' The EntryID column is filled only when the late-bound read succeeded; else it is empty.
        If Err.Number = 0 Then
            strOutputLine = strOutputLine & "," & strCellValue
        Else
            strOutputLine = strOutputLine & ","
        End If

        If strCDOItemID <> "" Then
            strCDOItemID = strCDOItemID & "-"
        End If

        ' strCDOItemID ends up as the item's EntryID, and that value names the header detail file
        ' below.
        strCDOItemID = strCDOItemID & objOutlookItem.EntryID

        Err.Clear()

        ' write CDO Properties
        lngCDOUBound = UBound(strCDOItems)
        ' If strCDOItems was never dimensioned, UBound raises, Err is set, the loop is skipped and
        ' the row keeps only its three leading columns.
        If Err.Number = 0 Then
            lngCDOLBound = LBound(strCDOItems)
            For lngCDO = lngCDOLBound To lngCDOUBound
                Err.Clear()

                ' Reset for each column, so a failed read leaves this column empty instead of
                ' repeating the previous column's value.
                strCellValue = ""

                ' A numeric entry is used as a CDO field index; any other entry is matched by
                ' name, ignoring case, and an unmatched name yields an empty column.
                If IsNumeric(strCDOItems(lngCDO)) Then
                    If Not objCDOItem Is Nothing Then
                        lngCDOLBound = CLng(strCDOItems(lngCDO))
                        objProperty = objCDOItem.Fields(lngCDOLBound)
                        strCellValue = objProperty.Value

                        If strCellValue <> "" Then
                            ' A non-empty field value is moved out of the row into
                            ' HeaderDetails\<EntryID>.txt, in the same folder as the extended
                            ' output file, and the cell holds a <FILE:path> marker instead.
                            strHeaderFile = FilePathOnly(strExtendedOutputFile, "\") & "\HeaderDetails\" & strCDOItemID & ".txt"

                            If Not My.Computer.FileSystem.DirectoryExists(FilePathOnly(strHeaderFile, "\")) Then
                                My.Computer.FileSystem.CreateDirectory(FilePathOnly(strHeaderFile, "\"))
                            End If

                            ' An older file for the same entry ID is removed before writing, so
                            ' the file holds only this run's value.
                            If My.Computer.FileSystem.FileExists(strHeaderFile) Then Kill(strHeaderFile)

                            Dim objHeaderFile As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(strHeaderFile,
                                False)
                            objHeaderFile.Write(strCellValue)
                            objHeaderFile.WriteLine()
                            objHeaderFile.Close()

                            strCellValue = "<FILE:" & strHeaderFile & ">"
                        End If
                    End If
                Else
                    ' Each Case only reads one property. Dates equal to 1 Jan 4501 leave the cell
                    ' empty, and a property the item type lacks fails under Resume Next, which
                    ' also leaves the cell empty.
                    Select Case LCase(strCDOItems(lngCDO))
                        Case "headers"
                            If Not objCDOItem Is Nothing Then
                                ' Only CDO items supply this column; without one it stays empty.
                                strCellValue = objCDOItem.Fields(&H7D001E).Value
                            End If

                        Case "conversationtopic"
                            strCellValue = objOutlookItem.ConversationTopic

                        Case "conversationindex"
                            strCellValue = objOutlookItem.ConversationIndex

                        Case "categories"
                            strCellValue = objOutlookItem.Categories

                        Case "companies"
                            strCellValue = objOutlookItem.Companies

                        Case "creationtime"
                            If objOutlookItem.TimeCreated <> CDate("01/01/4501") Then
                                strCellValue = objOutlookItem.TimeCreated
                            End If

                        Case "expirytime"
                            If objOutlookItem.ExpiryTime <> CDate("01/01/4501") Then
                                strCellValue = objOutlookItem.ExpiryTime
                            End If

                        Case "flagdueby"
                            If objOutlookItem.FlagDueBy <> CDate("01/01/4501") Then
                                strCellValue = objOutlookItem.FlagDueBy
                            End If

                        Case "flagrequest"
                            strCellValue = objOutlookItem.FlagRequest

                        Case "lastmodificationtime"
                            If objOutlookItem.LastModificationTime <> CDate("01/01/4501") Then
                                strCellValue = objOutlookItem.LastModificationTime
                            End If

                        Case "mileage"
                            strCellValue = objOutlookItem.Mileage

                        Case "noaging"
                            strCellValue = objOutlookItem.NoAging

                        Case "originatordeliveryreportrequested"
                            strCellValue = objOutlookItem.OriginatorDeliveryReportRequested

                        Case "readreceiptrequested"
                            strCellValue = objOutlookItem.ReadReceiptRequested

                        Case "timereceived"
                            If objOutlookItem.TimeReceived <> CDate("01/01/4501") Then
                                strCellValue = objOutlookItem.TimeReceived
                            End If

                        Case "remindertime"
                            If objOutlookItem.ReminderTime <> CDate("01/01/4501") Then
                                strCellValue = objOutlookItem.ReminderTime
                            End If

                        Case "sensitivity"
                            strCellValue = objOutlookItem.Sensitivity

                        Case "sent"
                            strCellValue = objOutlookItem.Sent

                        Case "timesent"
                            If objOutlookItem.TimeSent <> CDate("01/01/4501") Then
                                strCellValue = objOutlookItem.TimeSent
                            End If

                        Case "sentonbehalfofname"
                            strCellValue = objOutlookItem.SentOnBehalfOfName

                        Case "submitted"
                            strCellValue = objOutlookItem.Submitted

                        Case "to"
                            strCellValue = objOutlookItem.To

                        Case "cc"
                            strCellValue = objOutlookItem.CC

                        Case "bcc"
                            strCellValue = objOutlookItem.BCC
                    End Select
                End If

                ' A value containing a comma, a double quote or a line break is wrapped in double
                ' quotes, its own double quotes doubled, so it stays one column.
                If InStr(strCellValue, ",") > 0 Or InStr(strCellValue, """") > 0 Or InStr(strCellValue, vbLf) > 0 Or InStr(strCellValue, vbCr) > 0 Then
                    strCellValue = """" & Replace(strCellValue, """", """""") & """"
                End If

                strOutputLine = strOutputLine & "," & strCellValue
            Next lngCDO
        End If

        ' Write followed by WriteLine ends the row, so each call produces exactly one line.
        objExtendedOutputFile.Write(strOutputLine)
        objExtendedOutputFile.WriteLine()
    End Sub

    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) _
        Handles BackgroundWorker1.DoWork
    End Sub

    Private Sub chkExtractAttachments_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        chkExtractAttachments.Click
        ' Deleting attachments is offered only while extracting them is checked.
        chkDeleteAttachments.Enabled = chkExtractAttachments.Checked
    End Sub

    Private Sub Command1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Command1.Click
        ' While an archive or analysis run is in progress, the dates and folder tree are not
        ' reset.
        If bolArchiving Or bolAnalyzing Then Exit Sub

        Me.TabControl1.SelectTab(Tabs.Archive)

        ' MaxDate is raised to the current moment before Value is assigned. DateTimePicker2 then
        ' takes its MaxDate, as a later Now could already be past it.
        DateTimePicker1.MaxDate = Now
        DateTimePicker2.MaxDate = Now

        ' In the first 30 days of a year, the default start is 1 January of the previous year, so
        ' the range is not nearly empty. For example, on day 14 DateDiff gives 14 < 30 and the
        ' previous year is used; on day 70 the current year's 1 January is used.
        If DateDiff("d", DateSerial(Year(Now), 1, 1), Now) < 30 Then
            Me.DateTimePicker1.Value = DateSerial(Year(Now) - 1, 1, 1)
        Else
            Me.DateTimePicker1.Value = DateSerial(Year(Now), 1, 1)
        End If

        Me.DateTimePicker2.Value = DateTimePicker2.MaxDate

        ' The folder tree is rebuilt each time, which is also how the Refresh menu reloads it.
        LoadOutlookFolders()
        ' Assigning the picker values above raises ValueChanged, and SetDatePicker sets this flag
        ' True. Clearing it afterwards marks the range as the default rather than one the user
        ' chose.
        bolDateSelected = False
    End Sub

    Private Sub DateTimePicker1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        DateTimePicker1.ValueChanged
        SetDatePicker()
    End Sub

    Private Sub DateTimePicker2_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        DateTimePicker2.ValueChanged
        SetDatePicker()
    End Sub

    ''' <summary>
    ''' Shared by both ValueChanged handlers. It clamps each value into its picker's bounds, then
    ''' ties the bounds together so the start can never pass the end, and recomputes the archive-all
    ''' state and label.
    ''' </summary>
    Private Sub SetDatePicker()
        ' The end picker's limit moves forward with the clock, so a form left open still lets the
        ' user pick the current day.
        DateTimePicker2.MaxDate = Now
        bolDateSelected = True

        If DateTimePicker1.Value < DateTimePicker1.MinDate Then
            DateTimePicker1.Value = DateTimePicker1.MinDate
        End If

        If DateTimePicker2.Value > DateTimePicker2.MaxDate Then
            DateTimePicker2.Value = DateTimePicker2.MaxDate
        End If

        ' Setting each picker's bound from the other picker's value keeps the start at or before
        ' the end.
        DateTimePicker1.MaxDate = DateTimePicker2.Value
        DateTimePicker2.MinDate = DateTimePicker1.Value

        ' Archive-all holds only when the end is today and the start sits at its minimum. Any
        ' narrower range shows the dates in red.
        bolArchiveAll = (Now.Date = DateTimePicker2.Value.Date) And (DateTimePicker1.Value = DateTimePicker1.MinDate)

        If bolArchiveAll Then
            Label2.Text = "Ar&chiving ALL Items in the Selected Folders ..."
            Label2.ForeColor = Color.Black
        Else
            ' The ampersand marks the mnemonic letter of the label; the dates are shown as month
            ' abbreviation, day and year.
            Label2.Text = "Ar&chive Items from " & Format(DateTimePicker1.Value, "MMM d, yyyy") & " through " _
                              & Format(DateTimePicker2.Value, "MMM d, yyyy") & " ..."
            Label2.ForeColor = Color.Red
        End If

        ' Button states depend on the new range and flags, so they are re-evaluated after every
        ' change.
        CheckSetButtons()
    End Sub

    Private Sub txtMaxSubjectLen_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _
        txtMaxSubjectLen.TextChanged
        ' An empty, non-numeric or non-positive length resets to 255. Setting Text raises
        ' TextChanged again, and the second pass finds a valid value.
        If txtMaxSubjectLen.Text = "" Then
            txtMaxSubjectLen.Text = CStr(255)
        ElseIf Not IsNumeric(txtMaxSubjectLen.Text) OrElse CLng(txtMaxSubjectLen.Text) <= 0 Then
            txtMaxSubjectLen.Text = CStr(255)
        End If
    End Sub

    Private Sub TextBox1_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles TextBox1.LostFocus
        CheckSetButtons()
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBox1.TextChanged
        ' Every keystroke updates the shared archive directory. intArchDirLen counts a trailing
        ' backslash, giving the prefix length of the directory.
        strArchiveDirectory = TextBox1.Text
        intArchDirLen = Len(strArchiveDirectory & "\")

        ' Enabled once the text has two or more characters: "C:" gives length 3 and enables the
        ' button, while "C" gives 2 and disables it.
        Command4.Enabled = intArchDirLen > 2
    End Sub

    Private Sub TreeView1_AfterCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) _
        Handles TreeView1.AfterCheck
        ' bolProcessEvents gates the cascade, so checks set in code while it is False do not start
        ' a select or de-select of subfolders.
        If bolProcessEvents Then
            ' With recursion on, a check cascades to subfolders without asking; otherwise the user
            ' confirms the cascade first.
            If chkRecurseFolders.Checked Then
                Me.TreeView1.SelectedNode = e.Node
                If e.Node.Checked Then
                    SelectAllToolStripMenuItem_Click(Nothing, Nothing)
                Else
                    DeSelectAllToolStripMenuItem_Click(Nothing, Nothing)
                End If
            Else
                If e.Node.Checked Then
                    If MsgBoxResult.Yes = MsgBox("Select ALL Folders and Items below '" & e.Node.Text & "'?",
                            MsgBoxStyle.Question + vbYesNo) Then
                        Me.TreeView1.SelectedNode = e.Node
                        SelectAllToolStripMenuItem_Click(Nothing, Nothing)
                    End If
                Else
                    If MsgBoxResult.Yes = MsgBox("De-select ALL Folders and Items below '" & e.Node.Text & "'?",
                            MsgBoxStyle.Question + vbYesNo) Then
                        Me.TreeView1.SelectedNode = e.Node
                        DeSelectAllToolStripMenuItem_Click(Nothing, Nothing)
                    End If
                End If
            End If
        End If

        ' The changed node is selected and scrolled into view whether or not a cascade ran.
        Me.TreeView1.SelectedNode = e.Node
        e.Node.EnsureVisible()
    End Sub

    Private Sub TreeView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeView1.DoubleClick
        Dim intNode As Integer

        On Error Resume Next

        If Me.TreeView1.SelectedNode.GetNodeCount(False) > 0 Then
            If MsgBoxResult.No = MsgBox("Reload the folders?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) Then Exit Sub

            ' A store's folder nodes are removed, and loaded again below.
            If Me.TreeView1.SelectedNode.Parent Is Nothing Then
                ' Walking the children from last to first keeps the indices of the children not
                ' yet visited valid while items are removed.
                For intNode = Me.TreeView1.SelectedNode.Nodes.Count - 1 To 0 Step -1
                    If TreeView1.SelectedNode.Nodes(intNode).Parent Is Nothing Then
                        Me.TreeView1.Nodes(1).Expand()
                    ElseIf TreeView1.SelectedNode.Nodes(intNode).Parent.FullPath = Me.TreeView1.SelectedNode.FullPath Then
                        Me.TreeView1.SelectedNode.Nodes.Remove(TreeView1.SelectedNode.Nodes(intNode))
                    End If
                Next
            End If
        End If

        ' Runs whether or not children existed, so a double-click on an unloaded folder loads it.
        LoadSelectedFolder(Nothing)
    End Sub

    Private Sub TreeView1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles TreeView1.MouseUp
        Dim p As System.Drawing.Point
        Dim strWhich As String

        p.X = e.X
        p.Y = e.Y

        strWhich = Nothing

        Select Case e.Button
            Case System.Windows.Forms.MouseButtons.Left
                strWhich = "L"

            Case System.Windows.Forms.MouseButtons.Right
                ' The context menu opens at the click point, in coordinates relative to the tree.
                Me.ContextMenuStrip1.Show(Me.TreeView1, p)
                strWhich = "R"

            Case System.Windows.Forms.MouseButtons.Middle
                strWhich = "M"

            Case System.Windows.Forms.MouseButtons.XButton1
                strWhich = "X1"

            Case System.Windows.Forms.MouseButtons.XButton2
                strWhich = "X2"

            Case System.Windows.Forms.MouseButtons.None
                strWhich = Nothing

        End Select
    End Sub

    ''' <summary>
    ''' Mirrors the cascade in TreeView1_AfterCheck, but has no bolProcessEvents gate and also
    ''' refreshes the buttons.
    ''' </summary>
    Private Sub TreeView1_NodeMouseClick(ByVal sender As Object,
        ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) _
        Handles TreeView1.NodeMouseClick
        If chkRecurseFolders.Checked Then
            Me.TreeView1.SelectedNode = e.Node
            If e.Node.Checked Then
                SelectAllToolStripMenuItem_Click(Nothing, Nothing)
            Else
                DeSelectAllToolStripMenuItem_Click(Nothing, Nothing)
            End If
        Else
            If e.Node.Checked Then
                If MsgBoxResult.Yes = MsgBox("Select ALL Folders and Items below '" & e.Node.Text & "'?",
                        MsgBoxStyle.Question + vbYesNo) Then
                    Me.TreeView1.SelectedNode = e.Node
                    SelectAllToolStripMenuItem_Click(Nothing, Nothing)
                End If
            Else
                If MsgBoxResult.Yes = MsgBox("De-select ALL Folders and Items below '" & e.Node.Text & "'?",
                        MsgBoxStyle.Question + vbYesNo) Then
                    Me.TreeView1.SelectedNode = e.Node
                    DeSelectAllToolStripMenuItem_Click(Nothing, Nothing)
                End If
            End If
        End If

        CheckSetButtons()

        Me.TreeView1.SelectedNode = e.Node
        e.Node.EnsureVisible()
    End Sub

    ''' <summary>
    ''' ORs ES_NUMBER into the window style of the control whose handle is given, so the edit box
    ''' accepts only digits.
    ''' </summary>
    Function SetNumeric(ByVal hwnd As Long) As Boolean
        Dim ret As Long
        Dim lngStyle As Long

        ' SetWindowLong returns the previous style, so SetNumeric is False when ES_NUMBER was
        ' already set.
        ret = GetWindowLong(hwnd, GWL_STYLE)

        lngStyle = ret Or ES_NUMBER

        ret = SetWindowLong(hwnd, GWL_STYLE, lngStyle)
        SetNumeric = (lngStyle <> ret)
    End Function

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Each tick rewrites the first status strip item with the current date and time in the
        ' long formats.
        Me.StatusStrip1.Items.Item(0).Text = Format(Now, "Long Date") + " " + Format(Now, "Long Time")
    End Sub

    Private Sub Text1ToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles Text1ToolStripMenuItem.Click
        If Me.TreeView1.SelectedNode Is Nothing Then Exit Sub
        ' Existing children are cleared so the reload below rebuilds them rather than adding
        ' duplicates.
        If Me.TreeView1.SelectedNode.GetNodeCount(False) > 0 Then Me.TreeView1.SelectedNode.Nodes.Clear()
        ' bolAutoRecurse is True only for the duration of this one LoadSelectedFolder call and is
        ' cleared right after it returns.
        bolAutoRecurse = True
        LoadSelectedFolder(Nothing)
        bolAutoRecurse = False
    End Sub

    Private Sub SelectAllToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles SelectAllToolStripMenuItem.Click
        If Me.TreeView1.SelectedNode Is Nothing Then Exit Sub
        If Not Me.TreeView1.SelectedNode.Checked Then Me.TreeView1.SelectedNode.Checked = True

        Dim objNode As TreeNode = Me.TreeView1.SelectedNode

        ' Checks the selected node, reloads its children when they are out of step with Outlook,
        ' then checks every subfolder node.
        Dim objFolder As Outlook.MAPIFolder = Nothing

        objFolder = GetSelectedTreeFolder(Nothing)

        If Not objFolder Is Nothing Then
            ' When the Outlook folder's subfolder count differs from the loaded child nodes, the
            ' subtree is reloaded first, so the cascade below reaches every subfolder.
            If (objFolder.Folders.Count > 0) And objFolder.Folders.Count <> Me.TreeView1.SelectedNode.GetNodeCount(
                False) Then Text1ToolStripMenuItem_Click(Nothing, Nothing)
            If Me.TreeView1.SelectedNode.GetNodeCount(False) > 0 Then
                ' The cascade starts at the first child node with the checked state set to True.
                SelectSubFolders(Me.TreeView1.SelectedNode.FirstNode, True)
            End If
        End If

        CheckSetButtons()

        ' The node captured at the start is reselected, since the reload and cascade above can
        ' move the selection.
        Me.TreeView1.SelectedNode = objNode
        objNode.EnsureVisible()
    End Sub

    Private Sub DeSelectAllToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles DeSelectAllToolStripMenuItem.Click
        If Not Me.TreeView1.SelectedNode Is Nothing Then
            If Me.TreeView1.SelectedNode.Checked Then Me.TreeView1.SelectedNode.Checked = False

            ' Unlike Select All, no reload happens here: only child nodes already loaded are
            ' unchecked.
            If Me.TreeView1.SelectedNode.GetNodeCount(False) > 0 Then SelectSubFolders(Me.TreeView1.SelectedNode.FirstNode,
                False)
        End If

        CheckSetButtons()
    End Sub

    Private Sub RefreshToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles RefreshToolStripMenuItem.Click
        ' Refresh resets the dates and reloads the folders exactly as Command1 does, including its
        ' guard against running during archiving or analysis.
        Command1_Click(Nothing, Nothing)
    End Sub
End Class
