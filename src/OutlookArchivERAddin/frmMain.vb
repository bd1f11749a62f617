' Holds the form's designer-declared controls, Win32 window and edit-style constants, native
' function declarations, and the form-level state used while working through Outlook folders.
' Paired Total and Curr fields keep running counts of folders, items, attachments, bytes and
' access-denied results, and Boolean flags record which mode is active. The constructor must build
' the controls before any of them is used, and Dispose releases the component container before the
' base form tears down its window.
Imports Microsoft.Office.Interop.Outlook
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security
Imports System.Windows.Forms
Imports System.Drawing

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses attach event handlers to these controls, and Friend lets
    ''' other code in the same assembly reach them; each stays Nothing until InitializeComponent
    ''' assigns it.
    ''' </summary>
    Friend WithEvents DeSelectAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RefreshToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ToolStripProgressBar1 As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents CommandButton3 As System.Windows.Forms.Button
    Friend WithEvents CommandButton1 As System.Windows.Forms.Button
    Friend WithEvents Command2 As System.Windows.Forms.Button
    Friend WithEvents Command1 As System.Windows.Forms.Button
    Friend WithEvents Command5 As System.Windows.Forms.Button
    Friend WithEvents Command3 As System.Windows.Forms.Button
    Friend WithEvents chkEnablePublicFolders As System.Windows.Forms.CheckBox
    Friend WithEvents TreeViewList As System.Windows.Forms.TreeView
    Friend WithEvents ImageList2 As System.Windows.Forms.ImageList
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents txtVerifications As System.Windows.Forms.TextBox
    Friend WithEvents btnVerifyCode As System.Windows.Forms.Button
    Friend WithEvents txtAuthorizationCode As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents btnClear As System.Windows.Forms.Button
    Friend WithEvents chkCreateExtendedAttributesFile As System.Windows.Forms.CheckBox
    Friend WithEvents grpExtendedAttributes As System.Windows.Forms.GroupBox
    Friend WithEvents txtExtendedAttributesCfgFile As System.Windows.Forms.TextBox
    Friend WithEvents btnSelectExtendedAttributeCfgFile As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog

#Region " Windows Form Designer Constants"
    ''' <summary>
    ''' These index values pass to GetWindowLong and SetWindowLong, where a negative offset selects
    ''' built-in window data; GWW_HWNDPARENT and GWL_HWNDPARENT share -8, and GWW_HINSTANCE and
    ''' GWL_HINSTANCE share -6, so either name reads the same slot.
    ''' </summary>
    Public Const GWL_WNDPROC As Integer = (-4)
    Public Const GWW_HINSTANCE As Integer = (-6)
    Public Const GWW_HWNDPARENT As Integer = (-8)
    Public Const GWW_ID As Integer = (-12)
    Public Const GWL_STYLE As Integer = (-16)
    Public Const GWL_EXSTYLE As Integer = (-20)
    Public Const GWL_HWNDPARENT As Integer = (-8)
    Public Const GWL_HINSTANCE As Integer = (-6)

    ''' <summary>
    ''' Edit-style bits combine with Or, for example ES_MULTILINE Or ES_WANTRETURN gives &amp;H4 Or
    ''' &amp;H1000 = &amp;H1004; ES_LEFT is zero, so it sets no bit and testing for it with And
    ''' always yields zero.
    ''' </summary>
    Public Const ES_AUTOHSCROLL As Integer = &H80
    Public Const ES_AUTOVSCROLL As Integer = &H40
    Public Const ES_CENTER As Integer = &H1
    Public Const ES_LEFT As Integer = &H0
    Public Const ES_LOWERCASE As Integer = &H10
    Public Const ES_MULTILINE As Integer = &H4
    Public Const ES_NOHIDESEL As Integer = &H100
    Public Const ES_OEMCONVERT As Integer = &H400
    Public Const ES_PASSWORD As Integer = &H20
    Public Const ES_READONLY As Integer = &H800
    Public Const ES_RIGHT As Integer = &H2
    Public Const ES_UPPERCASE As Integer = &H8
    Public Const ES_WANTRETURN As Integer = &H1000
    Public Const ES_NUMBER As Integer = &H2000
#End Region

#Region "Form Variables"
    ''' <summary>
    ''' These values match the codes ShellExecute returns when a file is missing (2) or access is
    ''' denied (5). They are fields rather than Const, so they can be reassigned at run time.
    ''' </summary>
    Private ERROR_FILE_NOT_FOUND As Integer = 2
    Private ERROR_ACCESS_DENIED As Integer = 5
    Private oFolders As Folders
    Private oSubFolder As MAPIFolder
    Private strArchiveDirectory As String = ""
    Private intArchDirLen As Integer
    Private intMaxSubjectLen As Integer
    Private strAppLogFileName As String = ""
    Private intFileSaveType As Integer
    Private strSuffix As String
    ''' <summary>
    ''' Double lets byte and item totals go past Integer's 2,147,483,647 limit without overflowing.
    ''' </summary>
    Private TotalFolders As Double
    Private TotalItems As Double
    Private TotalAttachments As Double
    Private TotalBytes As Double
    Private TotalAccessDenied As Double
    Private CurrFolder As Double
    Private CurrItem As Double
    Private CurrAttachment As Double
    Private CurrByte As Double
    Private CurrAccessDenied As Double
    ''' <summary>
    ''' These flags start as False, so no mode is active until code sets one.
    ''' </summary>
    Private bolArchiving As Boolean
    Private bolAnalyzing As Boolean
    Private bolArchiveAll As Boolean
    Private bolProcessEvents As Boolean
    Private bolAutoRecurse As Boolean
    Private bolAutoSelect As Boolean
    Private bolDateSelected As Boolean
    Private CurrCheckedItems As Double
    Private StatusMsg As ToolStripItem
    Private Status_Folder As TextBox
    Private Status_Item As TextBox
    Private Status_Attachment As TextBox
    Private strInvalidCharsStrip As String
    Private arrInvalidCharsStrip() As String
    Private strInvalidCharsBlank As String
    Private arrInvalidCharsBlank() As String
    Private bolShowExportedFile() As Boolean
    Private strCDOItems() As String
    Private strExtendedOutputFile As String
    ''' <summary>
    ''' Both writers start as Nothing, so code must test them before writing, flushing or closing.
    ''' </summary>
    Private objExtendedOutputFile As StreamWriter = Nothing
    Private objLogFile As StreamWriter = Nothing
    ''' <summary>
    ''' This holds a Tabs value as a plain Integer, so it can be compared directly with tab indexes.
    ''' </summary>
    Public SelectedTab As Integer = 0

#End Region

#Region " Windows API Routines"

    ''' <summary>
    ''' The ShellExecuteA alias and Declare's default ANSI marshaling pass the strings as ANSI; a
    ''' return value of 32 or less signals failure.
    ''' </summary>
    Private Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Long, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Int32) As Int32
    ''' <summary>
    ''' RtlMoveMemory copies correctly even when source and destination overlap.
    ''' </summary>
    Private Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByVal lpvDest As Byte, ByVal lpvSource As Byte, ByVal cbCopy As Int32)
    ' GetWindowLong and SetWindowLong come from the Win32 stand-in; SetWindowLong returns the
    ' previous value at nIndex, so the old style can be kept and written back later.

    ' Tab indexes for SelectedTab.
    Public Enum Tabs
        ''' <summary>
        ''' Settings is 2 and no member has the value 1, so a SelectedTab of 1 matches no member.
        ''' </summary>
        Archive = 0
        Settings = 2
    End Enum

#End Region

    ''' <summary>
    ''' InitializeComponent must run first, because until it does every control field is Nothing.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is True only for an explicit Dispose call, and components is Nothing when the
        ' designer created no container-owned components.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call always runs, so the form's window handle is released whichever branch was
        ' taken.
        MyBase.Dispose(disposing)
    End Sub

End Class
