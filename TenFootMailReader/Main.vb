Imports System.Threading
Imports System.Windows.Forms
Imports TenFootClasses
Imports Pop3

Public Class Main
    Private initialStatusLabelFont As Font
    Private statusMargin As Integer
    Private timeToShow As Integer
    Private closingMailReader As Boolean

    Public Structure EmailAccount
        Dim Title As String
        Dim Address As String
        Dim Id As String
        Dim Password As String
        Dim EncryptionPassword As String
        Dim Port As Integer
        Dim UseSSL As Boolean
    End Structure
    Private accounts() As EmailAccount
    Private numberOfAccounts As Integer

    Public Structure Authentication
        Dim Title As String
        Dim EncryptionPassword As String
    End Structure
    Private authenticatedAccounts() As Authentication
    Private numberOfAuthenticatedTitles As Integer = 0

    Private Sub Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        AddHandler System.AppDomain.CurrentDomain.UnhandledException, AddressOf HandleUnhandledException
        AddHandler Application.ThreadException, AddressOf HandleThreadException

        tfbSettings = New ProgramSettings(System.IO.Path.Combine(Application.StartupPath, "TenFootMailReaderSettings.xml"), _
                                               System.IO.Path.Combine(Application.StartupPath, "Personal.TenFootMailReaderSettings.xml"), _
                                               System.IO.Path.Combine(Application.StartupPath, "Regional.TenFootMailReaderSettings.xml"), _
                                               "TenFootMailReader")
        timeToShow = tfbSettings.GetIntegerSetting("timeToShowStatus", 1500)
        statusMargin = tfbSettings.GetIntegerSetting("statusMessageMargin", 30)
        Dim newFontSize As Double
        Dim listEmailAccountsFont As Font = listEmailAccounts.Font
        Dim bigNumberFont As Font = btnRed.Font
        initialStatusLabelFont = labStatus.Font

        RegionaliseButton(btnRed, "mainRed")
        RegionaliseButton(btnGreen, "mainGreen")
        RegionaliseButton(btnYellow, "mainYellow")
        RegionaliseButton(btnBlue, "mainBlue")

        ' Re-scale for screen resolution
        If CSng(Screen.GetWorkingArea(Me).Width / 640.0) > CSng(Screen.GetWorkingArea(Me).Height / 480.0) Then
            Me.Scale(New SizeF(Screen.GetWorkingArea(Me).Height / 480.0, Screen.GetWorkingArea(Me).Height / 480.0))
            newFontSize = Me.Height / 480.0
        Else
            Me.Scale(New SizeF(Screen.GetWorkingArea(Me).Width / 640.0, Screen.GetWorkingArea(Me).Width / 640.0))
            newFontSize = Me.Width / 620.0
        End If

        ' = = set the fonts and locations
        Me.Left = Screen.GetWorkingArea(Me).Left + (Screen.GetWorkingArea(Me).Width - Me.Width) / 2
        Me.Top = Screen.GetWorkingArea(Me).Top + (Screen.GetWorkingArea(Me).Height - Me.Height) / 2

        Dim newFont As Font = New Font(listEmailAccountsFont.FontFamily, CInt(listEmailAccountsFont.SizeInPoints * newFontSize), listEmailAccountsFont.Style)
        listEmailAccounts.Font = newFont
        newFont = New Font(bigNumberFont.FontFamily, CInt(bigNumberFont.SizeInPoints * newFontSize), bigNumberFont.Style)
        btnRed.Font = newFont
        btnGreen.Font = newFont
        btnYellow.Font = newFont
        btnBlue.Font = newFont

        BuildList()
        Me.Focus()
        MceRemote.Initialize(Me.Handle, 0)
    End Sub

    Private Sub listEmailAccounts_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles listEmailAccounts.DoubleClick
        btnGreen.PerformClick()
    End Sub

    Private Sub Mail_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown, listEmailAccounts.KeyDown, btnRed.KeyDown, btnGreen.KeyDown, btnYellow.KeyDown, btnBlue.KeyDown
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

        ' No defined action, handle it locally
        If e.KeyCode = Keys.Enter Then
            If closingMailReader Then
                Me.Close()
                Application.Exit()
                End
            Else
                btnGreen.PerformClick()
            End If
            e.SuppressKeyPress = True
        Else
            ShowStatus("", False)
            closingMailReader = False
        End If

        If e.KeyCode = Keys.F1 Then
            ShowHelp("mainHelp")
            MceRemote.Initialize(Me.Handle, 0)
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
        If closingMailReader Then
            ShowStatus("", False)
            closingMailReader = False
        End If

        Select Case actionToTake
            Case "Help"
                ShowHelp("mainHelp")
                MceRemote.Initialize(Me.Handle, 0)

            Case "PageUp"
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

    Private Sub btnRed_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.Click
        If closingMailReader Then
            Me.Close()
            Application.Exit()
            End
        Else
            closingMailReader = True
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
        Dim validAuthentication As Boolean = False

        ' Authenticate if required
        If accounts(listEmailAccounts.SelectedIndex).EncryptionPassword = "" Then
            validAuthentication = True
        ElseIf GetAuthentication(accounts(listEmailAccounts.SelectedIndex).Title) <> "" Then
            validAuthentication = True
        End If

        If Not validAuthentication Then
            Dim getPassword As New FormEntry
            getPassword.FormElementName = "authenticate"
            getPassword.FormValue = ""
            getPassword.ShowDialog()
            Select Case getPassword.FormValue
                Case "+++Cancelled+++" ' customer cancelled - return to list screen
                    ShowStatus(RegionaliseText("main2", "Account entry cancelled"), False)
                    MceRemote.Initialize(Me.Handle, 0)
                    Exit Sub

                Case "+++Back+++" ' go back to previous screen
                    MceRemote.Initialize(Me.Handle, 0)
                    Exit Sub

                Case Else
                    If getPassword.FormValue <> accounts(listEmailAccounts.SelectedIndex).EncryptionPassword Then
                        ShowStatus(RegionaliseText("main11", "Invalid password"), False)
                        MceRemote.Initialize(Me.Handle, 0)
                        Exit Sub
                    Else
                        AddNewAuthentication(accounts(listEmailAccounts.SelectedIndex).Title, accounts(listEmailAccounts.SelectedIndex).EncryptionPassword)
                        MceRemote.Initialize(Me.Handle, 0)
                    End If
            End Select
        End If

        With My.Forms.ShowStatistics
            .Title = accounts(listEmailAccounts.SelectedIndex).Title
            .Address = accounts(listEmailAccounts.SelectedIndex).Address
            .Id = accounts(listEmailAccounts.SelectedIndex).Id
            .Password = accounts(listEmailAccounts.SelectedIndex).Password
            .Port = accounts(listEmailAccounts.SelectedIndex).Port
            .UseSSL = accounts(listEmailAccounts.SelectedIndex).UseSSL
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
        Dim title As String = ""
        Dim address As String = ""
        Dim id As String = ""
        Dim password As String = ""
        Dim encryptionPassword As String = ""
        Dim useSSL As Boolean = False
        Dim port As Integer = 0

        If Not GetAccountDetails(title, address, id, password, useSSL, port, encryptionPassword, True) Then Exit Sub

        tfbSettings.Undefault("pop3")
        Dim accountNode As Xml.XmlNode = tfbSettings.UserDocument.CreateElement("account")
        tfbSettings.UserDocument.DocumentElement.SelectSingleNode("pop3").AppendChild(accountNode)
        With accountNode
            Dim subNode As Xml.XmlNode = tfbSettings.UserDocument.CreateElement("title")
            subNode.InnerText = title
            .AppendChild(subNode)
            subNode = tfbSettings.UserDocument.CreateElement("address")
            subNode.InnerText = address
            .AppendChild(subNode)
            subNode = tfbSettings.UserDocument.CreateElement("id")
            subNode.InnerText = id
            .AppendChild(subNode)
            subNode = tfbSettings.UserDocument.CreateElement("password")
            Dim encryptionKey As String = ""
            If encryptionPassword = "" Then
                encryptionKey = "jW0vQsPKK7na*l"
            Else
                encryptionKey = encryptionPassword
            End If
            Dim encryptedPassword As String = ""
            If Encrypt(password, encryptedPassword, encryptionKey) = False Then
                Throw New Exception("Unable to encrypt password, problem is: " & encryptedPassword)
            End If
            subNode.InnerText = encryptedPassword
            .AppendChild(subNode)
            subNode = tfbSettings.UserDocument.CreateElement("encryptionPassword")
            If encryptionPassword = "" Then
                subNode.InnerText = ""
            Else
                encryptedPassword = ""
                If Encrypt(encryptionPassword, encryptedPassword, "jW0vQsPKK7na*l") = False Then
                    Throw New Exception("Unable to encrypt encryption password, problem is: " & encryptedPassword)
                End If
                subNode.InnerText = encryptedPassword

                AddNewAuthentication(title, encryptionPassword)
            End If
            .AppendChild(subNode)
            subNode = tfbSettings.UserDocument.CreateElement("port")
            subNode.InnerText = port.ToString
            .AppendChild(subNode)
            If useSSL Then
                subNode = tfbSettings.UserDocument.CreateElement("useSSL")
                .AppendChild(subNode)
            End If
        End With
        tfbSettings.SaveUserSettings()

        BuildList()
        ShowStatus(RegionaliseText("main10", "Account added"), False)
        MceRemote.Initialize(Me.Handle, 0)
    End Sub

    Public Function GetAccountDetails(ByRef AccountTitle As String, _
                                      ByRef AccountAddress As String, _
                                      ByRef AccountId As String, _
                                      ByRef AccountPassword As String, _
                                      ByRef AccountUseSSL As Boolean, _
                                      ByRef AccountPort As Integer, _
                                      ByRef AccountEncryptionPassword As String, _
                                      ByVal AddingAccount As Boolean) As Boolean
        Dim userEntry As FormEntry
        Dim keptPassword As String
        Dim originalAccountName As String = AccountTitle

RedoTitle:
        userEntry = New FormEntry
        userEntry.ErrorMessage = ""
        Do Until userEntry Is Nothing
            userEntry.FormElementName = "title"
            userEntry.FormValue = AccountTitle
            userEntry.ShowDialog()
            userEntry.FormValue = userEntry.FormValue.Trim
            Select Case userEntry.FormValue
                Case "+++Cancelled+++" ' customer cancelled - return to original screen
                    ShowStatus(RegionaliseText("main2", "Account update cancelled"), False)
                    MceRemote.Initialize(Me.Handle, 0)
                    Return False

                Case "+++Back+++" ' go back to previous screen
                    MceRemote.Initialize(Me.Handle, 0)
                    Return False

                Case ""
                    userEntry = New FormEntry
                    userEntry.ErrorMessage = RegionaliseText("main3", "Account title is mandatory")

                Case Else
                    Dim duplicateTitleFound As Boolean = False
                    For countAccounts As Integer = 0 To numberOfAccounts - 1
                        If accounts(countAccounts).Title = userEntry.FormValue Then
                            If userEntry.FormValue <> originalAccountName Then
                                duplicateTitleFound = True
                                Exit For
                            End If
                        End If
                    Next
                    If duplicateTitleFound Then
                        userEntry = New FormEntry
                        userEntry.ErrorMessage = RegionaliseText("main15", "Account title cannot duplicate an existing one")
                    Else
                        AccountTitle = userEntry.FormValue
                        userEntry = Nothing
                    End If
            End Select
        Loop

RedoAddress:
        userEntry = New FormEntry
        userEntry.ErrorMessage = ""
        Do Until userEntry Is Nothing
            userEntry.FormElementName = "address"
            userEntry.FormValue = AccountAddress
            userEntry.ShowDialog()
            userEntry.FormValue = userEntry.FormValue.Trim
            Select Case userEntry.FormValue
                Case "+++Cancelled+++" ' customer cancelled - return to original screen
                    ShowStatus(RegionaliseText("main2", "Account update cancelled"), False)
                    MceRemote.Initialize(Me.Handle, 0)
                    Return False

                Case "+++Back+++" ' go back to previous screen
                    GoTo RedoTitle

                Case ""
                    userEntry = New FormEntry
                    userEntry.ErrorMessage = RegionaliseText("main4", "Account address is mandatory")

                Case Else
                    AccountAddress = userEntry.FormValue
                    userEntry = Nothing
            End Select
        Loop

RedoId:
        userEntry = New FormEntry
        userEntry.ErrorMessage = ""
        Do Until userEntry Is Nothing
            userEntry.FormElementName = "id"
            userEntry.FormValue = AccountId
            userEntry.ShowDialog()
            userEntry.FormValue = userEntry.FormValue.Trim
            Select Case userEntry.FormValue
                Case "+++Cancelled+++" ' customer cancelled - return to original screen
                    ShowStatus(RegionaliseText("main2", "Account update cancelled"), False)
                    MceRemote.Initialize(Me.Handle, 0)
                    Return False

                Case "+++Back+++" ' go back to previous screen
                    GoTo RedoAddress

                Case ""
                    userEntry = New FormEntry
                    userEntry.ErrorMessage = RegionaliseText("main6", "Account id is mandatory")

                Case Else
                    AccountId = userEntry.FormValue
                    userEntry = Nothing
            End Select
        Loop

RedoPassword:
        keptPassword = ""
        If Not AddingAccount Then
            If AccountEncryptionPassword = "" Then
                keptPassword = AccountPassword
                AccountPassword = RegionaliseText("main16", "Keep existing password")
            End If
        End If
        userEntry = New FormEntry
        userEntry.ErrorMessage = ""
        Do Until userEntry Is Nothing
            userEntry.FormElementName = "password"
            userEntry.FormValue = AccountPassword
            userEntry.ShowDialog()
            userEntry.FormValue = userEntry.FormValue.Trim
            Select Case userEntry.FormValue
                Case "+++Cancelled+++" ' customer cancelled - return to original screen
                    ShowStatus(RegionaliseText("main2", "Account update cancelled"), False)
                    MceRemote.Initialize(Me.Handle, 0)
                    Return False

                Case "+++Back+++" ' go back to previous screen
                    If AccountPassword = RegionaliseText("main16", "Keep existing password") Then AccountPassword = keptPassword
                    GoTo RedoId

                Case Else
                    AccountPassword = userEntry.FormValue
                    userEntry = Nothing
            End Select
        Loop
        If AccountPassword = RegionaliseText("main16", "Keep existing password") Then
            AccountPassword = keptPassword
        End If

RedoSSL:
        userEntry = New FormEntry
        userEntry.ErrorMessage = ""
        Do Until userEntry Is Nothing
            userEntry.FormElementName = "useSSL"
            If AccountUseSSL Then
                userEntry.FormValue = "Y"
            Else
                userEntry.FormValue = "N"
            End If
            userEntry.ShowDialog()
            userEntry.FormValue = userEntry.FormValue.Trim.ToUpper

            Select Case userEntry.FormValue
                Case "+++CANCELLED+++" ' customer cancelled - return to original screen
                    ShowStatus(RegionaliseText("main2", "Account update cancelled"), False)
                    MceRemote.Initialize(Me.Handle, 0)
                    Return False

                Case "+++BACK+++" ' go back to previous screen
                    GoTo RedoPassword

                Case "N"
                    AccountUseSSL = False
                    userEntry = Nothing

                Case "Y"
                    AccountUseSSL = True
                    userEntry = Nothing

                Case Else
                    userEntry = New FormEntry
                    userEntry.ErrorMessage = RegionaliseText("main7", "Response must be Y or N")
            End Select
        Loop

RedoPort:
        userEntry = New FormEntry
        userEntry.ErrorMessage = ""
        Do Until userEntry Is Nothing
            If AccountUseSSL AndAlso AccountPort = 0 Then
                AccountPort = 995
            ElseIf Not AccountUseSSL AndAlso AccountPort = 0 Then
                AccountPort = 110
            End If
            userEntry.FormElementName = "port"
            userEntry.FormValue = AccountPort.ToString
            userEntry.ShowDialog()
            userEntry.FormValue = userEntry.FormValue.Trim
            Select Case userEntry.FormValue
                Case "+++Cancelled+++" ' customer cancelled - return to original screen
                    ShowStatus(RegionaliseText("main2", "Account update cancelled"), False)
                    MceRemote.Initialize(Me.Handle, 0)
                    Return False

                Case "+++Back+++" ' go back to previous screen
                    GoTo RedoSSL

                Case ""
                    userEntry = New FormEntry
                    userEntry.ErrorMessage = RegionaliseText("main8", "Port number is mandatory")

                Case Else
                    If IsNumeric(userEntry.FormValue) AndAlso CDbl(userEntry.FormValue) > 1 AndAlso CDbl(userEntry.FormValue) <= 65535 _
                    AndAlso CDbl(userEntry.FormValue) = Int(CDbl(userEntry.FormValue)) Then
                        AccountPort = CInt(userEntry.FormValue)
                        userEntry = Nothing
                    Else
                        userEntry = New FormEntry
                        userEntry.ErrorMessage = RegionaliseText("main9", "Invalid port number")
                    End If
            End Select
        Loop

        userEntry = New FormEntry
        userEntry.ErrorMessage = ""
        Do Until userEntry Is Nothing
            userEntry.FormElementName = "protectionPassword"
            userEntry.FormValue = AccountEncryptionPassword
            userEntry.ShowDialog()

            userEntry.FormValue = userEntry.FormValue.Trim
            Select Case userEntry.FormValue
                Case "+++Cancelled+++" ' customer cancelled - return to original screen
                    ShowStatus(RegionaliseText("main2", "Account update cancelled"), False)
                    MceRemote.Initialize(Me.Handle, 0)
                    Return False

                Case "+++Back+++" ' go back to previous screen
                    GoTo RedoPort

                Case Else
                    AccountEncryptionPassword = userEntry.FormValue
                    userEntry = Nothing
            End Select
        Loop

        ' Now return values to calling sub.  Everything is in the ByRef parameters
        Return True
    End Function

    Private Sub btnYellow_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYellow.GotFocus
        btnYellow.ForeColor = Color.Black
        btnYellow.BackColor = Color.White
    End Sub

    Private Sub btnYellow_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYellow.LostFocus
        btnYellow.ForeColor = Color.Black
        btnYellow.BackColor = Color.Yellow
    End Sub

    Private Sub btnBlue_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBlue.Click
Restart:
        Dim title As String
        Dim address As String
        Dim id As String
        Dim password As String
        Dim encryptionPassword As String
        Dim useSSL As Boolean
        Dim port As Integer
        Dim existingAccountNode As Xml.XmlNode
        Dim existingAuthentication As String
        Dim originalAccountName As String

        Dim updateAccount As Boolean = True
        Dim userEntry As FormEntry
        userEntry = New FormEntry
        userEntry.ErrorMessage = ""
        Do Until userEntry Is Nothing
            userEntry.FormElementName = "changeAccount"
            userEntry.FormValue = "Y"
            userEntry.ShowDialog()
            userEntry.FormValue = userEntry.FormValue.Trim.ToUpper

            Select Case userEntry.FormValue
                Case "+++CANCELLED+++" ' customer cancelled - return to original screen
                    ShowStatus(RegionaliseText("main2", "Account update cancelled"), False)
                    MceRemote.Initialize(Me.Handle, 0)
                    Exit Sub

                Case "+++BACK+++" ' go back to previous screen
                    ShowStatus(RegionaliseText("main2", "Account update cancelled"), False)
                    MceRemote.Initialize(Me.Handle, 0)
                    Exit Sub

                Case "N"
                    updateAccount = False
                    userEntry = Nothing

                Case "Y"
                    userEntry = Nothing

                Case Else
                    userEntry = New FormEntry
                    userEntry.ErrorMessage = RegionaliseText("main7", "Response must be Y or N")
            End Select
        Loop

        existingAccountNode = tfbSettings.UserDocument.DocumentElement.SelectSingleNode("pop3").SelectNodes("account").Item(listEmailAccounts.SelectedIndex)
        With existingAccountNode
            title = .SelectSingleNode("title").InnerText
            address = .SelectSingleNode("address").InnerText
            id = .SelectSingleNode("id").InnerText
            password = .SelectSingleNode("password").InnerText
            encryptionPassword = .SelectSingleNode("encryptionPassword").InnerText
            useSSL = Not (.SelectSingleNode("useSSL") Is Nothing)
            port = CInt(.SelectSingleNode("port").InnerText)
        End With
        originalAccountName = title

        If encryptionPassword <> "" Then    ' previous account is strongly encrypted
            existingAuthentication = GetAuthentication(title)
            If existingAuthentication = "" Then
                ' need to authenticate first
                userEntry = New FormEntry
                userEntry.FormElementName = "authenticate"
                userEntry.FormValue = ""
                userEntry.ShowDialog()
                Select Case userEntry.FormValue
                    Case "+++Cancelled+++" ' customer cancelled - return to original screen
                        ShowStatus(RegionaliseText("main2", "Account entry cancelled"), False)
                        MceRemote.Initialize(Me.Handle, 0)
                        Exit Sub

                    Case "+++Back+++" ' go back to previous screen
                        GoTo Restart

                    Case Else
                        If Not Decrypt(encryptionPassword, existingAuthentication, "jW0vQsPKK7na*l") Then
                            Throw New Exception("Unable to decrypt encryption password, problem is: " & existingAuthentication)
                        End If
                        If userEntry.FormValue <> existingAuthentication Then
                            ShowStatus(RegionaliseText("main11", "Invalid password"), False)
                            MceRemote.Initialize(Me.Handle, 0)
                            Exit Sub
                        Else
                            AddNewAuthentication(title, existingAuthentication)
                        End If
                End Select
            End If
            encryptionPassword = existingAuthentication
            ' Set up password as a string that was used originally to encrypt it
            Dim actualPassword As String = ""
            If Not Decrypt(password, actualPassword, encryptionPassword) Then
                Throw New Exception("Unable to decrypt password, problem is: " & actualPassword)
            End If
            password = actualPassword

        Else    ' previous account is weakly encrypted
            Dim actualPassword As String = ""
            If Not Decrypt(password, actualPassword, "jW0vQsPKK7na*l") Then
                Throw New Exception("Unable to decrypt password, problem is: " & actualPassword)
            End If
            password = actualPassword

        End If

        If updateAccount Then
            If Not GetAccountDetails(title, address, id, password, useSSL, port, encryptionPassword, False) Then
                Exit Sub
            End If

            ' Now update the stored settings
            With existingAccountNode
                Dim subNode As Xml.XmlNode
                subNode = .SelectSingleNode("title")
                subNode.InnerText = title

                subNode = .SelectSingleNode("address")
                subNode.InnerText = address

                subNode = .SelectSingleNode("id")
                subNode.InnerText = id

                subNode = .SelectSingleNode("password")
                Dim encryptionKey As String = ""
                If encryptionPassword = "" Then
                    encryptionKey = "jW0vQsPKK7na*l"
                Else
                    encryptionKey = encryptionPassword
                End If
                Dim encryptedPassword As String = ""
                If Encrypt(password, encryptedPassword, encryptionKey) = False Then
                    Throw New Exception("Unable to encrypt password, problem is: " & encryptedPassword)
                End If
                subNode.InnerText = encryptedPassword

                subNode = .SelectSingleNode("encryptionPassword")
                If encryptionPassword = "" Then
                    subNode.InnerText = ""

                    RemoveAuthentication(originalAccountName)

                Else
                    encryptedPassword = ""
                    If Encrypt(encryptionPassword, encryptedPassword, "jW0vQsPKK7na*l") = False Then
                        Throw New Exception("Unable to encrypt encryption password, problem is: " & encryptedPassword)
                    End If
                    subNode.InnerText = encryptedPassword

                    UpdateAuthentication(originalAccountName, title, encryptionPassword)
                End If

                subNode = .SelectSingleNode("port")
                subNode.InnerText = port.ToString

                If useSSL AndAlso .SelectSingleNode("useSSL") Is Nothing Then
                    subNode = tfbSettings.UserDocument.CreateElement("useSSL")
                    .AppendChild(subNode)
                ElseIf (useSSL AndAlso .SelectSingleNode("useSSL") IsNot Nothing) _
                OrElse (Not useSSL AndAlso .SelectSingleNode("useSSL") Is Nothing) Then
                    ' Do nothing - already correct
                ElseIf Not useSSL AndAlso .SelectSingleNode("useSSL") IsNot Nothing Then
                    subNode = .SelectSingleNode("useSSL")
                    .RemoveChild(subNode)
                End If
            End With
        Else
            tfbSettings.UserDocument.DocumentElement.SelectSingleNode("pop3").RemoveChild(existingAccountNode)
            RemoveAuthentication(originalAccountName)
        End If
        tfbSettings.SaveUserSettings()
        BuildList()

        If updateAccount Then
            ShowStatus(RegionaliseText("main12", "Account updated"), False)
        Else
            ShowStatus(RegionaliseText("main14", "Account deleted"), False)
        End If
        MceRemote.Initialize(Me.Handle, 0)
    End Sub

    Private Sub btnBlue_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBlue.GotFocus
        btnBlue.ForeColor = Color.Blue
        btnBlue.BackColor = Color.White
    End Sub

    Private Sub btnBlue_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBlue.LostFocus
        btnBlue.ForeColor = Color.White
        btnBlue.BackColor = Color.Blue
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
        Dim oldFont As Font = labStatus.Font
        labStatus.Font = newFont
        ' The replaced font is freed, but for the designer's one that each message scales from
        If oldFont IsNot initialStatusLabelFont Then oldFont.Dispose()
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

    Public Sub BuildList()
        Dim tfAccountNode As Xml.XmlNode
        listEmailAccounts.Items.Clear()
        Dim countAccounts As Integer = 0
        tfbSettings.Undefault("pop3")
        Dim pop3Node As Xml.XmlNode = tfbSettings.UserDocument.DocumentElement.SelectSingleNode("pop3")
        For Each tfAccountNode In pop3Node.SelectNodes("account")
            listEmailAccounts.Items.Add(tfAccountNode.SelectSingleNode("title").InnerText)
            ReDim Preserve accounts(countAccounts)
            accounts(countAccounts).Title = tfAccountNode.SelectSingleNode("title").InnerText
            accounts(countAccounts).Address = tfAccountNode.SelectSingleNode("address").InnerText
            accounts(countAccounts).Id = tfAccountNode.SelectSingleNode("id").InnerText
            accounts(countAccounts).Port = CInt(tfAccountNode.SelectSingleNode("port").InnerText)
            accounts(countAccounts).UseSSL = Not (tfAccountNode.SelectSingleNode("useSSL") Is Nothing)

            Dim accountEncryptionPassword As String = tfAccountNode.SelectSingleNode("encryptionPassword").InnerText
            If accountEncryptionPassword = "" Then
                If Not Decrypt(tfAccountNode.SelectSingleNode("password").InnerText, accounts(countAccounts).Password, "jW0vQsPKK7na*l") Then
                    Throw New Exception("Problem decrypting the POP3 password.  Problem is: " & accounts(countAccounts).Password)
                End If
            Else
                If Not Decrypt(accountEncryptionPassword, accounts(countAccounts).EncryptionPassword, "jW0vQsPKK7na*l") Then
                    Throw New Exception("Problem decrypting the encryption password.  Problem is: " & accounts(countAccounts).EncryptionPassword)
                End If
                If Not Decrypt(tfAccountNode.SelectSingleNode("password").InnerText, accounts(countAccounts).Password, accounts(countAccounts).EncryptionPassword) Then
                    Throw New Exception("Problem decrypting the POP3 password.  Problem is: " & accounts(countAccounts).Password)
                End If
            End If

            countAccounts += 1
        Next
        numberOfAccounts = countAccounts

        If countAccounts = 0 Then
            listEmailAccounts.Items.Add(RegionaliseText("main17", "No accounts defined yet"))
            btnGreen.Visible = False
            btnBlue.Visible = False
        Else
            btnGreen.Visible = True
            btnBlue.Visible = True
        End If
        listEmailAccounts.SelectedIndex = 0
    End Sub

    Public Sub AddNewAuthentication(ByVal AccountTitle As String, ByVal EncryptionPassword As String)
        ReDim Preserve authenticatedAccounts(numberOfAuthenticatedTitles)
        authenticatedAccounts(numberOfAuthenticatedTitles).Title = AccountTitle
        authenticatedAccounts(numberOfAuthenticatedTitles).EncryptionPassword = EncryptionPassword
        numberOfAuthenticatedTitles += 1
    End Sub

    Public Sub UpdateAuthentication(ByVal OriginalAccountTitle As String, _
                         ByVal AccountTitle As String, _
                         ByVal EncryptionPassword As String)
        RemoveAuthentication(OriginalAccountTitle)
        AddNewAuthentication(AccountTitle, EncryptionPassword)
    End Sub

    Public Sub RemoveAuthentication(ByVal AccountTitle As String)
        For countAuthList As Integer = 0 To numberOfAuthenticatedTitles - 1
            If authenticatedAccounts(countAuthList).Title = AccountTitle Then
                authenticatedAccounts(countAuthList).Title = ""
            End If
        Next
    End Sub

    Public Function GetAuthentication(ByVal AccountTitle As String) As String
        For countAuthList As Integer = 0 To numberOfAuthenticatedTitles - 1
            If authenticatedAccounts(countAuthList).Title = AccountTitle Then
                Return authenticatedAccounts(countAuthList).EncryptionPassword
            End If
        Next
        Return ""
    End Function

    Private Sub HandleThreadException(ByVal Sender As Object, _
                                        ByVal e As System.Threading.ThreadExceptionEventArgs)
        ErrorHandler(e.Exception)
    End Sub

    Private Sub HandleUnhandledException(ByVal Sender As Object, _
                                               ByVal SuppliedException As System.UnhandledExceptionEventArgs)
        ErrorHandler(CType(SuppliedException.ExceptionObject, Exception))
    End Sub

    Private Sub ErrorHandler(ByVal e As Exception)
        Dim UIMessage As String = e.Message

        Try
            Dim logFile As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\TFMRError.log"
            Dim logStream As New IO.FileStream(logFile, IO.FileMode.Append)
            Dim logWriter As New IO.StreamWriter(logStream, System.Text.Encoding.ASCII)
            logWriter.WriteLine("=========================================================================================")
            logWriter.WriteLine("Please send this file to support@mailreader.example")
            logWriter.WriteLine("Thank you for your assistance and our apology")
            logWriter.WriteLine("for the inconvenience.")
            logWriter.WriteLine("")
            logWriter.WriteLine("Error encountered at " & Format(Now(), "d MMMM yyyy HH:mm"))
            logWriter.WriteLine("")
            logWriter.WriteLine("Ten Foot Mail Reader version: " & versionNumber & minorVersionNumber)
            logWriter.WriteLine("")
            logWriter.WriteLine("Error was:")

            logWriter.WriteLine("  " & UIMessage)
            logWriter.WriteLine("")
            logWriter.WriteLine("Error was in object: " & e.Source)
            logWriter.WriteLine("")
            logWriter.WriteLine("Stack trace follows:")
            logWriter.WriteLine(e.StackTrace)
            logWriter.WriteLine("")
            logWriter.WriteLine("")
            logWriter.Close()
            MessageBox.Show("We are sorry, but an unexpected problem has occurred in the Ten Foot Mail Reader." & ControlChars.CrLf _
                                  & ControlChars.CrLf _
                                  & "Details of the problem have been written to file:" & ControlChars.CrLf & logFile & "." & ControlChars.CrLf _
                                  & ControlChars.CrLf _
                                  & "It would help us understand and correct the problem if you could send a copy of" & ControlChars.CrLf _
                                  & "this file to us at Email address support@mailreader.example" & ControlChars.CrLf _
                                  & ControlChars.CrLf _
                                  & "The program will close when you click 'OK'.", _
                                  "Unexpected Problem", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch loggingError As Exception
            MessageBox.Show("We are sorry, but an unexpected problem has occurred in the Ten Foot Mail Reader." & ControlChars.CrLf _
                            & ControlChars.CrLf _
                            & "Unfortunately we have also been unable to log the error." & ControlChars.CrLf _
                            & ControlChars.CrLf _
                            & "It would help us understand and correct the problem if you could Email us at support@mailreader.example with this detail:" & ControlChars.CrLf _
                            & ControlChars.CrLf _
                            & "Original error:" & ControlChars.CrLf & UIMessage _
                            & ControlChars.CrLf _
                            & "Logging error:" & ControlChars.CrLf & loggingError.Message _
                            & ControlChars.CrLf _
                            & ControlChars.CrLf _
                            & "The program will close when you click 'OK'.", _
                            "Unexpected Problem", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Application.Exit()
            End
        End Try
    End Sub

End Class
