Imports System.Xml
Imports TenFootClasses

Public Class TrimFavourites
    Private lastPreviewKeyReceived As Integer = -1
    Private checkForDuplicateKeys As Boolean = True
    Private timeIntervalToSuppressDuplicates As Integer = 10
    Private initialStatusLabelFont As Font
    Private statusMargin As Integer
    Private timeToShow As Integer
    ''' <summary>
    ''' Set by the first green press. A delete, any other key or any remote button clears it.
    ''' </summary>
    Private lastKeyWasGreen As Boolean = False

    Private Sub TrimFavourites_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ratio As Double

        timeToShow = tfbSettings.GetIntegerSetting("timeToShowStatus", 1500)
        statusMargin = tfbSettings.GetIntegerSetting("statusMessageMargin", 30)
        Dim initialListFont As Font = listFavourites.Font
        Dim initialButtonsFont As Font = btnRed.Font
        initialStatusLabelFont = labStatus.Font

        RegionaliseButton(btnRed, "trimFavouritesRed")
        RegionaliseButton(btnGreen, "trimFavouritesGreen")

        ' Resize the form to 4:3 aspect ratio and to fit a 640x480 screen
        If CSng(Screen.GetWorkingArea(Me).Width / 640) > CSng(Screen.GetWorkingArea(Me).Height / 480) Then
            ' Scales by the tighter axis to keep the 640x480 proportions. A 1280x1024 working area
            ' gives 2 against 2.13, so the form scales by 2 and its 620 width becomes 1240.
            Me.Scale(New SizeF(Screen.GetWorkingArea(Me).Height / 480, Screen.GetWorkingArea(Me).Height / 480))
            ' ratio is the scale actually applied, measured against the designed 620x460 client
            ' size. With no border, Height equals the client height.
            ratio = Me.Height / 460
        Else
            Me.Scale(New SizeF(Screen.GetWorkingArea(Me).Width / 640, Screen.GetWorkingArea(Me).Width / 640))
            ratio = Me.Width / 620
        End If

        ' Centre the form
        Me.Left = (Screen.GetWorkingArea(Me).Width - Me.Width) / 2
        Me.Top = (Screen.GetWorkingArea(Me).Height - Me.Height) / 2

        ' Set fonts
        Dim newFont As Font
        ' Fonts are rebuilt from the designer sizes captured before scaling. CInt rounds, so 15.75
        ' points at ratio 2 becomes 32.
        newFont = New Font(initialListFont.FontFamily, CInt(initialListFont.SizeInPoints * ratio), initialListFont.Style)
        listFavourites.Font = newFont

        newFont = New Font(initialButtonsFont.FontFamily, CInt(initialButtonsFont.SizeInPoints * ratio), initialButtonsFont.Style)
        btnRed.Font = newFont
        btnGreen.Font = newFont

        ' Build the list
        BuildList()
        Me.Focus()
        ' Needs the window handle, so it runs at the end of Load. It is called again after
        ' ShowHelp.
        MceRemote.Initialize(Me.Handle, 0)
    End Sub

    Private Sub ListFavourites_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown, listFavourites.KeyDown, btnRed.KeyDown, btnGreen.KeyDown
        Dim keyStr As String
        Dim actionToTake As String

        ' Modifier keys neither run actions nor restart the duplicate-key timer.
        If e.KeyCode <> Keys.ShiftKey AndAlso e.KeyCode <> Keys.Menu AndAlso e.KeyCode <> Keys.ControlKey Then
            ' This section is executed if the key pressed does not correspond to one of
            ' the modifier keys (Shift, Control and Alt). The latter need to be checked
            ' first (using GetAsyncKeyState), so we ignore them here.

            ' Determine whether we need to cancel the action associated with this key
            keyStr = e.KeyCode.ToString
            ' Key names are rewritten to match the names used in the actionToTake settings.
            ' Shift+8 and Shift+3 are treated as Star and Hash.
            If keyStr = "Back" Then
                keyStr = "Backspace"
            ElseIf keyStr = "D8" AndAlso e.Shift Then
                keyStr = "Star"
            ElseIf keyStr = "D3" AndAlso e.Shift Then
                keyStr = "Hash"
            End If
            actionToTake = tfbSettings.LookupValue("actionToTake", keyStr)

            If actionToTake <> "" Then
                ' Suppress any actions mapped to this key - we'll use our own instead
                If actionToTake.StartsWith("Send") AndAlso actionToTake.Length > 4 Then
                    My.Computer.Keyboard.SendKeys(actionToTake.Substring(4))
                Else
                    MceRemote_ButtonPressed(actionToTake)
                End If

                ' Mapped keys return before the duplicate check, so they are never dropped as
                ' repeats and never recorded as the last key.
                e.SuppressKeyPress = True
                Exit Sub
            End If

            ' If this key is the same as that previously detected and we would prefer
            ' to suppress such duplicates, do so. This step avoids, for example, a form
            ' or list being scrolled past its intended destination. We need to check
            ' for duplicates at the start of this function if there are form-specific
            ' actions which would otherwise be executed twice.
            If checkForDuplicateKeys AndAlso e.KeyCode = lastPreviewKeyReceived Then
                Exit Sub
            End If

            ' Process non-modifier keys
            If e.KeyCode = Keys.Return AndAlso lastKeyWasGreen Then
                DeleteHighlightedFavourite()
                lastKeyWasGreen = False
                e.SuppressKeyPress = True
                Exit Sub
            ElseIf lastKeyWasGreen Then
                ' Any other key cancels the pending deletion and hides its prompt.
                ShowStatus("", False)
                lastKeyWasGreen = False
            End If

            If e.KeyCode = Keys.Return Then
                btnGreen.PerformClick()
            ElseIf e.KeyCode = Keys.Escape Then
                Me.Close()
            ElseIf e.KeyCode = Keys.F1 Then
                ShowHelp("trimFavouritesHelp")
                MceRemote.Initialize(Me.Handle, 0)
            ElseIf e.Shift Then
                Select Case e.KeyCode
                    Case Keys.F2
                        ' Back to main menu
                        Me.Close()
                        e.SuppressKeyPress = True

                    Case Keys.F3
                        ' Delete highlighted favourite
                        ShowStatus(RegionaliseText("trimFavourites1", "Press OK or Enter to confirm deletion"), True)
                        lastKeyWasGreen = True
                        e.SuppressKeyPress = True

                    Case Keys.F9
                        ' Exit
                        Me.Close()
                        e.SuppressKeyPress = True

                    Case Keys.F11
                        ' Tab back to the list
                        My.Computer.Keyboard.SendKeys("+{TAB}")
                        e.SuppressKeyPress = True
                End Select
            End If

            lastPreviewKeyReceived = e.KeyValue

            ' Wait for a little while, then forget about the previous key that was received
            ' (thus allowing the same key to be processed twice in short succession)
            timerDuplicateKey.Interval = timeIntervalToSuppressDuplicates
            timerDuplicateKey.Enabled = True
        End If
    End Sub

    Protected Overrides Sub WndProc(ByRef msg As System.Windows.Forms.Message)
        ' When the remote handler reports the message as handled, the base WndProc is not called.
        If Not MceRemote.WndProcHandler(msg.Msg, msg.LParam, tfbSettings, "") Then
            MyBase.WndProc(msg)
        End If
    End Sub

    Private Sub MceRemote_ButtonPressed(ByVal actionToTake As String) Handles MceRemote.ButtonPressed
        ' Any remote button clears a pending confirmation first, so a second GreenButton press
        ' arms the prompt again rather than deleting. Only Return or a mouse click on the green
        ' button confirms.
        If lastKeyWasGreen Then
            ShowStatus("", False)
            lastKeyWasGreen = False
        End If

        Select Case actionToTake
            Case "Help"
                ShowHelp("trimFavouritesHelp")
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
                ' Exit
                Me.Close()

            Case "ZoomOut"

            Case "ZoomIn"

            Case "Tab"
                ' Tab back to the list
                My.Computer.Keyboard.SendKeys("{TAB}")

            Case "BackTab"
                My.Computer.Keyboard.SendKeys("+{TAB}")

            Case "Stop"
                Me.Close()
        End Select
    End Sub

    Private Sub btnRed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRed.Click
        Me.Close()
    End Sub

    Private Sub btnRed_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.GotFocus
        btnRed.ForeColor = System.Drawing.Color.Red
        btnRed.BackColor = System.Drawing.Color.White
    End Sub

    Private Sub btnRed_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.LostFocus
        btnRed.ForeColor = System.Drawing.Color.White
        btnRed.BackColor = System.Drawing.Color.Red
    End Sub

    Private Sub btnGreen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGreen.Click
        ' With no favourites the button is hidden, so clicks and remote presses do nothing.
        If btnGreen.Visible Then
            If lastKeyWasGreen Then
                ' Actually delete the highlighted favourite
                DeleteHighlightedFavourite()
                lastKeyWasGreen = False
            Else
                ' Show a warning, and ask the user to press the button again to confirm deletion
                ShowStatus(RegionaliseText( _
"trimFavourites1", _
"Press OK or Enter to confirm deletion"), True)

                lastKeyWasGreen = True
            End If
        End If
    End Sub

    Private Sub btnGreen_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGreen.GotFocus
        btnGreen.ForeColor = System.Drawing.Color.Green
        btnGreen.BackColor = System.Drawing.Color.White
    End Sub

    Private Sub btnGreen_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGreen.LostFocus
        btnGreen.ForeColor = System.Drawing.Color.White
        btnGreen.BackColor = System.Drawing.Color.Green
    End Sub

    Public Sub ShowStatus(ByVal Message As String, ByVal KeepShowing As Boolean)
        Dim ratio As Double
        Dim newFont As Font

        labStatus.Hide()
        timerStatus.Enabled = False

        ' An empty message only hides the label and stops the timer, which is how a prompt is
        ' cleared.
        If Message = "" Then Exit Sub

        labStatus.AutoSize = True
        labStatus.Text = Message

        ' This ratio is taken against 640, not 620, so a form width of 1240 gives 1.9375 and a
        ' label font of about 30.5 points.
        ratio = Me.Width / 640
        newFont = New Font(initialStatusLabelFont.FontFamily, CSng(initialStatusLabelFont.Size * ratio), initialStatusLabelFont.Style)
        labStatus.Font = newFont

        ' If the label is wider than the form less both margins, it gets a fixed width and is
        ' pinned top-left. At a width of 1240 and a margin of 30 the limit is 1180.
        If labStatus.Width > Me.Width - 2 * statusMargin Then
            ' If the label is wider than the available space, justify it to the left
            ' and adjust it so that the right margin is the right distance from the
            ' edge of the form

            Dim labheight As Integer

            ' Save the height of the label and ensure it is retained when the area occupied
            ' by the label is changed
            labheight = labStatus.Height

            ' The height measured under AutoSize is put back after AutoSize is turned off.
            labStatus.AutoSize = False
            labStatus.Height = labheight

            labStatus.Width = Me.Width - 2 * statusMargin
            labStatus.Left = statusMargin
            labStatus.Top = statusMargin
        Else
            labStatus.Left = Me.Width - labStatus.Width - statusMargin
            labStatus.Top = statusMargin
        End If

        labStatus.Show()

        If Not KeepShowing Then
            timerStatus.Interval = timeToShow
            timerStatus.Enabled = True
        End If

        ' Lets the label paint at once.
        Application.DoEvents()
    End Sub

    Private Sub timerStatus_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerStatus.Tick
        labStatus.Hide()
        timerStatus.Enabled = False
    End Sub

    Public Sub DeleteHighlightedFavourite()
        Dim favList, favNode As XmlNode
        ' Ensure the 'favourites' node is not marked as a default
        tfbSettings.Undefault("favourites")
        favList = tfbSettings.UserDocument.DocumentElement.SelectSingleNode("favourites")
        For Each favNode In favList.SelectNodes("site")
            ' A site matches when "title - url" equals the highlighted line, built the same way as
            ' in BuildList. Only the first match is removed, so of two identical entries one
            ' survives.
            If favNode.SelectSingleNode("title").InnerText IsNot Nothing AndAlso _
                favNode.SelectSingleNode("url").InnerText IsNot Nothing AndAlso _
                favNode.SelectSingleNode("title").InnerText & " - " & _
                favNode.SelectSingleNode("url").InnerText = listFavourites.Items(listFavourites.SelectedIndex) Then

                ' Rebuilding resets the selection to the first item. The settings are saved only
                ' after the node is removed.
                tfbSettings.UserDocument.DocumentElement.SelectSingleNode("favourites").RemoveChild(favNode)
                BuildList()
                tfbSettings.SaveUserSettings()

                ShowStatus(RegionaliseText("trimFavourites2", "Favourite deleted"), False)
                Exit For
            End If
        Next
    End Sub

    Public Sub BuildList()
        Dim favSiteList As URLListEntry()

        favSiteList = tfbSettings.GetUserURLList("favourites")
        listFavourites.Items.Clear()

        If favSiteList Is Nothing Then
            listFavourites.Items.Add(RegionaliseText("trimFavourites3", "No favourites available"))
            btnGreen.Visible = False
        Else
            ' Sorting puts the list in a different order from the XML, so the delete matches on
            ' the displayed text rather than on the index.
            URLSort(favSiteList, True)

            Dim i As Integer
            For i = 0 To favSiteList.GetUpperBound(0)
                listFavourites.Items.Add(favSiteList(i).Title & " - " & favSiteList(i).URL)
            Next
            btnGreen.Visible = True
        End If

        ' The selection always starts at the first item, so a line is highlighted when a delete
        ' runs.
        listFavourites.SelectedIndex = 0
    End Sub

    Private Sub timerDuplicateKey_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerDuplicateKey.Tick
        ' Immediately forget the last key - it means that the key can be processed again
        lastPreviewKeyReceived = -1
        timerDuplicateKey.Enabled = False
    End Sub
End Class
