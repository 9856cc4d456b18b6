' Collects a text value on a full-screen form using a phone-style keypad. Digit keys 0-9 each
' carry a string of letters that depends on the current "register", and pressing the same digit
' again within the cycle interval replaces the letter just entered with the next one on that key.
' Load scales the form and its fonts to the screen and reads the key set, help page and options
' from the formElement node that matches FormElementName. Keyboard keys and remote-button actions
' both feed the same handlers. The caller sets FormElementName (plus optionally FormValue and
' ErrorMessage) before showing the form, then reads FormValue afterwards: the typed text, or a
' "+++Cancelled+++" or "+++Back+++" marker.
Imports System.Xml
Imports TenFootClasses

Public Class FormEntry

    ' Special characters starting at number entry :)
    Public Property FormValue() As String
        Get
            Return mFormValue
        End Get
        Set(ByVal Value As String)
            mFormValue = Value
        End Set
    End Property
    Private mFormValue As String = ""

    ''' <summary>
    ''' Compared with the name child of each formElement node during Load; if no node matches, Load
    ''' throws.
    ''' </summary>
    Public Property FormElementName() As String
        Get
            Return mFormElementName
        End Get
        Set(ByVal Value As String)
            mFormElementName = Value
        End Set
    End Property
    Private mFormElementName As String = ""

    ''' <summary>
    ''' Shown as a timed status message on the first activation only; an empty string shows nothing.
    ''' </summary>
    Public Property ErrorMessage() As String
        Get
            Return mErrorMessage
        End Get
        Set(ByVal Value As String)
            mErrorMessage = Value
        End Set
    End Property
    Private mErrorMessage As String = ""


    ''' <summary>
    ''' Milliseconds that a non-persistent status message stays visible, read once in Load.
    ''' </summary>
    Private timeToShow As Integer
    ''' <summary>
    ''' Ensures ErrorMessage appears on the first Activated event only, not each time the form
    ''' regains focus.
    ''' </summary>
    Private firstActivation As Boolean = True
    ''' <summary>
    ''' One-based index of the key-label set on display; RegisterUp and RegisterDown wrap it between
    ''' 1 and registerCount.
    ''' </summary>
    Private currentRegister As Integer = 1
    ''' <summary>
    ''' Cycle state shared by ProcessNumber and ResetKeyCycle: the last digit pressed, the index of
    ''' its letter currently shown, and whether a repeat press should cycle rather than insert.
    ''' </summary>
    Private lastKeyEntered As String = ""
    Private currentCyclePosition As Integer = 0
    Private cycleKeys As Boolean = False
    ''' <summary>
    ''' True when the formElement has a oneCharacter child, whatever that child contains.
    ''' </summary>
    Private oneCharacterOnly As Boolean = False

    ''' <summary>
    ''' Kept unchanged as the base that every status message scales from, so scaling never compounds
    ''' across messages.
    ''' </summary>
    Private initialStatusLabelFont As System.Drawing.Font
    Private statusMargin As Integer

    Private helpPage As String
    ''' <summary>
    ''' Settings path prefix taken from usingKeys; UpdateKeys appends "/keyNRegR" to it for each
    ''' key.
    ''' </summary>
    Private keyDefinition As String

    Private Sub DataEntry_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Read settings
        timeToShow = tfbSettings.GetIntegerSetting("timeToShowStatus", 1500)
        statusMargin = tfbSettings.GetIntegerSetting("statusMessageMargin", 30)

        ' Read the initial fonts
        Dim textBoxFont As Font = txtDataEntry.Font
        Dim numberFont As Font = lab1.Font
        Dim keyTextFont As Font = lab1T.Font
        Dim buttonFont As Font = btnRed.Font
        Dim helpPromptFont As Font = labHelpPrompt.Font
        ' Read initial status label font
        initialStatusLabelFont = labStatus.Font

        ' Regionalise the buttons
        RegionaliseButton(btnRed, "formEntryRed")
        RegionaliseButton(btnGreen, "formEntryGreen")

        ' Set the size of the form to take up the full screen
        Dim storeFormScaleFactor As Double
        ' Compares the screen to a 640x480 design and scales both axes by the smaller ratio, so
        ' the form keeps its aspect ratio and fits. For a 1920x1040 area the ratios are 3.0 and
        ' about 2.17, so both axes use 2.17.
        If CSng(Screen.GetWorkingArea(Me).Width / 640) > CSng(Screen.GetWorkingArea(Me).Height / 480) Then
            ' See if we're scaling fonts horizontally or vertically
            Me.Scale(New SizeF(Screen.GetWorkingArea(Me).Height / 480, Screen.GetWorkingArea(Me).Height / 480))
            storeFormScaleFactor = Me.Height / 480
        Else
            ' See if we're scaling fonts horizontally or vertically
            Me.Scale(New SizeF(Screen.GetWorkingArea(Me).Width / 640, Screen.GetWorkingArea(Me).Width / 640))
            storeFormScaleFactor = Me.Width / 620
        End If

        ' Centre the form since the vertical screen resolution is important
        Me.Left = Screen.GetWorkingArea(Me).Left + (Screen.GetWorkingArea(Me).Width - Me.Width) / 2
        Me.Top = Screen.GetWorkingArea(Me).Top + (Screen.GetWorkingArea(Me).Height - Me.Height) / 2

        ' The setting is a percentage, so 80 gives an opacity of 0.8 and the default of 100 gives
        ' a fully opaque form.
        Opacity = tfbSettings.GetIntegerSetting("formEntryPageOpacity", 100) / 100

        ' Resize all fonts
        Dim newControlFont As Font = New Font(textBoxFont.FontFamily, CInt(textBoxFont.SizeInPoints * storeFormScaleFactor), textBoxFont.Style)
        txtDataEntry.Font = newControlFont

        ' One Font instance is shared by all ten digit labels, and another by all ten key-text
        ' labels.
        newControlFont = New Font(numberFont.FontFamily, CInt(numberFont.SizeInPoints * storeFormScaleFactor), numberFont.Style)
        lab1.Font = newControlFont
        lab2.Font = newControlFont
        lab3.Font = newControlFont
        lab4.Font = newControlFont
        lab5.Font = newControlFont
        lab6.Font = newControlFont
        lab7.Font = newControlFont
        lab8.Font = newControlFont
        lab9.Font = newControlFont
        lab0.Font = newControlFont

        newControlFont = New Font(keyTextFont.FontFamily, CInt(keyTextFont.SizeInPoints * storeFormScaleFactor), keyTextFont.Style)
        lab1T.Font = newControlFont
        lab2T.Font = newControlFont
        lab3T.Font = newControlFont
        lab4T.Font = newControlFont
        lab5T.Font = newControlFont
        lab6T.Font = newControlFont
        lab7T.Font = newControlFont
        lab8T.Font = newControlFont
        lab9T.Font = newControlFont
        lab0T.Font = newControlFont

        newControlFont = New Font(buttonFont.FontFamily, CInt(buttonFont.SizeInPoints * storeFormScaleFactor), buttonFont.Style)
        btnRed.Font = newControlFont
        btnGreen.Font = newControlFont

        newControlFont = New Font(helpPromptFont.FontFamily, CInt(helpPromptFont.SizeInPoints * storeFormScaleFactor), helpPromptFont.Style)
        labHelpPrompt.Font = newControlFont

        ' Retrieve key info for this page
        Dim data_entry As XmlNode = Nothing
        ' The first formElement whose name matches is used. Load throws if none matches, so
        ' FormElementName must be set before the form is shown.
        For Each dataEntryNode As XmlNode In tfbSettings.SettingsDocument.DocumentElement.SelectNodes("formElement")
            If dataEntryNode.SelectSingleNode("name").InnerText = mFormElementName Then
                data_entry = dataEntryNode
                Exit For
            End If
        Next
        If data_entry Is Nothing Then
            Throw New Exception("There is no 'formElement' setting in TenFootMailReaderSettings.xml corresponding to '" & mFormElementName & ".  Ten Foot Mail Reader cannot proceed.")
        Else
            ' usingKeys, helpPage and helpPrompt must exist: if one is missing, SelectSingleNode
            ' returns Nothing and the InnerText access throws.
            keyDefinition = data_entry.SelectSingleNode("usingKeys").InnerText
            oneCharacterOnly = Not (data_entry.SelectSingleNode("oneCharacter") Is Nothing)
            helpPage = data_entry.SelectSingleNode("helpPage").InnerText
            ' passwordEntry works as a presence flag: the box becomes single-line and its
            ' characters are masked.
            If Not data_entry.SelectSingleNode("passwordEntry") Is Nothing Then
                txtDataEntry.Multiline = False
                txtDataEntry.PasswordChar = Chr(149)
            End If

            ' Ampersands are doubled so that the label shows a literal & instead of treating it as
            ' a mnemonic prefix.
            labHelpPrompt.Text = data_entry.SelectSingleNode("helpPrompt").InnerText.Replace("&", "&&")
            UpdateKeys(currentRegister)
        End If
        ' Sets how long after a multi-letter key press a repeat press still cycles; the default is
        ' 2000 ms.
        timerCycle.Interval = tfbSettings.GetIntegerSetting("keyCycleInterval", 2000)

        ' Let this form handle the focus
        Me.Focus()

        ' The remote helper is initialised with this form's handle; both help paths repeat this
        ' after ShowHelp returns.
        MceRemote.Initialize(Me.Handle, 0)

        ' Initialise to any value being passed in
        txtDataEntry.Text = mFormValue
        ' Placing the caret at the end makes the next key press append to a pre-filled value
        ' instead of inserting at its start.
        txtDataEntry.SelectionStart = txtDataEntry.Text.Length

    End Sub


    Private Sub FormEntry_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        If firstActivation AndAlso mErrorMessage <> "" Then
            ShowStatus(mErrorMessage, False)
        End If
        firstActivation = False
    End Sub

    ''' <summary>
    ''' Shared by the form, both buttons and the text box, so key handling works wherever focus
    ''' sits.
    ''' </summary>
    Private Sub DataEntry_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown, btnGreen.KeyDown, btnRed.KeyDown, txtDataEntry.KeyDown

        ' A modifier pressed on its own does nothing; only its combination with another key is
        ' acted on.
        If e.KeyCode = Keys.ShiftKey OrElse e.KeyCode = Keys.Menu OrElse _
            e.KeyCode = Keys.ControlKey Then
            Exit Sub
        End If

        ' Key names are normalised before the settings lookup, so Shift+8 and Shift+3 can be
        ' mapped as Star and Hash.
        Dim ourKeyText As String = e.KeyCode.ToString
        If ourKeyText = "Back" Then
            ourKeyText = "Backspace"
        ElseIf ourKeyText = "D8" AndAlso e.Shift Then
            ourKeyText = "Star"
        ElseIf ourKeyText = "D3" AndAlso e.Shift Then
            ourKeyText = "Hash"
        End If

        ' Lookup the text in the settings file to determine the action to take
        Dim actionToTake As String = tfbSettings.LookupValue("actionToTake", ourKeyText)
        If actionToTake <> "" Then
            If actionToTake.StartsWith("Send") AndAlso actionToTake.Length > 4 Then
                My.Computer.Keyboard.SendKeys(actionToTake.Substring(4))
            Else
                ' Special action
                MceRemote_ButtonPressed(actionToTake)
            End If
            ' This action "uses up" the key press
            e.SuppressKeyPress = True
        Else
            ' No specific action to take.  First deal with special numbers and characters
            If ourKeyText = "Star" Then
                InsertTextIntoBox("*")
                e.SuppressKeyPress = True
            ElseIf ourKeyText = "Hash" Then
                InsertTextIntoBox("#")
                e.SuppressKeyPress = True
            ElseIf e.KeyCode = Keys.Enter Then
                ' Green button whereever we are
                btnGreen.PerformClick()
            ElseIf e.KeyCode = Keys.PageUp Then
                RegisterUp()
                e.SuppressKeyPress = True
            ElseIf e.KeyCode = Keys.PageDown Then
                RegisterDown()
                e.SuppressKeyPress = True
            ElseIf e.KeyCode = Keys.Escape Then
                If txtDataEntry.Text = "" Then
                    btnRed.PerformClick()
                Else
                    My.Computer.Keyboard.SendKeys("{BACKSPACE}")
                End If
            ElseIf ourKeyText >= "D0" AndAlso ourKeyText <= "D9" Then
                ProcessNumber(e.KeyCode.ToString.Substring(1))
                e.SuppressKeyPress = True
            ElseIf e.KeyCode = Keys.F1 Then
                ShowHelp(helpPage)
                MceRemote.Initialize(Me.Handle, 0)
                e.SuppressKeyPress = True
            ElseIf e.Shift Then
                ' Now fixed keys
                Select Case e.KeyCode
                    Case Keys.F2 ' Red (previous item)
                        btnRed.PerformClick()
                        e.SuppressKeyPress = True
                    Case Keys.F3 ' Green (select item)
                        btnGreen.PerformClick()
                        e.SuppressKeyPress = True
                    Case Keys.F7
                        RegisterUp()
                        e.SuppressKeyPress = True
                    Case Keys.F8
                        RegisterDown()
                        e.SuppressKeyPress = True
                    Case Keys.F9 ' Stop
                        mFormValue = "+++Cancelled+++"
                        Me.Close()
                        e.SuppressKeyPress = True
                    Case Keys.F11 ' Full_screen
                        My.Computer.Keyboard.SendKeys("+{TAB}")
                        e.SuppressKeyPress = True
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Digit characters are marked handled, so the text box never types a digit itself; digits add
    ''' text only through ProcessNumber's letter mapping.
    ''' </summary>
    Private Sub DataEntry_Keypress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress, txtDataEntry.KeyPress
        ' This is only called for characters not picked up in KeyDown events

        ' Ignore the numbers 0-9 as these would have been processed by the KeyDown event
        If e.KeyChar.ToString >= "0" AndAlso e.KeyChar.ToString <= "9" Then
            e.Handled = True
            Exit Sub
        End If

    End Sub

    Protected Overrides Sub WndProc(ByRef msg As System.Windows.Forms.Message)

        ' Each window message goes first to the remote helper along with the settings; the form's
        ' normal processing runs only when the helper returns False.
        If Not MceRemote.WndProcHandler(msg.Msg, msg.LParam, tfbSettings, "") Then MyBase.WndProc(msg)

    End Sub

    ''' <summary>
    ''' Receives action names both from the remote and from keys mapped in settings. An unknown name
    ''' does nothing, but the cycle is still reset.
    ''' </summary>
    Private Sub MceRemote_ButtonPressed(ByVal actionToTake As String) Handles MceRemote.ButtonPressed

        Select Case actionToTake
            Case "Help"
                ShowHelp(helpPage)
                MceRemote.Initialize(Me.Handle, 0)
            Case "PageUp"
                RegisterUp()
            Case "PageDown"
                RegisterDown()
            ' The distinct markers let the caller tell a step back apart from a cancel.
            Case "Back"
                ' Exit with no value
                mFormValue = "+++Back+++"
                Me.Close()
            Case "RedButton"
                btnRed.PerformClick()
            Case "GreenButton"
                btnGreen.PerformClick()
            Case "Menu"
                ' Exit with no value
                mFormValue = "+++Cancelled+++"
                Me.Close()
            Case "ZoomOut"
                ' Do nothing
            Case "ZoomIn"
                ' Do nothing
            Case "Tab"
                My.Computer.Keyboard.SendKeys("{TAB}")
            Case "BackTab"
                My.Computer.Keyboard.SendKeys("+{TAB}")
            Case "Stop"
                ' Exit with no value
                mFormValue = "+++Cancelled+++"
                Me.Close()
        End Select
        ' After every action the cycle ends, so the next digit starts a new letter instead of
        ' changing the previous one.
        ResetKeyCycle()
    End Sub

    ''' <summary>
    ''' The red button always discards the typed text and returns the cancelled marker.
    ''' </summary>
    Private Sub btnRed_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.Click
        mFormValue = "+++Cancelled+++"
        Me.Close()
    End Sub

    ''' <summary>
    ''' Focus is shown by swapping foreground and background colours; LostFocus restores them.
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
    ''' Returns the text exactly as typed, without any checks, and closes the form.
    ''' </summary>
    Private Sub btnGreen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGreen.Click
        mFormValue = txtDataEntry.Text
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
    ''' Wraps from the last register back to the first: with a registerCount of 3, register 3
    ''' becomes 1.
    ''' </summary>
    Public Sub RegisterUp()
        ' Actually register down
        If currentRegister >= tfbSettings.GetIntegerSetting("keysDataEntry/registerCount") Then currentRegister = 0

        currentRegister += 1
        UpdateKeys(currentRegister)

    End Sub

    ''' <summary>
    ''' Wraps from the first register to the last: with a registerCount of 3, register 1 becomes 3.
    ''' </summary>
    Public Sub RegisterDown()
        ' Actually register up
        If currentRegister <= 1 Then currentRegister = tfbSettings.GetIntegerSetting("keysDataEntry/registerCount") + 1

        currentRegister -= 1
        UpdateKeys(currentRegister)

    End Sub

    ''' <summary>
    ''' Builds each setting path from the prefix, the key digit and the register, so prefix K with
    ''' register 2 reads "K/key5Reg2" for key 5. An empty result disables that key in ProcessNumber.
    ''' </summary>
    Public Sub UpdateKeys(ByVal RegisterToShow As Integer)

        lab1T.Text = tfbSettings.GetStringSetting(keyDefinition & "/key1Reg" & RegisterToShow.ToString).Replace("&", "&&")
        lab2T.Text = tfbSettings.GetStringSetting(keyDefinition & "/key2Reg" & RegisterToShow.ToString).Replace("&", "&&")
        lab3T.Text = tfbSettings.GetStringSetting(keyDefinition & "/key3Reg" & RegisterToShow.ToString).Replace("&", "&&")
        lab4T.Text = tfbSettings.GetStringSetting(keyDefinition & "/key4Reg" & RegisterToShow.ToString).Replace("&", "&&")
        lab5T.Text = tfbSettings.GetStringSetting(keyDefinition & "/key5Reg" & RegisterToShow.ToString).Replace("&", "&&")
        lab6T.Text = tfbSettings.GetStringSetting(keyDefinition & "/key6Reg" & RegisterToShow.ToString).Replace("&", "&&")
        lab7T.Text = tfbSettings.GetStringSetting(keyDefinition & "/key7Reg" & RegisterToShow.ToString).Replace("&", "&&")
        lab8T.Text = tfbSettings.GetStringSetting(keyDefinition & "/key8Reg" & RegisterToShow.ToString).Replace("&", "&&")
        lab9T.Text = tfbSettings.GetStringSetting(keyDefinition & "/key9Reg" & RegisterToShow.ToString).Replace("&", "&&")
        lab0T.Text = tfbSettings.GetStringSetting(keyDefinition & "/key0Reg" & RegisterToShow.ToString).Replace("&", "&&")

    End Sub

    ''' <summary>
    ''' Ends any letter cycle, turns every key label back to yellow and restores the white text box.
    ''' The cycle timer, remote actions and InsertTextIntoBox all call it.
    ''' </summary>
    Public Sub ResetKeyCycle()

        ' Reset everything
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

    ''' <summary>
    ''' Fires once keyCycleInterval passes after the last multi-letter press, after which a repeat
    ''' press inserts a new letter.
    ''' </summary>
    Private Sub timerCycle_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerCycle.Tick

        ResetKeyCycle()

    End Sub

    ''' <summary>
    ''' The label is found by its name in the form's Controls, so it must be a direct child of the
    ''' form. A key whose label text is empty is ignored.
    ''' </summary>
    Public Sub ProcessNumber(ByVal inputChar As String)

        If CType(Controls("lab" & inputChar & "T"), Label).Text = "" Then Exit Sub

        ' Stop the timer if still running
        timerCycle.Enabled = False
        ' A one-character box is emptied for each new key; a repeat press of the same key cycles its letter instead
        If oneCharacterOnly AndAlso Not (cycleKeys AndAlso lastKeyEntered = inputChar AndAlso txtDataEntry.SelectionStart > 0) Then
            txtDataEntry.Text = ""
        End If

        ' See if a selection has been made in the text box
        Dim storeSelectionStart As Integer = txtDataEntry.SelectionStart
        ' Deleting any selected text first lets the new letter replace the selection.
        If txtDataEntry.SelectionLength > 0 Then
            txtDataEntry.Text = txtDataEntry.Text.Substring(0, storeSelectionStart) & txtDataEntry.Text.Substring(storeSelectionStart + txtDataEntry.SelectionLength)
            txtDataEntry.SelectionStart = storeSelectionStart
        End If

        Dim inputLetter As String = ""
        ' Cycling needs a still-open cycle, the same digit as last time, and a caret that is not
        ' at the start. It then replaces the character before the caret with the key's next
        ' letter. For label "abc", three presses give a, then b, then c, and a fourth wraps back
        ' to a. Length is measured after undoubling "&&", so a literal & counts as one letter.
        If cycleKeys AndAlso lastKeyEntered = inputChar AndAlso txtDataEntry.SelectionStart > 0 Then
            'We shall therefore cycle through the letters on each press
            currentCyclePosition += 1
            If currentCyclePosition >= CType(Controls("lab" & inputChar & "T"), Label).Text.Replace("&&", "&").Length Then currentCyclePosition = 0
            inputLetter = CType(Controls("lab" & inputChar & "T"), Label).Text.Replace("&&", "&").Substring(currentCyclePosition, 1)

            ' Covers the character before the caret sitting at the start, at the end, or in the
            ' middle, and keeps the caret just after the replaced letter.
            If storeSelectionStart = 1 Then
                txtDataEntry.Text = inputLetter & txtDataEntry.Text.Substring(1)
                txtDataEntry.SelectionStart = 1
            ElseIf storeSelectionStart = txtDataEntry.Text.Length Then
                txtDataEntry.Text = txtDataEntry.Text.Substring(0, txtDataEntry.Text.Length - 1) & inputLetter
                txtDataEntry.SelectionStart = txtDataEntry.Text.Length
            Else
                txtDataEntry.Text = txtDataEntry.Text.Substring(0, storeSelectionStart - 1) & inputLetter & txtDataEntry.Text.Substring(storeSelectionStart)
                txtDataEntry.SelectionStart = storeSelectionStart
            End If
        Else
            'Otherwise this is a new key press so just use the first character
            inputLetter = CType(Controls("lab" & inputChar & "T"), Label).Text.Substring(0, 1)
            currentCyclePosition = 0

            If storeSelectionStart = txtDataEntry.Text.Length Then
                txtDataEntry.Text &= inputLetter
                txtDataEntry.SelectionStart = txtDataEntry.Text.Length
            ElseIf storeSelectionStart = 0 Then
                txtDataEntry.Text = inputLetter & txtDataEntry.Text
                txtDataEntry.SelectionStart = 1
            Else
                txtDataEntry.Text = txtDataEntry.Text.Substring(0, storeSelectionStart) & inputLetter & txtDataEntry.Text.Substring(storeSelectionStart)
                txtDataEntry.SelectionStart = storeSelectionStart + 1
            End If
        End If
        lastKeyEntered = inputChar

        ' Only keys with more than one letter start a cycle: the box turns LemonChiffon, the key
        ' is highlighted, and the timer restarts so the window counts from this press.
        If CType(Controls("lab" & inputChar & "T"), Label).Text.Replace("&&", "&").Length > 1 Then
            txtDataEntry.BackColor = Color.LemonChiffon
            HighlightKey(CInt(inputChar))
            cycleKeys = True
            timerCycle.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Inserts literal text such as * or # at the caret, replacing any selection, with the same
    ''' placement rules as a fresh key press. Any cycle is ended first so the inserted character is
    ''' never overwritten.
    ''' </summary>
    Public Sub InsertTextIntoBox(ByVal InputChar As String)

        ResetKeyCycle()

        ' See if a selection has been made in the text box
        Dim storeSelectionStart As Integer = txtDataEntry.SelectionStart
        If txtDataEntry.SelectionLength > 0 Then
            txtDataEntry.Text = txtDataEntry.Text.Substring(0, storeSelectionStart) & txtDataEntry.Text.Substring(storeSelectionStart + txtDataEntry.SelectionLength)
            txtDataEntry.SelectionStart = storeSelectionStart
        End If

        If storeSelectionStart = txtDataEntry.Text.Length Then
            txtDataEntry.Text &= InputChar
            txtDataEntry.SelectionStart = txtDataEntry.Text.Length
        ElseIf storeSelectionStart = 0 Then
            txtDataEntry.Text = InputChar & txtDataEntry.Text
            txtDataEntry.SelectionStart = 1
        Else
            txtDataEntry.Text = txtDataEntry.Text.Substring(0, storeSelectionStart) & InputChar & txtDataEntry.Text.Substring(storeSelectionStart)
            txtDataEntry.SelectionStart = storeSelectionStart + 1
        End If

    End Sub

    ''' <summary>
    ''' Turns the chosen digit's two labels white and all others yellow; the labels are found by
    ''' name, as in ProcessNumber.
    ''' </summary>
    Public Sub HighlightKey(ByVal KeyToHighLight As Integer)

        For i As Integer = 0 To 9
            If i = KeyToHighLight Then
                CType(Controls("lab" & i.ToString & "T"), Label).ForeColor = Color.White
                CType(Controls("lab" & i.ToString), Label).ForeColor = Color.White
            Else
                CType(Controls("lab" & i.ToString & "T"), Label).ForeColor = Color.Yellow
                CType(Controls("lab" & i.ToString), Label).ForeColor = Color.Yellow
            End If
        Next

    End Sub

    ''' <summary>
    ''' Hides any current message and stops its timer first, so an empty Message simply clears the
    ''' status area.
    ''' </summary>
    Public Sub ShowStatus(ByVal Message As String, ByVal KeepShowing As Boolean)

        ' Don't show the information yet
        labStatus.Hide()
        timerStatus.Enabled = False
        If Message = "" Then Exit Sub

        ' Display the text scaled for the different screen resolution
        labStatus.AutoSize = True
        labStatus.Text = Message
        ' The font is scaled by form width over 640, so a form 1386 wide scales it by about 2.17.
        Dim sizeFactor As Double = Me.Width / 640
        Dim newLabelFont As New Font(initialStatusLabelFont.FontFamily, CSng(initialStatusLabelFont.Size * sizeFactor), initialStatusLabelFont.Style)
        Dim oldFont As Font = labStatus.Font
        labStatus.Font = newLabelFont
        ' The replaced font is freed, but for the designer's one that each message scales from
        If oldFont IsNot initialStatusLabelFont Then oldFont.Dispose()

        ' A label wider than the space between the margins gets a fixed width inside them and
        ' moves to the top-left margin. A narrower one sits at the top right: with a width of
        ' 1386, a margin of 30 and a 400-wide label, Left is 956.
        If labStatus.Width > Me.Width - 2 * statusMargin Then
            ' Too wide!  Make the label take up enough width, and the height with wrap automatically
            Dim newHeight As Integer = labStatus.Height
            labStatus.AutoSize = False
            labStatus.Height = newHeight
            labStatus.Width = Me.Width - 2 * statusMargin
            ' x and y positions
            labStatus.Left = statusMargin
            labStatus.Top = statusMargin
        Else
            ' x and y positions
            labStatus.Left = Me.Width - labStatus.Width - statusMargin
            labStatus.Top = statusMargin
        End If
        labStatus.Show()

        ' When KeepShowing is True, the message stays until the next ShowStatus call.
        If Not KeepShowing Then
            timerStatus.Interval = timeToShow
            timerStatus.Enabled = True
        End If

        ' Pumps pending messages so the label paints even if the caller goes on working straight
        ' away.
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Runs once, timeToShow after a non-persistent message, then hides it and stops itself.
    ''' </summary>
    Private Sub timerStatus_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerStatus.Tick
        ' Hide the status text and disable itself
        labStatus.Hide()
        timerStatus.Enabled = False
    End Sub
End Class
