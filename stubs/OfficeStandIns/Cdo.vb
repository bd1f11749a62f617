' Stand-in for CDO 1.21 (MAPI.Session), which is not on this machine. GetMessage finds the item of
' the Outlook stand-in's mailbox (the OUTLOOK_MAILBOX folder) by its EntryID, and Fields(tag).Value
' reads the item's header that the property tag names.
Imports Microsoft.Office.Interop.Outlook

Namespace MAPI

    Public Class Session

        Private objNameSpace As [NameSpace]

        ''' <summary>
        ''' Every argument is ignored in this stub, so no profile is picked and no logon dialog
        ''' appears, whereas CDO's Logon opens the named profile and can prompt for one.
        ''' </summary>
        Public Sub Logon(Optional ByVal ProfileName As Object = Nothing, Optional ByVal ProfilePassword As Object = Nothing, Optional ByVal ShowDialog As Object = Nothing, Optional ByVal NewSession As Object = Nothing)
            objNameSpace = New ApplicationClass(Environment.GetEnvironmentVariable("OUTLOOK_MAILBOX")).GetNamespace("MAPI")
        End Sub

        ''' <summary>Nothing when no item has that EntryID in that store.</summary>
        Public Function GetMessage(ByVal ID As Object, Optional ByVal StoreID As Object = Nothing) As Object
            Dim strPath As String = objNameSpace.Root & "/" & EntryIDs.ToPath(CStr(ID))
            If Not File.Exists(strPath) Then Return Nothing
            Dim objFolder As MAPIFolder = objNameSpace.GetFolderFromID(EntryIDs.FromPath(objNameSpace.Root, Path.GetDirectoryName(strPath)))
            If StoreID IsNot Nothing AndAlso CStr(StoreID) <> objFolder.StoreID Then Return Nothing
            Return New Message(MailboxItem.Open(strPath, objFolder))
        End Function
    End Class

    Public Class Message
        Private ReadOnly objItem As MailboxItem

        Friend Sub New(ByVal Item As MailboxItem)
            objItem = Item
        End Sub

        Public ReadOnly Property StoreID As String
            Get
                Return objItem.StoreID
            End Get
        End Property

        Public ReadOnly Property Fields(ByVal Index As Object) As Field
            Get
                Select Case CInt(Index)
                    Case &H7D001E
                        Return New Field(objItem.Field("TransportMessageHeaders"))
                    Case &H37001E
                        Return New Field(objItem.Subject)
                    Case &H1000001E
                        Return New Field(objItem.Body)
                    Case Else
                        Throw New ArgumentException("Property not found: " & Hex(Index))
                End Select
            End Get
        End Property
    End Class

    Public Class Field
        Public ReadOnly Value As Object

        Friend Sub New(ByVal ValueIn As Object)
            Value = ValueIn
        End Sub
    End Class

End Namespace
