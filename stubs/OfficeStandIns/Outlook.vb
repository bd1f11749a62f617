' Stand-in for Outlook's object model (Microsoft.Office.Interop.Outlook), which is not on this
' machine. Only the members that the add-in and the host stand-in call are here. The mailbox is a
' real folder on disk: its subfolders are the stores, theirs the Outlook folders, each *.item file
' one item ("Name: value" lines, a blank line, then the body) and <name>.attachments beside an item
' holds its attachments as plain files. A ".folder" file may give "DefaultItemType: <number>".
Imports System.Text

Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlItemType
        olMailItem = 0
        olAppointmentItem = 1
        olContactItem = 2
        olTaskItem = 3
        olJournalItem = 4
        olNoteItem = 5
        olPostItem = 6
    End Enum

    Public Enum OlSaveAsType
        olTXT = 0
        olRTF = 1
        olTemplate = 2
        olMSG = 3
        olDoc = 4
        olHTML = 5
        olVCard = 6
        olVCal = 7
        olICal = 8
    End Enum

    Public Enum OlBodyFormat
        olFormatUnspecified = 0
        olFormatPlain = 1
        olFormatHTML = 2
        olFormatRichText = 3
    End Enum

    Public Interface _Application
        ReadOnly Property Version As String
        ReadOnly Property Explorers As Explorers
        Function GetNamespace(ByVal Type As String) As [NameSpace]
        Function ActiveExplorer() As Explorer
        Function CreateItemFromTemplate(ByVal TemplatePath As String, Optional ByVal InFolder As Object = Nothing) As Object
        Sub Quit()
    End Interface

    Public Interface ApplicationEvents_11_Event
        Event ItemSend(ByVal Item As Object, ByRef Cancel As Boolean)
        Event NewMail()
        Event NewMailEx(ByVal EntryIDCollection As String)
        Event MAPILogonComplete()
        Event Startup()
    End Interface

    Public Interface Application
        Inherits _Application, ApplicationEvents_11_Event
    End Interface

    ''' <summary>The running application over one mailbox folder.</summary>
    Public Class ApplicationClass
        Implements Application

        Private ReadOnly objNameSpace As [NameSpace]
        Private ReadOnly objExplorers As New Explorers

        Public Event ItemSend(ByVal Item As Object, ByRef Cancel As Boolean) Implements ApplicationEvents_11_Event.ItemSend
        Public Event NewMail() Implements ApplicationEvents_11_Event.NewMail
        Public Event NewMailEx(ByVal EntryIDCollection As String) Implements ApplicationEvents_11_Event.NewMailEx
        Public Event MAPILogonComplete() Implements ApplicationEvents_11_Event.MAPILogonComplete
        Public Event Startup() Implements ApplicationEvents_11_Event.Startup

        Public Sub New(ByVal MailboxPath As String)
            objNameSpace = New [NameSpace](Path.GetFullPath(MailboxPath))
        End Sub

        Public ReadOnly Property Version As String Implements _Application.Version
            Get
                Return "11.0.0.0"
            End Get
        End Property

        Public ReadOnly Property Explorers As Explorers Implements _Application.Explorers
            Get
                Return objExplorers
            End Get
        End Property

        Public Function GetNamespace(ByVal Type As String) As [NameSpace] Implements _Application.GetNamespace
            If Type <> "MAPI" Then Throw New ArgumentException("Unknown name space " & Type)
            Return objNameSpace
        End Function

        Public Function ActiveExplorer() As Explorer Implements _Application.ActiveExplorer
            Return objExplorers.Active
        End Function

        ''' <summary>
        ''' InFolder is ignored here and the item comes back with no parent folder, so its EntryID
        ''' and StoreID are empty; Outlook instead puts the new item in InFolder, or in the default
        ''' folder for its type when InFolder is omitted.
        ''' </summary>
        Public Function CreateItemFromTemplate(ByVal TemplatePath As String, Optional ByVal InFolder As Object = Nothing) As Object Implements _Application.CreateItemFromTemplate
            Return MailboxItem.Open(TemplatePath, Nothing)
        End Function

        ''' <summary>Closes every explorer; the host ends when the last one is closed.</summary>
        Public Sub Quit() Implements _Application.Quit
            For Each objExplorer As Explorer In objExplorers
                objExplorer.Close()
            Next
        End Sub
    End Class

    Public Class [NameSpace]
        Friend ReadOnly Root As String

        Friend Sub New(ByVal RootPath As String)
            Root = RootPath.TrimEnd("/"c)
        End Sub

        Public ReadOnly Property Folders As Folders
            Get
                Return New Folders(Me, Root)
            End Get
        End Property

        ''' <summary>
        ''' EntryIDStore is ignored in this stub and the folder is looked up only by its path below
        ''' the mailbox folder, while Outlook uses the store ID to pick the store that holds the
        ''' folder.
        ''' </summary>
        Public Function GetFolderFromID(ByVal EntryIDFolder As String, Optional ByVal EntryIDStore As Object = Nothing) As MAPIFolder
            Dim strPath As String = Root & "/" & EntryIDs.ToPath(EntryIDFolder)
            If Not Directory.Exists(strPath) Then Throw New ArgumentException("The folder " & EntryIDFolder & " could not be found.")
            Return New MAPIFolder(Me, strPath)
        End Function
    End Class

    ''' <summary>EntryIDs are the hex of the UTF-8 path below the mailbox folder.</summary>
    Friend Module EntryIDs
        Function FromPath(ByVal Root As String, ByVal FullPath As String) As String
            Return BitConverter.ToString(Encoding.UTF8.GetBytes(FullPath.Substring(Root.Length + 1))).Replace("-", "")
        End Function

        Function ToPath(ByVal EntryID As String) As String
            Dim bytId(EntryID.Length \ 2 - 1) As Byte
            For i As Integer = 0 To bytId.Length - 1
                bytId(i) = Convert.ToByte(EntryID.Substring(i * 2, 2), 16)
            Next
            Return Encoding.UTF8.GetString(bytId)
        End Function
    End Module

    Public Class Folders
        Implements IEnumerable

        Private ReadOnly objNameSpace As [NameSpace]
        Private ReadOnly lstPaths As New List(Of String)

        Friend Sub New(ByVal NameSpaceIn As [NameSpace], ByVal ParentPath As String)
            objNameSpace = NameSpaceIn
            For Each strDir As String In Directory.GetDirectories(ParentPath)
                If Not strDir.EndsWith(".attachments") Then lstPaths.Add(strDir)
            Next
            lstPaths.Sort(StringComparer.Ordinal)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return lstPaths.Count
            End Get
        End Property

        ''' <summary>By 1-based position or by name.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As MAPIFolder
            Get
                If TypeOf Index Is String Then
                    For Each strDir As String In lstPaths
                        If String.Compare(Path.GetFileName(strDir), Index, True) = 0 Then Return New MAPIFolder(objNameSpace, strDir)
                    Next
                    Throw New ArgumentException("The folder " & Index & " could not be found.")
                End If
                Return New MAPIFolder(objNameSpace, lstPaths(CInt(Index) - 1))
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim lstFolders As New List(Of MAPIFolder)
            For i As Integer = 1 To Count
                lstFolders.Add(Item(i))
            Next
            Return lstFolders.GetEnumerator()
        End Function
    End Class

    Public Class MAPIFolder
        Friend ReadOnly NameSpaceOwner As [NameSpace]
        Friend ReadOnly FullPath As String

        Friend Sub New(ByVal NameSpaceIn As [NameSpace], ByVal PathIn As String)
            NameSpaceOwner = NameSpaceIn
            FullPath = PathIn
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Path.GetFileName(FullPath)
            End Get
        End Property

        Public ReadOnly Property EntryID As String
            Get
                Return EntryIDs.FromPath(NameSpaceOwner.Root, FullPath)
            End Get
        End Property

        Public ReadOnly Property StoreID As String
            Get
                Return EntryIDs.FromPath(NameSpaceOwner.Root, NameSpaceOwner.Root & "/" & FullPath.Substring(NameSpaceOwner.Root.Length + 1).Split("/"c)(0))
            End Get
        End Property

        ''' <summary>"\\Store\Folder\Subfolder".</summary>
        Public ReadOnly Property FolderPath As String
            Get
                Return "\\" & FullPath.Substring(NameSpaceOwner.Root.Length + 1).Replace("/", "\")
            End Get
        End Property

        Public ReadOnly Property DefaultItemType As OlItemType
            Get
                If File.Exists(FullPath & "/.folder") Then
                    Return CType(CInt(MailboxItem.ReadHeaders(File.ReadAllText(FullPath & "/.folder"), Nothing)("DefaultItemType")), OlItemType)
                End If
                Return OlItemType.olMailItem
            End Get
        End Property

        Public ReadOnly Property Folders As Folders
            Get
                Return New Folders(NameSpaceOwner, FullPath)
            End Get
        End Property

        Public ReadOnly Property Items As Items
            Get
                Return New Items(Me)
            End Get
        End Property

        Public Sub Delete()
            Directory.Delete(FullPath, True)
        End Sub
    End Class

    Public Class Items
        Implements IEnumerable

        Private ReadOnly objFolder As MAPIFolder
        Private ReadOnly arrFiles() As String

        Friend Sub New(ByVal FolderIn As MAPIFolder)
            objFolder = FolderIn
            arrFiles = Directory.GetFiles(FolderIn.FullPath, "*.item")
            Array.Sort(arrFiles, StringComparer.Ordinal)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return arrFiles.Length
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As Object
            Get
                Return MailboxItem.Open(arrFiles(CInt(Index) - 1), objFolder)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim lstItems As New List(Of Object)
            For i As Integer = 1 To Count
                lstItems.Add(Item(i))
            Next
            Return lstItems.GetEnumerator()
        End Function
    End Class

    Public Delegate Sub ExplorersEvents_NewExplorerEventHandler(ByVal Explorer As Explorer)

    Public Class Explorers
        Implements IEnumerable

        Private ReadOnly lstExplorers As New List(Of Explorer)
        Friend Active As Explorer

        Public Event NewExplorer As ExplorersEvents_NewExplorerEventHandler

        Public ReadOnly Property Count As Integer
            Get
                Return lstExplorers.Count
            End Get
        End Property

        ''' <summary>Opens a new explorer on the folder.</summary>
        Public Function Add(ByVal Folder As Object, Optional ByVal DisplayMode As Object = Nothing) As Explorer
            ' DisplayMode is ignored here and every explorer opens the same way, while Outlook
            ' uses it to choose how the folder is shown (normal, folder only or without
            ' navigation).
            Dim objExplorer As New Explorer(Me, Folder)
            lstExplorers.Add(objExplorer)
            Active = objExplorer
            RaiseEvent NewExplorer(objExplorer)
            Return objExplorer
        End Function

        Friend Sub Remove(ByVal ExplorerIn As Explorer)
            lstExplorers.Remove(ExplorerIn)
            If Active Is ExplorerIn Then Active = If(lstExplorers.Count > 0, lstExplorers(0), Nothing)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return New List(Of Explorer)(lstExplorers).GetEnumerator()
        End Function
    End Class

    Public Class Explorer
        Private ReadOnly objOwner As Explorers
        Private ReadOnly objBars As New Microsoft.Office.Core.CommandBars
        ''' <summary>
        ''' A read-only field set once when the explorer is made, so the folder shown can never
        ''' change; in Outlook CurrentFolder can also be assigned to switch the explorer to another
        ''' folder.
        ''' </summary>
        Public ReadOnly CurrentFolder As Object

        ''' <summary>Raised by Activate, so that the host brings its window forward.</summary>
        Public Event Activated()
        ''' <summary>Raised by Close, so that the host closes its window.</summary>
        Public Event Close_Event()

        Friend Sub New(ByVal Owner As Explorers, ByVal Folder As Object)
            objOwner = Owner
            CurrentFolder = Folder
            Dim objMenu As Microsoft.Office.Core.CommandBar = objBars.Add("Menu Bar", , True)
            For Each strMenu As String In New String() {"&File|Import and Export...|Arc&hive...|&Print...|E&xit", "&View|&Folder List", "&Tools|&Options...", "&Help|&About Microsoft Office Outlook"}
                Dim arrEntries() As String = strMenu.Split("|"c)
                Dim objPopup As Microsoft.Office.Core.CommandBarPopup = objMenu.Controls.Add(Microsoft.Office.Core.MsoControlType.msoControlPopup)
                objPopup.Caption = arrEntries(0)
                For i As Integer = 1 To arrEntries.Length - 1
                    objPopup.Controls.Add().Caption = arrEntries(i)
                Next
            Next
        End Sub

        Public ReadOnly Property CommandBars As Microsoft.Office.Core.CommandBars
            Get
                Return objBars
            End Get
        End Property

        Public Sub Activate()
            objOwner.Active = Me
            RaiseEvent Activated()
        End Sub

        Public Sub Close()
            objOwner.Remove(Me)
            RaiseEvent Close_Event()
        End Sub
    End Class

End Namespace
