' Shows one title per downloaded email, opens a chosen email's text in a ShowText dialog, toggles
' a delete mark on titles, and on closing deletes the marked emails from the server and
' disconnects the shared pop3Client. Load reads settings, scales the form and fonts to the screen,
' then fills the list. Keyboard presses are translated through a settings lookup into the same
' action names that MceRemote raises, so both paths end in the same button clicks. List position
' i, mailMessage(i) and server message number i+1 must stay aligned, and the delete mark is kept
' only as a text prefix on the list item.
Imports System.Net.Mail
Imports System.Text
Imports Pop3

Public Class ShowTitles
    ''' <summary>
    ''' Captured in Load so ShowStatus always scales from this base size rather than from a font it
    ''' has already enlarged.
    ''' </summary>
    Private initialStatusLabelFont As Font
    Private statusMargin As Integer
    ''' <summary>
    ''' Timer interval in milliseconds for status messages that hide themselves; 1500 unless the
    ''' setting overrides it.
    ''' </summary>
    Private timeToShow As Integer

    ''' <summary>
    ''' Set while btnYellow_Click rewrites the selected item, because replacing a list item may
    ''' raise SelectedIndexChanged; that handler exits while this is True, and btnYellow_Click sets
    ''' the button text itself.
    ''' </summary>
    Private updatingYellowButton As Boolean = False

    Private Sub ShowTitles_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        timeToShow = tfbSettings.GetIntegerSetting("timeToShowStatus", 1500)
        statusMargin = tfbSettings.GetIntegerSetting("statusMessageMargin", 30)

        ' Alter the font size of the controls in proportion to screen size, rounded to a whole point
        Dim listFont As Font = listEmailTitles.Font
        Dim otherFont As Font = btnRed.Font
        ' Before changing, save the initial font of the status label
        initialStatusLabelFont = labStatus.Font

        RegionaliseButton(btnRed, "showTitlesRed")
        RegionaliseButton(btnGreen, "showTitlesGreen")

        ' We can't use the system result, because now the status bar is hidden.

        Dim newScale As SizeF
        Dim scaleFactor As Double
        ' The layout is designed for 640x480, and the smaller of the two ratios is applied to both
        ' axes so the form fits and keeps its shape. For example, a 1920x1040 working area gives
        ' 3.0 against about 2.17, so the height ratio of about 2.17 is used.
        If CSng(Screen.GetWorkingArea(Me).Width / 640) > CSng(Screen.GetWorkingArea(Me).Height / 480) Then
            newScale = New SizeF(Screen.GetWorkingArea(Me).Height / 480, Screen.GetWorkingArea(Me).Height / 480)
            Me.Scale(newScale)
            ' The font factor comes from the form's resulting size, not from the ratio; a form 960
            ' pixels high after scaling gives 2.0.
            scaleFactor = Me.Height / 480
        Else
            newScale = New SizeF(Screen.GetWorkingArea(Me).Width / 640, Screen.GetWorkingArea(Me).Width / 640)
            Me.Scale(newScale)
            scaleFactor = Me.Width / 620
        End If
        ' Centres the scaled form within the working area rather than the whole screen.
        Me.Left = CInt(Screen.GetWorkingArea(Me).Left + (Screen.GetWorkingArea(Me).Width - Me.Width) / 2)
        Me.Top = CInt(Screen.GetWorkingArea(Me).Top + (Screen.GetWorkingArea(Me).Height - Me.Height) / 2)

        ' CInt rounds to whole points; a 12 point font with a factor of 2.03 becomes 24 point. A
        ' single Font object is then shared by all three buttons.
        Dim newFont As New Font(listFont.FontFamily, CInt(listFont.SizeInPoints * scaleFactor), listFont.Style)
        listEmailTitles.Font = newFont
        newFont = New Font(otherFont.FontFamily, CInt(otherFont.SizeInPoints * scaleFactor), otherFont.Style)
        btnRed.Font = newFont
        btnGreen.Font = newFont
        btnYellow.Font = newFont

        ' BuildList also selects the first item, so the focused list starts on a valid selection.
        BuildList()

        listEmailTitles.Focus()
        ' Initialize MceRemote
        MceRemote.Initialize(Me.Handle, 0)
    End Sub

    Private Sub ShowTitles_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown, btnGreen.KeyDown, btnRed.KeyDown, btnYellow.KeyDown, listEmailTitles.KeyDown

        ' Modifier keys pressed on their own are ignored, so they are never looked up as actions;
        ' Shift combinations are read from e.Shift below.
        If e.KeyCode = System.Windows.Forms.Keys.ShiftKey Then
            Exit Sub
        End If
        If e.KeyCode = Keys.Menu Then
            Exit Sub
        End If
        If e.KeyCode = Keys.ControlKey Then
            Exit Sub
        End If

        ' Key names are adjusted to the names used in the settings table: Shift+8 and Shift+3
        ' become Star and Hash.
        Dim keyCodeString As String = e.KeyCode.ToString()

        If keyCodeString = "Back" Then
            keyCodeString = "Backspace"
        ElseIf keyCodeString = "D8" AndAlso e.Shift Then
            keyCodeString = "Star"
        ElseIf keyCodeString = "D3" AndAlso e.Shift Then
            keyCodeString = "Hash"
        End If

        Dim actionToTake As String = tfbSettings.LookupValue("actionToTake", keyCodeString)

        ' An empty lookup result falls back to the built-in keys below.
        If actionToTake = "" Then
            If e.KeyCode = Keys.Enter Then
                btnGreen.PerformClick()
                ' Suppressing the key press stops the list or the focused button from also acting
                ' on Enter.
                e.SuppressKeyPress = True
            ElseIf e.KeyCode = Keys.Escape Then
                btnRed.PerformClick()
            ElseIf e.KeyCode = Keys.F1 Then
                ' Remove the MceRemote Handler, so that help can be initiated
                ShowHelp("showTitlesHelp")
                ' now replace Mceremote
                MceRemote.Initialize(Me.Handle, 0)
                e.SuppressKeyPress = True
            ElseIf e.KeyCode = Keys.Left Then
                ' Left and Right both toggle the delete mark on the highlighted title.
                btnYellow.PerformClick()
                e.SuppressKeyPress = True
            ElseIf e.KeyCode = Keys.Right Then
                btnYellow.PerformClick()
                e.SuppressKeyPress = True
            Else
                ' Shift+F2, F3 and F4 map to the red, green and yellow buttons.
                If e.Shift Then
                    If e.KeyCode = Keys.F2 Then
                        btnRed.PerformClick()
                        e.SuppressKeyPress = True
                    ElseIf e.KeyCode = Keys.F3 Then
                        btnGreen.PerformClick()
                        e.SuppressKeyPress = True
                    ElseIf e.KeyCode = Keys.F4 Then
                        btnYellow.PerformClick()
                        e.SuppressKeyPress = True
                    End If
                End If
            End If
        Else
            ' A mapped value such as "Send{PGDN}" sends the text after the four-letter prefix as
            ' keystrokes. A bare "Send" fails the length test and goes to MceRemote_ButtonPressed,
            ' where no case matches, so nothing happens.
            If actionToTake.StartsWith("Send") AndAlso actionToTake.Length > 4 Then
                My.Computer.Keyboard.SendKeys(actionToTake.Substring(4))
            Else
                MceRemote_ButtonPressed(actionToTake)
            End If
            e.SuppressKeyPress = True
        End If
    End Sub

    Protected Overrides Sub WndProc(ByRef msg As System.Windows.Forms.Message)

        ' Messages that the handler reports as handled skip default processing; all other messages
        ' get normal form handling.
        If Not MceRemote.WndProcHandler(msg.Msg, msg.LParam, tfbSettings, "") Then
            MyBase.WndProc(msg)
        End If

    End Sub

    ''' <summary>
    ''' Shared by remote-control events and mapped keyboard actions. Back, Menu, Stop and RedButton
    ''' all close the dialog, ZoomOut and ZoomIn match but do nothing, and unknown names are
    ''' ignored.
    ''' </summary>
    Private Sub MceRemote_ButtonPressed(ByVal actionToTake As String) Handles MceRemote.ButtonPressed

        Select Case actionToTake
            Case "Help"
                'Remove the MceRemote, temporarily, to allow the help feature to MceRemote keys 
                ShowHelp("showTitlesHelp")
                'now replace Mceremote 
                MceRemote.Initialize(Me.Handle, 0)
            Case "PageUp"
                ' Paging is done by sending keys, so it acts on whichever control has focus,
                ' normally the list.
                My.Computer.Keyboard.SendKeys("{PGUP}")
            Case "PageDown"
                My.Computer.Keyboard.SendKeys("{PGDN}")
            Case "Back"
                btnRed.PerformClick()
            Case "RedButton"
                btnRed.PerformClick()
            Case "GreenButton"
                btnGreen.PerformClick()
            Case "YellowButton"
                btnYellow.PerformClick()
            Case "Menu"
                btnRed.PerformClick()
            Case "ZoomOut"
            Case "ZoomIn"
            Case "Tab"
                My.Computer.Keyboard.SendKeys("{TAB}")
            Case "BackTab"
                My.Computer.Keyboard.SendKeys("+{TAB}")
            Case "Stop"
                btnRed.PerformClick()
        End Select

    End Sub

    Private Sub listEmailTitles_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles listEmailTitles.SelectedIndexChanged
        If updatingYellowButton Then Exit Sub
        ' Must use the same RegionaliseText key and default as btnYellow_Click and btnRed_Click,
        ' or marked items are not recognised.
        If listEmailTitles.Items(listEmailTitles.SelectedIndex).ToString.StartsWith(RegionaliseText("showTitles2", "<Delete>")) Then
            btnYellow.Text = RegionaliseText("showTitles4", "Unmark highlighted for deletion")
        Else
            btnYellow.Text = RegionaliseText("showTitles3", "Mark highlighted for deletion")
        End If
    End Sub

    Private Sub btnRed_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.Click
        'The ShowTitles dialog will now close, for any reason
        btnRed.Enabled = False
        btnGreen.Enabled = False
        btnYellow.Enabled = False
        Dim Position As Integer
        ' List position maps to server message number Position + 1, so the third title deletes
        ' message 3. This depends on BuildList adding exactly one item per mailMessage entry, in
        ' order.
        For Position = 0 To listEmailTitles.Items.Count - 1
            ' Look for headers to detect ones marked for deletion.
            If listEmailTitles.Items(Position).ToString.StartsWith(RegionaliseText("showTitles2", "<Delete>")) Then
                ' KeepShowing is True, so the message stays up until the form closes instead of
                ' timing out.
                ShowStatus(RegionaliseText("showTitles5", "Deleting Email") & ": " & (Position + 1).ToString, True)
                pop3Client.DeleteEmail(Position + 1)
            End If
        Next
        ' The client is released here, so nothing in this form may use pop3Client after the red
        ' button.
        pop3Client.Disconnect()
        pop3Client = Nothing
        Me.Close()
    End Sub

    Private Sub btnRed_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.GotFocus
        ' Focus inverts the colours: white background with coloured text, returning to the
        ' coloured background when focus leaves.
        btnRed.ForeColor = Color.Red
        btnRed.BackColor = Color.White
    End Sub

    Private Sub btnRed_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.LostFocus
        btnRed.ForeColor = Color.White
        btnRed.BackColor = Color.Red
    End Sub

    Private Sub btnGreen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGreen.Click

        Try
            ' Retrieves server message SelectedIndex + 1 into the matching mailMessage slot. Any
            ' failure is ignored, and the code below works with whatever the slot then holds,
            ' including Nothing.
            pop3Client.GetEmail(listEmailTitles.SelectedIndex + 1, mailMessage(listEmailTitles.SelectedIndex))
        Catch ex As Exception
            ' Nothing necessary
        End Try

        Dim displayText As String = ""

        If Not mailMessage(listEmailTitles.SelectedIndex) Is Nothing Then
            With mailMessage(listEmailTitles.SelectedIndex)

                If Not .From Is Nothing Then displayText &= RegionaliseText("showTitles7", "From") & ": " & RemoveDecoding(.From.ToString()) & vbCrLf
                ' Only From, To and the attachment count are conditional; the Sent line is always
                ' written.
                displayText &= RegionaliseText("showTitles12", "Sent") & ": " & .DeliveryDate.ToLongDateString() & " " & .DeliveryDate.ToLongTimeString() & vbCrLf

                If Not .To Is Nothing Then displayText &= RegionaliseText("showTitles8", "To") & ": " & RemoveDecoding(.To.ToString()) & vbCrLf
                If .Attachments.Count > 0 Then displayText &= RegionaliseText("showTitles9", "Number of attachments") & ": " & .Attachments.Count & vbCrLf

                displayText &= vbCrLf & RegionaliseText("showTitles10", "Subject") & ": " & RemoveDecoding(.Subject) & vbCrLf & vbCrLf

                ' A body made only of spaces and line breaks counts as no plain text.
                Dim displayBody As String = GetPlainText(mailMessage(listEmailTitles.SelectedIndex))
                If IsNotEmpty(displayBody) Then
                    displayText &= displayBody
                Else
                    displayText &= RegionaliseText("showTitles6", "No plain text found in this Email")
                End If
            End With
        Else
            displayText = RegionaliseText("showTitles11", "Unable to retrieve this Email, sorry.")
        End If

        ' Show the window
        With New ShowText
            .MailText = displayText
            .ShowDialog()
            .Dispose()
        End With
        MceRemote.Initialize(Me.Handle, 0)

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
        updatingYellowButton = True
        If listEmailTitles.Items(listEmailTitles.SelectedIndex).ToString.StartsWith(RegionaliseText("showTitles2", "<Delete>")) Then
            ' Replace removes every occurrence of the mark text in the title, not only the leading
            ' one.
            listEmailTitles.Items(listEmailTitles.SelectedIndex) = listEmailTitles.Items(listEmailTitles.SelectedIndex).ToString.Replace(RegionaliseText("showTitles2", "<Delete>"), "")
            btnYellow.Text = RegionaliseText("showTitles3", "Mark highlighted for deletion")
        Else
            ' The mark is prepended so that the StartsWith checks elsewhere detect it.
            listEmailTitles.Items(listEmailTitles.SelectedIndex) = RegionaliseText("showTitles2", "<Delete>") & listEmailTitles.Items(listEmailTitles.SelectedIndex).ToString
            btnYellow.Text = RegionaliseText("showTitles4", "Unmark highlighted for deletion")
        End If
        updatingYellowButton = False
    End Sub

    Private Sub btnYellow_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYellow.GotFocus
        btnYellow.ForeColor = Color.Black
        btnYellow.BackColor = Color.White
    End Sub

    Private Sub btnYellow_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYellow.LostFocus
        btnYellow.ForeColor = Color.Black
        btnYellow.BackColor = Color.Yellow
    End Sub

    Public Sub ShowStatus(ByVal Message As String, ByVal KeepShowing As Boolean)
        ' Hiding and stopping the timer first means each new message restarts its timing; an empty
        ' message just clears the status.
        labStatus.Hide()
        timerStatus.Enabled = False
        If Message = "" Then Exit Sub
        labStatus.AutoSize = True
        labStatus.Text = Message
        ' Alter the font size of the label in proportion to the form size
        Dim ScaleFactor As Double = (Me.Width / 640)
        Dim NewFont As New Font(initialStatusLabelFont.FontFamily, CSng(initialStatusLabelFont.Size * ScaleFactor), initialStatusLabelFont.Style)
        labStatus.Font = NewFont
        ' When the text is too wide, the label is fixed to the form width minus both margins and
        ' keeps its single-line autosized height. For example, a 1280-wide form with a 30 pixel
        ' margin gives 1220 pixels. Otherwise the label sits at the top right, one margin in from
        ' the edges.
        If labStatus.Width > (Me.Width - (2 * statusMargin)) Then
            Dim SavedHeight As Integer = labStatus.Height
            labStatus.AutoSize = False
            labStatus.Height = SavedHeight
            labStatus.Width = Me.Width - (2 * statusMargin)
            labStatus.Left = statusMargin
            labStatus.Top = statusMargin
        Else
            labStatus.Left = Me.Width - labStatus.Width - statusMargin
            labStatus.Top = statusMargin
        End If
        labStatus.Show()
        ' Only timed messages start the timer; a kept message stays until the next ShowStatus
        ' call.
        If Not (KeepShowing) Then
            timerStatus.Interval = timeToShow
            timerStatus.Enabled = True
        End If

        ' Lets the label paint even when the caller continues straight into blocking work, such as
        ' the deletion loop.
        Application.DoEvents()
    End Sub

    Private Sub timerStatus_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerStatus.Tick
        ' Acts once: the timer is stopped as the label hides.
        labStatus.Hide()
        timerStatus.Enabled = False
    End Sub

    Public Sub BuildList()
        'Cycle round the mailMessages and extract a title for each one.
        For Each Email As RxMailMessage In mailMessage
            ' Empty slots still get a placeholder item, so list indexes stay aligned with
            ' mailMessage and with server numbers.
            If Email Is Nothing Then
                listEmailTitles.Items.Add(RegionaliseText("showTitles1", "Message text is not available"))
            Else
                listEmailTitles.Items.Add(RemoveDecoding(Email.Subject))
            End If
        Next
        listEmailTitles.SelectedIndex = 0
    End Sub

    Public Function GetPlainText(ByVal message As RxMailMessage) As String
        ' Each character of Body is treated as one raw byte and decoded again with BodyEncoding.
        ' For example, UTF-8 bytes held as separate characters become the intended text.
        If IsNotEmpty(message.Body) AndAlso message.ContentType.MediaType = "text/plain" Then
            ' no MIME, this message has a Body (root format of this class library)
            Dim charactersInArray(message.Body.Length - 1) As Byte
            Dim i As Integer
            For i = 0 To message.Body.Length - 1
                charactersInArray(i) = Asc(message.Body.Substring(i, 1))
            Next i
            Return message.BodyEncoding.GetString(charactersInArray)
        ElseIf message.Entities.Count = 0 Then
            Return ""
        Else
            ' Try and get Plain Text from Entities
            For Each entity As RxMailMessage In message.Entities
                Dim plaintextMessage As String = GetPlainText(entity)
                If IsNotEmpty(plaintextMessage) Then
                    Return plaintextMessage
                End If
            Next
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Returns True on the first character that is not CR, LF or space, so tabs count as content.
    ''' An empty string, or one like vbCrLf &amp; " ", gives False.
    ''' </summary>
    Public Function IsNotEmpty(ByVal characters As String) As Boolean
        Dim i As Integer
        For i = 0 To characters.Length - 1
            Select Case characters.Substring(i, 1)
                Case vbCr, vbLf, " "
                Case Else
                    Return True
            End Select
        Next
        Return False
    End Function

    ''' <summary>
    ''' Decodes the first encoded-word of the form =?charset?Q-or-B?text?= and recurses on the
    ''' rebuilt string to handle later ones. Tracing "=?UTF-8?Q?Caf=C3=A9?=": the charset is UTF-8,
    ''' the letter is Q, and the encoded text is "Caf=C3=A9", giving bytes C a f C3 A9 and the
    ''' result "Café". Any malformed part returns the input unchanged.
    ''' </summary>
    Public Function RemoveDecoding(ByVal FromText As String) As String
        Dim CharSet As String
        Dim BytesOut() As Byte
        Dim EncodedText As String
        Dim EncodedIndex As Integer
        Dim BytesOutCount As Integer
        Dim DecodedText As String
        Dim FirstPart As String
        Dim SecondPart As String

        ' Find the location of the =? characters
        Dim DecodeStart As Integer = FromText.IndexOf("=?")
        ' Each early return leaves the text untouched when the marker structure is incomplete.
        If DecodeStart < 0 Then Return FromText
        ' just a sanity check
        If DecodeStart + 2 = FromText.Length Then Return FromText
        ' Find the second ? and get the text between the =? and ?
        Dim PartLength As Integer = FromText.Substring(DecodeStart + 2).IndexOf("?")
        If PartLength < 0 Then Return FromText
        ' just a sanity check
        If DecodeStart + 2 + PartLength + 1 = FromText.Length Then Return FromText
        ' Converts the index found in the substring into an absolute position in FromText; the
        ' same is done for each later marker.
        PartLength = PartLength + (DecodeStart + 2)
        ' Find the third ?
        Dim PartLength2 As Integer = FromText.Substring(PartLength + 1).IndexOf("?")
        If PartLength2 < 0 Then Return FromText
        ' just a sanity check
        If PartLength + 1 + PartLength2 + 1 = FromText.Length Then Return FromText
        PartLength2 = PartLength2 + (PartLength + 1)
        ' Expect a ?= at the end
        Dim DecodeEnd As Integer = FromText.Substring(PartLength2 + 1).IndexOf("?=")
        If DecodeEnd < 0 Then Return FromText
        DecodeEnd = DecodeEnd + (PartLength2 + 1)
        ' We have some characters that we want to decode
        ' Find out which character set we are using
        CharSet = FromText.Substring(DecodeStart + 2, PartLength - DecodeStart - 2)
        ' If no char set is specified then we should default to ascii
        If CharSet.Trim = "" Then CharSet = "US-ASCII"
        ' fine, so now, in PartLength [plus 1] byte we have a Q or B or something that determines
        ' what type of decoding we're looking at (B = base64, Q = quoted ASCII)
        ReDim BytesOut(0)
        ' The encoding letter is matched case-insensitively; any letter other than Q or B returns
        ' the input.
        Select Case FromText.Substring(PartLength + 1, 1).ToUpper
            Case "Q"
                ' If the character is = then the following 2 hex digits denote the byte value
                ' Underscores are a substitute for spaces.
                EncodedText = FromText.Substring(PartLength2 + 1, DecodeEnd - PartLength2 - 1)
                ' Each input character yields at most one byte, so Length + 1 is enough; the array
                ' is trimmed to BytesOutCount afterwards. Empty encoded text trims to an empty
                ' array.
                ReDim BytesOut(EncodedText.Length)
                BytesOutCount = 0
                For EncodedIndex = 0 To EncodedText.Length - 1
                    ' Checks to ensure that the length doesn't exceed the bytes.
                    If EncodedText.Substring(EncodedIndex, 1) = "=" And (EncodedIndex + 2) < EncodedText.Length Then
                        Try
                            BytesOut(BytesOutCount) = Convert.ToByte(EncodedText.Substring(EncodedIndex + 1, 2), 16)
                        Catch ex As Exception
                            Return FromText
                        End Try
                        EncodedIndex = EncodedIndex + 2
                    ElseIf EncodedText.Substring(EncodedIndex, 1) = "_" Then
                        ' if the string contains an underscore, keep it as a space
                        BytesOut(BytesOutCount) = 32
                    Else
                        BytesOut(BytesOutCount) = Asc(EncodedText.Substring(EncodedIndex, 1))
                    End If
                    BytesOutCount = BytesOutCount + 1
                Next EncodedIndex
                ReDim Preserve BytesOut(BytesOutCount - 1)
            Case "B"
                Try
                    ' Invalid base64 returns the original text unchanged.
                    BytesOut = System.Convert.FromBase64String(FromText.Substring(PartLength2 + 1, DecodeEnd - PartLength2 - 1))
                Catch ex As Exception
                    Return FromText
                End Try
            Case Else
                Return FromText
        End Select
        DecodedText = ""
        Try
            ' An unknown charset name makes GetEncoding throw, which also returns the original
            ' text.
            DecodedText = Encoding.GetEncoding(CharSet).GetString(BytesOut)
        Catch ex As Exception
            Return FromText
        End Try
        FirstPart = ""
        If DecodeStart > 0 Then
            FirstPart = FromText.Substring(0, DecodeStart)
        End If
        SecondPart = ""
        ' Text after the closing ?= is kept, and the recursive call then decodes any further
        ' encoded-words from left to right.
        If DecodeEnd + 2 <> FromText.Length Then
            SecondPart = FromText.Substring(DecodeEnd + 2)
        End If
        Return RemoveDecoding(FirstPart & DecodedText & SecondPart)
    End Function

End Class
