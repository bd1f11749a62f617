' Hosts an Outlook add-in that adds archive menu items and a toolbar to Outlook explorer windows
' and routes their clicks to the archive form, the About box or Windows Explorer. The runtime
' builds the class with a service provider, then calls Initialize, FinishInitialization and
' InitializeDataBindings in that order. The Startup handler wired in the constructor takes the
' host Outlook application, hooks new-explorer events and decorates the active explorer; each
' later explorer is decorated the same way. The menu and toolbar fields keep only the items made
' for the most recent explorer, and Shutdown removes items both through those fields and by
' searching every open explorer by name and caption.
Option Explicit On

Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports System.Resources
Imports System.ComponentModel
Imports Microsoft.VisualStudio.Tools.Applications.Runtime

<System.Runtime.InteropServices.ComVisible(False), _
 StartupObjectAttribute(0), _
 System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
Partial Public NotInheritable Class ThisApplication
    Inherits Microsoft.Office.Tools.Outlook.Application
    Implements IStartup

    ''' <summary>
    ''' Only RuntimeCallback is set in the constructor; HostItemHost and DataHost are resolved from
    ''' it in Initialize, so code that uses them must run after Initialize.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private RuntimeCallback As IRuntimeServiceProvider
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private HostItemHost As IHostItemProvider
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private DataHost As ICachedDataProvider

    ''' <summary>
    ''' Set by AddToMenu from the explorer it is given, so each call overwrites the values left by
    ''' the previous explorer.
    ''' </summary>
    Private _MainMenu As Microsoft.Office.Core.CommandBar = Nothing
    Private _FileMenu As Microsoft.Office.Core.CommandBarPopup = Nothing
    Private _ViewMenu As Microsoft.Office.Core.CommandBarPopup = Nothing
    Private _ToolsMenu As Microsoft.Office.Core.CommandBarPopup = Nothing
    Private _AboutMenu As Microsoft.Office.Core.CommandBarPopup = Nothing
    Private _TopMenu As Microsoft.Office.Core.CommandBarPopup = Nothing
    Private _MainFrame As Outlook.Explorer = Nothing
    ''' <summary>
    ''' WithEvents binds the Handles clauses below to whatever button the field holds, so
    ''' reassigning a field for a new explorer moves its handler to the new button.
    ''' </summary>
    Private WithEvents _mnuArchive As Microsoft.Office.Core.CommandBarButton = Nothing
    Private WithEvents _mnuArchive2 As Microsoft.Office.Core.CommandBarButton = Nothing
    Private WithEvents _mnuProperties As Microsoft.Office.Core.CommandBarButton = Nothing
    Private WithEvents _mnuView As Microsoft.Office.Core.CommandBarButton = Nothing
    Private WithEvents _mnuAbout As Microsoft.Office.Core.CommandBarButton = Nothing
    ''' <summary>
    ''' WithEvents on the application object binds the application event handlers at the end of the
    ''' class once ThisApplication_Startup assigns it.
    ''' </summary>
    Private WithEvents _AppOutlook As Outlook.Application = Nothing
    Private _tbArchivER As Microsoft.Office.Core.CommandBar = Nothing
    Private _tbbArchivERArchive As Microsoft.Office.Core.CommandBarButton = Nothing
    Private _tbbArchivERProperties As Microsoft.Office.Core.CommandBarButton = Nothing
    Private _tbbArchivERView As Microsoft.Office.Core.CommandBarButton = Nothing
    Private _tbbArchivERTest As Microsoft.Office.Core.CommandBarButton = Nothing
    Private _tbbArchivERTest2 As Microsoft.Office.Core.CommandBarButton = Nothing
    ''' <summary>
    ''' The NewExplorer handler is attached to this collection, and RemoveTopMenu walks it to clean
    ''' every open explorer.
    ''' </summary>
    Private selectExplorers As Outlook.Explorers = Nothing
    ''' <summary>
    ''' FaceId values for the buttons: index 0 for View, index 4 for Settings/Properties and the
    ''' last index (GetUpperBound(0) = 12) for Archive; the debug button cycles through all of them.
    ''' </summary>
    Private arrIcons() As Integer = {23, 25, 109, 65, 162, 855, 142, 159, 173, 222, 270, 328, 538}
    ''' <summary>
    ''' RemoveTopMenu finds items to delete by exact caption match against these constants, so a
    ''' caption changed here still matches there; the &amp; marks the access key.
    ''' </summary>
    Const cMenu_File_Archive As String = "Arc&hive to Files..."
    Const cMenu_View_Archive As String = "Arc&hived Files..."
    Const cMenu_Tools_Archive As String = "Arc&hivER Properties..."
    Const cMenu_Tools_About As String = "About CALLEMEX Arc&hivER..."

    <DebuggerNonUserCode(), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Sub New(ByVal RuntimeCallback As IRuntimeServiceProvider)
        ' The base class gets the host item provider from the same callback. The Startup handler
        ' is attached here so it is in place before FinishInitialization raises Startup.
        MyBase.New(CType(RuntimeCallback.GetService(GetType(IHostItemProvider)), IHostItemProvider), RuntimeCallback, "Application", Nothing, "ThisApplication")
        Me.RuntimeCallback = RuntimeCallback
        AddHandler Me.Startup, AddressOf ThisApplication_Startup
    End Sub

    <DebuggerNonUserCode(), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Sub Initialize() Implements IStartup.Initialize
        Me.HostItemHost = CType(Me.RuntimeCallback.GetService(GetType(IHostItemProvider)), IHostItemProvider)
        Me.DataHost = CType(Me.RuntimeCallback.GetService(GetType(ICachedDataProvider)), ICachedDataProvider)
        Globals.ThisApplication = Me
        System.Windows.Forms.Application.EnableVisualStyles()
        Me.InitializeCachedData()
        Me.InitializeControls()
        Me.InitializeComponents()
        Me.InitializeData()
        Me.BeginInitialization()
    End Sub

    <DebuggerNonUserCode(), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Sub FinishInitialization() Implements IStartup.FinishInitialization
        ' OnStartup raises the Startup event, which runs ThisApplication_Startup.
        Me.OnStartup()
    End Sub

    <DebuggerNonUserCode(), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Sub InitializeDataBindings() Implements IStartup.InitializeDataBindings
        ' BindToData is empty, so this step only closes the BeginInit opened in Initialize.
        Me.BindToData()
        Me.EndInitialization()
    End Sub

    <DebuggerNonUserCode(), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Overrides Sub OnShutdown()
        MyBase.OnShutdown()
    End Sub

    <DebuggerNonUserCode(), EditorBrowsable(EditorBrowsableState.Never)> _
    Private Sub InitializeCachedData()
        ' With no cache service there is nothing to fill; when there is one, the cache is copied
        ' into this object only after it has been initialized.
        If Me.DataHost Is Nothing Then
            Return
        End If
        If Me.DataHost.IsCacheInitialized Then
            Me.DataHost.FillCachedData(Me)
        End If
    End Sub

    <DebuggerNonUserCode(), EditorBrowsable(EditorBrowsableState.Never)> _
    Private Sub InitializeData()
    End Sub

    <DebuggerNonUserCode(), EditorBrowsable(EditorBrowsableState.Never)> _
    Private Sub BindToData()
    End Sub

    <DebuggerNonUserCode(), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Private Sub StartCaching(ByVal MemberName As String)
        ' These caching helpers call DataHost directly, so they depend on Initialize having
        ' resolved it.
        Me.DataHost.StartCaching(Me, MemberName)
    End Sub

    <DebuggerNonUserCode(), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Private Sub StopCaching(ByVal MemberName As String)
        Me.DataHost.StopCaching(Me, MemberName)
    End Sub

    <DebuggerNonUserCode(), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Private Function IsCached(ByVal MemberName As String) As Boolean
        Return Me.DataHost.IsCached(Me, MemberName)
    End Function

    <DebuggerNonUserCode(), EditorBrowsable(EditorBrowsableState.Never)> _
    Private Sub BeginInitialization()
        Me.BeginInit()
    End Sub

    <DebuggerNonUserCode(), EditorBrowsable(EditorBrowsableState.Never)> _
    Private Sub EndInitialization()
        Me.EndInit()
    End Sub

    <DebuggerNonUserCode(), EditorBrowsable(EditorBrowsableState.Never)> _
    Private Sub InitializeControls()
    End Sub

    <DebuggerNonUserCode(), EditorBrowsable(EditorBrowsableState.Never)> _
    Private Sub InitializeComponents()
    End Sub

    <DebuggerNonUserCode(), EditorBrowsable(EditorBrowsableState.Never)> _
    Private Function NeedsFill(ByVal MemberName As String) As Boolean
        Return Me.DataHost.NeedsFill(Me, MemberName)
    End Function

    Private Sub ThisApplication_Shutdown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shutdown
        ' Menu items and named bars are removed first; the toolbar stored in the field belongs to
        ' the most recently decorated explorer.
        RemoveTopMenu()
        _tbArchivER.Delete()
    End Sub
    ''' <summary>
    ''' Connects to Outlook, checks the authorization and adds the menus and the toolbar to the
    ''' active explorer. An unattended run (/an) opens frmMain, whose Load does the archiving.
    ''' </summary>
    Private Sub ThisApplication_Startup(ByVal sender As Object, ByVal e As EventArgs)
        ' Assigning the WithEvents field hooks the application events. The same instance is copied
        ' into modArchivER so other code uses this Outlook object.
        _AppOutlook = CType(Me.HostItemHost.GetHostObject(GetType(Outlook.Application), "Application"), Outlook.Application)
        modArchivER._AppOutlook = _AppOutlook
        oNameSpc = _AppOutlook.GetNamespace("MAPI")
        ' strAppName is the application key that the View handlers later pass to GetSetting.
        strAppName = "ArchivER"
        selectExplorers = _AppOutlook.Explorers
        ' Hooked before the active explorer is decorated, so explorers opened later get their own
        ' menu items and toolbar.
        AddHandler selectExplorers.NewExplorer, AddressOf NewExplorer_Event
        VerifyAuthorization()
        AddToMenu(_AppOutlook.ActiveExplorer)
        AddToolbar(_AppOutlook.ActiveExplorer)
        ' The host command line is lowercased, so "/AN" also matches. InStr tests for a substring,
        ' so any argument containing "/an", such as "/anything", also opens the form.
        If InStr(LCase(Command()), "/an") > 0 Then
            Dim frmArchive As New frmMain
            frmArchive.Show()
        End If
    End Sub

    ''' <summary>
    ''' The "ArchivER" toolbar. Each button's Tag is what ButtonClick dispatches on.
    ''' </summary>
    Private Sub AddToolbar(ByVal inExplorer As Outlook.Explorer)
        ' The arguments are name, top position, not a menu bar, and temporary, so Office does not
        ' keep the bar after the session. The field is overwritten for each explorer.
        _tbArchivER = inExplorer.CommandBars.Add("ArchivER", MsoBarPosition.msoBarTop, False, True)
        ' The upper bound of arrIcons is 12, so Archive uses the last FaceId. The debug Test2
        ' button gets Tag "0", which ButtonClick's Case Else treats as an index into arrIcons.
        _tbbArchivERArchive = AddToolbarButton("Archive", "Archive", arrIcons(arrIcons.GetUpperBound(0)))
        _tbbArchivERProperties = AddToolbarButton("Properties", "Settings", arrIcons(4))
        _tbbArchivERView = AddToolbarButton("View", "View", arrIcons(0))
        If boldebug Then
            _tbbArchivERTest = AddToolbarButton("Test", "Test", 1)
            _tbbArchivERTest2 = AddToolbarButton("FaceId# " & arrIcons(0), "0", arrIcons(0))
        End If
        _tbArchivER.Visible = True
    End Sub

    Private Function AddToolbarButton(ByVal strCaption As String, ByVal strTag As String, ByVal intFaceId As Integer) As Microsoft.Office.Core.CommandBarButton
        Dim tbb As Microsoft.Office.Core.CommandBarButton
        ' Adds to _tbArchivER, so AddToolbar must create the bar before calling this. Temporary
        ' buttons are not saved with the bar.
        tbb = _tbArchivER.Controls.Add(ControlType:=Microsoft.Office.Core.MsoControlType.msoControlButton, Temporary:=True)
        tbb.Caption = strCaption
        tbb.Tag = strTag
        tbb.Style = MsoButtonStyle.msoButtonIconAndCaption
        tbb.FaceId = intFaceId
        tbb.Visible = True
        tbb.Enabled = True
        ' AddHandler ties the handler to this button object itself. Each toolbar button keeps
        ' working after the fields move on to another explorer, and all of them share ButtonClick.
        AddHandler tbb.Click, AddressOf ButtonClick
        Return tbb
    End Function

    Private Sub NewExplorer_Event(ByVal new_Explorer As Outlook.Explorer)
        ' The field is cleared so it no longer refers to the old explorer's bar; AddToolbar then
        ' assigns the bar created on the new explorer.
        new_Explorer.Activate()
        _tbArchivER = Nothing
        AddToMenu(new_Explorer)
        AddToolbar(new_Explorer)
    End Sub
    ''' <summary>
    ''' The built-in menus are found by exact English caption including the &amp; access key. A menu
    ''' whose caption differs is not found, and it gets no item.
    ''' </summary>
    Private Sub AddToMenu(ByRef inExplorer As Outlook.Explorer)
        Dim Control As Microsoft.Office.Core.CommandBarControl
        Dim Menu As Microsoft.Office.Core.CommandBarPopup
        ' -2 means the marker caption was not seen, -1 means it was just seen and the next
        ' control's Index is awaited, and any other value is an insertion position. For example,
        ' if "Export..." sits at Index 5, the control at Index 6 sets intExport to 6 and the item
        ' goes right after Export. A marker that is the last control leaves -1.
        Dim intExport As Integer = -2
        Dim intPrint As Integer = -2
        _MainMenu = inExplorer.CommandBars.ActiveMenuBar
        ' The field itself is the loop variable, so after Exit For it still points at the matching
        ' popup; with no match it is left Nothing. The same holds for the View, Tools and Help loops.
        For Each _FileMenu In _MainMenu.Controls
            If _FileMenu.Caption = "&File" Then
                Exit For
            End If
            _FileMenu = Nothing
        Next
        For Each _ViewMenu In _MainMenu.Controls
            If _ViewMenu.Caption = "&View" Then
                Exit For
            End If
            _ViewMenu = Nothing
        Next
        For Each _ToolsMenu In _MainMenu.Controls
            If _ToolsMenu.Caption = "&Tools" Then
                Exit For
            End If
            _ToolsMenu = Nothing
        Next
        For Each _AboutMenu In _MainMenu.Controls
            If _AboutMenu.Caption = "&Help" Then
                Exit For
            End If
            _AboutMenu = Nothing
        Next
        ' Any existing top-level popup with this caption is deleted first, so running AddToMenu
        ' again does not stack duplicates.
        For Each Menu In _MainMenu.Controls
            If Menu.Caption = "A&rchive" Then
                Menu.Delete()
            End If
        Next
        ' With no File menu, a temporary top-level popup holds an "Archive Now" button. Because
        ' _mnuArchive is WithEvents, its click opens frmMain.
        If _FileMenu Is Nothing Then
            _TopMenu = _MainMenu.Controls.Add(Microsoft.Office.Core.MsoControlType.msoControlPopup, , , , True)
            _TopMenu.Caption = "A&rchive"
            _TopMenu.Visible = True
            _mnuArchive = _TopMenu.Controls.Add(ControlType:=Microsoft.Office.Core.MsoControlType.msoControlButton, Temporary:=True)
            _mnuArchive.Caption = "&Archive Now"
            _mnuArchive.Visible = True
            _mnuArchive.Enabled = True
            _TopMenu.Enabled = True
        Else
            ' One pass tracks both markers. Like with a leading * matches captions ending in the
            ' literal text, and the dots in the pattern are plain characters.
            For Each Control In _FileMenu.Controls
                If Control.Caption Like "*Export..." Then
                    intExport = -1
                ElseIf intExport = -1 Then
                    intExport = Control.Index
                End If
                If Control.Caption Like "*chive..." Then
                    intPrint = -1
                ElseIf intPrint = -1 Then
                    intPrint = Control.Index
                End If
            Next
            ' The fallback runs only when no "*chive..." caption was seen. It writes into
            ' intExport, so the position after a Print item replaces any Export position.
            If intPrint = -2 Then
                For Each Control In _FileMenu.Controls
                    If Control.Caption Like "*Print..." Then
                        intExport = -1
                    ElseIf intExport = -1 Then
                        intExport = Control.Index
                    End If
                Next
            End If
            ' An Archive position wins, then the Export/Print position; if neither was found (both
            ' still negative), the item is appended at the end. For example, intPrint = -2 and
            ' intExport = 6 insert before Index 6.
            If intPrint < 0 Then
                If intExport < 0 Then
                    _mnuArchive = _FileMenu.Controls.Add(ControlType:=Microsoft.Office.Core.MsoControlType.msoControlButton, Temporary:=True)
                Else
                    _mnuArchive = _FileMenu.Controls.Add(ControlType:=Microsoft.Office.Core.MsoControlType.msoControlButton, Temporary:=True, Before:=intExport)
                End If
            Else : _mnuArchive = _FileMenu.Controls.Add(ControlType:=Microsoft.Office.Core.MsoControlType.msoControlButton, Temporary:=True, Before:=intPrint)
            End If

            _mnuArchive.Caption = cMenu_File_Archive
            _mnuArchive.Style = MsoButtonStyle.msoButtonIconAndCaption
            _mnuArchive.FaceId = arrIcons(arrIcons.GetUpperBound(0))
            _mnuArchive.Visible = True
            _mnuArchive.Enabled = True
            ' Every menu item gets the same Tag string; ButtonClick does not handle menu clicks,
            ' because the WithEvents handlers below do.
            _mnuArchive.Tag = "CALLEMEX"
            If boldebug Then
                _mnuArchive2 = _FileMenu.Controls.Add(ControlType:=Microsoft.Office.Core.MsoControlType.msoControlButton, Temporary:=True)
                _mnuArchive2.Caption = "Test"
                _mnuArchive2.Style = MsoButtonStyle.msoButtonIconAndCaption
                _mnuArchive2.FaceId = 1
                _mnuArchive2.Visible = True
                _mnuArchive2.Enabled = True
                _mnuArchive2.Tag = "CALLEMEX"
            End If
        End If

        ' The View, Tools and Help items are added only when their popup was found. Otherwise the
        ' matching WithEvents field keeps whatever it held from the previous call.
        If Not _ViewMenu Is Nothing Then
            _mnuView = _ViewMenu.Controls.Add(ControlType:=Microsoft.Office.Core.MsoControlType.msoControlButton, Temporary:=True)
            _mnuView.Caption = cMenu_View_Archive
            _mnuView.Style = MsoButtonStyle.msoButtonIconAndCaption
            _mnuView.FaceId = arrIcons(0)
            _mnuView.Visible = True
            _mnuView.Enabled = True
            _mnuView.Tag = "CALLEMEX"
        End If
        If Not _ToolsMenu Is Nothing Then
            _mnuProperties = _ToolsMenu.Controls.Add(ControlType:=Microsoft.Office.Core.MsoControlType.msoControlButton, Temporary:=True)
            _mnuProperties.Caption = cMenu_Tools_Archive
            _mnuProperties.Style = MsoButtonStyle.msoButtonIconAndCaption
            _mnuProperties.FaceId = arrIcons(4)
            _mnuProperties.Visible = True
            _mnuProperties.Enabled = True
            _mnuProperties.Tag = "CALLEMEX"
        End If
        If Not _AboutMenu Is Nothing Then

            _mnuAbout = _AboutMenu.Controls.Add(ControlType:=Microsoft.Office.Core.MsoControlType.msoControlButton, Temporary:=True)
            _mnuAbout.Caption = cMenu_Tools_About
            _mnuAbout.Style = MsoButtonStyle.msoButtonCaption
            _mnuAbout.Visible = True
            _mnuAbout.Enabled = True
            _mnuAbout.Tag = "CALLEMEX"
        End If
    End Sub

    ''' <summary>
    ''' The local _MainMenu hides the field of the same name, so this search does not change the
    ''' menu state AddToMenu left behind.
    ''' </summary>
    Private Sub RemoveTopMenu()
        Dim bar As Microsoft.Office.Core.CommandBar
        Dim myExplorer As Outlook.Explorer
        Dim _MainMenu As CommandBar = Nothing
        Dim PopupMenu As Microsoft.Office.Core.CommandBarPopup = Nothing
        Dim Control As Microsoft.Office.Core.CommandBarControl = Nothing
        ' Deletes the four items of the last decorated explorer directly, which requires AddToMenu
        ' to have set all four fields.
        _mnuArchive.Delete()
        _mnuProperties.Delete()
        _mnuView.Delete()
        _mnuAbout.Delete()
        ' Each open explorer is then cleaned by lookup: the toolbar by name and each menu item by
        ' its caption constant.
        For Each myExplorer In selectExplorers
            For Each bar In myExplorer.CommandBars
                If bar.Name = "ArchivER" Then
                    bar.Delete()
                    ' Only the first bar with the toolbar name is deleted per explorer.
                    Exit For
                End If
            Next
            _MainMenu = myExplorer.CommandBars.ActiveMenuBar
            ' Only the first popup with the matching caption is searched, and only its first item
            ' with the matching caption is deleted; the same holds for the View, Tools and Help
            ' loops.
            For Each PopupMenu In _MainMenu.Controls
                If PopupMenu.Caption = "&File" Then
                    For Each Control In PopupMenu.Controls
                        If Control.Caption = cMenu_File_Archive Then
                            Control.Delete()
                            Exit For
                        End If
                    Next
                    Exit For
                End If
            Next
            For Each PopupMenu In _MainMenu.Controls
                If PopupMenu.Caption = "&View" Then
                    For Each Control In PopupMenu.Controls
                        If Control.Caption = cMenu_View_Archive Then
                            Control.Delete()
                            Exit For
                        End If
                    Next
                    Exit For
                End If
            Next
            For Each PopupMenu In _MainMenu.Controls
                If PopupMenu.Caption = "&Tools" Then
                    For Each Control In PopupMenu.Controls
                        If Control.Caption = cMenu_Tools_Archive Then
                            Control.Delete()
                            Exit For
                        End If
                    Next
                    Exit For
                End If
            Next
            For Each PopupMenu In _MainMenu.Controls
                If PopupMenu.Caption = "&Help" Then
                    For Each Control In PopupMenu.Controls
                        If Control.Caption = cMenu_Tools_About Then
                            Control.Delete()
                            Exit For
                        End If
                    Next
                    Exit For
                End If
            Next
        Next
    End Sub
    Private Sub ButtonClick(ByVal ctrl As Microsoft.Office.Core.CommandBarButton, ByRef Cancel As Boolean)
        ' A new frmMain is created on every click, even for tags that never show it.
        Dim frmArchive As New frmMain
        Dim strLocation As String
        Select Case ctrl.Tag
            Case "Archive"
                frmArchive.SelectedTab = frmMain.Tabs.Archive
                frmArchive.Show()
            Case "Settings"
                frmArchive.SelectedTab = frmMain.Tabs.Settings
                frmArchive.Show()
            Case "View"
                ' Reads the saved archive folder from the VB application settings. The default ""
                ' and the Trim make a missing or blank setting stop here with a message.
                strLocation = GetSetting(strAppName, "Settings", "Location", "")
                If strLocation.Trim = "" Then
                    MsgBox("Archive Path is not Configured.")
                    Exit Sub
                End If
                If My.Computer.FileSystem.DirectoryExists(strLocation) Then
                    ' Explorer.exe gets the /e switch followed by the folder, so the folder opens
                    ' in Windows Explorer.
                    MyStart("Explorer.exe", "/e, " & strLocation)
                Else
                    MsgBox("Archive Path does not exist or access is denied.")
                End If
            Case "Test"
                ' The debug Test button steps through FaceIds one by one and shows the current
                ' number in its caption.
                ctrl.FaceId = ctrl.FaceId + 1
                ctrl.Caption = "FaceId# " & ctrl.FaceId.ToString()
            Case Else
                ' A numeric Tag is used as an index that wraps. Tag "12" is at the upper bound, so
                ' it becomes -1, then 0, and shows arrIcons(0). Tag "3" becomes 4 and shows
                ' arrIcons(4).
                If CInt(ctrl.Tag) >= arrIcons.GetUpperBound(0) Then
                    ctrl.Tag = -1
                End If
                ctrl.Tag = ctrl.Tag + 1
                ctrl.FaceId = arrIcons(ctrl.Tag)
                ctrl.Caption = "FaceId# " & ctrl.FaceId.ToString()
        End Select

    End Sub
    Private Sub _mnuArchive_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles _mnuArchive.Click
        ' Opens the archive form on its default tab, unlike the Settings entry points, which
        ' choose a tab first.
        Dim frmArchive As New frmMain
        frmArchive.Show()
    End Sub

    Private Sub _mnuArchive2_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles _mnuArchive2.Click
        ' Debug-only menu item that steps its own FaceId on each click.
        _mnuArchive2.FaceId = _mnuArchive2.FaceId + 1
    End Sub

    Private Sub _mnuProperties_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles _mnuProperties.Click
        Dim frmArchive As New frmMain
        frmArchive.SelectedTab = frmMain.Tabs.Settings
        frmArchive.Show()
    End Sub

    Private Sub _mnuAbout_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles _mnuAbout.Click
        ' ShowDialog does not dispose the form on close, so it is disposed explicitly afterwards.
        Dim frmAbout As New AboutBox1()
        frmAbout.ShowDialog()
        frmAbout.Dispose()
        frmAbout = Nothing
    End Sub

    Private Sub _mnuView_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles _mnuView.Click
        Dim strLocation As String
        ' Repeats the "View" case of ButtonClick, so changes to the path check or the message must
        ' be made in both places.
        strLocation = GetSetting(strAppName, "Settings", "Location", "")
        If strLocation.Trim = "" Then
            MsgBox("Archive Path is not Configured.")
            Exit Sub
        End If
        If My.Computer.FileSystem.DirectoryExists(strLocation) Then
            MyStart("Explorer.exe", "/e, " & strLocation)
        Else
            MsgBox("Archive Path does not exist or access is denied.")
        End If
    End Sub

    ''' <summary>
    ''' Left empty; Cancel is never set, so outgoing items send normally. These handlers exist only
    ''' as Handles targets of the WithEvents application field.
    ''' </summary>
    Private Sub _AppOutlook_ItemSend(ByVal Item As Object, ByRef Cancel As Boolean) Handles _AppOutlook.ItemSend

    End Sub

    Private Sub _AppOutlook_MAPILogonComplete() Handles _AppOutlook.MAPILogonComplete
    End Sub

    Private Sub _AppOutlook_NewMail() Handles _AppOutlook.NewMail
    End Sub

    Private Sub _AppOutlook_NewMailEx(ByVal EntryIDCollection As String) Handles _AppOutlook.NewMailEx
    End Sub

    Private Sub _AppOutlook_Startup() Handles _AppOutlook.Startup

    End Sub

End Class
