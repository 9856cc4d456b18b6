Imports TenFootClasses.TFComponents

''' <summary>
''' This form lists earlier form entries from the dataHistory node of the user settings. ReturnValue
''' holds the chosen text once the form has closed.
''' </summary>
Public Class UseDataHistory


    Private lastPreviewKeyReceived As Integer = -1 'last key received in the processCmdKey call
    Private checkForDuplicateKeys As Boolean = True 'whether to check for duplicate key events
    Private timeIntervalToSuppressDuplicates As Integer = 10 'time interval in msecs to suppress duplicate key presses
    Private initialStatusLabelFont As System.Drawing.Font ' to remind us what font to use for status label
    Private statusMargin As Integer ' margin for the status label
    Private timeToShow As Integer               ' time to show status
    Private lastKeyWasBlue As Boolean = False   ' whether last key press was blue button
    Private showingAllEntries As Boolean = False    ' whether we are showing all entries
    Private mReturnValue As String = ""  ' the returned text to be used
    Private mCurrentBrowserPage As String = "" 'current browser page to filter list, '' if all
    ''' <summary>
    ''' This stays "" unless the use button closed the form with an entry.
    ''' </summary>
    ReadOnly Property ReturnValue() As String
        Get
            ReturnValue = mReturnValue
        End Get
    End Property

    ''' <summary>
    ''' This must be set before the form loads, since Load builds the list from it.
    ''' </summary>
    Property CurrentBrowserPage() As String
        Get
            CurrentBrowserPage = mCurrentBrowserPage
        End Get

        Set(ByVal Value As String)
            mCurrentBrowserPage = Value
        End Set
    End Property

    Private Sub UseDataHistory_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim mySize As System.Drawing.SizeF
        Dim scaling As Double
        Dim listBoxFont, regFont As System.Drawing.Font

        'set the time to show status from settings
        timeToShow = tfbSettings.GetIntegerSetting("timeToShowStatus", 1500)
        statusMargin = tfbSettings.GetIntegerSetting("statusMessageMargin", 30)

        'save the regular font to make next two easier
        listBoxFont = Me.listDataHistory.Font
        regFont = Me.btnRed.Font
        'save the original status label's font (so that we can refer back to it when zooming in and out)
        initialStatusLabelFont = Me.labStatus.Font

        'Fix the text strings
        RegionaliseButton(btnRed, "useDataHistoryRed")
        RegionaliseButton(btnGreen, "useDataHistoryGreen")
        RegionaliseButton(btnYellow, "useDataHistoryYellow")
        RegionaliseButton(btnBlue, "useDataHistoryBlue")

        ' now resize the form to the screen
        If CSng(Screen.GetWorkingArea(Me).Width / 640) > CSng(Screen.GetWorkingArea(Me).Height / 480) Then
            'screen resolution of 800 x 600 or higher
            mySize = New System.Drawing.SizeF(Screen.GetWorkingArea(Me).Height / 480, Screen.GetWorkingArea(Me).Height / 480)
            Me.Scale(mySize)
            ' scaling is taken from the resulting form size, not from the factor. It later
            ' multiplies font sizes: 15.75 pt times 2.17 is about 34.1, which CInt rounds to 34.
            scaling = (Me.Height) / 460
        Else
            'resolution of 640 x 480
            mySize = New System.Drawing.SizeF(Screen.GetWorkingArea(Me).Width / 640, Screen.GetWorkingArea(Me).Width / 640)
            Me.Scale(mySize)
            scaling = (Me.Width) / 620
        End If
        ' now the form is the right size, position it in the centre
        Me.Left = (Screen.GetWorkingArea(Me).Width - Me.Width) / 2
        Me.Top = (Screen.GetWorkingArea(Me).Height - Me.Height) / 2

        ' now resize the fonts
        listBoxFont = New Font(listBoxFont.FontFamily, CInt(listBoxFont.SizeInPoints * scaling), listBoxFont.Style)
        Me.listDataHistory.Font = listBoxFont
        regFont = New Font(regFont.FontFamily, CInt(regFont.SizeInPoints * scaling), regFont.Style)
        Me.btnRed.Font = regFont
        Me.btnGreen.Font = regFont
        Me.btnYellow.Font = regFont
        Me.btnBlue.Font = regFont

        ' now build the list
        If BuildList(False) Then
        Else
            ' if this now has 0 entries, build it again but for everyone
            Me.btnYellow.Visible = False
            If Not BuildList(True) Then
                Me.listDataHistory.Items.Add(RegionaliseText("useDataHistory1", "No data entry history available"))
                Me.btnGreen.Visible = False
                Me.btnBlue.Visible = False
            End If
        End If

        Me.Focus()

        ' attach the MCE remote
        Me.MceRemote.Initialize(Me.Handle, 0)
    End Sub

    Private Sub ListDataHistory_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown, listDataHistory.KeyDown, btnRed.KeyDown, btnGreen.KeyDown, btnYellow.KeyDown, btnBlue.KeyDown
        'deal with all key presses here

        Dim keyPressed, actionToTake As String

        ' Modifier keys on their own return here, leaving the pending deletion and the
        ' duplicate-key state untouched.
        If e.KeyCode = Keys.ShiftKey Then
            Exit Sub
        ElseIf e.KeyCode = Keys.Menu Then
            ' ignore alt key
            Exit Sub
        ElseIf e.KeyCode = Keys.ControlKey Then
            ' ignore ctl key
            Exit Sub
        Else
            ' convert the key pressed to a string
            keyPressed = e.KeyCode.ToString

            ' now try to convert this to more user-friendly strings
            ' first deal with text or number pad keys
            If keyPressed = "Back" Then
                keyPressed = "Backspace"
            ElseIf keyPressed = "D8" AndAlso e.Shift Then
                keyPressed = "Star"
            ElseIf keyPressed = "D3" AndAlso e.Shift Then
                keyPressed = "Hash"
            End If

            ' now try to lookup the action to take
            actionToTake = tfbSettings.LookupValue("actionToTake", keyPressed)

            ' Keys with a configured action skip the duplicate check and the list's own handling.
            ' A bare "Send" has no text after it, so it goes to MceRemote_ButtonPressed as an
            ' action name.
            If actionToTake <> "" Then
                ' we want to do something other than just handle the key press in the list
                If actionToTake.StartsWith("Send") AndAlso actionToTake.Length > 4 Then
                    ' if the action to take starts with "Send", send the text following
                    My.Computer.Keyboard.SendKeys(actionToTake.Substring(4))
                Else
                    ' otherwise, just try to find how to deal with it!
                    MceRemote_ButtonPressed(actionToTake)
                End If
                e.SuppressKeyPress = True
                Exit Sub
            End If

            ' A key with the same code as the previous one, arriving before timerDuplicateKey
            ' ticks, is dropped here before any other handling. Keys with a configured action
            ' never reach this check. The timer only ticks when the message loop runs, so the real
            ' window can be longer than the 10 ms in timeIntervalToSuppressDuplicates.
            If checkForDuplicateKeys AndAlso e.KeyCode = lastPreviewKeyReceived Then
                ' duplicate key, already dealt with
                Exit Sub
            ElseIf e.KeyCode = Keys.Enter AndAlso lastKeyWasBlue Then
                ' confirmed to delete the highlighted entry
                DeleteHighlightedText()
                lastKeyWasBlue = False
                e.SuppressKeyPress = True
                Exit Sub
            ElseIf lastKeyWasBlue Then
                ' if we get this far and lastKeyWasBlue, reset
                ShowStatus("", False)
                lastKeyWasBlue = False
            End If

            If e.KeyCode = Keys.Enter Then
                'OK or Enter
                btnGreen.PerformClick()
                e.SuppressKeyPress = True
            ElseIf e.KeyCode = Keys.Escape Then
                ' Escape - Exit
                Me.Close()
            ElseIf e.KeyCode = Keys.F1 Then
                ShowHelp("useDataHistoryHelp")
                ' After help, the remote is initialized on this form's handle again, as on load.
                Me.MceRemote.Initialize(Me.Handle, 0)
                e.SuppressKeyPress = True
            ElseIf e.Shift Then
                ' now deal with process command keys for the remote control
                ' or other devices wanting to set shift+F7, shift+F8 etc
                Select Case e.KeyCode
                    Case Keys.F2   ' shift+F2 - btnRed will process F2
                        btnRed.PerformClick()
                        e.SuppressKeyPress = True
                    Case Keys.F3   ' shift+F3 - btnGreen will process F3
                        btnGreen.PerformClick()
                        e.SuppressKeyPress = True
                    Case Keys.F4   ' shift+F4 - btnYellow will process F4
                        btnYellow.PerformClick()
                        e.SuppressKeyPress = True
                    Case Keys.F5   ' shift+F5 - btnBlue will process F5
                        btnBlue.PerformClick()
                        e.SuppressKeyPress = True
                    Case Keys.F9     ' shift+F9 - close with nothing
                        ' this will indicate that no text should be used
                        mReturnValue = ""
                        Me.Close()
                        e.SuppressKeyPress = True
                    Case Keys.F11    'tab backwards
                        My.Computer.Keyboard.SendKeys("+{TAB}")
                        e.SuppressKeyPress = True
                End Select
            End If
            lastPreviewKeyReceived = e.KeyValue
            ' set the timer to check for duplicate keys
            Me.timerDuplicateKey.Interval = timeIntervalToSuppressDuplicates
            Me.timerDuplicateKey.Enabled = True
        End If
    End Sub

    Protected Overrides Sub WndProc(ByRef msg As System.Windows.Forms.Message)
        ' Messages the remote handler reports as handled are not passed on to the base form.
        If Not MceRemote.WndProcHandler(msg.Msg, msg.LParam, tfbSettings, "") Then
            MyBase.WndProc(msg)
        End If
    End Sub

    ''' <summary>
    ''' Every remote action first drops a pending delete confirmation. A second BlueButton press
    ''' from the remote therefore asks for confirmation again rather than deleting.
    ''' </summary>
    Private Sub MceRemote_ButtonPressed(ByVal actionToTake As String) Handles MceRemote.ButtonPressed
        'this controls the action to take when one of the remote buttons is pressed
        If lastKeyWasBlue Then
            ' if we get this far and lastKeyWasBlue, reset
            ShowStatus("", False)
            lastKeyWasBlue = False
        End If
        Select Case actionToTake
            Case "Help"
                ShowHelp("useDataHistoryHelp")
                Me.MceRemote.Initialize(Me.Handle, 0)
            Case "PageUp"
                My.Computer.Keyboard.SendKeys("{PGUP}")
            Case "PageDown"
                My.Computer.Keyboard.SendKeys("{PGDN}")
            Case "Back"
                ' delete button - we are acting this as the red key
                btnRed.PerformClick()
            Case "RedButton"
                btnRed.PerformClick()
            Case "GreenButton"
                btnGreen.PerformClick()
            Case "YellowButton"
                btnYellow.PerformClick()
            Case "BlueButton"
                btnBlue.PerformClick()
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
    Private Sub btnRed_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.Click
        Me.Close()
    End Sub

    Private Sub btnRed_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.GotFocus
        ' highlight - set text to red on white
        btnRed.ForeColor = System.Drawing.Color.Red
        btnRed.BackColor = System.Drawing.Color.White
    End Sub

    Private Sub btnRed_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.LostFocus
        ' reset back to white on red
        btnRed.ForeColor = System.Drawing.Color.White
        btnRed.BackColor = System.Drawing.Color.Red
    End Sub

    Private Sub btnGreen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGreen.Click
        ' get the value from the listbox and set returnValue
        mReturnValue = Me.listDataHistory.Items(Me.listDataHistory.SelectedIndex).ToString.Replace(" -c/r- ", vbCrLf)
        Me.Close()
    End Sub

    Private Sub btnGreen_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGreen.GotFocus
        ' highlight - set text to green on white
        btnGreen.ForeColor = System.Drawing.Color.Green
        btnGreen.BackColor = System.Drawing.Color.White
    End Sub

    Private Sub btnGreen_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGreen.LostFocus
        ' reset back to white on green
        btnGreen.ForeColor = System.Drawing.Color.White
        btnGreen.BackColor = System.Drawing.Color.Green
    End Sub

    Private Sub btnYellow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYellow.Click
        ' toggle the display between this page and all pages
        If showingAllEntries Then
            ' This switches from all pages back to this page. If this page has no entries, the
            ' list stays on all pages and a status message says so.
            If Not BuildList(False) Then
                ' if this now has 0 entries, build it again but for everyone
                BuildList(True)
                ShowStatus(RegionaliseText("useDataHistory2", "No data entry history for this page"), False)
            End If
        ElseIf Not BuildList(True) Then
            Me.listDataHistory.Items.Add(RegionaliseText("useDataHistory1", "No data entry history available"))
            Me.btnGreen.Visible = False
            Me.btnYellow.Visible = False
            Me.btnBlue.Visible = False
        End If
    End Sub


    Private Sub btnYellow_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYellow.GotFocus
        ' highlight - set text to black on white
        btnYellow.ForeColor = System.Drawing.Color.Black
        btnYellow.BackColor = System.Drawing.Color.White
    End Sub

    Private Sub btnYellow_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYellow.LostFocus
        ' reset back to black on yellow
        btnYellow.ForeColor = System.Drawing.Color.Black
        btnYellow.BackColor = System.Drawing.Color.Yellow
    End Sub

    Private Sub btnBlue_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBlue.Click
        ' "delete" the highlighted text
        If btnBlue.Visible Then
            If lastKeyWasBlue Then
                DeleteHighlightedText()
                lastKeyWasBlue = False
            Else
                ' first warn that they are about to delete
                ShowStatus(RegionaliseText("useDataHistory4", "Press OK or Enter to confirm deletion"), True)
                lastKeyWasBlue = True
            End If
        End If
    End Sub

    Private Sub btnBlue_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBlue.GotFocus
        ' highlight - set text to blue on white
        btnBlue.ForeColor = System.Drawing.Color.Blue
        btnBlue.BackColor = System.Drawing.Color.White
    End Sub

    Private Sub btnBlue_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBlue.LostFocus
        ' reset back to white on blue
        btnBlue.ForeColor = System.Drawing.Color.White
        btnBlue.BackColor = System.Drawing.Color.Blue
    End Sub

    Sub ShowStatus(ByVal Message As String, ByVal KeepShowing As Boolean)
        'This shows messages in a status message box
        Dim newFont As Font
        Dim scaling As Double


        ' first hide the status label
        Me.labStatus.Hide()
        ' stop the timer if it is running (only relevant if KeepShowing was False last time)
        Me.timerStatus.Enabled = False

        ' Set default text
        If Message = "" Then
            ' just hide it if no message to show
            Exit Sub
        Else
            ' AutoSize is turned back on because an earlier long message turned it off.
            Me.labStatus.AutoSize = True
            Me.labStatus.Text = Message
            ' now resize the fonts
            ' scaling should be the same as the width to height ratio so use the width

            scaling = (Me.Width) / 640
            newFont = New Font(initialStatusLabelFont.FontFamily, CSng(initialStatusLabelFont.Size * scaling), initialStatusLabelFont.Style)
            ' the previous message's font is let go; the label's first font, which the sizes are scaled from, stays
            Dim previousFont As Font = Me.labStatus.Font
            Me.labStatus.Font = newFont
            If previousFont IsNot initialStatusLabelFont Then previousFont.Dispose()
            ' now the fix the width to the screen
            If (Me.labStatus.Width) > (Me.Width - 2 * statusMargin) Then
                ' fix the width if too big, but keep the height to the text size
                Dim currentHeight As Integer = Me.labStatus.Height
                Me.labStatus.AutoSize = False
                Me.labStatus.Height = currentHeight
                Me.labStatus.Width = Me.Width - 2 * statusMargin
                Me.labStatus.Left = statusMargin
                Me.labStatus.Top = statusMargin
            Else
                ' right justify the status message
                Me.labStatus.Left = Me.Width - Me.labStatus.Width - statusMargin
                Me.labStatus.Top = statusMargin
            End If

            ' now show the message
            Me.labStatus.Show()
            ' With KeepShowing set, the message stays until the next ShowStatus call.
            If Not KeepShowing Then
                ' only have the timer going if we don't want to keep showing the status
                Me.timerStatus.Interval = timeToShow
                Me.timerStatus.Enabled = True
            End If

            ' this prevents an exception with TTS when commands are issued quickly
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

    Private Sub timerStatus_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerStatus.Tick
        Me.labStatus.Hide()
        Me.timerStatus.Enabled = False
    End Sub

    Public Sub DeleteHighlightedText()
        Dim DataHistoryNode As Xml.XmlNode
        Dim found As Boolean = False
        Dim dataNode As Xml.XmlNode

        ' first undefault the settings and recreate
        tfbSettings.Undefault("dataHistory")
        ' now that we are cleared the user settings of the dataHistory in the settings.xml
        ' go through all the dates to look for the value being sought
        DataHistoryNode = tfbSettings.UserDocument.DocumentElement.SelectSingleNode("dataHistory")
        ' A copy of the list is walked: removing nodes while walking the XPath list would skip them
        For Each dataNode In DataHistoryNode.SelectNodes("data").Cast(Of Xml.XmlNode)().ToList()
            If dataNode.SelectSingleNode("text").InnerText = Me.listDataHistory.Items(Me.listDataHistory.SelectedIndex) Then
                ' if showing all entries or the url matches the current page
                If showingAllEntries OrElse dataNode.SelectSingleNode("url").InnerText.ToLower = CurrentBrowserPage.ToLower Then
                    ' if found, delete it
                    tfbSettings.UserDocument.DocumentElement.SelectSingleNode("dataHistory").RemoveChild(dataNode)
                    found = True
                End If
            End If
        Next
        If found Then
            ' The list is rebuilt in the same mode. If that comes back empty in all-pages mode,
            ' nothing is left at all. In page mode the list falls back to all pages and keeps that
            ' notice showing.
            If BuildList(showingAllEntries) Then
                ShowStatus(RegionaliseText("useDataHistory5", "History item deleted"), False)
            Else
                Me.btnYellow.Visible = False
                If showingAllEntries Then
                    Me.listDataHistory.Items.Add(RegionaliseText("useDataHistory3", "No data entry history available"))
                    Me.btnGreen.Visible = False
                    Me.btnBlue.Visible = False
                    ShowStatus(RegionaliseText("useDataHistory5", "History item deleted"), False)
                ElseIf BuildList(True) Then
                    ShowStatus(RegionaliseText("useDataHistory7", "History item deleted, now showing all history"), True)
                Else
                    Me.listDataHistory.Items.Add(RegionaliseText("useDataHistory3", "No data entry history available"))
                    Me.btnGreen.Visible = False
                    Me.btnBlue.Visible = False
                    ShowStatus(RegionaliseText("useDataHistory5", "History item deleted"), False)
                End If
            End If

            ' now save the settings (saving settings every time rather than on exit is safer if the PC crashes)
            tfbSettings.SaveUserSettings()
        End If
    End Sub

    Public Function BuildList(ByVal ShowAll As Boolean) As Boolean
        'Build the list

        Dim DataHistoryNode As Xml.XmlNode
        Dim dataNode As Xml.XmlNode
        Dim arrHistory(0) As String
        Dim prevEntry As String
        Dim entry As String
        Dim counter As Integer = 0

        'empty the history list
        Me.listDataHistory.Items.Clear()

        tfbSettings.Undefault("dataHistory")
        ' now that we are cleared the user settings of the dataHistory in the settings.xml
        ' go through all the dates to look for the value being sought
        DataHistoryNode = tfbSettings.UserDocument.DocumentElement.SelectSingleNode("dataHistory")
        For Each dataNode In DataHistoryNode.SelectNodes("data")
            ' The page filter compares URLs with exact case, while DeleteHighlightedText ignores
            ' case.
            If ShowAll OrElse dataNode.SelectSingleNode("url").InnerText = mCurrentBrowserPage Then
                ' the second condition checks if the url is correct or if we are showing all pages
                ReDim Preserve arrHistory(counter)
                arrHistory(counter) = dataNode.SelectSingleNode("text").InnerText
                counter += 1
            End If

        Next
        ' With no match, the list is left empty and showingAllEntries and the yellow button text
        ' keep their old values. Callers must add the placeholder or fall back to all pages.
        If counter = 0 Then
            BuildList = False
            Exit Function
        End If
        Array.Sort(arrHistory)
        prevEntry = ""
        ' prevEntry starts as "", so entries with empty text are never listed. After sorting,
        ' equal texts sit next to each other and only the first is added. For texts "b", "", "a",
        ' "b" the list shows "a" and "b".
        For Each entry In arrHistory
            If entry <> prevEntry Then
                Me.listDataHistory.Items.Add(entry)
                prevEntry = entry
            End If
        Next
        ' An item stays selected because the use and delete actions index into the selection.
        Me.listDataHistory.SelectedIndex = 0
        showingAllEntries = ShowAll
        If ShowAll Then
            btnYellow.Text = RegionaliseText("useDataHistory8", "Show history for this page")
        Else
            btnYellow.Text = RegionaliseText("useDataHistory9", "Show history for all pages")
        End If
        BuildList = True
    End Function

    Private Sub timerDuplicateKey_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerDuplicateKey.Tick
        ' resets things so that the same key pressed after this interval wont be suppressed
        lastPreviewKeyReceived = -1
        Me.timerDuplicateKey.Enabled = False
    End Sub
End Class
