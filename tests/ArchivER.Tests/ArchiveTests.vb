''' <summary>Archive runs, each an unattended run of the host stand-in as its own process.</summary>
Public Class ArchiveTests

    ''' <summary>
    ''' Each test gets a fresh instance, so xUnit runs the constructor before every test and each
    ''' test has its own mailbox and archive path.
    ''' </summary>
    Private ReadOnly strBox As String
    Private ReadOnly strArchive As String

    ''' <summary>
    ''' Settings are cleared before the mailbox is made, so a setting saved by an earlier test, such
    ''' as ExistingFile or ExtAttrCfgFile, cannot change this test's run.
    ''' </summary>
    Public Sub New()
        TestHost.ClearSettings()
        strBox = TestHost.MakeMailbox()
        ' Not made beforehand: the add-in makes it, as for a new user. Its name holds a dot.
        strArchive = Path.Combine(Path.GetDirectoryName(strBox), "archive.files")
    End Sub

    ''' <summary>Archives the folders, by default Inbox and Old Mail of the two stores, all dates, unattended; /anx ends the host.</summary>
    Private Sub Archive(ByVal strSwitches As String, Optional ByVal strFolders As String = "Personal Folders\Inbox|Archive Folders\Old Mail")
        ' The archive path's forward slashes become backslashes and the folders stay joined by
        ' '|'. Each call is a whole host process, and exit code 0 is required even when the log
        ' records an error for one item.
        Assert.Equal(0, TestHost.RunHost("/an /al " & strArchive.Replace("/", "\") & " /af " & strFolders & " /aa " & strSwitches & " /anx"))
    End Sub

    ''' <summary>
    ''' Relative names use forward slashes, and Path.Combine joins them to the archive folder.
    ''' </summary>
    Private Function Archived(ByVal strFile As String) As String
        Return Path.Combine(strArchive, strFile)
    End Function

    <Fact>
    Public Sub ArchivesTwoFoldersInEachFormat()
        ' The raw text of the first Inbox item, kept for the oft and msg checks below.
        Dim strItem As String = File.ReadAllText(Path.Combine(strBox, "Personal Folders/Inbox/0001.item"))
        ' Its name is too long for a file: it is logged and the session goes on.
        File.WriteAllText(Path.Combine(strBox, "Archive Folders/Old Mail/0002.item"), "Type: MailItem" & vbLf & "Subject: " & New String("a"c, 300) & vbLf & "ReceivedTime: 2001-01-06 10:00" & vbLf & vbLf & "Body" & vbLf)
        ' Each format is a separate run into the same archive folder. Files from earlier formats
        ' have other extensions, so the runs do not overwrite one another.
        For Each strFormat As String In {"txt", "rtf", "oft", "msg"}
            Archive("/fmt " & strFormat & " /dsn")
            Assert.True(File.Exists(Archived("Archive Folders/Old Mail/Old news." & strFormat)))
            Assert.True(File.Exists(Archived("Personal Folders/Inbox/Roe, Jane [Lunch]." & strFormat)))
            ' The saved file's last-write time must be this fixed time, not the time of the run.
            Assert.Equal(#5/10/2001 12:00:00 PM#, File.GetLastWriteTime(Archived("Personal Folders/Inbox/Roe, Jane [Lunch]." & strFormat)))
            Dim strSaved As String = File.ReadAllText(Archived("Personal Folders/Inbox/Doe, John [Quarterly report]." & strFormat))
            Select Case strFormat
                Case "txt"
                    Assert.StartsWith("Subject: Quarterly report", strSaved)
                Case "rtf"
                    Assert.StartsWith("{\rtf1", strSaved)
                ' For oft and msg, the saved file must be exactly the source item's text.
                Case Else
                    Assert.Equal(strItem, strSaved)
            End Select
        Next
        Dim strLog As String = File.ReadAllText(Directory.GetFiles(strArchive, "ArchivER_*.log")(0))
        Assert.Contains("Success: Saved [\Personal Folders\Inbox\Roe, Jane [Lunch].", strLog)
        ' The 300-character subject gives a name that is too long. Its date failure is logged
        ' under a name starting with "aaaa", and the run still exits with 0.
        Assert.Contains("Error: Could not set date for [\Archive Folders\Old Mail\aaaa", strLog)
        Dim xDoc As New Xml.XmlDocument
        xDoc.Load(Directory.GetFiles(strArchive, "ArchivER_*.xml")(0))
        ' The Folder nodes are sorted before they are compared, so their order in the XML does not
        ' matter. Each stored path begins with two backslashes.
        Assert.Equal({"\\Archive Folders\Old Mail", "\\Personal Folders\Inbox"}, xDoc.SelectNodes("/Session/Folders/Folder").Cast(Of Xml.XmlNode)().Select(Function(n) n.InnerText).OrderBy(Function(s) s).ToArray())
        ' Without /ds the source item stays in the mailbox.
        Assert.True(File.Exists(Path.Combine(strBox, "Personal Folders/Inbox/0001.item")))
    End Sub

    <Fact>
    Public Sub ContactsAndAppointmentsAreSavedAsVCardAndVCal()
        Archive("/fmt rtf /dsn", "Personal Folders\Calendar|Personal Folders\Contacts")
        Assert.StartsWith("BEGIN:VCARD", File.ReadAllText(Archived("Personal Folders/Contacts/Ann B. Smith.vcf")))
        ' All dates: the appointment next week too.
        Assert.StartsWith("BEGIN:VCALENDAR", File.ReadAllText(Archived("Personal Folders/Calendar/Review of v1.5.vcs")))
    End Sub

    <Fact>
    Public Sub SecondRunKeepsOverwritesOrCounts()
        Dim strFile As String = Archived("Archive Folders/Old Mail/Old news.txt")
        Archive("/fmt txt /dsn")
        File.WriteAllText(strFile, "changed")
        ' After the file was changed, /fs leaves the changed content in place.
        Archive("/fmt txt /dsn /fs")
        Assert.Equal("changed", File.ReadAllText(strFile))
        ' /fr replaces the changed file with the item's text again.
        Archive("/fmt txt /dsn /fr")
        Assert.StartsWith("Subject: Old news", File.ReadAllText(strFile))
        ' A switch is saved as the setting when the form closes: Increment Counter comes from the setting.
        SaveSetting("ArchivER", "Settings", "ExistingFile", "2")
        Archive("/fmt txt /dsn")
        ' With no switch, the saved ExistingFile value "2" adds "(1)" to the new file's name and
        ' leaves the existing file as it is.
        Assert.True(File.Exists(Archived("Archive Folders/Old Mail/Old news(1).txt")))
        Assert.StartsWith("Subject: Old news", File.ReadAllText(strFile))
    End Sub

    <Fact>
    Public Sub ExtractsAttachmentsThenRemovesThem()
        ' The attachment is saved beside its item under the item's name plus " - " and the
        ' attachment's name. The source item's attachments folder is then empty.
        Archive("/fmt txt /dsn /ax /ak")
        Assert.Equal("1 2 3", File.ReadAllText(Archived("Personal Folders/Inbox/Doe, John [Quarterly report] - report.txt")))
        Assert.Empty(Directory.GetFiles(Path.Combine(strBox, "Personal Folders/Inbox/0001.item.attachments")))
    End Sub

    <Fact>
    Public Sub DeleteArchivedSourceEmptiesTheFolders()
        ' Plain /ds removes every archived item from both listed folders. Calendar is not in the
        ' list, so its item stays.
        Archive("/fmt msg /ds")
        Assert.Empty(Directory.GetFiles(Path.Combine(strBox, "Personal Folders/Inbox"), "*.item"))
        Assert.Empty(Directory.GetFiles(Path.Combine(strBox, "Archive Folders/Old Mail"), "*.item"))
        Assert.True(File.Exists(Archived("Personal Folders/Inbox/Doe, John [Quarterly report].msg")))
        Assert.True(File.Exists(Path.Combine(strBox, "Personal Folders/Calendar/0001.item")))
    End Sub

    <Fact>
    Public Sub ExtendedAttributesFileHasARowPerFile()
        ' Joining ".." with the archive path puts the file in the folder that holds both the
        ' mailbox and the archive.
        Dim strIni As String = Path.Combine(strArchive, "..", "attributes.ini")
        File.WriteAllText(strIni, "[Extended Attributes]" & vbLf & "To=To" & vbLf & "Headers=Headers" & vbLf & "Transport=8192030" & vbLf)
        SaveSetting("ArchivER", "Settings", "ExtAttrCfgFile", strIni)
        Archive("/fmt txt /dsn /axn")
        Dim strCsv As String = File.ReadAllText(Directory.GetFiles(strArchive, "ArchivER_*.csv")(0))
        Dim arrRows() As String = strCsv.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        ' The byte-order mark is trimmed before the header row is compared. After the three fixed
        ' columns come the ini keys, in file order.
        Assert.Equal("FileName,StoreID,EntryID,To,Headers,Transport", arrRows(0).TrimStart(ChrW(&HFEFF)))
        ' Three rows start with a quoted file name, one for each saved file.
        Assert.Equal(3, arrRows.Count(Function(r) r.StartsWith("""")))
        ' The two-line headers stay one quoted cell.
        Assert.Matches("\n""[^""\n]*Quarterly report\]\.txt"",[0-9A-F]+,[0-9A-F]+,me@example.org,""Received: from mail\.example\.org\r\nby mx\.example\.org"",<FILE:[^\n]*\.txt>,\n", strCsv)
    End Sub

End Class
