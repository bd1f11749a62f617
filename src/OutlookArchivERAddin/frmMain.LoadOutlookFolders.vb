' Fills TreeView1 with the top-level Outlook stores of the MAPI namespace so the user can pick
' folders. It first sets OutLookVersion, then, when the extended-attributes option is on, writes a
' CSV header from a config section, fills strCDOItems and opens a CDO session for later use. Each
' store that passes the command-line and checkbox filter becomes a root node keyed by its EntryID,
' and LoadSubFolders fills in its children. oNameSpc must already be connected; the method also
' resets CurrCheckedItems and replaces oFolders.
Imports System.IO
Imports Microsoft.Office.Interop
Imports Microsoft.Win32
Imports BrariRio

Partial Public Class frmMain
    Inherits Form

    Public Sub LoadOutlookFolders()
        Dim aryVersion() As String
        Dim lngCntr_1 As Long
        Dim lngCntr_2 As Long
        Dim tvwNode As TreeNode = Nothing
        Dim strEntryID As String = ""
        Dim strExtendedAttributesCfgFile As String = ""
        Dim strExtendedAttributesMsg As String = ""

        On Error Resume Next
        Cursor = Cursors.WaitCursor
        strEntryID = ""
        ' An empty version string from Outlook falls back to the default value of the
        ' Outlook.Application registry key.
        strEntryID = _AppOutlook.Version
        If strEntryID = "" Then
            strEntryID = My.Computer.Registry.ClassesRoot.GetValue("Outlook.Application", "")
        End If
        ' The text before the first dot is the major version, so "11.0.8" gives 11; the InStr
        ' checks run only when Split yields no elements.
        aryVersion = Split(strEntryID, ".")
        If UBound(aryVersion) <> -1 Then
            OutLookVersion = aryVersion(0)
        Else
            If InStr(strEntryID, "8.") Then
                OutLookVersion = 8
            ElseIf InStr(strEntryID, "9.") Then
                OutLookVersion = 9
            ElseIf InStr(strEntryID, "10.") Then
                OutLookVersion = 10
            ElseIf InStr(strEntryID, "11.") Then
                OutLookVersion = 11
            End If
        End If

        If oNameSpc Is Nothing Then
            MsgBox("Error connecting to the Microsoft Mail Object interface ('MAPI').  Please verify it is correctly installed and registered.", vbCritical)
            Cursor = Cursors.Default
            Exit Sub
        End If

        If chkCreateExtendedAttributesFile.Checked Then
            If My.Computer.FileSystem.FileExists(txtExtendedAttributesCfgFile.Text) Then
                strExtendedAttributesCfgFile = txtExtendedAttributesCfgFile.Text
                ' The section is read as null-separated "name=value" entries; aryVersion is reused
                ' here to hold them.
                strExtendedAttributesMsg = GetPKeySection("Extended Attributes", strExtendedAttributesCfgFile)
                If strExtendedAttributesMsg <> "" Then
                    aryVersion = Split(strExtendedAttributesMsg, vbNullChar)
                    Err.Clear()
                    ' Under Resume Next, a UBound that fails leaves Err set, and the CSV setup is
                    ' skipped.
                    lngCntr_1 = UBound(aryVersion)
                    If Err.Number = 0 Then
                        ' The CSV sits beside the log with the same base name, for example
                        ' "run.log" becomes "run.csv". Any old copy is deleted and the writer does
                        ' not append.
                        strExtendedOutputFile = strAppLogFileName.Replace(".log", ".csv")
                        If My.Computer.FileSystem.FileExists(strExtendedOutputFile) Then
                            Kill(strExtendedOutputFile)
                        End If
                        objExtendedOutputFile = My.Computer.FileSystem.OpenTextFileWriter(strExtendedOutputFile, False)
                        ReDim strCDOItems(UBound(aryVersion))
                        strExtendedAttributesMsg = "FileName,StoreID,EntryID"
                        ' The entry "Size=abc" adds ",Size" to the header after the fixed
                        ' FileName, StoreID and EntryID columns, and stores "abc" at the same
                        ' index in strCDOItems.
                        For lngCntr_1 = LBound(aryVersion) To UBound(aryVersion)
                            strExtendedAttributesMsg = strExtendedAttributesMsg & "," & aryVersion(lngCntr_1).Remove(InStr(aryVersion(lngCntr_1), "=") - 1)
                            strCDOItems(lngCntr_1) = Mid(aryVersion(lngCntr_1), InStr(aryVersion(lngCntr_1), "=") + 1)
                        Next
                        objExtendedOutputFile.Write(strExtendedAttributesMsg)
                        objExtendedOutputFile.WriteLine()
                        oCDO = New MAPI.Session
                        If oCDO Is Nothing Then
                            MsgBox("Could not create CDO instance")
                            MsgBox("Error connecting to the Microsoft Mail Object interface ('MAPI').  Please verify it is correctly installed and registered.", vbCritical)
                        Else
                            ' Logs on with no profile name or password. The dialog may be shown,
                            ' and an existing session is reused rather than a new one started.
                            oCDO.Logon("", "", True, False)
                        End If
                    End If
                End If
            End If
        End If
        ' From here on, errors raised while clearing the tree or reading oNameSpc.Folders are no
        ' longer swallowed.
        On Error GoTo 0
        TreeView1.Nodes.Clear()
        CurrCheckedItems = 0
        oFolders = oNameSpc.Folders

        If oFolders Is Nothing Then
            MsgBox("Error connecting to the Folders in the Microsoft Mail Object interface ('MAPI') name space.  Please verify it is correctly installed and registered.", vbCritical)
            Cursor = Cursors.Default
            Exit Sub
        End If

        On Error Resume Next
        For lngCntr_1 = 1 To oFolders.Count
            On Error Resume Next
            ' With -upf or /upf on the command line, only "Public Folders" loads. Without either
            ' switch, every other store loads. Ticking chkEnablePublicFolders admits every store
            ' in both cases.
            If (oFolders(lngCntr_1).Name = "Public Folders" And (InStr(LCase(Command()), "-upf") > 0 Or InStr(LCase(Command()), "/upf") > 0)) Or _
            chkEnablePublicFolders.Checked Or _
            (oFolders(lngCntr_1).Name <> "Public Folders" And InStr(LCase(Command()), "-upf") = 0 And InStr(LCase(Command()), "/upf") = 0) Then

                StatusMsg.Text = "Loading  Folder " & oFolders.Item(lngCntr_1).Name & " ..."
                Err.Clear()
                ' Err is cleared first, so a failure reading the EntryID is reported by the
                ' message in the Else branch, with Err.Description.
                strEntryID = oNameSpc.Folders.Item(lngCntr_1).EntryID
                If Err.Number = 0 Then
                    On Error GoTo 0
                    ' The loop stops at the first character that is not "0". If it runs past the
                    ' end, the ID is rejected as invalid.
                    For lngCntr_2 = 1 To Len(strEntryID)
                        If Not Mid(strEntryID, lngCntr_2, 1) = "0" Then
                            Exit For
                        End If
                    Next
                    If lngCntr_2 > Len(strEntryID) Then
                        MsgBox("An error occured while loading the following folder.  This folder is not available until the error is corrected." & vbCrLf & vbCrLf & "Folder:" & vbTab & oNameSpc.Folders.Item(lngCntr_1).Name & vbCrLf & vbCrLf & "Error:" & vbTab & "Invalid Folder EntryID.", vbCritical)
                    Else
                        On Error Resume Next
                        tvwNode = Nothing
                        ' A missing key raises or returns Nothing under Resume Next, so tvwNode
                        ' stays Nothing and a new root node is added.
                        tvwNode = TreeView1.Nodes(strEntryID)
                        If tvwNode Is Nothing Then
                            tvwNode = TreeView1.Nodes.Add(strEntryID, oFolders(lngCntr_1).Name)
                        Else
                            WriteLog("Skipping: Item " & oFolders(lngCntr_1).Name & ".  Duplicate MAPI Folder Entry id: " & strEntryID & ".")
                            If CBool(GetSetting(strAppName, "Settings", "ProcessDuplicateFolders", "False")) Then
                                ' When the ProcessDuplicateFolders setting is true, the duplicate
                                ' gets a unique key such as "_X0003" for the third store.
                                strEntryID = strEntryID & "_X" & Format(lngCntr_1, "0000")
                                tvwNode = TreeView1.Nodes.Add(strEntryID, oFolders(lngCntr_1).Name)
                            End If
                        End If
                        On Error GoTo 0
                        If Not tvwNode Is Nothing Then
                            tvwNode.ImageIndex = 11
                            tvwNode.EnsureVisible()
                            tvwNode.Expand()
                            ' Tag always holds the real EntryID, even when the node key carries a
                            ' "_X" suffix.
                            tvwNode.Tag = oFolders.Item(lngCntr_1).EntryID
                            TreeView1.Refresh()
                            LoadSubFolders(oFolders.Item(lngCntr_1), tvwNode)
                        End If
                    End If
                Else
                    MsgBox("An error occured while loading the following folder.  This folder is not available until the error is corrected." & vbCrLf & vbCrLf & "Folder:" & vbTab & oNameSpc.Folders.Item(lngCntr_1).Name & vbCrLf & vbCrLf & "Error:" & vbTab & Err.Description, vbCritical)
                End If
            End If
        Next

        Me.Cursor = Cursors.Default
        On Error GoTo 0
        ' When there are two or more roots, the first is selected and the second is scrolled into
        ' view.
        If TreeView1.Nodes.Count > 1 Then
            TreeView1.SelectedNode = TreeView1.Nodes(0)
            TreeView1.Nodes(1).EnsureVisible()
        End If

    End Sub

End Class
