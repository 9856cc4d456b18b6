Imports System.Xml
Imports MonoTorrent.Client
Imports MonoTorrent.Common
Imports System.Text
Imports System.Net

''' <summary>
''' The main full-screen form. Three WinForms timers drive it, and their handlers all run on the UI
''' thread. CheckFolderTimer scans the Torrents folder for .torrent files. UpdateScreenTimer runs
''' every started torrent and refreshes the display. PreventSleepTimer keeps the PC awake. The
''' display code calls Application.DoEvents, which lets another tick or a key press run in the
''' middle of a handler, so the timer handlers switch their own timer off while they work.
''' </summary>
Public Class Main

    Dim initialStatusLabelFont As Font
    Dim statusMargin As Integer
    ''' <summary>
    ''' At most one of these confirmations is armed at a time. Any key or remote button other than a
    ''' confirming one clears both.
    ''' </summary>
    Dim closingBTClient As Boolean = False
    Dim deletingTorrent As Boolean = False

    ''' <summary>
    ''' Win32 values used by WndProc and PreventSleepTimer_Tick.
    ''' </summary>
    Private Const ES_SYSTEM_REQUIRED As Int32 = &H1
    Private Const WM_POWERBROADCAST As Int32 = &H218
    Private Const PBT_APMRESUMEAUTOMATIC As Int32 = &H12
    Private Const PBT_APMRESUMECRITICAL As Int32 = &H6
    Private Const PBT_APMRESUMESUSPEND As Int32 = &H7
    Private Declare Function SetThreadExecutionState Lib "kernel32" (ByVal esFlags As Int32) As _
    Int32


    ''' <summary>
    ''' Loads the settings and scales the 640 x 480 layout to the screen. The timers are not started
    ''' here; Main_Activated starts them once the form is shown.
    ''' </summary>
    Private Sub Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Add error handler for unhandled errors
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf HandleUnhandledException
        AddHandler Application.ThreadException, AddressOf HandleThreadException

        tfbSettings = New ProgramSettings(IO.Path.Combine(Application.StartupPath, "TenFootBTClientSettings.xml"), _
          IO.Path.Combine(Application.StartupPath, "Personal.TenFootBTClientSettings.xml"), _
          IO.Path.Combine(Application.StartupPath, "Regional.TenFootBTClientSettings.xml"), _
          "TenFootBTClient")

        statusMargin = tfbSettings.GetIntegerSetting("statusMessageMargin", 5)

        RegionaliseButton(btnRed, "mainRed")
        RegionaliseButton(btnGreen, "mainGreen")
        RegionaliseButton(btnYellow, "mainYellow")

        ' The smaller ratio is used so the whole form fits. A 1920 x 1040 working area gives 3.0
        ' across and about 2.17 down, so the form is scaled by about 2.17 and then centred.
        If CSng(Screen.GetWorkingArea(Me).Width / 640) > CSng(Screen.GetWorkingArea(Me).Height / 480) Then
            ScaleForm(Me, Screen.GetWorkingArea(Me).Height / 480)
        Else
            ScaleForm(Me, Screen.GetWorkingArea(Me).Width / 640)
        End If
        Me.Left = (Screen.GetWorkingArea(Me).Width - Me.Width) / 2
        Me.Top = (Screen.GetWorkingArea(Me).Height - Me.Height) / 2

        currentHelpContext = "helpStartingUp"

        MceRemote.Initialize(Me.Handle, 0)

        labTorrentName.Text = "Ten Foot BitTorrent Client"

        labMessage.Text = RegionaliseText("main1", "Starting up")
        ' DoEvents paints the Starting up message before Load returns.
        Application.DoEvents()
        ' Not quite ready to set the timers!
        ' We need to wait for the form to be active, otherwise
        ' we might get Cannot access a disposed object message
    End Sub

    Dim firstActivated As Boolean = True

    ''' <summary>
    ''' Activated fires every time the window regains focus, including after each dialog closes, so
    ''' the start-up work runs only on the first call.
    ''' </summary>
    Private Sub Main_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        If firstActivated Then
            firstActivated = False

            ' Counts such as stopSeedingAfterLowULRate, resuscitateAfterLowDLRate,
            ' saveProgressInterval and logProgressInterval are numbers of UpdateScreenTimer ticks,
            ' not seconds.
            maximumDownloadRate = tfbSettings.GetIntegerUserSetting("maximumDownloadRate", 500)
            maximumUploadRate = tfbSettings.GetIntegerUserSetting("maximumUploadRate", 26)
            portNumber = tfbSettings.GetIntegerUserSetting("portNumber", 58261)
            useUPnP = (tfbSettings.GetStringUserSetting("useUPnP", "").ToUpper = "YES")
            removeUPnP = (tfbSettings.GetStringUserSetting("removeUPnP", "YES").ToUpper = "YES")
            stayAwakeWhileDownloading = (tfbSettings.GetStringSetting("stayAwakeWhileDownloading", "YES").ToUpper = "YES")
            stayAwakeWhileSeeding = (tfbSettings.GetStringUserSetting("stayAwakeWhileSeeding", "YES").ToUpper = "YES")
            stopSeedingAtRatio = tfbSettings.GetIntegerUserSetting("stopSeedingAtRatio", 100)
            stopSeedingAfterLowULRate = tfbSettings.GetIntegerUserSetting("stopSeedingAfterLowULRate", 15)
            ' Saved in thousandths: the default 1000 reads as 1, and 1800 below reads as 1.8.
            ' Tuning saves them multiplied back by 1000.
            lowUploadRate = tfbSettings.GetIntegerUserSetting("lowUploadRate", 1000) / 1000
            resuscitateAfterLowDLRate = tfbSettings.GetIntegerUserSetting("resuscitateAfterLowDLRate", 45)
            lowDownloadRate = tfbSettings.GetIntegerUserSetting("lowDownloadRate", 1800) / 1000
            maximumConcurrentDownloads = tfbSettings.GetIntegerUserSetting("maximumConcurrentDownloads", 1)
            displayUpdateInterval = tfbSettings.GetIntegerUserSetting("displayUpdateInterval", 10)
            saveProgressInterval = tfbSettings.GetIntegerUserSetting("saveProgressInterval", 6)
            ' isLogging must be set before SetUpUPnP below, because it decides whether UPnP.log is
            ' written.
            isLogging = (tfbSettings.GetStringSetting("logTorrentProgress", "").ToUpper = "YES")
            logProgressInterval = tfbSettings.GetIntegerUserSetting("logProgressInterval", 3)
            numberOfUploadSlots = tfbSettings.GetIntegerUserSetting("numberOfUploadSlots", 5)
            maximumConnections = tfbSettings.GetIntegerUserSetting("maximumConnections", 80)
            ' The share factors are saved as percentages: 50 reads as 0.5 and 25 as 0.25.
            bandwidthShareFactor1 = tfbSettings.GetIntegerUserSetting("bandwidthShareFactor1", 50) / 100
            bandwidthShareFactor2 = tfbSettings.GetIntegerUserSetting("bandwidthShareFactor2", 50) / 100
            bandwidthShareFactor3 = tfbSettings.GetIntegerUserSetting("bandwidthShareFactor3", 25) / 100

            ' torrentFolder is read first because the completed folder defaults to a subfolder of
            ' it.
            torrentFolder = tfbSettings.GetStringUserSetting("torrentFolder", _
                        IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), _
                        "BitTorrents"))
            completedTorrentFolder = tfbSettings.GetStringUserSetting("completedTorrentFolder", _
                        IO.Path.Combine(torrentFolder, _
                        "Completed Downloads"))

            ' Create folder structure if not present
            If Not IO.Directory.Exists(torrentFolder) Then IO.Directory.CreateDirectory(torrentFolder)
            ' The folders must exist before SetUpUPnP, which writes UPnP.log into torrentFolder,
            ' and before any manager saves into Downloads.
            If Not IO.Directory.Exists(IO.Path.Combine(torrentFolder, "Downloads")) Then _
                IO.Directory.CreateDirectory(IO.Path.Combine(torrentFolder, "Downloads"))
            If Not IO.Directory.Exists(IO.Path.Combine(torrentFolder, "Torrents")) Then _
                IO.Directory.CreateDirectory(IO.Path.Combine(torrentFolder, "Torrents"))
            If Not IO.Directory.Exists(completedTorrentFolder) Then _
                IO.Directory.CreateDirectory(completedTorrentFolder)

            ' Only the Torrents subfolder is scanned for .torrent files.
            btFolder = New IO.DirectoryInfo(IO.Path.Combine(torrentFolder, "Torrents"))

            ' Handle UPnP
            Dim UPnPOK As Boolean = True
            ' With UPnP off, UPnPOK stays True and the engine starts without a port mapping.
            If useUPnP Then UPnPOK = SetUpUPnP(portNumber)
            ' Don't bother setting the engine up if we can't do UPnP
            ' Or the user can't even see it!
            If Not UPnPOK Then
                ' Without an engine no timer is started, so the screen stays on the UPnP message
                ' until the user exits. The Try blocks in ShutDownEngine absorb the missing
                ' engine.
                isLogging = False
            Else
                engineSettings = New EngineSettings(torrentFolder, portNumber)

                engine = New ClientEngine(engineSettings)
                ' The peer and message handlers are attached before any torrent is registered.
                AddHandler engine.ConnectionManager.PeerMessageTransferred, AddressOf ConnectionManager_PeerMessageTransferred
                AddHandler engine.ConnectionManager.PeerConnected, AddressOf ConnectionManager_PeerConnected
                AddHandler engine.ConnectionManager.PeerDisconnected, AddressOf ConnectionManager_PeerDisconnected

                ShowLookingFor()

                ' Because we know we have no torrents yet, we don't need to invoke the timer the first time
                CheckFolderTimer.Interval = 1000
                ' The first scan runs after one second; CheckFolderTimer_Tick then sets the
                ' regular interval.
                CheckFolderTimer.Enabled = True
                ' Turn on the other timers once we have something to process
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns True when the port is mapped to this PC, either already or newly; False keeps the
    ''' engine from being created. Only TCP mappings on the same external port are examined. Every
    ''' Return follows a final LogProgress call, which closes the log file.
    ''' </summary>
    Private Function SetUpUPnP(ByVal PortNumber As Integer) As Boolean
        ' UPnP - map the BitTorrent port on the Internet gateway

        Dim UPnPLogStreamWriter As IO.StreamWriter = Nothing
        Dim UPnPLogFilestream As IO.FileStream

        If isLogging Then
            ShowProgress("Creating UPnP log...")
            ' Create truncates the UPnP log at each start. ShutDown appends its removal attempt to
            ' the same file.
            UPnPLogFilestream = New IO.FileStream(IO.Path.Combine(torrentFolder, "UPnP.log"), IO.FileMode.Create)
            UPnPLogStreamWriter = New IO.StreamWriter(UPnPLogFilestream, System.Text.Encoding.ASCII)
            UPnPLogStreamWriter.AutoFlush = True
            LogProgress(UPnPLogStreamWriter, "UPnP setup for port: " & PortNumber.ToString("#0") & " started")
        End If

        ShowProgress("Looking for an Internet gateway...")

        Dim natUPnP As NATUPNPLib.UPnPNAT = Nothing
        ' Up to three tries, but only a missing StaticPortMappingCollection is retried. A first
        ' constructor call that throws or gives Nothing ends setup at once.
        Dim retryCount As Integer = 1
        Do
            Try
                natUPnP = New NATUPNPLib.UPnPNATClass
            Catch ex As Exception
                ShowProgress(vbCrLf & "Received error: " & ex.Message, True)
                LogProgress(UPnPLogStreamWriter, "NATUPnP instantiation returned error: " & ex.Message)
            End Try

            If natUPnP Is Nothing Then
                ' Typical when one cannot be found
                labStatus.Text &= vbCrLf & "Unable to connect to an Internet gateway.  You might need to forward the BitTorrent port manually."
                LogProgress(UPnPLogStreamWriter, "NATUPnP instantiation returned nothing", True)
                Return False
            ElseIf natUPnP.StaticPortMappingCollection IsNot Nothing Then
                Exit Do
            Else
                LogProgress(UPnPLogStreamWriter, "StaticPortMappingCollection did not get populated on this try")
            End If

            retryCount += 1
        Loop While retryCount <= 3

        If natUPnP.StaticPortMappingCollection Is Nothing Then
            ShowProgress(vbCrLf & "Unable to get mappings from your Internet gateway.  You might need to forward the BitTorrent port manually.", True)
            LogProgress(UPnPLogStreamWriter, "StaticPortMappingCollection did not get populated", True)
            Return False
        End If

        LogProgress(UPnPLogStreamWriter, "NATUPnP instantiated")

        ' Fetch my local IP addresses 
        Dim localIPAddresses() As System.Net.IPAddress = System.Net.Dns.GetHostAddresses(System.Net.Dns.GetHostName())

        ' Look for entries in the existing map
        For Each Map As NATUPNPLib.IStaticPortMapping In natUPnP.StaticPortMappingCollection
            ' A mapping already aimed at one of this PC's addresses is kept as it is. One aimed
            ' elsewhere is removed so the port can be taken over.
            If Map.Protocol = "TCP" AndAlso Map.ExternalPort = PortNumber Then
                ' found a mapping for the port
                LogProgress(UPnPLogStreamWriter, "Found existing mapping for the port; description is: " & Map.Description)
                ' See if it is for this machine
                For Each localIP As IPAddress In localIPAddresses
                    If localIP.ToString = Map.InternalClient Then
                        ' Found a match
                        LogProgress(UPnPLogStreamWriter, "Mapping is to this PC (" & Map.InternalClient & "); nothing to do", True)
                        Return True
                    End If
                Next
                ' Is not for this PC, so try to remove it
                Try
                    ShowProgress("Need to replace existing port mapping...")
                    LogProgress(UPnPLogStreamWriter, "Attempting to remove existing mapping")
                    natUPnP.StaticPortMappingCollection.Remove(PortNumber, "TCP")
                    ' Exit For leaves an enumeration over a collection that has just been changed.
                    Exit For
                Catch ex As Exception
                    ShowProgress(vbCrLf & "Attempt failed; error is: " & ex.Message, True)
                    LogProgress(UPnPLogStreamWriter, "Attempt failed; error is: " & ex.Message, True)
                    ' This may look surprising because you might have expected
                    ' to try to add again.
                    ' But if the Remove of the existing mapping faiiled
                    ' then you have most likely lost control of the gateway
                    ' meaning the Add won't work either
                    Return False
                End Try
            End If
        Next

        ' OK, either there is no mapping for the port, or we managed to remove it
        ' Work out the IP address(es) for this machine in turn
        ShowProgress("Attempting to map the BitTorrent port to this PC...")
        ' Each host address is tried in turn and the first one the gateway accepts is kept. The
        ' external and internal port are the same number.
        For Each localIPAddress As System.Net.IPAddress In System.Net.Dns.GetHostAddresses(System.Net.Dns.GetHostName())
            Dim portMapped As Boolean = True
            LogProgress(UPnPLogStreamWriter, "Attempting to map port to IP address: " & localIPAddress.ToString)
            Try
                natUPnP.StaticPortMappingCollection.Add(PortNumber, "TCP", PortNumber, localIPAddress.ToString, True, "Ten Foot BT Client")
            Catch ex As Exception
                portMapped = False
                LogProgress(UPnPLogStreamWriter, "Attempt failed; message is: " & ex.Message)
            End Try
            If portMapped Then
                ShowProgress("Port mapped successfully")
                LogProgress(UPnPLogStreamWriter, "Port mapped successfully", True)
                Return True
            End If
        Next

        ShowProgress(vbCrLf & "Unable to map port " & PortNumber.ToString("#0"), True)
        LogProgress(UPnPLogStreamWriter, "Unable to map the port.  UPnP failed.", True)
        Return False

    End Function

    ''' <summary>
    ''' DoEvents repaints at once, because UPnP setup runs on the UI thread and would otherwise
    ''' block painting.
    ''' </summary>
    Private Sub ShowProgress(ByVal Text2Show As String, Optional ByVal Append2Existing As Boolean = False)

        If Append2Existing Then
            labMessage.Text &= Text2Show
        Else
            labMessage.Text = Text2Show
        End If
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Writes a timestamped line to the UPnP log when logging is on. When logging is off, sw is
    ''' Nothing and is not touched. FinalMessage closes the writer, so it must be the last call for
    ''' that writer.
    ''' </summary>
    Private Sub LogProgress(ByRef sw As IO.StreamWriter, ByVal Message As String, Optional ByVal FinalMessage As Boolean = False)

        If isLogging Then
            sw.WriteLine(Now.ToString("d MMMM yyyy HH:mm") & ": " & Message)
            If FinalMessage Then sw.Close()
        End If

    End Sub

    Private Sub ShowLookingFor()
        ShowSimpleMessage(RegionaliseText("main2", "Looking for .torrent files in folder") & ": " & btFolder.FullName, False)
        currentHelpContext = "helpWaitingForTorrent"
    End Sub

    ''' <summary>
    ''' Replaces the tab panel with a single message and resets the title; DoEvents paints it at
    ''' once.
    ''' </summary>
    Private Sub ShowSimpleMessage(ByVal TextToShow As String, ByVal ShowYellowButton As Boolean)
        btnYellow.Visible = ShowYellowButton
        pnlTorrent.Visible = False
        labTorrentName.Text = "Ten Foot BitTorrent Client"

        labMessage.Visible = True
        labMessage.Text = TextToShow

        Application.DoEvents()
    End Sub

    ' Handle special keys etc
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
    Handles Me.KeyDown, _
    tabTorrentDetail.KeyDown, _
    btnRed.KeyDown, _
    btnGreen.KeyDown, _
    btnYellow.KeyDown

        ' Modifier keys alone return before the confirmation check below. Pressing Shift, Alt or
        ' Ctrl on the way to a combination therefore does not cancel a pending close or delete.
        If e.KeyCode = Keys.ShiftKey Then Return
        If e.KeyCode = Keys.Menu Then Exit Sub
        If e.KeyCode = Keys.ControlKey Then Exit Sub

        ' Enter
        If e.KeyCode = Keys.Return Then
            ' Enter confirms a pending close or delete; otherwise it acts as the green button.
            If closingBTClient Then
                ShutDown()
            ElseIf deletingTorrent Then
                DeleteTorrent()
                ShowStatus("")
                deletingTorrent = False
            Else
                btnGreen.PerformClick()
            End If
            e.SuppressKeyPress = True
        End If

        ' Any key other than the modifiers above cancels a pending close or delete.
        If closingBTClient OrElse deletingTorrent Then
            ShowStatus("")
            closingBTClient = False
            deletingTorrent = False
        End If

        ' F1 (help)
        If e.KeyCode = Keys.F1 Then
            ShowHelp(currentHelpContext)
            ' Re-initialise the MCE remote handling as
            ' after the help window closes we need to
            ' get the focus back to the desired window
            MceRemote.Initialize(Me.Handle, 0)
            e.SuppressKeyPress = True
            Exit Sub
        End If

        ' Left arrow key, right arrow key - change to prev/next page
        If e.KeyCode = Keys.Left Then
            ' The arrows turn pages only while the tab panel is visible. Otherwise they are not
            ' suppressed and keep their normal effect.
            If pnlTorrent.Visible Then
                PreviousPage()
                e.SuppressKeyPress = True
            End If
            Return
        End If

        If e.KeyCode = Keys.Right Then
            If pnlTorrent.Visible Then
                NextPage()
                e.SuppressKeyPress = True
            End If
            Return
        End If

        ' Shift F2/F3/F4 - Red/Green/Yellow keys
        If e.Shift Then
            ' Shift with F7 or F8 moves to the previous or next torrent.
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
                Case Keys.F7
                    PreviousTorrent()
                Case Keys.F8
                    NextTorrent()
            End Select
        End If
    End Sub


    Dim changingTabByProgram As Boolean = False

    ''' <summary>
    ''' Deletes the shown torrent's .torrent file and its downloaded content, then marks the entry
    ''' Deleted. Content is removed only when downloadName is set and resolves inside the Downloads
    ''' folder, so a name from the torrent does not point the delete elsewhere. File errors are
    ''' ignored, and the Deleted status is never saved to the settings.
    ''' </summary>
    Private Sub DeleteTorrent()
        '        Need to stop checking IO while the torrent is deleted or the check goes bang!
        Dim CheckFolderTimerEnabled As Boolean = CheckFolderTimer.Enabled
        If CheckFolderTimerEnabled Then CheckFolderTimer.Enabled = False
        Dim UpdateScreenTimerEnabled As Boolean = UpdateScreenTimer.Enabled
        If UpdateScreenTimerEnabled Then UpdateScreenTimer.Enabled = False
        Dim whichTorrent As Integer = showingTorrent

        ' Delete the torrent file
        Try
            IO.File.Delete(IO.Path.Combine(btFolder.FullName, myTorrents(whichTorrent).torrentFileName))
        Catch ex As Exception

        End Try
        ' And the content if stored
        If myTorrents(whichTorrent).downloadName <> "" AndAlso _
                IsInsideFolder(IO.Path.Combine(torrentFolder, "Downloads"), myTorrents(whichTorrent).downloadName) Then
            ' More than one file means downloadName is a folder; a single file means downloadName
            ' is the file itself.
            If myTorrents(whichTorrent).numberOfFiles > 1 Then
                Try
                    FileIO.FileSystem.DeleteDirectory(IO.Path.Combine(IO.Path.Combine(torrentFolder, "Downloads"), myTorrents(whichTorrent).downloadName), FileIO.DeleteDirectoryOption.DeleteAllContents)
                Catch ex As Exception

                End Try
            Else
                Try
                    FileIO.FileSystem.DeleteFile(IO.Path.Combine(IO.Path.Combine(torrentFolder, "Downloads"), myTorrents(whichTorrent).downloadName))
                Catch ex As Exception

                End Try
            End If
        End If

        ' And the display
        myTorrents(showingTorrent).status = "Deleted"
        ShowAndLogTorrent(showingTorrent, True, False)

        If CheckFolderTimerEnabled Then CheckFolderTimer.Enabled = True
        If UpdateScreenTimerEnabled Then UpdateScreenTimer.Enabled = True
    End Sub

    ' Override the WndProc to add Hibernation notifications
    Protected Overrides Sub WndProc(ByRef msg As System.Windows.Forms.Message)

        'Handle WM_POWERBROADCAST here
        If msg.Msg = WM_POWERBROADCAST Then
            ' All three resume notifications get the same treatment. Only Started torrents are
            ' touched, and only their timing state, so the low-rate checks and the averaging start
            ' fresh instead of acting on the time spent asleep.
            If msg.WParam.ToInt32 = PBT_APMRESUMEAUTOMATIC OrElse msg.WParam.ToInt32 = PBT_APMRESUMECRITICAL OrElse msg.WParam.ToInt32 = PBT_APMRESUMESUSPEND Then

                ' On major type of resume (e.g. resume, user presesnce) then
                ' reset the start time, and set the percent complete at start time
                ' We do this because Monotorrent doesn't seem to work properly after resuming from hibernation
                ' and the restarting which otherwise would be needed affects the functioning
                ' of this program because it discovers that all torrent files have a requirement
                ' to check hashes etc.
                For i As Integer = 0 To numberOfTorrents - 1
                    If myTorrents(i).status = "Started" Then
                        If myTorrents(i).finishTime = Nothing Then
                            myTorrents(i).startTime = Now()
                            myTorrents(i).completionAtStart = myTorrents(i).torrentManager.Progress
                        End If
                        If myTorrents(i).downloadedBytes = 0 Then
                            myTorrents(i).firstStarted = myTorrents(i).startTime
                        End If
                        ' Reset the TicksOfZeroRate to zero because they are likely
                        ' to be incorrect now
                        myTorrents(i).ticksOfLowUploadRate = 0
                        myTorrents(i).ticksOfLowDownloadrate = 0
                        ' Also disable the averaging on this
                        myTorrents(i).timeOfLastTick = Nothing
                    End If
                Next
            End If
        Else
            ' Every other message goes to the remote handler first. When it returns True the
            ' message is consumed and the base WndProc is skipped. Power messages never reach it.
            If MceRemote.WndProcHandler(msg.Msg, msg.LParam, tfbSettings, "") = True Then Exit Sub
        End If

        MyBase.WndProc(msg)
    End Sub

    ''' <summary>
    ''' Handles buttons decoded by the remote component. Every button first cancels a pending close
    ''' or delete, so a coloured button pressed here starts a fresh action rather than confirming.
    ''' </summary>
    Private Sub MceRemote_ButtonPressed(ByVal actionToTake As String) Handles MceRemote.ButtonPressed

        ' If any button is pressed when the program is waiting for a deletion or close to be confirmed
        ' then we assume the error ;-)
        If closingBTClient OrElse deletingTorrent Then
            ShowStatus("")
            closingBTClient = False
            deletingTorrent = False
        End If

        Select Case actionToTake
            Case "Help"
                ShowHelp(currentHelpContext)
                ' Re-initialise the MCE remote handling as
                ' after the help window closes we need to
                ' get the focus back to the desired window
                MceRemote.Initialize(Me.Handle, 0)
            Case "RedButton"
                btnRed.PerformClick()
            Case "GreenButton"
                btnGreen.PerformClick()
            Case "YellowButton"
                btnYellow.PerformClick()
            Case "PreviousTorrent"
                PreviousTorrent()
            Case "NextTorrent"
                NextTorrent()
            Case "Tab"
                ' Tab and BackTab are sent as keystrokes so focus moves between the controls as it
                ' would from a keyboard.
                My.Computer.Keyboard.SendKeys("{TAB}")
            Case "BackTab"
                My.Computer.Keyboard.SendKeys("+{TAB}")
        End Select
    End Sub

    ''' <summary>
    ''' Two-step exit: the first press arms closingBTClient and asks for confirmation, and a press
    ''' while armed shuts down. With a delete pending, the press confirms the delete instead.
    ''' </summary>
    Private Sub btnRed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRed.Click
        ' Exit or quit button deletion - we have two purposes depending on the torrent
        'If deletingTorrent = True then we handle it.
        If deletingTorrent Then
            DeleteTorrent()
            ShowStatus("")
            deletingTorrent = False
        Else
            If closingBTClient Then
                ShutDown()
            Else
                closingBTClient = True
                btnRed.Focus()
                ShowStatus(RegionaliseText("main3", "Press OK or Enter to confirm shut down"))
            End If
        End If
    End Sub

    ''' <summary>
    ''' A focused button swaps to a white background so the focus is visible from across the room.
    ''' LostFocus restores the designer colours.
    ''' </summary>
    Private Sub btnRed_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.GotFocus
        btnRed.ForeColor = Color.Red
        btnRed.BackColor = Color.White
    End Sub

    Private Sub btnRed_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRed.LostFocus
        btnRed.ForeColor = Color.White
        btnRed.BackColor = Color.Red
    End Sub

    ''' <summary>
    ''' Opens the Tuning dialog, or confirms the delete if one is pending. Both timers are paused
    ''' because a modal dialog still pumps messages, and their ticks would run behind it. Each timer
    ''' is restored to its earlier state afterwards.
    ''' </summary>
    Private Sub btnGreen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGreen.Click
        ' Tuning button (also enter)
        ' We use the same button to handle the final deleting of the torrent
        ' Tuning
        If deletingTorrent Then
            DeleteTorrent()
            ShowStatus("")
            deletingTorrent = False
        Else
            ' Suspend the CheckFolder and UpdateScreen events while the tuning dialog is open
            Dim CheckFolderTimerEnabled As Boolean = CheckFolderTimer.Enabled
            If CheckFolderTimerEnabled Then CheckFolderTimer.Enabled = False
            Dim UpdateScreenTimerEnabled As Boolean = UpdateScreenTimer.Enabled
            If UpdateScreenTimerEnabled Then UpdateScreenTimer.Enabled = False

            Dim t As New Tuning

            With t
                .MaximumDownloadRate = maximumDownloadRate
                .MaximumUploadRate = maximumUploadRate
                .PortNumber = portNumber
                .UseUPnP = useUPnP
                .RemoveUPnP = removeUPnP
                .StayAwakeWhileDownloading = stayAwakeWhileDownloading
                .StayAwakeWhileSeeding = stayAwakeWhileSeeding
                .StopSeedingAtRatio = stopSeedingAtRatio
                .StopSeedingAfterLowULRate = stopSeedingAfterLowULRate
                .LowUploadRate = lowUploadRate
                .ResuscitateAfterLowDLRate = resuscitateAfterLowDLRate
                .LowDownloadRate = lowDownloadRate
                .MaximumConcurrentDownloads = maximumConcurrentDownloads
                .DisplayUpdateInterval = displayUpdateInterval
                .SaveProgressInterval = saveProgressInterval
                .IsLogging = isLogging
                .LogProgressInterval = logProgressInterval
                .NumberOfUploadSlots = numberOfUploadSlots
                .MaximumConnections = maximumConnections
                .BandwidthShareFactor1 = bandwidthShareFactor1
                .BandwidthShareFactor2 = bandwidthShareFactor2
                .BandwidthShareFactor3 = bandwidthShareFactor3

                .ShowDialog()
                ' Only OK applies changes; Cancel leaves every value and the saved settings alone.
                If .DialogResult = Windows.Forms.DialogResult.OK Then
                    ' Test if we need to spread the limits again then do it after we updated them
                    If .MaximumDownloadRate <> maximumDownloadRate _
                         OrElse .MaximumUploadRate <> maximumUploadRate _
                         OrElse .BandwidthShareFactor1 <> bandwidthShareFactor1 _
                         OrElse .BandwidthShareFactor2 <> bandwidthShareFactor2 _
                         OrElse .BandwidthShareFactor3 <> bandwidthShareFactor3 Then
                        ' The new values must be stored before SpreadLimits, which reads the
                        ' form-level fields.
                        maximumDownloadRate = .MaximumDownloadRate
                        maximumUploadRate = .MaximumUploadRate
                        bandwidthShareFactor1 = .BandwidthShareFactor1
                        bandwidthShareFactor2 = .BandwidthShareFactor2
                        bandwidthShareFactor3 = .BandwidthShareFactor3
                        SpreadLimits()
                    End If
                    ' Now update the rest and save.  We will reload all the values next time!
                    portNumber = .PortNumber
                    useUPnP = .UseUPnP
                    removeUPnP = .RemoveUPnP
                    stayAwakeWhileDownloading = .StayAwakeWhileDownloading
                    stayAwakeWhileSeeding = .StayAwakeWhileSeeding
                    stopSeedingAtRatio = .StopSeedingAtRatio
                    stopSeedingAfterLowULRate = .StopSeedingAfterLowULRate
                    lowUploadRate = .LowUploadRate
                    resuscitateAfterLowDLRate = .ResuscitateAfterLowDLRate
                    lowDownloadRate = .LowDownloadRate
                    maximumConcurrentDownloads = .MaximumConcurrentDownloads
                    If displayUpdateInterval <> .DisplayUpdateInterval Then
                        displayUpdateInterval = .DisplayUpdateInterval
                        UpdateScreenTimer.Interval = displayUpdateInterval * 1000
                    End If
                    saveProgressInterval = .SaveProgressInterval
                    isLogging = .IsLogging
                    logProgressInterval = .LogProgressInterval
                    numberOfUploadSlots = .NumberOfUploadSlots
                    maximumConnections = .MaximumConnections
                    bandwidthShareFactor1 = .BandwidthShareFactor1
                    bandwidthShareFactor2 = .BandwidthShareFactor2
                    bandwidthShareFactor3 = .BandwidthShareFactor3

                    'Save the information
                    With tfbSettings
                        ' Booleans are saved as Yes or No and read back by comparing the
                        ' upper-cased value with YES. A missing useUPnP therefore reads as off,
                        ' and a missing removeUPnP as on.
                        .SetUserSetting("maximumDownloadRate", maximumDownloadRate.ToString)
                        .SetUserSetting("maximumUploadRate", maximumUploadRate.ToString)
                        .SetUserSetting("portNumber", portNumber.ToString)
                        If useUPnP Then
                            .SetUserSetting("useUPnP", "Yes")
                        Else
                            .SetUserSetting("useUPnP", "No")
                        End If
                        If removeUPnP Then
                            .SetUserSetting("removeUPnP", "Yes")
                        Else
                            .SetUserSetting("removeUPnP", "No")
                        End If
                        If stayAwakeWhileDownloading Then
                            .SetUserSetting("stayAwakeWhileDownloading", "Yes")
                        Else
                            .SetUserSetting("stayAwakeWhileDownloading", "No")
                        End If
                        If stayAwakeWhileSeeding Then
                            .SetUserSetting("stayAwakeWhileSeeding", "Yes")
                        Else
                            .SetUserSetting("stayAwakeWhileSeeding", "No")
                        End If
                        .SetUserSetting("stopSeedingAtRatio", stopSeedingAtRatio.ToString)
                        .SetUserSetting("stopSeedingAfterLowULRate", stopSeedingAfterLowULRate.ToString)
                        ' Rates are saved as thousandths and factors as percentages, the reverse
                        ' of the reads in Main_Activated.
                        .SetUserSetting("lowUploadRate", (lowUploadRate * 1000).ToString("#0"))
                        .SetUserSetting("resuscitateAfterLowDLRate", resuscitateAfterLowDLRate.ToString)
                        .SetUserSetting("lowDownloadRate", (lowDownloadRate * 1000).ToString("#0"))
                        .SetUserSetting("maximumConcurrentDownloads", maximumConcurrentDownloads.ToString)
                        .SetUserSetting("displayUpdateInterval", displayUpdateInterval.ToString)
                        .SetUserSetting("saveProgressInterval", saveProgressInterval.ToString)
                        If isLogging Then
                            .SetUserSetting("logTorrentProgress", "Yes")
                        Else
                            .SetUserSetting("logTorrentProgress", "No")
                        End If
                        .SetUserSetting("logProgressInterval", logProgressInterval.ToString)
                        .SetUserSetting("numberOfUploadSlots", numberOfUploadSlots.ToString)
                        .SetUserSetting("maximumConnections", maximumConnections.ToString)
                        .SetUserSetting("bandwidthShareFactor1", (bandwidthShareFactor1 * 100).ToString("#0"))
                        .SetUserSetting("bandwidthShareFactor2", (bandwidthShareFactor2 * 100).ToString("#0"))
                        .SetUserSetting("bandwidthShareFactor3", (bandwidthShareFactor3 * 100).ToString("#0"))

                        .SaveUserSettings()
                    End With

                End If
            End With

            MceRemote.Initialize(Me.Handle, 0)

            If CheckFolderTimerEnabled Then CheckFolderTimer.Enabled = True
            If UpdateScreenTimerEnabled Then UpdateScreenTimer.Enabled = True
            t.Dispose()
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
    ''' Opens the TorrentStatus dialog for the shown torrent and carries out the chosen action, or
    ''' confirms the delete if one is pending. Each action that changes state respreads the limits
    ''' and saves the torrent and the settings at once, without waiting for the periodic save.
    ''' </summary>
    Private Sub btnYellow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnYellow.Click
        ' Change status button
        ' We use the same buttonto handle the final deleting of the torrent pressed
        If deletingTorrent Then
            DeleteTorrent()
            ShowStatus("")
            deletingTorrent = False
        Else
            '        Need to stop checking IO while the torrent is deleted or the check goes bang!
            Dim CheckFolderTimerEnabled As Boolean = CheckFolderTimer.Enabled
            If CheckFolderTimerEnabled Then CheckFolderTimer.Enabled = False
            Dim UpdateScreenTimerEnabled As Boolean = UpdateScreenTimer.Enabled
            If UpdateScreenTimerEnabled Then UpdateScreenTimer.Enabled = False

            Dim t As New TorrentStatus

            With t
                .TorrentName = myTorrents(showingTorrent).torrentFileName
                .MainStatus = myTorrents(showingTorrent).status
                .SubStatus = ""
                ' torrentManager is Nothing for a torrent that was never started, such as one that
                ' is Waiting or was loaded as Invalid, so reading its state can fail.
                Try
                    .SubStatus = myTorrents(showingTorrent).torrentManager.State.ToString
                Catch ex As Exception

                End Try
                .ShowDialog()

                Select Case .Action
                    Case "Start"
                        Add2TorrentLog(showingTorrent, "Starting torrent manually")
                        Dim whichTorrent As Integer = showingTorrent
                        Try
                            StartTorrent(showingTorrent)
                        Catch ex As Exception
                            myTorrents(whichTorrent).problemFound = ex.Message
                            myTorrents(whichTorrent).status = "Invalid"
                        End Try
                        If myTorrents(whichTorrent).status = "Started" Then
                            SettingsAfterStart(showingTorrent)
                            SpreadLimits()
                        End If
                        SaveTorrentDataToSettings(showingTorrent)
                        tfbSettings.SaveUserSettings()
                    Case "Restart"
                        Add2TorrentLog(showingTorrent, "Restarting the torrent")
                        ' Stop, restart
                        ' We probably need to annul the averaging
                        Try
                            ' Errors from Stop are ignored so the restart is still tried.
                            myTorrents(showingTorrent).torrentManager.Stop()
                        Catch ex As Exception

                        End Try
                        Dim whichTorrent As Integer = showingTorrent
                        Try
                            StartTorrent(showingTorrent)
                        Catch ex As Exception
                            myTorrents(whichTorrent).problemFound = ex.Message
                            myTorrents(whichTorrent).status = "Invalid"
                        End Try
                        If myTorrents(whichTorrent).status = "Started" Then
                            SettingsAfterStart(showingTorrent)
                        End If
                        SpreadLimits()
                        SaveTorrentDataToSettings(showingTorrent)
                        tfbSettings.SaveUserSettings()
                    Case "Delete"
                        ' This only arms the confirmation. Enter or a coloured button completes it
                        ' through DeleteTorrent.
                        deletingTorrent = True
                        ShowStatus(RegionaliseText("main8", "Press OK or Enter to confirm deletion"))
                        '   Handled in Button Click handler btnGreen_Click
                    Case "Resume"
                        Add2TorrentLog(showingTorrent, "Resuming the torrent")
                        Dim whichTorrent As Integer = showingTorrent
                        myTorrents(whichTorrent).torrentManager.Start()
                        SettingsAfterStart(showingTorrent)
                        SpreadLimits()
                        SaveTorrentDataToSettings(showingTorrent)
                        tfbSettings.SaveUserSettings()
                    Case "Stop"
                        Add2TorrentLog(showingTorrent, "Stopping the torrent")
                        Try
                            myTorrents(showingTorrent).torrentManager.Stop()
                        Catch ex As Exception

                        End Try
                        ' Cancelled is saved, and later folder scans and runs do not start a
                        ' Cancelled torrent.
                        myTorrents(showingTorrent).status = "Cancelled"
                        SpreadLimits()
                        SaveTorrentDataToSettings(showingTorrent)
                        tfbSettings.SaveUserSettings()
                    Case "Pause"
                        Add2TorrentLog(showingTorrent, "Pausing the torrent")
                        ' Pause keeps the status Started. Paused ticks are left out of the
                        ' averages and do not trigger the state-change handling.
                        myTorrents(showingTorrent).torrentManager.Pause()
                        ' We probably need to annul the averaging
                        SpreadLimits()
                        SaveTorrentDataToSettings(showingTorrent)
                        tfbSettings.SaveUserSettings()
                    Case "Resuscitate"
                        Add2TorrentLog(showingTorrent, "Manually resuscitating the torrent")
                        myTorrents(showingTorrent).torrentManager.Stop()
                        Dim whichTorrent As Integer = showingTorrent
                        Try
                            StartTorrent(showingTorrent)
                        Catch ex As Exception
                            myTorrents(whichTorrent).problemFound = ex.Message
                            myTorrents(whichTorrent).status = "Invalid"
                        End Try
                        If myTorrents(whichTorrent).status = "Started" Then SettingsAfterStart(showingTorrent)
                        SpreadLimits()
                        SaveTorrentDataToSettings(showingTorrent)
                        tfbSettings.SaveUserSettings()
                End Select
            End With

            MceRemote.Initialize(Me.Handle, 0)

            t.Dispose()

            ShowAndLogTorrent(showingTorrent, True, False)

            If CheckFolderTimerEnabled Then CheckFolderTimer.Enabled = True
            If UpdateScreenTimerEnabled Then UpdateScreenTimer.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Resets the per-session state after a manual or automatic start: byte snapshots, averages,
    ''' low-rate counters and the tick time. It reads torrentManager.Progress and State, so it must
    ''' follow a successful StartTorrent.
    ''' </summary>
    Private Sub SettingsAfterStart(ByVal TorrentNo As Integer)
        Dim whichTorrent As Integer = TorrentNo
        If myTorrents(whichTorrent).finishTime = Nothing Then
            myTorrents(whichTorrent).startTime = Now()
            myTorrents(whichTorrent).completionAtStart = myTorrents(whichTorrent).torrentManager.Progress
        End If
        ' Snapshot of the all-time byte totals; UpdateScreenTimer_Tick adds the manager's monitor
        ' counts to these.
        myTorrents(whichTorrent).downloadedBytesAtStart = myTorrents(whichTorrent).downloadedBytes
        myTorrents(whichTorrent).uploadedBytesAtStart = myTorrents(whichTorrent).uploadedBytes
        ' A downloadedBytes of 0 means nothing was ever fetched, so this run counts as the first
        ' start.
        If myTorrents(whichTorrent).downloadedBytes = 0 Then
            myTorrents(whichTorrent).firstStarted = myTorrents(whichTorrent).startTime
        End If
        myTorrents(whichTorrent).averageDownloadRateToDate = 0
        myTorrents(whichTorrent).averageUploadRateToDate = 0
        myTorrents(whichTorrent).ticksToDate = 0
        ' Reset the TicksOfZeroRate to zero because they are likely
        ' to be incorrect now
        myTorrents(whichTorrent).ticksOfLowUploadRate = 0
        myTorrents(whichTorrent).ticksOfLowDownloadrate = 0
        ' Also disable the averaging on this
        myTorrents(whichTorrent).timeOfLastTick = Nothing
        ' Need to manually set status as manager doesn't seem to pick this up?
        If myTorrents(whichTorrent).torrentManager.State = TorrentState.Hashing Then myTorrents(whichTorrent).lastTorrentStatus = "Hashing"
    End Sub

    Private Sub btnYellow_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYellow.GotFocus
        btnYellow.ForeColor = Color.Black
        btnYellow.BackColor = Color.White
    End Sub

    Private Sub btnYellow_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYellow.LostFocus
        btnYellow.ForeColor = Color.Black
        btnYellow.BackColor = Color.Yellow
    End Sub

    ''' <summary>
    ''' Remembers the chosen page per torrent, so switching torrents restores each one's page.
    ''' </summary>
    Private Sub tabTorrentDetail_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tabTorrentDetail.SelectedIndexChanged
        'Don't produce a display again if the tab is changed just to show the normal display
        If Not changingTabByProgram Then
            myTorrents(showingTorrent).showingPage = tabTorrentDetail.SelectedIndex
            ShowAndLogTorrent(showingTorrent, True, False)
        End If
    End Sub

    ''' <summary>
    ''' Scans the Torrents folder. stop.torrent stops every torrent and freezes processing until the
    ''' file is removed. nonew.torrent keeps existing torrents running but takes no new files.
    ''' Otherwise new .torrent files are added oldest first and started up to
    ''' maximumConcurrentDownloads, with the rest set to Waiting. Files already in the list are
    ''' matched by name and left alone.
    ''' </summary>
    Private Sub CheckFolderTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckFolderTimer.Tick
        ' Check that .torrents files exist
        ' If not then wait for more
        ' If present handle

        ' Disable the CheckFolderTimer while we are working
        CheckFolderTimer.Enabled = False

        ' Get the files in the folder
        Dim haveNewTorrents As Boolean = False
        Dim stopFileFound As Boolean = False

        Dim theseTorrentFiles() As IO.FileInfo = Nothing
        Dim maxTorrents As Integer = 0

        For Each fi As IO.FileInfo In btFolder.GetFiles("*.torrent")
            ' Finding nonew.torrent sets haveNewTorrents, which sends the scan into the suspended
            ' branch below.
            If fi.Name.ToLower = "nonew.torrent" Then
                haveNewTorrents = True
            ElseIf fi.Name.ToLower = "stop.torrent" Then
                stopFileFound = True
                ' stopTheClient makes the stopping of torrents run once per appearance of
                ' stop.torrent. It is cleared when a scan finds the file gone.
                If Not stopTheClient Then
                    ' A scan run from the DoEvents of a display update cannot wait for that
                    ' update, which is further up this same thread, so it leaves the stop to the
                    ' next scan
                    If processingTorrents OrElse updatingScreen Then
                        CheckFolderTimer.Enabled = True
                        Exit Sub
                    End If
                    stopTheClient = True
                    ' Disable timer for updating screen
                    UpdateScreenTimer.Enabled = False
                    ' Save states
                    For i As Integer = 0 To numberOfTorrents - 1
                        SaveTorrentDataToSettings(i)
                        ' Shut down any torrents that are started
                        If myTorrents(i).status = "Started" Then myTorrents(i).torrentManager.Stop().WaitOne()
                        ' The rescan may put another file in this entry, so each manager is
                        ' released here and every file gets its own when it starts again
                        If myTorrents(i).torrentManager IsNot Nothing Then engine.Unregister(myTorrents(i).torrentManager)
                        myTorrents(i).torrentManager = Nothing
                        ' The rescan opens each log again, so it is closed here
                        If myTorrents(i).logStream IsNot Nothing Then myTorrents(i).logStreamWriter.Close()
                        myTorrents(i).logStream = Nothing
                    Next
                    tfbSettings.SaveUserSettings()
                    ' Emptying the count hides every entry from the other loops. Everything was
                    ' saved just above, so when stop.torrent is removed the next scan re-reads
                    ' each file with its saved status, and started torrents are started again.
                    numberOfTorrents = 0
                    ShowStatus("")
                    ShowSimpleMessage(RegionaliseText("main10", "Processing is stopped by a stop.torrent file in folder") & ": " & btFolder.FullName, False)
                    currentHelpContext = "helpStoppedTorrent"
                End If
                Exit For
            Else
                ReDim Preserve theseTorrentFiles(maxTorrents)
                theseTorrentFiles(maxTorrents) = fi
                maxTorrents += 1
            End If
        Next

        If stopFileFound Then
            ' Nothing more to do while the stop.torrent file is present
        ElseIf haveNewTorrents Then
            ' With no torrents the message replaces the whole screen on every scan. With torrents,
            ' only a status line is shown, and only once while noNewTorrents stays set.
            If Not noNewTorrents Then
                If numberOfTorrents = 0 Then
                    ShowSimpleMessage(RegionaliseText("main12", "Processing is suspended by a nonew.torrent file in folder") & ": " & btFolder.FullName, False)
                    currentHelpContext = "noNewTorrents"
                Else
                    ShowStatus(RegionaliseText("main11", "Not accepting new torrents for now"))
                    noNewTorrents = True
                End If
            End If
        Else
            ' Make sure no new torrent is notified if we get a nonew.torrent again
            If noNewTorrents Then ShowStatus("")
            ' Reaching here means neither control file is present, so both suspension flags are
            ' cleared.
            stopTheClient = False
            noNewTorrents = False
            ' Bubble sort by CreationTime, oldest first, so queued torrents start in the order
            ' their files arrived. Files with equal times keep their directory order, because only
            ' strictly later entries are swapped.
            If maxTorrents > 1 Then
                'Sort the files by date created
                Dim swapsMade As Boolean = True
                Do While swapsMade
                    swapsMade = False
                    For i As Integer = 0 To maxTorrents - 2
                        If theseTorrentFiles(i).CreationTime > theseTorrentFiles(i + 1).CreationTime Then
                            Dim hold As IO.FileInfo = theseTorrentFiles(i)
                            theseTorrentFiles(i) = theseTorrentFiles(i + 1)
                            theseTorrentFiles(i + 1) = hold
                            swapsMade = True
                        End If
                    Next
                Loop
            End If

            Dim showTorrent As Integer = -1

            For i As Integer = 0 To maxTorrents - 1
                'Check against existing torrent list
                Dim haveSeenTorrent = False
                For j As Integer = 0 To numberOfTorrents - 1
                    ' Matching is by file name only. A file dropped again under the name of a
                    ' deleted entry is ignored while the program runs.
                    If myTorrents(j).torrentFileName = theseTorrentFiles(i).Name Then
                        haveSeenTorrent = True
                        Exit For
                    End If
                Next
                If Not haveSeenTorrent Then
                    ' Use the structure to store the information

                    ReDim Preserve myTorrents(numberOfTorrents)

                    ' The new entry sits at index numberOfTorrents but is counted only when the
                    ' count is raised at the end of this block. An early Exit For leaves it
                    ' uncounted, and the next ReDim reuses the slot.
                    Dim newEntry As Integer = numberOfTorrents

                    myTorrents(newEntry).uploadedBytes = 0
                    myTorrents(newEntry).downloadedBytes = 0
                    myTorrents(newEntry).showingPage = 0
                    'Averaging list
                    myTorrents(newEntry).ticksToDate = 0
                    myTorrents(newEntry).averageDownloadRateToDate = 0
                    myTorrents(newEntry).averageUploadRateToDate = 0
                    ' Reset the TicksOfZeroRate 
                    myTorrents(newEntry).ticksOfLowUploadRate = 0
                    myTorrents(newEntry).ticksOfLowDownloadrate = 0
                    ' Also disable the averaging 
                    myTorrents(newEntry).timeOfLastTick = Nothing

                    myTorrents(newEntry).torrentFileName = theseTorrentFiles(i).Name

                    'First and restarted - we note but don't do anything with it at this point
                    Dim existingSettings As New TorrentSetting(theseTorrentFiles(i).Name, tfbSettings)

                    ' The values saved under this file name are restored, so after a restart the
                    ' counters, times and status carry on.
                    With myTorrents(numberOfTorrents)
                        .status = existingSettings.Status
                        .firstStarted = existingSettings.FirstStarted
                        .startTime = existingSettings.StartTime
                        .finishTime = existingSettings.FinishTime
                        .uploadedBytes = existingSettings.UploadedBytes
                        .downloadedBytes = existingSettings.DownloadedBytes
                        .uploadedBytesAtStart = existingSettings.UploadedBytes
                        .downloadedBytesAtStart = existingSettings.DownloadedBytes
                        .problemFound = existingSettings.ProblemFound
                        .numberOfFiles = existingSettings.NumberOfFiles
                        .downloadName = existingSettings.DownloadName
                        .elapsedtime = existingSettings.ElapsedTime
                        .seedingFinishTime = existingSettings.SeedingFinishTime
                        .elapsedToFinishDownloading = existingSettings.ElapsedToFinishDownloading
                        .elapsedToFinishSeeding = existingSettings.ElapsedToFinishSeeding

                        ' Invalid, Finished and Cancelled entries are kept as saved and not
                        ' started. Any other status is started or queued.
                        If myTorrents(numberOfTorrents).status = "Invalid" Then

                        ElseIf myTorrents(numberOfTorrents).status = "Finished" Then

                        ElseIf myTorrents(numberOfTorrents).status = "Cancelled" Then

                        ElseIf ActiveDownloads(True) >= maximumConcurrentDownloads Then
                            ' Waiting is never written to the settings, so a queued torrent keeps
                            ' whatever status it had saved before.
                            .status = "Waiting"
                            ' Otherwise the maximum % is the percentage downloaded at the time we actually start.
                            ' Note that this status is always set, so the 0 really means Not Set!
                            .completionAtStart = 0
                        Else
                            Try
                                StartTorrent(numberOfTorrents)
                                .status = "Started"
                            Catch ex As Exception
                                ' On error 57 the loop ends without counting this entry, so the
                                ' file is tried again on a later scan. Any other error marks the
                                ' entry Invalid and saves it with the message.
                                If Err.Number = 57 Then
                                    ' Device I/O Error - loses the connection
                                    Exit For
                                Else
                                    .problemFound = ex.Message
                                    .status = "Invalid"
                                    .torrentFileName = theseTorrentFiles(i).Name
                                End If
                            End Try
                            SaveTorrentDataToSettings(numberOfTorrents)
                            tfbSettings.SaveUserSettings()
                        End If
                    End With

                    ' The first torrent added in this scan is the one shown afterwards.
                    If showTorrent = -1 Then showTorrent = numberOfTorrents

                    numberOfTorrents += 1

                End If
            Next

            If numberOfTorrents = 0 Then
                ShowLookingFor()
                CheckFolderTimer.Interval = 5000
            Else
                If showTorrent <> -1 Then
                    SpreadLimits()
                    tfbSettings.SaveUserSettings()
                    ShowAndLogTorrent(showTorrent, True, True)
                End If
            End If
        End If

        ' Re/set the timers unless already enabled due to a previous torrent existing!
        With UpdateScreenTimer
            ' The display timer starts on the first scan even when there are no torrents;
            ' ShowAndLogTorrent returns at once in that case.
            If Not .Enabled Then
                .Interval = displayUpdateInterval * 1000
                .Enabled = True
            End If
        End With

        ' Every later scan waits checkFolderInterval seconds (30 by default). The first scan was
        ' set to one second in Main_Activated.
        CheckFolderTimer.Interval = tfbSettings.GetIntegerUserSetting("checkFolderInterval", 30) * 1000

        ' Re-enable the Check Folder Timer
        CheckFolderTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' Creates the manager on first start and reuses it on every restart. Upload slots and maximum
    ''' connections from the settings therefore apply only when the manager is made; SpreadLimits
    ''' sets the rates afterwards. Torrent.Load throws for a missing or unreadable file, and callers
    ''' that wrap this in Try mark the entry Invalid.
    ''' </summary>
    Private Sub StartTorrent(ByVal TorrentId As Integer)
        Dim t As Torrent = Nothing
        Dim tManager As TorrentManager
        Dim tSettings As MonoTorrent.Client.TorrentSettings

        Dim whichTorrent As Integer = TorrentId

        If myTorrents(whichTorrent).torrentManager Is Nothing Then
            t = Torrent.Load(IO.Path.Combine(btFolder.FullName, myTorrents(TorrentId).torrentFileName))

            tSettings = New MonoTorrent.Client.TorrentSettings(numberOfUploadSlots, maximumConnections, maximumDownloadRate, maximumUploadRate, False)

            tManager = New TorrentManager(t, IO.Path.Combine(torrentFolder, "Downloads"), tSettings)
            engine.Register(tManager)

            myTorrents(whichTorrent).torrentManager = tManager

        End If

        myTorrents(whichTorrent).torrentManager.Start()

        ' We set the start time (including each time the torrent is re-started)
        If myTorrents(whichTorrent).finishTime = Nothing Then
            ' A finishTime of Nothing (DateTime.MinValue) means the download has not finished. A
            ' finished torrent that is restarted for seeding keeps its old startTime.
            myTorrents(whichTorrent).startTime = Now()
            ' First started only stores the very first start
            ' and is preserved from version to version
            If myTorrents(whichTorrent).firstStarted = Nothing OrElse myTorrents(whichTorrent).downloadedBytes = 0 _
                 Then myTorrents(whichTorrent).firstStarted = myTorrents(whichTorrent).startTime
        End If
        ' The status is set only after Start returns, so when Load or Start throws, the caller
        ' still sees the earlier status and can overwrite it with Invalid.
        myTorrents(whichTorrent).status = "Started"
        ' numberOfFiles and downloadName come from the torrent metadata and are saved.
        ' DeleteTorrent and the completion copy rely on them to find the content under Downloads.
        myTorrents(whichTorrent).numberOfFiles = myTorrents(whichTorrent).torrentManager.Torrent.Files.Length
        myTorrents(whichTorrent).downloadName = myTorrents(whichTorrent).torrentManager.Torrent.Name
    End Sub

    ''' <summary>
    ''' Runs every displayUpdateInterval seconds, 10 by default. It accumulates elapsed time,
    ''' updates byte totals and low-rate counters, and reacts to state changes. It then resuscitates
    ''' stalled downloads, stops seeding, starts waiting torrents, refreshes the screen, writes logs
    ''' and saves progress. The tick counters set the real durations: resuscitateAfterLowDLRate 45
    ''' at 10 seconds per tick is 450 seconds of low download rate.
    ''' </summary>
    Private Sub UpdateScreenTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpdateScreenTimer.Tick
        ' Get the status of the BT process
        ' Update the screen
        ' Handle any writes to save torrent progress, also cleanup of expired torrents
        ' Set a flag while we are operating
        Dim changedStatus As Boolean = False
        ' Show that we are processing this routine
        ' as the interface stops and starts so frequently
        ' that events are being raised when this still is busy
        processingTorrents = True
        ' Disable the UpdateScreenTimer while we are working
        UpdateScreenTimer.Enabled = False

        ' Handle Average rates
        ' Do the Limits
        ' And the stop when finished, or resusciation if too long without progress
        For TorrentNumber As Integer = 0 To numberOfTorrents - 1
            ' Only Started torrents are driven here. Every other status stays as it is until a
            ' user action or the waiting queue changes it.
            If myTorrents(TorrentNumber).status = "Started" Then
                Dim whichTorrent As Integer = TorrentNumber
                Dim currentState As TorrentState = myTorrents(whichTorrent).torrentManager.State

                ' For Averaging we track time elapsed since each tick (checking on screen, and during downloading)
                If myTorrents(whichTorrent).timeOfLastTick <> Nothing Then myTorrents(whichTorrent).elapsedtime += CInt(DateTime.Now.Subtract(myTorrents(whichTorrent).timeOfLastTick).TotalMilliseconds)
                ' The time added just above is in milliseconds and covers only the gap since the
                ' previous tick, for example 10000 for ticks at 10:00:00 and 10:00:10.
                ' SettingsAfterStart and the resume handling in WndProc set timeOfLastTick to
                ' Nothing, so a stop or a sleep adds nothing.
                myTorrents(whichTorrent).timeOfLastTick = Now()

                ' Average upload rate to date calculations
                myTorrents(whichTorrent).latestUploadRate = myTorrents(whichTorrent).torrentManager.Monitor.UploadSpeed
                ' Upload rate too low for a period
                If lowUploadRate <> 0 AndAlso myTorrents(whichTorrent).latestUploadRate < lowUploadRate Then
                    ' A lowUploadRate of 0 switches this check off and keeps the counter at 0. The
                    ' counter only counts consecutive low ticks: a single tick at or above the
                    ' threshold resets it.
                    myTorrents(whichTorrent).ticksOfLowUploadRate += 1
                Else
                    myTorrents(whichTorrent).ticksOfLowUploadRate = 0
                End If

                ' Average download rate to date calculations
                myTorrents(whichTorrent).latestDownloadRate = myTorrents(whichTorrent).torrentManager.Monitor.DownloadSpeed
                ' Download rate too low for a period
                If lowDownloadRate <> 0 AndAlso myTorrents(whichTorrent).latestDownloadRate < lowDownloadRate Then
                    myTorrents(whichTorrent).ticksOfLowDownloadrate += 1
                Else
                    myTorrents(whichTorrent).ticksOfLowDownloadrate = 0
                End If

                ' I have elected to store the absolute value of the downloaded and uploaded bytes, adding
                ' each to the totals we recorded when the torrent was originally stopped and restarted.
                myTorrents(whichTorrent).downloadedBytes = myTorrents(whichTorrent).downloadedBytesAtStart + _
                                    myTorrents(whichTorrent).torrentManager.Monitor.DataBytesDownloaded
                ' SettingsAfterStart snapshots the all-time totals into the AtStart fields at
                ' every start. Adding the manager's monitor counts to them gives the totals that
                ' are saved and used for the share ratio.
                myTorrents(whichTorrent).uploadedBytes = myTorrents(whichTorrent).uploadedBytesAtStart + _
                                    myTorrents(whichTorrent).torrentManager.Monitor.DataBytesUploaded

                ' Only react to a change of state when the torrent is not paused
                If myTorrents(whichTorrent).lastTorrentStatus <> currentState.ToString AndAlso currentState <> TorrentState.Paused Then

                    ' A change from Downloading to Seeding marks the download as finished.
                    ' finishTime is set only the first time, so a later restart keeps the original
                    ' finish time and elapsedToFinishDownloading (elapsedtime / 1000, in seconds).
                    ' Paused ticks never overwrite lastTorrentStatus, so a pause in the middle
                    ' does not hide this change. A torrent that goes from Hashing straight to
                    ' Seeding does not pass this test and gets no copy.
                    If currentState = TorrentState.Seeding And myTorrents(whichTorrent).lastTorrentStatus = "Downloading" Then
                        Add2TorrentLog(TorrentNumber, "Torrent started seeding")
                        ' Set the elapsed to finish download emtime
                        If myTorrents(whichTorrent).finishTime = Nothing Then
                            myTorrents(whichTorrent).finishTime = Now()
                            myTorrents(whichTorrent).elapsedToFinishDownloading = myTorrents(whichTorrent).elapsedtime / 1000
                        End If
                        ' This section is where a file is no longer being downloaded but is being transferred
                        ' In this case we need to copy the item either to the final location or the default one
                        If myTorrents(whichTorrent).numberOfFiles > 1 Then
                            ' A multi-file torrent is a folder under Downloads named downloadName.
                            ' The copy runs only when that name resolves inside both the Downloads
                            ' folder and the completed folder, so a name such as ..\x reads and
                            ' writes nothing outside them.
                            If Not IsInsideFolder(IO.Path.Combine(torrentFolder, "Downloads"), myTorrents(whichTorrent).downloadName) OrElse _
                                    Not IsInsideFolder(completedTorrentFolder, myTorrents(whichTorrent).downloadName) Then
                                ' The download name does not lie within the download folders
                            Else
                            Try
                                ' Existing files at the target are overwritten. The content also
                                ' stays in Downloads, where the manager keeps seeding from it.
                                FileIO.FileSystem.CopyDirectory(IO.Path.Combine(IO.Path.Combine(torrentFolder, "Downloads"), myTorrents(whichTorrent).downloadName), _
                                        IO.Path.Combine(completedTorrentFolder, myTorrents(whichTorrent).downloadName), True)
                            Catch ex As Exception
                                ' An exception thrown out of this tick reaches
                                ' HandleThreadException, which logs it and ends the program, so a
                                ' failed copy closes the client.
                                Throw New Exception("Problem copying directory: " & IO.Path.Combine(IO.Path.Combine(torrentFolder, "Downloads"), myTorrents(whichTorrent).downloadName) & " to: " & _
                                                IO.Path.Combine(completedTorrentFolder, myTorrents(whichTorrent).downloadName) & vbCrLf & _
                                                "Problem is: " & ex.Message)
                            End Try
                            End If
                        Else
                            Dim downloadedFile As New System.IO.FileInfo(IO.Path.Combine(IO.Path.Combine(torrentFolder, "Downloads"), myTorrents(whichTorrent).torrentManager.Torrent.Name))
                            ' The completedDownLoadLocations lookup is keyed by the extension
                            ' without its dot: film.mkv looks up mkv. An empty result falls back
                            ' to completedTorrentFolder.
                            Dim saveFileLocation As String = tfbSettings.LookupValue("completedDownLoadLocations", downloadedFile.Extension.Replace(".", ""))
                            If saveFileLocation = "" Then saveFileLocation = completedTorrentFolder
                            If Not IsInsideFolder(IO.Path.Combine(torrentFolder, "Downloads"), myTorrents(whichTorrent).torrentManager.Torrent.Name) OrElse _
                                    Not IsInsideFolder(saveFileLocation, myTorrents(whichTorrent).torrentManager.Torrent.Name) Then
                                ' The file name does not lie within the download folders
                            Else
                            Try
                                FileIO.FileSystem.CopyFile(IO.Path.Combine(IO.Path.Combine(torrentFolder, "Downloads"), myTorrents(whichTorrent).torrentManager.Torrent.Name), _
                                   IO.Path.Combine(saveFileLocation, myTorrents(whichTorrent).torrentManager.Torrent.Name), True)
                            Catch ex As Exception
                                Throw New Exception("Problem copying file: " & IO.Path.Combine(IO.Path.Combine(torrentFolder, "Downloads"), myTorrents(whichTorrent).torrentManager.Torrent.Name) & " to: " & _
                                                IO.Path.Combine(saveFileLocation, myTorrents(whichTorrent).torrentManager.Torrent.Name) & vbCrLf & _
                                                "Problem is: " & ex.Message)
                            End Try
                            End If
                        End If
                    ElseIf currentState = TorrentState.Downloading Then
                        ' Downloading has started. Note the completion at this point.
                        myTorrents(whichTorrent).completionAtStart = myTorrents(whichTorrent).torrentManager.Progress
                    End If
                    ' Need to set the lasttorrentstatus to the current one before we recall
                    ' the limits, otherwise it gets called again
                    myTorrents(whichTorrent).lastTorrentStatus = currentState.ToString
                    ' Respread the limits between the remaining torrents
                    ' Needed as otherwise we do not get a total spread of the limit available
                    ' if one of them stops downloading or starts uploading
                    SpreadLimits()
                End If

                ' Handle automated resuscitation if zero download rate when the torrent is downloading
                If currentState = TorrentState.Downloading Then
                    ' We use it to copy the progress at the time we started to download into the completionAtStart variable
                    ' which is then subtracted from the progress to give the amount we have downloaded
                    ' (The progress set by the torrent manager includes
                    ' the amount already downloaded when we resume a torrent. The number we eventually want
                    ' to show is the progress minus what was shown when the torrent had been connected,
                    ' hash-checked and was about to download.)
                    If myTorrents(whichTorrent).completionAtStart = 0 AndAlso myTorrents(whichTorrent).torrentManager.Progress <> 0 Then
                        ' A completionAtStart of 0 means not yet recorded. It is filled on the
                        ' first Downloading tick with non-zero Progress. A download that really
                        ' begins at 0% keeps it at 0, and the completion estimate, which needs a
                        ' non-zero start, stays hidden.
                        myTorrents(whichTorrent).completionAtStart = myTorrents(whichTorrent).torrentManager.Progress
                    End If
                    ' Stops and restarts the same manager once the download rate has been low for
                    ' resuscitateAfterLowDLRate consecutive ticks. SettingsAfterStart then zeroes
                    ' the counter so the count starts again.
                    If myTorrents(whichTorrent).ticksOfLowDownloadrate >= resuscitateAfterLowDLRate Then
                        Add2TorrentLog(TorrentNumber, "Torrent resuscitated automatically")
                        myTorrents(whichTorrent).torrentManager.Stop()
                        Try
                            StartTorrent(TorrentNumber)
                        Catch ex As Exception
                            myTorrents(whichTorrent).problemFound = ex.Message
                            myTorrents(whichTorrent).status = "Invalid"
                        End Try
                        If myTorrents(whichTorrent).status = "Started" Then SettingsAfterStart(TorrentNumber)
                        SpreadLimits()
                        SaveTorrentDataToSettings(TorrentNumber)
                        tfbSettings.SaveUserSettings()
                    End If
                ElseIf currentState = TorrentState.Seeding Then
                    ' When we are seeding then track the amount uploaded to downloaded, and the current upload rate
                    Dim shareRatio As Integer = 0
                    If myTorrents(whichTorrent).downloadedBytes <> 0 Then
                        ' Integer percentage of uploaded to downloaded bytes, rounded on
                        ' assignment. 150 MB up on 100 MB down gives 150, which meets the default
                        ' stopSeedingAtRatio of 100. With nothing downloaded the ratio stays 0.
                        shareRatio = myTorrents(whichTorrent).uploadedBytes / myTorrents(whichTorrent).downloadedBytes * 100
                    End If

                    ' Seeding ends either at the ratio target or after stopSeedingAfterLowULRate
                    ' consecutive low-upload ticks. Both end in Finished, which is saved, and
                    ' folder scans in later runs do not start a Finished torrent.
                    If shareRatio >= stopSeedingAtRatio OrElse myTorrents(whichTorrent).ticksOfLowUploadRate >= stopSeedingAfterLowULRate Then
                        Add2TorrentLog(TorrentNumber, "Torrent seeding stopped after a period of low upload rates")
                        myTorrents(whichTorrent).torrentManager.Stop()
                        myTorrents(whichTorrent).status = "Finished"
                        ' Set the elapsed to finish seeding time
                        myTorrents(whichTorrent).elapsedToFinishSeeding = myTorrents(whichTorrent).elapsedtime / 1000
                        myTorrents(whichTorrent).seedingFinishTime = Now()
                        ' Finished is not Started, so without this flag the save pass would skip
                        ' the torrent.
                        myTorrents(whichTorrent).forceSettingsSave = True
                        changedStatus = True
                        SpreadLimits()
                        ShowAndLogTorrent(TorrentNumber, True, False)
                    End If
                End If
            End If
        Next

        ' Hashing and Downloading torrents hold a slot and seeds do not, so a torrent that started
        ' seeding in the loop above frees its slot on this same tick.
        Dim downloadSlotsAvailable As Integer = maximumConcurrentDownloads - ActiveDownloads(True)
        ' Check for any torrents waiting
        If downloadSlotsAvailable > 0 Then
            ' If so start them and log them
            For i As Integer = 0 To numberOfTorrents - 1
                ' Waiting torrents start in list order, which is the order their files were added,
                ' oldest creation time first within one scan.
                If myTorrents(i).status = "Waiting" Then
                    Try
                        StartTorrent(i)
                    Catch ex As Exception
                        myTorrents(i).problemFound = ex.Message
                        myTorrents(i).status = "Invalid"
                    End Try
                    changedStatus = True
                    myTorrents(i).forceSettingsSave = True
                    downloadSlotsAvailable -= 1
                    If downloadSlotsAvailable <= 0 Then Exit For
                End If
            Next
        End If

        ' Without logging only the shown torrent is refreshed, so only it gains averaging samples.
        ' The averages of the others advance only when they are displayed.
        If Not isLogging Then
            ' If we are not logging, we still need to update the screen (because we ar enot captiuring interaction)
            ShowAndLogTorrent(showingTorrent, True, False)
        Else
            ' If we are logging, then we need to take account of both an update of the screen (for interaction) and
            ' if we are only logging so that we do not store the data for the showing torrent twice
            displayUpdatesSinceLastLog += 1
            ' Every logProgressInterval display ticks (3 by default, so 30 seconds at 10-second
            ' ticks) each started torrent writes one progress line. The shown torrent is displayed
            ' and logged in one call, so it gets one line and one averaging sample on those ticks.
            If displayUpdatesSinceLastLog >= logProgressInterval Then
                For i As Integer = 0 To numberOfTorrents - 1
                    If i = showingTorrent Then
                        ShowAndLogTorrent(i, True, True)
                    Else
                        If myTorrents(i).status = "Started" Then ShowAndLogTorrent(i, False, True)
                    End If
                Next
                displayUpdatesSinceLastLog = 0
            Else
                ShowAndLogTorrent(showingTorrent, True, False)
            End If
        End If

        ' Need to record progress after a number of displays
        ' Saving heavily writes to the non-password protected torrent information file
        displayUpdatesSinceLastSave += 1
        ' Saves every saveProgressInterval display ticks (6 by default, about a minute at 10
        ' seconds), or at once after a status change. Only Started torrents and those flagged with
        ' forceSettingsSave are written. The flag is cleared on every torrent either way.
        If displayUpdatesSinceLastSave >= saveProgressInterval OrElse changedStatus Then
            ' Save state for those that are downloading (actively) and those marked as requiring to be saved
            Dim actuallySaved As Boolean = False
            For x As Integer = 0 To numberOfTorrents - 1
                If myTorrents(x).forceSettingsSave OrElse myTorrents(x).status = "Started" Then
                    SaveTorrentDataToSettings(x)
                    actuallySaved = True
                End If
                myTorrents(x).forceSettingsSave = False
            Next
            ' The settings file is rewritten only when at least one torrent record changed.
            If actuallySaved Then tfbSettings.SaveUserSettings()
            displayUpdatesSinceLastSave = 0
        End If

        'Reenable the UpdateScreentimer
        UpdateScreenTimer.Enabled = True
        ' Cleared last. The stop.torrent handling in CheckFolderTimer_Tick leaves the stop to a
        ' later scan while this flag is set.
        processingTorrents = False
    End Sub


    ''' <summary>
    ''' Writes one torrent's record, keyed by its .torrent file name, into tfbSettings; the caller
    ''' must still call SaveUserSettings to write the file. Waiting and Deleted are never written,
    ''' so the last saved status stands for them.
    ''' </summary>
    Private Sub SaveTorrentDataToSettings(ByVal TorrentNumber As Integer)
        If myTorrents(TorrentNumber).status <> "Waiting" AndAlso myTorrents(TorrentNumber).status <> "Deleted" Then
            With New TorrentSetting(myTorrents(TorrentNumber).torrentFileName, tfbSettings)
                .UploadedBytes = myTorrents(TorrentNumber).uploadedBytes
                .DownloadedBytes = myTorrents(TorrentNumber).downloadedBytes
                .FirstStarted = myTorrents(TorrentNumber).firstStarted
                .StartTime = myTorrents(TorrentNumber).startTime
                .FinishTime = myTorrents(TorrentNumber).finishTime
                .Status = myTorrents(TorrentNumber).status
                .NumberOfFiles = myTorrents(TorrentNumber).numberOfFiles
                .DownloadName = myTorrents(TorrentNumber).downloadName
                .ElapsedTime = myTorrents(TorrentNumber).elapsedtime
                .ElapsedToFinishDownloading = myTorrents(TorrentNumber).elapsedToFinishDownloading
                .ElapsedToFinishSeeding = myTorrents(TorrentNumber).elapsedToFinishSeeding
                .ProblemFound = myTorrents(TorrentNumber).problemFound
                .SeedingFinishTime = myTorrents(TorrentNumber).seedingFinishTime
                .Save()
            End With
        End If

    End Sub

    ''' <summary>
    ''' Runs every 30 seconds, the interval set in the designer. SetThreadExecutionState with
    ''' ES_SYSTEM_REQUIRED alone resets the system idle timer only once, so the call must be
    ''' repeated. One call per tick is enough, hence the early exits. Hashing counts as downloading.
    ''' </summary>
    Private Sub PreventSleepTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PreventSleepTimer.Tick
        For i As Integer = 0 To numberOfTorrents - 1
            If myTorrents(i).status = "Started" Then
                If myTorrents(i).torrentManager.State = TorrentState.Hashing OrElse myTorrents(i).torrentManager.State = TorrentState.Downloading Then
                    If stayAwakeWhileDownloading Then
                        ' ES_SYSTEM_REQUIRED Asks the system to be turned on
                        SetThreadExecutionState(ES_SYSTEM_REQUIRED)
                        Exit Sub
                    End If
                ElseIf myTorrents(i).torrentManager.State = TorrentState.Seeding Then
                    If stayAwakeWhileSeeding Then
                        SetThreadExecutionState(ES_SYSTEM_REQUIRED)
                        Exit Sub
                    End If
                End If
            End If
        Next

    End Sub


    ''' <summary>
    ''' Maintains myPeers, which ShowAndLogTorrent walks for the swarm figures. Events without a
    ''' PeerID are ignored.
    ''' </summary>
    Private Sub ConnectionManager_PeerConnected(ByVal sender As Object, ByVal e As PeerConnectionEventArgs)
        If e.PeerID Is Nothing Then Exit Sub
        SyncLock myPeers
            myPeers.Add(e.PeerID)
        End SyncLock
    End Sub

    Private Sub ConnectionManager_PeerDisconnected(ByVal sender As Object, ByVal e As PeerConnectionEventArgs)
        If e.PeerID Is Nothing Then Exit Sub
        SyncLock myPeers
            Try
                myPeers.Remove(e.PeerID)
            Catch ex As Exception

            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' messageCount is reported only in the progress log. The torrent is found by comparing the
    ''' sender with each started torrent's manager; if none matches, the change is dropped.
    ''' </summary>
    Private Sub ConnectionManager_PeerMessageTransferred(ByVal sender As Object, ByVal e As PeerMessageEventArgs)
        ' Monitor Request Messages (taken from Mentalis version of Monotorrent dot net 3.5 soluition testclient)
        ' Monitor whether this is a Piece Request message or a Piece Cancel message
        ' This is now done with Request messages only, and by using cancel message as there is a bug in the
        ' counting at the moment (Request messages might be processed twice!)
        Dim AddValue As Integer = 0
        If TypeOf e.Message Is MonoTorrent.Client.PeerMessages.RequestMessage _
                AndAlso e.Direction = MonoTorrent.Common.Direction.Outgoing Then
            AddValue = 1
        ElseIf TypeOf e.Message Is MonoTorrent.Client.PeerMessages.RequestMessage _
                AndAlso e.Direction = MonoTorrent.Common.Direction.Incoming Then
            AddValue = -1
        ElseIf TypeOf e.Message Is MonoTorrent.Client.PeerMessages.ChokeMessage _
                AndAlso e.Direction = MonoTorrent.Common.Direction.Incoming Then
            AddValue = e.ID.AmRequestingPiecesCount
        ElseIf TypeOf e.Message Is MonoTorrent.Client.PeerMessages.CancelMessage _
                AndAlso e.Direction = MonoTorrent.Common.Direction.Outgoing Then
            AddValue = -1
        End If
        If AddValue <> 0 Then
            ' Add or subtract the number of requests
            For i As Integer = 0 To numberOfTorrents - 1
                If myTorrents(i).status = "Started" AndAlso myTorrents(i).torrentManager.Equals(CType(sender, TorrentManager)) Then
                    myTorrents(i).messageCount += AddValue
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Hashing counts as downloading, so a torrent still checking its data holds one of the
    ''' maximumConcurrentDownloads slots.
    ''' </summary>
    Private Function ActiveDownloads(ByVal Downloading As Boolean) As Integer
        ' Counts either:
        ' Downloading =  false - number of torrents that are started (could be downloading, restarting, checking etc.)
        ' Downloading = true - number that are downloading or hashing
        ActiveDownloads = 0
        For i As Integer = 0 To numberOfTorrents - 1
            If myTorrents(i).status = "Started" AndAlso Not Downloading Then
                ActiveDownloads += 1
            ElseIf myTorrents(i).status = "Started" Then
                If myTorrents(i).torrentManager.State = TorrentState.Downloading OrElse _
                            myTorrents(i).torrentManager.State = TorrentState.Hashing Then
                    ActiveDownloads += 1
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Waits for each started torrent to stop before disposing of the engine. Failures are ignored,
    ''' which also covers an engine that was never created because UPnP setup failed.
    ''' </summary>
    Private Sub ShutDownEngine()
        ' Stop the torrent processing and dispose of the engine (module level variable)

        'loop through torrents currently being downloaded
        For i As Integer = 0 To numberOfTorrents - 1
            'first check the torrent has been started
            If myTorrents(i).status = "Started" Then
                'and then stop it asynchronously and wait for the result
                Try
                    myTorrents(i).torrentManager.Stop().WaitOne()
                Catch ex As Exception

                End Try
            End If
        Next

        ' empty the Client Engine
        Try
            engine.Dispose()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the screen for one torrent, writes one progress log line for it, or both. Every
    ''' call for a torrent that is not Hashing or Paused adds one averaging sample. The averages
    ''' therefore follow how often this runs (display ticks, log ticks, key presses, tab changes),
    ''' not wall time. showingTorrent changes only when UpdateScreen is True, so log-only calls
    ''' leave the display where it was.
    ''' </summary>
    Private Sub ShowAndLogTorrent(ByVal TorrentNumber As Integer, ByVal UpdateScreen As Boolean, ByVal LogProgress As Boolean)
        '        Throws IO exceptions
        If myTorrents Is Nothing OrElse numberOfTorrents < 1 Then Exit Sub

        ' Since showAndLogTorrent can get called in two places, possibly at the same time
        ' if the torrent in UpdateScreen is the one in LogProgress (and is not stopped), we need to
        ' error the "other" one and try it again in a second or two (stops the title error too).
        updatingScreen = True

        ' We are handling here so do it!
        Dim myTorrent As Integer = TorrentNumber

        Dim nameToShow As String = myTorrents(myTorrent).torrentFileName
        ' Always update the top of the screen - error or otherwise
        Dim downloadPercentage As Double = 0
        Dim downloadSpeed As Double = 0
        Dim uploadSpeed As Double = 0
        Dim uploadAverageSpeed As Double = 0
        Dim availablePeers As Integer = 0
        Dim seedingPercentage As Double = 0
        Dim hashFails As Integer = 0

        ' Statuses other than Started show a single message instead of the tabs. These branches do
        ' not touch torrentManager, which may not exist for them.
        If myTorrents(myTorrent).status = "Waiting" Then
            labTorrentName.Text = nameToShow
            labMessage.Text = RegionaliseText("main20", "Waiting for current download(s) to complete")
            labMessage.Visible = True
            pnlTorrent.Visible = False
            btnYellow.Visible = True
            btnRed.Focus()
            currentHelpContext = "helpWaitingTorrent"
        ElseIf myTorrents(myTorrent).status = "Cancelled" Then
            labTorrentName.Text = nameToShow
            labMessage.Text = RegionaliseText("main9", "This download is cancelled")
            labMessage.Visible = True
            pnlTorrent.Visible = False
            btnYellow.Visible = True
            FocusOnRedIfNecessary()
            currentHelpContext = "helpCancelledTorrent"
        ElseIf myTorrents(myTorrent).status = "Deleted" Then
            labTorrentName.Text = nameToShow
            labMessage.Text = RegionaliseText("main19", "This download has been deleted")
            labMessage.Visible = True
            pnlTorrent.Visible = False
            btnYellow.Visible = False
            FocusOnRedIfNecessary()
            currentHelpContext = "helpDeletedTorrent"
        ElseIf myTorrents(myTorrent).status = "Finished" Then
            labTorrentName.Text = nameToShow
            labMessage.Text = RegionaliseText("main17", "This download finished at") & _
                        ": " & myTorrents(myTorrent).finishTime.ToShortDateString & _
                        " " & myTorrents(myTorrent).finishTime.ToShortTimeString
            If myTorrents(myTorrent).seedingFinishTime <> Nothing AndAlso myTorrents(myTorrent).seedingFinishTime <> myTorrents(myTorrent).finishTime Then
                labMessage.Text &= vbCrLf & RegionaliseText("main18", "Seeding finished at") & _
                        ": " & myTorrents(myTorrent).seedingFinishTime.ToShortDateString & _
                        " " & myTorrents(myTorrent).seedingFinishTime.ToShortTimeString
            End If
            If myTorrents(myTorrent).elapsedToFinishDownloading > 0 Then
                Dim swE As New StringBuilder(vbCrLf & RegionaliseText("basics15", "Downloading took") & ": ")
                ' Elapsed values are whole seconds. TimeSpan(0, 0, s) accepts more than 59
                ' seconds, so 3725 becomes 1 hour 2 minutes 5 seconds, shown as 1 hour 2 minutes.
                ShowTimeInterval(swE, New TimeSpan(0, 0, myTorrents(myTorrent).elapsedToFinishDownloading))
                labMessage.Text &= swE.ToString
            End If
            If myTorrents(myTorrent).elapsedToFinishSeeding > 0 Then
                Dim swE As New StringBuilder(vbCrLf & RegionaliseText("basics16", "Total time") & ": ")
                ShowTimeInterval(swE, New TimeSpan(0, 0, myTorrents(myTorrent).elapsedToFinishSeeding))
                labMessage.Text &= swE.ToString
            End If
            If myTorrents(myTorrent).firstStarted <> myTorrents(myTorrent).startTime Then
                labMessage.Text &= vbCrLf & RegionaliseText("main22", "Following restart at") & _
                            ": " & FormatDateTime(myTorrents(myTorrent).startTime, DateFormat.ShortDate) & _
                            " " & FormatDateTime(myTorrents(myTorrent).startTime, DateFormat.ShortTime)
                ' The completion at restart is mentioned only above 2%, so a restart near the
                ' beginning is not reported as partial.
                If myTorrents(myTorrent).completionAtStart > 2 Then
                    labMessage.Text &= vbCrLf & RegionaliseText("main23", "while") & " " & myTorrents(myTorrent).completionAtStart.ToString("#,##0.00") & "% " & RegionaliseText("torrent10", "complete")
                End If

                If myTorrents(myTorrent).averageDownloadRateToDate > 0 OrElse myTorrents(myTorrent).averageUploadRateToDate > 0 Then labMessage.Text &= "..."
            End If
            If myTorrents(myTorrent).averageDownloadRateToDate > 0 Then labMessage.Text &= vbCrLf & _
                        RegionaliseText("main15", "Average download speed") & ": " & myTorrents(myTorrent).averageDownloadRateToDate.ToString("#,##0.00")
            If myTorrents(myTorrent).averageUploadRateToDate > 0 Then labMessage.Text &= vbCrLf & _
                        RegionaliseText("main16", "Average upload speed") & ": " & myTorrents(myTorrent).averageUploadRateToDate.ToString("#,##0.00")


            labMessage.Visible = True
            pnlTorrent.Visible = False
            btnYellow.Visible = True
            FocusOnRedIfNecessary()
            currentHelpContext = "helpFinishedTorrent"
        ElseIf myTorrents(myTorrent).status = "Invalid" Then
            labTorrentName.Text = nameToShow
            labMessage.Text = RegionaliseText("main6", "This download is invalid") & vbCrLf & vbCrLf & RegionaliseText("main7", "Problem is") & ": " & myTorrents(myTorrent).problemFound
            labMessage.Visible = True
            pnlTorrent.Visible = False
            btnYellow.Visible = True
            FocusOnRedIfNecessary()
            currentHelpContext = "helpInvalidTorrent"
        Else

            downloadPercentage = myTorrents(myTorrent).torrentManager.Progress

            ' Leave out of the averages the time-spans where the torrent is hashing or paused
            If myTorrents(myTorrent).torrentManager.State <> TorrentState.Hashing AndAlso myTorrents(myTorrent).torrentManager.State <> TorrentState.Paused Then
                myTorrents(myTorrent).ticksToDate += 1

                uploadSpeed = myTorrents(myTorrent).latestUploadRate
                ' Running mean over samples: an average of 10 after 3 samples and a new rate of 30
                ' gives (10 * 3 + 30) / 4 = 15.
                myTorrents(myTorrent).averageUploadRateToDate = (myTorrents(myTorrent).averageUploadRateToDate * (myTorrents(myTorrent).ticksToDate - 1) + uploadSpeed) / myTorrents(myTorrent).ticksToDate
                ' The download average is frozen while seeding, so it keeps describing the
                ' download phase.
                If myTorrents(myTorrent).torrentManager.State <> TorrentState.Seeding Then
                    downloadSpeed = myTorrents(myTorrent).latestDownloadRate
                    myTorrents(myTorrent).averageDownloadRateToDate = (myTorrents(myTorrent).averageDownloadRateToDate * (myTorrents(myTorrent).ticksToDate - 1) + downloadSpeed) / myTorrents(myTorrent).ticksToDate
                End If

            End If

            hashFails = myTorrents(myTorrent).torrentManager.HashFails

            ' Count peers thta are available to download (could be slow because the tracker is busy?
            availablePeers = myTorrents(myTorrent).torrentManager.Peers.Available

            ' Create the log entry if we are logging
            If LogProgress AndAlso isLogging OrElse UpdateScreen Then

                ' AndAlso binds tighter than OrElse in the test above. This block runs when the
                ' screen is updated, or when a log line is wanted and logging is on.
                Dim seedingConnectionsCount As Integer = 0
                Dim leechingConnectionsCount As Integer = 0

                Dim seedingRequestsCount As Integer = 0
                Dim leechingRequestsCount As Integer = 0


                ' Peers (551 bit torrents = 300+ connections!)
                ' Create a branch here to show the screen if we are not logging progress for this torrent
                ' Seeds are now deemed complete.  I did have a measure of seeds as 99% or higher, or torrentstate is
                ' SEEDING but with the seeds clogging my upload slots and demanding higher download speeds (+5kbps)
                ' I have decided to look at interested and I suppose we ascertain the number of seeds that are probably
                ' uploading at the moment by the length of my upload queue.
                'Seeds
                Dim seedingCount As Integer = 0
                Dim seedsInteresting As Integer = 0
                Dim seedsUnchoking As Integer = 0

                'Leeches
                Dim leechingCount As Integer = 0
                Dim leechInteresting As Integer = 0
                Dim leechUnchoking As Integer = 0

                'If the complete connections we have are interested
                Dim peersInterested As Integer = 0
                Dim peersUnchoking As Integer = 0
                Dim peersRequestingCount As Integer = 0

                Dim peerProgress As Double = 0
                Dim peerCount As Integer = 0
                Dim maxPeerProgress As Double = 0

                ' myPeers holds connected peers of every torrent, so each entry is filtered by its
                ' TorrentManager. The Nothing and IsValid checks drop entries that no longer stand
                ' for a live connection.
                ' The engine's threads change the list, so it is walked in a copy taken under
                ' the same lock as their changes.
                Dim peers() As PeerId
                SyncLock myPeers
                    peers = myPeers.ToArray
                End SyncLock
                For i As Integer = 0 To peers.Length - 1

                    If peers(i) IsNot Nothing Then
                        SyncLock peers(i)
                            Dim thisPeer As PeerId = peers(i)

                            If thisPeer.IsValid AndAlso thisPeer.TorrentManager.Equals(myTorrents(TorrentNumber).torrentManager) Then
                                'check whether the peer is a seeder or leecher
                                If thisPeer.IsSeeder Then seedingCount += 1
                                If thisPeer.IsSeeder AndAlso thisPeer.AmInterested Then seedsInteresting += 1
                                If thisPeer.IsSeeder AndAlso thisPeer.AmInterested AndAlso Not thisPeer.IsChoking Then seedsUnchoking += 1
                                If thisPeer.IsSeeder Then seedingRequestsCount += thisPeer.AmRequestingPiecesCount
                                If Not thisPeer.IsSeeder Then leechingCount += 1
                                If Not thisPeer.IsSeeder AndAlso thisPeer.AmInterested Then leechInteresting += 1
                                If Not thisPeer.IsSeeder AndAlso thisPeer.AmInterested AndAlso Not thisPeer.IsChoking Then leechUnchoking += 1
                                If Not thisPeer.IsSeeder Then leechingRequestsCount += thisPeer.AmRequestingPiecesCount

                                If thisPeer.IsInterested Then peersInterested += 1
                                If thisPeer.IsInterested AndAlso Not thisPeer.AmChoking Then peersUnchoking += 1
                                peersRequestingCount += thisPeer.IsRequestingPiecesCount
                                ' Peers at 100% are left out, so the average and maximum describe
                                ' incomplete peers only.
                                If thisPeer.Bitfield.PercentComplete < 100 Then
                                    peerProgress += thisPeer.Bitfield.PercentComplete
                                    peerCount += 1
                                    If thisPeer.Bitfield.PercentComplete > maxPeerProgress Then
                                        maxPeerProgress = thisPeer.Bitfield.PercentComplete
                                    End If
                                End If
                            End If
                        End SyncLock
                    End If
                Next
                ' With a single peer the sum already is its completion, so only counts above one
                ' are divided.
                If peerCount > 1 Then peerProgress /= peerCount

                If LogProgress AndAlso isLogging Then
                    ' Create the logging string
                    Dim logMessage As New StringBuilder(200)
                    ' Column order of the log line: time, progress %, download rate, upload rate,
                    ' then four seed counts (connected, interesting, unchoking, requests) and the
                    ' same four for leechers. After those come peers interested, unchoking and
                    ' requesting, the message count, average and maximum peer completion, hash
                    ' fails, low-download ticks and low-upload ticks. Anything that reads these
                    ' logs depends on this order.
                    logMessage.Append(DateTime.Now.ToString("d MMMM yyyy HH:mm:ss"))
                    logMessage.Append(", ")
                    logMessage.AppendFormat("{0:0.00}", downloadPercentage)
                    logMessage.Append(", ")
                    logMessage.AppendFormat("{0:0.00}", downloadSpeed)
                    logMessage.Append(", ")
                    logMessage.AppendFormat("{0:0.00}", uploadSpeed)
                    logMessage.Append(", ")
                    logMessage.Append(seedingCount)
                    logMessage.Append(", ")
                    logMessage.Append(seedsInteresting)
                    logMessage.Append(", ")
                    logMessage.Append(seedsUnchoking)
                    logMessage.Append(", ")
                    logMessage.Append(seedingRequestsCount)
                    logMessage.Append(", ")
                    logMessage.Append(leechingCount)
                    logMessage.Append(", ")
                    logMessage.Append(leechInteresting)
                    logMessage.Append(", ")
                    logMessage.Append(leechUnchoking)
                    logMessage.Append(", ")
                    logMessage.Append(leechingRequestsCount)
                    logMessage.Append(", ")
                    logMessage.Append(peersInterested)
                    logMessage.Append(", ")
                    logMessage.Append(peersUnchoking)
                    logMessage.Append(", ")
                    logMessage.Append(peersRequestingCount)
                    logMessage.Append(", ")
                    logMessage.Append(myTorrents(TorrentNumber).messageCount)
                    logMessage.Append(", ")
                    logMessage.AppendFormat("{0:0.00}", peerProgress)
                    logMessage.Append(", ")
                    logMessage.AppendFormat("{0:0.00}", maxPeerProgress)
                    logMessage.Append(", ")
                    logMessage.Append(hashFails)
                    logMessage.Append(", ")
                    logMessage.Append(myTorrents(TorrentNumber).ticksOfLowDownloadrate)
                    logMessage.Append(", ")
                    logMessage.Append(myTorrents(TorrentNumber).ticksOfLowUploadRate)

                    Add2TorrentLog(TorrentNumber, logMessage.ToString)

                End If

                If UpdateScreen Then
                    labTorrentName.Text = nameToShow
                    'If torrent is downloading and there are no connected seeds then display in red
                    If myTorrents(myTorrent).torrentManager.State = TorrentState.Downloading AndAlso seedingCount = 0 Then
                        labTorrentName.BackColor = Color.Red
                    Else
                        labTorrentName.BackColor = Color.Black
                    End If
                    labMessage.Visible = False

                    ' If we are seeding, and the shareratio is set, then we need to display a share ratio progress bar for ratio
                    ' versus shareratio (targetting finish)
                    ' If no share ratio set (= 0) then we continue with track download
                    ' Show the progress
                    If myTorrents(myTorrent).torrentManager.State = TorrentState.Seeding AndAlso stopSeedingAtRatio <> 0 AndAlso myTorrents(myTorrent).downloadedBytes <> 0 Then
                        ' Progress towards the ratio target: 80 MB up on 100 MB down with a target
                        ' of 100 gives 0.8 / 1.0 * 100 = 80%.
                        seedingPercentage = myTorrents(myTorrent).uploadedBytes / myTorrents(myTorrent).downloadedBytes / (stopSeedingAtRatio / 100) * 100
                        ' ProgressBar.Value throws above its Maximum (100 by default), so the
                        ' value is capped once the target is passed.
                        If seedingPercentage > 100 Then seedingPercentage = 100
                        With pbDownloadProgress
                            .BackColor = Color.Green
                            .ForeColor = Color.Blue
                            .Value = CInt(seedingPercentage)
                            labPercent.Text = seedingPercentage.ToString("0.00") & "%"
                        End With
                    Else
                        With pbDownloadProgress
                            .BackColor = Color.FromArgb(RGB(34, 34, 34) + &HFF000000)
                            .ForeColor = Color.Green
                            .Value = CInt(downloadPercentage)
                            labPercent.Text = downloadPercentage.ToString("0.00") & "%"
                        End With
                    End If

                    btnYellow.Visible = True

                    ' Set around SelectTab so that tabTorrentDetail_SelectedIndexChanged neither
                    ' records the page nor redraws again.
                    changingTabByProgram = True
                    tabTorrentDetail.SelectTab(myTorrents(myTorrent).showingPage)
                    changingTabByProgram = False

                    Select Case myTorrents(myTorrent).showingPage
                        Case 0
                            Dim swT As New StringBuilder(1024)
                            swT.Append(RegionaliseText("basics1", "Status: ") & myTorrents(myTorrent).torrentManager.State.ToString & vbCrLf)
                            ' elapsedtime is in milliseconds; the page shows whole seconds.
                            Dim elapsedSeconds As Integer = CInt(myTorrents(myTorrent).elapsedtime / 1000)
                            If elapsedSeconds > 0 Then
                                swT.Append(RegionaliseText("basics14", "Elapsed time") & ": ")
                                ShowTimeInterval(swT, New TimeSpan(0, 0, elapsedSeconds))
                                swT.Append(vbCrLf)
                            End If
                            Dim totHours As Integer = 0
                            Dim totMinutes As Integer = 0
                            ' 3 reasons not to predict completion
                            ' 1.   We have not finished downloading
                            ' 2.   We have not finished preparing to download and hash-checking
                            ' 3/   The number of seconds we have been running is <20
                            ' Otherwise we work it out assuming that the % completed and time elapsed is accurate from when
                            ' we started to download.  One source of possible inaccuracy is that if we are behind a WiMax connection then
                            ' it disconnects from time to time and we have to recheck.  However, we would also probably lose a lot of the % completed
                            ' by being cut off from some servers, and I am hoping that in the end we end up a lot closer to the right time.  some of
                            ' most recent WiMax drop offs occur on DHCP renewal which occurs about every 30 minutes or so.  As the local wireless
                            ' router DHCP renewal time is cut to about one hour I expect these to reduce.
                            If myTorrents(myTorrent).completionAtStart <> downloadPercentage AndAlso myTorrents(myTorrent).completionAtStart <> 0 AndAlso _
                                        downloadPercentage <> 100 Then
                                ' Linear extrapolation from the progress made since startTime. 600
                                ' seconds from 30% to 40% gives 600 * 60 / 10 = 3600 seconds,
                                ' shown as 1 hour. The test above keeps the divisor non-zero.
                                Dim estimatedTotalTimeSpan As TimeSpan = _
                                            New TimeSpan(totHours,
                                                        totMinutes,
                                                        CInt(DateTime.Now.Subtract(myTorrents(myTorrent).startTime).TotalSeconds * _
                                                            (100 - downloadPercentage) / (downloadPercentage - myTorrents(myTorrent).completionAtStart)))
                                swT.Append(RegionaliseText("basics3", "Est. completion in") & ": ")
                                ShowTimeInterval(swT, estimatedTotalTimeSpan)
                                ' The clock time is added only when completion is less than a day
                                ' away.
                                If estimatedTotalTimeSpan.Days = 0 Then
                                    swT.Append(RegionaliseText("basics4", "at") & " ")
                                    swT.Append(FormatDateTime(Now.Add(estimatedTotalTimeSpan), DateFormat.ShortTime))
                                End If

                                swT.Append(vbCrLf)
                            End If


                            If myTorrents(myTorrent).downloadedBytes <> 0 Then
                                ' While seeding towards a target ratio the progress bar already
                                ' shows the ratio, so the number is left out.
                                If (myTorrents(myTorrent).torrentManager.State <> TorrentState.Seeding OrElse stopSeedingAtRatio = 0) Then
                                    swT.Append(RegionaliseText("basics2", "Share ratio") & ": ")
                                    swT.AppendFormat("{0:0.00}", myTorrents(myTorrent).uploadedBytes / myTorrents(myTorrent).downloadedBytes)
                                    swT.Append(vbCrLf)
                                End If
                            End If
                            If myTorrents(myTorrent).elapsedToFinishDownloading <> 0 Then
                                swT.Append(RegionaliseText("basics15", "Downloading took") & ": ")
                                ShowTimeInterval(swT, New TimeSpan(0, 0, myTorrents(myTorrent).elapsedToFinishDownloading))
                                swT.Append(vbCrLf)
                            End If
                            swT.Append(RegionaliseText("basics8", "Download rates...") & vbCrLf)
                            ' A limit shows as - when it is at the 1000000 marker set by
                            ' SpreadLimits, or while the torrent is paused.
                            swT.Append(RegionaliseText("basics12", "Limit") & ": ")
                            ' Bug in monotorrent
                            ' When torrent changes it stops the upload/download
                            ' When it restarts it says that there are no limits in place (nolimit instance)
                            ' But it allows uploading and downloading to carry on at its selected limit????
                            ' but says the millimit is 0 if we ask.
                            ' So we fiddled.  When we set the limit it actually assigns 1 to 0!  And remembers it.  But when
                            ' torrent restarts it considers this limit not as an nolimit instance, neccessary, but actually
                            ' will not show a limit at all, and mcminimunm show as 0 if we ask.
                            If myTorrents(myTorrent).torrentManager.Settings.MaxDownloadSpeed >= 1000000 OrElse _
                                         myTorrents(myTorrent).torrentManager.State = TorrentState.Paused Then _
                                         swT.Append("-") Else _
                                         swT.AppendFormat("{0:#,##0.00}", myTorrents(myTorrent).torrentManager.Settings.MaxDownloadSpeed)
                            swT.Append("  ")
                            swT.Append(RegionaliseText("basics9", "Current") & ": ")
                            swT.AppendFormat("{0:#,##0.00}", downloadSpeed)
                            swT.Append("  ")
                            swT.Append(RegionaliseText("basics10", "Average") & ": ")
                            swT.AppendFormat("{0:#,##0.00}", myTorrents(myTorrent).averageDownloadRateToDate)
                            If myTorrents(myTorrent).ticksOfLowDownloadrate > 0 AndAlso myTorrents(myTorrent).torrentManager.State = TorrentState.Downloading Then
                                swT.Append("  " & RegionaliseText("basics17", "Low") & ": ")
                                swT.AppendFormat("{0:#,##0}", myTorrents(myTorrent).ticksOfLowDownloadrate)
                            End If
                            swT.Append(vbCrLf)

                            swT.Append(RegionaliseText("basics11", "Upload rates...") & vbCrLf)
                            swT.Append(RegionaliseText("basics12", "Limit") & ": ")
                            If myTorrents(myTorrent).torrentManager.Settings.MaxUploadSpeed >= 1000000 OrElse _
                                            myTorrents(myTorrent).torrentManager.State = TorrentState.Paused Then _
                                            swT.Append("-") Else _
                                            swT.AppendFormat("{0:#,##0.00}", myTorrents(myTorrent).torrentManager.Settings.MaxUploadSpeed)
                            swT.Append("  ")
                            swT.Append(RegionaliseText("basics9", "Current") & ": ")
                            swT.AppendFormat("{0:#,##0.00}", uploadSpeed)
                            swT.Append("  ")
                            swT.Append(RegionaliseText("basics10", "Average") & ": ")
                            swT.AppendFormat("{0:#,##0.00}", myTorrents(myTorrent).averageUploadRateToDate)
                            If myTorrents(myTorrent).ticksOfLowUploadRate > 0 Then
                                swT.Append("  " & RegionaliseText("basics17", "Low") & ": ")
                                swT.AppendFormat("{0:#,##0}", myTorrents(myTorrent).ticksOfLowUploadRate)
                            End If

                            labBasicsDetail.Text = swT.ToString
                            labBasicsDetail.Visible = True
                            currentHelpContext = "helpBasics"

                        Case 1
                            Dim swT As New StringBuilder(1024)

                            swT.Append(RegionaliseText("torrent1", "Extracts to"))
                            If myTorrents(myTorrent).numberOfFiles > 1 Then
                                swT.Append(" ")
                                swT.AppendFormat("{0:#,##0}", myTorrents(myTorrent).numberOfFiles)
                                swT.Append(" " & RegionaliseText("torrent11", "files in folder"))
                            Else
                                swT.Append(" " & RegionaliseText("torrent12", "file"))
                            End If
                            swT.Append(": " & vbCrLf & myTorrents(myTorrent).downloadName & vbCrLf)

                            swT.Append(RegionaliseText("torrent2", "Pieces") & ": ")
                            swT.AppendFormat("{0:#,##0}", myTorrents(myTorrent).torrentManager.Torrent.Pieces.Count)
                            swT.Append(" ")

                            swT.Append(RegionaliseText("torrent3", "Size") & ": ")
                            ' The piece size is shown in units of 1024 bytes and the total in
                            ' units of 1024 * 1024 bytes, both rounded by CInt.
                            swT.AppendFormat("{0:#,##0}", CInt(myTorrents(myTorrent).torrentManager.Torrent.PieceLength / 1024))
                            swT.Append("Kb ")
                            swT.Append(RegionaliseText("torrent4", "Total") & ": ")
                            swT.AppendFormat("{0:#,##0}", _
                                            CInt(myTorrents(myTorrent).torrentManager.Torrent.Size / _
                                            (1024 * 1024)))
                            swT.Append("Mb " & vbCrLf)


                            swT.Append(RegionaliseText("torrent8", "Started") & ": ")
                            swT.Append(FormatDateTime(myTorrents(myTorrent).firstStarted, DateFormat.ShortDate) & " ")
                            swT.Append(FormatDateTime(myTorrents(myTorrent).firstStarted, DateFormat.ShortTime) & " ")
                            swT.Append(vbCrLf)
                            If myTorrents(myTorrent).firstStarted <> myTorrents(myTorrent).startTime AndAlso _
                                        myTorrents(myTorrent).torrentManager.State <> TorrentState.Paused Then
                                swT.Append(RegionaliseText("torrent14", "Restarted") & ": ")
                                swT.Append(FormatDateTime(myTorrents(myTorrent).startTime, DateFormat.ShortDate) & " ")
                                swT.Append(FormatDateTime(myTorrents(myTorrent).startTime, DateFormat.ShortTime) & " ")
                                If myTorrents(myTorrent).completionAtStart > 2 Then
                                    swT.Append(RegionaliseText("torrent9", "at") & " ")
                                    swT.AppendFormat("{0:#,##0.00}", myTorrents(myTorrent).completionAtStart)
                                    swT.Append("% " & RegionaliseText("torrent10", "complete"))
                                End If
                                swT.Append(vbCrLf)
                            End If

                            If myTorrents(myTorrent).finishTime <> Nothing Then
                                swT.Append(RegionaliseText("torrent6", "Finished") & ": ")
                                swT.Append(FormatDateTime(myTorrents(myTorrent).finishTime, DateFormat.ShortDate) & " ")
                                swT.Append(FormatDateTime(myTorrents(myTorrent).finishTime, DateFormat.ShortTime))
                                swT.Append(vbCrLf)
                            End If

                            swT.Append(RegionaliseText("torrent5", "Downloaded data") & ": ")
                            swT.AppendFormat("{0:#,##0.00}", myTorrents(myTorrent).downloadedBytes / (1024 * 1024))
                            swT.Append("Mb")
                            swT.Append(vbCrLf)

                            swT.Append(RegionaliseText("torrent7", "Uploaded data") & ": ")
                            swT.AppendFormat("{0:#,##0.00}", myTorrents(myTorrent).uploadedBytes / (1024 * 1024))
                            swT.Append("Mb")
                            swT.Append(vbCrLf)

                            If hashFails > 0 Then
                                swT.Append(RegionaliseText("torrent15", "Corrupt packets received") & ": ")
                                swT.AppendFormat("{0:#,##0}", hashFails)
                            End If

                            labTorrentDetail.Text = swT.ToString
                            labTorrentDetail.Visible = True
                            currentHelpContext = "helpTorrent"

                        Case 2
                            Dim swT As New StringBuilder(1024)

                            swT.Append(RegionaliseText("swarm1", "Seeds...") & vbCrLf)
                            swT.Append(RegionaliseText("swarm2", "Swarm") & ": ")
                            ' The swarm totals are the counts reported by the current tracker.
                            swT.AppendFormat("{0:#,##0}", myTorrents(myTorrent).torrentManager.TrackerManager.CurrentTracker.Complete)
                            swT.Append("  ")
                            swT.Append(RegionaliseText("swarm3", "Connected") & ": ")
                            swT.AppendFormat("{0:#,##0}", seedingCount)
                            swT.Append(vbCrLf)
                            swT.Append(RegionaliseText("swarm4", "Interested") & ": ")
                            swT.AppendFormat("{0:#,##0}", seedsInteresting)
                            swT.Append("  ")
                            swT.Append(RegionaliseText("swarm5", "Unchoked") & ": ")
                            swT.AppendFormat("{0:#,##0}", seedsUnchoking)
                            swT.Append("  ")
                            swT.Append(RegionaliseText("swarm7", "Requesting") & ": ")
                            swT.AppendFormat("{0:#,##0}", seedingRequestsCount)
                            swT.Append(vbCrLf)

                            swT.Append(RegionaliseText("swarm6", "Leechers...") & vbCrLf)
                            swT.Append(RegionaliseText("swarm2", "Swarm") & ": ")
                            swT.AppendFormat("{0:#,##0}", myTorrents(myTorrent).torrentManager.TrackerManager.CurrentTracker.Incomplete)
                            swT.Append("  ")
                            swT.Append(RegionaliseText("swarm3", "Connected") & ": ")
                            swT.AppendFormat("{0:#,##0}", leechingCount)
                            swT.Append(vbCrLf)
                            swT.Append(RegionaliseText("swarm4", "Interested") & ": ")
                            swT.AppendFormat("{0:#,##0}", leechInteresting)
                            swT.Append("  ")
                            swT.Append(RegionaliseText("swarm5", "Unchoked") & ": ")
                            swT.AppendFormat("{0:#,##0}", leechUnchoking)
                            swT.Append("  ")
                            swT.Append(RegionaliseText("swarm7", "Requesting") & ": ")
                            swT.AppendFormat("{0:#,##0}", leechingRequestsCount)
                            swT.Append(vbCrLf)

                            swT.Append(RegionaliseText("swarm8", "Peers...") & vbCrLf)
                            swT.Append(RegionaliseText("swarm4", "Interested") & ": ")
                            swT.AppendFormat("{0:#,##0}", peersInterested)
                            swT.Append("  ")
                            swT.Append(RegionaliseText("swarm5", "Unchoked") & ": ")
                            swT.AppendFormat("{0:#,##0}", peersUnchoking)
                            swT.Append("  ")
                            swT.Append(RegionaliseText("swarm7", "Requesting") & ": ")
                            swT.AppendFormat("{0:#,##0}", peersRequestingCount)
                            swT.Append(vbCrLf)
                            swT.Append(RegionaliseText("swarm9", "Average completion") & ": ")
                            swT.AppendFormat("{0:#0.00}", peerProgress)
                            swT.Append("%  ")
                            swT.Append(RegionaliseText("swarm10", "Max completion") & ": ")
                            swT.AppendFormat("{0:#0.00}", maxPeerProgress)
                            swT.Append("%")

                            labSwarmDetail.Text = swT.ToString
                            labSwarmDetail.Visible = True
                            currentHelpContext = "helpSwarm"
                    End Select
                    ' Focus moves to the tabs only when the panel first appears, so periodic
                    ' refreshes do not take focus from the buttons.
                    If Not pnlTorrent.Visible Then
                        pnlTorrent.Visible = True
                        tabTorrentDetail.Focus()
                    End If
                End If

            End If
        End If
        ' DoEvents paints the new text, and it also lets queued ticks and key presses run before
        ' updatingScreen is cleared.
        Application.DoEvents()

        If UpdateScreen Then showingTorrent = TorrentNumber
        updatingScreen = False
    End Sub

    ''' <summary>
    ''' Appends at most two units, largest first, each followed by a space. 2 days 0 hours 15
    ''' minutes 9 seconds gives "2 days 15 minutes ", and 5 minutes 7 seconds gives "5 minutes 7
    ''' seconds ". Units that are zero are skipped, so a zero interval appends nothing.
    ''' </summary>
    Private Sub ShowTimeInterval(ByVal sb As StringBuilder, ByVal Interval As TimeSpan)
        Dim showCount As Integer = 0
        If Interval.Days = 1 Then
            sb.Append("1 " & RegionaliseText("basics18", "day") & " ")
            showCount += 1
        ElseIf Interval.Days > 1 Then
            sb.Append(Interval.Days.ToString & " " & RegionaliseText("basics4a", "days") & " ")
            showCount += 1
        End If
        If Interval.Hours = 1 Then
            sb.Append("1 " & RegionaliseText("basics5", "hour") & " ")
            showCount += 1
        ElseIf Interval.Hours > 1 Then
            sb.Append(Interval.Hours.ToString & " " & RegionaliseText("basics5a", "hours") & " ")
            showCount += 1
        End If
        If showCount < 2 Then
            If Interval.Minutes = 1 Then
                sb.Append("1 " & RegionaliseText("basics6", "minute") & " ")
                showCount += 1
            ElseIf Interval.Minutes > 1 Then
                sb.Append(Interval.Minutes.ToString & " " & RegionaliseText("basics6a", "minutes") & " ")
                showCount += 1
            End If
        End If
        If showCount < 2 Then
            If Interval.Seconds = 1 Then
                sb.Append("1 " & RegionaliseText("basics7", "second") & " ")
            ElseIf Interval.Seconds > 1 Then
                sb.Append(Interval.Seconds.ToString & " " & RegionaliseText("basics7a", "seconds") & " ")
            End If
        End If


    End Sub

    Private Sub FocusOnRedIfNecessary()
        If Not btnRed.Focused AndAlso Not btnGreen.Focused AndAlso Not btnYellow.Focused Then btnRed.Focus()
    End Sub

    ''' <summary>
    ''' Wraps from the first torrent to the last. Does nothing with fewer than two torrents.
    ''' </summary>
    Private Sub PreviousTorrent()
        If numberOfTorrents < 2 Then Exit Sub
        If showingTorrent = 0 Then
            showingTorrent = numberOfTorrents - 1
        Else
            showingTorrent -= 1
        End If
        ShowAndLogTorrent(showingTorrent, True, False)
    End Sub

    Private Sub NextTorrent()
        If numberOfTorrents < 2 Then Exit Sub
        If showingTorrent >= numberOfTorrents - 1 Then
            showingTorrent = 0
        Else
            showingTorrent += 1
        End If
        ShowAndLogTorrent(showingTorrent, True, False)
    End Sub

    ''' <summary>
    ''' Only Started torrents show the tabs. Going back, the page cycles 0, 2, 1, 0, matching the
    ''' three tabs.
    ''' </summary>
    Private Sub PreviousPage()
        If numberOfTorrents = 0 Then Exit Sub
        Dim whichTorrent As Integer = showingTorrent
        If myTorrents(whichTorrent).status <> "Started" Then Exit Sub
        If myTorrents(whichTorrent).showingPage = 0 Then
            myTorrents(whichTorrent).showingPage = 2
        Else
            myTorrents(whichTorrent).showingPage -= 1
        End If
        ShowAndLogTorrent(showingTorrent, True, False)
    End Sub

    Private Sub NextPage()
        If numberOfTorrents = 0 Then Exit Sub
        Dim whichTorrent As Integer = showingTorrent
        If myTorrents(whichTorrent).status <> "Started" Then Exit Sub
        If myTorrents(whichTorrent).showingPage = 2 Then
            myTorrents(whichTorrent).showingPage = 0
        Else
            myTorrents(whichTorrent).showingPage += 1
        End If
        ShowAndLogTorrent(showingTorrent, True, False)
    End Sub

    ''' <summary>
    ''' Shows a message at the top right, or only hides the label when the message is empty. A
    ''' message wider than the form minus both margins is cut to that width at the left margin and
    ''' kept at one line, so AutoEllipsis shortens it. For example, with the default margin of 5 on
    ''' a form 620 wide the label is at most 610.
    ''' </summary>
    Private Sub ShowStatus(ByVal Message As String)
        labStatus.Hide()
        If Message = "" Then Exit Sub

        labStatus.AutoSize = True

        labStatus.Text = Message

        If labStatus.Width > Me.Width - 2 * statusMargin Then
            ' The height is read while AutoSize still gives the single-line height.
            Dim heightHold As Integer = labStatus.Height
            ' Set the autosize back to false
            labStatus.AutoSize = False
            labStatus.Height = heightHold
            labStatus.Width = Me.Width - 2 * statusMargin
            labStatus.Left = statusMargin
            labStatus.Top = statusMargin
        Else
            labStatus.Left = Me.Width - labStatus.Width - statusMargin
            labStatus.Top = statusMargin
        End If

        labStatus.Show()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Divides maximumDownloadRate and maximumUploadRate among the started torrents. A setting of 0
    ''' means unlimited, and 1000000 is written as the per-torrent value for no limit; the basics
    ''' page shows any limit at or above 1000000 as "-". Downloading and Hashing torrents share the
    ''' download limit, part equally and the rest in proportion to their progress. Seeds get only an
    ''' equal slice of the upload limit. Call it after any start, stop, pause or state change,
    ''' because the split depends on how many torrents are in each state.
    ''' </summary>
    Private Sub SpreadLimits()

        ' This routine handles the spreading of the available resources to be shared amongst the torrents 
        ' that are currently active

        ' Max upload rate is zero if we do not limit uploading
        If maximumUploadRate = 0 Then
            ' No need for spreading if it is all available
            For i As Integer = 0 To numberOfTorrents - 1
                ' 1000000 is the marker for no limit; the basics page treats any value at or above
                ' it as unlimited.
                If myTorrents(i).status = "Started" Then myTorrents(i).torrentManager.Settings.MaxUploadSpeed = 1000000
            Next
        End If

        ' Max download rate is zero if we do not limit downloading
        If maximumDownloadRate = 0 Then
            ' No need for spreading if it is all available
            For i As Integer = 0 To numberOfTorrents - 1
                If myTorrents(i).status = "Started" Then myTorrents(i).torrentManager.Settings.MaxDownloadSpeed = 1000000
            Next
        End If

        Dim DownloadCount As Integer = 0
        Dim SeedCount As Integer = 0
        Dim TotalDownloadProgress As Double = 0

        ' Counting is skipped when neither rate is limited. Both counts then stay at 0, the exit
        ' below is taken, and the unlimited values set above remain.
        If maximumDownloadRate > 0 OrElse maximumUploadRate > 0 Then

            ' Count number of downloading and seeding torrents
            ' Gather data for torrent seeding times to date sort before removing non-downloading torrents from the swarm
            For i As Integer = 0 To numberOfTorrents - 1
                If myTorrents(i).status = "Started" Then
                    If myTorrents(i).torrentManager.State = TorrentState.Downloading OrElse myTorrents(i).torrentManager.State = TorrentState.Hashing Then
                        DownloadCount += 1
                        ' progressForSpread carries this torrent's Progress into the limit loops below. It
                        ' is refreshed only for torrents counted here.
                        myTorrents(i).progressForSpread = myTorrents(i).torrentManager.Progress
                        TotalDownloadProgress += myTorrents(i).progressForSpread
                    ElseIf myTorrents(i).torrentManager.State = TorrentState.Seeding Then
                        SeedCount += 1
                    End If
                End If
            Next
        End If

        ' Besides skipping needless work, this exit guarantees that DownloadCount + SeedCount is
        ' at least 1 for the divisions that follow.
        If DownloadCount = 0 AndAlso SeedCount = 0 Then
            Exit Sub
        End If

        ' Worked example: limit 500, bandwidthShareFactor1 0.5, two downloads at 30% and 10%. The
        ' minimum is CInt(500 * 0.5 / 2) = 125 each and the extra is 500 - 250 = 250. The first
        ' gets 125 + CInt(30 / 40 * 250) = 125 + 188 = 313 and the second 125 + CInt(62.5) = 125 +
        ' 62 = 187, total 500. CInt rounds halves to the even number, which is why 187.5 goes up
        ' and 62.5 goes down.
        If maximumDownloadRate > 0 AndAlso DownloadCount > 0 Then
            Dim downloadRateMinimum As Integer = 0
            Dim downloadRateExtra As Integer = 0
            ' With no progress there is nothing to weight by, so the whole limit is split equally
            ' and no extra is given. For example, 500 over three downloads is CInt(166.67) = 167
            ' each, so rounding can take the sum slightly past the limit.
            If TotalDownloadProgress = 0 Then
                ' This is a new torrent - spread the resources equally
                downloadRateMinimum = CInt(maximumDownloadRate / DownloadCount)
            Else
                ' Spread the resources by progress
                downloadRateMinimum = CInt(maximumDownloadRate * bandwidthShareFactor1 / DownloadCount)
                downloadRateExtra = maximumDownloadRate - downloadRateMinimum * DownloadCount
            End If
            For i As Integer = 0 To numberOfTorrents - 1
                If myTorrents(i).status = "Started" Then
                    If myTorrents(i).torrentManager.State = TorrentState.Downloading OrElse myTorrents(i).torrentManager.State = TorrentState.Hashing Then
                        myTorrents(i).torrentManager.Settings.MaxDownloadSpeed = OneIfZero(downloadRateMinimum)
                        ' downloadRateExtra is only set in the progress-weighted branch, which
                        ' runs only when TotalDownloadProgress is non-zero, so this never divides
                        ' by zero. progressForSpread is the Progress captured in the counting pass above.
                        If downloadRateExtra > 0 Then
                            myTorrents(i).torrentManager.Settings.MaxDownloadSpeed += CInt(myTorrents(i).progressForSpread / TotalDownloadProgress * downloadRateExtra)
                        End If
                    End If
                End If
            Next
        End If

        ' Seeds do not download, so their download cap is lifted to the unlimited marker rather
        ' than left at a share from an earlier split.
        For i As Integer = 0 To numberOfTorrents - 1
            If myTorrents(i).status = "Started" AndAlso myTorrents(i).torrentManager.State = TorrentState.Seeding Then
                myTorrents(i).torrentManager.Settings.MaxDownloadSpeed = 1000000
            End If
        Next

        ' Worked example: limit 26, bandwidthShareFactor2 0.5, bandwidthShareFactor3 0.25, one
        ' download with some progress and one seed. The shared slice is CInt(26 * 0.5 / 2) =
        ' CInt(6.5) = 6, the minimum is CInt(26 * 0.25 / 1) = 6, and the extra is 26 - 6 * 2 - 6 *
        ' 1 = 8. The download gets 6 + 6 + 8 = 20 and the seed 6, total 26.
        If maximumUploadRate > 0 Then
            '        Special provision for share between downloads and seeds
            ' Seed count includes those being dropped but not yet dropped

            'Make an allowance of this share of total upload rate for those downloading
            Dim uploadRateShared As Integer = CInt(maximumUploadRate * bandwidthShareFactor2 / (DownloadCount + SeedCount))
            Dim uploadRateMinimum As Integer = 0
            Dim uploadRateExtra As Integer = 0

            ' SeedCount is above zero in this branch because of the early exit. The seeds split
            ' the whole limit, for example 26 over two seeds gives 13 each.
            If DownloadCount = 0 Then
                ' No downloading torrents
                ' Give all to the seeds
                uploadRateShared = CInt(maximumUploadRate / SeedCount)
            ElseIf TotalDownloadProgress = 0 Then
                ' This is a new torrent - move the sharing allowance to the downloads
                ' and spread the resources equally between downloads using the remaining sharing allowance
                Dim remainingRateShared As Integer = maximumUploadRate - uploadRateShared * (DownloadCount + SeedCount)
                ' With no progress to weight by, everything left after the equal slices is split
                ' equally among the downloads. Limit 26 with one download and one seed leaves 26 -
                ' 6 * 2 = 14, so the download gets 14 + 6 = 20 and the seed 6.
                uploadRateMinimum = CInt(remainingRateShared / DownloadCount)
            Else
                ' Spread the resources by share of accumulated download progress using the remaining sharing allowance
                uploadRateMinimum = CInt(maximumUploadRate * bandwidthShareFactor3 / DownloadCount)
                uploadRateExtra = maximumUploadRate - uploadRateShared * (DownloadCount + SeedCount) - uploadRateMinimum * DownloadCount
            End If

            For i As Integer = 0 To numberOfTorrents - 1
                If myTorrents(i).status = "Started" Then
                    If myTorrents(i).torrentManager.State = TorrentState.Downloading OrElse myTorrents(i).torrentManager.State = TorrentState.Hashing Then
                        myTorrents(i).torrentManager.Settings.MaxUploadSpeed = OneIfZero(uploadRateMinimum + uploadRateShared)
                        ' uploadRateExtra is only set in the progress-weighted branch, where
                        ' TotalDownloadProgress is non-zero, so this never divides by zero.
                        If uploadRateExtra > 0 Then
                            myTorrents(i).torrentManager.Settings.MaxUploadSpeed += CInt(myTorrents(i).progressForSpread / TotalDownloadProgress * uploadRateExtra)
                        End If

                    ElseIf myTorrents(i).torrentManager.State = TorrentState.Seeding Then
                        myTorrents(i).torrentManager.Settings.MaxUploadSpeed = OneIfZero(uploadRateShared)
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Maps exactly 1 to 0 and returns every other value unchanged, 0 included. In SpreadLimits the
    ''' minimum share passes through here before any progress-weighted extra is added.
    ''' </summary>
    Private Function OneIfZero(ByVal ValueToTest As Integer) As Integer
        If ValueToTest = 1 Then
            Return 0
        Else
            Return ValueToTest
        End If
    End Function

    ''' <summary>
    ''' True only when BaseFolder combined with ChildName resolves to a path under BaseFolder. The
    ''' trailing separator stops C:\Downloads2\x from matching C:\Downloads. An absolute ChildName
    ''' replaces the base in Path.Combine, so it passes only if it points inside. Invalid path
    ''' characters make GetFullPath throw, which returns False. Case is ignored, as it is for
    ''' Windows paths.
    ''' </summary>
    Private Function IsInsideFolder(ByVal BaseFolder As String, ByVal ChildName As String) As Boolean
        Try
            Dim baseFull As String = IO.Path.GetFullPath(BaseFolder).TrimEnd(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
            Dim childFull As String = IO.Path.GetFullPath(IO.Path.Combine(BaseFolder, ChildName))
            Return childFull.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' film.torrent gives film.log.
    ''' </summary>
    Private Function GetLogFileName(ByVal TorrentFileName As String) As String
        Return IO.Path.GetFileNameWithoutExtension(TorrentFileName) & ".log"
    End Function

    ''' <summary>
    ''' Writes one line to the torrent's own log in torrentFolder. The log is opened in append mode
    ''' on first use, so lines from earlier runs are kept. AutoFlush writes each line through at
    ''' once, so nothing is lost when the program ends with End. Nothing is written while logging is
    ''' off.
    ''' </summary>
    Private Sub Add2TorrentLog(ByVal TorrentNumber As Integer, ByVal LogEntry As String)

        If Not isLogging Then Exit Sub

        Dim logFileName As String

        If myTorrents(TorrentNumber).logStream Is Nothing Then

            logFileName = GetLogFileName(myTorrents(TorrentNumber).torrentFileName)
            myTorrents(TorrentNumber).logStream = New IO.FileStream(IO.Path.Combine(torrentFolder, logFileName), IO.FileMode.Append)
            myTorrents(TorrentNumber).logStreamWriter = New IO.StreamWriter(myTorrents(TorrentNumber).logStream, System.Text.Encoding.ASCII)
            myTorrents(TorrentNumber).logStreamWriter.AutoFlush = True

        End If

        myTorrents(TorrentNumber).logStreamWriter.WriteLine(LogEntry)

    End Sub

    ''' <summary>
    ''' The order matters. Torrents are stopped first so the byte totals saved next are final, then
    ''' the settings file is written. After that the UPnP mapping is removed, but only when both
    ''' useUPnP and removeUPnP are set. UPnP failures are only logged and never stop the close.
    ''' </summary>
    Private Sub ShutDown()

        labTorrentName.Text = ""
        labMessage.Text = RegionaliseText("main21", "Closing down...")
        labMessage.Visible = True
        pnlTorrent.Visible = False
        btnYellow.Visible = False
        btnRed.Visible = False
        btnGreen.Visible = False
        Application.DoEvents()
        currentHelpContext = "helpClosingDown"

        ShutDownEngine()

        For i As Integer = 0 To numberOfTorrents - 1
            SaveTorrentDataToSettings(i)
        Next

        tfbSettings.SaveUserSettings()

        ' Remove UPnP
        If useUPnP AndAlso removeUPnP Then
            Dim UPnPLogStreamWriter As IO.StreamWriter = Nothing
            Dim UPnPLogFilestream As IO.FileStream

            If isLogging Then
                ' Appends to the UPnP.log written at start-up.
                UPnPLogFilestream = New IO.FileStream(IO.Path.Combine(torrentFolder, "UPnP.log"), IO.FileMode.Append)
                UPnPLogStreamWriter = New IO.StreamWriter(UPnPLogFilestream, System.Text.Encoding.ASCII)
                UPnPLogStreamWriter.AutoFlush = True
                LogProgress(UPnPLogStreamWriter, "UPnP removal of port: " & portNumber.ToString("#0") & " started")
            End If

            ' We will continue the closedown process regardless here
            Dim natUPnP As NATUPNPLib.UPnPNAT = Nothing
            Dim retryCount As Integer = 1
            Do
                Try
                    natUPnP = New NATUPNPLib.UPnPNATClass
                Catch ex As Exception
                    LogProgress(UPnPLogStreamWriter, "NATUPnP instantiation returned error: " & ex.Message)
                End Try

                If natUPnP Is Nothing Then
                    LogProgress(UPnPLogStreamWriter, "NATUPnP instantiation returned nothing")
                Else
                    If natUPnP.StaticPortMappingCollection IsNot Nothing Then
                        Exit Do
                    Else
                        LogProgress(UPnPLogStreamWriter, "StaticPortMappingCollection did not get populated on this try")
                    End If
                End If
                retryCount += 1
            Loop While retryCount <= 3

            If natUPnP Is Nothing OrElse natUPnP.StaticPortMappingCollection Is Nothing Then
                LogProgress(UPnPLogStreamWriter, "StaticPortMappingCollection did not get populated")
            Else
                LogProgress(UPnPLogStreamWriter, "NATUPnP instantiated")

                Try
                    natUPnP.StaticPortMappingCollection.Remove(portNumber, "TCP")
                    LogProgress(UPnPLogStreamWriter, "Port mapping removed successfully")
                Catch ex As Exception
                    LogProgress(UPnPLogStreamWriter, "Could not remove port mapping.  Error is: " & ex.Message)
                End Try
            End If
            LogProgress(UPnPLogStreamWriter, "Finished attempt to remove port: " & portNumber.ToString("#0"), True)
        End If

        ' End follows Application.Exit so the process ends at once, without waiting for further
        ' form events.
        Application.Exit()
        End
    End Sub

    Private Sub HandleThreadException(ByVal Sender As Object, _
    ByVal e As System.Threading.ThreadExceptionEventArgs)
        ' Called on an unhandled Windows thread exception
        ' Handle the error
        ErrorHandler(e.Exception)

    End Sub

    Private Sub HandleUnhandledException(ByVal Sender As Object, _
    ByVal SuppliedException As UnhandledExceptionEventArgs)
        ' Called on an unhandled .net framework exception
        ' Handle the error
        ErrorHandler(CType(SuppliedException.ExceptionObject, Exception))

    End Sub

    ''' <summary>
    ''' Appends the error and its stack trace to TFBTCError.log in Documents, then shows a message.
    ''' If writing the log fails, a second message shows both errors instead.
    ''' </summary>
    Private Sub ErrorHandler(ByVal e As Exception)
        ' Show a message box when an unhandled error occurs
        Dim msg As String = e.Message
        Try
            Dim logFile As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\TFBTCError.log"

            Dim fsLog As New System.IO.FileStream(logFile,
                        IO.FileMode.Append)
            Dim swLog As New IO.StreamWriter(fsLog,
                        System.Text.Encoding.ASCII)
            swLog.WriteLine("=========================================================================================")
            swLog.WriteLine("Please send this file to help@example.com")
            swLog.WriteLine("Thank you for your assistance and our apology")
            swLog.WriteLine("for the inconvenience.")
            swLog.WriteLine("")
            swLog.WriteLine("Error encountered at " & _
                        Format(Now, "d MMMM yyyy HH:mm"))
            swLog.WriteLine("")
            swLog.WriteLine("Ten Foot BitTorrent Client version: " & versionNumber & minorVersionNumber)
            swLog.WriteLine("")
            swLog.WriteLine("Error was:")
            swLog.WriteLine("  " & msg)
            swLog.WriteLine("")
            swLog.WriteLine("Error was in object: " & e.Source)
            swLog.WriteLine("")
            swLog.WriteLine("Stack trace follows:")
            swLog.WriteLine(e.StackTrace)
            swLog.WriteLine("")
            swLog.WriteLine("")
            swLog.Close()
            ' Display the error message
            MessageBox.Show("We are sorry, but an unexpected problem has occurred in the Ten Foot BitTorrent Client." & _
                vbCrLf & vbCrLf & _
                "Details of the problem have been written to file:" & vbCrLf & _
                logFile & "." & vbCrLf & vbCrLf & _
                "It would help us understand and correct the problem if you could send a copy of" & vbCrLf & _
                "this file to us at Email address help@example.com" & vbCrLf & vbCrLf & _
                "The program will close when you click 'OK'.", _
                "Unexpected Problem", _
                MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Catch ex2 As Exception
            MessageBox.Show("We are sorry, but an unexpected problem has occurred in the Ten Foot BitTorrent Client." & vbCrLf & vbCrLf & _
                "Unfortunately we have also been unable to log the error." & vbCrLf & vbCrLf & _
                "It would help us understand and correct the problem if you could Email us at help@example.com with this detail:" & _
                vbCrLf & vbCrLf & _
                "Original error:" & vbCrLf & _
                msg & vbCrLf & _
                "Logging error:" & vbCrLf & _
                ex2.Message & vbCrLf & vbCrLf & _
                "The program will close when you click 'OK'.", _
                "Unexpected Problem", _
                MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
        ' Now exit application because the application state is unknown
        Application.Exit()
        End

    End Sub

End Class
