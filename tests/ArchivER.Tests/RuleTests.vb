Imports OutlookArchivERAddin

''' <summary>The rules the archive's file and folder names rest on.</summary>
Public Class RuleTests

    ''' <summary>
    ''' One form is built on the window thread and shared by all tests, which call its helpers
    ''' directly.
    ''' </summary>
    Private Shared ReadOnly frm As frmMain = TestHost.Ui(Function() New frmMain)

    <Fact>
    Public Sub CleanNameMakesAFileNameOfASubject()
        ' The colon and asterisk go, quotes become apostrophes and the slash a space. Space runs
        ' collapse, and the trailing dot and both ends are trimmed.
        Assert.Equal("Re 'Plan' draft v2", frm.CleanName("  Re: ""Plan""/draft*  v2.  "))
        Assert.Equal("Inbox", frm.CleanName("\Inbox"))
        Assert.Equal("a b", frm.CleanName("a" & vbTab & vbCrLf & "b"))
    End Sub

    <Fact>
    Public Sub CleanPathKeepsSeparatorsAndDrive()
        ' Unlike CleanName, the drive colon and backslash stay. The leading space is trimmed, but
        ' one trailing space remains.
        Assert.Equal("C:\Mail Box 1 ", frm.CleanPath(" C:\Mail/Box<1> "))
    End Sub

    <Fact>
    Public Sub GetNextFileNameSequenceCountsUp()
        ' A number in the last parentheses counts up. Otherwise "(1)" goes before the extension,
        ' or at the end when there is none. "(a)" is not a number, so it is kept.
        Assert.Equal("Report(3).msg", frm.GetNextFileNameSequence("Report(2).msg"))
        Assert.Equal("Report(1).msg", frm.GetNextFileNameSequence("Report.msg"))
        Assert.Equal("Report(1)", frm.GetNextFileNameSequence("Report"))
        Assert.Equal("Notes(a)(1).txt", frm.GetNextFileNameSequence("Notes(a).txt"))
    End Sub

    <Fact>
    Public Sub GetItemReadsAPartOfTheNodePath()
        Dim tn As New TreeNode("R1.L2.N3")
        ' TreeNode.FullPath throws for a node outside a TreeView, so the node is added to one
        ' first.
        TestHost.Ui(Sub() Call New TreeView().Nodes.Add(tn))
        Assert.Equal("1", frm.GetItem("R", tn))
        Assert.Equal("L2", frm.GetItem(".L", tn))
        Assert.Equal("N3", frm.GetItem(".N", tn))
        ' A key not found in the path gives "0".
        Assert.Equal("0", frm.GetItem("X", tn))
    End Sub

    <Fact>
    Public Sub GetArgReadsASwitchOfTheCommandLine()
        ' This process's own command line holds "--name value" switches.
        Dim arrArgs() As String = Environment.GetCommandLineArgs()
        Dim i As Integer = Array.FindIndex(arrArgs, Function(a) a.StartsWith("--"))
        Dim strValue As String = Nothing
        ' Substring(2) drops the "--" prefix, and GetArg fills strValue with the argument after
        ' the switch.
        Assert.True(GetArg(arrArgs(i).Substring(2), strValue, "--"))
        Assert.Equal(arrArgs(i + 1), strValue)
        Assert.False(GetArg("nosuchswitch", strValue, "--"))
    End Sub

    <Fact>
    Public Sub CleanFolderNameDropsTheSizeSuffix()
        Assert.Equal("Inbox", frm.CleanFolderName("Inbox (12 KB)"))
        Assert.Equal("Inbox (12)", frm.CleanFolderName("Inbox (12)"))
    End Sub

    <Fact>
    Public Sub FileNameHelpersSplitPaths()
        ' The extension begins after the first dot, even past a backslash. FileNameOnly cuts at
        ' the last dot.
        Assert.Equal("b\c", FileExtensionOnly("a.b\c"))
        Assert.Equal("", FileExtensionOnly("noext"))
        Assert.Equal("report.tar", FileNameOnly("report.tar.gz"))
        Assert.Equal("noext", FileNameOnly("noext"))
        Assert.Equal("COMMAND.COM", FileOnly("C:\COMMAND.COM"))
        Assert.Equal("C:\Data", FilePathOnly("C:\Data\a.txt"))
        ' With no backslash, FilePathOnly gives the input back unchanged.
        Assert.Equal("a.txt", FilePathOnly("a.txt"))
    End Sub

    <Fact>
    Public Sub GetPKeySectionReadsASectionOfAnyLength()
        Dim strIni As String = Path.Combine(TestHost.NewFolder(), "attributes.ini")
        Dim strLong As String = New String("x"c, 1500)
        ' The 1500-character value tests that long sections are not cut off. The comment line must
        ' be skipped.
        File.WriteAllText(strIni, "[Other]" & vbLf & "A=1" & vbLf & "[Extended Attributes]" & vbLf & "Headers=8192030" & vbLf & "; comment" & vbLf & "To=To" & vbLf & "Long=" & strLong & vbLf)
        ' Each key=value entry ends with a null character, and the trailing null is included.
        Assert.Equal("Headers=8192030" & vbNullChar & "To=To" & vbNullChar & "Long=" & strLong & vbNullChar, GetPKeySection("Extended Attributes", strIni))
        ' An empty section name lists the section names in file order, each ending with a null
        ' character.
        Assert.Equal("Other" & vbNullChar & "Extended Attributes" & vbNullChar, GetPKeySection("", strIni))
        Assert.Equal("", GetPKeySection("Missing", strIni))
    End Sub

End Class
