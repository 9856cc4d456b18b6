Option Strict On

Imports TenFootClasses

''' <summary>
''' Full-screen text viewer. It scales itself from the 640x480 design to the screen, then takes
''' remote and keyboard actions for scrolling, zoom and word wrap.
''' </summary>
Public Class ShowText

#Region " Declarations "

    Private initialStatusLabelFont As Font
    Private statusMargin As Integer
    Private timeToShow As Integer
    Private updatingYellowButton As Boolean = False

    Private firstActivation As Boolean = True
    Private mMailText As String = ""

    ''' <summary>
    ''' In Win32, HideCaret calls nest, so the caret shows again only after one ShowCaret for each
    ''' HideCaret.
    ''' </summary>
    Private Declare Function HideCaret Lib "user32" (ByVal hwnd As IntPtr) As Integer
    Private Declare Function ShowCaret Lib "user32" (ByVal hwnd As IntPtr) As Integer

#End Region

#Region " Properties "

    ''' <summary>
    ''' The text reaches the box only through ShowMailText, which Load calls, so set this before
    ''' showing the form.
    ''' </summary>
    Public Property MailText() As Object
        Get
            Return mMailText
        End Get
        Set(ByVal Value As Object)
            mMailText = CType(Value, String)
        End Set
    End Property

#End Region

#Region " Form "

    Private Sub ShowText_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

        ' By default, status messages show for 1500 ms and sit 30 px from the edges.
        timeToShow = tfbSettings.GetIntegerSetting("timeToShowStatus", 1500)
        statusMargin = tfbSettings.GetIntegerSetting("statusMessageMargin", 30)

        ' ******************************************************************************************
        ' Fonts Notes:
        ' ******************************************************************************************

        ' So note my mistake number 1. I assumed that the fonts would be automatically scaled by 
        ' the AutoScale properties, and so set up the designer to the size that I wanted to see in
        ' my development environment. This was a mistake, because the auto scaling of the text 
        ' isn't performed.

        ' So for my next mistake. I then assumed that I needed to program the scaling of the 
        ' fonts because of my first mistake. Actually I suspect that this is probably correct,
        ' but read the next stage..


        ' But then I found out how to change to a better screen size for my development environment.
        ' Fonts when referred to in the designer are not scaled at all, so you can see them at 
        ' exactly the size you would expect.

        ' The very cunning trick to getting around this is to set a margin of some small percentage
        ' around about 5%, set the font, then autoscale.

        ' This brings it's own issues with regionalisation, as if you set a regionalised font via
        ' Windows Forms Regionalisation in the designer, it seems to reset the whole screen to the
        ' new UI Culture, including resetting the font to the DEFAULT font and the DEFAULT size.
        ' This means that you need to set your AutoScale size on a pre-regionalised size.

        ' I have retained the margin feature on these forms to handle differing proportions.

        ' ******************************************************************************************
        ' Anyway, here's my font related code...
        ' ******************************************************************************************

        Dim txtTextFont As Font = txtText.Font
        Dim btnRedFont As Font = btnRed.Font

        initialStatusLabelFont = labStatus.Font ' Save the status label font for later.

        Dim newWidth As Single
        Dim newHeight As Single
        Dim ScaleFactor As Double

        RegionaliseButton(btnRed, "showTextRed") ' Set the new button label.

        ' Scale uniformly by the smaller of the two ratios to the 640x480 design, so the whole
        ' form fits the working area. For a 1920x1080 area, 1920/640 = 3 and 1080/480 = 2.25, so
        ' everything is scaled by 2.25.
        If Screen.GetWorkingArea(Me).Width / 640 > Screen.GetWorkingArea(Me).Height / 480 Then
            newWidth = CSng(Screen.GetWorkingArea(Me).Height / 480)
            newHeight = CSng(Screen.GetWorkingArea(Me).Height / 480)
            Me.Scale(New SizeF(newWidth, newHeight))
            ScaleFactor = Me.Height / 480
        Else
            newWidth = CSng(Screen.GetWorkingArea(Me).Width / 640)
            newHeight = CSng(Screen.GetWorkingArea(Me).Width / 640)
            Me.Scale(New SizeF(newWidth, newHeight))
            ScaleFactor = Me.Width / 620
        End If

        ' Centre the scaled form in the working area.
        Me.Left = CType(Screen.GetWorkingArea(Me).Left + (Screen.GetWorkingArea(Me).Width - Me.Width) / 2, Integer)
        Me.Top = CType(Screen.GetWorkingArea(Me).Top + (Screen.GetWorkingArea(Me).Height - Me.Height) / 2, Integer)

        ' Zero means nothing has been saved yet. FinishUp stores the size rounded to whole points.
        Dim newTextFontSize As Integer = tfbSettings.GetIntegerUserSetting("lastFontSize", 0)
        Dim newTextFont As Font
        If newTextFontSize = 0 Then
            ' With no saved size, scale the designer font along with the form and round to whole
            ' points. At a factor of 2.25, 24 pt becomes 54 pt.
            newTextFont = New Font(txtTextFont.FontFamily, CType(txtTextFont.SizeInPoints * ScaleFactor, Integer), txtTextFont.Style)
        Else
            newTextFont = New Font(txtTextFont.FontFamily, newTextFontSize, txtTextFont.Style)
        End If
        txtText.Font = newTextFont

        ' One font object is shared by both buttons.
        Dim newButtonFont As Font = New Font(btnRedFont.FontFamily, CType(btnRedFont.SizeInPoints * ScaleFactor, Integer), btnRedFont.Style)
        btnRed.Font = newButtonFont
        btnGreen.Font = newButtonFont

        ShowMailText()

        Me.Focus()
        ' Initialize is called again after each ShowHelp below. Keep those calls in step with this
        ' one.
        MceRemote.Initialize(Me.Handle, 0)

    End Sub

    Private Sub ShowText_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated

        ' You would think that the Forms Load Event or Show Event would be the place to put this.
        ' But it does not seem to work.

        If firstActivation Then
            ' The caret is hidden only in wrap mode. ToggleWordWrap shows it again when wrapping
            ' is turned off.
            If txtText.WordWrap Then
                HideCaret(txtText.Handle)
            End If
            ShowStatus(RegionaliseText("showText1", "Press More or F1 for help"))
            firstActivation = False
        End If

    End Sub

    Private Sub txtText_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles txtText.MouseDown

        ShowHideButtons()

    End Sub

    Private Sub txtText_PreviewKeyDown(ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs) Handles txtText.PreviewKeyDown

        Select Case e.KeyCode

            Case Keys.Up
                ' Marked as input keys so Up and Down reach the KeyDown handler, which scrolls by
                ' line in wrap mode.
                e.IsInputKey = True

            Case Keys.Down
                e.IsInputKey = True

        End Select

    End Sub

    Private Sub ShowText_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown, txtText.KeyDown, btnGreen.KeyDown, btnRed.KeyDown

        ' ********************************************************************************************************************
        ' Some controls have their own keydown events, PageUp, PageDown, Up Arrows, Down Arrows, Left Arrow, Right Arrow,
        ' Enter key, Escape Key?
        ' ********************************************************************************************************************

        If e.KeyCode = Keys.ShiftKey Then
            Exit Sub
        End If

        If e.KeyCode = Keys.Menu Then
            Exit Sub
        End If

        If e.KeyCode = Keys.ControlKey Then
            Exit Sub
        End If

        ' Bare Shift, Alt and Ctrl presses have already returned, so this is a real key. Back,
        ' Shift+D8 and Shift+D3 are renamed to the names used in the actionToTake lookup.
        Dim keyName As String = e.KeyCode.ToString

        If keyName = "Back" Then
            keyName = "Backspace"
        ElseIf (keyName = "D8") AndAlso (e.Shift = True) Then
            keyName = "Star"
        ElseIf (keyName = "D3") AndAlso (e.Shift = True) Then
            keyName = "Hash"
        End If

        Dim actionToTake As String = tfbSettings.LookupValue("actionToTake", keyName)
        If actionToTake <> "" Then
            ' A value such as "Send{PGDN}" has its tail passed to SendKeys. A bare "Send" is
            ' handled as a button action instead.
            If actionToTake.StartsWith("Send") AndAlso actionToTake.Length > 4 Then
                My.Computer.Keyboard.SendKeys(actionToTake.Substring(4))
            Else
                MceRemote_ButtonPressed(actionToTake)
            End If
            ' A configured mapping wins. Enter, Escape, F1, the arrows and the Shift+F keys below
            ' are only handled when the lookup returns nothing.
            e.SuppressKeyPress = True
        Else

            If e.KeyCode = Keys.Enter Then

                FinishUp()

            ElseIf e.KeyCode = Keys.Escape Then

                FinishUp()

            ElseIf e.KeyCode = Keys.F1 Then

                ShowHelp("showTextHelp")
                MceRemote.Initialize(Me.Handle, 0)
                e.SuppressKeyPress = True
                ' http://sourceforge.net/forum/forum.php?forum_id=369734

                ' The following is a lot of stuff to try and handle the in built Word Wrap / Scroll behaviour of a TextBox ( which can't be 
                ' disabled ). This has been very poor, and I am really not sure if it is worth the effort. In testing it seems to work
                ' OK with a small font, but wraps way to early in a large font. I think we can do better by just ScrollToCaret processing in
                ' Word Wrap Disabled mode.

            ElseIf e.KeyCode = Keys.Up Then

                If txtText.WordWrap Then

                    Dim topVisibleLine As Integer
                    Dim charIndexOfFirstCharInLine As Integer
                    ' The character at (1,1) is the first one shown, so its line is the top
                    ' visible line. Walking back finds the last character of the line above. At
                    ' the very top the loop does not run and nothing moves, but the key is still
                    ' swallowed.
                    charIndexOfFirstCharInLine = txtText.GetCharIndexFromPosition(New Point(1, 1))
                    topVisibleLine = txtText.GetLineFromCharIndex(charIndexOfFirstCharInLine)
                    Dim i As Integer
                    For i = charIndexOfFirstCharInLine - 1 To 0 Step -1
                        If txtText.GetLineFromCharIndex(i) < topVisibleLine Then
                            txtText.SelectionStart = i
                            txtText.ScrollToCaret()
                            Exit For
                        End If
                    Next
                    e.SuppressKeyPress = True

                End If

            ElseIf e.KeyCode = Keys.Down Then

                If txtText.WordWrap Then

                    Dim topVisibleLine As Integer
                    Dim charIndexOfFirstCharInLine As Integer
                    charIndexOfFirstCharInLine = txtText.GetCharIndexFromPosition(New Point(1, 1))
                    topVisibleLine = txtText.GetLineFromCharIndex(charIndexOfFirstCharInLine)
                    Dim lineHeight As Integer = 0
                    Dim i As Integer
                    ' Measure one line's height as the Y gap between the top visible line and the
                    ' next one. It stays zero when the top line is the last line, and then nothing
                    ' scrolls.
                    For i = charIndexOfFirstCharInLine To txtText.Text.Length - 1
                        If txtText.GetLineFromCharIndex(i) > topVisibleLine Then
                            Dim pt As Point = txtText.GetPositionFromCharIndex(i)
                            lineHeight = pt.Y - txtText.GetPositionFromCharIndex(charIndexOfFirstCharInLine).Y
                            Exit For
                        End If
                    Next
                    If Not lineHeight = 0 Then
                        Dim j As Integer
                        ' Find the first character whose line would run past the bottom edge, then
                        ' scroll just far enough to bring it into view.
                        For j = charIndexOfFirstCharInLine To txtText.Text.Length - 1
                            If txtText.GetPositionFromCharIndex(j).Y + lineHeight > txtText.Height Then
                                txtText.SelectionStart = j
                                txtText.ScrollToCaret()
                                Exit For
                            End If
                        Next
                    End If
                    e.SuppressKeyPress = True

                End If

            ElseIf e.Shift Then

                Select Case e.KeyCode

                    Case Keys.F2

                        FinishUp()
                        e.SuppressKeyPress = True

                    Case Keys.F3

                        ToggleWordWrap()
                        e.SuppressKeyPress = True

                    Case Keys.F6

                        ShowHideButtons()
                        e.SuppressKeyPress = True

                    Case Keys.F7

                        ZoomOut()
                        e.SuppressKeyPress = True

                    Case Keys.F8

                        ZoomIn()
                        e.SuppressKeyPress = True

                    Case Else

                        ' Key Not handled.

                End Select

            End If
        End If

    End Sub

#End Region

#Region " Remote Control "

    Protected Overrides Sub WndProc(ByRef msg As System.Windows.Forms.Message)
        ' The remote handler sees every message first. Only messages it does not handle reach the
        ' base window procedure.
        If Not MceRemote.WndProcHandler(msg.Msg, msg.LParam, tfbSettings, "") Then
            MyBase.WndProc(msg)
        End If
    End Sub

    Private Sub MceRemote_ButtonPressed(ByVal actionToTake As String) Handles MceRemote.ButtonPressed

        Select Case actionToTake

            Case "Help"
                ShowHelp("showTextHelp")
                MceRemote.Initialize(Me.Handle, 0)

            Case "PageUp"
                My.Computer.Keyboard.SendKeys("{PGUP}")

            Case "PageDown"
                My.Computer.Keyboard.SendKeys("{PGDN}")

            Case "Back"
                FinishUp()

            Case "RedButton"
                FinishUp()

            Case "GreenButton"
                ToggleWordWrap()

            Case "Menu"
                ShowHideButtons()

            Case "ZoomOut"
                ZoomOut()

            Case "ZoomIn"
                ZoomIn()

            Case "Tab"
                My.Computer.Keyboard.SendKeys("{TAB}")

            Case "BackTab"
                My.Computer.Keyboard.SendKeys("+{TAB}")

            Case "Stop"
                ' PerformClick raises Click only while the button can be selected, so Stop does
                ' nothing while the buttons are hidden.
                btnRed.PerformClick()

        End Select

    End Sub

#End Region

#Region " Controls "

#Region " Red Button "

    Private Sub btnRed_Click(ByVal sender As Object, ByVal e As EventArgs) _
    Handles btnRed.Click

        FinishUp()

    End Sub

    Private Sub btnRed_GotFocus(ByVal sender As Object, ByVal e As EventArgs) _
    Handles btnRed.GotFocus

        btnRed.ForeColor = Color.Red
        btnRed.BackColor = Color.White

    End Sub

    Private Sub btnRed_LostFocus(ByVal sender As Object, ByVal e As EventArgs) _
    Handles btnRed.LostFocus

        btnRed.ForeColor = Color.White
        btnRed.BackColor = Color.Red

    End Sub

#End Region

#Region " Green Button "

    Private Sub btnGreen_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles btnGreen.Click

        ToggleWordWrap()

    End Sub

    Private Sub btnGreen_GotFocus(ByVal sender As Object, ByVal e As EventArgs) _
    Handles btnGreen.GotFocus

        btnGreen.ForeColor = Color.Green
        btnGreen.BackColor = Color.White

    End Sub

    Private Sub btnGreen_LostFocus(ByVal sender As Object, ByVal e As EventArgs) _
    Handles btnGreen.LostFocus

        btnGreen.ForeColor = Color.White
        btnGreen.BackColor = Color.Green

    End Sub

#End Region

#End Region

#Region " Sub Routines "

    Public Sub ShowStatus(ByVal Message As String, Optional ByVal KeepShowing As Boolean = False)

        ' Hide any earlier message and stop its timer first, so a new message gets its full time.
        ' An empty message only clears.
        labStatus.Hide()
        timerStatus.Enabled = False

        If Message = "" Then
            Exit Sub
        End If

        labStatus.AutoSize = True
        labStatus.Text = Message

        ' Get our required font size.
        Dim messageFont As Font
        Dim prop As Double = Me.Width / 640
        ' Always scale from the font saved at load, so repeated messages do not compound. At a
        ' form width of 1440, 15.75 pt times 2.25 gives about 35.4 pt.
        messageFont = New Font(initialStatusLabelFont.FontFamily, CType(initialStatusLabelFont.Size * prop, Single), initialStatusLabelFont.Style)
        Dim oldFont As Font = labStatus.Font
        labStatus.Font = messageFont
        ' The replaced font is freed, but for the designer's one that each message scales from
        If oldFont IsNot initialStatusLabelFont Then oldFont.Dispose()

        If labStatus.Width > (Me.Width - (2 * statusMargin)) Then
            ' Turn on word wrapping.
            Dim height As Integer = labStatus.Height
            ' Keep the single-line height measured while auto-sized, so over-long text is cut off
            ' with an ellipsis rather than growing the label.
            labStatus.AutoSize = False
            labStatus.Height = height
            labStatus.Width = Me.Width - (2 * statusMargin)
            labStatus.Left = statusMargin
            labStatus.Top = statusMargin
        Else
            ' A message that fits is right-aligned, statusMargin in from the right and top edges.
            labStatus.Left = Me.Width - labStatus.Width - statusMargin
            labStatus.Top = statusMargin
        End If

        labStatus.Show()
        ' With KeepShowing set, the message stays until the next ShowStatus call.
        If KeepShowing = False Then
            timerStatus.Interval = timeToShow
            timerStatus.Enabled = True
        End If

        ' Let the label paint now, in case the caller is busy straight after.
        Windows.Forms.Application.DoEvents()

    End Sub

    Private Sub timerStatus_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timerStatus.Tick

        labStatus.Hide()
        timerStatus.Enabled = False

    End Sub

    Public Sub ShowMailText()

        With txtText
            .Text = mMailText
            .SelectionStart = 0

            ' Any value other than "Wrap" means unwrapped. FinishUp writes either "Wrap" or
            ' "DoNotWrap".
            Dim wordWrapStatus As String = tfbSettings.GetStringUserSetting("lastWordWrapStatus", "Wrap")

            If wordWrapStatus = "Wrap" Then
                .WordWrap = True
                btnGreen.Text = RegionaliseText("showText2", "Do not wrap text")
            Else
                .ScrollBars = ScrollBars.Both
                .WordWrap = False
                btnGreen.Text = RegionaliseText("showText3", "Wrap text")
            End If
        End With

    End Sub

    Public Sub ShowHideButtons()

        If btnRed.Visible = True Then
            btnRed.Visible = False
            btnGreen.Visible = False
        Else
            btnRed.Visible = True
            btnGreen.Visible = True
        End If

    End Sub

    Public Sub ZoomIn()

        With txtText

            Dim textFont As Font = .Font

            Dim newTextFont As Font = New Font(textFont.FontFamily, CType(textFont.SizeInPoints + 2, Integer), textFont.Style)

            .Font = newTextFont

            If .WordWrap Then HideCaret(.Handle)

        End With

    End Sub

    Public Sub ZoomOut()

        With txtText

            Dim textFont As Font = .Font

            ' Shrinking stops once the size is 8 pt or less, so 9 pt still drops to 7 pt. ZoomIn
            ' has no upper limit.
            If textFont.SizeInPoints <= 8 Then
                Exit Sub
            End If
            Dim newTextFont As Font = New Font(textFont.FontFamily, CType(textFont.SizeInPoints - 2, Integer), textFont.Style)
            .Font = newTextFont
            If .WordWrap Then HideCaret(.Handle)

        End With

    End Sub

    Public Sub ToggleWordWrap()

        With txtText

            Dim charIndexOfFirstCharInLine As Integer
            ' Keep the reader's place across rewrapping. The top visible character may sit inside
            ' a soft-wrapped line, so step back to just after the nearest CR or LF, or to index 0,
            ' and scroll there afterwards.
            charIndexOfFirstCharInLine = .GetCharIndexFromPosition(New Point(1, 1))

            ' There is a problem here if the line is neither the first line, nor a Hard Line.
            ' So we first work backwards to the previous "\r" or "\n" or start of the text control.
            Dim firstCharIndex As Integer = 0
            Dim i As Integer

            For i = charIndexOfFirstCharInLine To 1 Step -1
                If (txtText.Text.Substring(i - 1, 1) = vbCr) OrElse (txtText.Text.Substring(i - 1, 1) = vbLf) Then
                    firstCharIndex = i
                    Exit For
                End If
            Next
            ' End of added code.

            If .WordWrap Then
                .ScrollBars = ScrollBars.Both
                .WordWrap = False
                ShowCaret(.Handle)
                btnGreen.Text = RegionaliseText("showText3", "Wrap text")
            Else
                .ScrollBars = ScrollBars.Vertical
                .WordWrap = True
                HideCaret(.Handle)
                btnGreen.Text = RegionaliseText("showText2", "Do not wrap text")
            End If

            .SelectionLength = 0
            .SelectionStart = firstCharIndex
            .ScrollToCaret()

        End With

    End Sub

    Public Sub FinishUp()

        ' Save the zoom size. Good code setting sort of names, huh?
        tfbSettings.SetUserSetting("lastFontSize", txtText.Font.SizeInPoints.ToString("#0")) ' Quick and nasty!

        If txtText.WordWrap Then
            tfbSettings.SetUserSetting("lastWordWrapStatus", "Wrap")
        Else
            tfbSettings.SetUserSetting("lastWordWrapStatus", "DoNotWrap")
        End If

        ' Saved before closing so the next Load picks up the size and wrap choice.
        tfbSettings.SaveUserSettings()
        Me.Close()

    End Sub

#End Region

End Class
