Imports TenFootClasses

Public Class UseFragment

    Private lastPreviewKeyReceived As Integer = -1 'suppress duplicate key codes from Media Center
    Private checkForDuplicateKeys As Boolean = True
    ''' <summary>
    ''' In milliseconds; used as timerDuplicateKey's interval.
    ''' </summary>
    Private timeIntervalToSuppressDuplicates As Integer = 10
    Private initialStatusLabelFont As Font 'initial size of labStatus
    Private statusMargin As Integer
    Private timeToShow As Integer
    Private lastKeyWasYellow As Boolean = False
    Private mReturnValue As String = ""

    ''' <summary>
    ''' Empty when the dialog closes without a fragment being chosen, otherwise the chosen text.
    ''' </summary>
    ReadOnly Property ReturnValue() As String
        Get
            Return mReturnValue
        End Get
    End Property

    Private Sub UseFragment_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        timeToShow = tfbSettings.GetIntegerSetting("timeToShowStatus", 1500)
        statusMargin = tfbSettings.GetIntegerSetting("statusMessageMargin", 30)

        'resize window and controls
        Dim scaleFactor As Double
        Dim oldListFont As Font
        Dim oldButtonFont As Font
        oldListFont = listFragments.Font
        oldButtonFont = btnRed.Font
        ' Kept at its unscaled size so each ShowStatus call scales from the original instead of
        ' compounding.
        initialStatusLabelFont = labStatus.Font

        'regionalise buttons
        RegionaliseButton(btnRed, "useFragmentRed")
        RegionaliseButton(btnGreen, "useFragmentGreen")
        RegionaliseButton(btnYellow, "useFragmentYellow")

        ' Fit the 640x480 design to whichever screen dimension is tighter, keeping the aspect
        ' ratio. Example: a 1920x1080 working area gives 3 against 2.25, so both axes scale by
        ' 2.25.
        If CSng((Screen.GetWorkingArea(Me)).Width / 640) > CSng((Screen.GetWorkingArea(Me)).Height / 480) Then
            Dim sf As SizeF
            sf = New SizeF(Screen.GetWorkingArea(Me).Height / 480, Screen.GetWorkingArea(Me).Height / 480)
            Me.Scale(sf)
            scaleFactor = Me.Height / 460
        Else
            Dim sf As SizeF
            sf = New SizeF(Screen.GetWorkingArea(Me).Width / 640, Screen.GetWorkingArea(Me).Width / 640)
            Me.Scale(sf)
            scaleFactor = Me.Width / 620
        End If
        Me.Left = CInt((Screen.GetWorkingArea(Me).Width - Me.Width) / 2)
        Me.Top = CInt((Screen.GetWorkingArea(Me).Height - Me.Height) / 2)

        ' multiply font sizes by amount window width has changed scaled
        Dim scaledValue As Font
        ' Form.Scale resizes bounds but not fonts, so fonts are scaled by hand. Example: 15.75
        ' points times 2.25 rounds to 35.
        scaledValue = New Font(oldListFont.FontFamily, CInt(oldListFont.SizeInPoints * scaleFactor), oldListFont.Style)
        listFragments.Font = scaledValue
        scaledValue = New Font(oldButtonFont.FontFamily, CInt(oldButtonFont.SizeInPoints * scaleFactor), oldButtonFont.Style)
        btnRed.Font = scaledValue
        btnGreen.Font = scaledValue
        btnYellow.Font = scaledValue

        BuildList()
        Focus()

        'initialize remote control keys
        MceRemote.Initialize(Me.Handle, 0)
    End Sub

    Private Sub ListFragments_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
        Handles MyBase.KeyDown, btnGreen.KeyDown, btnRed.KeyDown, btnYellow.KeyDown, listFragments.KeyDown
        ' Modifier keys on their own are ignored, so pressing Shift for Star or Hash does not
        ' cancel a pending delete.
        If e.KeyCode = Keys.Menu Then Exit Sub
        If e.KeyCode = Keys.ControlKey Then Exit Sub
        If e.KeyCode = Keys.ShiftKey Then Exit Sub
        Dim key As String = e.KeyCode.ToString
        If key = "Back" Then key = "Backspace"
        ' Shift+8 and Shift+3 give * and # on a US keyboard layout.
        If (key = "D8" And e.Shift = True) Then key = "Star"
        If (key = "D3" And e.Shift = True) Then key = "Hash"
        Dim actionToTake As String = tfbSettings.LookupValue("actionToTake", key)
        If Not actionToTake = "" Then
            ' "Send" followed by text passes that text to SendKeys, e.g. "Send{TAB}" sends
            ' "{TAB}". Any other value is treated as a remote action.
            If actionToTake.StartsWith("Send") AndAlso actionToTake.Length > 4 Then
                My.Computer.Keyboard.SendKeys(actionToTake.Substring(4))
            Else
                MceRemote_ButtonPressed(actionToTake)
            End If
            e.SuppressKeyPress = True
            Exit Sub
        End If
        ' A key code seen again within timeIntervalToSuppressDuplicates milliseconds of the
        ' previous key is dropped. Keys mapped in actionToTake are handled above and never reach
        ' this check.
        If checkForDuplicateKeys AndAlso e.KeyCode = lastPreviewKeyReceived Then Exit Sub 'suppress duplicates from MC
        ' Deleting takes two steps. The yellow key sets lastKeyWasYellow, then Enter deletes. Any
        ' other key clears the flag and the prompt.
        If e.KeyCode = Keys.Enter AndAlso lastKeyWasYellow Then 'confirm pressing OK by user to delete fragment
            DeleteHighlightedFragment()
            lastKeyWasYellow = False
            Exit Sub
        Else
            If lastKeyWasYellow Then
                'user hasn't pressed OK to confirm a delete after all - cancel the operation
                ShowStatus("", False)
                lastKeyWasYellow = False
            End If
            If e.KeyCode = Keys.Enter Then
                btnGreen.PerformClick()
                e.SuppressKeyPress = True
            ElseIf e.KeyCode = Keys.Escape Then
                Me.Close()
            ElseIf e.KeyCode = Keys.F1 Then
                ShowHelp("useFragmentHelp")
                'Must be called for after the help form is closed - otherwise buttons don't work on remote control
                MceRemote.Initialize(Me.Handle, 0)
                e.SuppressKeyPress = True
            ElseIf e.Shift = True Then
                Select Case e.KeyCode
                    Case Keys.F2
                        mReturnValue = ""
                        Me.Close()
                        e.SuppressKeyPress = True
                    Case Keys.F3
                        If btnYellow.Visible Then mReturnValue = listFragments.Items(listFragments.SelectedIndex)
                        Me.Close()
                        e.SuppressKeyPress = True
                    Case Keys.F4
                        ShowStatus(RegionaliseText("useFragment1", "Press OK or Enter to confirm deletion"), True)
                        lastKeyWasYellow = True
                        e.SuppressKeyPress = True
                    Case Keys.F9
                        'red button
                        mReturnValue = ""
                        Me.Close()
                        e.SuppressKeyPress = True
                    Case Keys.F11
                        'yellow button
                        My.Computer.Keyboard.SendKeys("+{TAB}")
                        e.SuppressKeyPress = True
                End Select
            End If
        End If
        ' The timer restarts on every key, so the suppression window runs from the most recent
        ' key.
        lastPreviewKeyReceived = e.KeyValue
        timerDuplicateKey.Interval = timeIntervalToSuppressDuplicates
        timerDuplicateKey.Enabled = True
    End Sub

    Protected Overrides Sub WndProc(ByRef msg As System.Windows.Forms.Message)
        ' When the remote handler reports the message as handled, the base form never sees it.
        If MceRemote.WndProcHandler(msg.Msg, msg.LParam, tfbSettings, "") Then Return
        MyBase.WndProc(msg)
    End Sub

    Private Sub MceRemote_ButtonPressed(ByVal actionToTake As String) Handles MceRemote.ButtonPressed
        ' Any remote action cancels a pending delete. This includes YellowButton, which then sets
        ' the flag again through btnYellow_Click, so confirmation still needs Enter.
        If lastKeyWasYellow Then
            'user hasn't pressed OK to confirm a delete after all - cancel the operation
            ShowStatus("", False)
            lastKeyWasYellow = False
        End If
        Select Case actionToTake
            Case "Help"
                ShowHelp("useFragmentHelp")
                ' As with F1, this must be called again after the help form closes.
                MceRemote.Initialize(Me.Handle, 0)
            Case "PageUp"
                My.Computer.Keyboard.SendKeys("{PGUP}")
            Case "PageDown"
                My.Computer.Keyboard.SendKeys("{PGDN}")
            Case "Back"
                mReturnValue = ""
                Me.Close()
            Case "RedButton"
                btnRed.PerformClick()
            Case "GreenButton"
                btnGreen.PerformClick()
            Case "YellowButton"
                btnYellow.PerformClick()
            Case "Menu"
                mReturnValue = ""
                Me.Close()
            Case "ZoomOut"
            Case "ZoomIn"
            Case "Tab"
                My.Computer.Keyboard.SendKeys("{TAB}")
            Case "BackTab"
                My.Computer.Keyboard.SendKeys("+{TAB}")
            Case "Stop"
                mReturnValue = ""
                Me.Close()
        End Select
    End Sub

    Private Sub btnRed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRed.Click
        Me.Close()
    End Sub

    Private Sub btnRed_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.GotFocus
        btnRed.ForeColor = Color.Red
        btnRed.BackColor = Color.White
    End Sub

    Private Sub btnRed_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.LostFocus
        btnRed.ForeColor = Color.White
        btnRed.BackColor = Color.Red
    End Sub

    Private Sub btnGreen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGreen.Click
        ' The placeholder entry, listed when there are no fragments, is no fragment to return
        If btnYellow.Visible Then mReturnValue = listFragments.Items(listFragments.SelectedIndex)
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


    Private Sub btnYellow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYellow.Click
        ' The button is hidden when only the placeholder entry is listed, so nothing can be
        ' deleted then.
        If btnYellow.Visible Then
            If lastKeyWasYellow Then 'user has pressed OK to confirm a delete
                DeleteHighlightedFragment()
            Else 'user pressed the yellow key - show status and wait for confirmation by OK
                ShowStatus(RegionaliseText("useFragment1", "Press OK or Enter to confirm deletion"), True)
                lastKeyWasYellow = True
            End If
        End If
    End Sub

    Private Sub btnYellow_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnYellow.GotFocus
        btnYellow.ForeColor = Color.Black
        btnYellow.BackColor = Color.White
    End Sub


    Private Sub btnYellow_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnYellow.LostFocus
        btnYellow.ForeColor = Color.Black
        btnYellow.BackColor = Color.Yellow
    End Sub

    Public Sub ShowStatus(ByVal Message As String, ByVal KeepShowing As Boolean)
        'word wrap (if required) and show Message in labStatus, hiding automatically after timeToShow milliseconds unless KeepShowing is True
        labStatus.Hide()
        timerStatus.Enabled = False
        If Message = "" Then Exit Sub 'no text to display
        labStatus.AutoSize = True
        labStatus.Text = Message
        Dim scaledValue As Font
        Dim scaleFactor As Double
        ' Example: a form 1395 pixels wide gives about 2.18.
        scaleFactor = Me.Width / 640
        scaledValue = New Font(initialStatusLabelFont.FontFamily, CSng(initialStatusLabelFont.Size * scaleFactor), initialStatusLabelFont.Style)
        ' The previous message's font is let go; the label's first font, which the sizes are scaled from, stays
        Dim previousFont As Font = labStatus.Font
        labStatus.Font = scaledValue
        If previousFont IsNot initialStatusLabelFont Then previousFont.Dispose()
        ' AutoSize has just measured the one-line width. If that will not fit between the margins,
        ' the label takes the full width between them and the height of the wrapped lines.
        If labStatus.Width > Me.Width - 2 * statusMargin Then
            ' wrap the message so that it is centred and fits in the area between the left and right margins
            Dim h As Integer = labStatus.Height
            labStatus.AutoSize = False
            labStatus.Height = h
            labStatus.Width = Me.Width - 2 * statusMargin
            labStatus.Height = labStatus.GetPreferredSize(New Size(labStatus.Width, 0)).Height
            labStatus.Left = statusMargin
            labStatus.Top = statusMargin
        Else
            'Message is short so display it in top right-hand corner
            labStatus.Left = Me.Width - labStatus.Width - statusMargin
            labStatus.Top = statusMargin
        End If
        labStatus.Show()
        If Not KeepShowing Then
            timerStatus.Interval = timeToShow
            timerStatus.Enabled = True 'clear message after timeToShow milliseconds
        End If
        ' Lets the label paint at once even when the caller carries on working, as after saving a
        ' deletion.
        Application.DoEvents()
    End Sub

    Private Sub timerStatus_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerStatus.Tick
        'remove status message
        labStatus.Hide()
        timerStatus.Enabled = False
    End Sub

    Public Sub DeleteHighlightedFragment()
        tfbSettings.Undefault("fragments")
        Dim nodeFragments As Xml.XmlNode
        nodeFragments = tfbSettings.UserDocument.DocumentElement.SelectSingleNode("fragments")
        Dim selectedFragment As Object = listFragments.Items(listFragments.SelectedIndex)
        ' Matching is by text, so every stored item equal to the highlighted entry is removed, and
        ' the list is rebuilt and saved after each removal. A copy of the node list is walked, since
        ' removing nodes while walking the XPath list would skip them.
        For Each itemNode As Xml.XmlNode In nodeFragments.SelectNodes("item").Cast(Of Xml.XmlNode)().ToList()
            ' will end up deleting all nodes that match the ListFragment text
            ' typically there will be only one.
            ' In an ideal world we would find index of all nodes with that value 
            ' and knock out rom largest downwards
            If itemNode.InnerText = selectedFragment Then
                tfbSettings.UserDocument.DocumentElement.SelectSingleNode("fragments").RemoveChild(itemNode)
                BuildList()
                tfbSettings.SaveUserSettings()
                ShowStatus(RegionaliseText("useFragment2", "Fragment deleted"), False)
            End If
        Next
    End Sub

    Public Sub BuildList()
        Dim items() As String
        items = tfbSettings.GetUserStringList("fragments")
        listFragments.Items.Clear()
        If items Is Nothing Then
            ' The placeholder is an ordinary list item, so it is still selected at index 0.
            listFragments.Items.Add(RegionaliseText("useFragment3", "No fragments available"))
            btnYellow.Visible = False
        Else
            Dim i As Integer
            For i = 0 To items.GetUpperBound(0)
                listFragments.Items.Add(items(i))
            Next
            btnYellow.Visible = True
        End If
        listFragments.SelectedIndex = 0
    End Sub

    Private Sub timerDuplicateKey_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerDuplicateKey.Tick
        lastPreviewKeyReceived = -1
        timerDuplicateKey.Enabled = False
    End Sub

End Class
