Imports System.IO
Imports System.Xml
Imports TenFootClasses

''' <summary>
''' The browser window: a web browser control covering the screen, with a status line. Every
''' other window of the browser is opened from here, mostly through the Menu, whose result is
''' acted on in TakeMenuAction.
''' </summary>
Public Class Main
    Private initialStatusLabelFont As Font
    Private statusMargin As Integer
    Private timeToShow As Integer
    ''' <summary>
    ''' The design is 640x480; fonts grow by the smaller of the width and height ratios to it.
    ''' </summary>
    Private fontRatio As Double = 1
    ''' <summary>
    ''' The last address typed in the Menu's address dialog, offered there again as the previous
    ''' address.
    ''' </summary>
    Private lastAddress As String = ""
    ''' <summary>
    ''' The page showing and its title, as the browser last reported them.
    ''' </summary>
    Private currentPage As String = ""
    Private currentPageTitle As String = ""

    Private Sub Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        tfbSettings = New ProgramSettings(Path.Combine(Application.StartupPath, "TenFootBrowserSettings.xml"), _
                                          Path.Combine(Application.StartupPath, "Personal.TenFootBrowserSettings.xml"), _
                                          Path.Combine(Application.StartupPath, "Regional.TenFootBrowserSettings.xml"), _
                                          "TenFootBrowser")
        LoadPopupSettings()

        timeToShow = tfbSettings.GetIntegerSetting("timeToShowStatus", 1500)
        statusMargin = tfbSettings.GetIntegerSetting("statusMessageMargin", 30)
        initialStatusLabelFont = labStatus.Font

        ' The browser covers the whole working area; only the status line's text is scaled.
        If CSng(Screen.GetWorkingArea(Me).Width / 640) > CSng(Screen.GetWorkingArea(Me).Height / 480) Then
            fontRatio = Screen.GetWorkingArea(Me).Height / 480
        Else
            fontRatio = Screen.GetWorkingArea(Me).Width / 640
        End If
        Me.Bounds = Screen.GetWorkingArea(Me)

        GoHome()
        Me.Focus()
        MceRemote.Initialize(Me.Handle, 0)
    End Sub

#Region "Keys and remote"

    ''' <summary>
    ''' Keys pressed in the page come through the browser's PreviewKeyDown; keys the page does
    ''' not take are left to it.
    ''' </summary>
    Private Sub browserMain_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles browserMain.PreviewKeyDown
        Main_KeyDown(sender, New KeyEventArgs(e.KeyData))
    End Sub

    Private Sub Main_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.ShiftKey Then Exit Sub
        If e.KeyCode = Keys.Menu Then Exit Sub
        If e.KeyCode = Keys.ControlKey Then Exit Sub

        Dim keyName As String = e.KeyCode.ToString
        If keyName = "Back" Then
            keyName = "Backspace"
        ElseIf keyName = "D8" AndAlso e.Shift Then
            keyName = "Star"
        ElseIf keyName = "D3" AndAlso e.Shift Then
            keyName = "Hash"
        End If
        ' A custom action from settings comes before the built-in keys
        Dim actionToTake As String = tfbSettings.LookupValue("actionToTake", keyName)
        If actionToTake <> "" Then
            If actionToTake.StartsWith("Send") AndAlso actionToTake.Length > 4 Then
                My.Computer.Keyboard.SendKeys(actionToTake.Substring(4))
            Else
                MceRemote_ButtonPressed(actionToTake)
            End If
            e.SuppressKeyPress = True
            Exit Sub
        End If

        If e.KeyCode = Keys.F1 Then
            ShowHelp("mainHelp")
            MceRemote.Initialize(Me.Handle, 0)
            e.SuppressKeyPress = True
        ElseIf e.Shift AndAlso e.KeyCode = Keys.F6 Then
            ' Shift+F6 is the Menu key, as in the dialogs
            ShowMenu()
            e.SuppressKeyPress = True
        End If
    End Sub

    Protected Overrides Sub WndProc(ByRef msg As System.Windows.Forms.Message)
        If MceRemote.WndProcHandler(msg.Msg, msg.LParam, tfbSettings, "") = False Then
            MyBase.WndProc(msg)
        End If
    End Sub

    Private Sub MceRemote_ButtonPressed(ByVal actionToTake As String) Handles MceRemote.ButtonPressed
        Select Case actionToTake
            Case "Help"
                ShowHelp("mainHelp")
                MceRemote.Initialize(Me.Handle, 0)
            Case "Menu"
                ShowMenu()
            Case "Back"
                browserMain.GoBack()
            Case "Stop"
                browserMain.Stop()
            Case "PageUp"
                My.Computer.Keyboard.SendKeys("{PGUP}")
            Case "PageDown"
                My.Computer.Keyboard.SendKeys("{PGDN}")
            Case "Tab"
                My.Computer.Keyboard.SendKeys("{TAB}")
            Case "BackTab"
                My.Computer.Keyboard.SendKeys("+{TAB}")
        End Select
    End Sub

#End Region

#Region "The Menu and its results"

    Private Sub ShowMenu()
        Dim menuAction, menuAddress As String
        With New Menu
            .AddressValue = lastAddress
            .CurrentBrowserPage = currentPage
            .CurrentBrowserPageTitle = currentPageTitle
            .ShowDialog()
            menuAction = .ReturnValue
            menuAddress = .AddressValue
            .Dispose()
        End With
        MceRemote.Initialize(Me.Handle, 0)
        TakeMenuAction(menuAction, menuAddress)
    End Sub

    Private Sub TakeMenuAction(ByVal menuAction As String, ByVal menuAddress As String)
        Select Case menuAction
            Case "Exit"
                Me.Close()
            Case "Stop"
                browserMain.Stop()
            Case "Back"
                browserMain.GoBack()
            Case "Refresh"
                browserMain.Refresh()
            Case "Home"
                GoHome()
            Case "NewAddress"
                ' The address dialog gives "" when cancelled and this marker when it saved a
                ' fragment instead of going anywhere.
                If menuAddress <> "" AndAlso menuAddress <> "+++Fragment Added+++" Then
                    lastAddress = menuAddress
                    browserMain.Navigate(menuAddress)
                End If
            Case "HomePageUpdated"
                ShowStatus(RegionaliseText("main1", "Home page updated"), False)
            Case "Minimise"
                Me.WindowState = FormWindowState.Minimized
            Case "Status"
                If currentPage = "" Then
                    ShowStatus(RegionaliseText("main2", "No page showing"), False)
                Else
                    ShowStatus(currentPageTitle & vbCrLf & currentPage, False)
                End If
        End Select
    End Sub

    ' Goes to the user's home page, when there is one
    Private Sub GoHome()
        Dim homePage As URLListEntry() = tfbSettings.GetUserURLList("homePage")
        If homePage IsNot Nothing AndAlso homePage(0).URL <> "" Then
            browserMain.Navigate(homePage(0).URL)
        End If
    End Sub

#End Region

#Region "The page"

    ''' <summary>
    ''' Frames complete too; only the page itself counts.
    ''' </summary>
    Private Sub browserMain_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles browserMain.DocumentCompleted
        If browserMain.Url IsNot Nothing AndAlso e.Url <> browserMain.Url Then Exit Sub
        currentPage = e.Url.ToString
        currentPageTitle = browserMain.DocumentTitle
    End Sub

#End Region

#Region "Status line"

    Public Sub ShowStatus(ByVal Message As String, ByVal KeepShowing As Boolean)
        labStatus.Hide()
        timerStatus.Enabled = False

        'Clear status
        If Message = "" Then
            Exit Sub
        End If

        labStatus.AutoSize = True
        labStatus.Text = Message
        labStatus.Font = New Font(initialStatusLabelFont.FontFamily, CSng(initialStatusLabelFont.Size * fontRatio), initialStatusLabelFont.Style)

        ' A message too wide for the window wraps within the margins; otherwise it sits at the
        ' top right.
        If labStatus.Width > (Me.Width - 2 * statusMargin) Then
            Dim height As Integer = labStatus.Height
            labStatus.AutoSize = False
            labStatus.Height = height
            labStatus.Width = Me.Width - 2 * statusMargin
            labStatus.Left = statusMargin
            labStatus.Top = statusMargin
        Else
            labStatus.Left = Me.Width - labStatus.Width - statusMargin
            labStatus.Top = statusMargin
        End If
        labStatus.Show()
        labStatus.BringToFront()
        If Not KeepShowing Then
            timerStatus.Interval = timeToShow
            timerStatus.Enabled = True
        End If
        Application.DoEvents()
    End Sub

    Private Sub timerStatus_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerStatus.Tick
        labStatus.Hide()
        timerStatus.Enabled = False
    End Sub

#End Region

End Class
