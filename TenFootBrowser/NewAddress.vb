''' <summary>
''' Collects a line of text, such as an address, from a remote or keyboard using a phone-style
''' keypad where each digit key holds a string of characters read from settings for the current
''' register. A digit press inserts the first character of its key; pressing the same key again
''' before timerCycle fires replaces that character with the next one, and the timer or any other
''' action ends the cycle. Keyboard input is mapped in NewAddress_KeyDown, and remote input arrives
''' through WndProc and MceRemote_ButtonPressed, which both drive the four coloured buttons. The
''' caller sets LastAddress before the form loads and reads ReturnValue after it closes: the typed
''' text, an empty string on cancel, or a marker after the text is saved as a fragment.
''' </summary>
Public Class NewAddress
    ''' <summary>
    ''' 1-based index of the register whose characters are shown on the digit labels; RegisterUp and
    ''' RegisterDown wrap it between 1 and the configured register count.
    ''' </summary>
    Private currentRegister As Integer = 1
    ''' <summary>
    ''' Digit of the previous ProcessNumber call, compared with the next digit to decide between
    ''' cycling the last character and inserting a new one.
    ''' </summary>
    Private lastKeyEntered As String = ""
    ''' <summary>
    ''' Index into the pressed key's character string of the character now sitting left of the
    ''' cursor while cycling.
    ''' </summary>
    Private currentCyclePosition As Integer = 0
    ''' <summary>
    ''' True while a multi-character key is in cycling mode; set by ProcessNumber and cleared by
    ''' ResetKeyCycle.
    ''' </summary>
    Private cycleKeys As Boolean = False
    ''' <summary>
    ''' Result read by the caller after the form closes; every cancel path clears it.
    ''' </summary>
    Private mReturnValue As String = ""
    Private mLastAddress As String = ""

    Public ReadOnly Property ReturnValue() As String
        Get
            Return mReturnValue
        End Get
    End Property

    ''' <summary>
    ''' Must be set before the form loads, because the Load handler reads it once to choose the
    ''' green button caption.
    ''' </summary>
    Public Property LastAddress() As String
        Get
            Return mLastAddress
        End Get
        Set(ByVal value As String)
            mLastAddress = value
        End Set
    End Property


    ''' <summary>
    ''' Form.Scale resizes the form and its controls but leaves fonts alone, so the original fonts
    ''' are captured first and each group gets a new font sized by scaleFactor.
    ''' </summary>
    Private Sub NewAddress_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim runTimeSize As Drawing.SizeF
        Dim fnt As System.Drawing.Font = Me.txtDataEntry.Font
        Dim keyFont As System.Drawing.Font = Me.lab1.Font
        Dim labelFont As System.Drawing.Font = Me.lab1T.Font
        Dim buttonFont As System.Drawing.Font = Me.btnRed.Font
        Dim scaleFactor As Double

        RegionaliseButton(btnRed, "newAddressRed")
        RegionaliseButton(btnYellow, "newAddressYellow")
        RegionaliseButton(btnBlue, "newAddressBlue")
        ' txtDataEntry_TextChanged keeps this caption in step afterwards; here the box is still
        ' empty, so only LastAddress matters.
        If Me.LastAddress <> "" Then
            btnGreen.Text = RegionaliseText("newAddress1", "Get previous address")
        Else
            btnGreen.Text = RegionaliseText("newAddress2", "Go")
        End If

        ' Get the working area
        Dim workingArea As Rectangle
        workingArea = Screen.GetWorkingArea(Me)
        ' Picks the smaller of the two ratios against a 640x480 layout, so the scaled form fits
        ' both ways. For a 1920x1040 working area the ratios are 3.0 and about 2.17, so the height
        ' branch scales by about 2.17.
        If CSng(workingArea.Width / 640) > CSng(Screen.GetWorkingArea(Me).Height / 480) Then
            ' Scale to the height of the screen, based on 640x480
            runTimeSize = New Drawing.SizeF( _
                Screen.GetWorkingArea(Me).Height / 480, _
                Screen.GetWorkingArea(Me).Height / 480)
            Me.Scale(runTimeSize)
            ' scaleFactor comes from the form's size after scaling, against a 460 high or 620 wide
            ' baseline, and is used only for font sizes below.
            scaleFactor = Me.Height / 460
        Else
            ' Scale to the width
            runTimeSize = New Drawing.SizeF( _
                Screen.GetWorkingArea(Me).Width / 640, _
                Screen.GetWorkingArea(Me).Width / 640)
            Me.Scale(runTimeSize)
            scaleFactor = Me.Width / 620
        End If
        'Put the window into the middle of the screen
        Me.Left = ((Screen.GetWorkingArea(Me).Width - Me.Width) / 2)
        Me.Top = ((Screen.GetWorkingArea(Me).Height - Me.Height) / 2)
        ' The setting is a percentage, so the default of 80 gives an opacity of 0.8.
        Me.Opacity = Module1.tfbSettings.GetIntegerSetting("newAddressPageOpacity", 80) / 100


        ' CInt rounds the scaled size to a whole point size; for example a 12 point font with a
        ' scaleFactor of 2 becomes 24 point.
        fnt = New System.Drawing.Font(fnt.FontFamily, CInt(fnt.SizeInPoints * scaleFactor), fnt.Style)
        Me.txtDataEntry.Font = fnt
        ' One font object is shared by all ten digit labels, and another below by all ten
        ' character labels.
        fnt = New System.Drawing.Font(keyFont.FontFamily, CInt(keyFont.SizeInPoints * scaleFactor), keyFont.Style)
        Me.lab1.Font = fnt
        Me.lab2.Font = fnt
        Me.lab3.Font = fnt
        Me.lab4.Font = fnt
        Me.lab5.Font = fnt
        Me.lab6.Font = fnt
        Me.lab7.Font = fnt
        Me.lab8.Font = fnt
        Me.lab9.Font = fnt
        Me.lab0.Font = fnt
        fnt = New System.Drawing.Font(labelFont.FontFamily, CInt(labelFont.SizeInPoints * scaleFactor), labelFont.Style)
        Me.lab1T.Font = fnt
        Me.lab2T.Font = fnt
        Me.lab3T.Font = fnt
        Me.lab4T.Font = fnt
        Me.lab5T.Font = fnt
        Me.lab6T.Font = fnt
        Me.lab7T.Font = fnt
        Me.lab8T.Font = fnt
        Me.lab9T.Font = fnt
        Me.lab0T.Font = fnt
        fnt = New System.Drawing.Font(buttonFont.FontFamily, CInt(buttonFont.SizeInPoints * scaleFactor), buttonFont.Style)
        Me.btnRed.Font = fnt
        Me.btnGreen.Font = fnt
        Me.btnYellow.Font = fnt
        Me.btnBlue.Font = fnt

        'Initialise keys
        UpdateKeys(currentRegister)
        ' Interval in milliseconds that a multi-character key stays in cycling mode after a press;
        ' default 2000.
        timerCycle.Interval = tfbSettings.GetIntegerSetting("keyCycleInterval", 2000)
        Me.Focus()
        ' Registers this form's handle so that remote input reaches WndProc; it is called again
        ' after each child dialog or help page closes.
        MceRemote.Initialize(Me.Handle, 0)
    End Sub

    ''' <summary>
    ''' Attached to the form and to every control that can take focus, so keys are handled whichever
    ''' control has focus.
    ''' </summary>
    Private Sub NewAddress_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown, txtDataEntry.KeyDown, btnGreen.KeyDown, btnBlue.KeyDown, btnYellow.KeyDown, btnRed.KeyDown
        Dim strKey As String
        Dim actionToTake As String

        ' Modifier keys pressed on their own are ignored, so the later event for the combined key,
        ' such as Shift with D8, is the one that is handled.
        If e.KeyCode = Keys.ShiftKey Then Exit Sub
        If e.KeyCode = Keys.Menu Then Exit Sub
        If e.KeyCode = Keys.ControlKey Then Exit Sub

        ' Key names come from the Keys enum, for example "D8" for the top-row 8 or "Back" for
        ' backspace; Shift with 8 and Shift with 3 become "Star" and "Hash".
        strKey = e.KeyCode.ToString
        If strKey = "Back" Then
            strKey = "Backspace"
        ElseIf strKey = "D8" And e.Shift = True Then
            strKey = "Star"
        ElseIf strKey = "D3" And e.Shift = True Then
            strKey = "Hash"
        End If
        ' A configured action for the key name takes priority over all built-in handling below. An
        ' action such as "Send{TAB}" passes "{TAB}" to SendKeys; an exact "Send" or any other
        ' action goes to the same handler as remote buttons.
        actionToTake = tfbSettings.LookupValue("actionToTake", strKey)
        If actionToTake <> "" Then
            If actionToTake.StartsWith("Send") = True _
            And actionToTake.Length > 4 Then
                My.Computer.Keyboard.SendKeys(actionToTake.Substring(4))
            Else
                MceRemote_ButtonPressed(actionToTake)
            End If
            e.SuppressKeyPress = True
            Exit Sub
        End If

        If strKey = "Star" Then
            InsertTextIntoBox("*")
            e.SuppressKeyPress = True
            Exit Sub
        End If
        If strKey = "Hash" Then
            InsertTextIntoBox("#")
            e.SuppressKeyPress = True
            Exit Sub
        End If

        ' Enter is not suppressed, so only the green button's behaviour is added.
        If e.KeyCode = Keys.Enter Then
            btnGreen.PerformClick()
            Exit Sub
        End If
        If e.KeyCode = Keys.PageUp Then
            RegisterUp()
            e.SuppressKeyPress = True
            Exit Sub
        End If
        If e.KeyCode = Keys.PageDown Then
            RegisterDown()
            e.SuppressKeyPress = True
            Exit Sub
        End If

        ' Escape cancels only on an empty box; otherwise it deletes one character by sending a
        ' backspace.
        If e.KeyCode = Keys.Escape Then
            If txtDataEntry.Text = "" Then
                btnRed.PerformClick()
                Exit Sub
            Else
                My.Computer.Keyboard.SendKeys("{BACKSPACE}")
                Exit Sub
            End If
        End If

        If e.KeyCode = Keys.F1 Then
            ShowHelp("newAddressHelp")
            MceRemote.Initialize(Me.Handle, 0)
            Exit Sub
        End If

        ' Deal with numeric key presses
        If e.KeyCode.ToString >= "D0" And e.KeyCode.ToString <= "D9" Then
            ProcessNumber(e.KeyCode.ToString.Substring(1))
            e.SuppressKeyPress = True

        ElseIf e.Shift = True Then
            Select Case e.KeyCode
                Case Keys.F2
                    mReturnValue = ""
                    Me.Close()
                    e.SuppressKeyPress = True
                Case Keys.F3
                    btnGreen.PerformClick()
                    e.SuppressKeyPress = True
                Case Keys.F4
                    AddFragment()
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
                    mReturnValue = ""
                    Me.Close()
                    e.SuppressKeyPress = True
                Case Keys.F11
                    My.Computer.Keyboard.SendKeys("+{TAB}")
                    e.SuppressKeyPress = True
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Stops the digit character from also being typed into the box, since digits are turned into
    ''' keypad characters by ProcessNumber; digits that arrive without passing that range test, such
    ''' as number pad digits, are dropped.
    ''' </summary>
    Private Sub NewAddress_Keypress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress, txtDataEntry.KeyPress
        If e.KeyChar.ToString >= "0" And e.KeyChar.ToString <= "9" Then
            e.Handled = True
        End If
    End Sub

    Protected Overrides Sub WndProc(ByRef msg As System.Windows.Forms.Message)
        ' Each message is first offered to the remote handler with the settings; only when it
        ' reports the message as not handled does normal window processing run.
        If MceRemote.WndProcHandler(msg.Msg, msg.LParam, Module1.tfbSettings, "") = False Then
            ' Not handled by me
            MyBase.WndProc(msg)
        End If
    End Sub

    ''' <summary>
    ''' Receives actions both from the remote and from the keyboard lookup in NewAddress_KeyDown.
    ''' Back, Menu and Stop all cancel with an empty result, and unknown actions do nothing.
    ''' </summary>
    Private Sub MceRemote_ButtonPressed(ByVal actionToTake As String) Handles MceRemote.ButtonPressed
        Select Case actionToTake
            Case "Help"
                ShowHelp("newAddressHelp")
                MceRemote.Initialize(Me.Handle, 0)
            Case "PageUp"
                RegisterUp()
            Case "PageDown"
                RegisterDown()
            Case "Back"
                mReturnValue = ""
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
                mReturnValue = ""
                Me.Close()
            Case "ZoomOut", "ZoomIn"
                ' Do nothing
            Case "Tab"
                My.Computer.Keyboard.SendKeys("{TAB}")
            Case "BackTab"
                My.Computer.Keyboard.SendKeys("+{TAB}")
            Case "Stop"
                mReturnValue = ""
                Me.Close()
        End Select
        ' Every action, including the zoom actions and unknown ones, ends key cycling, so the next
        ' digit inserts a new character instead of changing the last one.
        ResetKeyCycle()
    End Sub

#Region "Button handlers"

    ''' <summary>
    ''' Red is the cancel button; the caller sees an empty ReturnValue.
    ''' </summary>
    Private Sub btnRed_Click(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles btnRed.Click
        Me.Close()
        mReturnValue = ""
    End Sub
    Private Sub btnRed_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRed.GotFocus
        ' Focus swaps the foreground and background colours so the focused button stands out
        ' during remote navigation; LostFocus restores them.
        btnRed.ForeColor = Drawing.Color.Red
        btnRed.BackColor = Drawing.Color.White
    End Sub
    Private Sub btnRed_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRed.LostFocus
        btnRed.ForeColor = Drawing.Color.White
        btnRed.BackColor = Drawing.Color.Red
    End Sub

    ''' <summary>
    ''' Opens the fragment chooser modally and merges the chosen text into the box; an empty result
    ''' leaves the box unchanged.
    ''' </summary>
    Private Sub btnBlue_Click(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles btnBlue.Click
        Dim myChildForm As New UseFragment
        Dim newText As String
        Dim initialPosition As Integer

        ' Show the child form
        With myChildForm
            .ShowDialog()
            ' Extract value from child form
            newText = .ReturnValue
            .Dispose()
        End With

        ' The child dialog took over remote input, so this form's handle is registered again.
        MceRemote.Initialize(Me.Handle, 0)
        initialPosition = txtDataEntry.SelectionStart
        ' Inject text into data value
        If newText <> "" Then
            If newText.Contains("+++") = True Then
                txtDataEntry.Text = newText.Replace("+++", txtDataEntry.Text)
                txtDataEntry.SelectionStart = txtDataEntry.Text.Length
            Else
                If initialPosition = 0 Then
                    ' We were at the start of a word, so insert the text at the beginning
                    txtDataEntry.Text = newText & txtDataEntry.Text
                    txtDataEntry.SelectionStart = newText.Length
                Else
                    ' Compares against the length of the text before any change, so the
                    ' end-of-text case appends without removing anything.
                    If initialPosition = txtDataEntry.Text.Length Then
                        ' We were already at the end, so don't strip any characters
                        txtDataEntry.Text &= newText
                        txtDataEntry.SelectionStart = txtDataEntry.Text.Length
                    Else
                        ' We're part way in, so strip a letter to the left of where we started.
                        txtDataEntry.Text = txtDataEntry.Text.Substring(0, initialPosition - 1) & newText & txtDataEntry.Text.Substring(initialPosition)
                        ' With "abc" and the cursor at 2, the fragment "XY" replaces the "b" left
                        ' of the cursor to give "aXYc", and the cursor moves to 3.
                        txtDataEntry.SelectionStart = initialPosition - 1 + newText.Length
                    End If
                End If
            End If
        End If

    End Sub
    Private Sub btnBlue_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBlue.GotFocus
        btnBlue.ForeColor = Drawing.Color.Blue
        btnBlue.BackColor = Drawing.Color.White
    End Sub
    Private Sub btnBlue_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBlue.LostFocus
        btnBlue.ForeColor = Drawing.Color.White
        btnBlue.BackColor = Drawing.Color.Blue
    End Sub

    Private Sub btnGreen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGreen.Click
        ' With a previous address and an empty box, the first press only fills the box; a second
        ' press returns that text and closes.
        If mLastAddress <> "" And txtDataEntry.Text = "" Then
            txtDataEntry.Text = mLastAddress
            txtDataEntry.SelectionStart = txtDataEntry.Text.Length
            Exit Sub
        End If
        mReturnValue = txtDataEntry.Text
        Me.Close()
    End Sub
    Private Sub btnGreen_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGreen.GotFocus
        btnGreen.ForeColor = Drawing.Color.Green
        btnGreen.BackColor = Drawing.Color.White
    End Sub
    Private Sub btnGreen_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGreen.LostFocus
        btnGreen.ForeColor = Drawing.Color.White
        btnGreen.BackColor = Drawing.Color.Green
    End Sub

    Private Sub btnYellow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnYellow.Click
        AddFragment()
    End Sub
    Private Sub btnYellow_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnYellow.GotFocus
        btnYellow.ForeColor = Drawing.Color.Black
        btnYellow.BackColor = Drawing.Color.White
    End Sub
    Private Sub btnYellow_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnYellow.LostFocus
        btnYellow.ForeColor = Drawing.Color.Black
        btnYellow.BackColor = Drawing.Color.Yellow
    End Sub

#End Region

    Private Sub txtDataEntry_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDataEntry.TextChanged
        ' The caption offers the previous address only while the box is empty.
        If LastAddress <> "" And txtDataEntry.Text = "" Then
            btnGreen.Text = RegionaliseText("newAddress1", "Get previous address")
        Else
            btnGreen.Text = RegionaliseText("newAddress2", "Go")
        End If
    End Sub

#Region "Register shifting"

    Public Sub RegisterUp()
        ' Wraps past the last register back to 1; with a register count of 3, moving up from 3
        ' resets to 0 and then increments to 1.
        If currentRegister >= tfbSettings.GetIntegerSetting("keysAddress/registerCount") Then
            currentRegister = 0
        End If
        currentRegister += 1
        UpdateKeys(currentRegister)
    End Sub


    Public Sub RegisterDown()
        ' Wraps below 1 to the last register; with a register count of 3, moving down from 1 sets
        ' 4 and then decrements to 3.
        If currentRegister <= 1 Then
            currentRegister = tfbSettings.GetIntegerSetting("keysAddress/registerCount") + 1
        End If
        currentRegister -= 1
        UpdateKeys(currentRegister)
    End Sub

    ''' <summary>
    ''' Reads each digit's characters from settings keys of the form
    ''' "keysAddress/key{digit}Reg{register}". Each "&amp;" is doubled so the label shows a literal
    ''' ampersand instead of treating it as a mnemonic, and ProcessNumber undoes the doubling before
    ''' counting or picking characters.
    ''' </summary>
    Public Sub UpdateKeys(ByVal RegisterToShow As Integer)
        ' Update the keys
        lab1T.Text = (tfbSettings.GetStringSetting("keysAddress/key1Reg" & RegisterToShow.ToString())).Replace("&", "&&")
        lab2T.Text = (tfbSettings.GetStringSetting("keysAddress/key2Reg" & RegisterToShow.ToString())).Replace("&", "&&")
        lab3T.Text = (tfbSettings.GetStringSetting("keysAddress/key3Reg" & RegisterToShow.ToString())).Replace("&", "&&")
        lab4T.Text = (tfbSettings.GetStringSetting("keysAddress/key4Reg" & RegisterToShow.ToString())).Replace("&", "&&")
        lab5T.Text = (tfbSettings.GetStringSetting("keysAddress/key5Reg" & RegisterToShow.ToString())).Replace("&", "&&")
        lab6T.Text = (tfbSettings.GetStringSetting("keysAddress/key6Reg" & RegisterToShow.ToString())).Replace("&", "&&")
        lab7T.Text = (tfbSettings.GetStringSetting("keysAddress/key7Reg" & RegisterToShow.ToString())).Replace("&", "&&")
        lab8T.Text = (tfbSettings.GetStringSetting("keysAddress/key8Reg" & RegisterToShow.ToString())).Replace("&", "&&")
        lab9T.Text = (tfbSettings.GetStringSetting("keysAddress/key9Reg" & RegisterToShow.ToString())).Replace("&", "&&")
        lab0T.Text = (tfbSettings.GetStringSetting("keysAddress/key0Reg" & RegisterToShow.ToString())).Replace("&", "&&")
    End Sub

#End Region

#Region "KeyCycling"

    ''' <summary>
    ''' Ends cycling mode: stops the timer, forgets the last key, restores the yellow label colours
    ''' and the white box background that ProcessNumber changed.
    ''' </summary>
    Public Sub ResetKeyCycle()
        timerCycle.Enabled = False
        lastKeyEntered = ""
        currentCyclePosition = 0
        cycleKeys = False

        lab1.ForeColor = Drawing.Color.Yellow
        lab2.ForeColor = Drawing.Color.Yellow
        lab3.ForeColor = Drawing.Color.Yellow
        lab4.ForeColor = Drawing.Color.Yellow
        lab5.ForeColor = Drawing.Color.Yellow
        lab6.ForeColor = Drawing.Color.Yellow
        lab7.ForeColor = Drawing.Color.Yellow
        lab8.ForeColor = Drawing.Color.Yellow
        lab9.ForeColor = Drawing.Color.Yellow
        lab0.ForeColor = Drawing.Color.Yellow

        lab1T.ForeColor = Drawing.Color.Yellow
        lab2T.ForeColor = Drawing.Color.Yellow
        lab3T.ForeColor = Drawing.Color.Yellow
        lab4T.ForeColor = Drawing.Color.Yellow
        lab5T.ForeColor = Drawing.Color.Yellow
        lab6T.ForeColor = Drawing.Color.Yellow
        lab7T.ForeColor = Drawing.Color.Yellow
        lab8T.ForeColor = Drawing.Color.Yellow
        lab9T.ForeColor = Drawing.Color.Yellow
        lab0T.ForeColor = Drawing.Color.Yellow

        txtDataEntry.BackColor = Drawing.Color.White
    End Sub

    ''' <summary>
    ''' Fires when the cycling interval passes with no further press, so the next press of the same
    ''' digit inserts a new character.
    ''' </summary>
    Private Sub timerCycle_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerCycle.Tick
        ResetKeyCycle()
    End Sub

    ''' <summary>
    ''' Takes the digit as a character. A key whose label is empty in the current register does
    ''' nothing, and the timer is stopped so a new press restarts the full interval.
    ''' </summary>
    Public Sub ProcessNumber(ByVal inputChar As Object)
        Dim outputChar As String
        Dim strPosition As Integer

        If Me.Controls.Item("lab" & inputChar.ToString & "T").Text = "" Then
            Exit Sub
        End If

        timerCycle.Enabled = False

        ' Get where the cursor is in the string 
        strPosition = txtDataEntry.SelectionStart

        ' Remove any selected text
        If txtDataEntry.SelectionLength > 0 Then
            txtDataEntry.Text = _
                txtDataEntry.Text.Substring(0, strPosition) & _
                txtDataEntry.Text.Substring(strPosition + txtDataEntry.SelectionLength)
            txtDataEntry.SelectionStart = strPosition
        End If

        outputChar = ""
        ' Check to see if this is part of the previous string, in which case increment the position
        If cycleKeys = True AndAlso lastKeyEntered = inputChar AndAlso txtDataEntry.SelectionStart > 0 Then
            currentCyclePosition += 1
            ' The length is taken after undoing the "&&" doubling, so the index matches the real
            ' characters and wraps to 0 past the last one.
            If currentCyclePosition >= Me.Controls.Item("lab" & inputChar.ToString & "T").Text.Replace("&&", "&").Length Then
                currentCyclePosition = 0
            End If
            outputChar = Me.Controls.Item("lab" & inputChar.ToString & "T").Text.Replace("&&", "&").Substring(currentCyclePosition, 1)
            ' The three branches each replace the character just before the cursor, for a cursor
            ' after the first character, at the end of the text, or in between.
            If strPosition = 1 Then
                ' Remove the current character and replace with the different character
                txtDataEntry.Text = outputChar & txtDataEntry.Text.Substring(1)
                txtDataEntry.SelectionStart = 1
            ElseIf strPosition = txtDataEntry.Text.Length Then
                ' Remove the current character and replace with the different character
                txtDataEntry.Text = txtDataEntry.Text.Substring(0, txtDataEntry.Text.Length - 1) & outputChar
                txtDataEntry.SelectionStart = txtDataEntry.Text.Length
            Else
                txtDataEntry.Text = txtDataEntry.Text.Substring(0, strPosition - 1) & outputChar & txtDataEntry.Text.Substring(strPosition)
                txtDataEntry.SelectionStart = strPosition
            End If
        Else
            ' A new character is always the first one on the key, inserted at the cursor, and the
            ' cycle index starts again at 0.
            outputChar = Me.Controls.Item("lab" & inputChar.ToString & "T").Text.Substring(0, 1)
            currentCyclePosition = 0
            If strPosition = txtDataEntry.Text.Length Then
                ' Just add the item to the end of the string
                txtDataEntry.Text &= outputChar
                txtDataEntry.SelectionStart = txtDataEntry.Text.Length
            ElseIf strPosition = 0 Then
                ' Add item to the beginning of the string
                txtDataEntry.Text = outputChar & txtDataEntry.Text
                txtDataEntry.SelectionStart = 1
            Else
                ' Insert the item into the string
                txtDataEntry.Text = txtDataEntry.Text.Substring(0, strPosition) & outputChar & txtDataEntry.Text.Substring(strPosition)
                txtDataEntry.SelectionStart = strPosition + 1
            End If
        End If
        lastKeyEntered = inputChar

        'If there are more characters then diplay them
        If Me.Controls.Item("lab" & inputChar.ToString & "T").Text.Replace("&&", "&").Length > 1 Then
            txtDataEntry.BackColor = Drawing.Color.LemonChiffon
            HighlightKey(CInt(inputChar))
            cycleKeys = True
            timerCycle.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Ends any cycling first, so a following digit press cannot overwrite the inserted character;
    ''' the insertion rules match those in ProcessNumber.
    ''' </summary>
    Public Sub InsertTextIntoBox(ByVal InputChar As String)
        Dim inputPos As Integer

        ResetKeyCycle()

        ' Get where the cursor is in the string 
        inputPos = txtDataEntry.SelectionStart

        ' Remove any selected text
        If txtDataEntry.SelectionLength > 0 Then
            txtDataEntry.Text = _
                txtDataEntry.Text.Substring(0, inputPos) & _
               txtDataEntry.Text.Substring(inputPos + txtDataEntry.SelectionLength)
            txtDataEntry.SelectionStart = inputPos
        End If

        If inputPos = txtDataEntry.Text.Length Then
            ' Just add the item to the end of the string
            txtDataEntry.Text &= InputChar
            txtDataEntry.SelectionStart = txtDataEntry.Text.Length
        ElseIf inputPos = 0 Then
            ' Add item to the beginning of the string
            txtDataEntry.Text = InputChar & txtDataEntry.Text
            txtDataEntry.SelectionStart = 1
        Else
            ' Insert the item into the string
            txtDataEntry.Text = txtDataEntry.Text.Substring(0, inputPos) & InputChar & txtDataEntry.Text.Substring(inputPos)
            txtDataEntry.SelectionStart = inputPos + 1
        End If
    End Sub

    ''' <summary>
    ''' Labels are found by name in the form's own control collection, so each "labN" and "labNT"
    ''' label must stay a direct child of the form; the chosen digit turns white and all others
    ''' yellow.
    ''' </summary>
    Public Sub HighlightKey(ByVal KeyToHighLight As Integer)
        Dim scanPosn As Integer

        For scanPosn = 0 To 9
            If scanPosn = KeyToHighLight Then
                Me.Controls.Item("lab" & scanPosn.ToString & "T").ForeColor = Drawing.Color.White
                Me.Controls.Item("lab" & scanPosn.ToString).ForeColor = Drawing.Color.White
            Else
                Me.Controls.Item("lab" & scanPosn.ToString & "T").ForeColor = Drawing.Color.Yellow
                Me.Controls.Item("lab" & scanPosn.ToString).ForeColor = Drawing.Color.Yellow
            End If
        Next

    End Sub

#End Region

    ''' <summary>
    ''' Saves the current text as a new item under the fragments node of the user settings document
    ''' and writes the settings out. Nothing happens on an empty box; otherwise the form closes with
    ''' a marker result instead of an address, so the caller can tell that a fragment was added.
    ''' </summary>
    Sub AddFragment()
        Dim fragsNode As Xml.XmlNode
        Dim fragItem As Xml.XmlNode

        If txtDataEntry.Text = "" Then
            Exit Sub
        End If
        tfbSettings.Undefault("fragments")
        fragsNode = tfbSettings.UserDocument.DocumentElement.SelectSingleNode("fragments")
        fragItem = tfbSettings.UserDocument.CreateElement("item")
        fragItem.InnerText = txtDataEntry.Text
        fragsNode.AppendChild(fragItem)
        tfbSettings.SaveUserSettings()
        mReturnValue = "+++Fragment Added+++"
        Me.Close()
    End Sub
End Class
