' Shows help text in a window sized to the screen and coloured from stored settings, and closes on
' most input. Load scales and centres the form, applies the settings, copies in the text, then
' registers the window with MceRemote. WndProc offers each window message to that object first.
' Its ButtonPressed event and keyboard remappings both end in one action handler. Up and Down keys
' scroll one line by moving the caret; other unmapped keys close the form.
Imports TenFootClasses

Public Class Help

    ''' <summary>
    ''' Read only during Load, so HelpText must be set before the form is shown; later changes do
    ''' not reach the text box.
    ''' </summary>
    Dim mHelpText As String

    Public Property HelpText() As String
        Get
            Return mHelpText
        End Get
        Set(ByVal value As String)
            mHelpText = value
        End Set
    End Property

    Private Declare Function HideCaret Lib "user32" (ByVal hwnd As IntPtr) As Integer

    Private Sub Help_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Runs on every activation, so the caret stays hidden whenever the window regains focus.
        HideCaret(txtHelp.Handle)
    End Sub

    Private Sub Help_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim factoredSize As SizeF
        Dim textBoxFontOriginal As Font = txtHelp.Font
        Dim textBoxFont As Font
        Dim scaleFactor As Double

        'Resize and centre the form
        If CSng(Screen.GetWorkingArea(Me).Width / 640) > CSng(Screen.GetWorkingArea(Me).Height / 480) Then
            ' The smaller ratio wins so the whole 640x480 layout fits; a 1280x720 area gives 2
            ' against 1.5, so the form is scaled by 1.5.
            factoredSize = New SizeF(Screen.GetWorkingArea(Me).Height / 480, Screen.GetWorkingArea(Me).Height / 480)
            Me.Scale(factoredSize)
            scaleFactor = Me.Height / 480
        Else
            factoredSize = New SizeF(Screen.GetWorkingArea(Me).Width / 640, Screen.GetWorkingArea(Me).Width / 640)
            Me.Scale(factoredSize)
            scaleFactor = Me.Width / 620
        End If
        ' Centres within the working area, not the full screen bounds.
        Me.Left = Screen.GetWorkingArea(Me).Left + (Screen.GetWorkingArea(Me).Width - Me.Width) / 2
        Me.Top = Screen.GetWorkingArea(Me).Top + (Screen.GetWorkingArea(Me).Height - Me.Height) / 2

        Me.Opacity = tfbSettings.GetIntegerSetting("helpPageOpacity", 75) / 100
        ' Hex strings are parsed, then 16777216 is subtracted so the value sets alpha to FF;
        ' "FFFF00" gives -256, which is opaque yellow, and "0" gives opaque black.
        Me.BackColor = System.Drawing.Color.FromArgb(Convert.ToInt32(tfbSettings.GetStringSetting("helpPageColour", "0"), 16) - 16777216)
        txtHelp.BackColor = System.Drawing.Color.FromArgb(Convert.ToInt32(tfbSettings.GetStringSetting("helpPageColour", "0"), 16) - 16777216)
        txtHelp.ForeColor = System.Drawing.Color.FromArgb(Convert.ToInt32(tfbSettings.GetStringSetting("helpColour", "FFFF00"), 16) - 16777216)
        ' The base point size is multiplied by the scale, so the default 24 becomes 36 at a factor
        ' of 1.5.
        textBoxFont = New Font(textBoxFontOriginal.FontFamily, CSng(tfbSettings.GetIntegerSetting("helpPageBaseFont", 24) * scaleFactor), textBoxFontOriginal.Style)
        txtHelp.Font = textBoxFont
        txtHelp.Text = mHelpText
        txtHelp.SelectionStart = 0

        ' Needs the window handle, so it runs at the end of Load.
        MceRemote.Initialize(Me.Handle, 0)
    End Sub

    Protected Overrides Sub WndProc(ByRef msg As System.Windows.Forms.Message)
        'Pass any window messages to the handler in our MCERemote object
        If Not MceRemote.WndProcHandler(msg.Msg, msg.LParam, tfbSettings, "") Then
            MyBase.WndProc(msg)
        End If
    End Sub

    Private Sub txtHelp_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtHelp.MouseDown
        Me.Close()
    End Sub

    Private Sub txtHelp_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles txtHelp.PreviewKeyDown
        ' Up and Down are marked as input keys so KeyDown receives them; PageUp and PageDown keep
        ' default handling, and any other key closes the form.
        Select Case e.KeyCode
            Case Keys.Up
                e.IsInputKey = True
            Case Keys.Down
                e.IsInputKey = True
            Case Keys.PageUp
            Case Keys.PageDown
            Case Else
                Me.Close()
        End Select
    End Sub

    Private Sub Help_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtHelp.KeyDown
        Dim iActionToTake As String

        ' A nonempty lookup result sends the key through the same handler as the remote.
        iActionToTake = tfbSettings.LookupValue("actionToTake", e.KeyCode.ToString)
        If iActionToTake <> "" Then
            'This key is remapped to something else
            MceRemote_ButtonPressed(iActionToTake)
            e.SuppressKeyPress = True
        ElseIf (e.KeyCode = Keys.Up) Then
            Dim iLine As Integer
            Dim iSearch As Integer
            Dim iCharPos As Integer

            ' The character at the top-left corner identifies the first visible line.
            iCharPos = txtHelp.GetCharIndexFromPosition(New Point(1, 1))
            iLine = txtHelp.GetLineFromCharIndex(iCharPos)

            ' Walks back to the last character of the previous line and scrolls it into view; on
            ' the first line nothing is found and the view stays put.
            For iSearch = iCharPos - 1 To 0 Step -1
                If txtHelp.GetLineFromCharIndex(iSearch) < iLine Then
                    txtHelp.SelectionStart = iSearch
                    txtHelp.ScrollToCaret()
                    Exit For
                End If
            Next

            e.SuppressKeyPress = True
        ElseIf (e.KeyCode = Keys.Down) Then
            Dim iLine As Integer
            Dim iSearch As Integer
            Dim iCharPos As Integer
            Dim iLineHeight As Integer
            Dim iNextLineY As Integer

            iCharPos = txtHelp.GetCharIndexFromPosition(New Point(1, 1))
            iLine = txtHelp.GetLineFromCharIndex(iCharPos)
            iLineHeight = 0

            ' The gap in Y between the first visible line and the next gives the line height; with
            ' no next line it stays 0 and nothing scrolls.
            For iSearch = iCharPos To txtHelp.Text.Length - 1
                If txtHelp.GetLineFromCharIndex(iSearch) > iLine Then
                    iNextLineY = txtHelp.GetPositionFromCharIndex(iSearch).Y
                    iLineHeight = iNextLineY - txtHelp.GetPositionFromCharIndex(iCharPos).Y
                    Exit For
                End If
            Next

            If iLineHeight <> 0 Then
                ' Finds the first character whose following line would fall below the box, so
                ' scrolling to it reveals one more line.
                For iSearch = iCharPos To txtHelp.Text.Length - 1
                    If txtHelp.GetPositionFromCharIndex(iSearch).Y + iLineHeight > txtHelp.Height Then
                        txtHelp.SelectionStart = iSearch
                        txtHelp.ScrollToCaret()
                        Exit For
                    End If
                Next
            End If

            e.SuppressKeyPress = True
        End If
    End Sub

    Private Sub MceRemote_ButtonPressed(ByVal actionToTake As String) Handles MceRemote.ButtonPressed
        Select Case actionToTake
            ' Remote up and down page through the text by sending page keys to the focused
            ' control; unknown actions close the form.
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
