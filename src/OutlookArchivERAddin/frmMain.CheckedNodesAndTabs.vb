Option Strict Off
Option Explicit On

Imports System
Imports System.IO
Imports Microsoft.Office.Interop
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Imports Microsoft.Win32

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds and maintains the main form's archive-folder selection, sender-name preview,
    ''' authorization check and control layout. GetCheckedNodes walks a TreeNodeCollection
    ''' depth-first and copies every checked node into a flat output collection, skipping any whose
    ''' Name is already there. SetCheckedNode searches depth-first for a node by Name and checks it,
    ''' using bolAutoRecurse both as an entry guard and as a switch that stops re-entry while
    ''' Checked changes. Selecting tab index 3 reads the stored authorization code and calls
    ''' btnVerifyCode_Click with a Nothing sender, so success is silent but failure still warns and
    ''' sets bolAuthorized False and intMaxItems to 20. The resize handlers anchor controls to the
    ''' right or bottom edges by hand.
    ''' </summary>
    Private Function GetCheckedNodes(ByRef nodCheckList As TreeNodeCollection, ByRef ndsList As TreeNodeCollection) As Boolean
        For Each childNode As TreeNode In nodCheckList
            If childNode.Checked Then
                'Add Node to ndsList
                Dim FoundNodes() As TreeNode = ndsList.Find(childNode.Name, False)
                ' Find with searchAllChildren False checks only the top level of ndsList by Name,
                ' which matches how clones are added, so a node checked in two places is copied
                ' once.
                If FoundNodes.Length = 0 Then
                    ' A TreeNode cannot sit in two trees at once, so a clone is added; the clone
                    ' carries its whole subtree, so a checked child of a checked parent appears
                    ' both inside the parent's clone and as its own entry.
                    Dim nodeClone As TreeNode = childNode.Clone
                    ndsList.Add(nodeClone)
                End If
            End If
            ' Check the child nodes of this node.
            If childNode.GetNodeCount(False) > 0 Then GetCheckedNodes(childNode.Nodes, ndsList)
        Next
        ' No failure path exists, so callers always get True.
        GetCheckedNodes = True
    End Function
    Private Function SetCheckedNode(ByRef nodCheckList As TreeNodeCollection, ByVal Key As String) As Boolean
        ' When bolAutoRecurse is False the function returns False at once without searching; this
        ' guard is what stops the recursion started below.
        If Not bolAutoRecurse Then Exit Function
        SetCheckedNode = False
        For Each childNode As TreeNode In nodCheckList
            If childNode.Name = Key Then
                ' The flag is cleared while Checked changes, so a handler that reacts to the
                ' change and calls back into this function returns at the guard instead of
                ' recursing; it is restored right after.
                bolAutoRecurse = False
                childNode.Checked = True
                bolAutoRecurse = True
                SetCheckedNode = True
                Exit Function
            End If
            ' Check the child nodes of this node.
            If childNode.GetNodeCount(False) > 0 Then SetCheckedNode = SetCheckedNode(childNode.Nodes, Key)
            If SetCheckedNode Then Exit Function
        Next
    End Function

    Private Sub chkIncludeSenderName1_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkIncludeSenderName1.CheckedChanged
        ' The second option only makes sense with the first; unchecking the first clears the
        ' second, which raises its own handler as well.
        chkIncludeSenderName2.Enabled = chkIncludeSenderName1.Checked
        If Not chkIncludeSenderName2.Enabled Then chkIncludeSenderName2.Checked = False

        ' Still needed when the second box was already unchecked, since then no second event fires
        ' to refresh the preview.
        UpdateSenderDisplay()
    End Sub

    Private Sub chkIncludeSenderName2_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkIncludeSenderName2.CheckedChanged
        UpdateSenderDisplay()
    End Sub
    ''' <summary>
    ''' Preview rules: first off shows the subject only; first on and second off puts the sender in
    ''' brackets after the subject; both on puts the sender first and the subject in brackets.
    ''' </summary>
    Private Sub UpdateSenderDisplay()
        If chkIncludeSenderName1.Checked Then
            If Not chkIncludeSenderName2.Checked Then
                Label5.Text = "Sample Subject - [Doe, John]"
            Else
                Label5.Text = "Doe, John - [Sample Subject]"
            End If
        Else
            Label5.Text = "Sample Subject"
        End If
    End Sub

    Private Sub TabPage1_Resize(sender As System.Object, e As System.EventArgs) Handles TabPage1.Resize
        ' Layout is skipped when minimized, where client sizes collapse and the subtractions below
        ' would give negative sizes.
        If WindowState = FormWindowState.Minimized Then Exit Sub

        ' Right-anchors GroupBox2 with a 5-pixel margin; e.g. client width 600 and group width 200
        ' put it at 395, Label2 at 375 with width 220.
        GroupBox2.Left = Me.TabPage1.ClientSize.Width - 5 - GroupBox2.Width
        Label2.Left = GroupBox2.Left - 20
        Label2.Width = TabPage1.ClientSize.Width - Label2.Left - 5
        TreeView1.Width = GroupBox2.Left - TreeView1.Left - 10
        TreeView1.Height = TabPage1.ClientSize.Height - TreeView1.Top - 10
    End Sub

    Private Sub btnVerifyCode_Click(sender As System.Object, e As System.EventArgs) Handles btnVerifyCode.Click
        Me.Cursor = Cursors.WaitCursor

        Try
            ' An empty decrypted result skips everything with no message and no state change; a
            ' decryption exception goes to the Catch block.
            Dim strDecryptedText As String = objITWCrypto.Decrypt(txtAuthorizationCode.Text, CALLEMEX_AUTHORIZATION_KEY, "")
            If strDecryptedText <> "" Then
                If VerifyAuthorization(txtAuthorizationCode.Text) Then
                    ' Stored under the same key the tab-index-3 branch reads back.
                    SaveSetting(strAppName, "Settings", "Registration", txtAuthorizationCode.Text)
                    ' objXMLVerification must hold the verification XML by this point; every
                    ' element below is read from its first child.
                    objXMLVerificationRoot = objXMLVerification.FirstChild

                    ' A missing element makes the indexer return Nothing and InnerXml throw, which
                    ' the Catch shows as a decryption error.
                    txtVerifications.Text = "Name:" & vbTab & vbTab & objXMLVerificationRoot("Name").InnerXml & vbCrLf
                    txtVerifications.Text = txtVerifications.Text & "Order Id:" & vbTab & vbTab & objXMLVerificationRoot("OrderId").InnerXml & vbCrLf
                    txtVerifications.Text = txtVerifications.Text & "Company:" & vbTab & vbTab & objXMLVerificationRoot("Company").InnerXml & vbCrLf
                    txtVerifications.Text = txtVerifications.Text & "Address:" & vbTab & vbTab & objXMLVerificationRoot("Address").InnerXml & vbCrLf
                    txtVerifications.Text = txtVerifications.Text & vbTab & vbTab & objXMLVerificationRoot("City").InnerXml & vbCrLf
                    txtVerifications.Text = txtVerifications.Text & vbTab & vbTab & objXMLVerificationRoot("State").InnerXml & vbCrLf
                    txtVerifications.Text = txtVerifications.Text & vbTab & vbTab & objXMLVerificationRoot("ZIP").InnerXml & vbCrLf
                    txtVerifications.Text = txtVerifications.Text & "email:" & vbTab & vbTab & objXMLVerificationRoot("EMail").InnerXml & vbCrLf
                    txtVerifications.Text = txtVerifications.Text & "Phone:" & vbTab & vbTab & objXMLVerificationRoot("Phone").InnerXml & vbCrLf
                    txtVerifications.Text = txtVerifications.Text & "Valid Versions:" & vbTab & objXMLVerificationRoot("CALLEMEXVersion").InnerXml & vbCrLf
                    txtVerifications.Text = txtVerifications.Text & "License Count:" & vbTab & objXMLVerificationRoot("Licenses").InnerXml & vbCrLf & vbCrLf

                    ' This branch only changes the text shown; intMaxItems is not set here on
                    ' success.
                    If IsNumeric(objXMLVerificationRoot("MaxItems").InnerXml) Then
                        txtVerifications.Text = txtVerifications.Text & "There is Limit of " & objXMLVerificationRoot("MaxItems").InnerXml & " Items that can be Archived." & vbCrLf
                    Else
                        txtVerifications.Text = txtVerifications.Text & "There is no Limit on the Quantity of Items that can be Archived." & vbCrLf
                    End If

                    ' And evaluates both sides; a valid ValidFrom with no valid ValidThru adds no
                    ' line.
                    If IsDate(objXMLVerificationRoot("ValidFrom").InnerXml) And IsDate(objXMLVerificationRoot("ValidThru").InnerXml) Then
                        txtVerifications.Text = txtVerifications.Text & "You may use ArchivER between " & objXMLVerificationRoot("ValidFrom").InnerXml & " through " & objXMLVerificationRoot("ValidThru").InnerXml & "."
                    ElseIf IsDate(objXMLVerificationRoot("ValidThru").InnerXml) Then
                        txtVerifications.Text = txtVerifications.Text & "ArchivER will expire on " & objXMLVerificationRoot("ValidThru").InnerXml & "."
                    End If

                    ' A Nothing sender means a silent check from tab selection, so only a button
                    ' click shows the success box.
                    If Not sender Is Nothing Then
                        MsgBox("The Authorization Code is Valid!", MsgBoxStyle.Information)
                    End If
                Else
                    ' failed
                    Me.Cursor = Cursors.Default
                    ' A code that decrypts but fails verification falls back to a 20-item limit.
                    bolAuthorized = False
                    intMaxItems = 20
                    txtVerifications.Text = "There is Limit of " & CStr(intMaxItems) & " Items that can be Archived."
                    MsgBox("The Authorization Code is not Valid!", MsgBoxStyle.Exclamation)
                End If
            End If
        Catch ex As Exception
            ' Any exception in decrypting or reading the XML gets the same 20-item fallback plus
            ' the exception text.
            Me.Cursor = Cursors.Default
            bolAuthorized = False
            intMaxItems = 20
            txtVerifications.Text = "There is Limit of " & CStr(intMaxItems) & " Items that can be Archived." & vbCrLf & vbCrLf
            txtVerifications.Text = txtVerifications.Text & "Decryption Error: " & ex.Message
            MsgBox("The Authorization Code is not Valid!", MsgBoxStyle.Exclamation)
        End Try

        ' Runs on every path, so the wait cursor never stays on.
        Me.Cursor = Cursors.Default

    End Sub

    Private Sub TabControl1_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        Select Case TabControl1.SelectedIndex
            Case Tabs.Archive
                ' Folders load only on the first visit to the archive tab; bolAnalyzing is True
                ' only while they load.
                If TreeView1.Nodes.Count = 0 Then
                    bolAnalyzing = True
                    LoadOutlookFolders()
                    bolAnalyzing = False

                    ' Processes pending messages so the newly filled tree paints before the
                    ' handler returns.
                    Application.DoEvents()
                    Me.Refresh()
                End If
            Case 3
                ' Runs on every visit to index 3, so the box always shows the stored code and is
                ' re-verified.
                txtAuthorizationCode.Text = GetSetting(strAppName, "Settings", "Registration", "")
                btnVerifyCode_Click(Nothing, Nothing)
        End Select
    End Sub

    Private Sub txtAuthorizationCode_Click(sender As System.Object, e As System.EventArgs) Handles txtAuthorizationCode.Click
        txtAuthorizationCode.SelectAll()
    End Sub

    Private Sub btnClear_Click(sender As System.Object, e As System.EventArgs) Handles btnClear.Click
        txtAuthorizationCode.Clear()
    End Sub

    Private Sub txtAuthorizationCode_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtAuthorizationCode.TextChanged
        ' Strips line breaks from pasted codes; setting Text can re-raise this event, but that
        ' pass finds no line break left.
        txtAuthorizationCode.Text = txtAuthorizationCode.Text.Replace(vbCrLf, "")
    End Sub

    Private Sub Panel1_Resize(sender As System.Object, e As System.EventArgs) Handles Panel1.Resize
        If WindowState = FormWindowState.Minimized Then Exit Sub

        ' Buttons are chained right to left, each placed from the one before, so the order of
        ' these lines matters; 30-pixel gaps separate groups, 5-pixel gaps join pairs.
        CommandButton3.Left = Me.ClientSize.Width - CommandButton3.Width - 10
        CommandButton1.Left = CommandButton3.Left - CommandButton1.Width - 30
        Command2.Left = CommandButton1.Left - Command2.Width - 5
        Command1.Left = Command2.Left - Command1.Width - 30
        Command5.Left = Command1.Left - Command5.Width - 30
        Command3.Left = Command5.Left - Command3.Width - 5
    End Sub

    Private Sub TabPage2_Resize(sender As System.Object, e As System.EventArgs) Handles TabPage2.Resize
        If WindowState = FormWindowState.Minimized Then Exit Sub

        ' Width minus twice Left leaves equal left and right margins.
        GroupBox3.Width = TabPage2.ClientSize.Width - (2 * GroupBox3.Left)
        GroupBox4.Width = TabPage2.ClientSize.Width - (2 * GroupBox4.Left)
        txtData1.Width = GroupBox4.ClientSize.Width - txtData1.Left - 10
        txtData2.Width = GroupBox4.ClientSize.Width - txtData2.Left - 10
        txtData3.Width = GroupBox4.ClientSize.Width - txtData3.Left - 10
        ProgressBar1.Width = GroupBox4.ClientSize.Width - ProgressBar1.Left - 10
        ProgressBar2.Width = GroupBox4.ClientSize.Width - ProgressBar2.Left - 10
        ProgressBar3.Width = GroupBox4.ClientSize.Width - ProgressBar3.Left - 10
        ProgressBar4.Width = GroupBox4.ClientSize.Width - ProgressBar4.Left - 10
        ProgressBar5.Width = GroupBox4.ClientSize.Width - ProgressBar5.Left - 10
    End Sub

    Private Sub TabPage4_Resize(sender As System.Object, e As System.EventArgs) Handles TabPage4.Resize
        ' Unlike the other resize handlers, this one has no minimized check.
        btnVerifyCode.Left = Me.TabPage4.ClientSize.Width - 10 - btnVerifyCode.Width
        btnClear.Left = btnVerifyCode.Left - 10 - btnClear.Width
        txtAuthorizationCode.Width = TabPage4.ClientSize.Width - (2 * txtAuthorizationCode.Left)
        txtVerifications.Width = txtAuthorizationCode.Width
        txtVerifications.Height = TabPage4.ClientSize.Height - txtVerifications.Top - 5
    End Sub

    Private Sub frmMain_Resize(sender As System.Object, e As System.EventArgs) Handles Me.Resize
        ' Makes the tab control end where Panel1 starts.
        TabControl1.Height = Panel1.Top
    End Sub

    Private Sub chkCreateExtendedAttributesFile_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkCreateExtendedAttributesFile.CheckedChanged
        grpExtendedAttributes.Enabled = chkCreateExtendedAttributesFile.Checked
    End Sub

    Private Sub btnSelectExtendedAttributeCfgFile_Click(sender As System.Object, e As System.EventArgs) Handles btnSelectExtendedAttributeCfgFile.Click
        OpenFileDialog1.AddExtension = True
        OpenFileDialog1.CheckFileExists = True
        OpenFileDialog1.CheckPathExists = True
        OpenFileDialog1.DefaultExt = "ini"
        OpenFileDialog1.Filter = "Configuration Files|*.ini"
        OpenFileDialog1.FilterIndex = 0

        ' Opens in the current file's folder when that file exists, otherwise in the application
        ' folder.
        If My.Computer.FileSystem.FileExists(txtExtendedAttributesCfgFile.Text) Then
            OpenFileDialog1.InitialDirectory = FilePathOnly(txtExtendedAttributesCfgFile.Text, "\")
            OpenFileDialog1.FileName = txtExtendedAttributesCfgFile.Text
        Else
            OpenFileDialog1.InitialDirectory = My.Application.Info.DirectoryPath
            OpenFileDialog1.FileName = ""
        End If
        OpenFileDialog1.Multiselect = False
        OpenFileDialog1.Title = "Select Extended Attribute Configuration File"
        OpenFileDialog1.RestoreDirectory = True

        ' Only OK updates the path; Cancel leaves the text box unchanged.
        If OpenFileDialog1.ShowDialog = DialogResult.OK Then
            txtExtendedAttributesCfgFile.Text = OpenFileDialog1.FileName
        End If
    End Sub

End Class
