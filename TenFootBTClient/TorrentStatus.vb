' A dialog that shows a torrent's name, its current status and the program version, offers up to
' four coloured buttons whose captions depend on that status, and records which action the user
' picked. The caller sets TorrentName, MainStatus and SubStatus before the form loads, because the
' Load handler reads them to choose the captions and build the message. After the form closes,
' Action holds the chosen action name, or an empty string if no action matched. Shift+function
' keys, the MCE remote (through WndProc and its ButtonPressed event) and mouse clicks all end in
' btn_Click, which maps the clicked caption back to an action name.
Imports TenFootClasses

Public Class TorrentStatus

#Region "Private variables"

    ''' <summary>
    ''' Set only in btn_Click, so it stays empty when the form is closed by the remote's Menu or
    ''' Back button.
    ''' </summary>
    Private mAction As String = ""
    Private mTorrentName As String = ""
    Private mMainStatus As String = ""
    Private mSubStatus As String = ""

#End Region

#Region "Public properties"

    Public ReadOnly Property Action() As String
        Get
            Return mAction
        End Get
    End Property

    Public Property TorrentName() As String
        Get
            Return mTorrentName
        End Get
        Set(ByVal value As String)
            mTorrentName = value
        End Set
    End Property

    Public Property MainStatus() As String
        Get
            Return mMainStatus
        End Get
        Set(ByVal value As String)
            mMainStatus = value
        End Set
    End Property

    Public Property SubStatus() As String
        Get
            Return mSubStatus
        End Get
        Set(ByVal value As String)
            mSubStatus = value
        End Set
    End Property

#End Region

#Region "Form handlers"

    ''' <summary>
    ''' MainStatus is tested before SubStatus, so "paused" (compared case-insensitively) only counts
    ''' when MainStatus is none of Invalid, Cancelled, Waiting or Finished; any other combination
    ''' falls through to the Pause/Resuscitate/Stop set. If btnRed's caption matches no case in
    ''' btn_Click, clicking it closes the form with an empty Action.
    ''' </summary>
    Private Sub TorrentStatus_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        'fix all names for user's regional language
        RegionaliseButton(btnRed, "statusRed")
        'regionalise the buttons
        If mMainStatus = "Invalid" Or mMainStatus = "Cancelled" Then
            btnGreen.Text = RegionaliseText("status1", "Restart")
            btnBlue.Text = RegionaliseText("status2", "Delete")
            btnYellow.Visible = False
        ElseIf mMainStatus = "Waiting" Then
            btnGreen.Text = RegionaliseText("status7", "Start")
            btnBlue.Text = RegionaliseText("status2", "Delete")
            btnYellow.Visible = False
        ElseIf mMainStatus = "Finished" Then
            ' btnGreen is hidden here rather than recaptioned, so a Finished torrent offers only
            ' Delete besides the red button.
            btnBlue.Text = RegionaliseText("status2", "Delete")
            btnGreen.Visible = False
            btnYellow.Visible = False
        ElseIf mSubStatus.ToLower = "paused" Then
            btnGreen.Text = RegionaliseText("status3", "Resume")
            btnBlue.Text = RegionaliseText("status4", "Stop")
            btnYellow.Visible = False
        Else
            btnGreen.Text = RegionaliseText("status5", "Pause")
            btnYellow.Text = RegionaliseText("status6", "Resuscitate")
            btnBlue.Text = RegionaliseText("status4", "Stop")
        End If
        'scale and centre the form
        If CSng(Screen.GetWorkingArea(Me).Width / 640) > CSng(Screen.GetWorkingArea(Me).Height / 480) Then
            ScaleForm(Me, (Screen.GetWorkingArea(Me).Height / 480))
        Else
            ScaleForm(Me, (Screen.GetWorkingArea(Me).Width / 640))
        End If
        ' Centres the scaled form within the working area, so the scaling must come first.
        Me.Left = (Screen.GetWorkingArea(Me).Width - Me.Width) / 2
        Me.Top = (Screen.GetWorkingArea(Me).Height - Me.Height) / 2
        'Set the title & status message
        labTitle.Text = RegionaliseText("status10", "Change torrent status")
        labMessage.Text = RegionaliseText("status8", "Torrent") & ":" & vbCrLf & mTorrentName & vbCrLf & vbCrLf & RegionaliseText("status9", "Current status") & ":" & vbCrLf & mMainStatus
        ' The sub-status is appended only when it is not blank, giving for example "Downloading /
        ' paused".
        If mSubStatus.Trim <> "" Then labMessage.Text &= " / " & mSubStatus
        ' The two version parts are joined with no separator.
        labMessage.Text &= vbCrLf & vbCrLf & RegionaliseText("status11", "Program version") & ": " & versionNumber & minorVersionNumber
        'grab the focus 
        Focus()
        'set up remote
        MceRemote.Initialize(Handle, 0)
    End Sub

    ''' <summary>
    ''' Also wired to each button's KeyDown, because the focused button rather than the form
    ''' receives the keys. A lone Shift, Alt (Keys.Menu) or Ctrl press is ignored. Shift+F2 to
    ''' Shift+F5 press the red, green, yellow and blue buttons in that order.
    ''' </summary>
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown, btnBlue.KeyDown, btnRed.KeyDown, btnGreen.KeyDown, btnYellow.KeyDown

        'handle SHIFT+letter events
        If e.KeyCode <> Keys.ShiftKey Then
            If e.KeyCode = Keys.Menu Then Exit Sub
            If e.KeyCode = Keys.ControlKey Then Exit Sub
            If e.KeyCode = Keys.F1 Then
                ShowHelp("torrentStatusHelp")
                ' Registers this form's handle with the remote again after the help display.
                MceRemote.Initialize(Me.Handle, 0)
                e.SuppressKeyPress = True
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
                End Select
            End If
        End If

    End Sub

    Protected Overrides Sub WndProc(ByRef msg As System.Windows.Forms.Message)
        ' Each message goes to MceRemote first, and base processing runs only when it returns
        ' False, so any message it consumes never reaches the form's normal handling.
        If MceRemote.WndProcHandler(msg.Msg, msg.LParam, tfbSettings, "") = False Then
            MyBase.WndProc(msg)
        End If
    End Sub

    Private Sub MceRemote_ButtonPressed(ByVal actionToTake As String) Handles MceRemote.ButtonPressed

        'Handle MCE remote button events
        Select Case actionToTake
            Case "Help"
                ShowHelp("torrentStatusHelp")
                MceRemote.Initialize(Me.Handle, 0)
            Case "RedButton"
                btnRed.PerformClick()
            Case "GreenButton"
                btnGreen.PerformClick()
            Case "YellowButton"
                btnYellow.PerformClick()
            Case "BlueButton"
                btnBlue.PerformClick()
            ' These close the form without setting Action, so the caller sees an empty action.
            Case "Menu", "Back"
                Me.Close()
            Case "Tab"
                ' Tab and BackTab are simulated keystrokes that move focus forward or back between
                ' the buttons.
                My.Computer.Keyboard.SendKeys("{TAB}")
            Case "BackTab"
                My.Computer.Keyboard.SendKeys("+{TAB}")
        End Select

    End Sub

#End Region

#Region "Button handlers"

    ''' <summary>
    ''' Clicks on hidden buttons are ignored, for example Shift+F4 while btnYellow is hidden.
    ''' Matching works on the caption text, using the same RegionaliseText keys and defaults as the
    ''' Load handler, so the two places must stay in step. If two translations produce the same
    ''' text, the first Case wins.
    ''' </summary>
    Private Sub btn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBlue.Click, btnRed.Click, btnGreen.Click, btnYellow.Click

        If DirectCast(sender, Button).Visible = True Then
            Select Case DirectCast(sender, Button).Text
                Case RegionaliseText("status1", "Restart")
                    mAction = "Restart"
                Case RegionaliseText("status2", "Delete")
                    mAction = "Delete"
                Case RegionaliseText("status3", "Resume")
                    mAction = "Resume"
                Case RegionaliseText("status4", "Stop")
                    mAction = "Stop"
                Case RegionaliseText("status5", "Pause")
                    mAction = "Pause"
                Case RegionaliseText("status6", "Resuscitate")
                    mAction = "Resuscitate"
                Case RegionaliseText("status7", "Start")
                    mAction = "Start"
                Case Else
                    mAction = ""
            End Select
            ' The form closes after any visible button is clicked, even when no caption matched.
            Me.Close()
        End If

    End Sub

#End Region

#Region "Getting focus"

    ''' <summary>
    ''' While a button has focus it shows a white background with text in its own colour, and losing
    ''' focus swaps the colours back; the yellow button keeps black text in both states.
    ''' </summary>
    Private Sub btnRed_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.GotFocus

        btnRed.ForeColor = Color.Red
        btnRed.BackColor = Color.White

    End Sub

    Private Sub btnRed_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.LostFocus

        btnRed.ForeColor = Color.White
        btnRed.BackColor = Color.Red

    End Sub

    Private Sub btnGreen_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGreen.GotFocus

        btnGreen.ForeColor = Color.Green
        btnGreen.BackColor = Color.White

    End Sub

    Private Sub btnGreen_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGreen.LostFocus

        btnGreen.ForeColor = Color.White
        btnGreen.BackColor = Color.Green

    End Sub

    Private Sub btnYellow_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYellow.GotFocus

        btnYellow.ForeColor = Color.Black
        btnYellow.BackColor = Color.White

    End Sub

    Private Sub btnYellow_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYellow.LostFocus

        btnYellow.ForeColor = Color.Black
        btnYellow.BackColor = Color.Yellow

    End Sub

    Private Sub btnBlue_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBlue.GotFocus

        btnBlue.ForeColor = Color.Blue
        btnBlue.BackColor = Color.White

    End Sub

    Private Sub btnBlue_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBlue.LostFocus

        btnBlue.ForeColor = Color.White
        btnBlue.BackColor = Color.Blue

    End Sub

#End Region

End Class
