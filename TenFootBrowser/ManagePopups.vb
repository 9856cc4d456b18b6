''' <summary>
''' A popup-settings dialog for the page currently shown in the browser. It shows and changes three
''' things: the global allow/deny default for new windows, whether the current page's host is on the
''' deny list or the allow list, and the last popup that was denied. On Load it scales and centres
''' itself for TV viewing, registers with MceRemote and calls ShowPopupStatus. ShowPopupStatus
''' writes the status text, sets the button captions and picks the siteSpecificAction that the
''' yellow button later applies. Keyboard, custom key mappings and remote input all end up pressing
''' one of the four coloured buttons or closing the form. The caller sets CurrentBrowserPage before
''' the form loads and can read AllowedPopup after it closes.
''' </summary>
Public Class ManagePopups
    ''' <summary>
    ''' Action code chosen by ShowPopupStatus for the next yellow-button press: "A" puts the site on
    ''' the deny list, "B" moves it to the allow list, "C" removes it from both; btnYellow_Click
    ''' compares it upper-cased.
    ''' </summary>
    Private siteSpecificAction As String = "A" ' Default is "Follow default action"
    ''' <summary>
    ''' Host of CurrentBrowserPage; while it is empty the yellow button is hidden and no site list
    ''' is touched.
    ''' </summary>
    Private siteAddress As String = ""
    Private mCurrentBrowserPage As String = ""
    ''' <summary>
    ''' Stays empty unless the blue button is pressed, which copies lastDeniedPopup here just before
    ''' closing.
    ''' </summary>
    Private mAllowedPopup As String = ""

    ''' <summary>
    ''' Must be set before the form loads, because Load calls ShowPopupStatus, which parses this
    ''' value into a Uri to get the host.
    ''' </summary>
    Public Property CurrentBrowserPage() As String
        Get
            Return mCurrentBrowserPage
        End Get
        Set(ByVal value As String)
            mCurrentBrowserPage = value
        End Set
    End Property

    Public ReadOnly Property AllowedPopup() As String
        Get
            Return mAllowedPopup
        End Get
    End Property

    ''' <summary>
    ''' Sizes the dialog to the screen, sets opacity and fonts, then hooks up the remote and fills
    ''' in the status; scaleFactor from this step also drives the label limits and font sizes.
    ''' </summary>
    Private Sub ManagePopups_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim scaleSize As SizeF
        Const DefaultWidth As Double = 620
        Const DefaultHeight As Double = 400
        Dim scaleFactor As Double
        Dim FromFont As Font = labPopupStatus.Font
        Dim newFont As Font
        Dim baseFont As Font = btnRed.Font
        Dim designedMaximumSize As Size = labPopupStatus.MaximumSize

        RegionaliseButton(btnRed, "managePopupsRed")

        ' Scale the window for TV viewing
        If CType(Screen.GetWorkingArea(Me).Width / 640, Single) > CType(Screen.GetWorkingArea(Me).Height / 480, Single) Then
            scaleSize = New SizeF(CType(Screen.GetWorkingArea(Me).Height / 480, Single), CType(Screen.GetWorkingArea(Me).Height / 480, Single))
            Me.Scale(scaleSize)
            scaleFactor = Me.Height / DefaultHeight
        Else
            scaleSize = New SizeF(CType(Screen.GetWorkingArea(Me).Width / 640, Single), CType(Screen.GetWorkingArea(Me).Width / 640, Single))
            Me.Scale(scaleSize)
            scaleFactor = Me.Width / DefaultWidth
        End If

        ' Windows' Scale grows the label's maximum size with the form; Mono's leaves it as designed
        labPopupStatus.MaximumSize = New Size(CInt(designedMaximumSize.Width * scaleFactor), CInt(designedMaximumSize.Height * scaleFactor))
        Me.Left = CInt((Screen.GetWorkingArea(Me).Width - Me.Width) / 2)
        Me.Top = CInt((Screen.GetWorkingArea(Me).Height - Me.Height) / 2)

        ' The setting is a percentage, so the default of 80 gives an opacity of 0.8.
        Me.Opacity = tfbSettings.GetIntegerSetting("managePopupsPageOpacity", 80) / 100

        ' Scale the fonts
        newFont = New Font(FromFont.FontFamily, CInt(FromFont.SizeInPoints * scaleFactor), FromFont.Style)
        labPopupStatus.Font = newFont

        ' One scaled Font object is shared by all four coloured buttons.
        newFont = New Font(baseFont.FontFamily, CInt(baseFont.SizeInPoints * scaleFactor), baseFont.Style)
        btnRed.Font = newFont
        btnGreen.Font = newFont
        btnYellow.Font = newFont
        btnBlue.Font = newFont

        Me.Focus()

        ' Registers this window's handle for remote messages; help dialogs are followed by the
        ' same call so the remote keeps working after them.
        MceRemote.Initialize(Me.Handle, 0)

        ShowPopupStatus()
    End Sub

    ''' <summary>
    ''' Handles keys for the form and every button. A mapping stored under "actionToTake" for the
    ''' key name wins over the built-in keys below.
    ''' </summary>
    Private Sub ManagePopups_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown, btnRed.KeyDown, btnGreen.KeyDown, btnYellow.KeyDown, btnBlue.KeyDown
        Dim customMapping As String
        Dim keyName As String

        If e.KeyCode = Keys.ShiftKey Then Return
        If e.KeyCode = Keys.Menu Then Return ' Ignore ALT key presses
        If e.KeyCode = Keys.ControlKey Then Return ' Ignore CTL key presses
        keyName = e.KeyCode.ToString

        ' Renames keys to match the names used in the mapping table, with Shift+8 and Shift+3
        ' looked up as Star and Hash.
        If keyName = "Back" Then
            keyName = "Backspace"
        ElseIf keyName = "D8" AndAlso e.Shift = True Then
            keyName = "Star"
        ElseIf keyName = "D3" AndAlso e.Shift = True Then
            keyName = "Hash"
        End If

        customMapping = tfbSettings.LookupValue("actionToTake", keyName)
        If Not customMapping = "" Then
            ' A mapping such as "Send{TAB}" is typed as keystrokes without the "Send" prefix; the
            ' length check makes sure something follows the prefix, otherwise the text is handled
            ' as a remote action name.
            If customMapping.StartsWith("Send") AndAlso customMapping.Length > 4 Then
                My.Computer.Keyboard.SendKeys(customMapping.Substring(4))
            Else
                MceRemote_ButtonPressed(customMapping)
            End If
            e.SuppressKeyPress = True
            Return
        End If

        ' Built-in keys: Enter toggles the default action through the green button, F1 shows help
        ' and Escape closes the dialog.
        If e.KeyCode = Keys.Return Then
            btnGreen.PerformClick()
        ElseIf e.KeyCode = Keys.F1 Then
            ShowHelp("managePopupsHelp")
            MceRemote.Initialize(Me.Handle, 0)
            e.SuppressKeyPress = True
        ElseIf e.KeyCode = Keys.Escape Then
            Me.Close()
        ElseIf e.Shift = True Then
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
                    ' Quit
                    Me.Close()
                    e.SuppressKeyPress = True
                Case Keys.F9
                    ' Menu
                    Me.Close()
                    e.SuppressKeyPress = True
                Case Keys.F11
                    My.Computer.Keyboard.SendKeys("+{TAB}")
                    e.SuppressKeyPress = True
            End Select
        End If
    End Sub

    Protected Overrides Sub WndProc(ByRef msg As System.Windows.Forms.Message)
        ' A message is passed to the base WndProc only when MceRemote reports that it did not
        ' handle it.
        If Not MceRemote.WndProcHandler(msg.Msg, msg.LParam, tfbSettings, "") Then
            MyBase.WndProc(msg)
        End If
    End Sub

    ' Handle all button presses here
    Private Sub MceRemote_ButtonPressed(ByVal actionToTake As String) Handles MceRemote.ButtonPressed
        ' Action names not listed here are ignored.
        Select Case actionToTake
            Case "Help"
                ShowHelp("managePopupsHelp")
                MceRemote.Initialize(Me.Handle, 0)
            Case "Back"
                Me.Close()
            Case "RedButton"
                btnRed.PerformClick()
            Case "GreenButton"
                btnGreen.PerformClick()
            Case "YellowButton"
                btnYellow.PerformClick()
            Case "BlueButton"
                btnBlue.PerformClick()
            Case "Menu"
                ' Hide manage popup dialog
                Me.Close()
            Case "ZoomOut", "ZoomIn"
                ' These buttons do nothing in this dialog - prevents form from being re-sized
            Case "Tab"
                My.Computer.Keyboard.SendKeys("{TAB}")
            Case "BackTab"
                My.Computer.Keyboard.SendKeys("+{TAB}")
            Case "Stop"
                ' Close the current dialog box
                Me.Close()
        End Select
    End Sub

    Private Sub btnRed_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.Click
        ' Exit
        Me.Close()
    End Sub

    ''' <summary>
    ''' A focused button swaps to a white background with coloured text, and its LostFocus handler
    ''' puts the original colours back, so the selection shows on a TV screen.
    ''' </summary>
    Private Sub btnRed_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.GotFocus
        btnRed.ForeColor = Color.Red
        btnRed.BackColor = Color.White
    End Sub

    Private Sub btnRed_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.LostFocus
        btnRed.ForeColor = Color.White
        btnRed.BackColor = Color.Red
    End Sub

    ''' <summary>
    ''' Toggles the global default, saves it at once and refreshes the status and the green button's
    ''' caption.
    ''' </summary>
    Private Sub btnGreen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGreen.Click
        If defaultNewWindowDenyAction = True Then
            defaultNewWindowDenyAction = False
            tfbSettings.SetUserSetting("defaultNewWindowAction", "allow")
        Else
            defaultNewWindowDenyAction = True
            tfbSettings.SetUserSetting("defaultNewWindowAction", "deny")
        End If
        tfbSettings.SaveUserSettings()

        ShowPopupStatus()
    End Sub

    Private Sub btnGreen_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGreen.GotFocus
        btnGreen.ForeColor = Color.Green
        btnGreen.BackColor = Color.White
    End Sub

    Private Sub btnGreen_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGreen.LostFocus
        btnGreen.ForeColor = Color.White
        btnGreen.BackColor = Color.Green
    End Sub

    Private Sub btnYellow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYellow.Click
        ' The key and remote handlers call PerformClick without checking visibility, so this guard
        ' stops site-list changes when there is no current site.
        If btnYellow.Visible = False Then
            Return
        End If

        ' Repeated presses cycle the site: following the default, then denied, then allowed, then
        ' back to following the default, because ShowPopupStatus picks the next code from the
        ' lists each time.
        Select Case siteSpecificAction.ToUpper
            Case "A"
                tfbSettings.AddToUserList("denyPopupSites", siteAddress)
                tfbSettings.DeleteFromUserList("allowPopupSites", siteAddress)
            Case "B"
                tfbSettings.AddToUserList("allowPopupSites", siteAddress)
                tfbSettings.DeleteFromUserList("denyPopupSites", siteAddress)
            Case "C"
                tfbSettings.DeleteFromUserList("allowPopupSites", siteAddress)
                tfbSettings.DeleteFromUserList("denyPopupSites", siteAddress)
        End Select
        tfbSettings.SaveUserSettings()
        ' Reloads the in-memory lists from settings so the InList checks in ShowPopupStatus see
        ' the change.
        denyPopupSites = tfbSettings.GetUserStringList("denyPopupSites")
        allowPopupSites = tfbSettings.GetUserStringList("allowPopupSites")
        ShowPopupStatus()
    End Sub

    Private Sub btnYellow_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYellow.GotFocus
        btnYellow.ForeColor = Color.Black
        btnYellow.BackColor = Color.White
    End Sub

    Private Sub btnYellow_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYellow.LostFocus
        btnYellow.ForeColor = Color.Black
        btnYellow.BackColor = Color.Yellow
    End Sub

    Private Sub btnBlue_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBlue.Click
        ' Passes the denied popup to the caller through AllowedPopup before the dialog closes.
        mAllowedPopup = lastDeniedPopup
        Me.Close()
    End Sub

    Private Sub btnBlue_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBlue.GotFocus
        btnBlue.ForeColor = Color.Blue
        btnBlue.BackColor = Color.White
    End Sub

    Private Sub btnBlue_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBlue.LostFocus
        btnBlue.ForeColor = Color.White
        btnBlue.BackColor = Color.Blue
    End Sub

    ''' <summary>
    ''' Rebuilds all of the dialog's text and decides which optional buttons are shown; it is called
    ''' after every change.
    ''' </summary>
    Public Sub ShowPopupStatus()
        Dim statusString As String = RegionaliseText("managePopups1", "Default action is") + ": "

        If defaultNewWindowDenyAction = True Then
            statusString = statusString + RegionaliseText("managePopups2", "Deny")
            btnGreen.Text = RegionaliseText("managePopups3", "Allow popups by default")
        Else
            statusString = statusString + RegionaliseText("managePopups4", "Allow")
            btnGreen.Text = RegionaliseText("managePopups5", "Deny popups by default")
        End If

        ' Extract domain
        Try
            ' The Uri constructor throws on an empty or relative address; the exception is
            ' swallowed and siteAddress keeps its previous value.
            Dim currentURL As Uri = New Uri(mCurrentBrowserPage)
            siteAddress = currentURL.Host
        Catch ex As Exception
        End Try

        If siteAddress = "" Then
            statusString = statusString + vbCrLf + RegionaliseText("managePopups12", "There is no current site")
            btnYellow.Visible = False
        Else
            btnYellow.Visible = True
            ' Is the current page in the always deny or allow lists?
            If InList(denyPopupSites, siteAddress) Then
                statusString = statusString + vbCrLf + RegionaliseText("managePopups6", "This site denies popups")
                siteSpecificAction = "B"
                btnYellow.Text = RegionaliseText("managePopups7", "Allow popups in this site")
            ElseIf InList(allowPopupSites, siteAddress) Then
                statusString = statusString + vbCrLf + RegionaliseText("managePopups8", "This site allows popups")
                siteSpecificAction = "C"
                btnYellow.Text = RegionaliseText("managePopups9", "Follow default for this site")
            Else
                statusString = statusString + vbCrLf + RegionaliseText("managePopups10", "This site follows default action")
                siteSpecificAction = "A"
                btnYellow.Text = RegionaliseText("managePopups11", "Deny popups in this site")
            End If
        End If

        ' The blue button is shown only when some popup has been denied.
        If lastDeniedPopup <> "" Then
            statusString = statusString + vbCrLf + vbCrLf + RegionaliseText("managePopups14", "Last denied popup") + ": " + vbCrLf + lastDeniedPopup
            RegionaliseButton(btnBlue, "managePopupsBlue")
            btnBlue.Visible = True
        Else
            btnBlue.Visible = False
        End If

        labPopupStatus.Text = statusString
        ' Lets the label repaint at once, before control returns to the caller.
        Windows.Forms.Application.DoEvents()
    End Sub
End Class
