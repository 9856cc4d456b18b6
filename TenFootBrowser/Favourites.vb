Public Class Favourites

    '
    ' Form for showing and managing favourites. 
    '

    ' Variables to manage duplicate key press preventions
    Private lastPreviewKeyReceived As Integer = -1
    Private checkForDuplicateKeys As Boolean = True
    ''' <summary>
    ''' The time in milliseconds that timerDuplicateKey waits before a repeat of the same key code
    ''' is accepted again.
    ''' </summary>
    Private timeIntervalToSuppressDuplicates As Integer = 10

    '
    ' My own properties...
    '

    Public ReadOnly Property ReturnValue() As String
        Get
            Return mReturnValue
        End Get
    End Property
    ''' <summary>
    ''' Stays empty unless the red, green or yellow button sets it, so closing by Escape, Back, Menu
    ''' or Stop returns "".
    ''' </summary>
    Private mReturnValue As String = ""


    Public Property CurrentBrowserPage() As String
        Get
            Return mCurrentBrowserPage
        End Get
        Set(ByVal value As String)
            mCurrentBrowserPage = value
        End Set
    End Property
    Private mCurrentBrowserPage As String = ""

    Public Property CurrentBrowserPageTitle() As String
        Get
            Return mCurrentBrowserPageTitle
        End Get
        Set(ByVal value As String)
            mCurrentBrowserPageTitle = value
        End Set
    End Property
    Private mCurrentBrowserPageTitle As String = ""




    Private Sub Favourites_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '
        ' Form load. 
        '

        Dim OriginalFont As Font = btnRed.Font
        Dim newFont As Font
        Dim heightScale As Double
        Dim workingArea As Rectangle
        Dim newScale As SizeF

        ' Set transparency key if necessary
        If tfbSettings.GetStringSetting("hideMenuBackground", "no").ToLower = "yes" Then
            ' With BackColor equal to TransparencyKey, the form background becomes see-through and
            ' only the buttons stay visible. None of the button colours is magenta, so they stay
            ' solid.
            Me.TransparencyKey = Color.Magenta
            Me.BackColor = Color.Magenta
        End If

        ' Make sure text is what we want it if not the default
        RegionaliseButton(btnRed, "favouritesRed")
        RegionaliseButton(btnGreen, "favouritesGreen")
        RegionaliseButton(btnYellow, "favouritesYellow")
        RegionaliseButton(btnBlue, "favouritesBlue")

        ' This is the working area, not the full screen bounds, so the scale and the centring
        ' leave room for the taskbar.
        workingArea = Screen.GetWorkingArea(Me)
        ' Base the scale on the working area for fullscreen apps - from help
        ' on GetWorkingArea.
        If (workingArea.Width / 640) > (Screen.GetWorkingArea(Me).Height / 480) Then
            newScale = New SizeF(Screen.GetWorkingArea(Me).Height / 480, Screen.GetWorkingArea(Me).Height / 480)
            Me.Scale(newScale)
            heightScale = Me.Height / 120
        Else
            ' Scale on width as better fits the screen
            newScale = New SizeF(Screen.GetWorkingArea(Me).Width / 640, Screen.GetWorkingArea(Me).Width / 640)
            Me.Scale(newScale)
            ' This is a width ratio used as the font scale. With 1280x1024, 2 < 2.13, so the form
            ' becomes 1240x240 and the font becomes CInt(15.75 * 2) = 32 pt, after banker's
            ' rounding of 31.5.
            heightScale = Me.Width / 620
        End If

        Me.Left = (Screen.GetWorkingArea(Me).Width - Me.Width) / 2
        Me.Top = (Screen.GetWorkingArea(Me).Height - Me.Height) / 2


        ' Now resize the font - set according to the screen height
        newFont = New Font(OriginalFont.FontFamily, CInt(OriginalFont.SizeInPoints * heightScale), OriginalFont.Style)
        ' The font size comes from heightScale, e.g. 15.75 pt * 2.25 gives CInt(35.44) = 35 pt.
        ' All four buttons share this one Font instance.
        btnRed.Font = newFont
        btnGreen.Font = newFont
        btnYellow.Font = newFont
        btnBlue.Font = newFont

        ' Disable the add current page button if there is no current page. If this happens generally it
        ' is because the user has hit F2 first.
        If mCurrentBrowserPage.Trim = "" Then btnYellow.Enabled = False

        ' Must set focus to the form for keys to pass through correctly.
        Me.Focus()

        ' Initialise the remote control if available - want all remote keys
        MceRemote.Initialize(Me.Handle, 0)

    End Sub

    Private Sub Favourites_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles btnRed.KeyDown, btnYellow.KeyDown, btnGreen.KeyDown, btnBlue.KeyDown, MyBase.KeyDown

        Dim keyName, actionToTake As String

        ' Ignore if only pressing a modifier key as nothing more will happen and
        ' will get all the page navigation.
        If e.KeyCode = Keys.ShiftKey Then Exit Sub
        ' Keys.Menu is the Alt key.
        If e.KeyCode = Keys.Menu Then Exit Sub
        If e.KeyCode = Keys.ControlKey Then Exit Sub

        keyName = e.KeyCode.ToString
        Select Case keyName
            ' These renames turn KeyCode names into the names used in the actionToTake settings
            ' lookup.
            Case "Back"
                keyName = "Backspace"
            Case "D8"
                ' shift + 8 gives a star character
                If e.Shift Then keyName = "Star"
            Case "D3"
                ' shift + 3 gives hash character
                If e.Shift Then keyName = "Hash"
        End Select

        actionToTake = tfbSettings.LookupValue("actionToTake", keyName)
        If actionToTake <> "" Then
            ' A "Send" prefix passes the rest of the action to SendKeys, so "Send{TAB}" sends
            ' "{TAB}". Length > 4 keeps a bare "Send" out of this branch. Any other action goes
            ' through the remote's action names.
            If actionToTake.StartsWith("Send") AndAlso actionToTake.Length > 4 Then
                My.Computer.Keyboard.SendKeys(actionToTake.Substring(4))
            Else
                MceRemote_ButtonPressed(actionToTake)
            End If
            e.SuppressKeyPress = True
            Exit Sub
        End If

        ' Test if we are checking for duplicate key presses - Windows likes to send more than one message to 
        ' say a key has been pressed.
        If checkForDuplicateKeys Then
            ' Only keys with no configured action reach this check. Mapped keys return above, so
            ' they are never suppressed and never recorded.
            If e.KeyCode = lastPreviewKeyReceived Then
                ' Key has already been processed - ignore it
                Exit Sub
            End If
        End If

        If e.KeyCode = Keys.Escape Then Me.Close()
        If e.KeyCode = Keys.F1 Then
            ShowHelp("favouritesHelp")
            ' Initialise the remote control if available - want all remote keys
            MceRemote.Initialize(Me.Handle, 0)
            e.SuppressKeyPress = True
        End If
        ' Shift+F2..F5 click the four buttons in colour order, and Shift+F6 closes. Plain Escape
        ' also closes.
        If e.Shift Then
            ' Want these keys vice versa for back/forward
            Select Case e.KeyCode
                Case Keys.F2
                    btnRed.PerformClick()
                    e.SuppressKeyPress = True
                Case Keys.F3
                    btnGreen.PerformClick()
                    e.SuppressKeyPress = True
                Case Keys.F4
                    btnYellow.PerformClick()
                    e.SuppressKeyPress = True
                Case Keys.F5
                    btnBlue.PerformClick()
                    e.SuppressKeyPress = True
                Case Keys.F6
                    Me.Close()
            End Select
        End If

        ' Save last key pressed in case also see KeyDown event, so can suppress duplicates
        lastPreviewKeyReceived = e.KeyValue

        ' Start the timer going so as to suppress duplicate key presses that happen close together
        timerDuplicateKey.Interval = timeIntervalToSuppressDuplicates
        ' The Tick handler clears the last key and stops the timer, so this check lasts one
        ' interval per press.
        timerDuplicateKey.Enabled = True


    End Sub


    Protected Overrides Sub WndProc(ByRef msg As Message)

        ' Let the MCE remote process any keys it needs to
        If MceRemote.WndProcHandler(msg.Msg, msg.LParam, tfbSettings, "") = False Then MyBase.WndProc(msg)

    End Sub

    ''' <summary>
    ''' Also called from the keyboard path with a looked-up action. Actions not listed here are
    ''' ignored.
    ''' </summary>
    Private Sub MceRemote_ButtonPressed(ByVal actionToTake As String) Handles MceRemote.ButtonPressed

        ' User has pressed a button on the remote
        Select Case actionToTake

            Case "Help"
                ShowHelp("favouritesHelp")
                ' Initialise the remote control if available - want all remote keys
                MceRemote.Initialize(Me.Handle, 0)

            Case "PageUp", "PageDown"
                ' Ignore

            Case "Back"
                Me.Close()

            Case "RedButton"
                Me.btnRed.PerformClick()
            Case "GreenButton"
                Me.btnGreen.PerformClick()
            Case "YellowButton"
                Me.btnYellow.PerformClick()
            Case "BlueButton"
                Me.btnBlue.PerformClick()

            Case "Menu"
                Me.Close()

            Case "ZoomOut", "ZoomIn"
                ' Ignore

            Case "Tab"
                My.Computer.Keyboard.SendKeys("{TAB}")
            Case "BackTab"
                My.Computer.Keyboard.SendKeys("+{TAB}")

            Case "Stop"
                Me.Close()

        End Select


    End Sub

    Private Sub btnRed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRed.Click

        ' Go to the main menu and show the favourites by title
        mReturnValue = "FavouritesByTitle"
        Me.Close()

    End Sub

    ''' <summary>
    ''' Focus is shown by swapping foreground and background, and LostFocus restores the colours.
    ''' Yellow keeps black text in both states.
    ''' </summary>
    Private Sub btnRed_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.GotFocus

        btnRed.ForeColor = Color.Red
        btnRed.BackColor = Color.White

    End Sub

    Private Sub btnRed_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.LostFocus

        btnRed.ForeColor = Color.White
        btnRed.BackColor = Color.Red

    End Sub

    Private Sub btnGreen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGreen.Click

        ' go to the main menu and show the favourites by URL
        mReturnValue = "FavouritesByURL"
        Me.Close()

    End Sub

    Private Sub btnGreen_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGreen.GotFocus

        btnGreen.ForeColor = Color.Green
        btnGreen.BackColor = Color.White

    End Sub

    Private Sub btnGreen_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGreen.LostFocus

        btnGreen.ForeColor = Color.White
        btnGreen.BackColor = Color.Green

    End Sub

    Private Sub btnYellow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnYellow.Click

        '
        ' Yellow will add the currently displayed page to the favourites
        ' at the bottom of the list
        '

        Dim URLList() As TenFootClasses.URLListEntry
        ' Check that the current page isn't already in the favourites - 
        ' if it is, we don't want to add a duplicate. If it is in the list,
        ' check to see where it is in the off-chance it is already in the
        ' list - don't want to mess with that list if that is the case.

        ' Need to get the user favourites rather than the system default set
        tfbSettings.Undefault("favourites")
        URLList = tfbSettings.GetUserURLList("favourites")
        ' With no user list at all, the page is added without any duplicate check.
        If URLList Is Nothing = False Then
            Dim entry As TenFootClasses.URLListEntry
            For Each entry In URLList
                ' The match ignores case but is otherwise exact, so any difference in trailing
                ' slash or spaces adds a second entry.
                If entry.URL.ToLower = mCurrentBrowserPage.ToLower Then
                    ' The URL is already there, no need to add it any more.
                    ' Tell the calling program that it was added
                    mReturnValue = "FavouriteAdded"
                    Me.Close()
                    Exit Sub
                End If
            Next
        End If

        ' OK, add this page to the favourites
        Dim newValue As Xml.XmlNode
        Dim newURL As Xml.XmlNode
        Dim newTitle As Xml.XmlNode
        Dim document As Xml.XmlDocument

        ' Need to add to user favourites rather than system favourites.
        document = tfbSettings.UserDocument
        newValue = document.CreateElement("site")
        newURL = document.CreateElement("url")
        newURL.InnerText = mCurrentBrowserPage
        newTitle = document.CreateElement("title")
        newTitle.InnerText = mCurrentBrowserPageTitle

        ' Need to add the child nodes to document before adding to document and 
        ' saving (otherwise odd things can happen)
        With document.DocumentElement
            ' The settings document must already hold a "favourites" element under its root, or
            ' SelectSingleNode returns Nothing and this line throws. The site node is attached
            ' before its url and title children.
            .SelectSingleNode("favourites").AppendChild(newValue)
        End With
        newValue.AppendChild(newURL)
        newValue.AppendChild(newTitle)

        document = Nothing

        ' Needed to save user settings menu here because
        ' for some odd reason, doing this at startup caused
        ' the screen resolution to go back to 96 dpi.
        tfbSettings.SaveUserSettings()

        ' Tell the calling program that it was added
        mReturnValue = "FavouriteAdded"
        Me.Close()

    End Sub

    Private Sub btnYellow_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYellow.GotFocus

        btnYellow.ForeColor = Color.Black
        btnYellow.BackColor = Color.White

    End Sub

    Private Sub btnYellow_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYellow.LostFocus

        btnYellow.ForeColor = Color.Black
        btnYellow.BackColor = Color.Yellow

    End Sub

    Private Sub btnBlue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBlue.Click

        ' Blue will trim favourites that no longer exist or are invalid (if running in
        ' offline mode, only pages already in the favourites will exist if internet is 
        ' not running and so the list should be trimmed of those that can't be accessed.
        ' But leave the options open so can reinstate this file using a file manager,
        ' else can just delete the offline settings and start again.

        Dim trimmer As New TrimFavourites
        With trimmer
            .ShowDialog()
            .Dispose()
        End With
        ' Initialize is called again once the modal trim dialog has closed.
        MceRemote.Initialize(Me.Handle, 0)
        trimmer = Nothing


    End Sub

    Private Sub btnBlue_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBlue.GotFocus

        btnBlue.ForeColor = Color.Blue
        btnBlue.BackColor = Color.White

    End Sub

    Private Sub btnBlue_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBlue.LostFocus

        btnBlue.ForeColor = Color.White
        btnBlue.BackColor = Color.Blue

    End Sub

    Private Sub timerDuplicateKey_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerDuplicateKey.Tick

        ' Reset lastPreviewKeyReceived so that the next key press is accepted.
        ' The timer interval is small enough to prevent most duplicates yet large
        ' enough to enable most repeated key presses to be received.
        ' The timer is only enabled inside the keydown event.

        lastPreviewKeyReceived = -1
        timerDuplicateKey.Enabled = False

    End Sub

End Class
