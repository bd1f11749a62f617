' Stand-in for Outlook itself: it opens the mailbox folder that OUTLOOK_MAILBOX names, loads the
' add-in as the VSTO runtime does (the constructor, Initialize, InitializeDataBindings, then
' FinishInitialization), and shows one explorer window whose menu bar and toolbars are that
' explorer's command bars. Closing the window, or Quit, shuts the add-in down.
Public Module Host

    ''' <summary>As the VSTO runtime does, the add-in runs in an application domain of its own.</summary>
    Public Sub Main()
        AppDomain.CreateDomain("OutlookArchivERAddin", Nothing, AppDomain.CurrentDomain.SetupInformation).DoCallBack(AddressOf Run)
    End Sub

    Private Sub Run()
        System.Windows.Forms.Application.Run(Start(Environment.GetEnvironmentVariable("OUTLOOK_MAILBOX")))
    End Sub

    ''' <summary>Opens the mailbox and its first explorer and starts the add-in in it.</summary>
    Public Function Start(ByVal MailboxPath As String) As ExplorerWindow
        Dim objApp As New ApplicationClass(MailboxPath)
        Dim objWindow As New ExplorerWindow(objApp.Explorers.Add(objApp.GetNamespace("MAPI").Folders(1)))
        Dim objAddIn As Reflection.Assembly = Reflection.Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "OutlookArchivERAddin.dll"))
        Dim objType As Type = objAddIn.GetTypes().First(Function(t) t.IsDefined(GetType(StartupObjectAttribute), False))
        objWindow.AddIn = CType(Activator.CreateInstance(objType, New RuntimeCallback(objApp)), IStartup)
        objWindow.AddIn.Initialize()
        objWindow.AddIn.InitializeDataBindings()
        ' As the VSTO runtime does, an error the add-in's Startup raises is reported, not fatal.
        Try
            objWindow.AddIn.FinishInitialization()
        Catch ex As Exception
            Console.Error.WriteLine("The add-in's Startup failed: " & ex.ToString())
        End Try
        Return objWindow
    End Function

    Private Class RuntimeCallback
        Implements IRuntimeServiceProvider, IHostItemProvider

        Private ReadOnly objApp As ApplicationClass

        Public Sub New(ByVal App As ApplicationClass)
            objApp = App
        End Sub

        Public Function GetService(ByVal serviceType As Type) As Object Implements IRuntimeServiceProvider.GetService
            If serviceType Is GetType(IHostItemProvider) Then Return Me
            Return Nothing
        End Function

        Public Function GetHostObject(ByVal primaryType As Type, ByVal primaryCookie As String) As Object Implements IHostItemProvider.GetHostObject
            Return objApp
        End Function
    End Class

End Module

Public Class ExplorerWindow
    Inherits Form

    Public ReadOnly Explorer As Explorer
    Public AddIn As IStartup
    Private ReadOnly mnuBar As New MenuStrip
    Private ReadOnly pnlBars As New FlowLayoutPanel
    Private blnClosed As Boolean

    Public Sub New(ByVal ExplorerIn As Explorer)
        Explorer = ExplorerIn
        Text = "Outlook stand-in - " & CType(Explorer.CurrentFolder, MAPIFolder).FolderPath
        Size = New Drawing.Size(640, 240)
        pnlBars.Dock = DockStyle.Top
        pnlBars.AutoSize = True
        Controls.Add(pnlBars)
        Controls.Add(mnuBar)
        MainMenuStrip = mnuBar
        AddHandler Explorer.CommandBars.Changed, AddressOf ShowBars
        AddHandler Explorer.Close_Event, AddressOf CloseWindow
        AddHandler Explorer.Activated, AddressOf Activate
        ShowBars()
    End Sub

    ''' <summary>Draws the menu bar and each other visible bar as a toolbar.</summary>
    Private Sub ShowBars()
        mnuBar.Items.Clear()
        pnlBars.Controls.Clear()
        For Each objBar As Microsoft.Office.Core.CommandBar In Explorer.CommandBars
            If objBar.IsMenuBar Then
                AddControls(mnuBar.Items, objBar.Controls, True)
            ElseIf objBar.Visible Then
                Dim tsBar As New ToolStrip With {.Name = objBar.Name, .Dock = DockStyle.None, .GripStyle = ToolStripGripStyle.Hidden}
                AddControls(tsBar.Items, objBar.Controls, False)
                pnlBars.Controls.Add(tsBar)
            End If
        Next
    End Sub

    Private Sub AddControls(ByVal colItems As ToolStripItemCollection, ByVal colControls As Microsoft.Office.Core.CommandBarControls, ByVal blnMenu As Boolean)
        For Each objControl As Microsoft.Office.Core.CommandBarControl In colControls
            If Not objControl.Visible Then Continue For
            Dim tsItem As ToolStripItem
            If TypeOf objControl Is Microsoft.Office.Core.CommandBarPopup Then
                tsItem = New ToolStripMenuItem(objControl.Caption)
                AddControls(CType(tsItem, ToolStripMenuItem).DropDownItems, CType(objControl, Microsoft.Office.Core.CommandBarPopup).Controls, True)
            Else
                Dim objButton As Microsoft.Office.Core.CommandBarButton = CType(objControl, Microsoft.Office.Core.CommandBarButton)
                tsItem = If(blnMenu, New ToolStripMenuItem(objControl.Caption), New ToolStripButton(objControl.Caption))
                AddHandler tsItem.Click, Sub() objButton.Execute()
                If objControl.Caption = "E&xit" Then AddHandler tsItem.Click, Sub() Close()
            End If
            tsItem.Enabled = objControl.Enabled
            colItems.Add(tsItem)
        Next
    End Sub

    Private Sub CloseWindow()
        blnClosed = True
        If IsHandleCreated Then Close()
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        If blnClosed Then Close()
    End Sub

    ''' <summary>The explorer closes with its window, then the add-in shuts down.</summary>
    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        RemoveHandler Explorer.CommandBars.Changed, AddressOf ShowBars
        If Not blnClosed Then Explorer.Close()
        CType(AddIn, Microsoft.Office.Tools.Outlook.Application).OnShutdown()
        MyBase.OnFormClosed(e)
    End Sub

End Class
