' Stand-in for Outlook's item types. Each item is read from its *.item file: "Name: value" header
' lines (a line starting with a blank continues the one before), a blank line, then the body. The
' "Type" header names the class, which is what TypeName tells apart. Dates that are not given are
' 1/1/4501, as Outlook gives them.
Imports System.Text

Namespace Microsoft.Office.Interop.Outlook

    Public MustInherit Class MailboxItem
        Friend FilePath As String
        Private objFolder As MAPIFolder
        Private dicHeaders As Dictionary(Of String, String)
        Private lstHeaderNames As List(Of String)
        Private strBody As String

        Friend Shared Function ReadHeaders(ByVal Text As String, ByVal Names As List(Of String)) As Dictionary(Of String, String)
            Dim dicRead As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Dim strLast As String = Nothing
            For Each strLine As String In Text.Replace(vbCrLf, vbLf).Split(ChrW(10))
                If strLine = "" Then Exit For
                If (strLine.StartsWith(" ") Or strLine.StartsWith(vbTab)) And strLast IsNot Nothing Then
                    dicRead(strLast) &= vbCrLf & strLine.Trim()
                ElseIf strLine.Contains(":") Then
                    strLast = strLine.Substring(0, strLine.IndexOf(":")).Trim()
                    dicRead(strLast) = strLine.Substring(strLine.IndexOf(":") + 1).Trim()
                    If Names IsNot Nothing Then Names.Add(strLast)
                Else
                    Throw New FormatException("Not an item: " & strLine)
                End If
            Next
            Return dicRead
        End Function

        ''' <summary>Reads an item file; a file that is not one raises an error.</summary>
        Friend Shared Function Open(ByVal PathIn As String, ByVal FolderIn As MAPIFolder) As MailboxItem
            Dim strText As String = File.ReadAllText(PathIn).Replace(vbCrLf, vbLf)
            Dim lstNames As New List(Of String)
            Dim dicRead As Dictionary(Of String, String) = ReadHeaders(strText, lstNames)
            Dim intBody As Integer = strText.IndexOf(vbLf & vbLf)
            Dim strBodyRead As String = If(intBody < 0, "", strText.Substring(intBody + 2).Replace(vbLf, vbCrLf))
            If Not dicRead.ContainsKey("Type") Then Throw New FormatException("Not an item: " & PathIn)
            Dim objType As Type = GetType(MailboxItem).Assembly.GetType(GetType(MailboxItem).Namespace & "." & dicRead("Type"))
            If objType Is Nothing OrElse Not objType.IsSubclassOf(GetType(MailboxItem)) Then Throw New FormatException("Unknown item type " & dicRead("Type"))
            Dim objItem As MailboxItem = CType(Activator.CreateInstance(objType), MailboxItem)
            objItem.FilePath = PathIn
            objItem.objFolder = FolderIn
            objItem.dicHeaders = dicRead
            objItem.lstHeaderNames = lstNames
            objItem.strBody = strBodyRead
            Return objItem
        End Function

        Friend Function Field(ByVal Name As String) As String
            If dicHeaders.ContainsKey(Name) Then Return dicHeaders(Name)
            Return ""
        End Function

        Private Function DateField(ByVal Name As String) As Date
            If dicHeaders.ContainsKey(Name) Then Return CDate(dicHeaders(Name))
            Return #1/1/4501#
        End Function

        Public ReadOnly Property EntryID As String
            Get
                If objFolder Is Nothing Then Return ""
                Return EntryIDs.FromPath(objFolder.NameSpaceOwner.Root, FilePath)
            End Get
        End Property

        Public ReadOnly Property StoreID As String
            Get
                If objFolder Is Nothing Then Return ""
                Return objFolder.StoreID
            End Get
        End Property

        Public ReadOnly Property Parent As MAPIFolder
            Get
                Return objFolder
            End Get
        End Property

        ''' <summary>
        ''' Subject, Body and the other header properties can only be read in this stub, whereas
        ''' Outlook lets them be set and then kept by saving the item.
        ''' </summary>
        Public ReadOnly Property Subject As String
            Get
                Return Field("Subject")
            End Get
        End Property

        Public ReadOnly Property Body As String
            Get
                Return strBody
            End Get
        End Property

        Public ReadOnly Property Categories As String
            Get
                Return Field("Categories")
            End Get
        End Property

        Public ReadOnly Property Sensitivity As String
            Get
                Return Field("Sensitivity")
            End Get
        End Property

        Public ReadOnly Property CreationTime As Date
            Get
                If dicHeaders.ContainsKey("CreationTime") Then Return DateField("CreationTime")
                Return File.GetCreationTime(FilePath)
            End Get
        End Property

        Public ReadOnly Property LastModificationTime As Date
            Get
                Return File.GetLastWriteTime(FilePath)
            End Get
        End Property

        ''' <summary>The item file and its attachments, in bytes.</summary>
        Public ReadOnly Property Size As Long
            Get
                Dim lngSize As Long = New FileInfo(FilePath).Length
                For Each objAttachment As Attachment In Attachments
                    lngSize += objAttachment.Size
                Next
                Return lngSize
            End Get
        End Property

        Public ReadOnly Property Attachments As Attachments
            Get
                Return New Attachments(FilePath & ".attachments")
            End Get
        End Property

        ''' <summary>
        ''' Removes the item file and its attachments from disk for good, whereas Outlook's Delete
        ''' moves the item to the Deleted Items folder unless it is already there.
        ''' </summary>
        Public Sub Delete()
            File.Delete(FilePath)
            If Directory.Exists(FilePath & ".attachments") Then Directory.Delete(FilePath & ".attachments", True)
        End Sub

        ''' <summary>Writes the item in the format asked; a format the item has not raises an error.</summary>
        Public Sub SaveAs(ByVal Path As String, Optional ByVal Type As Object = OlSaveAsType.olMSG)
            Dim sbText As New StringBuilder
            Select Case CType(Type, OlSaveAsType)
                ' Both formats copy the item's own text file unchanged, whereas Outlook writes a
                ' binary .msg or .oft file for them.
                Case OlSaveAsType.olMSG, OlSaveAsType.olTemplate
                    sbText.Append(File.ReadAllText(FilePath))
                Case OlSaveAsType.olTXT
                    sbText.Append(HeaderText()).Append(vbCrLf).Append(strBody)
                Case OlSaveAsType.olRTF
                    sbText.Append("{\rtf1\ansi ")
                    sbText.Append((HeaderText() & vbCrLf & strBody).Replace("\", "\\").Replace("{", "\{").Replace("}", "\}").Replace(vbCrLf, "\par" & vbCrLf))
                    sbText.Append("}")
                Case OlSaveAsType.olHTML
                    sbText.Append("<html><body><pre>").Append(Net.WebUtility.HtmlEncode(HeaderText() & vbCrLf & strBody)).Append("</pre></body></html>")
                Case Else
                    sbText.Append(SpecialFormat(CType(Type, OlSaveAsType)))
            End Select
            File.WriteAllText(Path, sbText.ToString())
        End Sub

        Protected Overridable Function SpecialFormat(ByVal Type As OlSaveAsType) As String
            Throw New ArgumentException("This item cannot be saved as " & Type.ToString())
        End Function

        Private Function HeaderText() As String
            Dim sbText As New StringBuilder
            For Each strName As String In lstHeaderNames
                If strName <> "Type" Then sbText.Append(strName).Append(": ").Append(dicHeaders(strName)).Append(vbCrLf)
            Next
            Return sbText.ToString()
        End Function
    End Class

    Public Class MailItem
        Inherits MailboxItem

        Public ReadOnly Property SenderName As String
            Get
                Return Field("SenderName")
            End Get
        End Property

        Public ReadOnly Property ConversationTopic As String
            Get
                Return Field("ConversationTopic")
            End Get
        End Property

        Public ReadOnly Property ReceivedTime As Date
            Get
                If Field("ReceivedTime") = "" Then Return CreationTime
                Return CDate(Field("ReceivedTime"))
            End Get
        End Property

        Public ReadOnly Property [To] As String
            Get
                Return Field("To")
            End Get
        End Property

        Public ReadOnly Property CC As String
            Get
                Return Field("CC")
            End Get
        End Property
    End Class

    Public Class AppointmentItem
        Inherits MailboxItem

        Public ReadOnly Property Start As Date
            Get
                Return CDate(Field("Start"))
            End Get
        End Property

        Protected Overrides Function SpecialFormat(ByVal Type As OlSaveAsType) As String
            If Type <> OlSaveAsType.olVCal Then Return MyBase.SpecialFormat(Type)
            Dim strEnd As String = If(Field("End") = "", Field("Start"), Field("End"))
            Return "BEGIN:VCALENDAR" & vbCrLf & "VERSION:1.0" & vbCrLf & "BEGIN:VEVENT" & vbCrLf &
                "DTSTART:" & CDate(Field("Start")).ToString("yyyyMMdd\THHmmss") & vbCrLf &
                "DTEND:" & CDate(strEnd).ToString("yyyyMMdd\THHmmss") & vbCrLf &
                "SUMMARY:" & Subject & vbCrLf & "LOCATION:" & Field("Location") & vbCrLf &
                "END:VEVENT" & vbCrLf & "END:VCALENDAR" & vbCrLf
        End Function
    End Class

    Public Class ContactItem
        Inherits MailboxItem

        Public ReadOnly Property FullName As String
            Get
                Return Field("FullName")
            End Get
        End Property

        Protected Overrides Function SpecialFormat(ByVal Type As OlSaveAsType) As String
            If Type <> OlSaveAsType.olVCard Then Return MyBase.SpecialFormat(Type)
            Return "BEGIN:VCARD" & vbCrLf & "VERSION:2.1" & vbCrLf & "FN:" & FullName & vbCrLf &
                "EMAIL;INTERNET:" & Field("Email1Address") & vbCrLf & "TEL;WORK:" & Field("BusinessTelephoneNumber") & vbCrLf &
                "END:VCARD" & vbCrLf
        End Function
    End Class

    Public Class TaskItem
        Inherits MailboxItem
    End Class

    Public Class NoteItem
        Inherits MailboxItem
    End Class

    Public Class PostItem
        Inherits MailboxItem
    End Class

    Public Class DocumentItem
        Inherits MailboxItem
    End Class

    Public Class Attachments
        Implements IEnumerable

        Private ReadOnly arrFiles() As String = {}

        Friend Sub New(ByVal FolderPath As String)
            If Directory.Exists(FolderPath) Then arrFiles = Directory.GetFiles(FolderPath)
            Array.Sort(arrFiles, StringComparer.Ordinal)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return arrFiles.Length
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As Attachment
            Get
                Return New Attachment(arrFiles(CInt(Index) - 1), CInt(Index))
            End Get
        End Property

        Public Sub Remove(ByVal Index As Integer)
            Item(Index).Delete()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim lstAttachments As New List(Of Attachment)
            For i As Integer = 1 To Count
                lstAttachments.Add(Item(i))
            Next
            Return lstAttachments.GetEnumerator()
        End Function
    End Class

    Public Class Attachment
        Private ReadOnly strPath As String

        Public ReadOnly Index As Integer

        Friend Sub New(ByVal PathIn As String, ByVal IndexIn As Integer)
            strPath = PathIn
            Index = IndexIn
        End Sub

        Public ReadOnly Property FileName As String
            Get
                Return Path.GetFileName(strPath)
            End Get
        End Property

        Public ReadOnly Property DisplayName As String
            Get
                Return FileName
            End Get
        End Property

        Public ReadOnly Property Size As Long
            Get
                Return New FileInfo(strPath).Length
            End Get
        End Property

        Public Sub SaveAsFile(ByVal Path As String)
            File.Copy(strPath, Path, True)
        End Sub

        Public Sub Delete()
            File.Delete(strPath)
        End Sub
    End Class

End Namespace
