' Runs when the main form closes: it shuts down the Outlook connection, saves every option on the
' form to the "Settings" section under the application's name through SaveSetting, writes an exit
' log entry, and then closes and clears the extended-attributes output file and the log file.
Imports System.IO

Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.VisualBasic

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private Sub frmMain_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        CloseOutlook()
        ' SaveSetting stores only strings, so check boxes are saved as "True" or "False" through
        ' CStr, and the combo box index is saved as -1 when nothing is selected.
        SaveSetting(modArchivER.strAppName, "Settings", "MaxSubjectLen", txtMaxSubjectLen.Text)
        SaveSetting(modArchivER.strAppName, "Settings", "EnablePublicFolders", CStr(chkEnablePublicFolders.Checked))
        SaveSetting(modArchivER.strAppName, "Settings", "RemoveAttachments", CStr(chkDeleteAttachments.Checked))
        SaveSetting(modArchivER.strAppName, "Settings", "DeleteItems", CStr(chkDeleteMsg1.Checked))
        SaveSetting(modArchivER.strAppName, "Settings", "DeleteFolders", CStr(chkDeleteMsg2.Checked))
        SaveSetting(modArchivER.strAppName, "Settings", "ExtractAttachments", CStr(chkExtractAttachments.Checked))
        SaveSetting(modArchivER.strAppName, "Settings", "AutoRecurse", CStr(chkRecurseFolders.Checked))
        SaveSetting(modArchivER.strAppName, "Settings", "IncludeSenderName", CStr(chkIncludeSenderName1.Checked))
        SaveSetting(modArchivER.strAppName, "Settings", "PrefixSenderName", CStr(chkIncludeSenderName2.Checked))
        SaveSetting(modArchivER.strAppName, "Settings", "DefaultSave", CStr(ComboBox1.SelectedIndex))
        SaveSetting(modArchivER.strAppName, "Settings", "Location", TextBox1.Text)
        SaveSetting(modArchivER.strAppName, "Settings", "UseVCalVCard", CStr(chkVCardCal.Checked))
        SaveSetting(modArchivER.strAppName, "Settings", "ExtAttrCfgFile", txtExtendedAttributesCfgFile.Text)
        SaveSetting(modArchivER.strAppName, "Settings", "ExtractExtAttr", CStr(chkCreateExtendedAttributesFile.Checked))

        ' Select Case True takes the first checked option and saves its position, so
        ' optExistingFiles2 saves "1"; if none is checked, no ExistingFile value is written and
        ' the earlier one stays.
        Select Case True
            Case optExistingFiles1.Checked
                SaveSetting(modArchivER.strAppName, "Settings", "ExistingFile", CStr(0))
            Case optExistingFiles2.Checked
                SaveSetting(modArchivER.strAppName, "Settings", "ExistingFile", CStr(1))
            Case optExistingFiles3.Checked
                SaveSetting(modArchivER.strAppName, "Settings", "ExistingFile", CStr(2))
        End Select

        ' The exit message is logged before the log file is closed below.
        WriteLog("Exiting " & My.Application.Info.Title)
        ' Each file is set to Nothing after closing, so a later check sees it as closed and does
        ' not close it twice.
        If Not objExtendedOutputFile Is Nothing Then
            objExtendedOutputFile.Close()
            objExtendedOutputFile = Nothing
        End If
        If Not objLogFile Is Nothing Then
            objLogFile.Close()
            objLogFile = Nothing
        End If
    End Sub

End Class
