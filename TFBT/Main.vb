' Shows a scaled, centred message form with one red button that closes it. Load scales the form
' first, because the font multiplier comes from the scaled size. Any key other than a lone
' modifier, and any remote button press, clicks that button. When autoClose is set, a timer counts
' secondsToGo down and then exits the application.
Imports TenFootClasses
Imports TenFootClasses.TFComponents

Public Class Main
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ' Form-level variables.
    Private secondsToGo As Integer = 0

    'Handles the form being loaded
    Private Sub Main_Load(ByVal sender As Object, _
                          ByVal e As System.EventArgs) _
                          Handles MyBase.Load
        'The default labMessage font
        Dim fontMessage As Font = labMessage.Font
        Dim fontButtons As Font = btnRed.Font
        Dim fontVersion As Font = labVersion.Font
        Dim multiplier As Double

        RegionaliseButton(btnRed, "TFBTRed")

        'Scale the form up if necessary
        If CSng(Screen.GetWorkingArea(Me).Width / 640) > CSng(Screen.GetWorkingArea(Me).Height / 480) Then
            Me.Scale(New SizeF(Screen.GetWorkingArea(Me).Height / 480, Screen.GetWorkingArea(Me).Height / 480))
            ' Scale resizes bounds but not fonts, so this multiplier is kept to rebuild the fonts
            ' below.
            multiplier = Me.Height / 480
        Else
            Me.Scale(New SizeF(Screen.GetWorkingArea(Me).Width / 640, Screen.GetWorkingArea(Me).Width / 640))
            multiplier = Me.Width / 620
        End If
        ' Centres the scaled form within the working area.
        Me.Left = (Screen.GetWorkingArea(Me).Width - Me.Width) / 2
        Me.Top = (Screen.GetWorkingArea(Me).Height - Me.Height) / 2

        'Recreate the fonts
        fontMessage = New Font(fontMessage.FontFamily, _
                         CInt(fontMessage.SizeInPoints * multiplier), _
                         fontMessage.Style)
        labMessage.Font = fontMessage

        fontVersion = New Font(fontVersion.FontFamily, _
                         CInt(fontVersion.SizeInPoints * multiplier), _
                         fontVersion.Style)
        labVersion.Font = fontVersion

        fontButtons = New Font(fontButtons.FontFamily, _
                         CInt(fontButtons.SizeInPoints * multiplier), _
                         fontButtons.Style)
        btnRed.Font = fontButtons

        labMessage.Text = actionTaken
        labVersion.Text = RegionaliseText("TFBT16", "Version") & ": " & versionNumber & minorVersionNumber
        btnRed.Focus()
        ' Registers this window's handle so that remote messages reach WndProc.
        MceRemote.Initialize(Me.Handle, 0)

        If autoClose Then
            ' Falls back to 5 when the setting is absent.
            secondsToGo = tfbSettings.GetIntegerSetting("SecondsToShowSuccessMessage", 5)
            CloseTimer.Enabled = True
        End If

    End Sub

    'Handles the Window Proc
    Protected Overrides Sub WndProc(ByRef msg As System.Windows.Forms.Message)
        ' The handler returns True when it consumed the message; otherwise normal processing runs.
        If Not MceRemote.WndProcHandler(msg.Msg, msg.LParam, tfbSettings, "") Then
            MyBase.WndProc(msg)
        End If
    End Sub


    'Key handlers
    Private Sub Main_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown, btnRed.KeyDown
        ' Shift, Alt (Menu) and Control pressed alone are ignored, so they don't dismiss the form.
        If e.KeyCode = Keys.ShiftKey Then
            Exit Sub
        ElseIf e.KeyCode = Keys.Menu Then
            Exit Sub
        ElseIf e.KeyCode = Keys.ControlKey Then
            Exit Sub
        End If
        btnRed.PerformClick()
    End Sub

    'Handles a MCE Remote button press
    Private Sub MceRemote_ButtonPressed(ByVal keyPressed As String) Handles MceRemote.ButtonPressed
        btnRed.PerformClick()
    End Sub

    'Click events for the buttons
    Private Sub btnRed_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.Click
        Me.Close()
    End Sub

    'Focus events setting and restoring colours
    Private Sub btnRed_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.GotFocus
        ' Swaps the foreground and background colours to show focus, and LostFocus restores them.
        btnRed.ForeColor = Color.Red
        btnRed.BackColor = Color.White
    End Sub

    Private Sub btnRed_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.LostFocus
        btnRed.ForeColor = Color.White
        btnRed.BackColor = Color.Red
    End Sub

    'Handle closing
    Private Sub CloseTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseTimer.Tick
        ' With 5 seconds, the ticks show 4, 3, 2 and 1, and the tick after that closes the form.
        ' Application.Exit ends the whole program, not just this form.
        If secondsToGo < 2 Then
            CloseTimer.Enabled = False
            Me.Close()
            System.Windows.Forms.Application.Exit()
        Else
            secondsToGo = secondsToGo - 1
            labMessage.Text = actionTaken & vbCrLf & vbCrLf & RegionaliseText("TFBT18", "Window will close in") & Str(secondsToGo) & " " & RegionaliseText("TFBT19", "seconds.")
            ' Lets the updated label repaint before the next tick.
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

End Class
