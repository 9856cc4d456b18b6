' A dialog that connects to a POP3 mailbox using the account values set through its properties,
' then shows the message count and total size. It can also download every message into the shared
' mailMessage array and then open ShowTitles. Load sizes and centres the form, and the first
' Activated does the connection and statistics, so the properties must be set before the form is
' shown. Keys and remote-control buttons are mapped onto the same red, green and FinishUp actions.
' FinishUp either tells a running download to stop or disconnects and closes.
Option Strict On
Option Explicit On

Imports System
Imports System.Windows.Forms
Imports System.Drawing
Imports TenFootClasses.TFComponents

Public Class ShowStatistics
    ''' <summary>
    ''' Activated fires every time the form regains focus, for example after the help window closes.
    ''' This flag keeps the POP3 connection and statistics to a single run.
    ''' </summary>
    Private firstActivation As Boolean = True
    ''' <summary>
    ''' Set while btnGreen_Click is looping, so that FinishUp only raises stopGettingEmails instead
    ''' of closing the form in the middle of the loop.
    ''' </summary>
    Private gettingEmails As Boolean = False
    Private stopGettingEmails As Boolean = False

    Private mTitle As String = ""
    Private mAddress As String = ""
    Private mId As String = ""
    Private mPassword As String = ""
    Private mPort As Integer = 0
    Private mUseSSL As Boolean = False

    Public Property Title() As String
        Get
            Return mTitle
        End Get
        Set(ByVal value As String)
            mTitle = value
        End Set
    End Property

    Public Property Address() As String
        Get
            Return mAddress
        End Get
        Set(ByVal value As String)
            mAddress = value
        End Set
    End Property

    Public Property Id() As String
        Get
            Return mId
        End Get
        Set(ByVal value As String)
            mId = value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return mPassword
        End Get
        Set(ByVal value As String)
            mPassword = value
        End Set
    End Property

    Public Property Port() As Integer
        Get
            Return mPort
        End Get
        Set(ByVal value As Integer)
            mPort = value
        End Set
    End Property

    Public Property UseSSL() As Boolean
        Get
            Return mUseSSL
        End Get
        Set(ByVal value As Boolean)
            mUseSSL = value
        End Set
    End Property

    ''' <summary>
    ''' Fonts and the label's maximum size are captured before Scale runs, so that they can be
    ''' rebuilt from their designed values.
    ''' </summary>
    Private Sub ShowStatistics_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim DefaultDialogFont As Font = labStatistics.Font
        Dim ButtonFont As Font = btnRed.Font
        Dim DesignedMaximumSize As Size = labStatistics.MaximumSize

        RegionaliseButton(btnRed, "showStatisticsRed")
        RegionaliseButton(btnGreen, "showStatisticsGreen")

        Dim CurrentScreenSize As System.Drawing.Rectangle = Screen.GetWorkingArea(Me)
        Dim ScaleFactor As Double
        ' Scales by whichever of the two ratios to 640x480 is smaller, so the form fits the
        ' screen. For a 1920x1080 working area, 3 > 2.25, so both axes scale by 2.25. For
        ' 1280x1024, 2 is not greater than 2.133, so both axes scale by 2.
        If CType(CurrentScreenSize.Width / 640, Single) > CType(Screen.GetWorkingArea(Me).Height / 480, Single) Then
            Dim ResizeToHeight As New System.Drawing.SizeF(CType(Screen.GetWorkingArea(Me).Height / 480, Single), CType(Screen.GetWorkingArea(Me).Height / 480, Single))
            Me.Scale(ResizeToHeight)
            ScaleFactor = Me.Height / 480
        Else
            Dim ResizeToWidth As New System.Drawing.SizeF(CType(Screen.GetWorkingArea(Me).Width / 640, Single), CType(Screen.GetWorkingArea(Me).Width / 640, Single))
            Me.Scale(ResizeToWidth)
            ' ScaleFactor comes from the scaled size, not the ratio itself, and is reused for the
            ' label limit and the fonts below.
            ScaleFactor = Me.Width / 620
        End If
        ' Windows' Scale grows the label's maximum size with the form; Mono's leaves it as designed
        labStatistics.MaximumSize = New Size(CInt(DesignedMaximumSize.Width * ScaleFactor), CInt(DesignedMaximumSize.Height * ScaleFactor))
        ' Centres the scaled form within the working area.
        Me.Left = CType(Screen.GetWorkingArea(Me).Left + (Screen.GetWorkingArea(Me).Width - Me.Width) / 2, Integer)
        Me.Top = CType(Screen.GetWorkingArea(Me).Top + (Screen.GetWorkingArea(Me).Height - Me.Height) / 2, Integer)
        ' The setting is a percentage: the default 100 gives full opacity, and 50 would give 0.5.
        Me.Opacity = tfbSettings.GetIntegerSetting("showStatisticsOpacity", 100) / 100

        ' CInt rounds the scaled size to whole points; a 9 pt font with a factor of 2.25 becomes
        ' 20 pt.
        Dim NewDialogFont As Font = New System.Drawing.Font(DefaultDialogFont.FontFamily, CInt(DefaultDialogFont.SizeInPoints * ScaleFactor), DefaultDialogFont.Style)
        labStatistics.Font = NewDialogFont

        Dim NewButtonFont As Font = New System.Drawing.Font(ButtonFont.FontFamily, CInt(ButtonFont.SizeInPoints * ScaleFactor), ButtonFont.Style)
        btnRed.Font = NewButtonFont
        btnGreen.Font = NewButtonFont

        ' Stays hidden until Activated finds at least one message to fetch.
        btnGreen.Visible = False

        Me.Focus()
        MceRemote.Initialize(Me.Handle, 0)
    End Sub

    Private Sub ShowStatistics_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If firstActivation Then
            labStatistics.Text = mTitle & vbCrLf & vbCrLf & RegionaliseText("showStatistics1", "Getting Email information")
            ' Lets the "Getting Email information" text paint before Connect blocks the UI thread.
            Application.DoEvents()

            pop3Client = New Pop3.Pop3MimeClient(mAddress, mPort, UseSSL, Id, Password)
            pop3Client.ReadTimeout = tfbSettings.GetIntegerSetting("pop3Timeout", 60000)
            pop3Client.IsAutoReconnect = True

            Try
                pop3Client.Connect()
            Catch er As System.Exception
                labStatistics.Text = mTitle & vbCrLf & vbCrLf & RegionaliseText("showStatistics2", "Problem connecting") + ":" & vbCrLf & er.Message
                ' Leaving here skips the line that clears firstActivation, so the next activation
                ' tries to connect again.
                Exit Sub
            End Try

            Try
                pop3Client.GetMailboxStats(numberOfMailsInMailbox, mailboxSize)
            Catch er As System.Exception
                labStatistics.Text = mTitle & vbCrLf & vbCrLf & RegionaliseText("showStatistics3", "Problem retrieving statistics") + ":" & vbCrLf & er.Message
                Exit Sub
            End Try

            labStatistics.Text = mTitle & vbCrLf & vbCrLf & RegionaliseText("showStatistics4", "Number of Emails") + ": " & numberOfMailsInMailbox.ToString("#,##0") & vbCrLf & RegionaliseText("showStatistics5", "Total size") + ": " & mailboxSize.ToString("#,##0")
            If numberOfMailsInMailbox <> 0 Then
                btnGreen.Visible = True
                btnGreen.Focus()
            End If
        End If
        firstActivation = False
    End Sub

    Private Sub ShowStatistics_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown, btnGreen.KeyDown, btnRed.KeyDown
        ' Modifier keys pressed on their own are ignored; only the key they accompany is looked
        ' up.
        If e.KeyCode = Keys.ShiftKey Then Exit Sub
        If e.KeyCode = Keys.Menu Then Exit Sub
        If e.KeyCode = Keys.ControlKey Then Exit Sub

        Dim KeyText As String = e.KeyCode.ToString
        ' Renames a few key names so they match the names used in the actionToTake settings;
        ' Shift+8 and Shift+3 become Star and Hash.
        If KeyText = "Back" Then
            KeyText = "Backspace"
        ElseIf KeyText = "D8" AndAlso e.Shift Then
            KeyText = "Star"
        ElseIf KeyText = "D3" AndAlso e.Shift Then
            KeyText = "Hash"
        End If
        Dim LookupSetting As String = tfbSettings.LookupValue("actionToTake", KeyText)

        If LookupSetting <> "" Then
            ' An action such as "Send{TAB}" sends the text after "Send" as keystrokes. A bare
            ' "Send" goes to MceRemote_ButtonPressed, which has no case for it.
            If LookupSetting.StartsWith("Send") AndAlso LookupSetting.Length > 4 Then
                My.Computer.Keyboard.SendKeys(LookupSetting.Substring(4))
            Else
                MceRemote_ButtonPressed(LookupSetting)
            End If
            e.SuppressKeyPress = True
        ElseIf e.KeyCode = Keys.Enter Then
            btnGreen.PerformClick()
        ElseIf e.KeyCode = Keys.F1 Then
            ' Initialize is called again after help closes, as it is in Load.
            ShowHelp("showStatisticsHelp")
            MceRemote.Initialize(Me.Handle, 0)
            e.SuppressKeyPress = True
        ElseIf e.KeyCode = Keys.Escape Then
            FinishUp()
        ElseIf (e.Shift) Then
            Select Case e.KeyCode
                Case Keys.F2
                    btnRed.PerformClick()
                    e.SuppressKeyPress = True
                Case Keys.F3
                    btnGreen.PerformClick()
                    e.SuppressKeyPress = True
            End Select
        End If
    End Sub

    Protected Overrides Sub WndProc(ByRef msg As System.Windows.Forms.Message)
        ' The remote handler sees each message first; the base window procedure runs only when the
        ' handler returns False.
        If Not MceRemote.WndProcHandler(msg.Msg, msg.LParam, tfbSettings, "") Then
            MyBase.WndProc(msg)
        End If
    End Sub

    Private Sub MceRemote_ButtonPressed(ByVal actionToTake As String) Handles MceRemote.ButtonPressed
        Select Case actionToTake
            ' Help re-runs Initialize after showing help, just as F1 does in the key handler.
            Case "Help" : ShowHelp("showStatisticsHelp") : MceRemote.Initialize(Me.Handle, 0)
            Case "Back" : FinishUp()
            Case "RedButton" : btnRed.PerformClick()
            Case "GreenButton" : btnGreen.PerformClick()
            ' ZoomOut and ZoomIn are matched so that they do nothing on this dialog.
            Case "ZoomOut"
            Case "ZoomIn"
            Case "Tab" : My.Computer.Keyboard.SendKeys("{TAB}")
            Case "BackTab" : My.Computer.Keyboard.SendKeys("+{TAB}")
            Case "Stop" : FinishUp()
        End Select
    End Sub

    Private Sub btnRed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRed.Click
        FinishUp()
    End Sub

    ''' <summary>
    ''' Focus swaps the foreground and background colours so the selected button stands out;
    ''' LostFocus restores them.
    ''' </summary>
    Private Sub btnRed_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.GotFocus
        btnRed.ForeColor = Color.Red
        btnRed.BackColor = Color.White
    End Sub

    Private Sub btnRed_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.LostFocus
        btnRed.ForeColor = Color.White
        btnRed.BackColor = Color.Red
    End Sub

    Private Sub btnGreen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGreen.Click
        gettingEmails = True
        stopGettingEmails = False

        Dim numberOfEmailsAlreadyRead As Integer = 0
        Dim sizeOfEmailsAlreadyRead As Integer = 0
        ' Messages are numbered from 1 on the server and stored from slot 0, so message i goes
        ' into mailMessage(i - 1). A mailbox of 0 messages gives ReDim an upper bound of -1, which
        ' makes an empty array.
        ReDim mailMessage(numberOfMailsInMailbox - 1)
        For i As Integer = 1 To numberOfMailsInMailbox
            Try
                pop3Client.GetEmail(i, mailMessage(i - 1))
            Catch mailRead As Exception
                ' If a message fails to download, the client reconnects and the loop moves on.
                ' That slot keeps whatever GetEmail left there, and it is still counted as read.
                Try
                    pop3Client.Disconnect()
                    pop3Client.Connect()
                Catch er As System.Exception
                    'Do nothing but carry on
                End Try
            End Try
            numberOfEmailsAlreadyRead += 1
            Try
                ' A size that cannot be read adds nothing, so the size total can end up lower than
                ' the mailbox size.
                sizeOfEmailsAlreadyRead += pop3Client.GetEmailSize(i)
            Catch er As System.Exception
                'Do nothing but carry on
            End Try
            labStatistics.Text = mTitle & vbCrLf & vbCrLf & RegionaliseText("showStatistics4", "Number of Emails") & ": " & numberOfMailsInMailbox.ToString("#,##0") & vbCrLf & RegionaliseText("showStatistics5", "Total size") & ": " & mailboxSize.ToString("#,##0") & vbCrLf & RegionaliseText("showStatistics6", "Messages read") & ": " & numberOfEmailsAlreadyRead.ToString("#,##0") & vbCrLf & RegionaliseText("showStatistics7", "Size read") & ": " & sizeOfEmailsAlreadyRead.ToString("#,##0")
            ' Lets Escape, the red button or the remote run FinishUp during the loop. Because
            ' gettingEmails is True, FinishUp only sets stopGettingEmails, which is checked just
            ' below.
            Application.DoEvents()
            If stopGettingEmails Then
                ' gettingEmails is cleared first so that this FinishUp call disconnects and closes
                ' the form instead of only setting the flag again.
                gettingEmails = False
                FinishUp()
                Exit Sub
            End If
        Next

        ' ShowTitles is shown modally, so this dialog closes only after it is dismissed.
        Dim showTitlesDialog As ShowTitles = New ShowTitles
        With showTitlesDialog
            .ShowDialog()
            .Dispose()
        End With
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

    Public Sub FinishUp()
        If gettingEmails Then
            stopGettingEmails = True
            Exit Sub
        End If
        ' Errors from Disconnect are ignored so that the form always closes, including when the
        ' connection never succeeded.
        Try
            pop3Client.Disconnect()
        Catch er As System.Exception
            'Do nothing but carry on
        End Try
        Me.Close()
    End Sub
End Class
