' A remote-friendly menu of four coloured buttons: red, green and yellow store a history view name
' in ReturnValue and close the form, while blue hides the form while a TrimURLHistory dialog runs
' modally. On load the form applies optional transparency, regionalises the button texts, scales
' itself to the screen, centres itself, enlarges the button fonts by the same factor and registers
' with MceRemote. Keyboard input goes through KeyDown: settings-mapped actions are either sent as
' keystrokes or routed to the same handler that remote button events use. A short timer clears the
' last key code so that immediate repeats are dropped. Callers read ReturnValue after the form
' closes; it stays empty unless red, green or yellow was clicked.
Imports System.ComponentModel
Imports TenFootClasses

Public Class URLHistory

    ' preview key handling
    ' By default MCE remotes simulate multiple AppCommand keys with a trailing DOWN/UP sequence
    ' For example, if DVD Menu is pressed, it will receive DVDMenu, DVDMenu, DVDMenu, DVDMenuDOWN/UP
    ' Therefore, duplicate keys appearing immediately after each other should be ignored (in general)
    Dim lastPreviewKeyReceived As Integer = -1
    Dim checkForDuplicateKeys As Boolean = True
    ''' <summary>
    ''' Milliseconds, because it is assigned to the timer's Interval; the last key is remembered for
    ''' only this long.
    ''' </summary>
    Dim timeIntervalToSuppressDuplicates As Integer = 10

    Private Sub URLHistory_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Get control font so we can change it dynamically later
        Dim currentFont As Font = btnRed.Font

        ' Make background transparent
        If tfbSettings.GetStringSetting("hideMenuBackground", "no").ToLower = "yes" Then
            ' Pixels painted in the TransparencyKey colour are not drawn, so making the BackColor
            ' that same colour hides the whole background.
            Me.TransparencyKey = Color.Magenta
            Me.BackColor = Color.Magenta
        End If

        ' Regionalise the button texts

        RegionaliseButton(btnRed, "urlHistoryRed")
        RegionaliseButton(btnGreen, "urlHistoryGreen")
        RegionaliseButton(btnYellow, "urlHistoryYellow")
        RegionaliseButton(btnBlue, "urlHistoryBlue")

        ' Logic to scale the window and controls to the correct size

        ' Orignal size of window is 620x120 (WxH)
        Dim screenWidth As Double = System.Windows.Forms.Screen.GetWorkingArea(Me).Width
        Dim screenHeight As Double = System.Windows.Forms.Screen.GetWorkingArea(Me).Height
        Dim scaleSize As SizeF

        Dim scaleFactor As Double
        ' For a 1920x1080 working area, 1920/640 = 3.0 and 1080/480 = 2.25, so height wins and
        ' everything scales by 2.25. This keeps the 4:3-based layout inside both dimensions.
        If CSng(screenWidth / 640) > CSng(screenHeight / 480) Then
            ' Screen is wider than 4:3 - scale according to its height
            scaleSize = New SizeF(screenHeight / 480, screenHeight / 480)
            Me.Scale(scaleSize)
            ' The factor is read back from the scaled size rather than reused from scaleSize, so
            ' the fonts follow whatever integer size Scale actually produced.
            scaleFactor = Me.Height / 120
        Else
            ' Screen is equal to or narrower than 4:3 - scale according to its width
            scaleSize = New SizeF(screenWidth / 640, screenWidth / 640)
            Me.Scale(scaleSize)
            scaleFactor = Me.Width / 620
        End If

        ' Centres the form using only the working area's width and height.
        Me.Left = (screenWidth - Me.Width) / 2
        Me.Top = (screenHeight - Me.Height) / 2

        ' CInt rounds the point size, so a 12pt font at a factor of 2.25 becomes 27pt. All four
        ' buttons share this one Font instance.
        Dim NewFont As Font = New Font(currentFont.FontFamily, CInt(currentFont.SizeInPoints * scaleFactor), currentFont.Style)
        btnRed.Font = NewFont
        btnGreen.Font = NewFont
        btnYellow.Font = NewFont
        btnBlue.Font = NewFont

        ' Set focus so stray Remote keys will be caught
        Me.Focus()

        ' Initialise extended remote support
        MceRemote.Initialize(Me.Handle, 0)

    End Sub

    ''' <summary>
    ''' The buttons are wired here as well, because the focused button, not the form, receives the
    ''' keys.
    ''' </summary>
    Private Sub URLHistory_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown, btnRed.KeyDown, btnGreen.KeyDown, btnYellow.KeyDown, btnBlue.KeyDown

        ' Get key code

        If e.KeyCode = Keys.ShiftKey Then Return
        If e.KeyCode = Keys.Menu Then Return
        If e.KeyCode = Keys.ControlKey Then Return
        Dim actionToTake As String
        Dim keyValue As String = e.KeyCode.ToString
        ' Key names are renamed to match the names used in the settings lookup, and Shift+8 and
        ' Shift+3 become Star and Hash.
        If keyValue = "Back" Then keyValue = "Backspace"
        If keyValue = "D8" AndAlso e.Shift Then keyValue = "Star"
        If keyValue = "D3" AndAlso e.Shift Then keyValue = "Hash"
        actionToTake = tfbSettings.LookupValue("actionToTake", keyValue)
        If actionToTake <> "" Then
            ' For example, "Send{TAB}" passes "{TAB}" to SendKeys. The length check makes sure
            ' something follows the prefix.
            If actionToTake.StartsWith("Send") AndAlso actionToTake.Length > 4 Then
                My.Computer.Keyboard.SendKeys(actionToTake.Substring(4))
            Else
                MceRemote_ButtonPressed(actionToTake)
            End If
            ' Mapped actions exit early, so they skip the duplicate check and do not restart the
            ' timer.
            e.SuppressKeyPress = True
            Exit Sub
        End If

        ' Avoid duplicates if checking enabled
        If checkForDuplicateKeys AndAlso e.KeyCode = lastPreviewKeyReceived Then Exit Sub

        ' Check for Esc key pressed and just close form if so
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        ElseIf e.KeyCode = Keys.F1 Then
            ShowHelp("urlHistoryHelp")
            ' Re-registers the remote with this window once help returns, as the Help case in
            ' MceRemote_ButtonPressed also does.
            MceRemote.Initialize(Me.Handle, 0)
            e.SuppressKeyPress = True
        End If
        If e.Shift = True Then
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
                    e.SuppressKeyPress = True
            End Select
        End If

        ' Prevent any dups within a certain time interval
        lastPreviewKeyReceived = e.KeyValue
        timerDuplicateKey.Interval = timeIntervalToSuppressDuplicates
        timerDuplicateKey.Enabled = True

    End Sub

    Protected Overrides Sub WndProc(ByRef msg As System.Windows.Forms.Message)

        ' Pass Windows message to Extended Remote handler
        If MceRemote.WndProcHandler(msg.Msg, msg.LParam, tfbSettings, "") = False Then
            MyBase.WndProc(msg)
        End If

    End Sub

    ''' <summary>
    ''' Receives both remote events and action names mapped in KeyDown. PageUp, PageDown, ZoomOut
    ''' and ZoomIn match but do nothing, and unknown names fall through silently.
    ''' </summary>
    Private Sub MceRemote_ButtonPressed(ByVal actionToTake As String) Handles MceRemote.ButtonPressed

        ' Respond to buttons pressed
        Select Case actionToTake
            Case "Help"
                ShowHelp("urlHistoryHelp")
                MceRemote.Initialize(Me.Handle, 0)
            Case "PageUp"
            Case "PageDown"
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
                Me.Close()
            Case "ZoomOut"
            Case "ZoomIn"
            Case "Tab"
                My.Computer.Keyboard.SendKeys("{TAB}")
            Case "BackTab"
                My.Computer.Keyboard.SendKeys("+{TAB}")
            Case "Stop"
                Me.Close()
        End Select

    End Sub

    ''' <summary>
    ''' Left empty when the form is closed by Esc, Back, Menu, Stop or Shift+F6.
    ''' </summary>
    Dim mReturnValue As String = ""

    Public ReadOnly Property ReturnValue() As String
        Get
            Return mReturnValue
        End Get
    End Property

    Dim mCurrentBrowserPage As String = ""

    Public Property CurrentBrowserPage() As String
        Get
            Return mCurrentBrowserPage
        End Get
        Set(ByVal value As String)
            mCurrentBrowserPage = value
        End Set
    End Property

    Private Sub btnRed_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.Click
        ' Clicking sets the result before closing, so the caller sees it once ShowDialog returns.
        mReturnValue = "HistoryByDate"
        Me.Close()
    End Sub

    Private Sub btnRed_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.GotFocus
        ' Focus swaps foreground and background so the focused button reads as coloured text on
        ' white, and LostFocus restores it.
        btnRed.ForeColor = Color.Red
        btnRed.BackColor = Color.White
    End Sub

    Private Sub btnRed_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.LostFocus
        btnRed.ForeColor = Color.White
        btnRed.BackColor = Color.Red
    End Sub

    Private Sub btnGreen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGreen.Click
        mReturnValue = "HistoryByTitle"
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

    Private Sub btnYellow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYellow.Click
        mReturnValue = "HistoryByURL"
        Me.Close()
    End Sub

    Private Sub btnYellow_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYellow.GotFocus
        ' Yellow keeps black text in both states, since white text would not show on a yellow
        ' background.
        btnYellow.ForeColor = Color.Black
        btnYellow.BackColor = Color.White
    End Sub

    Private Sub btnYellow_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYellow.LostFocus
        btnYellow.ForeColor = Color.Black
        btnYellow.BackColor = Color.Yellow
    End Sub

    Private Sub btnBlue_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBlue.Click
        ' The blue button leaves ReturnValue unchanged and does not close the form. It is only
        ' hidden while the trim dialog runs, then shown again after the dialog is disposed.
        Me.Visible = False
        Dim urlTrimmerForm As New TrimURLHistory
        urlTrimmerForm.ShowDialog()
        urlTrimmerForm.Dispose()
        Me.Visible = True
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
        ' -1 matches no key code, so the next press of any key is accepted.
        lastPreviewKeyReceived = -1
        timerDuplicateKey.Enabled = False
    End Sub

End Class
