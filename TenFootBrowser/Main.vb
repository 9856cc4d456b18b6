Imports System.IO
Imports System.Xml
Imports TenFootClasses

''' <summary>
''' The browser window: a web browser control covering the screen, with a status line. Every
''' other window of the browser is opened from here, mostly through the Menu, whose result is
''' acted on in TakeMenuAction.
''' </summary>
Public Class Main
    ' Presses and releases mouse buttons where the pointer is; the flags are the MOUSEEVENTF values
    Private Declare Sub mouse_event Lib "user32" (ByVal dwFlags As Integer, ByVal dx As Integer, ByVal dy As Integer, ByVal dwData As Integer, ByVal dwExtraInfo As IntPtr)

    Private initialStatusLabelFont As Font
    Private statusMargin As Integer
    Private timeToShow As Integer
    ''' <summary>
    ''' The design is 640x480; fonts grow by the smaller of the width and height ratios to it.
    ''' </summary>
    Private fontRatio As Double = 1
    ''' <summary>
    ''' The last address typed in the Menu's address dialog, offered there again as the previous
    ''' address.
    ''' </summary>
    Private lastAddress As String = ""
    ''' <summary>
    ''' The page showing and its title, as the browser last reported them.
    ''' </summary>
    Private currentPage As String = ""
    Private currentPageTitle As String = ""
    ''' <summary>
    ''' History and favourites are shown as a page of links written to this file.
    ''' </summary>
    Private linksPage As String = Path.Combine(Path.GetTempPath, "TenFootBrowserLinks.htm")

    Private Sub Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        tfbSettings = New ProgramSettings(Path.Combine(Application.StartupPath, "TenFootBrowserSettings.xml"), _
                                          Path.Combine(Application.StartupPath, "Personal.TenFootBrowserSettings.xml"), _
                                          Path.Combine(Application.StartupPath, "Regional.TenFootBrowserSettings.xml"), _
                                          "TenFootBrowser")
        LoadPopupSettings()

        timeToShow = tfbSettings.GetIntegerSetting("timeToShowStatus", 1500)
        statusMargin = tfbSettings.GetIntegerSetting("statusMessageMargin", 30)
        initialStatusLabelFont = labStatus.Font

        ' The browser covers the whole working area; only the status line's text is scaled.
        If CSng(Screen.GetWorkingArea(Me).Width / 640) > CSng(Screen.GetWorkingArea(Me).Height / 480) Then
            fontRatio = Screen.GetWorkingArea(Me).Height / 480
        Else
            fontRatio = Screen.GetWorkingArea(Me).Width / 640
        End If
        Me.Bounds = Screen.GetWorkingArea(Me)

        GoHome()
        Me.Focus()
        MceRemote.Initialize(Me.Handle, 0)
    End Sub

#Region "Keys and remote"

    ''' <summary>
    ''' Keys pressed in the page come through the browser's PreviewKeyDown; keys the page does
    ''' not take are left to it.
    ''' </summary>
    Private Sub browserMain_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles browserMain.PreviewKeyDown
        Main_KeyDown(sender, New KeyEventArgs(e.KeyData))
    End Sub

    Private Sub Main_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.ShiftKey Then Exit Sub
        If e.KeyCode = Keys.Menu Then Exit Sub
        If e.KeyCode = Keys.ControlKey Then Exit Sub

        Dim keyName As String = e.KeyCode.ToString
        If keyName = "Back" Then
            keyName = "Backspace"
        ElseIf keyName = "D8" AndAlso e.Shift Then
            keyName = "Star"
        ElseIf keyName = "D3" AndAlso e.Shift Then
            keyName = "Hash"
        End If
        ' A custom action from settings comes before the built-in keys
        Dim actionToTake As String = tfbSettings.LookupValue("actionToTake", keyName)
        If actionToTake <> "" Then
            If actionToTake.StartsWith("Send") AndAlso actionToTake.Length > 4 Then
                My.Computer.Keyboard.SendKeys(actionToTake.Substring(4))
            Else
                MceRemote_ButtonPressed(actionToTake)
            End If
            e.SuppressKeyPress = True
            Exit Sub
        End If

        If e.KeyCode = Keys.F1 Then
            ShowHelp("mainHelp")
            BackFromDialog()
            e.SuppressKeyPress = True
        ElseIf e.Shift AndAlso e.KeyCode = Keys.F6 Then
            ' Shift+F6 is the Menu key, as in the dialogs
            ShowMenu()
            e.SuppressKeyPress = True
        End If
    End Sub

    ' After a dialog the remote is registered to this window again, and the page has the keys back
    Private Sub BackFromDialog()
        MceRemote.Initialize(Me.Handle, 0)
        browserMain.Focus()
    End Sub

    Protected Overrides Sub WndProc(ByRef msg As System.Windows.Forms.Message)
        If MceRemote.WndProcHandler(msg.Msg, msg.LParam, tfbSettings, "") = False Then
            MyBase.WndProc(msg)
        End If
    End Sub

    Private Sub MceRemote_ButtonPressed(ByVal actionToTake As String) Handles MceRemote.ButtonPressed
        Select Case actionToTake
            Case "Help"
                ShowHelp("mainHelp")
                BackFromDialog()
            Case "Menu"
                ShowMenu()
            Case "Back"
                browserMain.GoBack()
            Case "Stop"
                browserMain.Stop()
            Case "PageUp"
                My.Computer.Keyboard.SendKeys("{PGUP}")
            Case "PageDown"
                My.Computer.Keyboard.SendKeys("{PGDN}")
            Case "Tab"
                My.Computer.Keyboard.SendKeys("{TAB}")
            Case "BackTab"
                My.Computer.Keyboard.SendKeys("+{TAB}")
        End Select
    End Sub

#End Region

#Region "The Menu and its results"

    Private Sub ShowMenu()
        Dim menuAction, menuAddress As String
        With New Menu
            .AddressValue = lastAddress
            .CurrentBrowserPage = currentPage
            .CurrentBrowserPageTitle = currentPageTitle
            .ShowDialog()
            menuAction = .ReturnValue
            menuAddress = .AddressValue
            .Dispose()
        End With
        BackFromDialog()
        TakeMenuAction(menuAction, menuAddress)
    End Sub

    Private Sub TakeMenuAction(ByVal menuAction As String, ByVal menuAddress As String)
        Select Case menuAction
            Case "Exit"
                Me.Close()
            Case "Stop"
                browserMain.Stop()
            Case "Back"
                browserMain.GoBack()
            Case "Refresh"
                browserMain.Refresh()
            Case "Home"
                GoHome()
            Case "NewAddress"
                ' The address dialog gives "" when cancelled and this marker when it saved a
                ' fragment instead of going anywhere.
                If menuAddress <> "" AndAlso menuAddress <> "+++Fragment Added+++" Then
                    lastAddress = menuAddress
                    browserMain.Navigate(menuAddress)
                End If
            Case "HomePageUpdated"
                ShowStatus(RegionaliseText("main1", "Home page updated"), False)
            Case "Minimise"
                Me.WindowState = FormWindowState.Minimized
            Case "Status"
                If currentPage = "" Then
                    ShowStatus(RegionaliseText("main2", "No page showing"), False)
                Else
                    ShowStatus(currentPageTitle & vbCrLf & currentPage, False)
                End If
            Case "RemoteMouse"
                UseRemoteMouse()
            Case "DataEntryRequest"
                EnterData()
            Case "Highlight"
                HighlightCursor()
            Case "HistoryByDate"
                ' The latest visit is last in the history
                Dim history As URLListEntry() = tfbSettings.GetUserURLList("urlHistory")
                If history IsNot Nothing Then Array.Reverse(history)
                ShowLinks(RegionaliseText("main3", "History by date"), history)
            Case "HistoryByTitle"
                ShowLinks(RegionaliseText("main4", "History by title"), SortedList("urlHistory", True))
            Case "HistoryByURL"
                ShowLinks(RegionaliseText("main5", "History by address"), SortedList("urlHistory", False))
            Case "FavouritesByTitle"
                ShowLinks(RegionaliseText("main6", "Favourites by title"), SortedList("favourites", True))
            Case "FavouritesByURL"
                ShowLinks(RegionaliseText("main7", "Favourites by address"), SortedList("favourites", False))
            Case "FavouriteAdded"
                ShowStatus(RegionaliseText("main8", "Page added to favourites"), False)
        End Select
    End Sub

    ' Goes to the user's home page, when there is one
    Private Sub GoHome()
        Dim homePage As URLListEntry() = tfbSettings.GetUserURLList("homePage")
        If homePage IsNot Nothing AndAlso homePage(0).URL <> "" Then
            browserMain.Navigate(homePage(0).URL)
        End If
    End Sub

#End Region

#Region "The page"

    ''' <summary>
    ''' Frames complete too; only the page itself counts.
    ''' </summary>
    Private Sub browserMain_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles browserMain.DocumentCompleted
        If browserMain.Url IsNot Nothing AndAlso e.Url <> browserMain.Url Then Exit Sub
        currentPage = e.Url.ToString
        ' Under Mono, DocumentTitle reads only a document already asked for
        currentPageTitle = browserMain.Document.Title
        ' Web pages go into the history (not the page of links, nor a blank page)
        If e.Url.Scheme = Uri.UriSchemeHttp OrElse e.Url.Scheme = Uri.UriSchemeHttps Then
            RecordVisit(currentPage, currentPageTitle)
        End If
    End Sub

    ''' <summary>
    ''' A site is kept once, with its latest visit, so the history runs from the oldest visit to
    ''' the latest. The date is written in the sortable ISO form, which Date.Parse reads back
    ''' whatever the culture.
    ''' </summary>
    Private Sub RecordVisit(ByVal url As String, ByVal title As String)
        tfbSettings.Undefault("urlHistory")
        Dim history As XmlNode = tfbSettings.UserDocument.DocumentElement.SelectSingleNode("urlHistory")
        For Each site As XmlNode In history.SelectNodes("site").Cast(Of XmlNode)().ToList()
            If site.SelectSingleNode("url") IsNot Nothing AndAlso site.SelectSingleNode("url").InnerText = url Then history.RemoveChild(site)
        Next
        Dim siteNode As XmlNode = tfbSettings.UserDocument.CreateElement("site")
        AddChild(siteNode, "url", url)
        AddChild(siteNode, "title", title)
        AddChild(siteNode, "lastVisited", Now.ToString("s"))
        history.AppendChild(siteNode)
        tfbSettings.SaveUserSettings()
    End Sub

    Private Sub AddChild(ByVal parent As XmlNode, ByVal name As String, ByVal text As String)
        Dim child As XmlNode = tfbSettings.UserDocument.CreateElement(name)
        child.InnerText = text
        parent.AppendChild(child)
    End Sub

    ' The user's URL list sorted by title or by address; Nothing when it is empty
    Private Function SortedList(ByVal listName As String, ByVal byTitle As Boolean) As URLListEntry()
        Dim sites As URLListEntry() = tfbSettings.GetUserURLList(listName)
        If sites IsNot Nothing Then URLSort(sites, byTitle)
        Return sites
    End Function

    ''' <summary>
    ''' Shows the sites as a page of links, large enough for the television, which Tab and Enter
    ''' (or the remote) follow.
    ''' </summary>
    Private Sub ShowLinks(ByVal heading As String, ByVal sites As URLListEntry())
        Dim page As New System.Text.StringBuilder
        page.AppendLine("<html><head><meta http-equiv=""Content-Type"" content=""text/html; charset=utf-8"">")
        page.AppendLine("<title>" & Net.WebUtility.HtmlEncode(heading) & "</title></head>")
        page.AppendLine("<body style=""background-color:black; color:white; font-size:200%"">")
        page.AppendLine("<h1>" & Net.WebUtility.HtmlEncode(heading) & "</h1>")
        If sites Is Nothing Then
            page.AppendLine("<p>" & Net.WebUtility.HtmlEncode(RegionaliseText("main9", "None yet")) & "</p>")
        Else
            For Each site As URLListEntry In sites
                page.AppendLine("<p><a style=""color:yellow"" href=""" & Net.WebUtility.HtmlEncode(site.URL) & """>" & _
                                Net.WebUtility.HtmlEncode(If(site.Title = "", site.URL, site.Title)) & "</a><br>" & _
                                Net.WebUtility.HtmlEncode(site.URL) & "</p>")
            Next
        End If
        page.AppendLine("</body></html>")
        File.WriteAllText(linksPage, page.ToString, System.Text.Encoding.UTF8)
        browserMain.Navigate(linksPage)
    End Sub

    ''' <summary>
    ''' A popup from a site in the deny list is denied, from one in the allow list allowed, and
    ''' otherwise the default action applies. A denied popup's address is kept for ManagePopups.
    ''' </summary>
    Private Sub browserMain_NewWindow(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles browserMain.NewWindow
        Dim site As String = ""
        Try
            site = New Uri(currentPage).Host
        Catch ex As UriFormatException
        End Try
        If InList(denyPopupSites, site) Then
            e.Cancel = True
        ElseIf InList(allowPopupSites, site) Then
            e.Cancel = False
        Else
            e.Cancel = defaultNewWindowDenyAction
        End If
        If e.Cancel Then
            ' The popup's address is that of the link that opened it, or else the one the browser shows
            lastDeniedPopup = ""
            If browserMain.Document IsNot Nothing AndAlso browserMain.Document.ActiveElement IsNot Nothing Then
                lastDeniedPopup = browserMain.Document.ActiveElement.GetAttribute("href")
            End If
            If lastDeniedPopup = "" Then lastDeniedPopup = browserMain.StatusText
            ShowStatus(RegionaliseText("main10", "Popup denied"), False)
        End If
    End Sub

#End Region

#Region "Dialogs for the page"

    ''' <summary>
    ''' The text goes into the page's field that has the focus, and is kept with the page in the
    ''' data entry history, line breaks stored as " -c/r- ".
    ''' </summary>
    Private Sub EnterData()
        Dim field As HtmlElement = Nothing
        Dim text As String
        If browserMain.Document IsNot Nothing Then field = browserMain.Document.ActiveElement
        With New DataEntry
            If field IsNot Nothing Then .InitialValue = field.GetAttribute("value")
            .CurrentBrowserPage = currentPage
            .ShowDialog()
            text = .ReturnedValue
            .Dispose()
        End With
        BackFromDialog()
        If text = "" OrElse text = "+++Cancelled+++" Then Exit Sub

        If field IsNot Nothing Then field.SetAttribute("value", text)
        tfbSettings.Undefault("dataHistory")
        Dim dataNode As XmlNode = tfbSettings.UserDocument.CreateElement("data")
        AddChild(dataNode, "url", currentPage)
        AddChild(dataNode, "text", text.Replace(vbCrLf, " -c/r- "))
        tfbSettings.UserDocument.DocumentElement.SelectSingleNode("dataHistory").AppendChild(dataNode)
        tfbSettings.SaveUserSettings()
    End Sub

    ''' <summary>
    ''' The arrows start centred on the pointer; the pointer goes to their centre when they close,
    ''' and clicks there if a click was chosen (ButtonClicked is the button's down flag, and its
    ''' up flag is twice that).
    ''' </summary>
    Private Sub UseRemoteMouse()
        Dim clicked As Integer
        Dim newPosition As Point
        With New RemoteMouse
            .NewMousePosition = New Point(Cursor.Position.X - .NewSize \ 2, Cursor.Position.Y - .NewSize \ 2)
            .ShowDialog()
            clicked = .ButtonClicked
            newPosition = New Point(.NewMousePosition.X + .NewSize \ 2, .NewMousePosition.Y + .NewSize \ 2)
            .Dispose()
        End With
        BackFromDialog()
        ' The arrows' window must be gone before the click
        Application.DoEvents()
        Cursor.Position = newPosition
        If clicked <> 0 Then mouse_event(clicked Or clicked * 2, 0, 0, 0, IntPtr.Zero)
    End Sub

    ' Flashes the arrows around the pointer
    Private Sub HighlightCursor()
        With New CursorArrows
            .LeftPosition = Cursor.Position.X - .Width \ 2
            .TopPosition = Cursor.Position.Y - .Height \ 2
            .ShowDialog()
            .Dispose()
        End With
        BackFromDialog()
    End Sub

#End Region

#Region "Status line"

    Public Sub ShowStatus(ByVal Message As String, ByVal KeepShowing As Boolean)
        labStatus.Hide()
        timerStatus.Enabled = False

        'Clear status
        If Message = "" Then
            Exit Sub
        End If

        labStatus.AutoSize = True
        labStatus.Text = Message
        labStatus.Font = New Font(initialStatusLabelFont.FontFamily, CSng(initialStatusLabelFont.Size * fontRatio), initialStatusLabelFont.Style)

        ' A message too wide for the window wraps within the margins; otherwise it sits at the
        ' top right.
        If labStatus.Width > (Me.Width - 2 * statusMargin) Then
            Dim height As Integer = labStatus.Height
            labStatus.AutoSize = False
            labStatus.Height = height
            labStatus.Width = Me.Width - 2 * statusMargin
            labStatus.Left = statusMargin
            labStatus.Top = statusMargin
        Else
            labStatus.Left = Me.Width - labStatus.Width - statusMargin
            labStatus.Top = statusMargin
        End If
        labStatus.Show()
        labStatus.BringToFront()
        If Not KeepShowing Then
            timerStatus.Interval = timeToShow
            timerStatus.Enabled = True
        End If
        Application.DoEvents()
    End Sub

    Private Sub timerStatus_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerStatus.Tick
        labStatus.Hide()
        timerStatus.Enabled = False
    End Sub

#End Region

End Class
