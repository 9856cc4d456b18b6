''' <summary>
''' A dialog that lists the descriptions of a supplied Extension array and records which entry the
''' user confirms, for use with a keyboard or a remote control. The caller must set Extensions
''' before the form loads, because Load calls BuildList, which walks that array. After the form
''' closes, SelectedExtension holds the confirmed list index, or -1 if the form closed any other
''' way. Hotkeys are looked up in tfbSettings and sent through the same handler as remote buttons,
''' so both inputs share one set of actions.
''' </summary>
Public Class SelectAction

    Private mExtensions() As Extension
    ''' <summary>
    ''' Stays -1 unless btnGreen_Click runs. The list index it receives matches the array position,
    ''' because BuildList adds items in array order.
    ''' </summary>
    Private mSelectedExtension As Integer = -1

    Friend Property Extensions() As Extension()
        Set(ByVal value As Extension())
            mExtensions = value
        End Set
        Get
            Return mExtensions
        End Get
    End Property

    Friend ReadOnly Property SelectedExtension() As Integer
        Get
            Return mSelectedExtension
        End Get
    End Property

    Private Sub SelectAction_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim resize As SizeF
        Dim oldListFont As Font
        Dim oldButtonFont As Font

        ' The original fonts are kept because the new point sizes are derived from them after the
        ' form is scaled.
        oldListFont = listActions.Font
        oldButtonFont = btnRed.Font

        RegionaliseButton(btnRed, "selectActionRed")
        RegionaliseButton(btnGreen, "selectActionGreen")

        'Firstly, resize this form for this screen
        Dim scaleFactor As Double
        ' Scales by the smaller of the width and height ratios against 640x480, so the form fits
        ' the screen. For a 1280x720 working area the ratios are 2.0 and 1.5, so it scales by 1.5.
        If CSng(System.Windows.Forms.Screen.GetWorkingArea(Me).Width / 640) > CSng(System.Windows.Forms.Screen.GetWorkingArea(Me).Height / 480) Then
            resize = New SizeF(System.Windows.Forms.Screen.GetWorkingArea(Me).Height / 480, System.Windows.Forms.Screen.GetWorkingArea(Me).Height / 480)
            Me.Scale(resize)
            scaleFactor = Me.Height() / 480
        Else
            resize = New SizeF(System.Windows.Forms.Screen.GetWorkingArea(Me).Width / 640, System.Windows.Forms.Screen.GetWorkingArea(Me).Width / 640)
            Me.Scale(resize)
            scaleFactor = Me.Width() / 310
        End If
        ' Left is (screen width - 2 × form width) / 2, which puts the form's right edge at the
        ' horizontal centre of the screen. Top centres it vertically.
        Me.Left = CInt((System.Windows.Forms.Screen.GetWorkingArea(Me).Width - Me.Width * 2) / 2)
        Me.Top = CInt((System.Windows.Forms.Screen.GetWorkingArea(Me).Height - Me.Height) / 2)

        'Fonts
        Dim newFont As Font
        ' CInt rounds the scaled point size, so 12pt at a factor of 1.5 becomes 18pt. Both buttons
        ' then share one Font object.
        newFont = New Font(oldListFont.FontFamily, CInt(oldListFont.SizeInPoints * scaleFactor), oldListFont.Style)
        listActions.Font = newFont
        newFont = New Font(oldButtonFont.FontFamily, CInt(oldButtonFont.SizeInPoints * scaleFactor), oldButtonFont.Style)
        btnRed.Font = newFont
        btnGreen.Font = newFont

        ' Needs at least one extension, because BuildList selects index 0.
        BuildList()

        'Ensure the focus is on the list
        Me.Focus()

        'Initialise the remote
        MceRemote.Initialize(Me.Handle, 0)

    End Sub

    ''' <summary>
    ''' Handles key presses for the form and all three controls. A lone Shift, Alt or Ctrl key is
    ''' ignored.
    ''' </summary>
    Private Sub SelectAction_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown, btnRed.KeyDown, btnGreen.KeyDown, listActions.KeyDown

        'First check whether the user has selected a hotkey which will launch a function
        If e.KeyCode <> Keys.ShiftKey AndAlso e.KeyCode <> Keys.Menu AndAlso e.KeyCode <> Keys.ControlKey Then

            Dim keyCodeName, actionToTake As String

            ' Renames keys to the names used in settings: Back becomes Backspace, Shift+8 becomes
            ' Star and Shift+3 becomes Hash.
            keyCodeName = e.KeyCode.ToString
            If keyCodeName = "Back" Then
                keyCodeName = "Backspace"
            ElseIf keyCodeName = "D8" AndAlso e.Shift() Then
                keyCodeName = "Star"
            ElseIf keyCodeName = "D3" AndAlso e.Shift() Then
                keyCodeName = "Hash"
            End If

            actionToTake = tfbSettings.LookupValue("actionToTake", keyCodeName)

            If actionToTake <> "" Then
                ' An action starting with "Send" has its remainder passed to SendKeys, so
                ' "Send{TAB}" sends "{TAB}". The length test ensures there is a remainder. Any
                ' other action goes to the remote-button handler.
                If actionToTake.StartsWith("Send") AndAlso actionToTake.Length > 4 Then
                    My.Computer.Keyboard.SendKeys(actionToTake.Substring(4))
                Else
                    MceRemote_ButtonPressed(actionToTake)
                End If
                ' A mapped hotkey is consumed here and skips the default key handling below.
                e.SuppressKeyPress = True
                Exit Sub
            End If

            If e.KeyCode = Keys.Enter Then
                btnGreen.PerformClick()
                e.SuppressKeyPress = True
            ElseIf e.KeyCode = Keys.Escape Then
                Me.Close()
            ElseIf e.KeyCode = Keys.F1 Then
                ShowHelp("selectActionHelp")
                MceRemote.Initialize(Me.Handle, 0)
                e.SuppressKeyPress = True
            ElseIf e.Shift() Then
                ' Shift plus a function key gives alternatives: F2 and F9 close, F3 confirms and
                ' F11 moves focus backwards.
                Select Case (e.KeyCode)
                    Case Keys.F2
                        Me.Close()
                        e.SuppressKeyPress = True
                    Case Keys.F3
                        btnGreen.PerformClick()
                        e.SuppressKeyPress = True
                    Case Keys.F9
                        Me.Close()
                        e.SuppressKeyPress = True
                    Case Keys.F11
                        My.Computer.Keyboard.SendKeys("+{TAB}")
                        e.SuppressKeyPress = True
                End Select
            End If

        End If

    End Sub

    Private Sub listActions_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles listActions.DoubleClick
        btnGreen.PerformClick()
    End Sub

    Protected Overrides Sub WndProc(ByRef msg As System.Windows.Forms.Message)
        ' Listen for operating system messages such as 
        ' remote control button presses

        If Not MceRemote.WndProcHandler(msg.Msg, msg.LParam, tfbSettings, "") Then
            ' Only messages the remote handler does not claim reach the base form.
            MyBase.WndProc(msg)
        End If
    End Sub

    ''' <summary>
    ''' Receives both real remote buttons and hotkey actions mapped in KeyDown. ZoomOut, ZoomIn and
    ''' unmatched names do nothing.
    ''' </summary>
    Private Sub MceRemote_ButtonPressed(ByVal actionToTake As String) Handles MceRemote.ButtonPressed

        Select Case actionToTake
            Case "Help"
                ShowHelp("selectActionHelp")
                MceRemote.Initialize(Me.Handle, 0)

            Case "PageUp"
                My.Computer.Keyboard.SendKeys("{PGUP}")

            Case "PageDown"
                My.Computer.Keyboard.SendKeys("{PGDN}")

            Case "Back"
                Me.Close()

            Case "RedButton"
                btnRed.PerformClick()

            Case "GreenButton"
                btnGreen.PerformClick()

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

    Private Sub btnRed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRed.Click
        ' Closing here leaves SelectedExtension at -1, so the caller sees no choice.
        Me.Close()
    End Sub

    Private Sub btnRed_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.GotFocus
        ' A focused button shows coloured text on white, and LostFocus restores white text on the
        ' button colour.
        btnRed.ForeColor = Drawing.Color.Red
        btnRed.BackColor = Drawing.Color.White
    End Sub

    Private Sub btnRed_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.LostFocus
        btnRed.ForeColor = Drawing.Color.White
        btnRed.BackColor = Drawing.Color.Red
    End Sub

    Private Sub btnGreen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGreen.Click
        ' Becomes -1 if the list has no selection.
        mSelectedExtension = listActions.SelectedIndex
        Me.Close()
    End Sub

    Private Sub btnGreen_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGreen.GotFocus
        btnGreen.ForeColor = Drawing.Color.Green
        btnGreen.BackColor = Drawing.Color.White
    End Sub

    Private Sub btnGreen_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGreen.LostFocus
        btnGreen.ForeColor = Drawing.Color.White
        btnGreen.BackColor = Drawing.Color.Green
    End Sub

    Public Sub BuildList()
        ' Items are appended without clearing the list, in array order, so list and array indexes
        ' match.
        For Each e As Extension In mExtensions
            listActions.Items.Add(e.Description)
        Next
        listActions.SelectedIndex = 0
    End Sub

End Class
