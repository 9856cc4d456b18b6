' Lets the user remove entries from the URL history kept in the user settings XML, either those
' last visited before a chosen date or all of them. Load scales and centres the form to the
' screen's working area, sizes the fonts, and sets the date picker's range and default. Keys are
' looked up in the settings and routed either to MceRemote_ButtonPressed or to the coloured
' buttons. Green and yellow need two presses: the first shows a lasting prompt and arms a flag,
' and a second press or Enter runs DeleteHistory. DeleteHistory saves the settings and reports
' through ShowStatus.
Imports TenFootClasses
Public Class TrimURLHistory
    ''' <summary>
    ''' Keeps the designer font so that each ShowStatus call scales from the original size instead
    ''' of compounding earlier scaling.
    ''' </summary>
    Dim initialStatusLabelFont As Font
    ''' <summary>
    ''' timeToShow is the timer interval in milliseconds for transient messages; statusMargin is the
    ''' pixel gap kept from the form's edges.
    ''' </summary>
    Dim timeToShow, statusMargin As Integer
    ''' <summary>
    ''' Confirmation flags. Each green or yellow click that arms one flag clears the other, so at
    ''' most one is armed at a time.
    ''' </summary>
    Dim lastKeyWasGreen As Boolean = False
    Dim lastKeyWasYellow As Boolean = False
    Private Sub TrimURLHistory_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim scaleFactor As Double
        Dim newSize As Integer
        Dim f As Font
        Dim pickerTrimDateFont As Font = pickerTrimDate.Font
        Dim buttonFont As Font = btnRed.Font
        initialStatusLabelFont = labStatus.Font
        timeToShow = tfbSettings.GetIntegerSetting("timeToShowStatus", 1500)
        statusMargin = tfbSettings.GetIntegerSetting("statusMessageMargin", 30)
        RegionaliseButton(btnRed, "trimURLHistoryRed")
        RegionaliseButton(btnGreen, "trimURLHistoryGreen")
        RegionaliseButton(btnYellow, "trimURLHistoryYellow")
        ' Scales by the smaller of the two axis ratios so the form fits both ways. With a
        ' 1920x1040 working area, 1920/640=3 and 1040/480≈2.17, so the form is scaled by 2.17.
        If CSng(Screen.GetWorkingArea(Me).Width / 640) > CSng(Screen.GetWorkingArea(Me).Height / 480) Then
            Me.Scale(New SizeF(Screen.GetWorkingArea(Me).Height / 480, Screen.GetWorkingArea(Me).Height / 480))
            ' The font scale comes from the form's resulting size, its height in this branch and
            ' its width in the other.
            scaleFactor = Me.Height / 200
            Me.Left = (Screen.GetWorkingArea(Me).Width - Me.Width) / 2
            Me.Top = (Screen.GetWorkingArea(Me).Height - Me.Height) / 2
        Else
            Me.Scale(New SizeF(Screen.GetWorkingArea(Me).Width / 640, Screen.GetWorkingArea(Me).Width / 640))
            scaleFactor = Me.Width / 620
            Me.Left = (Screen.GetWorkingArea(Me).Width - Me.Width) / 2
            Me.Top = (Screen.GetWorkingArea(Me).Height - Me.Height) / 2
        End If
        ' Converts a percentage setting to a fraction: the default 80 gives 0.8.
        Opacity = tfbSettings.GetIntegerSetting("trimURLHistoryPageOpacity", 80) / 100
        ' Set fonts sensibly
        newSize = pickerTrimDateFont.SizeInPoints * scaleFactor
        f = New Font(pickerTrimDateFont.FontFamily, newSize, pickerTrimDateFont.Style)
        pickerTrimDate.Font = f
        newSize = buttonFont.SizeInPoints * scaleFactor
        f = New Font(buttonFont.FontFamily, newSize, buttonFont.Style)
        ' The three buttons share one Font instance.
        btnRed.Font = f
        btnGreen.Font = f
        btnYellow.Font = f

        ' A cutoff date cannot be in the future; the default cutoff is today minus the configured
        ' number of days (14 unless set).
        pickerTrimDate.MaxDate = Today
        pickerTrimDate.Value = Today.AddDays(tfbSettings.GetIntegerSetting("defaultDaysOfURLHistoryToDelete", 14) * -1)
        Me.Focus()
        MceRemote.Initialize(Me.Handle, 0)
    End Sub
    ''' <summary>
    ''' One handler serves the form and every control. Bare modifier presses are ignored so that,
    ''' for example, Shift+8 arrives as D8 with Shift set and is renamed Star before the lookup.
    ''' </summary>
    Private Sub Picker_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown, pickerTrimDate.KeyDown, btnRed.KeyDown, btnGreen.KeyDown, btnYellow.KeyDown
        Dim ActionToTake As String
        Dim theKeyString As String
        If e.KeyCode = Keys.ShiftKey Then Exit Sub
        If e.KeyCode = Keys.Menu Then Exit Sub
        If e.KeyCode = Keys.ControlKey Then Exit Sub
        theKeyString = e.KeyCode.ToString
        Select Case theKeyString
            Case "Back"
                ' Frustrating that the name of this key isn't a valid name of key it represents ;-)
                theKeyString = "Backspace"
            Case "D8"
                If e.Shift Then theKeyString = "Star"
            Case "D3"
                If e.Shift Then theKeyString = "Hash"
        End Select
        ActionToTake = tfbSettings.LookupValue("actionToTake", theKeyString)
        If ActionToTake <> "" Then
            ' An action such as "Send{TAB}" types the text after the prefix, here "{TAB}". The
            ' length check ensures some text follows the prefix. Any other action name is
            ' dispatched as if a remote button had sent it.
            If ActionToTake.StartsWith("Send") AndAlso ActionToTake.Length > 4 Then
                My.Computer.Keyboard.SendKeys(ActionToTake.Substring(4))
            Else
                MceRemote_ButtonPressed(ActionToTake)
            End If
            e.SuppressKeyPress = True
        Else
            ' Enter while green is armed performs the deletion. The early exit stops the fallback
            ' Enter branch below from clicking green again and re-arming it.
            If e.KeyCode = Keys.Enter AndAlso lastKeyWasGreen Then
                DeleteHistory(False)
                lastKeyWasGreen = False
                e.SuppressKeyPress = True
                Exit Sub
            End If
            If e.KeyCode = Keys.Enter AndAlso lastKeyWasYellow Then
                DeleteHistory(True)
                lastKeyWasYellow = False
                e.SuppressKeyPress = True
                Exit Sub
            End If
            ' Any other unmapped key disarms a pending confirmation and clears its prompt, because
            ' ShowStatus with an empty message only hides the label. Keys that have a mapped
            ' action leave the flags alone.
            If lastKeyWasGreen Then ShowStatus("", False) : lastKeyWasGreen = False
            If lastKeyWasYellow Then ShowStatus("", False) : lastKeyWasYellow = False
            ' Enter with nothing armed clicks green, which arms it, so a second Enter deletes the
            ' older entries.
            If e.KeyCode = Keys.Enter Then
                btnGreen.PerformClick()
            ElseIf e.KeyCode = Keys.Escape Then
                Me.Close()
            ElseIf e.KeyCode = Keys.F1 Then
                ShowHelp("trimURLHistoryHelp")
                MceRemote.Initialize(Me.Handle, 0)
            ElseIf e.Shift Then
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
                    Case Keys.F6, Keys.F9
                        Me.Close()
                        e.SuppressKeyPress = True
                    Case Keys.F11
                        My.Computer.Keyboard.SendKeys("+{TAB}")
                        e.SuppressKeyPress = True
                End Select
            End If
        End If
    End Sub
    Protected Overrides Sub WndProc(ByRef msg As System.Windows.Forms.Message)
        ' Handle any MCEBUTTONUP messages generated by non-recognised buttons using our own code (note this does NOT cover mouse emulation mode)
        If MceRemote.WndProcHandler(msg.Msg, msg.LParam, tfbSettings, "") = False Then MyBase.WndProc(msg)
    End Sub
    ''' <summary>
    ''' Receives action names both from the remote event and from mapped keyboard keys; unlisted
    ''' names do nothing.
    ''' </summary>
    Private Sub MceRemote_ButtonPressed(ByVal actionToTake As String) Handles MceRemote.ButtonPressed
        ' Now call actions as supplied depending on what button is pressed.

        Select Case actionToTake
            Case "Help"
                ShowHelp("trimURLHistoryHelp")
                MceRemote.Initialize(Me.Handle, 0)
            Case "Back"
                Me.Close()
            Case "RedButton"
                btnRed.PerformClick()
            Case "GreenButton"
                btnGreen.PerformClick()
            Case "YellowButton"
                btnYellow.PerformClick()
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
    Private Sub btnRed_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.Click
        Me.Close()
    End Sub
    Private Sub btnRed_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.GotFocus
        btnRed.ForeColor = Color.Red
        btnRed.BackColor = Color.White
    End Sub
    Private Sub btnRed_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.LostFocus
        btnRed.ForeColor = Color.White
        btnRed.BackColor = Color.Red
    End Sub
    Private Sub btnGreen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGreen.Click
        ' The first click arms green and shows the prompt; a second click before any disarming key
        ' performs the deletion.
        If lastKeyWasGreen Then
            DeleteHistory(False)
            lastKeyWasGreen = False
        Else
            ' KeepShowing is True, so the prompt stays until another status replaces or clears it.
            ShowStatus(RegionaliseText("trimURLHistory4", "Press OK or Enter to delete URL history before given date"), True)
            lastKeyWasGreen = True
            lastKeyWasYellow = False
        End If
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
        If lastKeyWasYellow Then
            DeleteHistory(True)
            lastKeyWasYellow = False
        Else
            ShowStatus(RegionaliseText("trimURLHistory1", "Press OK or Enter to delete all URL history"), True)
            lastKeyWasYellow = True
            lastKeyWasGreen = False
        End If
    End Sub
    Private Sub btnYellow_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYellow.GotFocus
        btnYellow.ForeColor = Color.Black
        btnYellow.BackColor = Color.White
    End Sub
    Private Sub btnYellow_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYellow.LostFocus
        btnYellow.ForeColor = Color.Black
        btnYellow.BackColor = Color.Yellow
    End Sub
    Public Sub ShowStatus(ByVal message As String, ByVal KeepShowing As Boolean)
        Dim f As Font
        Dim scaleMultiplier As Double
        ' Hiding the label and stopping the timer first means an empty message simply clears the
        ' status, and a new message cancels a pending auto-hide.
        labStatus.Hide()
        timerStatus.Enabled = False
        If message = "" Then Exit Sub
        ' Set status text and set font to fit if necessary.
        labStatus.AutoSize = True
        labStatus.Text = message
        scaleMultiplier = Me.Width / 640
        ' The font is rebuilt from the original size scaled by form width/640, so an 8pt font on a
        ' 1280-wide form becomes 16pt.
        f = New Font(initialStatusLabelFont.FontFamily, CSng(initialStatusLabelFont.Size * scaleMultiplier), initialStatusLabelFont.Style)
        labStatus.Font = f
        ' The label's autosized width is compared with the space inside both margins. The height
        ' measured while autosized is kept before AutoSize is turned off and the width is clamped.
        If labStatus.Width > Me.Width - 2 * statusMargin Then
            ' If too wide, restrict the width to fit within the margins
            Dim newHeight As Integer = labStatus.Height
            labStatus.AutoSize = False
            labStatus.Height = newHeight
            labStatus.Width = Me.Width - 2 * statusMargin
            labStatus.Left = statusMargin
            labStatus.Top = statusMargin
        Else
            ' Otherwise align to the right
            labStatus.Left = Me.Width - labStatus.Width - statusMargin
            labStatus.Top = statusMargin
        End If
        labStatus.Show()
        ' Only transient messages start the timer; its tick hides the label and disables itself,
        ' so it fires once.
        If Not KeepShowing Then
            timerStatus.Interval = timeToShow
            timerStatus.Enabled = True
        End If
        ' Lets the label paint before the caller continues.
        Application.DoEvents()
    End Sub

    Private Sub timerStatus_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerStatus.Tick
        labStatus.Hide()
        timerStatus.Enabled = False
    End Sub

    Public Sub DeleteHistory(ByVal DeleteAll As Boolean)
        tfbSettings.Undefault("urlHistory")
        If DeleteAll Then
            ' Just delete whole history with removeall
            tfbSettings.UserDocument.DocumentElement.SelectSingleNode("urlHistory").RemoveAll()
            ShowStatus(RegionaliseText("trimURLHistory2", "All URL history deleted"), False)
        Else
            ' ToList copies the site nodes before the loop so that removing children does not
            ' disturb the enumeration.
            For Each sNode As Xml.XmlNode In tfbSettings.UserDocument.DocumentElement.SelectSingleNode("urlHistory").SelectNodes("site").Cast(Of Xml.XmlNode)().ToList()
                ' Just delete if last visited earlier than cutoff date required.
                If DeleteAll OrElse Date.Parse(sNode.SelectSingleNode("lastVisited").InnerText) < pickerTrimDate.Value Then tfbSettings.UserDocument.DocumentElement.SelectSingleNode("urlHistory").RemoveChild(sNode)
            Next
            ShowStatus(RegionaliseText("trimURLHistory3", "URL history prior to specified date deleted"), False)
        End If
        ' Both branches save, so the trimmed XML is written out straight away.
        tfbSettings.SaveUserSettings()
    End Sub
End Class
