Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Xml
Imports Xunit
Imports TenFootBrowser

' The browser (008), through its own Main window: its keys pressed, the Menu's buttons clicked and
' each dialog the Menu opens driven while it is showing. Its pages are read by the page engine
' stand-in (tests/run sets MONO_BROWSER_ENGINE=webkit) from this server on 127.0.0.1.
Public Class BrowserTests
    Implements IDisposable

    Private Const SettingsFile As String = "TenFootBrowserSettings.xml"
    Private Const PersonalFile As String = "Personal.TenFootBrowserSettings.xml"
    Private Const Settings As String = "<settings><keyCycleInterval>60000</keyCycleInterval><timeToShowStatus>100</timeToShowStatus>" & _
        "<keysAddress><registerCount>2</registerCount><key1Reg1>.</key1Reg1><key2Reg1>abc</key2Reg1><key3Reg1>def</key3Reg1>" & _
        "<key1Reg2>/</key1Reg2><key2Reg2>ABC</key2Reg2></keysAddress><keysDataEntry><registerCount>1</registerCount><key2Reg1>abc</key2Reg1>" & _
        "</keysDataEntry><timesToFlashCursor>1</timesToFlashCursor><timeToFlashCursor>300</timeToFlashCursor><mainHelp>How the browser works</mainHelp></settings>"

    ' The pages served on a free port of 127.0.0.1, by path; the ads page's link to its popup is the
    ' element focused on load
    Private ReadOnly server As New HttpListener
    Private ReadOnly site As String = "http://127.0.0.1:" & FreePort() & "/"
    Private ReadOnly pages As New Dictionary(Of String, String) From {
        {"/home", "<html><head><title>Home page</title></head><body><a href=""second"">Second</a></body></html>"},
        {"/second", "<html><head><title>Second page</title></head><body>Second</body></html>"},
        {"/form", "<html><head><title>A form</title></head><body><form><input type=""text"" name=""q"" autofocus></form></body></html>"},
        {"/ads", "<html><head><title>Ads</title></head><body><a href=""" & site & "popup"" target=""_blank"" autofocus>Win</a></body></html>"},
        {"/popup", "<html><head><title>Popup</title></head></html>"}}

    Public Sub New()
        WriteSettings(SettingsFile, Settings)
        DeleteSettings(PersonalFile)
        server.Prefixes.Add(site)
        server.Start()
        server.BeginGetContext(AddressOf Serve, Nothing)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        server.Close()
        DeleteSettings(SettingsFile, PersonalFile)
    End Sub

    Private Shared Function FreePort() As Integer
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        FreePort = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
    End Function

    Private Sub Serve(ByVal request As IAsyncResult)
        If Not server.IsListening Then Exit Sub
        Dim context As HttpListenerContext = server.EndGetContext(request)
        server.BeginGetContext(AddressOf Serve, Nothing)
        Dim page As Byte() = Text.Encoding.UTF8.GetBytes(pages(context.Request.Url.AbsolutePath))
        context.Response.ContentType = "text/html; charset=utf-8"
        context.Response.OutputStream.Write(page, 0, page.Length)
        context.Response.Close()
    End Sub

    Private Function OpenBrowser() As Main
        Dim browser As New Main
        browser.Show()
        Application.DoEvents()
        Return browser
    End Function

    Private Sub Press(ByVal form As Form, ByVal handler As String, ByVal keyData As Keys)
        CallMember(form, handler, form, New KeyEventArgs(keyData))
    End Sub

    ' Opens the Menu with the Menu key and takes the step on it
    Private Sub FromMenu(ByVal browser As Main, ByVal stepToTake As Action(Of TenFootBrowser.Menu))
        WithDialog(Sub() Press(browser, "Main_KeyDown", Keys.Shift Or Keys.F6), stepToTake)
    End Sub

    ' A page of the site is followed to, as a link in the page would be
    Private Sub Visit(ByVal browser As Main, ByVal path As String)
        browser.browserMain.Navigate(site & path)
    End Sub

    ' The addresses the page of links shown last leads to, in order
    Private Function LinksShown() As String()
        Dim page As String = System.IO.Path.Combine(System.IO.Path.GetTempPath, "TenFootBrowserLinks.htm")
        Dim links As String() = Regex.Matches(File.ReadAllText(page), "href=""([^""]*)""").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray
        File.Delete(page)
        Return links
    End Function

    Private Function PersonalNodes(ByVal path As String) As String()
        Dim document As New XmlDocument
        document.Load(System.IO.Path.Combine(ProgramFolder, PersonalFile))
        Return document.DocumentElement.SelectNodes(path).Cast(Of XmlNode).Select(Function(n) n.InnerText).ToArray
    End Function

    <Fact>
    Public Sub TheMenuKeyOpensTheMenuWhoseArrowsMoveByRowsAndColumns()
        Dim browser As Main = OpenBrowser()
        Dim focusedButtons As New List(Of String)
        Try
            FromMenu(browser, Sub(menu)
                                  For Each arrow As Keys In {Keys.Down, Keys.Right, Keys.Right, Keys.Right, Keys.Down, Keys.Down, Keys.Left, Keys.Up}
                                      Press(menu, "Menu_KeyDown", arrow)
                                      focusedButtons.Add(menu.ActiveControl.Name)
                                  Next
                                  ' Only the row with the focus keeps its colours
                                  Assert.Equal(Color.Red, menu.btnRed3.BackColor)
                                  Assert.Equal(Color.LightGray, menu.btnRed1.BackColor)
                                  Press(menu, "Menu_KeyDown", Keys.Escape)
                              End Sub)
            Assert.Equal({"btnRed2", "btnGreen2", "btnYellow2", "btnBlue2", "btnBlue3", "btnGrey", "btnYellow4", "btnYellow3"}, focusedButtons)
            ' Back in the browser, the page has the keys again
            Assert.True(browser.browserMain.Focused)
            Assert.False(browser.labStatus.Visible)
        Finally
            browser.Close()
        End Try
    End Sub

    <Fact>
    Public Sub GoToAddressTakesAnAddressTypedOnTheNumberKeysAndOffersItAgain()
        Dim browser As Main = OpenBrowser()
        Dim typed As String = ""
        Try
            FromMenu(browser, Sub(menu)
                                  WithDialog(Of NewAddress)(Sub() menu.btnBlue1.PerformClick(), Sub(entry)
                                                                                                    ' 2 twice gives b, 1 a dot, then the second register's capitals: 2 three times gives C
                                                                                                    For Each key As Keys In {Keys.D2, Keys.D2, Keys.D1, Keys.PageDown, Keys.D2, Keys.D2, Keys.D2}
                                                                                                        Press(entry, "NewAddress_KeyDown", key)
                                                                                                    Next
                                                                                                    typed = entry.txtDataEntry.Text
                                                                                                    Press(entry, "NewAddress_KeyDown", Keys.Enter)
                                                                                                End Sub)
                              End Sub)
            Assert.Equal("b.C", typed)
            Assert.Equal("b.C", GetMember(browser, "lastAddress"))

            ' The remote's Menu button opens the menu too; with an empty box green first fills in the previous address
            WithDialog(Of TenFootBrowser.Menu)(Sub() CallMember(browser, "MceRemote_ButtonPressed", "Menu"), Sub(menu)
                                                                                                                 WithDialog(Of NewAddress)(Sub() menu.btnBlue1.PerformClick(), Sub(entry)
                                                                                                                                                                                   Assert.Equal("Get previous address", entry.btnGreen.Text)
                                                                                                                                                                                   Press(entry, "NewAddress_KeyDown", Keys.Enter)
                                                                                                                                                                                   typed = entry.txtDataEntry.Text
                                                                                                                                                                                   entry.btnRed.PerformClick()
                                                                                                                                                                               End Sub)
                                                                                                             End Sub)
            Assert.Equal("b.C", typed)
        Finally
            browser.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AFragmentIsAddedUsedAndDeletedWithoutGoingAnywhere()
        Dim browser As Main = OpenBrowser()
        Dim typed As String = ""
        Dim listed As New List(Of String)
        Dim afterNone As String = ""
        Try
            FromMenu(browser, Sub(menu)
                                  WithDialog(Of NewAddress)(Sub() menu.btnBlue1.PerformClick(), Sub(entry)
                                                                                                    Press(entry, "NewAddress_KeyDown", Keys.D2)
                                                                                                    Press(entry, "NewAddress_KeyDown", Keys.D2)
                                                                                                    Press(entry, "NewAddress_KeyDown", Keys.Shift Or Keys.F4)
                                                                                                End Sub)
                              End Sub)
            Assert.Equal({"b"}, PersonalNodes("fragments/item"))
            Assert.Equal("", GetMember(browser, "lastAddress"))

            FromMenu(browser, Sub(menu)
                                  WithDialog(Of NewAddress)(Sub() menu.btnBlue1.PerformClick(), Sub(entry)
                                                                                                    Press(entry, "NewAddress_KeyDown", Keys.D3)
                                                                                                    WithDialog(Of UseFragment)(Sub() Press(entry, "NewAddress_KeyDown", Keys.Shift Or Keys.F5), Sub(fragments) fragments.btnGreen.PerformClick())
                                                                                                    typed = entry.txtDataEntry.Text
                                                                                                    ' Yellow asks, and a second press deletes
                                                                                                    WithDialog(Of UseFragment)(Sub() Press(entry, "NewAddress_KeyDown", Keys.Shift Or Keys.F5), Sub(fragments)
                                                                                                                                                                                                    fragments.btnYellow.PerformClick()
                                                                                                                                                                                                    fragments.btnYellow.PerformClick()
                                                                                                                                                                                                    listed.AddRange(fragments.listFragments.Items.Cast(Of String))
                                                                                                                                                                                                    fragments.btnRed.PerformClick()
                                                                                                                                                                                                End Sub)
                                                                                                    ' With none left, green chooses nothing
                                                                                                    WithDialog(Of UseFragment)(Sub() Press(entry, "NewAddress_KeyDown", Keys.Shift Or Keys.F5), Sub(fragments) fragments.btnGreen.PerformClick())
                                                                                                    afterNone = entry.txtDataEntry.Text
                                                                                                    entry.btnRed.PerformClick()
                                                                                                End Sub)
                              End Sub)
            Assert.Equal("db", typed)
            Assert.Equal("db", afterNone)
            Assert.Equal({"No fragments available"}, listed)
            Assert.Empty(PersonalNodes("fragments/item"))
            Assert.Equal("", GetMember(browser, "lastAddress"))
        Finally
            browser.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheHomePageLoadsIsRecordedWithItsTitleAndBackReturnsToIt()
        WriteSettings(PersonalFile, "<TenFootBrowser><homePage><site><url>" & site & "home</url><title/></site></homePage></TenFootBrowser>")
        Dim browser As Main = OpenBrowser()
        Try
            Assert.Equal(site & "home", GetMember(browser, "currentPage"))
            Assert.Equal({site & "home"}, PersonalNodes("urlHistory/site/url"))
            Assert.Equal({"Home page"}, PersonalNodes("urlHistory/site/title"))
            Assert.InRange(Now.Subtract(Date.Parse(PersonalNodes("urlHistory/site/lastVisited")(0))).TotalSeconds, 0, 60)

            FromMenu(browser, Sub(menu)
                                  WithDialog(Of NewAddress)(Sub() menu.btnBlue1.PerformClick(), Sub(entry)
                                                                                                    entry.txtDataEntry.Text = site & "second"
                                                                                                    Press(entry, "NewAddress_KeyDown", Keys.Enter)
                                                                                                End Sub)
                              End Sub)
            Assert.Equal("Second page", GetMember(browser, "currentPageTitle"))
            FromMenu(browser, Sub(menu) menu.btnBlue2.PerformClick())
            Assert.Equal(site & "home", GetMember(browser, "currentPage"))
            Assert.Equal({site & "home", site & "second"}, PersonalNodes("urlHistory/site/url").OrderBy(Function(url) url))
        Finally
            browser.Close()
        End Try
    End Sub

    <Fact>
    Public Sub MakeThisPageYourHomeKeepsThePageShowingAsTheHomePage()
        Dim browser As Main = OpenBrowser()
        Try
            Visit(browser, "second")
            FromMenu(browser, Sub(menu) menu.btnBlue3.PerformClick())
            Assert.Equal({site & "second"}, PersonalNodes("homePage/site/url"))
            Assert.True(browser.labStatus.Visible)
            Assert.Equal("Home page updated", browser.labStatus.Text)
        Finally
            browser.Close()
        End Try
    End Sub

    <Fact>
    Public Sub MinimiseBrowserMinimisesTheWindow()
        Dim browser As Main = OpenBrowser()
        Try
            FromMenu(browser, Sub(menu) menu.btnYellow4.PerformClick())
            ' With no window manager under Xvfb nothing minimises the window: Mono keeps the state asked for
            Assert.Equal(FormWindowState.Minimized, GetType(Form).GetField("window_state", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(browser))
        Finally
            browser.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ExitTheBrowserClosesIt()
        Dim browser As Main = OpenBrowser()
        Try
            FromMenu(browser, Sub(menu) menu.btnRed1.PerformClick())
            Assert.True(browser.IsDisposed)
        Finally
            If Not browser.IsDisposed Then browser.Close()
        End Try
    End Sub

    <Fact>
    Public Sub F1ShowsTheBrowsersHelp()
        Dim browser As Main = OpenBrowser()
        Dim shown As String = ""
        Try
            WithDialog(Of TenFootBrowser.Help)(Sub() Press(browser, "Main_KeyDown", Keys.F1), Sub(help)
                                                                                   shown = help.txtHelp.Text
                                                                                   help.Close()
                                                                               End Sub)
            Assert.Equal("How the browser works", shown)
        Finally
            browser.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TrimmingHistoryDeletesWhatItsMessageAsksAndShowsItOnlyForAWhile()
        WriteSettings(PersonalFile, "<TenFootBrowser><urlHistory>" & _
                      "<site><url>http://old.example.com/</url><title>Old</title><lastVisited>2020-01-01T10:00:00</lastVisited></site>" & _
                      "<site><url>http://new.example.com/</url><title>New</title><lastVisited>" & Now.ToString("s") & "</lastVisited></site>" & _
                      "</urlHistory></TenFootBrowser>")
        Dim browser As Main = OpenBrowser()
        Dim shownThenHidden As New List(Of Boolean)
        Dim kept As String() = {}
        Try
            FromMenu(browser, Sub(menu)
                                  WithDialog(Of URLHistory)(Sub() menu.btnRed3.PerformClick(), Sub(history)
                                                                                                   WithDialog(Of TrimURLHistory)(Sub() history.btnBlue.PerformClick(), Sub(trim)
                                                                                                                                                                           ' Yellow asks to delete all, then green to delete before the date: Enter deletes the old visit, Enter again only asks again
                                                                                                                                                                           trim.btnYellow.PerformClick()
                                                                                                                                                                           trim.btnGreen.PerformClick()
                                                                                                                                                                           Press(trim, "Picker_KeyDown", Keys.Enter)
                                                                                                                                                                           Press(trim, "Picker_KeyDown", Keys.Enter)
                                                                                                                                                                           kept = PersonalNodes("urlHistory/site/url")
                                                                                                                                                                           trim.btnYellow.PerformClick()
                                                                                                                                                                           trim.btnYellow.PerformClick()
                                                                                                                                                                           shownThenHidden.Add(trim.labStatus.Visible)
                                                                                                                                                                           shownThenHidden.Add(PumpUntil(Function() Not trim.labStatus.Visible, 3000))
                                                                                                                                                                           trim.btnRed.PerformClick()
                                                                                                                                                                       End Sub)
                                                                                                   history.Close()
                                                                                               End Sub)
                              End Sub)
            Assert.Equal({"http://new.example.com/"}, kept)
            Assert.Equal({True, True}, shownThenHidden)
        Finally
            browser.Close()
        End Try
    End Sub

    <Fact>
    Public Sub HistoryIsShownByDateTitleAndAddress()
        WriteSettings(PersonalFile, "<TenFootBrowser><urlHistory>" & _
                      "<site><url>http://b.example.com/</url><title>Alpha</title><lastVisited>2020-01-01T10:00:00</lastVisited></site>" & _
                      "<site><url>http://a.example.com/</url><title>Beta</title><lastVisited>2020-01-02T10:00:00</lastVisited></site>" & _
                      "<site><url>http://c.example.com/</url><title></title><lastVisited>2020-01-03T10:00:00</lastVisited></site>" & _
                      "</urlHistory></TenFootBrowser>")
        Dim browser As Main = OpenBrowser()
        Dim shown As New List(Of String())
        Try
            For Each choice As String In {"btnRed", "btnGreen", "btnYellow"}
                FromMenu(browser, Sub(menu)
                                      WithDialog(Of URLHistory)(Sub() menu.btnRed3.PerformClick(), Sub(history) CType(GetMember(history, choice), Button).PerformClick())
                                  End Sub)
                shown.Add(LinksShown())
            Next
            ' By date the latest visit first; by title the untitled page (shown by its address) first
            Assert.Equal({"http://c.example.com/", "http://a.example.com/", "http://b.example.com/"}, shown(0))
            Assert.Equal({"http://c.example.com/", "http://b.example.com/", "http://a.example.com/"}, shown(1))
            Assert.Equal({"http://a.example.com/", "http://b.example.com/", "http://c.example.com/"}, shown(2))
        Finally
            browser.Close()
        End Try
    End Sub

    <Fact>
    Public Sub FavouritesAreShownByTitleAndAddressAndThePageIsAdded()
        WriteSettings(PersonalFile, "<TenFootBrowser><favourites>" & _
                      "<site><url>http://b.example.com/</url><title>Alpha</title></site>" & _
                      "<site><url>http://a.example.com/</url><title>Beta</title></site>" & _
                      "</favourites></TenFootBrowser>")
        Dim browser As Main = OpenBrowser()
        Dim shown As New List(Of String())
        Try
            For Each choice As String In {"btnRed", "btnGreen"}
                FromMenu(browser, Sub(menu)
                                      WithDialog(Of Favourites)(Sub() menu.btnGreen3.PerformClick(), Sub(favourites) CType(GetMember(favourites, choice), Button).PerformClick())
                                  End Sub)
                shown.Add(LinksShown())
            Next
            Assert.Equal({"http://b.example.com/", "http://a.example.com/"}, shown(0))
            Assert.Equal({"http://a.example.com/", "http://b.example.com/"}, shown(1))

            Visit(browser, "second")
            FromMenu(browser, Sub(menu)
                                  WithDialog(Of Favourites)(Sub() menu.btnGreen3.PerformClick(), Sub(favourites) favourites.btnYellow.PerformClick())
                              End Sub)
            Assert.Equal("Page added to favourites", browser.labStatus.Text)
            Assert.Equal({"http://b.example.com/", "http://a.example.com/", site & "second"}, PersonalNodes("favourites/site/url"))
            Assert.Equal("Second page", PersonalNodes("favourites/site/title").Last)
        Finally
            browser.Close()
        End Try
    End Sub

    <Fact>
    Public Sub DataEnteredIsKeptWithThePageAndOfferedAgainFromItsHistory()
        Dim browser As Main = OpenBrowser()
        Dim fromHistory As String = ""
        Try
            Visit(browser, "form")
            WithDialog(Of DataEntry)(Sub() FromMenu(browser, Sub(menu) menu.btnYellow1.PerformClick()), Sub(entry)
                                                                                                            ' 2 twice gives b, the remote's yellow a new line (ending the key's cycle), 2 an a
                                                                                                            Press(entry, "DataEntry_KeyDown", Keys.D2)
                                                                                                            Press(entry, "DataEntry_KeyDown", Keys.D2)
                                                                                                            CallMember(entry, "MceRemote_ButtonPressed", "YellowButton")
                                                                                                            Press(entry, "DataEntry_KeyDown", Keys.D2)
                                                                                                            Press(entry, "DataEntry_KeyDown", Keys.Enter)
                                                                                                        End Sub)
            ' The page's field that has the focus takes the text
            Assert.Equal("b" & vbCrLf & "a", browser.browserMain.Document.ActiveElement.GetAttribute("value"))
            Assert.Equal({site & "form"}, PersonalNodes("dataHistory/data/url"))
            Assert.Equal({"b -c/r- a"}, PersonalNodes("dataHistory/data/text"))

            ' Taken from the history into the field of the page gone to again, it comes back with its
            ' line break; cancelling keeps nothing
            Visit(browser, "form")
            WithDialog(Of DataEntry)(Sub() FromMenu(browser, Sub(menu) menu.btnYellow1.PerformClick()), Sub(entry)
                                                                                                            WithDialog(Of UseDataHistory)(Sub() entry.btnBlue.PerformClick(), Sub(history) history.btnGreen.PerformClick())
                                                                                                            fromHistory = entry.txtDataEntry.Text
                                                                                                            entry.btnRed.PerformClick()
                                                                                                        End Sub)
            Assert.Equal("b" & vbCrLf & "a", fromHistory)
            Assert.Equal({"b -c/r- a"}, PersonalNodes("dataHistory/data/text"))
        Finally
            browser.Close()
        End Try
    End Sub

    <Fact>
    Public Sub PopupsFollowTheDefaultUnlessTheSiteIsListedAndADeniedOneCanBeOpened()
        Dim browser As Main = OpenBrowser()
        Dim popup As New ComponentModel.CancelEventArgs
        Dim siteButtonShown As New List(Of Boolean)
        Try
            ' With no page there is no site to set; once a page is set, its site's button is offered
            FromMenu(browser, Sub(menu)
                                  WithDialog(Of ManagePopups)(Sub() menu.btnYellow3.PerformClick(), Sub(popups)
                                                                                                      siteButtonShown.Add(popups.btnYellow.Visible)
                                                                                                      popups.CurrentBrowserPage = site & "ads"
                                                                                                      popups.ShowPopupStatus()
                                                                                                      siteButtonShown.Add(popups.btnYellow.Visible)
                                                                                                      popups.btnRed.PerformClick()
                                                                                                  End Sub)
                              End Sub)
            Assert.Equal({False, True}, siteButtonShown)

            ' The page's focused link opens the popup (the engine runs no script, so the test raises it)
            Visit(browser, "ads")
            CallMember(browser, "browserMain_NewWindow", browser.browserMain, popup)
            Assert.True(popup.Cancel)
            Assert.Equal("Popup denied", browser.labStatus.Text)
            Assert.Equal(site & "popup", BrowserGlobals.lastDeniedPopup)

            FromMenu(browser, Sub(menu)
                                  WithDialog(Of ManagePopups)(Sub() menu.btnYellow3.PerformClick(), Sub(popups)
                                                                                                        ' Following the default, then denied, then allowed
                                                                                                        popups.btnYellow.PerformClick()
                                                                                                        popups.btnYellow.PerformClick()
                                                                                                        popups.btnBlue.PerformClick()
                                                                                                    End Sub)
                              End Sub)
            Assert.Equal(site & "popup", GetMember(browser, "currentPage"))
            Assert.Equal({"127.0.0.1"}, PersonalNodes("allowPopupSites/item"))
            popup = New ComponentModel.CancelEventArgs
            CallMember(browser, "browserMain_NewWindow", browser.browserMain, popup)
            Assert.False(popup.Cancel)
        Finally
            BrowserGlobals.lastDeniedPopup = ""
            browser.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheRemoteMouseMovesThePointerAndClicksWhereItWasLeft()
        Dim browser As Main = OpenBrowser()
        Dim target As New Panel With {.Bounds = New Rectangle(200, 200, 300, 300)}
        Dim clicks As New List(Of String)
        AddHandler target.MouseDown, Sub(sender, e) clicks.Add(e.Button.ToString & " " & target.PointToScreen(e.Location).ToString)
        browser.Controls.Add(target)
        target.BringToFront()
        Try
            Cursor.Position = New Point(300, 300)
            WithDialog(Of RemoteMouse)(Sub() FromMenu(browser, Sub(menu) menu.btnGreen1.PerformClick()), Sub(mouse)
                                                                                                             For Each key As Keys In {Keys.Right, Keys.Right, Keys.Down, Keys.Enter}
                                                                                                                 Press(mouse, "RemoteMouse_KeyDown", key)
                                                                                                             Next
                                                                                                         End Sub)
            Assert.True(PumpUntil(Function() clicks.Count = 1))
            ' The remote's ZoomIn right-clicks
            WithDialog(Of RemoteMouse)(Sub() FromMenu(browser, Sub(menu) menu.btnGreen1.PerformClick()), Sub(mouse) CallMember(mouse, "MceRemote_ButtonPressed", "ZoomIn"))
            Assert.True(PumpUntil(Function() clicks.Count = 2))
            Assert.Equal({"Left {X=310,Y=305}", "Right {X=310,Y=305}"}, clicks)
        Finally
            browser.Close()
        End Try
    End Sub

    <Fact>
    Public Sub HighlightCursorFlashesTheArrowsAroundThePointerAndGoes()
        Dim browser As Main = OpenBrowser()
        Dim centre As Point
        Try
            Cursor.Position = New Point(400, 300)
            WithDialog(Of CursorArrows)(Sub() FromMenu(browser, Sub(menu) menu.btnGreen4.PerformClick()), Sub(arrows) centre = New Point(arrows.Left + arrows.Width \ 2, arrows.Top + arrows.Height \ 2))
            Assert.Equal(New Point(400, 300), centre)
            Assert.Empty(Application.OpenForms.OfType(Of CursorArrows))
        Finally
            browser.Close()
        End Try
    End Sub

End Class
