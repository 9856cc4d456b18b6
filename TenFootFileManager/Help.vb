' Shows help text in a text box on a form that scales to the screen's working area, centres itself
' and takes its opacity, colours and font size from tfbSettings. Up and Down scroll one line. Page
' keys are left to the text box. Remote buttons send page keys. Any other key, remote action or
' mouse click closes the form. Window messages reach MceRemote first, after Help_Load has
' initialized it with the form handle.
Imports TenFootClasses


Public Class Help

#Region "Properties"
    Public Property HelpText() As String
        Get
            Return mHelpText
        End Get
        Set(ByVal Value As String)
            mHelpText = Value
        End Set
    End Property
#End Region

#Region "API Calls"
    Private Declare Function HideCaret Lib "user32" (ByVal hwnd As IntPtr) As Integer
#End Region

#Region "Private Members"
    Private mHelpText As String

#End Region

    ''' <summary>
    ''' Hides the text box caret each time the form becomes active.
    ''' </summary>
    Private Sub Help_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        HideCaret(txtHelp.Handle)
    End Sub

    Private Sub Help_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim mySZ As Drawing.SizeF

        Dim oldFont As System.Drawing.Font = Me.txtHelp.Font
        Dim newFont As System.Drawing.Font
        Dim myScale As Double

        ' Scales by whichever axis is tighter against a 640x480 design size, keeping the aspect
        ' ratio; for a 1920x1080 working area 1920/640 = 3 exceeds 1080/480 = 2.25, so both axes
        ' scale by 2.25.
        If CSng(Screen.GetWorkingArea(Me).Width / 640) > CSng(Screen.GetWorkingArea(Me).Height / 480) Then
            mySZ = New SizeF(Screen.GetWorkingArea(Me).Height / 480, Screen.GetWorkingArea(Me).Height / 480)
            Me.Scale(mySZ)
            ' Read back from the scaled form and later multiplies the base font size.
            myScale = Me.Height / 480
        Else
            mySZ = New SizeF(Screen.GetWorkingArea(Me).Width / 640, Screen.GetWorkingArea(Me).Width / 640)
            Me.Scale(mySZ)
            myScale = Me.Width / 620
        End If

        Me.Left = (Screen.GetWorkingArea(Me).Width - Me.Width) / 2
        Me.Top = (Screen.GetWorkingArea(Me).Height - Me.Height) / 2

        ' The setting is a percentage, so the default 75 gives an opacity of 0.75.
        Me.Opacity = tfbSettings.GetIntegerSetting("helpPageOpacity", 75) / 100
        ' Adding &HFF000000 sets the alpha byte so the stored RGB value is drawn fully opaque.
        Me.BackColor = System.Drawing.Color.FromArgb(tfbSettings.GetIntegerSetting("helpPageColour", 0) + &HFF000000)
        Me.txtHelp.BackColor = System.Drawing.Color.FromArgb(tfbSettings.GetIntegerSetting("helpPageColour", 0) + &HFF000000)
        ' The text colour is stored as a hexadecimal RGB string and parsed in base 16.
        Me.txtHelp.ForeColor = System.Drawing.Color.FromArgb(Convert.ToInt32(tfbSettings.GetStringSetting("helpColour", "FFFF00"), 16) + &HFF000000)

        ' Base point size times myScale, e.g. 24 * 2.25 = 54 points.
        newFont = New Font(oldFont.FontFamily, CSng(tfbSettings.GetIntegerSetting("helpPageBaseFont", 24) * myScale), oldFont.Style)

        Me.txtHelp.Font = newFont
        Me.txtHelp.Text = mHelpText
        Me.txtHelp.SelectionStart = 0

        Me.MceRemote.Initialize(Me.Handle, 0)
    End Sub

    Protected Overrides Sub WndProc(ByRef msg As Message)
        ' Messages that MceRemote reports as handled skip default processing; the rest go to the
        ' base form.
        If Me.MceRemote.WndProcHandler(msg.Msg, msg.LParam, tfbSettings, "") = False Then
            MyBase.WndProc(msg)
        End If
    End Sub

    Private Sub txtHelp_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtHelp.MouseDown
        Me.Close()
    End Sub

    Private Sub txtHelp_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles txtHelp.PreviewKeyDown
        ' Up and Down are marked as input keys so txtHelp_KeyDown receives them.
        Select Case e.KeyCode
            Case Keys.Down
                e.IsInputKey = True
            Case Keys.Up
                e.IsInputKey = True
            Case Keys.PageUp

            Case Keys.PageDown

            Case Else
                Me.Close()
        End Select
    End Sub

    Private Sub txtHelp_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtHelp.KeyDown
        Dim currentFirstCharOffset As Integer
        Dim currentFirstCharLine As Integer

        Dim line As Integer
        Dim currentLine As Integer

        Dim currentFirstCharBottom As Integer
        Dim distanceToMove As Integer

        If e.KeyCode = Keys.Up Then
            ' The character at client point (1,1) is the first visible one; walking back from it,
            ' the first index on an earlier line ends the previous line, and scrolling the caret
            ' there reveals that line.
            currentFirstCharOffset = Me.txtHelp.GetCharIndexFromPosition(New Point(1, 1))
            currentFirstCharLine = Me.txtHelp.GetLineFromCharIndex(currentFirstCharOffset)
            For line = currentFirstCharOffset - 1 To 0 Step -1
                currentLine = Me.txtHelp.GetLineFromCharIndex(line)
                If currentLine < currentFirstCharLine Then
                    Me.txtHelp.SelectionStart = line
                    Me.txtHelp.ScrollToCaret()
                    Exit For
                End If
            Next
            ' Stops the text box from also moving its own caret.
            e.SuppressKeyPress = True
        ElseIf e.KeyCode = Keys.Down Then
            currentFirstCharOffset = Me.txtHelp.GetCharIndexFromPosition(New Point(1, 1))
            currentFirstCharLine = Me.txtHelp.GetLineFromCharIndex(currentFirstCharOffset)
            distanceToMove = 0
            ' The first character on a later line gives the line height as a Y difference; on the
            ' last line none exists, distanceToMove stays 0 and nothing scrolls.
            For line = currentFirstCharOffset To Me.txtHelp.Text.Length - 1
                currentLine = Me.txtHelp.GetLineFromCharIndex(line)
                If currentLine > currentFirstCharLine Then
                    currentFirstCharBottom = Me.txtHelp.GetPositionFromCharIndex(line).Y
                    distanceToMove = currentFirstCharBottom - Me.txtHelp.GetPositionFromCharIndex(currentFirstCharOffset).Y
                    Exit For
                End If
            Next
            If distanceToMove <> 0 Then
                ' Scrolls to the first character that would fall below the bottom after a one-line
                ' move; with 20-pixel lines in a 400-pixel box, a character at Y 390 gives 410 >
                ' 400.
                For line = currentFirstCharOffset To Me.txtHelp.Text.Length - 1
                    If Me.txtHelp.GetPositionFromCharIndex(line).Y + distanceToMove > Me.txtHelp.Height Then
                        Me.txtHelp.SelectionStart = line
                        Me.txtHelp.ScrollToCaret()
                        Exit For
                    End If
                Next
            End If

            e.SuppressKeyPress = True
        End If

    End Sub
    Private Sub MceRemote_ButtonPressed(ByVal actionToTake As String) Handles MceRemote.ButtonPressed

        ' Up and Down also send page keys, so the remote moves a page at a time.
        Select Case actionToTake
            Case "Up"
                My.Computer.Keyboard.SendKeys("{PGUP}")

            Case "Down"
                My.Computer.Keyboard.SendKeys("{PGDN}")

            Case "PageUp"
                My.Computer.Keyboard.SendKeys("{PGUP}")

            Case "PageDown"
                My.Computer.Keyboard.SendKeys("{PGDN}")

            Case Else
                Me.Close()
        End Select
    End Sub
End Class
