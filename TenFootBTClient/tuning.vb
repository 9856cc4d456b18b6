''' <summary>
''' A modal settings dialog for download, upload, port, UPnP, power, seeding, logging and bandwidth
''' options, driven by keyboard or media-centre remote. The caller sets the public properties before
''' showing it; Tuning_Load copies the backing fields into NumericUpDown controls and Yes/No link
''' labels, and only the yellow button copies the controls back into the fields and closes with OK.
''' The red button, Menu or Back close with Cancel and leave the fields exactly as the caller set
''' them. The two rate thresholds are stored as fractions but edited as thousandths, and the three
''' share factors are edited as hundredths. The blue button swaps between two panels of controls,
''' and remote buttons are routed through MceRemote to the same coloured-button clicks.
''' </summary>
Public Class Tuning
    ''' <summary>
    ''' Set by LinkLabel_GotFocus to the Yes/No label that last received focus. The green button
    ''' toggles this label, so it stays Nothing until a link label has been focused.
    ''' </summary>
    Private lastLinkLabel As LinkLabel = Nothing

    ''' <summary>
    ''' The caller sets these backing fields through the properties before the form loads. After the
    ''' dialog closes, they change only if the yellow button was pressed, so reading them after
    ''' Cancel returns the caller's own values.
    ''' </summary>
    Private mMaximumDownloadRate As Integer = 0
    Private mMaximumUploadRate As Integer = 0
    Private mPortNumber As Integer = 0
    Private mUseUPnP As Boolean = True
    Private mRemoveUPnP As Boolean = True
    Private mStayAwakeWhileDownloading As Boolean = True
    Private mStayAwakeWhileSeeding As Boolean = True
    Private mStopSeedingAtRatio As Integer = 0
    Private mStopSeedingAfterLowULRate As Integer = 0
    ''' <summary>
    ''' Kept as a fraction but edited as thousandths, so 0.25 appears as 250 in nupdLowUploadRate.
    ''' </summary>
    Private mLowUploadRate As Double = 0.0
    Private mResuscitateAfterLowDLRate As Integer = 0
    Private mLowDownloadRate As Double = 0.0
    Private mMaximumConcurrentDownloads As Integer = 0
    Private mDisplayUpdateInterval As Integer = 0
    Private mSaveProgressInterval As Integer = 0
    Private mIsLogging As Boolean = True
    Private mLogProgressInterval As Integer = 0
    Private mNumberOfUploadSlots As Integer = 0
    Private mMaximumConnections As Integer = 0
    ''' <summary>
    ''' The three share factors are edited as hundredths, so 0.75 appears as 75 in the matching
    ''' control.
    ''' </summary>
    Private mBandwidthShareFactor1 As Double = 0.0
    Private mBandwidthShareFactor2 As Double = 0.0
    Private mBandwidthShareFactor3 As Double = 0.0

    ''' <summary>
    ''' The properties pass values straight through with no validation, so any range check happens
    ''' only when Tuning_Load assigns them to a control.
    ''' </summary>
    Public Property MaximumDownloadRate() As Integer
        Get
            Return mMaximumDownloadRate
        End Get
        Set(ByVal value As Integer)
            mMaximumDownloadRate = value
        End Set
    End Property

    Public Property MaximumUploadRate() As Integer
        Get
            Return mMaximumUploadRate
        End Get
        Set(ByVal value As Integer)
            mMaximumUploadRate = value
        End Set
    End Property

    Public Property PortNumber() As Integer
        Get
            Return mPortNumber
        End Get
        Set(ByVal value As Integer)
            mPortNumber = value
        End Set
    End Property

    Public Property UseUPnP() As Boolean
        Get
            Return mUseUPnP
        End Get
        Set(ByVal value As Boolean)
            mUseUPnP = value
        End Set
    End Property

    Public Property RemoveUPnP() As Boolean
        Get
            Return mRemoveUPnP
        End Get
        Set(ByVal value As Boolean)
            mRemoveUPnP = value
        End Set
    End Property

    Public Property StayAwakeWhileDownloading() As Boolean
        Get
            Return mStayAwakeWhileDownloading
        End Get
        Set(ByVal value As Boolean)
            mStayAwakeWhileDownloading = value
        End Set
    End Property

    Public Property StayAwakeWhileSeeding() As Boolean
        Get
            Return mStayAwakeWhileSeeding
        End Get
        Set(ByVal value As Boolean)
            mStayAwakeWhileSeeding = value
        End Set
    End Property

    Public Property StopSeedingAtRatio() As Integer
        Get
            Return mStopSeedingAtRatio
        End Get
        Set(ByVal value As Integer)
            mStopSeedingAtRatio = value
        End Set
    End Property

    Public Property StopSeedingAfterLowULRate() As Integer
        Get
            Return mStopSeedingAfterLowULRate
        End Get
        Set(ByVal value As Integer)
            mStopSeedingAfterLowULRate = value
        End Set
    End Property

    ''' <summary>
    ''' After OK this returns the control value divided by 1000, so precision is thousandths: 0.1234
    ''' loads as CInt(123.4) = 123 and comes back as 0.123.
    ''' </summary>
    Public Property LowUploadRate() As Double
        Get
            Return mLowUploadRate
        End Get
        Set(ByVal value As Double)
            mLowUploadRate = value
        End Set
    End Property

    Public Property ResuscitateAfterLowDLRate() As Integer
        Get
            Return mResuscitateAfterLowDLRate
        End Get
        Set(ByVal value As Integer)
            mResuscitateAfterLowDLRate = value
        End Set
    End Property

    ''' <summary>
    ''' Scaled the same way as LowUploadRate, by 1000 on load and divided by 1000 on save.
    ''' </summary>
    Public Property LowDownloadRate() As Double
        Get
            Return mLowDownloadRate
        End Get
        Set(ByVal value As Double)
            mLowDownloadRate = value
        End Set
    End Property

    Public Property MaximumConcurrentDownloads() As Integer
        Get
            Return mMaximumConcurrentDownloads
        End Get
        Set(ByVal value As Integer)
            mMaximumConcurrentDownloads = value
        End Set
    End Property

    Public Property DisplayUpdateInterval() As Integer
        Get
            Return mDisplayUpdateInterval
        End Get
        Set(ByVal value As Integer)
            mDisplayUpdateInterval = value
        End Set
    End Property

    Public Property SaveProgressInterval() As Integer
        Get
            Return mSaveProgressInterval
        End Get
        Set(ByVal value As Integer)
            mSaveProgressInterval = value
        End Set
    End Property

    Public Property IsLogging() As Boolean
        Get
            Return mIsLogging
        End Get
        Set(ByVal value As Boolean)
            mIsLogging = value
        End Set
    End Property

    Public Property LogProgressInterval() As Integer
        Get
            Return mLogProgressInterval
        End Get
        Set(ByVal value As Integer)
            mLogProgressInterval = value
        End Set
    End Property

    Public Property NumberOfUploadSlots() As Integer
        Get
            Return mNumberOfUploadSlots
        End Get
        Set(ByVal value As Integer)
            mNumberOfUploadSlots = value
        End Set
    End Property

    Public Property MaximumConnections() As Integer
        Get
            Return mMaximumConnections
        End Get
        Set(ByVal value As Integer)
            mMaximumConnections = value
        End Set
    End Property

    ''' <summary>
    ''' After OK this returns the control value divided by 100: 1.5 loads as 150 and returns 1.5,
    ''' while 0.333 loads as 33 and returns 0.33.
    ''' </summary>
    Public Property BandwidthShareFactor1() As Double
        Get
            Return mBandwidthShareFactor1
        End Get
        Set(ByVal value As Double)
            mBandwidthShareFactor1 = value
        End Set
    End Property

    Public Property BandwidthShareFactor2() As Double
        Get
            Return mBandwidthShareFactor2
        End Get
        Set(ByVal value As Double)
            mBandwidthShareFactor2 = value
        End Set
    End Property

    Public Property BandwidthShareFactor3() As Double
        Get
            Return mBandwidthShareFactor3
        End Get
        Set(ByVal value As Double)
            mBandwidthShareFactor3 = value
        End Set
    End Property

    Private Sub Tuning_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Regionalise Red/Green/Yellow/Blue buttons
        RegionaliseButton(btnRed, "tuningRed")
        RegionaliseButton(btnGreen, "tuningGreen")
        RegionaliseButton(btnYellow, "tuningYellow")
        RegionaliseButton(btnBlue, "tuningBlue")

        Dim i As Integer, s As String
        ' Label indices 3 to 28 are looked up as setting keys "regionalisation/tuning3" and so on.
        ' An empty result keeps the label's designer text.
        For i = 3 To 28
            ' Regionalise default static text
            s = TFBSettings.GetStringSetting("regionalisation/tuning" & i.ToString, "")
            If s <> "" Then
                Select Case i
                    ' Controls(name) searches only direct children, so each index range must match
                    ' the container its label sits in. A label placed elsewhere yields Nothing,
                    ' and setting its Text then throws.
                    Case 3 To 16
                        pnlControls1.Controls("labTuning" & i.ToString).Text = s
                    Case 17 To 27
                        pnlControls2.Controls("labTuning" & i.ToString).Text = s
                    Case Else
                        Me.Controls("labTuning" & i.ToString).Text = s
                End Select
            End If
        Next

        ' Size form to suit screen
        If CSng(Screen.GetWorkingArea(Me).Width / 640) > CSng(Screen.GetWorkingArea(Me).Height / 480) Then
            ' We are constrained by vertical space on the screen
            Call ScaleForm(Me, Screen.GetWorkingArea(Me).Height / 480)
        Else
            ' We are constrained by horizontal space on the screen
            Call ScaleForm(Me, Screen.GetWorkingArea(Me).Width / 640)
        End If

        ' Centres the form in the working area's size. With a 1280 width and a 960 form width,
        ' Left becomes 160.
        Me.Left = (Screen.GetWorkingArea(Me).Width - Me.Width) / 2
        Me.Top = (Screen.GetWorkingArea(Me).Height - Me.Height) / 2

        ' NumericUpDown.Value throws when the value falls outside Minimum..Maximum. Every numeric
        ' property must therefore be set within its control's range before the form loads. For
        ' example, PortNumber must be 6000 to 65535, StopSeedingAtRatio 50 to 1000 and
        ' MaximumConnections 20 to 150.
        nupdMaxDLRate.Value = mMaximumDownloadRate
        ' Each Value assignment that changes the control raises NUPD_ValueChanged, which also
        ' enables or dims the dependent low-rate controls. That is why btnYellow is hidden again
        ' after all values are loaded.
        nupdMaxULRate.Value = mMaximumUploadRate
        nupdPort.Value = mPortNumber
        ' Booleans are held as the regionalised Yes/No text of a link label, and that text is the
        ' state read back by btnYellow_Click. Changing llUPnP or llIsLogging text raises their
        ' TextChanged handlers, which enable or dim the dependent control.
        If mUseUPnP Then
            llUPnP.Text = RegionaliseText("tuning1", "Yes")
        Else
            llUPnP.Text = RegionaliseText("tuning2", "No")
        End If
        If mRemoveUPnP Then
            llRemoveUPnP.Text = RegionaliseText("tuning1", "Yes")
        Else
            llRemoveUPnP.Text = RegionaliseText("tuning2", "No")
        End If
        If mStayAwakeWhileDownloading Then
            llStayAwakeDownloading.Text = RegionaliseText("tuning1", "Yes")
        Else
            llStayAwakeDownloading.Text = RegionaliseText("tuning2", "No")
        End If
        If mStayAwakeWhileSeeding Then
            llStayAwakeSeeding.Text = RegionaliseText("tuning1", "Yes")
        Else
            llStayAwakeSeeding.Text = RegionaliseText("tuning2", "No")
        End If
        nupdStopSeedingRatio.Value = mStopSeedingAtRatio
        nupdStopSeedingAfterLowULRate.Value = mStopSeedingAfterLowULRate
        ' Multiplying by 1000 turns the fraction into the integer the control edits: 0.25 becomes
        ' 250.
        nupdLowUploadRate.Value = CInt(mLowUploadRate * 1000)
        nupdResuscitateAfterLowDLRate.Value = mResuscitateAfterLowDLRate
        nupdLowDownloadRate.Value = CInt(mLowDownloadRate * 1000)
        nupdMaximumConcurrentDownloads.Value = mMaximumConcurrentDownloads
        nupdDisplayUpdateInterval.Value = mDisplayUpdateInterval
        nupdSaveProgressInterval.Value = mSaveProgressInterval
        If mIsLogging Then
            llIsLogging.Text = RegionaliseText("tuning1", "Yes")
        Else
            llIsLogging.Text = RegionaliseText("tuning2", "No")
        End If
        nupdLogProgressInterval.Value = mLogProgressInterval
        nupdNumberOfUploadSlots.Value = mNumberOfUploadSlots
        nupdMaximumConnections.Value = mMaximumConnections
        ' Multiplying by 100 turns the factor into the integer the control edits: 0.6 becomes 60.
        nupdBandwidthShareFactor1.Value = CInt(mBandwidthShareFactor1 * 100)
        nupdBandwidthShareFactor2.Value = CInt(mBandwidthShareFactor2 * 100)
        nupdBandwidthShareFactor3.Value = CInt(mBandwidthShareFactor3 * 100)

        ' The first panel is shown and its first control focused. The second panel stays hidden
        ' until the blue button swaps them.
        pnlControls1.Visible = True
        nupdMaxDLRate.Focus()
        pnlControls2.Visible = False

        ' Green appears only while a link label has focus. Yellow appears only after a change, so
        ' it is hidden here after the load-time ValueChanged events have already shown it.
        btnGreen.Visible = False
        btnYellow.Visible = False

        Me.Focus()
        ' Registers this form's window handle with MceRemote so remote messages reach WndProc. The
        ' same call is repeated after help is shown.
        MceRemote.Initialize(Me.Handle, 0)
    End Sub

    ' For handling some 'greedy' keypress events by WM_Keydown,
    '  which WndProc does not kick in the right time in such multi-key form
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown, nupdMaxDLRate.KeyDown, nupdMaxULRate.KeyDown, nupdPort.KeyDown, nupdStopSeedingRatio.KeyDown, nupdStopSeedingAfterLowULRate.KeyDown, nupdLowUploadRate.KeyDown, nupdResuscitateAfterLowDLRate.KeyDown, nupdLowDownloadRate.KeyDown, nupdMaximumConcurrentDownloads.KeyDown, nupdDisplayUpdateInterval.KeyDown, nupdSaveProgressInterval.KeyDown, nupdLogProgressInterval.KeyDown, nupdNumberOfUploadSlots.KeyDown, nupdMaximumConnections.KeyDown, nupdBandwidthShareFactor1.KeyDown, nupdBandwidthShareFactor2.KeyDown, nupdBandwidthShareFactor3.KeyDown, btnRed.KeyDown, btnGreen.KeyDown, btnYellow.KeyDown, btnBlue.KeyDown, llUPnP.KeyDown, llRemoveUPnP.KeyDown, llStayAwakeDownloading.KeyDown, llStayAwakeSeeding.KeyDown, llIsLogging.KeyDown
        ' This is CRITICALLY important to allow the Numeric Up/Down controls to receive the Enter key!!
        If e.KeyCode = Keys.ShiftKey Then Exit Sub
        If e.KeyCode = Keys.Menu Then Exit Sub
        If e.KeyCode = Keys.ControlKey Then Exit Sub

        ' F1, like the remote's Help action, opens the "tuningHelp" page and then re-registers the
        ' handle.
        If e.KeyCode = Keys.F1 Then
            ShowHelp("tuningHelp")
            MceRemote.Initialize(Me.Handle, 0)
            ' Prevent further processing, which would put the Winamp skin in Settings display mode!
            e.SuppressKeyPress = True
        ElseIf e.KeyCode = Keys.Enter Then
            ' PerformClick only clicks a button that can be selected. Enter therefore toggles only
            ' while btnGreen is visible, which happens while a link label has focus.
            ' A focused link label has already raised LinkClicked for this Enter under Mono, which toggled it.
            If Not TypeOf sender Is LinkLabel Then btnGreen.PerformClick()
            ' Prevent further processing, which sometimes causes the Numeric Up/Down control to ring the 
            ' system bell on completion of the processing of this keypress, if the maximum value is reached. 
            e.SuppressKeyPress = True
        ElseIf e.Shift Then
            ' Shift+F2 to Shift+F5 click the red, green, yellow and blue buttons, matching the
            ' remote's coloured buttons. PerformClick does nothing on a hidden button, so Shift+F3
            ' and Shift+F4 act only while green or yellow is visible.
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
                Case Else
                    ' Do nothing
            End Select
        End If
    End Sub

    ' Handle media buttons like Play and Pause etc
    Protected Overrides Sub WndProc(ByRef msg As System.Windows.Forms.Message)
        ' MceRemote decides whether a message is a remote button it handles. If so, the message is
        ' kept from the base WndProc; every other message is passed on normally.
        Dim IsConsumed As Boolean

        IsConsumed = MceRemote.WndProcHandler(msg.Msg, msg.LParam, TFBSettings, "")
        If Not IsConsumed Then
            MyBase.WndProc(msg)
        End If
    End Sub

    Private Sub MceRemote_ButtonPressed(ByVal actionToTake As String) Handles MceRemote.ButtonPressed
        ' Maps MceRemote's action names onto this form. Menu and Back cancel like the red button,
        ' Tab and BackTab synthesise keystrokes to move focus, and unlisted actions are ignored.
        Select Case actionToTake
            Case "Help"
                ' Show help page in browser
                ShowHelp("tuningHelp")
                MceRemote.Initialize(Me.Handle, 0)
            Case "RedButton"
                btnRed.PerformClick()
            Case "GreenButton"
                btnGreen.PerformClick()
            Case "YellowButton"
                btnYellow.PerformClick()
            Case "BlueButton"
                btnBlue.PerformClick()
            Case "Menu", "Back"
                DialogResult = Windows.Forms.DialogResult.Cancel
                Me.Close()
            Case "Tab"
                My.Computer.Keyboard.SendKeys("{TAB}")
            Case "BackTab"
                My.Computer.Keyboard.SendKeys("+{TAB}")
        End Select
    End Sub

#Region "Red, Green, Yellow and Blue Buttons"

#Region "Red Button"

    ' Handle Red / Exit button
    Private Sub btnRed_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.Click
        ' Cancel closes without touching the backing fields, so every edit in the controls is
        ' discarded.
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Each coloured button inverts its colours while focused, white background with coloured text,
    ''' and restores them on LostFocus.
    ''' </summary>
    Private Sub btnRed_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.GotFocus
        btnRed.ForeColor = Color.Red
        btnRed.BackColor = Color.White
    End Sub

    Private Sub btnRed_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.LostFocus
        btnRed.ForeColor = Color.White
        btnRed.BackColor = Color.Red
    End Sub

#End Region

#Region "Green Button"

    ' Handle Green / Switch Between Yes and No button
    Private Sub btngreen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGreen.Click
        ' Focusing the label again takes focus from btnGreen. Its LostFocus hides it, and then
        ' LinkLabel_GotFocus shows it again for the same label.
        ToggleLinkLabel(lastLinkLabel)
        lastLinkLabel.Focus()
    End Sub
    ''' <summary>
    ''' Any text other than the regionalised Yes becomes Yes, so a label with unexpected text
    ''' toggles to Yes first. Showing btnYellow makes the change savable.
    ''' </summary>
    Private Sub ToggleLinkLabel(ByVal LinkLabel As System.Windows.Forms.LinkLabel)
        If LinkLabel Is Nothing Then Exit Sub

        If LinkLabel.Text = RegionaliseText("tuning1", "Yes") Then
            LinkLabel.Text = RegionaliseText("tuning2", "No")
        Else
            LinkLabel.Text = RegionaliseText("tuning1", "Yes")
        End If

        btnYellow.Visible = True
    End Sub

    Private Sub btnGreen_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGreen.GotFocus
        btnGreen.ForeColor = Color.Green
        btnGreen.BackColor = Color.White
    End Sub

    Private Sub btnGreen_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGreen.LostFocus
        btnGreen.ForeColor = Color.White
        btnGreen.BackColor = Color.Green

        ' Green is hidden once focus leaves it. LinkLabel_LostFocus keeps green visible when focus
        ' moves from a label onto green itself, so it can still be clicked.
        btnGreen.Visible = False
    End Sub

#End Region

#Region "Yellow Button"

    ' Handle Yellow / Complete Your Changes button
    Private Sub btnYellow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYellow.Click
        mMaximumDownloadRate = Convert.ToInt32(nupdMaxDLRate.Value)
        mMaximumUploadRate = Convert.ToInt32(nupdMaxULRate.Value)
        mPortNumber = Convert.ToInt32(nupdPort.Value)
        ' A flag is True only when the label text equals the regionalised Yes exactly, the same
        ' text Tuning_Load and ToggleLinkLabel write.
        mUseUPnP = (llUPnP.Text = RegionaliseText("tuning1", "Yes"))
        mRemoveUPnP = (llRemoveUPnP.Text = RegionaliseText("tuning1", "Yes"))
        mStayAwakeWhileDownloading = (llStayAwakeDownloading.Text = RegionaliseText("tuning1", "Yes"))
        mStayAwakeWhileSeeding = (llStayAwakeSeeding.Text = RegionaliseText("tuning1", "Yes"))
        mStopSeedingAtRatio = Convert.ToInt32(nupdStopSeedingRatio.Value)
        mStopSeedingAfterLowULRate = Convert.ToInt32(nupdStopSeedingAfterLowULRate.Value)
        mLowUploadRate = Convert.ToDouble(nupdLowUploadRate.Value / 1000)
        mResuscitateAfterLowDLRate = Convert.ToInt32(nupdResuscitateAfterLowDLRate.Value)
        mLowDownloadRate = Convert.ToDouble(nupdLowDownloadRate.Value / 1000)
        mMaximumConcurrentDownloads = Convert.ToInt32(nupdMaximumConcurrentDownloads.Value)
        mDisplayUpdateInterval = Convert.ToInt32(nupdDisplayUpdateInterval.Value)
        mSaveProgressInterval = Convert.ToInt32(nupdSaveProgressInterval.Value)
        mIsLogging = (llIsLogging.Text = RegionaliseText("tuning1", "Yes"))
        mLogProgressInterval = Convert.ToInt32(nupdLogProgressInterval.Value)
        mNumberOfUploadSlots = Convert.ToInt32(nupdNumberOfUploadSlots.Value)
        mMaximumConnections = Convert.ToInt32(nupdMaximumConnections.Value)
        mBandwidthShareFactor1 = Convert.ToDouble(nupdBandwidthShareFactor1.Value / 100)
        mBandwidthShareFactor2 = Convert.ToDouble(nupdBandwidthShareFactor2.Value / 100)
        mBandwidthShareFactor3 = Convert.ToDouble(nupdBandwidthShareFactor3.Value / 100)

        ' OK tells the caller the properties now hold the edited values.
        DialogResult = Windows.Forms.DialogResult.OK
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

#End Region

#Region "Blue Button"

    ' Handle Blue / More Settings button
    Private Sub btnblue_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBlue.Click

        ' The target panel is made visible before Focus is called, because a hidden control cannot
        ' take focus. The other panel is hidden only after focus has moved.
        If pnlControls1.Visible Then
            pnlControls2.Visible = True
            ' Scrolling to the panel's first label (17 or 3) makes the panel open at its top each
            ' time it is shown.
            pnlControls2.ScrollControlIntoView(labTuning17)
            nupdMaximumConcurrentDownloads.Focus()
            pnlControls1.Visible = False
        Else
            pnlControls1.Visible = True
            pnlControls1.ScrollControlIntoView(labTuning3)
            nupdMaxDLRate.Focus()
            pnlControls2.Visible = False
        End If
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

#End Region

#Region "Multi-Media remote (green) button functionality"

    ''' <summary>
    ''' Records the focused label for the green button, shows green so Enter or the remote can
    ''' toggle it, and highlights the label.
    ''' </summary>
    Private Sub LinkLabel_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles llUPnP.GotFocus, llRemoveUPnP.GotFocus, llStayAwakeDownloading.GotFocus, llStayAwakeSeeding.GotFocus, llIsLogging.GotFocus
        btnGreen.Visible = True
        lastLinkLabel = sender
        lastLinkLabel.LinkColor = Color.Black
        lastLinkLabel.BackColor = Color.White
    End Sub

    ''' <summary>
    ''' Toggles directly on click. The Enter branch of Form_KeyDown skips link-label senders, so a
    ''' single Enter does not toggle twice.
    ''' </summary>
    Private Sub LinkLabel_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llUPnP.LinkClicked, llRemoveUPnP.LinkClicked, llStayAwakeDownloading.LinkClicked, llStayAwakeSeeding.LinkClicked, llIsLogging.LinkClicked
        ' Handle mouse click - there is no Enter key keypress in NumericUpDown!
        Dim LinkLabel As LinkLabel
        LinkLabel = sender
        ToggleLinkLabel(LinkLabel)
    End Sub

    Private Sub LinkLabel_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles llUPnP.LostFocus, llRemoveUPnP.LostFocus, llStayAwakeDownloading.LostFocus, llStayAwakeSeeding.LostFocus, llIsLogging.LostFocus
        ' Green stays visible only when focus went to green itself. The label's colours return to
        ' white on black either way.
        If btnGreen.Focused = False Then btnGreen.Visible = False
        With CType(sender, LinkLabel)
            .LinkColor = Color.White
            .BackColor = Color.Black
        End With
    End Sub

    ''' <summary>
    ''' RemoveUPnP can be changed only while UPnP is Yes. Otherwise it is disabled and its caption,
    ''' labTuning7, is dimmed to Sienna.
    ''' </summary>
    Private Sub llUPnP_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles llUPnP.TextChanged
        If llUPnP.Text = RegionaliseText("tuning1", "Yes") Then
            llRemoveUPnP.Enabled = True
            labTuning7.ForeColor = Color.Yellow
        Else
            llRemoveUPnP.Enabled = False
            labTuning7.ForeColor = Color.Sienna
        End If
    End Sub

    ''' <summary>
    ''' The log progress interval is editable only while logging is Yes. Its caption, labTuning23,
    ''' is dimmed otherwise.
    ''' </summary>
    Private Sub llIsLogging_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles llIsLogging.TextChanged
        If llIsLogging.Text = RegionaliseText("tuning1", "Yes") Then
            nupdLogProgressInterval.Enabled = True
            labTuning23.ForeColor = Color.Yellow
        Else
            nupdLogProgressInterval.Enabled = False
            labTuning23.ForeColor = Color.Sienna
        End If
    End Sub

    ''' <summary>
    ''' Any value change shows btnYellow so the edits can be saved. Three controls also drive other
    ''' controls, matched by their control Name.
    ''' </summary>
    Private Sub NUPD_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nupdMaxDLRate.ValueChanged, nupdMaxULRate.ValueChanged, nupdPort.ValueChanged, nupdStopSeedingRatio.ValueChanged, nupdResuscitateAfterLowDLRate.ValueChanged, nupdMaximumConcurrentDownloads.ValueChanged, nupdDisplayUpdateInterval.ValueChanged, nupdSaveProgressInterval.ValueChanged, nupdNumberOfUploadSlots.ValueChanged, nupdMaximumConnections.ValueChanged, nupdBandwidthShareFactor1.ValueChanged, nupdBandwidthShareFactor2.ValueChanged, nupdBandwidthShareFactor3.ValueChanged, nupdStopSeedingAfterLowULRate.ValueChanged, nupdLowUploadRate.ValueChanged, nupdLowDownloadRate.ValueChanged, nupdLogProgressInterval.ValueChanged
        ' Handle mouse click - there is no Enter key keypress in NumericUpDown!
        Dim nud As NumericUpDown
        btnYellow.Visible = True
        nud = sender

        ' A value of zero disables nupdLowUploadRate and dims its two labels. Any non-zero value,
        ' for example 5, enables it again.
        If nud.Name = "nupdStopSeedingAfterLowULRate" Then
            If nud.Value = 0 Then
                nupdLowUploadRate.Enabled = False
                labTuning13.ForeColor = Color.Sienna
                labLowUploadRate2.ForeColor = Color.Sienna
            Else
                nupdLowUploadRate.Enabled = True
                labTuning13.ForeColor = Color.Yellow
                labLowUploadRate2.ForeColor = Color.White
            End If
        End If

        ' The same rule applies to the download side: zero here disables nupdLowDownloadRate and
        ' dims labTuning16 and labLowDownloadRate2.
        If nud.Name = "nupdResuscitateAfterLowDLRate" Then
            If nud.Value = 0 Then
                nupdLowDownloadRate.Enabled = False
                labTuning16.ForeColor = Color.Sienna
                labLowDownloadRate2.ForeColor = Color.Sienna
            Else
                nupdLowDownloadRate.Enabled = True
                labTuning16.ForeColor = Color.Yellow
                labLowDownloadRate2.ForeColor = Color.White
            End If
        End If

        ' labTuning10 shows only while the ratio is below 100: a value of 80 shows it and 150
        ' hides it.
        If nud.Name = "nupdStopSeedingRatio" Then
            labTuning10.Visible = (nud.Value < 100)
        End If

        nud = Nothing
    End Sub

    ''' <summary>
    ''' A focused numeric control is drawn black on white, the reverse of its unfocused
    ''' white-on-black look set in NUPD_LostFocus.
    ''' </summary>
    Private Sub NUPD_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles nupdMaxDLRate.GotFocus, nupdMaxULRate.GotFocus, nupdPort.GotFocus, nupdStopSeedingRatio.GotFocus, nupdResuscitateAfterLowDLRate.GotFocus, nupdMaximumConcurrentDownloads.GotFocus, nupdDisplayUpdateInterval.GotFocus, nupdSaveProgressInterval.GotFocus, nupdNumberOfUploadSlots.GotFocus, nupdMaximumConnections.GotFocus, nupdBandwidthShareFactor1.GotFocus, nupdBandwidthShareFactor2.GotFocus, nupdBandwidthShareFactor3.GotFocus, nupdStopSeedingAfterLowULRate.GotFocus, nupdLowUploadRate.GotFocus, nupdLowDownloadRate.GotFocus, nupdLogProgressInterval.GotFocus
        Dim nud As NumericUpDown
        nud = sender
        nud.ForeColor = Color.Black
        nud.BackColor = Color.White
        nud = Nothing
    End Sub

    Private Sub NUPD_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles nupdMaxDLRate.LostFocus, nupdMaxULRate.LostFocus, nupdPort.LostFocus, nupdStopSeedingRatio.LostFocus, nupdResuscitateAfterLowDLRate.LostFocus, nupdMaximumConcurrentDownloads.LostFocus, nupdDisplayUpdateInterval.LostFocus, nupdSaveProgressInterval.LostFocus, nupdNumberOfUploadSlots.LostFocus, nupdMaximumConnections.LostFocus, nupdBandwidthShareFactor1.LostFocus, nupdBandwidthShareFactor2.LostFocus, nupdBandwidthShareFactor3.LostFocus, nupdStopSeedingAfterLowULRate.LostFocus, nupdLowUploadRate.LostFocus, nupdLowDownloadRate.LostFocus, nupdLogProgressInterval.LostFocus
        Dim nud As NumericUpDown
        nud = sender
        nud.ForeColor = Color.White
        nud.BackColor = Color.Black
        nud = Nothing
    End Sub

#End Region

End Class
