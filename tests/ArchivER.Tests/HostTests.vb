Imports OutlookArchivERAddin

''' <summary>The add-in as the Outlook host stand-in starts it.</summary>
Public Class HostTests

    ''' <summary>
    ''' Starts on default settings and checks one entry in each of four menus and the toolbar's
    ''' three buttons in that order. It then renames the first menu bar popup and runs the private
    ''' AddToMenu again. With no "&amp;File" popup left, the entries must go under a top menu of
    ''' their own.
    ''' </summary>
    <Fact>
    Public Sub StartAddsTheMenuEntriesAndTheToolbar()
        TestHost.ClearSettings()
        ' Start resets the add-in's cached application field by reflection, so this run binds to
        ' the new host, and then shows the window on the window thread.
        Dim objWindow = TestHost.Start(TestHost.MakeMailbox())
        Try
            Assert.NotNull(TestHost.Find(objWindow, "&File", "Arc&hive to Files..."))
            Assert.NotNull(TestHost.Find(objWindow, "&View", "Arc&hived Files..."))
            Assert.NotNull(TestHost.Find(objWindow, "&Tools", "Arc&hivER Properties..."))
            Assert.NotNull(TestHost.Find(objWindow, "&Help", "About CALLEMEX Arc&hivER..."))
            ' The query runs through Ui on the window thread, where the command bars were made.
            ' Equal compares the arrays in order, so the button order matters too.
            Assert.Equal({"Archive", "Properties", "View"}, TestHost.Ui(Function() objWindow.Explorer.CommandBars("ArchivER").Controls.Cast(Of Microsoft.Office.Core.CommandBarControl)().Select(Function(c) c.Caption).ToArray()))
            Assert.Equal("ArchivER", strAppName)
            ' A menu bar with no File popup, as in another language, gets a top menu of its own.
            Dim objBar As Microsoft.Office.Core.CommandBar = objWindow.Explorer.CommandBars.ActiveMenuBar
            TestHost.Ui(Sub()
                            objBar.Controls(1).Caption = "&Datei"
                            ' AddToMenu is private, so it is reached by reflection with NonPublic
                            ' and Instance binding. It is called in the same Ui call as the
                            ' rename, so it sees the renamed popup.
                            objWindow.AddIn.GetType().GetMethod("AddToMenu", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(objWindow.AddIn, {objWindow.Explorer})
                        End Sub)
            Assert.NotNull(TestHost.Find(objWindow, "A&rchive", "&Archive Now"))
            ' The file entry must not land under Help instead of the new top menu.
            Assert.Null(TestHost.Find(objWindow, "&Help", "Arc&hive to Files..."))
        Finally
            ' Close is in Finally so the window closes even after a failed assertion. Close also
            ' fails the test if any message box was shown.
            TestHost.Close(objWindow)
        End Try
    End Sub

    <Fact>
    Public Sub ClosingTheExplorerRemovesTheEntries()
        TestHost.ClearSettings()
        Dim objWindow = TestHost.Start(TestHost.MakeMailbox())
        TestHost.Close(objWindow)
        Dim objBars As Microsoft.Office.Core.CommandBars = objWindow.Explorer.CommandBars
        Assert.Null(objBars("ArchivER"))
        ' Cast expects every top-level control to be a popup. SelectMany gathers the captions one
        ' level below each popup.
        Dim colCaptions = objBars.ActiveMenuBar.Controls.Cast(Of Microsoft.Office.Core.CommandBarPopup)().SelectMany(Function(p) p.Controls.Cast(Of Microsoft.Office.Core.CommandBarControl)()).Select(Function(c) c.Caption)
        Assert.DoesNotContain("Arc&hive to Files...", colCaptions)
        Assert.DoesNotContain("Arc&hived Files...", colCaptions)
        Assert.DoesNotContain("Arc&hivER Properties...", colCaptions)
        Assert.DoesNotContain("About CALLEMEX Arc&hivER...", colCaptions)
    End Sub

    <Fact>
    Public Sub AboutShowsTheProductBox()
        TestHost.ClearSettings()
        Dim objWindow = TestHost.Start(TestHost.MakeMailbox())
        Dim strShown As String = Nothing
        Try
            ' The handler is registered before the click. A modal box would hold the window thread
            ' until closed, so Click would not return. The timer keeps ticking inside the modal
            ' loop, reads the labels, then closes the box.
            TestHost.WhenShown(Of AboutBox1)(Sub(frmAbout)
                                                 strShown = String.Join("|", frmAbout.Controls.OfType(Of Label)().Select(Function(l) l.Text))
                                                 frmAbout.Close()
                                             End Sub)
            TestHost.Click(objWindow, "&Help", "About CALLEMEX Arc&hivER...")
            Assert.Equal("ArchivER|Version 3.0.0.0|CALLEMEX|Copyright © CALLEMEX", strShown)
        Finally
            TestHost.Close(objWindow)
        End Try
    End Sub

    <Fact>
    Public Sub ViewStartsExplorerOnTheArchiveFolder()
        TestHost.ClearSettings()
        Dim objWindow = TestHost.Start(TestHost.MakeMailbox())
        ' NewFolder also points STANDIN_LOG into this folder, so the stub's log for this test
        ' lands there.
        Dim strArchive As String = TestHost.NewFolder()
        Try
            SaveSetting("ArchivER", "Settings", "Location", strArchive)
            ' A single "View" matches the toolbar button, since the menu's text is "&View".
            TestHost.Click(objWindow, "View")
            ' The shell stub found first on PATH logs its command line. StandInSaid polls that log
            ' for up to ten seconds.
            Assert.True(TestHost.StandInSaid("Explorer.exe /e, " & strArchive))
            ' Deleting the log makes the second check fail unless the menu entry writes the line
            ' again.
            File.Delete(Environment.GetEnvironmentVariable("STANDIN_LOG"))
            TestHost.Click(objWindow, "&View", "Arc&hived Files...")
            Assert.True(TestHost.StandInSaid("Explorer.exe /e, " & strArchive))
        Finally
            TestHost.Close(objWindow)
        End Try
    End Sub

End Class
