' A dialog for typing or editing a file name with a phone-style keypad: each digit key 0 to 9 maps
' to a string of characters taken from the current register in settings, and repeated presses of
' the same digit cycle through that string in multi-tap fashion. The caller sets FileName and
' Renaming before showing it. Load scales the form and fonts, fills the key labels and places the
' existing name in the box. Keyboard input arrives through KeyDown, and remote input through
' WndProc into MceRemote_ButtonPressed; digits go to ProcessNumber, which shares the cycle fields
' with ResetKeyCycle and the timer. The confirm paths copy the text into FileName, and the cancel
' paths clear it.
Option Explicit On
Public Class Rename
    ''' <summary>
    ''' Register shown on the keypad, counted from 1; RegisterUp and RegisterDown wrap it between 1
    ''' and the keysRename/registerCount setting.
    ''' </summary>
    Private currentRegister As Integer = 1
    ''' <summary>
    ''' Digit last passed to ProcessNumber. ResetKeyCycle clears it, so after the timer fires a
    ''' press of the same digit inserts a new character instead of changing the last one.
    ''' </summary>
    Private lastKeyEntered As String = ""
    ''' <summary>
    ''' Index, within the current key's character string, of the character last written by a cycling
    ''' press.
    ''' </summary>
    Private currentCyclePosition As Integer = 0
    ''' <summary>
    ''' True while a multi-character key's cycle is open; the next press of the same digit then
    ''' replaces the character before the caret.
    ''' </summary>
    Private cycleKeys As Boolean = False
    'Without the mRename variable we would have to bind to the OK/ REName button and it's cancellation , otherwise this dialog could be uses as a new password dialog
    Private mFileName As String = ""
    ''' <summary>
    ''' Chooses between the rename and create captions on the green button.
    ''' </summary>
    Private mRenaming As Boolean

    Public Property FileName() As String
        Get
            Return mFileName
        End Get
        Set(ByVal Value As String)
            mFileName = Value
        End Set
    End Property

    Public Property Renaming() As Boolean
        Get
            Return mRenaming
        End Get
        Set(ByVal Value As Boolean)
            mRenaming = Value
        End Set
    End Property

    ''' <summary>
    ''' The form is scaled against a 640 by 480 design, using the smaller of the width and height
    ''' ratios so it fits both ways. For example, on a 1920 by 1080 working area the ratios are 3
    ''' and 2.25, so the form is scaled by 2.25.
    ''' </summary>
    Private Sub Rename_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim scaleFactor As Double
        Dim small As Font, large As Font, verylarge As Font, medium As Font
        Dim scaledFont As Font
        ' Original fonts are captured here because they are rescaled by hand below, apart from the
        ' Me.Scale call.
        small = txtDataEntry.Font
        large = lab1.Font
        verylarge = lab1T.Font
        medium = btnRed.Font
        Call RegionaliseButton(Me.btnRed, "renameRed")
        If mRenaming Then
            btnGreen.Text = RegionaliseText("rename1", "Rename")
        Else
            btnGreen.Text = RegionaliseText("rename2", "Create new")
        End If

        Dim scaleHorizontal As Single = CSng(System.Windows.Forms.Screen.GetWorkingArea(Me).Width / 640)
        Dim scaleVertical As Single = CSng(System.Windows.Forms.Screen.GetWorkingArea(Me).Height / 480)
        If scaleHorizontal > scaleVertical Then
            Me.Scale(New SizeF(System.Windows.Forms.Screen.GetWorkingArea(Me).Height / 480, System.Windows.Forms.Screen.GetWorkingArea(Me).Height / 480))
            ' The font factor comes from the form's size after scaling, so font sizes follow the
            ' actual form size.
            scaleFactor = Me.Height / 460
        Else
            Me.Scale(New SizeF(System.Windows.Forms.Screen.GetWorkingArea(Me).Width / 640, System.Windows.Forms.Screen.GetWorkingArea(Me).Width / 640))
            scaleFactor = Me.Width / 620
        End If
        ' Centres the scaled form in the working area.
        Me.Left = CInt((System.Windows.Forms.Screen.GetWorkingArea(Me).Width - Me.Width) / 2)
        Me.Top = CInt((System.Windows.Forms.Screen.GetWorkingArea(Me).Height - Me.Height) / 2)
        ' The setting is a percentage: 75 gives 0.75, and the default of 100 gives fully opaque.
        Me.Opacity = tfbSettings.GetIntegerSetting("renamePageOpacity", 100) / 100

        ' CInt rounds the scaled point size; for example, a 12 point font at a factor of 2.25
        ' becomes 27 points.
        scaledFont = New System.Drawing.Font(small.FontFamily, CInt(small.SizeInPoints * scaleFactor), small.Style)
        txtDataEntry.Font = scaledFont
        scaledFont = New Font(large.FontFamily, CInt(large.SizeInPoints * scaleFactor), large.Style)
        lab1.Font = scaledFont
        lab2.Font = scaledFont
        lab3.Font = scaledFont
        lab4.Font = scaledFont
        lab5.Font = scaledFont
        lab6.Font = scaledFont
        lab7.Font = scaledFont
        lab8.Font = scaledFont
        lab9.Font = scaledFont
        lab0.Font = scaledFont

        scaledFont = New Font(verylarge.FontFamily, CInt(verylarge.SizeInPoints * scaleFactor), verylarge.Style)
        lab1T.Font = scaledFont
        lab2T.Font = scaledFont
        lab3T.Font = scaledFont
        lab4T.Font = scaledFont
        lab5T.Font = scaledFont
        lab6T.Font = scaledFont
        lab7T.Font = scaledFont
        lab8T.Font = scaledFont
        lab9T.Font = scaledFont
        lab0T.Font = scaledFont

        scaledFont = New Font(medium.FontFamily, CInt(medium.SizeInPoints * scaleFactor), medium.Style)
        btnRed.Font = scaledFont
        btnGreen.Font = scaledFont

        UpdateKeys(currentRegister)
        ' The timer interval is how long a multi-tap cycle stays open after a press; the default
        ' is 2000 ms.
        timerCycle.Interval = tfbSettings.GetIntegerSetting("keyCycleInterval", 2000)
        Me.Focus()
        ' This same call is repeated after each help display.
        MceRemote.Initialize(Me.Handle, 0)
        txtDataEntry.Text = mFileName
        ' The caret starts at the end of the existing name, so new characters append to it.
        txtDataEntry.SelectionStart = mFileName.Length
    End Sub

    ''' <summary>
    ''' Handles the form and every focusable control, so keys are processed wherever the focus is.
    ''' </summary>
    Private Sub Rename_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
        Handles Me.KeyDown, btnGreen.KeyDown, btnRed.KeyDown, txtDataEntry.KeyDown

        ' A press of a modifier key on its own is ignored, so it never reaches the action lookup.
        If e.KeyCode = Keys.ShiftKey Or e.KeyCode = Keys.Menu Or e.KeyCode = Keys.ControlKey Then
            Exit Sub
        End If


        Dim keyName As String = e.KeyCode.ToString()
        Dim action As String

        ' Key names are normalised before the lookup; with a Shift press, D8 becomes Star and D3
        ' becomes Hash.
        If keyName = "Back" Then
            keyName = "Backspace"
        ElseIf keyName = "D8" AndAlso e.Shift Then
            keyName = "Star"
        ElseIf keyName = "D3" AndAlso e.Shift Then
            keyName = "Hash"
        End If


        ' Settings map a key name to an action. An action such as "Send{TAB}" sends the text after
        ' "Send" as keystrokes, and any other action goes to MceRemote_ButtonPressed. A mapped key
        ' ends handling here.
        action = tfbSettings.LookupValue("actionToTake", keyName)
        If action <> "" Then
            If action.StartsWith("Send") And action.Length > 4 Then
                My.Computer.Keyboard.SendKeys(action.Substring(4))
            Else
                MceRemote_ButtonPressed(action)
            End If
            e.SuppressKeyPress = True
            Exit Sub
        End If

        ' Star and Hash insert their literal character; without this branch, the shifted digits 8
        ' and 3 would fall through to the digit branch.
        If keyName = "Star" Then
            InsertTextIntoBox("*")
            e.SuppressKeyPress = True
            Exit Sub
        ElseIf keyName = "Hash" Then
            InsertTextIntoBox("#")
            e.SuppressKeyPress = True
            Exit Sub
        End If

        If e.KeyCode = Keys.Enter Then
            btnGreen.PerformClick()
        ElseIf e.KeyCode = Keys.PageUp Then
            RegisterUp()
            e.SuppressKeyPress = True
        ElseIf e.KeyCode = Keys.PageDown Then
            RegisterDown()
            e.SuppressKeyPress = True
        ElseIf e.KeyCode = Keys.Escape Then
            ' Escape cancels only when the box is empty; otherwise it deletes one character.
            If txtDataEntry.Text = "" Then
                btnRed.PerformClick()
            Else
                My.Computer.Keyboard.SendKeys("{BACKSPACE}")
            End If
        ElseIf e.KeyCode = Keys.F1 Then
            ShowHelp("newAddressHelp")
            MceRemote.Initialize(Me.Handle, 0)
        ElseIf e.KeyCode.ToString >= "D0" AndAlso e.KeyCode.ToString <= "D9" Then
            ProcessNumber(e.KeyCode.ToString.Substring(1))
            e.SuppressKeyPress = True
        ElseIf e.Shift Then
            ' Shifted function keys: F2 and F9 cancel, F3 confirms, F7 and F8 change the register,
            ' and F11 moves the focus back.
            Select Case e.KeyCode
                Case Keys.F2
                    mFileName = ""
                    Me.Close()
                    e.SuppressKeyPress = True
                Case Keys.F3
                    mFileName = txtDataEntry.Text
                    Me.Close()
                    e.SuppressKeyPress = True
                Case Keys.F7
                    RegisterUp()
                    e.SuppressKeyPress = True
                Case Keys.F8
                    RegisterDown()
                    e.SuppressKeyPress = True
                Case Keys.F9
                    mFileName = ""
                    Me.Close()
                    e.SuppressKeyPress = True
                Case Keys.F11
                    My.Computer.Keyboard.SendKeys("+{TAB}")
                    e.SuppressKeyPress = True
            End Select
        End If

    End Sub

    'Handled in rename box too
    Private Sub Rename_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress, txtDataEntry.KeyPress
        ' Swallows digit characters so a typed digit never lands in the text box directly; digits
        ' are entered only through ProcessNumber.
        If e.KeyChar.ToString >= "0" AndAlso e.KeyChar.ToString <= "9" Then
            e.Handled = True
        End If
    End Sub

    ' This function is called when windows receives a message to this form.
    Protected Overrides Sub WndProc(ByRef msg As System.Windows.Forms.Message)
        ' A message that the remote handler reports as consumed never reaches the base window
        ' procedure.
        If Not MceRemote.WndProcHandler(msg.Msg, msg.LParam, tfbSettings, "") Then MyBase.WndProc(msg)
    End Sub

    ''' <summary>
    ''' Whatever the action, including unrecognised ones, it ends with any open multi-tap cycle
    ''' closed.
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
                mFileName = ""
                Me.Close()
            Case "RedButton"
                btnRed.PerformClick()
            Case "GreenButton"
                btnGreen.PerformClick()
            Case "Tab"
                My.Computer.Keyboard.SendKeys("{TAB}")
            Case "BackTab"
                My.Computer.Keyboard.SendKeys("+{TAB}")
            Case "Stop"
                mFileName = ""
                Me.Close()
        End Select
        ResetKeyCycle()
    End Sub

    Private Sub btnRed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRed.Click
        Me.Close()
        ' Clearing the name gives the caller an empty result on cancel.
        mFileName = ""
    End Sub

    Private Sub btnRed_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.GotFocus
        ' Focus inverts the button colours to show which button is selected; LostFocus restores
        ' them.
        btnRed.ForeColor = Color.Red
        btnRed.BackColor = Color.White
    End Sub

    Private Sub btnRed_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.LostFocus
        btnRed.ForeColor = Color.White
        btnRed.BackColor = Color.Red
    End Sub

    Private Sub btnGreen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGreen.Click
        ' Confirming copies the edited text out as the result.
        mFileName = txtDataEntry.Text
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

    Public Sub RegisterUp()
        ' Wraps forward: with a count of 3, the register goes 1, 2, 3, 1. With a count of 0 or
        ' less, the register always returns to 1.
        If currentRegister >= tfbSettings.GetIntegerSetting("keysRename/registerCount") Then
            currentRegister = 0
        End If
        currentRegister = currentRegister + 1
        UpdateKeys(currentRegister)
    End Sub

    Public Sub RegisterDown()
        ' Wraps backward: from 1 it goes to count + 1 and then to the count, so with a count of 3
        ' it goes 1, 3, 2, 1.
        If currentRegister <= 1 Then
            currentRegister = tfbSettings.GetIntegerSetting("keysRename/registerCount") + 1
        End If
        currentRegister = currentRegister - 1
        UpdateKeys(currentRegister)
    End Sub

    ''' <summary>
    ''' Each ampersand is doubled so the label shows it instead of treating it as a mnemonic;
    ''' ProcessNumber undoes this with Replace when it measures and indexes the characters. A
    ''' missing setting gives an empty label, which makes that digit do nothing.
    ''' </summary>
    Public Sub UpdateKeys(ByVal RegisterToShow As Integer)
        lab1T.Text = tfbSettings.GetStringSetting("keysRename/key1Reg" & RegisterToShow.ToString).Replace("&", "&&")
        lab2T.Text = tfbSettings.GetStringSetting("keysRename/key2Reg" & RegisterToShow.ToString).Replace("&", "&&")
        lab3T.Text = tfbSettings.GetStringSetting("keysRename/key3Reg" & RegisterToShow.ToString).Replace("&", "&&")
        lab4T.Text = tfbSettings.GetStringSetting("keysRename/key4Reg" & RegisterToShow.ToString).Replace("&", "&&")
        lab5T.Text = tfbSettings.GetStringSetting("keysRename/key5Reg" & RegisterToShow.ToString).Replace("&", "&&")
        lab6T.Text = tfbSettings.GetStringSetting("keysRename/key6Reg" & RegisterToShow.ToString).Replace("&", "&&")
        lab7T.Text = tfbSettings.GetStringSetting("keysRename/key7Reg" & RegisterToShow.ToString).Replace("&", "&&")
        lab8T.Text = tfbSettings.GetStringSetting("keysRename/key8Reg" & RegisterToShow.ToString).Replace("&", "&&")
        lab9T.Text = tfbSettings.GetStringSetting("keysRename/key9Reg" & RegisterToShow.ToString).Replace("&", "&&")
        lab0T.Text = tfbSettings.GetStringSetting("keysRename/key0Reg" & RegisterToShow.ToString).Replace("&", "&&")
    End Sub

    ''' <summary>
    ''' Closes the multi-tap cycle and reverses everything ProcessNumber and HighlightKey set: the
    ''' timer, the cycle fields, the yellow key labels and the white text box.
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
        ' When the timer expires, the cycled character is committed; the next press inserts a new
        ' one.
        ResetKeyCycle()
    End Sub

    ''' <summary>
    ''' inputChar is a digit string from "0" to "9" and selects the matching lab digit and T label.
    ''' </summary>
    Public Sub ProcessNumber(ByVal inputChar As Object)
        Dim characterToInsert As String
        Dim insertionPosition As Integer
        ' A key with no characters in this register is ignored.
        If CType(Me.Controls("lab" & inputChar & "T"), Label).Text = "" Then Exit Sub
        ' Stopping the timer here and re-enabling it at the end restarts the interval on each
        ' press.
        timerCycle.Enabled = False
        insertionPosition = txtDataEntry.SelectionStart
        ' As in normal typing, a selection is deleted before anything is inserted.
        If txtDataEntry.SelectionLength > 0 Then
            txtDataEntry.Text = txtDataEntry.Text.Substring(0, insertionPosition) & txtDataEntry.Text.Substring(insertionPosition + txtDataEntry.SelectionLength)
            txtDataEntry.SelectionStart = insertionPosition
        End If

        characterToInsert = ""

        ' The cycle continues only if it is open, the same digit was pressed, and the caret is not
        ' at the start. For a key with "abc", the presses give a, then b, then c, and then wrap
        ' back to a, each replacing the character just before the caret.
        If cycleKeys AndAlso (lastKeyEntered = inputChar) AndAlso (txtDataEntry.SelectionStart > 0) Then
            currentCyclePosition = currentCyclePosition + 1
            If currentCyclePosition >= CType(Me.Controls("lab" & inputChar & "T"), Label).Text.Replace("&&", "&").Length Then
                currentCyclePosition = 0
            End If
            characterToInsert = CType(Me.Controls("lab" & inputChar & "T"), Label).Text.Replace("&&", "&").Substring(currentCyclePosition, 1)

            ' Each branch replaces the character immediately left of the caret: the first
            ' character, the last character, or the one at insertionPosition - 1.
            If insertionPosition = 1 Then
                txtDataEntry.Text = characterToInsert & txtDataEntry.Text.Substring(1)
                txtDataEntry.SelectionStart = 1
            ElseIf insertionPosition = txtDataEntry.Text.Length Then
                txtDataEntry.Text = txtDataEntry.Text.Substring(0, txtDataEntry.Text.Length - 1) & characterToInsert
                txtDataEntry.SelectionStart = txtDataEntry.Text.Length
            Else
                txtDataEntry.Text = txtDataEntry.Text.Substring(0, insertionPosition - 1) & characterToInsert & txtDataEntry.Text.Substring(insertionPosition)
                txtDataEntry.SelectionStart = insertionPosition
            End If
        Else
            ' A fresh press inserts the key's first character at the caret and starts the cycle at
            ' index 0.
            characterToInsert = CType(Me.Controls("lab" & inputChar & "T"), Label).Text.Substring(0, 1)
            currentCyclePosition = 0
            If insertionPosition = txtDataEntry.Text.Length Then
                txtDataEntry.Text = txtDataEntry.Text & characterToInsert
                txtDataEntry.SelectionStart = txtDataEntry.Text.Length
            ElseIf insertionPosition = 0 Then
                txtDataEntry.Text = characterToInsert & txtDataEntry.Text
                txtDataEntry.SelectionStart = 1
            Else
                txtDataEntry.Text = txtDataEntry.Text.Substring(0, insertionPosition) & characterToInsert & txtDataEntry.Text.Substring(insertionPosition)
                txtDataEntry.SelectionStart = insertionPosition + 1
            End If
        End If

        ' Stored so the next call can tell whether the same digit was pressed again.
        lastKeyEntered = inputChar

        ' Only keys with more than one character open a cycle. A single-character key just
        ' inserts and ends any open cycle, so its next press inserts again.
        If CType(Me.Controls("lab" & inputChar & "T"), Label).Text.Replace("&&", "&").Length > 1 Then
            ' The tinted box and highlighted key show that the next press of this digit will
            ' change the character instead of adding one.
            txtDataEntry.BackColor = Color.LemonChiffon
            HighlightKey(CInt(inputChar))
            cycleKeys = True
            timerCycle.Enabled = True
        Else
            ResetKeyCycle()
        End If
    End Sub

    ''' <summary>
    ''' Inserts a literal string at the caret. The cycle is closed first, so a later digit press
    ''' adds a new character instead of replacing this one.
    ''' </summary>
    Public Sub InsertTextIntoBox(ByVal InputChar As String)
        Dim insertionPosition As Integer

        ResetKeyCycle()
        insertionPosition = txtDataEntry.SelectionStart

        If txtDataEntry.SelectionLength > 0 Then
            txtDataEntry.Text = txtDataEntry.Text.Substring(0, insertionPosition) & txtDataEntry.Text.Substring(insertionPosition + txtDataEntry.SelectionLength)
            txtDataEntry.SelectionStart = insertionPosition
        End If

        If insertionPosition = txtDataEntry.Text.Length Then
            txtDataEntry.Text = txtDataEntry.Text & InputChar
            txtDataEntry.SelectionStart = txtDataEntry.Text.Length
        ElseIf insertionPosition = 0 Then
            txtDataEntry.Text = InputChar & txtDataEntry.Text
            txtDataEntry.SelectionStart = 1
        Else
            txtDataEntry.Text = txtDataEntry.Text.Substring(0, insertionPosition) & InputChar & txtDataEntry.Text.Substring(insertionPosition)
            txtDataEntry.SelectionStart = insertionPosition + 1
        End If

    End Sub

    ''' <summary>
    ''' Turns the chosen digit's two labels white and every other key's labels yellow. This relies
    ''' on lab0 to lab9 and lab0T to lab9T being found by name in the form's own Controls
    ''' collection.
    ''' </summary>
    Public Sub HighlightKey(ByVal KeyToHighLight As Integer)
        Dim intCount As Integer
        For intCount = 0 To 9
            If intCount = KeyToHighLight Then
                CType(Me.Controls("lab" & intCount.ToString & "T"), Label).ForeColor = Color.White
                CType(Me.Controls("lab" & intCount.ToString), Label).ForeColor = Color.White
            Else
                CType(Me.Controls("lab" & intCount.ToString & "T"), Label).ForeColor = Color.Yellow
                CType(Me.Controls("lab" & intCount.ToString), Label).ForeColor = Color.Yellow
            End If
        Next
    End Sub

End Class
