Imports System.IO
Imports TenFootClasses

Public Class Main
    Private initialStatusLabelFont As Font
    Private statusMargin As Integer
    Private timeToShow As Integer
    Private closingFileManager As Boolean

    ''' <summary>
    ''' The folder shown, and the full path behind each line of listFiles, in the same order.
    ''' </summary>
    Private currentFolder As String
    Private entries As New List(Of String)
    ''' <summary>
    ''' True while the favourites list is the one the green button acts on.
    ''' </summary>
    Private favouritesChosen As Boolean

    Private Sub Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        tfbSettings = New ProgramSettings(Path.Combine(Application.StartupPath, "TenFootFileManagerSettings.xml"), _
                                          Path.Combine(Application.StartupPath, "Personal.TenFootFileManagerSettings.xml"), _
                                          Path.Combine(Application.StartupPath, "Regional.TenFootFileManagerSettings.xml"), _
                                          "TenFootFileManager")
        timeToShow = tfbSettings.GetIntegerSetting("timeToShowStatus", 1500)
        statusMargin = tfbSettings.GetIntegerSetting("statusMessageMargin", 30)
        initialStatusLabelFont = labStatus.Font

        RegionaliseButton(btnRed, "mainRed")
        RegionaliseButton(btnGreen, "mainGreen")
        RegionaliseButton(btnYellow, "mainYellow")
        RegionaliseButton(btnBlue, "mainBlue")

        ' Resize form if screen resolution bigger than 640 x 480, by the smaller of the two ratios
        If CSng(Screen.GetWorkingArea(Me).Width / 640) > CSng(Screen.GetWorkingArea(Me).Height / 480) Then
            ScaleForm(Me, Screen.GetWorkingArea(Me).Height / 480)
        Else
            ScaleForm(Me, Screen.GetWorkingArea(Me).Width / 640)
        End If
        Me.Left = (Screen.GetWorkingArea(Me).Width - Me.Width) / 2
        Me.Top = (Screen.GetWorkingArea(Me).Height - Me.Height) / 2

        BuildFavourites()
        ShowFolder(Environment.GetFolderPath(Environment.SpecialFolder.Personal))
        Me.Focus()
        MceRemote.Initialize(Me.Handle, 0)
    End Sub

    Private Sub Main_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown, listFiles.KeyDown, listFavourites.KeyDown, btnRed.KeyDown, btnGreen.KeyDown, btnYellow.KeyDown, btnBlue.KeyDown
        Dim keyToTest As String
        Dim actionToTake As String

        If e.KeyCode = Keys.ShiftKey Then Exit Sub
        If e.KeyCode = Keys.Menu Then Exit Sub
        If e.KeyCode = Keys.ControlKey Then Exit Sub

        keyToTest = e.KeyCode.ToString
        If keyToTest = "Back" Then
            keyToTest = "Backspace"
        ElseIf keyToTest = "D8" AndAlso e.Shift Then
            keyToTest = "Star"
        ElseIf keyToTest = "D3" AndAlso e.Shift Then
            keyToTest = "Hash"
        End If
        ' See if there is an action defined for this key
        actionToTake = tfbSettings.LookupValue("actionToTake", keyToTest)
        If actionToTake <> "" Then
            If actionToTake.StartsWith("Send") AndAlso actionToTake.Length > 4 Then
                My.Computer.Keyboard.SendKeys(actionToTake.Substring(4))
            Else
                MceRemote_ButtonPressed(actionToTake)
            End If
            e.SuppressKeyPress = True
            Exit Sub
        End If

        ' No defined action, handle it locally; Enter confirms a pending shut down
        If e.KeyCode = Keys.Enter Then
            If closingFileManager Then
                Me.Close()
            Else
                btnGreen.PerformClick()
            End If
            e.SuppressKeyPress = True
            Exit Sub
        End If
        ShowStatus("", False)
        closingFileManager = False

        If e.KeyCode = Keys.F1 Then
            ShowHelp("mainHelp")
            RegainFocus()
            e.SuppressKeyPress = True
        ElseIf e.KeyCode = Keys.Back Then
            GoUp()
            e.SuppressKeyPress = True
        ElseIf e.KeyCode = Keys.Left Then
            ' Left and Right move between the favourites and the folder
            listFavourites.Focus()
            e.SuppressKeyPress = True
        ElseIf e.KeyCode = Keys.Right Then
            listFiles.Focus()
            e.SuppressKeyPress = True
        ElseIf e.Shift Then
            Select Case e.KeyCode
                Case Keys.F2
                    btnRed.PerformClick()
                    e.SuppressKeyPress = True
                Case Keys.F3
                    btnGreen.PerformClick()
                    e.SuppressKeyPress = True
                Case Keys.F4
                    btnYellow.PerformClick()
                    e.SuppressKeyPress = True
                Case Keys.F5
                    btnBlue.PerformClick()
                    e.SuppressKeyPress = True
            End Select
        End If
    End Sub

    Protected Overrides Sub WndProc(ByRef msg As System.Windows.Forms.Message)
        If MceRemote.WndProcHandler(msg.Msg, msg.LParam, tfbSettings, "") = False Then
            MyBase.WndProc(msg)
        End If
    End Sub

    Private Sub MceRemote_ButtonPressed(ByVal actionToTake As String) Handles MceRemote.ButtonPressed
        ' Any remote button cancels a pending shut down; only OK (Enter) confirms it
        If closingFileManager Then
            ShowStatus("", False)
            closingFileManager = False
        End If

        Select Case actionToTake
            Case "Help"
                ShowHelp("mainHelp")
                RegainFocus()

            Case "PageUp"
                My.Computer.Keyboard.SendKeys("{PGUP}")

            Case "PageDown"
                My.Computer.Keyboard.SendKeys("{PGDN}")

            Case "Back"
                GoUp()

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

            Case "ZoomOut", "ZoomIn"
                ' Do nothing, key just put on keyboard buffer by Remote object

            Case "Tab"
                My.Computer.Keyboard.SendKeys("{TAB}")

            Case "BackTab"
                My.Computer.Keyboard.SendKeys("+{TAB}")

            Case "Stop"
                btnRed.PerformClick()
        End Select
    End Sub

    Private Sub listFiles_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles listFiles.DoubleClick
        OpenEntry()
    End Sub

    Private Sub listFavourites_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles listFavourites.DoubleClick
        UseFavourite()
    End Sub

    Private Sub listFiles_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles listFiles.GotFocus
        ' The list the green button acts on is drawn black on white, the other yellow on black
        favouritesChosen = False
        listFiles.ForeColor = Color.Black
        listFiles.BackColor = Color.White
        listFavourites.ForeColor = Color.Yellow
        listFavourites.BackColor = Color.Black
    End Sub

    Private Sub listFavourites_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles listFavourites.GotFocus
        favouritesChosen = True
        listFavourites.ForeColor = Color.Black
        listFavourites.BackColor = Color.White
        listFiles.ForeColor = Color.Yellow
        listFiles.BackColor = Color.Black
    End Sub

    Private Sub btnRed_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.Click
        If closingFileManager Then
            Me.Close()
        Else
            closingFileManager = True
            ShowStatus(RegionaliseText("main1", "Press OK or Enter to confirm shut down"), True)
        End If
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
        If favouritesChosen Then
            UseFavourite()
        Else
            OpenEntry()
        End If
    End Sub

    Private Sub btnGreen_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGreen.GotFocus
        btnGreen.ForeColor = Color.Green
        btnGreen.BackColor = Color.White
    End Sub

    Private Sub btnGreen_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGreen.LostFocus
        btnGreen.ForeColor = Color.White
        btnGreen.BackColor = Color.Green
    End Sub

    ''' <summary>
    ''' Renames the selected folder or file, within the folder shown.
    ''' </summary>
    Private Sub btnYellow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYellow.Click
        If listFiles.SelectedIndex < 0 OrElse listFiles.SelectedItem.ToString = ".." Then Exit Sub
        Dim oldPath As String = entries(listFiles.SelectedIndex)
        Dim newName As String = AskName(Path.GetFileName(oldPath), True)
        ' Cancelled, or the same name: nothing to do
        If newName = "" OrElse newName = Path.GetFileName(oldPath) Then Exit Sub

        Dim newPath As String = Path.Combine(currentFolder, newName)
        Try
            If Directory.Exists(oldPath) Then
                Directory.Move(oldPath, newPath)
            Else
                File.Move(oldPath, newPath)
            End If
        Catch ex As Exception
            ShowStatus(RegionaliseText("main4", "Unable to rename") & ": " & ex.Message, False)
            Exit Sub
        End Try
        ShowFolder(currentFolder)
        listFiles.SelectedIndex = entries.IndexOf(newPath)
        ShowStatus(RegionaliseText("main5", "Renamed"), False)
    End Sub

    Private Sub btnYellow_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYellow.GotFocus
        btnYellow.ForeColor = Color.Yellow
        btnYellow.BackColor = Color.Black
    End Sub

    Private Sub btnYellow_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYellow.LostFocus
        btnYellow.ForeColor = Color.Black
        btnYellow.BackColor = Color.Yellow
    End Sub

    ''' <summary>
    ''' Creates a new folder in the folder shown.
    ''' </summary>
    Private Sub btnBlue_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBlue.Click
        Dim newName As String = AskName("", False)
        If newName = "" Then
            ShowStatus(RegionaliseText("main6", "No folder created"), False)
            Exit Sub
        End If

        Dim newPath As String = Path.Combine(currentFolder, newName)
        Try
            Directory.CreateDirectory(newPath)
        Catch ex As Exception
            ShowStatus(RegionaliseText("main8", "Unable to create the folder") & ": " & ex.Message, False)
            Exit Sub
        End Try
        ShowFolder(currentFolder)
        listFiles.SelectedIndex = entries.IndexOf(newPath)
        ShowStatus(RegionaliseText("main9", "Folder created"), False)
    End Sub

    Private Sub btnBlue_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBlue.GotFocus
        btnBlue.ForeColor = Color.Blue
        btnBlue.BackColor = Color.White
    End Sub

    Private Sub btnBlue_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBlue.LostFocus
        btnBlue.ForeColor = Color.White
        btnBlue.BackColor = Color.Blue
    End Sub

    ''' <summary>
    ''' Asks for a name on the keypad; "" when cancelled.
    ''' </summary>
    Private Function AskName(ByVal startName As String, ByVal renaming As Boolean) As String
        Dim nameEntry As New Rename
        nameEntry.FileName = startName
        nameEntry.Renaming = renaming
        nameEntry.ShowDialog()
        AskName = nameEntry.FileName.Trim
        nameEntry.Dispose()
        RegainFocus()
    End Function

    ''' <summary>
    ''' Back from a dialog: the remote is registered again and the list in use takes the keys again.
    ''' </summary>
    Private Sub RegainFocus()
        MceRemote.Initialize(Me.Handle, 0)
        If favouritesChosen Then listFavourites.Focus() Else listFiles.Focus()
    End Sub

    ''' <summary>
    ''' Lists the folders, then the files, of the folder, after a line ".." that goes up. A folder
    ''' that cannot be read leaves the list as it was.
    ''' </summary>
    Public Sub ShowFolder(ByVal folder As String)
        Dim folders(), files() As String
        Try
            folders = Directory.GetDirectories(folder)
            files = Directory.GetFiles(folder)
        Catch ex As Exception
            ShowStatus(RegionaliseText("main2", "Unable to open that folder") & ": " & ex.Message, False)
            Exit Sub
        End Try
        Array.Sort(folders, StringComparer.CurrentCultureIgnoreCase)
        Array.Sort(files, StringComparer.CurrentCultureIgnoreCase)

        currentFolder = folder
        labFolder.Text = folder
        listFiles.Items.Clear()
        entries.Clear()
        If Directory.GetParent(folder) IsNot Nothing Then
            listFiles.Items.Add("..")
            entries.Add(Directory.GetParent(folder).FullName)
        End If
        For Each subFolder As String In folders
            listFiles.Items.Add(Path.GetFileName(subFolder) & Path.DirectorySeparatorChar)
            entries.Add(subFolder)
        Next
        For Each folderFile As String In files
            listFiles.Items.Add(Path.GetFileName(folderFile))
            entries.Add(folderFile)
        Next
        If listFiles.Items.Count > 0 Then listFiles.SelectedIndex = 0
    End Sub

    Public Sub GoUp()
        If Directory.GetParent(currentFolder) IsNot Nothing Then ShowFolder(Directory.GetParent(currentFolder).FullName)
    End Sub

    ''' <summary>
    ''' Opens the selected folder, or offers the actions set for the selected file's type.
    ''' </summary>
    Public Sub OpenEntry()
        If listFiles.SelectedIndex < 0 Then Exit Sub
        Dim entry As String = entries(listFiles.SelectedIndex)
        If Directory.Exists(entry) Then
            ShowFolder(entry)
        Else
            RunFile(entry)
        End If
    End Sub

    ''' <summary>
    ''' Runs the chosen action on the file: the action's command line, then the file's path.
    ''' </summary>
    Public Sub RunFile(ByVal fileName As String)
        Dim actions() As Extension = ActionsFor(fileName)
        If actions Is Nothing Then
            ShowStatus(RegionaliseText("main3", "No action is set for this type of file"), False)
            Exit Sub
        End If

        Dim chooseAction As New SelectAction
        chooseAction.Extensions = actions
        chooseAction.ShowDialog()
        Dim chosen As Integer = chooseAction.SelectedExtension
        chooseAction.Dispose()
        RegainFocus()
        If chosen < 0 Then Exit Sub

        Try
            Shell(actions(chosen).Action & " """ & fileName & """", AppWinStyle.NormalFocus)
        Catch ex As Exception
            ShowStatus(RegionaliseText("main11", "Unable to run") & ": " & actions(chosen).Description, False)
        End Try
    End Sub

    ''' <summary>
    ''' The actions set for the file's extension (without its dot, in any case), in the order of the
    ''' settings file; Nothing when there are none.
    ''' </summary>
    Private Function ActionsFor(ByVal fileName As String) As Extension()
        Dim found As New List(Of Extension)
        Dim fileExtension As String = Path.GetExtension(fileName).TrimStart("."c).ToLower
        For Each extensionNode As Xml.XmlNode In tfbSettings.SettingsDocument.DocumentElement.SelectNodes("extensions/extension")
            If extensionNode.SelectSingleNode("ext").InnerText.ToLower = fileExtension Then
                Dim action As Extension
                action.Ext = fileExtension
                action.Description = extensionNode.SelectSingleNode("description").InnerText
                action.Action = extensionNode.SelectSingleNode("action").InnerText
                found.Add(action)
            End If
        Next
        If found.Count = 0 Then Return Nothing
        Return found.ToArray
    End Function

    ''' <summary>
    ''' The favourites are a user list of "location|name", or the location alone, as
    ''' Favourite.Description writes them; the last line adds the folder shown.
    ''' </summary>
    Public Sub BuildFavourites()
        listFavourites.Items.Clear()
        Dim favouriteItems() As String = tfbSettings.GetUserStringList("favourites")
        If favouriteItems IsNot Nothing Then
            For Each favouriteItem As String In favouriteItems
                Dim separator As Integer = favouriteItem.IndexOf("|")
                If separator < 0 Then
                    listFavourites.Items.Add(New Favourite(favouriteItem))
                Else
                    listFavourites.Items.Add(New Favourite(favouriteItem.Substring(separator + 1), favouriteItem.Substring(0, separator)))
                End If
            Next
        End If
        listFavourites.Items.Add(RegionaliseText("main12", "Add this folder"))
        listFavourites.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Goes to the selected favourite, or adds the folder shown to the favourites.
    ''' </summary>
    Public Sub UseFavourite()
        Dim chosen As Favourite = TryCast(listFavourites.SelectedItem, Favourite)
        If chosen Is Nothing Then
            tfbSettings.AddToUserList("favourites", New Favourite(currentFolder).Description)
            tfbSettings.SaveUserSettings()
            BuildFavourites()
            ShowStatus(RegionaliseText("main13", "Folder added to favourites"), False)
        Else
            ShowFolder(chosen.Location)
            listFiles.Focus()
        End If
    End Sub

    Public Sub ShowStatus(ByVal Message As String, ByVal KeepShowing As Boolean)
        labStatus.Hide()
        timerStatus.Enabled = False

        If Message = "" Then Exit Sub

        ' Display message
        labStatus.AutoSize = True
        labStatus.Text = Message
        Dim scaleFactor As Double = Me.Width / 640.0
        Dim newFont As Font = New Font(initialStatusLabelFont.FontFamily, _
                                            CSng(initialStatusLabelFont.Size * scaleFactor), _
                                            initialStatusLabelFont.Style)
        labStatus.Font = newFont
        If labStatus.Width > (Me.Width - (2 * statusMargin)) Then
            Dim savedLabHeight As Integer = labStatus.Height
            labStatus.AutoSize = False
            labStatus.Height = savedLabHeight
            labStatus.Width = Me.Width - (2 * statusMargin)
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
        Application.DoEvents()
    End Sub

    Private Sub timerStatus_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerStatus.Tick
        labStatus.Hide()
        timerStatus.Enabled = False
    End Sub

End Class
