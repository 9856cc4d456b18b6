' A dialog for entering text with a TV remote or keyboard: digit keys type letters in multi-tap
' fashion from key maps read from settings, and four coloured buttons cancel, accept, insert a
' line break or insert an item picked from a history dialog. Keyboard input arrives through
' DataEntry_KeyDown, and remote input through WndProc and MceRemote_ButtonPressed; both end in
' ProcessNumber, InsertTextIntoBox, RegisterUp/RegisterDown or a button click. The multi-tap state
' is lastKeyEntered, currentCyclePosition, cycleKeys and timerCycle, and ResetKeyCycle clears all
' of it. The caller sets InitialValue and CurrentBrowserPage before showing the form, then reads
' ReturnedValue after it closes.
Imports TenFootClasses.TFComponents


Public Class DataEntry
    ''' <summary>
    ''' 1-based index of the key map currently shown on the labels; RegisterUp and RegisterDown wrap
    ''' it between 1 and the "keysDataEntry/registerCount" setting.
    ''' </summary>
    Private currentRegister As Integer = 1
    ''' <summary>
    ''' Digit from the previous ProcessNumber call; pressing the same digit again while cycleKeys is
    ''' set replaces the last letter instead of adding a new one.
    ''' </summary>
    Private lastKeyEntered As String = ""
    ''' <summary>
    ''' Index into the pressed key's label text of the letter currently shown before the caret.
    ''' </summary>
    Private currentCyclePosition As Integer = 0
    ''' <summary>
    ''' True while a key with more than one letter is open for cycling, i.e. between a press and the
    ''' timer tick or ResetKeyCycle.
    ''' </summary>
    Private cycleKeys As Boolean = False
    ''' <summary>
    ''' Empty when the form is closed by Back, Menu, Stop or Shift+F9; "+++Cancelled+++" when closed
    ''' by the red button; otherwise the accepted text.
    ''' </summary>
    Private mReturnedValue As String = ""
    Private mInitialValue As String = ""
    Private mCurrentBrowserPage As String = ""

    Public ReadOnly Property ReturnedValue() As String
        Get
            Return mReturnedValue
        End Get
    End Property

    ''' <summary>
    ''' Copied into the text box only at the end of DataEntry_Load, so it must be set before the
    ''' form is shown.
    ''' </summary>
    Public Property InitialValue() As String
        Get
            Return mInitialValue
        End Get
        Set(ByVal value As String)
            mInitialValue = value
        End Set
    End Property

    ''' <summary>
    ''' Only passed on to the history dialog opened by the blue button.
    ''' </summary>
    Public Property CurrentBrowserPage() As String
        Get
            Return mCurrentBrowserPage
        End Get
        Set(ByVal value As String)
            mCurrentBrowserPage = value
        End Set
    End Property

    Private Sub DataEntry_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sz As SizeF
        ' The design-time fonts are captured first, so that each group of controls can be given a
        ' new font at the scaled size further down.
        Dim textFont As Font = txtDataEntry.Font
        Dim keyFont As Font = lab1.Font
        Dim labelFont As Font = lab1T.Font
        Dim buttonFont As Font = btnRed.Font

        RegionaliseButton(btnRed, "dataEntryRed")
        RegionaliseButton(btnGreen, "dataEntryGreen")
        RegionaliseButton(btnYellow, "dataEntryYellow")
        RegionaliseButton(btnBlue, "dataEntryBlue")

        Dim scaleFactor As Double
        ' The form is scaled by whichever axis limits it against a 640x480 base; for a 1920x1080
        ' working area, 3 > 2.25, so both axes scale by 2.25.
        If CSng(Screen.GetWorkingArea(Me).Width / 640) > CSng(Screen.GetWorkingArea(Me).Height / 480) Then
            'assume 16:9
            sz = New SizeF(Screen.GetWorkingArea(Me).Height / 480, Screen.GetWorkingArea(Me).Height / 480)
            Me.Scale(sz)
            ' Here scaleFactor is the scaled form height over 460 (or width over 620 in the other
            ' branch) and only drives the font sizes below.
            scaleFactor = Me.Height / 460
        Else
            'assume 4:3
            sz = New SizeF(Screen.GetWorkingArea(Me).Width / 640, Screen.GetWorkingArea(Me).Width / 640)
            Me.Scale(sz)
            scaleFactor = Me.Width / 620
        End If
        Me.Left = (Screen.GetWorkingArea(Me).Width - Me.Width) / 2
        Me.Top = (Screen.GetWorkingArea(Me).Height - Me.Height) / 2
        ' The setting is a percentage, so the default of 80 gives an opacity of 0.8.
        Me.Opacity = tfbSettings.GetIntegerSetting("dataEntryPageOpacity", 80) / 100

        Dim newFont As Font
        ' CInt rounds the scaled size to whole points, e.g. 10pt * 2.25 = 22.5 becomes 22 under
        ' banker's rounding.
        newFont = New Font(textFont.FontFamily, CInt(textFont.SizeInPoints * scaleFactor), textFont.Style)
        txtDataEntry.Font = newFont

        newFont = New Font(keyFont.FontFamily, CInt(keyFont.SizeInPoints * scaleFactor), keyFont.Style)
        lab1.Font = newFont
        lab2.Font = newFont
        lab3.Font = newFont
        lab4.Font = newFont
        lab5.Font = newFont
        lab6.Font = newFont
        lab7.Font = newFont
        lab8.Font = newFont
        lab9.Font = newFont
        lab0.Font = newFont

        newFont = New Font(labelFont.FontFamily, CInt(labelFont.SizeInPoints * scaleFactor), labelFont.Style)
        lab1T.Font = newFont
        lab2T.Font = newFont
        lab3T.Font = newFont
        lab4T.Font = newFont
        lab5T.Font = newFont
        lab6T.Font = newFont
        lab7T.Font = newFont
        lab8T.Font = newFont
        lab9T.Font = newFont
        lab0T.Font = newFont

        newFont = New Font(buttonFont.FontFamily, CInt(buttonFont.SizeInPoints * scaleFactor), buttonFont.Style)
        btnRed.Font = newFont
        btnGreen.Font = newFont
        btnYellow.Font = newFont
        btnBlue.Font = newFont

        ' The labels show register 1 before any key is pressed.
        UpdateKeys(currentRegister)
        ' Milliseconds without a press before an open multi-tap cycle closes; after that, the same
        ' key starts a new letter.
        timerCycle.Interval = tfbSettings.GetIntegerSetting("keyCycleInterval", 2000)
        Me.Focus()
        ' The remote is registered against this form's handle; this is repeated after every modal
        ' child (help, history) closes.
        MceRemote.Initialize(Me.Handle, 0)

        txtDataEntry.Text = mInitialValue
    End Sub

    ''' <summary>
    ''' Wired to the form, the buttons and the text box, so keys act the same whichever control has
    ''' focus.
    ''' </summary>
    Private Sub DataEntry_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown, btnRed.KeyDown, btnGreen.KeyDown, btnYellow.KeyDown, btnBlue.KeyDown, txtDataEntry.KeyDown
        ' Modifier keys pressed alone produce no action.
        If e.KeyCode = Keys.ShiftKey Then Exit Sub
        If e.KeyCode = Keys.Menu Then Exit Sub
        If e.KeyCode = Keys.ControlKey Then Exit Sub

        ' The Keys enum name is the lookup key; Back is renamed, and Shift+D8 and Shift+D3 become
        ' Star and Hash before the settings lookup.
        Dim keyName As String = e.KeyCode.ToString()
        Dim actionToTake As String
        Select Case keyName
            Case "Back"
                keyName = "Backspace"
            Case "D8"
                If e.Shift Then keyName = "Star"
            Case "D3"
                If e.Shift Then keyName = "Hash"
        End Select

        ' A mapped action wins over every built-in handling. "Send" followed by text forwards the
        ' rest to SendKeys, e.g. "Send{TAB}" sends "{TAB}"; any other action goes through the
        ' remote handler, which also resets the key cycle.
        actionToTake = tfbSettings.LookupValue("actionToTake", keyName)
        If actionToTake <> "" Then
            If actionToTake.StartsWith("Send") AndAlso actionToTake.Length > 4 Then
                My.Computer.Keyboard.SendKeys(actionToTake.Substring(4))
            Else
                MceRemote_ButtonPressed(actionToTake)
            End If
            e.SuppressKeyPress = True
            Exit Sub
        End If

        If keyName = "Star" Then
            InsertTextIntoBox("*")
            e.SuppressKeyPress = True
            Exit Sub
        End If
        If keyName = "Hash" Then
            InsertTextIntoBox("#")
            e.SuppressKeyPress = True
            Exit Sub
        End If

        ' Enter accepts the text exactly as the green button does.
        If e.KeyCode = Keys.Enter Then
            btnGreen.PerformClick()
        ElseIf e.KeyCode = Keys.PageUp Then
            RegisterUp()
            e.SuppressKeyPress = True
        ElseIf e.KeyCode = Keys.PageDown Then
            RegisterDown()
            e.SuppressKeyPress = True
        ElseIf e.KeyCode = Keys.Escape Then
            ' Escape on an empty box cancels; otherwise it deletes one character by sending a
            ' backspace.
            If txtDataEntry.Text = "" Then
                btnRed.PerformClick()
            Else
                My.Computer.Keyboard.SendKeys("{BACKSPACE}")
            End If
        ElseIf e.KeyCode.ToString >= "D0" AndAlso e.KeyCode.ToString <= "D9" Then
            ProcessNumber(e.KeyCode.ToString.Substring(1))
            e.SuppressKeyPress = True
        ElseIf e.KeyCode = Keys.F1 Then
            'F1 = show help
            ShowHelp("dataEntryHelp")
            MceRemote.Initialize(Me.Handle, 0)
            e.SuppressKeyPress = True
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
                Case Keys.F5
                    btnBlue.PerformClick()
                    e.SuppressKeyPress = True
                Case Keys.F7
                    RegisterUp()
                    e.SuppressKeyPress = True
                Case Keys.F8
                    RegisterDown()
                    e.SuppressKeyPress = True
                Case Keys.F9
                    'F9 (Back) = close, without returning a value
                    mReturnedValue = ""
                    Me.Close()
                    e.SuppressKeyPress = True
                Case Keys.F11
                    My.Computer.Keyboard.SendKeys("+{TAB}")
                    e.SuppressKeyPress = True
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Digits are marked handled here so the text box does not also insert the raw digit next to
    ''' the letter ProcessNumber wrote.
    ''' </summary>
    Private Sub DataEntry_Keypress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress, txtDataEntry.KeyPress
        Select Case e.KeyChar.ToString
            Case "0" To "9"
                e.Handled = True
        End Select
    End Sub

    Protected Overrides Sub WndProc(ByRef msg As Message)
        ' Messages are offered to the remote helper first; when it reports them handled, the base
        ' window procedure never sees them.
        If MceRemote.WndProcHandler(msg.Msg, msg.LParam, tfbSettings, "") Then Exit Sub
        MyBase.WndProc(msg)
    End Sub

    ''' <summary>
    ''' Back, Menu and Stop all close with an empty value, which is distinct from the red button's
    ''' cancel marker; ZoomOut and ZoomIn do nothing.
    ''' </summary>
    Private Sub MceRemote_ButtonPressed(ByVal actionToTake As String) Handles MceRemote.ButtonPressed
        Select Case actionToTake
            Case "Help"
                ShowHelp("dataEntryHelp")
                MceRemote.Initialize(Me.Handle, 0)
            Case "PageUp"
                RegisterUp()
            Case "PageDown"
                RegisterDown()
            Case "Back"
                mReturnedValue = ""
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
                mReturnedValue = ""
                Me.Close()
            Case "ZoomOut"
            Case "ZoomIn"
            Case "Tab"
                My.Computer.Keyboard.SendKeys("{TAB}")
            Case "BackTab"
                My.Computer.Keyboard.SendKeys("+{TAB}")
            Case "Stop"
                mReturnedValue = ""
                Me.Close()
        End Select
        ' Every remote action ends the multi-tap cycle, so the next digit inserts a new letter.
        ResetKeyCycle()
    End Sub

    Private Sub btnRed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRed.Click
        ' The marker lets the caller tell an explicit cancel apart from the empty value returned
        ' by Back.
        mReturnedValue = "+++Cancelled+++"
        Me.Close()
    End Sub

    ''' <summary>
    ''' Each button swaps its colours while focused so the focused one stands out; LostFocus
    ''' restores them.
    ''' </summary>
    Private Sub btnRed_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.GotFocus
        btnRed.ForeColor = Color.Red
        btnRed.BackColor = Color.White
    End Sub

    Private Sub btnRed_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.LostFocus
        btnRed.ForeColor = Color.White
        btnRed.BackColor = Color.Red
    End Sub

    Private Sub btnBlue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBlue.Click
        ' The history dialog is disposed only after its ReturnValue has been read.
        Dim dataHist As UseDataHistory = New UseDataHistory
        Dim newItem As String = ""
        With dataHist
            .CurrentBrowserPage = mCurrentBrowserPage
            .ShowDialog()
            newItem = .ReturnValue
            .Dispose()

            MceRemote.Initialize(Me.Handle, 0)
        End With

        ' An empty pick from history leaves the text untouched.
        If newItem = "" Then
            Exit Sub
        End If

        ' The item goes in at the caret without replacing any selection; e.g. "abcdef" with the
        ' caret at 3 and "xy" gives "abcxydef" with the caret at 5.
        Dim caretPosition As Integer
        caretPosition = txtDataEntry.SelectionStart
        If caretPosition = txtDataEntry.Text.Length Then
            txtDataEntry.Text &= newItem
            txtDataEntry.SelectionStart = txtDataEntry.Text.Length   'for consistency
        ElseIf caretPosition = 0 Then
            txtDataEntry.Text = newItem & txtDataEntry.Text
            txtDataEntry.SelectionStart = newItem.Length
        Else
            txtDataEntry.Text = txtDataEntry.Text.Substring(0, caretPosition) & newItem & txtDataEntry.Text.Substring(caretPosition)
            txtDataEntry.SelectionStart = caretPosition + newItem.Length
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

    Private Sub btnGreen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGreen.Click
        mReturnedValue = txtDataEntry.Text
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

    ''' <summary>
    ''' Inserts CRLF at the caret, and the caret moves two positions to sit after both characters.
    ''' </summary>
    Private Sub btnYellow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnYellow.Click
        Dim caretPosition As Integer
        caretPosition = txtDataEntry.SelectionStart
        If caretPosition = txtDataEntry.Text.Length Then
            txtDataEntry.Text &= vbCrLf
            txtDataEntry.SelectionStart = txtDataEntry.Text.Length
        ElseIf caretPosition = 0 Then
            txtDataEntry.Text = vbCrLf & txtDataEntry.Text
            txtDataEntry.SelectionStart = 2
        Else
            txtDataEntry.Text = txtDataEntry.Text.Substring(0, caretPosition) & vbCrLf & txtDataEntry.Text.Substring(caretPosition)
            txtDataEntry.SelectionStart = caretPosition + 2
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

    Public Sub RegisterUp()
        ' Wraps forward: with a count of 3, register 3 is reset to 0 and then incremented to 1.
        If currentRegister >= tfbSettings.GetIntegerSetting("keysDataEntry/registerCount") Then currentRegister = 0
        currentRegister += 1
        UpdateKeys(currentRegister)
    End Sub

    Public Sub RegisterDown()
        ' Wraps backward: register 1 becomes count+1 and then count after the decrement.
        If currentRegister <= 1 Then currentRegister = tfbSettings.GetIntegerSetting("keysDataEntry/registerCount") + 1
        currentRegister -= 1
        UpdateKeys(currentRegister)
    End Sub

    ''' <summary>
    ''' Fills the ten letter labels from the settings for the given register, with ampersands
    ''' doubled so the Label does not treat them as mnemonic prefixes; ProcessNumber reverses the
    ''' doubling when reading letters back.
    ''' </summary>
    Public Sub UpdateKeys(ByVal RegisterToShow As Integer)
        lab1T.Text = tfbSettings.GetStringSetting("keysDataEntry/key1Reg" & RegisterToShow.ToString).Replace("&", "&&")
        lab2T.Text = tfbSettings.GetStringSetting("keysDataEntry/key2Reg" & RegisterToShow.ToString).Replace("&", "&&")
        lab3T.Text = tfbSettings.GetStringSetting("keysDataEntry/key3Reg" & RegisterToShow.ToString).Replace("&", "&&")
        lab4T.Text = tfbSettings.GetStringSetting("keysDataEntry/key4Reg" & RegisterToShow.ToString).Replace("&", "&&")
        lab5T.Text = tfbSettings.GetStringSetting("keysDataEntry/key5Reg" & RegisterToShow.ToString).Replace("&", "&&")
        lab6T.Text = tfbSettings.GetStringSetting("keysDataEntry/key6Reg" & RegisterToShow.ToString).Replace("&", "&&")
        lab7T.Text = tfbSettings.GetStringSetting("keysDataEntry/key7Reg" & RegisterToShow.ToString).Replace("&", "&&")
        lab8T.Text = tfbSettings.GetStringSetting("keysDataEntry/key8Reg" & RegisterToShow.ToString).Replace("&", "&&")
        lab9T.Text = tfbSettings.GetStringSetting("keysDataEntry/key9Reg" & RegisterToShow.ToString).Replace("&", "&&")
        lab0T.Text = tfbSettings.GetStringSetting("keysDataEntry/key0Reg" & RegisterToShow.ToString).Replace("&", "&&")
    End Sub

    ''' <summary>
    ''' Restores the idle look, yellow labels and a white box, which is the visual cue that no
    ''' letter is pending.
    ''' </summary>
    Public Sub ResetKeyCycle()
        timerCycle.Enabled = False
        lastKeyEntered = ""
        currentCyclePosition = 0
        cycleKeys = False
        lab1.ForeColor = Color.Yellow
        lab2.ForeColor = Color.Yellow
        lab3.ForeColor = Color.Yellow
        lab4.ForeColor = Color.Yellow
        lab5.ForeColor = Color.Yellow
        lab6.ForeColor = Color.Yellow
        lab7.ForeColor = Color.Yellow
        lab8.ForeColor = Color.Yellow
        lab9.ForeColor = Color.Yellow
        lab0.ForeColor = Color.Yellow
        lab1T.ForeColor = Color.Yellow
        lab2T.ForeColor = Color.Yellow
        lab3T.ForeColor = Color.Yellow
        lab4T.ForeColor = Color.Yellow
        lab5T.ForeColor = Color.Yellow
        lab6T.ForeColor = Color.Yellow
        lab7T.ForeColor = Color.Yellow
        lab8T.ForeColor = Color.Yellow
        lab9T.ForeColor = Color.Yellow
        lab0T.ForeColor = Color.Yellow
        txtDataEntry.BackColor = Color.White
    End Sub

    Private Sub timerCycle_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerCycle.Tick
        ResetKeyCycle()
    End Sub

    Public Sub ProcessNumber(ByVal inputChar As Object)
        ' inputChar is a single digit; the matching "labNT" label holds that key's letters, and an
        ' empty label makes the key do nothing.
        If CType(Me.Controls("lab" & inputChar & "T"), Label).Text = "" Then
            'there's no data to process
        Else
            ' The timer is stopped here and re-enabled below, which restarts its interval on each
            ' press.
            timerCycle.Enabled = False
            Dim currentSelectionPoint As Integer
            currentSelectionPoint = txtDataEntry.SelectionStart
            ' A selection is deleted first, so the typed letter replaces it.
            If txtDataEntry.SelectionLength > 0 Then
                txtDataEntry.Text = txtDataEntry.Text.Substring(0, currentSelectionPoint) & txtDataEntry.Text.Substring(currentSelectionPoint + txtDataEntry.SelectionLength)
                txtDataEntry.SelectionStart = currentSelectionPoint
            End If

            Dim charToDisplay As String = ""
            ' Same key again with the caret past the start: advance through the key's letters and
            ' wrap, e.g. "abc" gives a, b, c, a, then overwrite the character just before the
            ' caret.
            If cycleKeys AndAlso lastKeyEntered = inputChar AndAlso txtDataEntry.SelectionStart > 0 Then
                currentCyclePosition += 1
                If currentCyclePosition >= CType(Me.Controls("lab" & inputChar & "T"), Label).Text.Replace("&&", "&").Length Then currentCyclePosition = 0
                charToDisplay = CType(Me.Controls("lab" & inputChar & "T"), Label).Text.Replace("&&", "&").Substring(currentCyclePosition, 1)

                ' The character before the caret is replaced in one of three ways, depending on
                ' whether the caret sits after the first character, at the end or in the middle.
                If currentSelectionPoint = 1 Then
                    txtDataEntry.Text = charToDisplay & txtDataEntry.Text.Substring(1)
                    txtDataEntry.SelectionStart = 1    ' for consistency
                ElseIf currentSelectionPoint = txtDataEntry.Text.Length Then
                    txtDataEntry.Text = txtDataEntry.Text.Substring(0, txtDataEntry.Text.Length - 1) & charToDisplay
                    txtDataEntry.SelectionStart = txtDataEntry.Text.Length      ' for consistency
                Else
                    txtDataEntry.Text = txtDataEntry.Text.Substring(0, currentSelectionPoint - 1) & charToDisplay & txtDataEntry.Text.Substring(currentSelectionPoint)
                    txtDataEntry.SelectionStart = currentSelectionPoint
                End If
            Else
                ' A new key, or a closed cycle, inserts the key's first letter at the caret and
                ' restarts the cycle position.
                charToDisplay = CType(Me.Controls("lab" & inputChar & "T"), Label).Text.Substring(0, 1)
                currentCyclePosition = 0

                If currentSelectionPoint = txtDataEntry.Text.Length Then
                    txtDataEntry.Text &= charToDisplay
                    txtDataEntry.SelectionStart = txtDataEntry.Text.Length
                ElseIf currentSelectionPoint = 0 Then
                    txtDataEntry.Text = charToDisplay & txtDataEntry.Text
                    txtDataEntry.SelectionStart = 1      ' for consistency
                Else
                    txtDataEntry.Text = txtDataEntry.Text.Substring(0, currentSelectionPoint) & charToDisplay & txtDataEntry.Text.Substring(currentSelectionPoint)
                    txtDataEntry.SelectionStart = currentSelectionPoint + 1
                End If
            End If

            lastKeyEntered = inputChar
            ' Only keys with more than one letter open a cycle, tinting the box and highlighting
            ' the key; single-letter keys insert once, and the next press adds another letter.
            If CType(Me.Controls("lab" & inputChar & "T"), Label).Text.Replace("&&", "&").Length > 1 Then
                txtDataEntry.BackColor = Color.LemonChiffon
                HighlightKey(inputChar)
                cycleKeys = True
                timerCycle.Enabled = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Used for * and #; the cycle is reset first so that a following digit starts a fresh letter
    ''' rather than overwriting this character.
    ''' </summary>
    Public Sub InsertTextIntoBox(ByVal InputChar As String)
        ResetKeyCycle()
        Dim caretPosition As Integer
        caretPosition = txtDataEntry.SelectionStart
        If txtDataEntry.SelectionLength > 0 Then
            txtDataEntry.Text = txtDataEntry.Text.Substring(0, caretPosition) & txtDataEntry.Text.Substring(caretPosition + txtDataEntry.SelectionLength)
            txtDataEntry.SelectionStart = caretPosition
        End If
        ' Insertion works like ProcessNumber's new-letter branch, placing the caret just after the
        ' inserted character.
        If caretPosition = txtDataEntry.Text.Length Then
            txtDataEntry.Text &= InputChar
            txtDataEntry.SelectionStart = txtDataEntry.Text.Length  'for consistency
        ElseIf caretPosition = 0 Then
            txtDataEntry.Text = InputChar & txtDataEntry.Text
            txtDataEntry.SelectionStart = 1     'for consistency
        Else
            txtDataEntry.Text = txtDataEntry.Text.Substring(0, caretPosition) & InputChar & txtDataEntry.Text.Substring(caretPosition)
            txtDataEntry.SelectionStart = caretPosition + 1
        End If
    End Sub

    ''' <summary>
    ''' Turns the pressed key's two labels white and every other key's labels yellow, showing which
    ''' key is cycling.
    ''' </summary>
    Public Sub HighlightKey(ByVal KeyToHighLight As Integer)
        For lp As Integer = 0 To 9
            If lp = KeyToHighLight Then
                CType(Me.Controls("lab" & lp.ToString & "T"), Label).ForeColor = Color.White
                CType(Me.Controls("lab" & lp.ToString), Label).ForeColor = Color.White
            Else
                CType(Me.Controls("lab" & lp.ToString & "T"), Label).ForeColor = Color.Yellow
                CType(Me.Controls("lab" & lp.ToString), Label).ForeColor = Color.Yellow
            End If
        Next
    End Sub

End Class
