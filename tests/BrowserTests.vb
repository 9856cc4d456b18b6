Imports System.Reflection
Imports System.Xml
Imports Xunit
Imports TenFootBrowser

' The browser (008), through its own Main window: its keys pressed, the Menu's buttons clicked and
' each dialog the Menu opens driven while it is showing. Mono's browser control has no engine here,
' so a page "loading" is the browser's DocumentCompleted event handed to Main's handler.
Public Class BrowserTests
    Implements IDisposable

    Private Const SettingsFile As String = "TenFootBrowserSettings.xml"
    Private Const PersonalFile As String = "Personal.TenFootBrowserSettings.xml"
    Private Const Settings As String = "<settings><keyCycleInterval>60000</keyCycleInterval><timeToShowStatus>100</timeToShowStatus>" & _
        "<keysAddress><registerCount>2</registerCount><key1Reg1>.</key1Reg1><key2Reg1>abc</key2Reg1><key3Reg1>def</key3Reg1>" & _
        "<key1Reg2>/</key1Reg2><key2Reg2>ABC</key2Reg2></keysAddress><mainHelp>How the browser works</mainHelp></settings>"

    ' An exception thrown by a step taken on a dialog, thrown again once the dialog has closed
    Private stepError As Exception

    Public Sub New()
        WriteSettings(SettingsFile, Settings)
        DeleteSettings(PersonalFile)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DeleteSettings(SettingsFile, PersonalFile)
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

    ' When the next form of that type shows, takes the step on it from a timer (the modal loop
    ' showing it is then running). A failing step closes the form and its error is kept.
    Private Sub OnOpen(Of T As Form)(ByVal stepToTake As Action(Of T))
        Dim known As New List(Of T)(Application.OpenForms.OfType(Of T))
        Dim giveUp As Date = Now.AddSeconds(10)
        Dim watcher As New Timer With {.Interval = 50}
        AddHandler watcher.Tick, Sub()
                                     Dim opened As T = Application.OpenForms.OfType(Of T).FirstOrDefault(Function(f) f.Visible AndAlso Not known.Contains(f))
                                     If opened Is Nothing AndAlso Now < giveUp Then Exit Sub
                                     watcher.Dispose()
                                     If opened Is Nothing Then Exit Sub
                                     Try
                                         stepToTake(opened)
                                     Catch ex As Exception
                                         If stepError Is Nothing Then stepError = ex
                                         opened.Close()
                                     End Try
                                 End Sub
        watcher.Start()
    End Sub

    ' Runs the action, which opens dialogs; any left open after 20 seconds are closed. Fails with
    ' any step's error.
    Private Sub Drive(ByVal action As Action)
        Dim giveUp As Date = Now.AddSeconds(20)
        Dim watchdog As New Timer With {.Interval = 500}
        AddHandler watchdog.Tick, Sub()
                                      If Now < giveUp Then Exit Sub
                                      If stepError Is Nothing Then stepError = New TimeoutException("A dialog was left open")
                                      For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).Reverse.ToList
                                          f.Close()
                                      Next
                                  End Sub
        watchdog.Start()
        Try
            action()
        Finally
            watchdog.Dispose()
        End Try
        If stepError IsNot Nothing Then Throw New Exception("A dialog step failed", stepError)
    End Sub

    ' Opens the Menu with the Menu key and takes the step on it
    Private Sub FromMenu(ByVal browser As Main, ByVal stepToTake As Action(Of TenFootBrowser.Menu))
        OnOpen(stepToTake)
        Drive(Sub() Press(browser, "Main_KeyDown", Keys.Shift Or Keys.F6))
    End Sub

    Private Function PersonalNodes(ByVal path As String) As String()
        Dim document As New XmlDocument
        document.Load(System.IO.Path.Combine(ProgramFolder, PersonalFile))
        Return document.DocumentElement.SelectNodes(path).Cast(Of XmlNode).Select(Function(n) n.InnerText).ToArray
    End Function

    <Fact>
    Public Sub TheBrowserOpensOverTheWorkingAreaWithTheUsersPopupRules()
        WriteSettings(PersonalFile, "<TenFootBrowser><defaultNewWindowAction>allow</defaultNewWindowAction>" & _
                      "<allowPopupSites><item>a.example.com</item></allowPopupSites></TenFootBrowser>")
        Dim browser As Main = OpenBrowser()
        Try
            Assert.Equal(Screen.GetWorkingArea(browser), browser.Bounds)
            Assert.False(BrowserGlobals.defaultNewWindowDenyAction)
            Assert.Equal({"a.example.com"}, BrowserGlobals.allowPopupSites)
            Assert.Null(BrowserGlobals.denyPopupSites)
        Finally
            browser.Close()
        End Try
    End Sub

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
            Assert.False(browser.labStatus.Visible)
            Assert.True(browser.Visible)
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
                                  OnOpen(Of NewAddress)(Sub(entry)
                                                            ' 2 twice gives b, 1 a dot, then the second register's capitals: 2 three times gives C
                                                            For Each key As Keys In {Keys.D2, Keys.D2, Keys.D1, Keys.PageDown, Keys.D2, Keys.D2, Keys.D2}
                                                                Press(entry, "NewAddress_KeyDown", key)
                                                            Next
                                                            typed = entry.txtDataEntry.Text
                                                            Press(entry, "NewAddress_KeyDown", Keys.Enter)
                                                        End Sub)
                                  menu.btnBlue1.PerformClick()
                              End Sub)
            Assert.Equal("b.C", typed)
            Assert.Equal("b.C", GetMember(browser, "lastAddress"))

            ' The remote's Menu button opens the menu too; with an empty box green first fills in the previous address
            OnOpen(Of TenFootBrowser.Menu)(Sub(menu)
                                               OnOpen(Of NewAddress)(Sub(entry)
                                                                         Assert.Equal("Get previous address", entry.btnGreen.Text)
                                                                         Press(entry, "NewAddress_KeyDown", Keys.Enter)
                                                                         typed = entry.txtDataEntry.Text
                                                                         entry.btnRed.PerformClick()
                                                                     End Sub)
                                               menu.btnBlue1.PerformClick()
                                           End Sub)
            Drive(Sub() CallMember(browser, "MceRemote_ButtonPressed", "Menu"))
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
        Try
            FromMenu(browser, Sub(menu)
                                  OnOpen(Of NewAddress)(Sub(entry)
                                                            Press(entry, "NewAddress_KeyDown", Keys.D2)
                                                            Press(entry, "NewAddress_KeyDown", Keys.D2)
                                                            Press(entry, "NewAddress_KeyDown", Keys.Shift Or Keys.F4)
                                                        End Sub)
                                  menu.btnBlue1.PerformClick()
                              End Sub)
            Assert.Equal({"b"}, PersonalNodes("fragments/item"))
            Assert.Equal("", GetMember(browser, "lastAddress"))

            FromMenu(browser, Sub(menu)
                                  OnOpen(Of NewAddress)(Sub(entry)
                                                            Press(entry, "NewAddress_KeyDown", Keys.D3)
                                                            OnOpen(Of UseFragment)(Sub(fragments) fragments.btnGreen.PerformClick())
                                                            Press(entry, "NewAddress_KeyDown", Keys.Shift Or Keys.F5)
                                                            typed = entry.txtDataEntry.Text
                                                            ' Yellow asks, and a second press deletes
                                                            OnOpen(Of UseFragment)(Sub(fragments)
                                                                                       fragments.btnYellow.PerformClick()
                                                                                       fragments.btnYellow.PerformClick()
                                                                                       listed.AddRange(fragments.listFragments.Items.Cast(Of String))
                                                                                       fragments.btnRed.PerformClick()
                                                                                   End Sub)
                                                            Press(entry, "NewAddress_KeyDown", Keys.Shift Or Keys.F5)
                                                            entry.btnRed.PerformClick()
                                                        End Sub)
                                  menu.btnBlue1.PerformClick()
                              End Sub)
            Assert.Equal("db", typed)
            Assert.Equal({"No fragments available"}, listed)
            Assert.Empty(PersonalNodes("fragments/item"))
            Assert.Equal("", GetMember(browser, "lastAddress"))
        Finally
            browser.Close()
        End Try
    End Sub

    <Fact>
    Public Sub MakeThisPageYourHomeKeepsThePageShowingAsTheHomePage()
        Dim browser As Main = OpenBrowser()
        Try
            CallMember(browser, "browserMain_DocumentCompleted", browser.browserMain, New WebBrowserDocumentCompletedEventArgs(New Uri("http://www.example.com/home")))
            FromMenu(browser, Sub(menu) menu.btnBlue3.PerformClick())
            Assert.Equal({"http://www.example.com/home"}, PersonalNodes("homePage/site/url"))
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
            OnOpen(Of TenFootBrowser.Help)(Sub(help)
                                shown = help.txtHelp.Text
                                help.Close()
                            End Sub)
            Drive(Sub() Press(browser, "Main_KeyDown", Keys.F1))
            Assert.Equal("How the browser works", shown)
        Finally
            browser.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TrimmingHistoryShowsItsMessageOnlyForAWhile()
        Dim browser As Main = OpenBrowser()
        Dim shownThenHidden As New List(Of Boolean)
        Try
            FromMenu(browser, Sub(menu)
                                  OnOpen(Of URLHistory)(Sub(history)
                                                            OnOpen(Of TrimURLHistory)(Sub(trim)
                                                                                          trim.btnYellow.PerformClick()
                                                                                          trim.btnYellow.PerformClick()
                                                                                          shownThenHidden.Add(trim.labStatus.Visible)
                                                                                          shownThenHidden.Add(PumpUntil(Function() Not trim.labStatus.Visible, 3000))
                                                                                          trim.btnRed.PerformClick()
                                                                                      End Sub)
                                                            history.btnBlue.PerformClick()
                                                            history.Close()
                                                        End Sub)
                                  menu.btnRed3.PerformClick()
                              End Sub)
            Assert.Equal({True, True}, shownThenHidden)
        Finally
            browser.Close()
        End Try
    End Sub

End Class
