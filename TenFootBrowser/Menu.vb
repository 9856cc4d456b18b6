' Shows a 4-row grid of coloured buttons that a remote or keyboard user moves through, and reports
' the chosen command back to the caller through ReturnValue, plus AddressValue for commands that
' change the address. Load applies optional transparency, passes each button to RegionaliseButton,
' scales the form and its font to the working area, and registers the form's handle with
' MceRemote. WndProc hands window messages to MceRemote, whose ButtonPressed event and the KeyDown
' handler both drive the same navigation and Do methods. Focus handlers keep currentRow in step
' with the focused button, and HighlightRow shows that row in full colour while greying the
' previous one. Most buttons set a command word and close; four open a child dialog first and copy
' its result. Callers set CurrentBrowserPage and CurrentBrowserPageTitle before showing the menu,
' since the favourites, popups and home page buttons read them.
Imports System.Xml

Public Class Menu
    ''' <summary>
    ''' Row of the focused button as the text "1" to "4", joined onto names to find buttons; it
    ''' starts at "1" to match the initial focus on btnRed1. Row 4 holds btnGrey where the other
    ''' rows have a blue button.
    ''' </summary>
    Dim currentRow As String = "1"
    ''' <summary>
    ''' Cleared by the first Activated event, so focus is reset to btnRed1 only once and later
    ''' activations keep whichever button had focus.
    ''' </summary>
    Dim firstActivation As Boolean = True
    ''' <summary>
    ''' Command word the caller reads after the form closes; it stays empty when the form is closed
    ''' by Escape, the grey button or the remote's Back, Menu or Stop actions.
    ''' </summary>
    Dim mReturnValue As String = ""
    ''' <summary>
    ''' In: the starting text for the new-address dialog. Out: the address typed there, or a popup
    ''' address allowed in the popups dialog, paired with a ReturnValue of "NewAddress".
    ''' </summary>
    Dim mAddressValue As String = ""
    Dim mCurrentBrowserPage As String = ""
    Dim mCurrentBrowserPageTitle As String = ""

    Public ReadOnly Property ReturnValue As String
        Get
            Return mReturnValue
        End Get
    End Property

    Public Property AddressValue As String
        Get
            Return mAddressValue
        End Get
        Set(ByVal value As String)
            mAddressValue = value
        End Set
    End Property

    Public Property CurrentBrowserPage As String
        Get
            Return mCurrentBrowserPage
        End Get
        Set(ByVal value As String)
            mCurrentBrowserPage = value
        End Set
    End Property

    Public Property CurrentBrowserPageTitle As String
        Get
            Return mCurrentBrowserPageTitle
        End Get
        Set(ByVal value As String)
            mCurrentBrowserPageTitle = value
        End Set
    End Property

    Private Sub Menu_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Visible = False
        ' Captured so that every button gets one font derived from btnRed1's design size.
        Dim originalFont As Font = btnRed1.Font
        ' If necessary, hide the background
        If tfbSettings.GetStringSetting("hideMenuBackground", "no").ToLower = "yes" Then
            ' Pixels in the transparency key colour are not drawn, so a magenta background leaves
            ' only the buttons visible.
            Me.TransparencyKey = Color.Magenta
            Me.BackColor = Color.Magenta
        End If
        ' Each button is passed with a settings key made of "menu", its colour and its row;
        ' btnGrey takes the fourth slot of row 4.
        RegionaliseButton(btnRed1, "menuRed1")
        RegionaliseButton(btnGreen1, "menuGreen1")
        RegionaliseButton(btnYellow1, "menuYellow1")
        RegionaliseButton(btnBlue1, "menuBlue1")
        RegionaliseButton(btnRed2, "menuRed2")
        RegionaliseButton(btnGreen2, "menuGreen2")
        RegionaliseButton(btnYellow2, "menuYellow2")
        RegionaliseButton(btnBlue2, "menuBlue2")
        RegionaliseButton(btnRed3, "menuRed3")
        RegionaliseButton(btnGreen3, "menuGreen3")
        RegionaliseButton(btnYellow3, "menuYellow3")
        RegionaliseButton(btnBlue3, "menuBlue3")
        RegionaliseButton(btnRed4, "menuRed4")
        RegionaliseButton(btnGreen4, "menuGreen4")
        RegionaliseButton(btnYellow4, "menuYellow4")
        RegionaliseButton(btnGrey, "menuGrey")

        ' Handle screen resolution changes
        Dim multFactor As Double
        ' The smaller of the two ratios to 640 by 480 is used for both axes, so the whole form
        ' fits and keeps its aspect ratio. For a 1280 by 720 area the ratios are 2 and 1.5, which
        ' selects the height branch and a scale of 1.5.
        If CSng(Screen.GetWorkingArea(Me).Width / 640) > CSng(Screen.GetWorkingArea(Me).Height / 480) Then
            ' Screen is relatively wider than 640x480, so scale by height
            Me.Scale(New System.Drawing.SizeF(Screen.GetWorkingArea(Me).Height / 480, Screen.GetWorkingArea(Me).Height / 480))
            ' The font factor comes from the scaled height over 460; a form 460 high scaled by 1.5
            ' to 690 gives 1.5, so a 10 point font becomes 15 point.
            multFactor = (Me.Height / 460)
        Else
            ' Screen is relatively taller than 640x480, so scale by width
            Me.Scale(New System.Drawing.SizeF(Screen.GetWorkingArea(Me).Width / 640, Screen.GetWorkingArea(Me).Width / 640))
            multFactor = (Me.Width / 620)
        End If
        ' Centres it in the working area: (1280 - 930) / 2 = 175 from its left and (720 - 690) / 2
        ' = 15 from its top.
        Me.Left = Screen.GetWorkingArea(Me).Left + (Screen.GetWorkingArea(Me).Width - Me.Width) / 2
        Me.Top = Screen.GetWorkingArea(Me).Top + (Screen.GetWorkingArea(Me).Height - Me.Height) / 2

        ' One shared font for all 16 buttons; CInt rounds the size to whole points, halves going
        ' to even, so 10.5 becomes 10.
        Dim newFont As New System.Drawing.Font(originalFont.FontFamily, CInt(originalFont.SizeInPoints * multFactor), originalFont.Style)
        btnRed1.Font = newFont
        btnRed2.Font = newFont
        btnRed3.Font = newFont
        btnRed4.Font = newFont
        btnGreen1.Font = newFont
        btnGreen2.Font = newFont
        btnGreen3.Font = newFont
        btnGreen4.Font = newFont
        btnYellow1.Font = newFont
        btnYellow2.Font = newFont
        btnYellow3.Font = newFont
        btnYellow4.Font = newFont
        btnBlue1.Font = newFont
        btnBlue2.Font = newFont
        btnBlue3.Font = newFont
        btnGrey.Font = newFont

        btnRed1.Focus()
        ' Passes this form's handle to MceRemote; the same call is made again after help and after
        ' the history, address and favourites dialogs return.
        MceRemote.Initialize(Me.Handle, 0)
    End Sub

    Private Sub Menu_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Focus set during Load, while the form is hidden, may not take, so it is set again here.
        If firstActivation Then
            firstActivation = False
            btnRed1.Focus()
        End If
    End Sub

    Private Sub Menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown, _
     btnRed1.KeyDown, btnRed2.KeyDown, btnRed3.KeyDown, btnRed4.KeyDown, btnGreen1.KeyDown, btnGreen2.KeyDown, _
     btnGreen3.KeyDown, btnGreen4.KeyDown, btnYellow1.KeyDown, btnYellow2.KeyDown, btnYellow3.KeyDown, _
     btnYellow4.KeyDown, btnBlue1.KeyDown, btnBlue2.KeyDown, btnBlue3.KeyDown, btnGrey.KeyDown
        ' A modifier pressed alone also raises KeyDown; returning here keeps it from being looked
        ' up as an action.
        If e.KeyCode = Keys.ShiftKey Then Exit Sub
        If e.KeyCode = Keys.Menu Then Exit Sub
        If e.KeyCode = Keys.ControlKey Then Exit Sub
        ' Check if there's a custom action for this key
        Dim actionToTake As String
        ' Key names come from the Keys enum and are renamed to match the settings names: Back
        ' becomes Backspace, and Shift with the 8 or 3 digit key becomes Star or Hash, as on a US
        ' layout.
        Dim buttonName As String = e.KeyCode.ToString
        If buttonName = "Back" Then
            buttonName = "Backspace"
        ElseIf buttonName = "D8" AndAlso e.Shift Then
            buttonName = "Star"
        ElseIf buttonName = "D3" AndAlso e.Shift Then
            buttonName = "Hash"
        End If
        ' A configured action overrides the built-in handling below; an empty lookup jumps to
        ' builtInKeys.
        actionToTake = tfbSettings.LookupValue("actionToTake", buttonName)
        If actionToTake = "" Then
            GoTo builtInKeys
        End If
        ' The text after the four letters of "Send" is sent as keystrokes, so "Send{TAB}" sends
        ' {TAB}; a bare "Send" is not long enough and goes to MceRemote_ButtonPressed, which has
        ' no case for it.
        If actionToTake.StartsWith("Send") AndAlso actionToTake.Length > 4 Then
            ' This is a Send keystrokes command
            My.Computer.Keyboard.SendKeys(actionToTake.Substring(4))
        Else
            ' Any other action word is run exactly as if the remote had sent it.
            MceRemote_ButtonPressed(actionToTake)
        End If
        ' Set for every custom action, so the focused button gets no key press from the same key.
        e.SuppressKeyPress = True
        Exit Sub
builtInKeys:
        ' PageUp and PageDown move one row like the arrows. Escape closes with ReturnValue empty
        ' and its key press is not suppressed.
        Select Case e.KeyCode
            Case Keys.Up
                Me.RowUp()
                e.SuppressKeyPress = True
            Case Keys.PageUp
                Me.RowUp()
                e.SuppressKeyPress = True
            Case Keys.Down
                Me.RowDown()
                e.SuppressKeyPress = True
            Case Keys.PageDown
                Me.RowDown()
                e.SuppressKeyPress = True
            Case Keys.Left
                Me.ColumnLeft()
                e.SuppressKeyPress = True
            Case Keys.Right
                Me.ColumnRight()
                e.SuppressKeyPress = True
            Case Keys.Escape
                Me.Close()
            Case Keys.F1
                ShowHelp("menuHelp")
                ' Re-registers this form with MceRemote once ShowHelp returns, as after the child
                ' dialogs.
                MceRemote.Initialize(Me.Handle, 0)
                e.SuppressKeyPress = True
        End Select
        ' Checked apart from the select above, which handles no F-key but F1, so Shift with F2 to
        ' F6 acts on the current row's colour buttons or the grey close button.
        If e.Shift Then
            Select Case e.KeyCode
                Case Keys.F2
                    Me.DoRed()
                    e.SuppressKeyPress = True
                Case Keys.F3
                    Me.DoGreen()
                    e.SuppressKeyPress = True
                Case Keys.F4
                    Me.DoYellow()
                    e.SuppressKeyPress = True
                Case Keys.F5
                    Me.DoBlue()
                    e.SuppressKeyPress = True
                Case Keys.F6
                    Me.btnGrey.PerformClick()
                    e.SuppressKeyPress = True
            End Select
        End If
    End Sub

    Protected Overrides Sub WndProc(ByRef msg As System.Windows.Forms.Message)
        ' Only messages that MceRemote.WndProcHandler does not claim go on to normal form
        ' processing.
        If Not MceRemote.WndProcHandler(msg.Msg, msg.LParam, tfbSettings, "") Then
            MyBase.WndProc(msg)
        End If
    End Sub

    Private Sub MceRemote_ButtonPressed(ByVal actionToTake As String) _
     Handles MceRemote.ButtonPressed
        ' PageUp, PageDown, ZoomOut and ZoomIn do nothing on this form; Back, Menu and Stop close
        ' it with ReturnValue empty, and unknown action words are ignored.
        Select Case actionToTake
            Case "Help"
                ShowHelp("menuHelp")
                MceRemote.Initialize(Me.Handle, 0)
                Exit Select
            Case "PageUp"
                Exit Select
            Case "PageDown"
                Exit Select
            Case "Back"
                Me.Close()
            Case "RedButton"
                Me.DoRed()
            Case "GreenButton"
                Me.DoGreen()
            Case "YellowButton"
                Me.DoYellow()
            Case "BlueButton"
                Me.DoBlue()
            Case "Menu"
                Me.Close()
            Case "ZoomOut"
                Exit Select
            Case "ZoomIn"
                Exit Select
            Case "Tab"
                ' Tab and BackTab are replayed as keystrokes so focus moves in tab order, and the
                ' GotFocus handlers still update currentRow; "+" is Shift in SendKeys notation.
                My.Computer.Keyboard.SendKeys("{TAB}")
            Case "BackTab"
                My.Computer.Keyboard.SendKeys("+{TAB}")
            Case "Stop"
                Me.Close()
        End Select
    End Sub

    ' Handlers for red buttons
    Private Sub btnRed1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRed1.Click
        ' Red 1 and the other single-action buttons only store a command word and close; the
        ' caller acts on it once the menu is gone.
        mReturnValue = "Exit"
        Me.Close()
    End Sub
    Private Sub btnRed2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRed2.Click
        mReturnValue = "Stop"
        Me.Close()
    End Sub
    Private Sub btnRed3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRed3.Click
        ' The history dialog's ReturnValue is copied through unchanged as this menu's result, even
        ' when it is empty.
        Me.Visible = False
        With New URLHistory
            .ShowDialog()
            mReturnValue = .ReturnValue
            .Dispose()
            ' MceRemote is pointed back at this form's handle after the child dialog and before
            ' the menu closes.
            MceRemote.Initialize(Me.Handle, 0)
            Me.Close()
        End With
    End Sub
    Private Sub btnRed4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRed4.Click
        mReturnValue = "Status"
        Me.Close()
    End Sub
    Private Sub btnRed_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed1.GotFocus, btnRed2.GotFocus, _
     btnRed3.GotFocus, btnRed4.GotFocus
        ' Button names end in the row digit, so skipping the 6 letters of "btnRed" leaves the row:
        ' btnRed3 gives "3".
        HighlightRow(CType(sender, Button).Name.Substring(6))
        ' Runs after HighlightRow, so the focused button ends white rather than its row colour.
        sender.ForeColor = Color.Red
        sender.BackColor = Color.White
    End Sub
    Private Sub btnRed_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed1.LostFocus, btnRed2.LostFocus, _
     btnRed3.LostFocus, btnRed4.LostFocus
        ' Restores the normal red colours; if focus has left the row, HighlightRow in the next
        ' GotFocus then greys this button.
        sender.ForeColor = Color.White
        sender.BackColor = Color.Red
    End Sub

    ' Handlers for blue buttons
    Private Sub btnBlue1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBlue1.Click
        Me.Visible = False
        ' The dialog opens with the current address, and whatever it returns replaces
        ' AddressValue; ReturnValue is "NewAddress" in every case, so the caller reads the address
        ' from AddressValue.
        With New NewAddress
            .LastAddress = mAddressValue
            .ShowDialog()
            mAddressValue = .ReturnValue
            .Dispose()
            MceRemote.Initialize(Me.Handle, 0)
            mReturnValue = "NewAddress"
            Me.Close()
        End With
    End Sub
    Private Sub btnBlue2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBlue2.Click
        mReturnValue = "Back"
        Me.Close()
    End Sub
    Private Sub btnBlue3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBlue3.Click
        ' Make "home page" the default
        tfbSettings.Undefault("homePage")
        ' If no homepage specified in user settings, set them up a template
        Dim homePage As TenFootClasses.URLListEntry() = tfbSettings.GetUserURLList("homePage")
        ' When GetUserURLList returns Nothing, an empty site element with url and title children
        ' is added under the existing homePage element; if homePage itself is absent,
        ' SelectSingleNode returns Nothing and AppendChild throws.
        If homePage Is Nothing Then
            Dim userDoc As XmlDocument = tfbSettings.UserDocument
            Dim siteEl As XmlElement
            Dim urlNode, titleNode As XmlNode
            Dim rootEl As XmlElement
            siteEl = userDoc.CreateElement("site")
            urlNode = userDoc.CreateElement("url")
            titleNode = userDoc.CreateElement("title")
            rootEl = userDoc.DocumentElement
            rootEl.SelectSingleNode("homePage").AppendChild(siteEl)
            rootEl.SelectSingleNode("homePage/site").AppendChild(urlNode)
            rootEl.SelectSingleNode("homePage/site").AppendChild(titleNode)
            rootEl = Nothing
            userDoc = Nothing
        End If
        With tfbSettings
            ' SelectSingleNode takes the first site under homePage, so with several entries only
            ' the first gets the caller's page and title before the whole user document is saved.
            .UserDocument.DocumentElement.SelectSingleNode("homePage/site/url").InnerText = CurrentBrowserPage
            .UserDocument.DocumentElement.SelectSingleNode("homePage/site/title").InnerText = CurrentBrowserPageTitle
            .SaveUserSettings()
        End With
        mReturnValue = "HomePageUpdated"
        Me.Close()
    End Sub
    Private Sub btnBlue_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBlue3.GotFocus, btnBlue2.GotFocus, btnBlue1.GotFocus
        ' "btnBlue" is 7 letters, so btnBlue2 gives row "2".
        HighlightRow(CType(sender, Button).Name.Substring(7))
        sender.ForeColor = Color.Blue
        sender.BackColor = Color.White
    End Sub
    Private Sub btnBlue_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBlue3.LostFocus, btnBlue2.LostFocus, btnBlue1.LostFocus
        sender.ForeColor = Color.White
        sender.BackColor = Color.Blue
    End Sub

    ' Handlers for green buttons
    Private Sub btnGreen1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGreen1.Click
        mReturnValue = "RemoteMouse"
        Me.Close()
    End Sub
    Private Sub btnGreen2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGreen2.Click
        mReturnValue = "Refresh"
        Me.Close()
    End Sub
    Private Sub btnGreen3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGreen3.Click
        Me.Visible = False
        ' Favourites receives the current page and title before it opens, and its ReturnValue
        ' becomes this menu's result.
        With New Favourites
            .CurrentBrowserPage = mCurrentBrowserPage
            .CurrentBrowserPageTitle = mCurrentBrowserPageTitle
            .ShowDialog()
            mReturnValue = .ReturnValue
            .Dispose()
            MceRemote.Initialize(Me.Handle, 0)
            Me.Close()
        End With
    End Sub
    Private Sub btnGreen4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGreen4.Click
        mReturnValue = "Highlight"
        Me.Close()
    End Sub
    Private Sub btnGreen_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGreen1.GotFocus, btnGreen2.GotFocus, _
     btnGreen3.GotFocus, btnGreen4.GotFocus
        ' "btnGreen" is 8 letters, so btnGreen4 gives row "4".
        HighlightRow(CType(sender, Button).Name.Substring(8))
        sender.ForeColor = Color.Green
        sender.BackColor = Color.White
    End Sub
    Private Sub btnGreen_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGreen1.LostFocus, btnGreen2.LostFocus, _
     btnGreen3.LostFocus, btnGreen4.LostFocus
        sender.ForeColor = Color.White
        sender.BackColor = Color.Green
    End Sub

    ' Handlers for yellow buttons
    Private Sub btnYellow1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnYellow1.Click
        mReturnValue = "DataEntryRequest"
        Me.Close()
    End Sub
    Private Sub btnYellow2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnYellow2.Click
        mReturnValue = "Home"
        Me.Close()
    End Sub
    Private Sub btnYellow3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnYellow3.Click
        Me.Visible = False
        ' A result is taken only when AllowedPopup is not empty; it comes back as a "NewAddress"
        ' command with the popup address in AddressValue, and otherwise ReturnValue stays empty.
        ' MceRemote is not initialised again here before closing.
        With New ManagePopups
            .CurrentBrowserPage = mCurrentBrowserPage
            .ShowDialog()
            If .AllowedPopup <> "" Then
                mReturnValue = "NewAddress"
                mAddressValue = .AllowedPopup
            End If
            .Dispose()
            Me.Close()
        End With
    End Sub
    Private Sub btnYellow4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnYellow4.Click
        mReturnValue = "Minimise"
        Me.Close()
    End Sub
    Private Sub btnYellow_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYellow1.GotFocus, btnYellow2.GotFocus, _
     btnYellow3.GotFocus, btnYellow4.GotFocus
        ' "btnYellow" is 9 letters, so btnYellow1 gives row "1".
        HighlightRow(CType(sender, Button).Name.Substring(9))
        sender.ForeColor = Color.Black
        sender.BackColor = Color.White
    End Sub
    Private Sub btnYellow_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYellow1.LostFocus, btnYellow2.LostFocus, _
     btnYellow3.LostFocus, btnYellow4.LostFocus
        ' Yellow buttons keep black text while their row is current; HighlightRow turns it white
        ' only while the row is greyed.
        sender.ForeColor = Color.Black
        sender.BackColor = Color.Yellow
    End Sub

    ' Handlers for grey button
    Private Sub btnGrey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrey.Click
        ' Closes with ReturnValue empty, the same result as Escape.
        Me.Close()
    End Sub
    Private Sub btnGrey_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGrey.GotFocus
        ' The grey button has no digit in its name but sits in row 4, beside btnYellow4.
        HighlightRow("4")
        sender.ForeColor = Color.Black
        sender.BackColor = Color.White
    End Sub
    Private Sub btnGrey_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGrey.LostFocus
        sender.ForeColor = Color.White
        ' HighlightRow never recolours btnGrey, so it stays grey whichever row is current.
        sender.BackColor = Color.Gray
    End Sub

    ' Subs for navigating the menu

    Public Sub HighlightRow(ByVal rowNumber As String)
        ' Make all other rows pale
        If rowNumber = currentRow Then
            Exit Sub
        End If
        ' Moving within a row changes nothing. Otherwise the new row's buttons get their full
        ' colours back and the old row's turn light grey, with yellow text turning white; moving
        ' from row 1 to 2 brightens btnRed2 to btnBlue2 and greys btnRed1 to btnBlue1. Controls
        ' finds only buttons placed directly on the form, and row 4 has no blue button, so its
        ' lookup would give Nothing and is skipped.
        CType(Me.Controls("btnRed" & rowNumber), Button).BackColor = Color.Red
        CType(Me.Controls("btnGreen" & rowNumber), Button).BackColor = Color.Green
        CType(Me.Controls("btnYellow" & rowNumber), Button).BackColor = Color.Yellow
        CType(Me.Controls("btnYellow" & rowNumber), Button).ForeColor = Color.Black
        If CInt(rowNumber) <> 4 Then
            CType(Me.Controls("btnBlue" & rowNumber), Button).BackColor = Color.Blue
        End If
        CType(Me.Controls("btnRed" & currentRow), Button).BackColor = Color.LightGray
        CType(Me.Controls("btnGreen" & currentRow), Button).BackColor = Color.LightGray
        CType(Me.Controls("btnYellow" & currentRow), Button).BackColor = Color.LightGray
        CType(Me.Controls("btnYellow" & currentRow), Button).ForeColor = Color.White
        If CInt(currentRow) <> 4 Then
            CType(Me.Controls("btnBlue" & currentRow), Button).BackColor = Color.LightGray
        End If
        ' Updated last, because the greying above needs the old row number.
        currentRow = rowNumber
    End Sub

    Public Sub RowDown()
        ' Moving down from row 4 does nothing.
        If currentRow = "4" Then Exit Sub
        Dim newRow As String = (CInt(currentRow) + 1).ToString
        ' Keeps the same column in the next row. btnBlue3 has no blue button below it, so like any
        ' unmatched focus it falls to btnGrey, whose GotFocus then makes row 4 current.
        If CType(Me.Controls("btnRed" & currentRow), Button).Focused Then
            CType(Me.Controls("btnRed" & newRow), Button).Focus()
        ElseIf CType(Me.Controls("btnGreen" & currentRow), Button).Focused Then
            CType(Me.Controls("btnGreen" & newRow), Button).Focus()
        ElseIf CType(Me.Controls("btnYellow" & currentRow), Button).Focused Then
            CType(Me.Controls("btnYellow" & newRow), Button).Focus()
        ElseIf currentRow <> "3" AndAlso CType(Me.Controls("btnBlue" & currentRow), Button).Focused Then
            CType(Me.Controls("btnBlue" & newRow), Button).Focus()
        Else
            Me.btnGrey.Focus()
        End If
    End Sub

    Public Sub RowUp()
        If currentRow = "1" Then Exit Sub
        Dim newRow As String = (CInt(currentRow) - 1).ToString
        ' Keeps the same column one row up. When no red, green or yellow button in the row is
        ' focused, the blue button above is chosen without checking its focus; in row 4 that case
        ' is btnGrey, which goes to btnBlue3.
        If CType(Me.Controls("btnRed" & currentRow), Button).Focused Then
            CType(Me.Controls("btnRed" & newRow), Button).Focus()
        ElseIf CType(Me.Controls("btnGreen" & currentRow), Button).Focused Then
            CType(Me.Controls("btnGreen" & newRow), Button).Focus()
        ElseIf CType(Me.Controls("btnYellow" & currentRow), Button).Focused Then
            CType(Me.Controls("btnYellow" & newRow), Button).Focus()
        ElseIf currentRow <> "4" Then
            CType(Me.Controls("btnBlue" & newRow), Button).Focus()
        Else
            Me.btnBlue3.Focus()
        End If
    End Sub

    Public Sub ColumnLeft()
        ' The Controls lookup ignores case, so "btnred" finds btnRed. Left from red stays put;
        ' from blue the row's yellow is chosen, and the row 4 guard keeps the missing btnBlue4
        ' from being looked up; anything else, such as btnGrey, moves to btnYellow4.
        If CType(Me.Controls("btnred" & currentRow), Button).Focused Then
            Exit Sub
        ElseIf CType(Me.Controls("btnGreen" & currentRow), Button).Focused Then
            CType(Me.Controls("btnRed" & currentRow), Button).Focus()
        ElseIf CType(Me.Controls("btnYellow" & currentRow), Button).Focused Then
            CType(Me.Controls("btnGreen" & currentRow), Button).Focus()
        ElseIf currentRow <> "4" AndAlso CType(Me.Controls("btnBlue" & currentRow), Button).Focused Then
            CType(Me.Controls("btnYellow" & currentRow), Button).Focus()
        Else
            Me.btnYellow4.Focus()
        End If
    End Sub

    Public Sub ColumnRight()
        ' Right moves red to green to yellow to blue and stops at blue; in row 4, yellow moves to
        ' btnGrey, and btnGrey falls to the last branch and keeps focus.
        If CType(Me.Controls("btnRed" & currentRow), Button).Focused Then
            CType(Me.Controls("btnGreen" & currentRow), Button).Focus()
        ElseIf CType(Me.Controls("btnGreen" & currentRow), Button).Focused Then
            CType(Me.Controls("btnYellow" & currentRow), Button).Focus()
        ElseIf currentRow <> "4" AndAlso CType(Me.Controls("btnYellow" & currentRow), Button).Focused Then
            CType(Me.Controls("btnblue" & currentRow), Button).Focus()
        ElseIf currentRow <> "4" AndAlso CType(Me.Controls("btnBlue" & currentRow), Button).Focused Then
            Exit Sub
        Else
            Me.btnGrey.Focus()
        End If
    End Sub

    Public Sub DoRed()
        ' The button is focused first so its GotFocus colours show while the click runs; the
        ' colour acts on the current row whatever column has focus.
        CType(Me.Controls("btnRed" & currentRow), Button).Focus()
        CType(Me.Controls("btnRed" & currentRow), Button).PerformClick()
    End Sub

    Public Sub DoGreen()
        CType(Me.Controls("btnGreen" & currentRow), Button).Focus()
        CType(Me.Controls("btnGreen" & currentRow), Button).PerformClick()
    End Sub

    Public Sub DoYellow()
        CType(Me.Controls("btnYellow" & currentRow), Button).Focus()
        CType(Me.Controls("btnYellow" & currentRow), Button).PerformClick()
    End Sub

    Public Sub DoBlue()
        ' Row 4 has no blue button, so the blue command does nothing there.
        If CDbl(currentRow) <> 4 Then
            CType(Me.Controls("btnBlue" & currentRow), Button).Focus()
            CType(Me.Controls("btnBlue" & currentRow), Button).PerformClick()
        End If
    End Sub

End Class
