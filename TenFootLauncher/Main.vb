' A remote-control friendly launcher form. On load it reads settings, scales itself to fit the
' screen's working area and fills a list with the configured launch options, followed by three
' fixed rows: a sleep toggle, help and close. Keyboard keys and remote buttons both pass through
' MceRemote_ButtonPressed or act as clicks on the red and green buttons. The green button acts on
' the selected row index, so BuildList must fill launchOptions and numberOfOptions before any
' launch. Win32 calls find, minimise and restore other windows and keep the system awake while the
' prevent-sleep timer runs. Unhandled exceptions are logged to the Documents folder and end the
' program.
Imports System.Runtime.InteropServices
Imports TenFootClasses.TFComponents
Imports System.Threading.Thread
Imports System.IO
Imports System.Text

Public Class Main


    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
        Application.Exit()
    End Sub

#Region "Variable declarations and functions for determining if the current window can receive a hot key"

    ''' <summary>
    ''' Holds the hot button name from a first press while the double-press window is open; empty
    ''' means no press is pending. It is cleared by the second press or by timerDoubleClick_Tick.
    ''' </summary>
    Dim lastKey As String = ""
#End Region

#Region "Declarations for minimising the window on first activation"

    ''' <summary>
    ''' True only until the first Activated event. That event minimises the form instead of
    ''' enforcing its remembered size.
    ''' </summary>
    Dim firstActive As Boolean = True

#End Region

#Region "Form startup and monitor remote control buttons"

    ''' <summary>
    ''' The status label's designer font, kept so that ShowStatus always rescales from the original
    ''' size rather than from an already scaled font.
    ''' </summary>
    Dim initialStatusLabelFont As Font
    Dim statusMargin As Integer
    ''' <summary>
    ''' Milliseconds a non-persistent status message stays visible before timerStatus hides it.
    ''' </summary>
    Dim timeToShow As Integer
    ''' <summary>
    ''' Set by the first confirm on the close row, so a second green press exits. Any other key or
    ''' button clears it and removes the prompt.
    ''' </summary>
    Dim closingLauncher As Boolean = False
    ''' <summary>
    ''' True while the modal help dialog is open, so that Main_Deactivate does not minimise the
    ''' launcher when the dialog takes activation.
    ''' </summary>
    Dim showingHelp As Boolean = False
    ''' <summary>
    ''' The form size after scaling in Main_Load. Main_Activated forces the form back to this size
    ''' on every later activation.
    ''' </summary>
    Dim rememberFormHeight As Integer = 0
    Dim rememberFormWidth As Integer = 0
    ''' <summary>
    ''' Number of DoEvents passes run before minimising windows on a hot button double press; this
    ''' is a loop count, not a time.
    ''' </summary>
    Dim hotButtonDelay As Integer = 0

    ''' <summary>
    ''' Loads settings, sizes and centres the form for the current screen, builds the option list
    ''' and lastly registers the window handle with the remote.
    ''' </summary>
    Private Sub Main_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Attached before anything else, so any failure in the rest of loading reaches
        ' ErrorHandler.
        AddHandler System.AppDomain.CurrentDomain.UnhandledException, AddressOf HandleUnhandledException
        AddHandler Application.ThreadException, AddressOf HandleThreadException

        ' Settings come from three XML files beside the executable; the logging below lists the
        ' same paths.
        tfbSettings = New TenFootClasses.ProgramSettings(Path.Combine(Application.StartupPath, "TenFootLauncherSettings.xml"), Path.Combine(Application.StartupPath, "Personal.TenFootLauncherSettings.xml"), Path.Combine(Application.StartupPath, "Regional.TenFootLauncherSettings.xml"), "")

        LogAction("")
        LogAction("")
        LogAction("--------Program start--------")
        LogAction("Using the following settings files, if available:")
        LogAction(Path.Combine(Application.StartupPath, "TenFootLauncherSettings.xml"))
        LogAction(Path.Combine(Application.StartupPath, "Regional.TenFootLauncherSettings.xml"))
        LogAction(Path.Combine(Application.StartupPath, "Personal.TenFootLauncherSettings.xml"))

        timeToShow = tfbSettings.GetIntegerSetting("timeToShowStatus", 1500)
        statusMargin = tfbSettings.GetIntegerSetting("statusMessageMargin", 30)
        hotButtonDelay = tfbSettings.GetIntegerSetting("hotButtonDelay", 5000)

        ' Form.Scale resizes and moves controls but leaves their fonts alone, so the original
        ' fonts are captured here and rescaled by hand below.
        Dim initialListFont As Font = Me.listActions.Font
        Dim initialButtonFont As Font = btnRed.Font
        initialStatusLabelFont = Me.labStatus.Font
        Dim initialVersionFont As Font = Me.labVersion.Font

        RegionaliseButton(btnRed, "TFLRed")
        RegionaliseButton(btnGreen, "TFLGreen")

        Dim ratio As Double

        ' The layout is designed for 640x480, and the smaller of the two axis factors is used so
        ' the whole form fits. For a 1920x1040 working area the width factor is 3 and the height
        ' factor is about 2.17, so both axes scale by 2.17 and the form fills the height.
        If CSng(System.Windows.Forms.Screen.GetWorkingArea(Me).Width / 640) > CSng(System.Windows.Forms.Screen.GetWorkingArea(Me).Height / 480) Then
            Dim sf As New SizeF(System.Windows.Forms.Screen.GetWorkingArea(Me).Height / 480, System.Windows.Forms.Screen.GetWorkingArea(Me).Height / 480)
            Me.Scale(sf)
            ' This ratio, taken from the scaled form, drives the font sizes set below.
            ratio = Me.Height / 480
        Else
            Dim sf As New SizeF(System.Windows.Forms.Screen.GetWorkingArea(Me).Width / 640, System.Windows.Forms.Screen.GetWorkingArea(Me).Width / 640)
            Me.Scale(sf)
            ratio = Me.Width / 620
        End If
        rememberFormHeight = Me.Height
        rememberFormWidth = Me.Width

        ' Centres the form in the working area. For example, a 1920 wide area and a 1380 wide form
        ' give Left = 270.
        Me.Left = (System.Windows.Forms.Screen.GetWorkingArea(Me).Width - Me.Width) / 2
        Me.Top = (System.Windows.Forms.Screen.GetWorkingArea(Me).Height - Me.Height) / 2

        ' CInt rounds the point size to a whole number, so 8.25pt scaled by 2.17 becomes 18pt.
        Dim fnt As Font = New Font(initialListFont.FontFamily, CInt(initialListFont.SizeInPoints * ratio), initialListFont.Style)
        Me.listActions.Font = fnt

        fnt = New Font(initialVersionFont.FontFamily, CInt(initialVersionFont.SizeInPoints * ratio), initialVersionFont.Style)
        Me.labVersion.Font = fnt

        ' One font object is shared by both buttons.
        fnt = New Font(initialButtonFont.FontFamily, CInt(initialButtonFont.SizeInPoints * ratio), initialButtonFont.Style)
        btnRed.Font = fnt
        btnGreen.Font = fnt


        ' Must run before any green press, because btnGreen_Click maps list rows through
        ' numberOfOptions and launchOptions.
        BuildList()
        labVersion.Text = RegionaliseText("TFL4", "Version") & ": " & versionNumber & minorVersionNumber

        Me.Focus()

        ' Done last, once the window handle exists and the form is ready to receive remote
        ' messages.
        MceRemote.Initialize(Me.Handle, &H100)
    End Sub

    Private Sub Main_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        If firstActive Then
            'Minimize the window on first activate, then proceed as normal.
            'The window would default to normal size otherwise, which
            'doesn't seem visually great, even though the program worked
            'perfectly well with it. This way, the window doesn't pop open
            'for a brief moment during the startup.
            Me.WindowState = FormWindowState.Minimized
            ' Cleared so that later activations enforce the remembered size instead of minimising.
            firstActive = False
        Else
            'Don't allow the user to restore the window size.
            'If the program was launched maximised, then reset it to
            'the windows size that the shell initially assigned to it
            If Me.Height <> rememberFormHeight Then
                Me.Height = rememberFormHeight
            End If
            If Me.Width <> rememberFormWidth Then
                Me.Width = rememberFormWidth
            End If
        End If

    End Sub

    ''' <summary>
    ''' Minimises the launcher whenever another window takes focus, so it stays on screen only while
    ''' in use; this is skipped while help is showing.
    ''' </summary>
    Private Sub Main_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate

        If showingHelp = False Then
            Me.WindowState = FormWindowState.Minimized
        End If

    End Sub
#End Region

#Region "MCE Remote control"

    ''' <summary>
    ''' Standard Windows power broadcast message and its resume event codes, checked in WndProc.
    ''' </summary>
    Const WM_POWERBROADCAST As Integer = &H218
    Const PBT_APMRESUMEAUTOMATIC As Integer = &H12
    Const PBT_APMRESUMECRITICAL As Integer = &H6
    Const PBT_APMRESUMESUSPEND As Integer = &H7

    ''' <summary>
    ''' Power resume messages are handled here and always passed on to the base form. Every other
    ''' message is offered to MceRemote first and reaches the base form only when that handler
    ''' reports it was not consumed.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef msg As Message)
        Dim wasHandled As Boolean = False

        If msg.Msg = WM_POWERBROADCAST Then
            If CInt(msg.WParam) = PBT_APMRESUMEAUTOMATIC OrElse CInt(msg.WParam) = PBT_APMRESUMECRITICAL _
            OrElse CInt(msg.WParam) = PBT_APMRESUMESUSPEND Then
                'Power has been resumed, so always reset the sleep timer to off
                'so that sleeping can resume.  Some users preferred to not have
                'the sleep status reset on resume, so the option is there to 
                'do that.
                If Me.timerPreventSleep.Enabled = True AndAlso tfbSettings.GetStringSetting("doNotResetSuspendStatusAfterResume", "").ToLower <> "yes" Then
                    ' Turning the timer off lets the system sleep again, and BuildList switches
                    ' the toggle row's text back to the prevent wording.
                    timerPreventSleep.Enabled = False
                    BuildList()
                End If
            End If
            MyBase.WndProc(msg)
            Exit Sub
        End If

        ' The settings object and the name of the log setting are passed along for the remote
        ' handler's own use.
        wasHandled = MceRemote.WndProcHandler(msg.Msg, msg.LParam, tfbSettings, "launcherLogFileName")

        If Not wasHandled Then
            MyBase.WndProc(msg)
        End If
    End Sub
#End Region

#Region "Listbox for selecting which option to launch and handle double clicks"

    ''' <summary>
    ''' A double click behaves exactly like pressing the green button on the selected row.
    ''' </summary>
    Private Sub listActions_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles listActions.DoubleClick
        btnGreen.PerformClick()
    End Sub
#End Region

#Region "Pass keyboard keys to the remote parsing handler"

    ''' <summary>
    ''' Shared KeyDown handler for the form, the list and both buttons. Key names are normalised and
    ''' looked up under actionToTake in the settings; a mapped action either sends keystrokes or is
    ''' handled as a remote button. Unmapped keys fall back to Return launching and to Shift+F2, F3
    ''' and F11 acting as red, green and back-tab.
    ''' </summary>
    Private Sub Main_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles listActions.KeyDown, Me.KeyDown, btnGreen.KeyDown, btnRed.KeyDown

        LogAction("Processed keyboard key: " & e.KeyCode.ToString())

        'Ignore the generic Shift, Menu and Control keys, which arrive as separate
        'events alongside the keys they modify.
        If e.KeyCode <> Windows.Forms.Keys.ShiftKey AndAlso e.KeyCode <> Windows.Forms.Keys.Menu AndAlso e.KeyCode <> Windows.Forms.Keys.ControlKey Then

            ' KeyCode.ToString yields enum names such as "D8" for the 8 key and "Back" for
            ' backspace, which are renamed below to the names used in the settings.
            Dim keyString As String = e.KeyCode.ToString

            If keyString = "Back" Then
                'Windows uses the word "Back" for the backspace key
                keyString = "Backspace"
            ElseIf keyString = "D8" AndAlso e.Shift = True Then
                'Shift-8 is treated as the asterisk
                keyString = "Star"
            ElseIf keyString = "D3" AndAlso e.Shift = True Then
                'Shift-3 is treated as the hash
                keyString = "Hash"
            End If


            'Now check to see if there is any redirection of key strokes set in the settings
            Dim sAction As String = tfbSettings.LookupValue("actionToTake", keyString)

            ' An empty lookup result is treated as "no mapping for this key".
            If sAction <> "" Then

                ' The prefix match is case-sensitive, and the length check skips a bare "Send".
                ' For example, "Send{TAB}" sends "{TAB}".
                If sAction.StartsWith("Send") AndAlso sAction.Length > 4 Then
                    My.Computer.Keyboard.SendKeys(sAction.Substring(4))
                Else

                    'The action names a remote button, so process it
                    MceRemote_ButtonPressed(sAction)
                End If

                ' Suppressed so the original key does not also reach the focused control.
                e.SuppressKeyPress = True
                Exit Sub

            End If

            'If no redirection is set, return launches the selected option

            If e.KeyCode = Keys.Return Then
                ' Reached only when Return has no mapping, so a settings entry for Return
                ' overrides this launch.
                btnGreen.PerformClick()
                e.SuppressKeyPress = True
                Exit Sub
            End If


            'Otherwise clear any status message and handle the shifted function keys

            ShowStatus("", False)
            ' Any unmapped key other than Return cancels a pending close confirmation.
            closingLauncher = False

            ' Unshifted keys are left to the focused control's normal handling, such as arrow keys
            ' moving the list selection.
            If Not e.Shift Then
                Exit Sub
            End If

            Select Case e.KeyCode
                Case Keys.F2
                    btnRed.PerformClick()
                    e.SuppressKeyPress = True
                Case Keys.F3
                    btnGreen.PerformClick()
                    e.SuppressKeyPress = True
                Case Keys.F11
                    My.Computer.Keyboard.SendKeys("+{TAB}")
                    e.SuppressKeyPress = True
            End Select

        End If
    End Sub

    ''' <summary>
    ''' Central handler for named buttons, called by the remote and by Main_KeyDown for mapped keys.
    ''' eHome launches the eHomeLaunch entry whatever the window state. Other buttons act only while
    ''' the form is not minimised, and then every button is checked against the hot button list for
    ''' a double press.
    ''' </summary>
    Private Sub MceRemote_ButtonPressed(ByVal keyPressed As String) Handles MceRemote.ButtonPressed

        LogAction("Processed remote key: " & keyPressed)
        'Any key press but Green, which confirms it, cancels a pending close prompt

        If closingLauncher AndAlso keyPressed <> "GreenButton" Then
            ShowStatus("", False)
            closingLauncher = False
        End If

        If keyPressed = "eHome" Then

            Dim eHomeApp As System.Xml.XmlNode
            Dim eHomeWindowTitle As String
            Dim eHomeProgramLocation As String
            Dim eHomeMaximise, eHomeMinimise, eHomeInhibitMinimiseList As Boolean

            ' eHomeLaunch uses the same child elements as a launch option; without it, eHome only
            ' logs.
            If Not tfbSettings.SettingsDocument.DocumentElement.SelectSingleNode("eHomeLaunch") Is Nothing Then
                eHomeApp = tfbSettings.SettingsDocument.DocumentElement.SelectSingleNode("eHomeLaunch")

                eHomeWindowTitle = ""
                If Not eHomeApp.SelectSingleNode("windowTitle") Is Nothing Then
                    eHomeWindowTitle = eHomeApp.SelectSingleNode("windowTitle").InnerText
                End If

                eHomeProgramLocation = ""
                If Not eHomeApp.SelectSingleNode("programLocation") Is Nothing Then
                    eHomeProgramLocation = eHomeApp.SelectSingleNode("programLocation").InnerText
                End If

                ' These flags depend only on whether the element exists; its content is ignored.
                eHomeMaximise = Not (eHomeApp.SelectSingleNode("maximise") Is Nothing)
                eHomeMinimise = Not (eHomeApp.SelectSingleNode("minimise") Is Nothing)
                eHomeInhibitMinimiseList = Not (eHomeApp.SelectSingleNode("inhibitMinimiseList") Is Nothing)

                If LaunchApplication(eHomeWindowTitle, eHomeProgramLocation, eHomeMaximise, eHomeMinimise, eHomeInhibitMinimiseList) Then

                    ' The launcher is minimised after a successful launch so the target
                    ' application stays in front.
                    Me.WindowState = FormWindowState.Minimized

                Else

                    LogAction("Unable to implement the eHome option")

                End If

                eHomeApp = Nothing

            Else

                LogAction("No eHome processing specified")

            End If

            ' eHome never reaches the hot button check below.
            Exit Sub

        End If

        'While the launcher is minimised, buttons are not passed to this form,
        'otherwise a press meant for another application would be processed here.
        'Hot buttons are still checked below.
        If Me.WindowState = FormWindowState.Minimized Then
            LogAction("Ignored - no focus")
        ElseIf keyPressed = "RedButton" Then
            btnRed.PerformClick()
        ElseIf keyPressed = "GreenButton" Then
            btnGreen.PerformClick()
        ElseIf keyPressed = "Tab" Then
            ' SendKeys goes to the focused window, which is this form, because the minimised case
            ' was excluded above.
            My.Computer.Keyboard.SendKeys("{TAB}")
        ElseIf keyPressed = "BackTab" Then
            My.Computer.Keyboard.SendKeys("+{TAB}")
        ElseIf keyPressed = "PageUp" Then
            My.Computer.Keyboard.SendKeys("{PgUp}")
        ElseIf keyPressed = "PageDown" Then
            My.Computer.Keyboard.SendKeys("{PgDn}")
        End If

        'Check whether the key pressed is a hot key designated in the settings file.

        Dim hotButton As Boolean = False
        Dim hotButtons() As String

        ' A missing hotButtons list is treated as a fatal settings error and raised as an
        ' exception.
        hotButtons = tfbSettings.GetStringList("hotButtons")

        If hotButtons Is Nothing Then
            Throw New Exception("Settings file does not specify any hot buttons")
        End If

        ' Names are compared exactly, including case.
        For Each s As String In hotButtons
            If s = keyPressed Then
                hotButton = True
                Exit For
            End If
        Next

        If hotButton Then

            ' A double press is the same hot button arriving before timerDoubleClick fires. With a
            ' 500ms interval, presses at 0ms and 300ms match; a second press at 600ms finds
            ' lastKey already cleared and starts a new first press.
            If keyPressed = lastKey Then
                'The same hot button was just pressed twice
                LogAction("Hot key double-pressed")
                lastKey = ""
                Me.timerDoubleClick.Enabled = False
                ' Runs hotButtonDelay + 1 passes of DoEvents, so 5000 gives 5001 passes; the real
                ' pause depends on how many messages are waiting.
                For lc As Integer = 0 To hotButtonDelay
                    Application.DoEvents()
                Next

                ' Listed windows are minimised first, and then the launcher is restored on top of
                ' them.
                Me.MinimiseWindows()

                'Bring the launcher back to the front
                Me.Focus()

                Me.WindowState = FormWindowState.Normal
                Exit Sub
            Else
                'First press of the hot button.  Remember the key
                'and wait for a second press 
                lastKey = keyPressed
                'the length of time that we allow for a double press
                timerDoubleClick.Interval = tfbSettings.GetIntegerSetting("launcherClickInterval", 500)
                ' The timer ends the double-press window by clearing lastKey when it fires.
                timerDoubleClick.Enabled = True
                'Exit the sub - we have processed all this hot button activity.
                Exit Sub
            End If
        End If
    End Sub

#End Region

#Region "Buttons for selecting to launch or quit from the launcher"

    ''' <summary>
    ''' Red only hides the launcher; quitting goes through the close row and its confirmation.
    ''' </summary>
    Private Sub btnRed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRed.Click
        Me.WindowState = FormWindowState.Minimized
    End Sub

    ''' <summary>
    ''' The focus handlers swap foreground and background colours, so the focused button stands out
    ''' with a white background.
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
    ''' Filled by BuildList; index i holds the settings for list row i, for rows 0 to
    ''' numberOfOptions - 1.
    ''' </summary>
    Dim launchOptions() As LaunchOption = Nothing
    ''' <summary>
    ''' Rows after the configured options are fixed: numberOfOptions is the sleep toggle, +1 is help
    ''' and +2 is close.
    ''' </summary>
    Dim numberOfOptions As Integer = 0
    ''' <summary>
    ''' Acts on the selected row. With three configured options, rows 0 to 2 launch, row 3 toggles
    ''' sleep, row 4 shows help and row 5 asks to close. The fixed rows are tested from the highest
    ''' index down.
    ''' </summary>
    Private Sub btnGreen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGreen.Click

        If listActions.SelectedIndex >= numberOfOptions + 2 Then
            'This option is the shut down launcher option
            If closingLauncher Then
                ' End after Application.Exit stops the process at once, without returning to the
                ' message loop.
                Me.Close()
                Application.Exit()
                End
            Else
                ' The prompt is kept showing until another key clears it or a second green press
                ' confirms.
                ShowStatus(RegionaliseText("TFL3", "Press OK or Enter to confirm shut down"), True)
                closingLauncher = True
            End If

        ElseIf listActions.SelectedIndex >= numberOfOptions + 1 Then
            'This option is the help option
            Dim helpForm As Help
            Dim myHelp As String = tfbSettings.GetStringSetting("launcherHelp", "")
            ' When no help text is configured, the help row does nothing.
            If myHelp = "" Then
                'suppress option
                Exit Sub
            Else
                helpForm = New Help
                ' showingHelp wraps ShowDialog so the deactivation caused by the dialog does not
                ' minimise the launcher.
                showingHelp = True
                With helpForm
                    .HelpText = myHelp
                    .ShowDialog()
                    .Dispose()
                End With
                showingHelp = False

                'Put focus back to the remote control
                Me.MceRemote.Initialize(Me.Handle, &H100)
            End If

        ElseIf listActions.SelectedIndex = numberOfOptions Then
            'This option is the Prevent/Allow Go To Sleep option
            timerPreventSleep.Enabled = Not timerPreventSleep.Enabled
            ' Rebuilding re-reads the options from settings, flips the toggle row's text and
            ' resets the selection to row 0.
            BuildList()
        Else
            ' Launches with the stored settings for the selected row; success hides the launcher,
            ' and failure shows a timed status message.
            If LaunchApplication(launchOptions(listActions.SelectedIndex).windowTitle, launchOptions(listActions.SelectedIndex).programLocation, launchOptions(listActions.SelectedIndex).maximise, launchOptions(listActions.SelectedIndex).minimise, launchOptions(listActions.SelectedIndex).inhibitMinimiseList) Then
                'Hide this form
                Me.WindowState = FormWindowState.Minimized
            Else
                'A problem was encountered
                ShowStatus(RegionaliseText("TFL2", "Unable to activate or run the selected option"), False)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Unless inhibited, listed windows are minimised first. A window with the given title is
    ''' restored if it is minimised, then activated by title; if activation fails and a program
    ''' location is set, the program is started. For example, if a titled program is not running,
    ''' FindWindow finds nothing, AppActivate throws and Shell starts it, so the result is True. An
    ''' empty title with an empty location gives False.
    ''' </summary>
    Private Function LaunchApplication(ByVal WindowTitle As String, ByVal ProgramLocation As String, ByVal Maximise As Boolean, ByVal Minimise As Boolean, ByVal InhibitMinimiseList As Boolean) As Boolean
        'Returns true if the application was either activated or started.  Returns false if an error was encountered.

        'Minimse everything except this form
        If Not InhibitMinimiseList Then
            MinimiseWindows()
        End If

        Try
            Dim Hwnd As IntPtr
            Dim wp As WindowPlacement
            Dim r As Integer
            ' FindWindowA matches the whole trimmed title and returns IntPtr.Zero when nothing
            ' matches, which makes GetWindowPlacement return 0.
            Hwnd = FindWindow(Nothing, WindowTitle.Trim)

            ' The API requires Length to hold the structure size before the call.
            wp.Length = Marshal.SizeOf(wp)
            r = GetWindowPlacement(Hwnd, wp)

            If r = 0 Then
                'Operation failed - move on.
            Else
                ' Only minimised windows are restored; a window that is already showing keeps its
                ' placement.
                If wp.showCmd = SW_SHOWMINIMIZED Then
                    'The window is minimised, so restore it.  If the flags say that
                    'the window was maximised before it was minimised, restore it
                    'maximised, otherwise restore it to its normal position.
                    If (wp.flags And WPF_RESTORETOMAXIMIZED) = WPF_RESTORETOMAXIMIZED Then
                        wp.showCmd = SW_MAXIMIZE
                    Else
                        wp.showCmd = SW_NORMAL
                    End If
                    r = SetWindowPlacement(Hwnd, wp)
                    LogAction("Restore request returned: " & r.ToString)
                End If
            End If
        Catch ex As Exception
            'This only restores the window if the application is already running,
            'so any exception here is ignored.
        End Try


        'Try to activate the application 
        Dim bActivated As Boolean = False
        If WindowTitle.Trim = "" Then
            'No window title is supplied, so there is nothing to activate.
        Else
            'There is a window title, so try and activate it directly
            Try
                AppActivate(WindowTitle.Trim)
                bActivated = True
            Catch ex As Exception
                'Activation failed, probably because the window does not exist,
                'so record the failure and carry on.
                LogAction("Attempt to activate application: " & WindowTitle.Trim & " failed with: " & ex.Message)
            End Try
        End If

        'If the application was not already running, try and launch the coded program location
        Dim bLaunched As Boolean = False
        ' Start the program only when activation failed. Maximise wins when both maximise and
        ' minimise are set.
        If Not bActivated AndAlso ProgramLocation.Trim <> "" Then
            Try
                If Maximise Then
                    Shell(ProgramLocation.Trim, AppWinStyle.MaximizedFocus)
                ElseIf Minimise Then
                    Shell(ProgramLocation.Trim, AppWinStyle.MinimizedFocus)
                Else
                    Shell(ProgramLocation.Trim, AppWinStyle.NormalFocus)
                End If
                ' Success here only means Shell did not throw; the started program may still fail
                ' on its own.
                bLaunched = True
            Catch ex2 As Exception
                'the run failed.  This could be because of (a) incorrect
                'path or file name or (b) insufficient rights
                LogAction("Attempt to run: " & ProgramLocation.Trim & " failed with: " & ex2.Message)
            End Try
        End If

        If bActivated OrElse bLaunched Then
            'An application was found and (re)started
            Return True
        Else
            'Neither activating nor starting the application was possible
            Return False
        End If

    End Function
    ''' <summary>
    ''' Uses the same focus colour swap as the red button, in green.
    ''' </summary>
    Private Sub btnGreen_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGreen.GotFocus
        btnGreen.ForeColor = Color.Green
        btnGreen.BackColor = Color.White
    End Sub

    Private Sub btnGreen_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGreen.LostFocus
        btnGreen.ForeColor = Color.White
        btnGreen.BackColor = Color.Green
    End Sub
#End Region

#Region "Deal with displaying messages on the main Launcher screen"

    ''' <summary>
    ''' Shows a message in the top area of the form. An empty message only hides the label and stops
    ''' the timer. A label wider than the form less both margins is clamped to that width at the
    ''' left margin; otherwise it is right-aligned. For example, a 1300 wide form, a 30 margin and a
    ''' 900 wide label give Left = 370.
    ''' </summary>
    Public Sub ShowStatus(ByVal Message As String, ByVal KeepShowing As Boolean)
        labStatus.Hide()
        timerStatus.Enabled = False

        'Clear status
        If Message = "" Then
            Exit Sub
        End If

        labStatus.AutoSize = True
        labStatus.Text = Message

        ' Font size is relative to the 640 design width. Unlike Main_Load, CSng keeps fractional
        ' point sizes.
        Dim ratio As Double = Me.Width / 640
        labStatus.Font = New Font(initialStatusLabelFont.FontFamily, CSng(initialStatusLabelFont.Size * ratio), initialStatusLabelFont.Style)

        'alter label width to fit window width (max) and allow text
        'size to determine number of lines in label
        If labStatus.Width > (Me.Width - 2 * statusMargin) Then
            ' The auto-sized height is captured before AutoSize is turned off, because resetting
            ' the width would not keep it otherwise.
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

        ' A persistent message stays until the next ShowStatus call hides it.
        If KeepShowing = False Then
            timerStatus.Interval = timeToShow
            timerStatus.Enabled = True
        End If
        ' Lets the label paint at once, even if the caller goes on with blocking work.
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Fires once after a timed message, because it disables itself.
    ''' </summary>
    Private Sub timerStatus_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerStatus.Tick
        labStatus.Hide()
        timerStatus.Enabled = False
    End Sub
#End Region

#Region "Hot button double-press expiry timer"

    ''' <summary>
    ''' The double-press window has expired, so the next hot button press counts as a first press.
    ''' </summary>
    Private Sub timerDoubleClick_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerDoubleClick.Tick
        lastKey = ""
        timerDoubleClick.Enabled = False
    End Sub
#End Region

#Region "Keep the workstation awake"

    Const ES_SYSTEM_REQUIRED As Integer = 1
    ''' <summary>
    ''' Each tick tells Windows the system is in use, which resets the idle sleep timer for as long
    ''' as the timer stays enabled.
    ''' </summary>
    Private Sub timerPreventSleep_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerPreventSleep.Tick
        SetThreadExecutionState(ES_SYSTEM_REQUIRED)
    End Sub
#End Region

#Region "Populate the listbox to show launcher options to the user"

    ''' <summary>
    ''' Rebuilds launchOptions from index 0 using every option element under launchOptions, then
    ''' refills the list with their display texts and the three fixed rows. The sleep row's text
    ''' follows the timer state, and selection always returns to row 0. With no options, row 0 is
    ''' the sleep toggle.
    ''' </summary>
    Public Sub BuildList()

        numberOfOptions = 0
        With tfbSettings

            Dim aOption As System.Xml.XmlNode

            'Build the shortcuts
            If Not .SettingsDocument.DocumentElement.SelectSingleNode("launchOptions") Is Nothing Then
                For Each aOption In .SettingsDocument.DocumentElement.SelectSingleNode("launchOptions").SelectNodes("option")
                    With aOption
                        'Expand the array by one 
                        ReDim Preserve launchOptions(numberOfOptions)

                        If Not .SelectSingleNode("display") Is Nothing Then
                            launchOptions(numberOfOptions).display = .SelectSingleNode("display").InnerText
                        Else
                            ' An option without a display element gets a numbered label, so a
                            ' third such option shows "Exit option 3".
                            launchOptions(numberOfOptions).display = "Exit option " & (numberOfOptions + 1).ToString
                        End If

                        If Not .SelectSingleNode("windowTitle") Is Nothing Then
                            launchOptions(numberOfOptions).windowTitle = .SelectSingleNode("windowTitle").InnerText
                        Else
                            launchOptions(numberOfOptions).windowTitle = ""
                        End If

                        If Not .SelectSingleNode("programLocation") Is Nothing Then
                            launchOptions(numberOfOptions).programLocation = .SelectSingleNode("programLocation").InnerText
                        Else
                            launchOptions(numberOfOptions).programLocation = ""
                        End If

                        ' Flags depend only on whether the element exists.
                        launchOptions(numberOfOptions).minimise = Not (.SelectSingleNode("minimise") Is Nothing)
                        launchOptions(numberOfOptions).maximise = Not (.SelectSingleNode("maximise") Is Nothing)
                        launchOptions(numberOfOptions).inhibitMinimiseList = Not (.SelectSingleNode("inhibitMinimiseList") Is Nothing)

                        numberOfOptions = numberOfOptions + 1

                    End With
                Next
            End If

        End With

        listActions.Items.Clear()
        For lc As Integer = 0 To numberOfOptions - 1
            listActions.Items.Add(launchOptions(lc).display)
        Next

        If timerPreventSleep.Enabled Then
            listActions.Items.Add(RegionaliseText("TFL7", "Allow auto sleep/hibernate"))
        Else
            listActions.Items.Add(RegionaliseText("TFL6", "Prevent auto sleep/hibernate"))
        End If
        listActions.Items.Add(RegionaliseText("TFL5", "Help with using the launcher"))
        listActions.Items.Add(RegionaliseText("TFL1", "Close down the launcher"))
        listActions.SelectedIndex = 0
    End Sub

#End Region

#Region "Minimse all windows from a list, appart from this window"

    ''' <summary>
    ''' Windows listed by title are minimised first, then those listed by class.
    ''' </summary>
    Public Sub MinimiseWindows()
        MinimiseWindowsFromList("minimiseList", False)
        MinimiseWindowsFromList("minimiseByClassList", True)
    End Sub

    ''' <summary>
    ''' Minimises, for each entry in the named settings list, the window found by title or by class
    ''' name. FindWindow returns a single window, so only one window is handled per entry. A missing
    ''' list does nothing.
    ''' </summary>
    Public Sub MinimiseWindowsFromList(ByVal ListName As String, ByVal MinimiseByClass As Boolean)

        Dim minimiseList() As String
        minimiseList = tfbSettings.GetStringList(ListName)

        If minimiseList Is Nothing Then
            'No settings file entry - do nothing
        Else
            For Each windowToMinimise As String In minimiseList
                'Find the window handle
                Dim Hwnd As IntPtr
                Hwnd = IntPtr.Zero

                If MinimiseByClass Then
                    Hwnd = FindWindow(windowToMinimise, Nothing)
                    LogAction("Find window: '" & windowToMinimise & "' by class, result is: " & Hwnd.ToString)
                Else
                    Hwnd = FindWindow(Nothing, windowToMinimise)
                    LogAction("Find window: '" & windowToMinimise & "' by name, result is: " & Hwnd.ToString)
                End If

                If Not Hwnd = IntPtr.Zero Then
                    'Found the window - get its details
                    Dim rc As Integer
                    Dim wp As WindowPlacement
                    ' Length must be set before GetWindowPlacement, as in LaunchApplication.
                    wp.Length = Marshal.SizeOf(wp)
                    rc = GetWindowPlacement(Hwnd, wp)

                    'If the operation succeeded and the window is not minimised - set its status to minimised
                    If rc <> 0 AndAlso wp.showCmd <> SW_SHOWMINIMIZED Then
                        ' The rest of the placement is kept and only the show state is changed.
                        wp.showCmd = SW_MINIMIZE
                        rc = SetWindowPlacement(Hwnd, wp)
                        LogAction("Minimise request returned: " & rc.ToString)
                    Else
                        ' Also reached when the window is already minimised, with a nonzero return
                        ' value.
                        LogAction("Window not minimised.  Return value: " & rc.ToString & ", placement: " & wp.showCmd)
                    End If

                End If
            Next
        End If
    End Sub
#End Region

#Region "Structure for shortcuts in the settings file"

    ''' <summary>
    ''' One entry per option element, filled by BuildList and read by btnGreen_Click.
    ''' </summary>
    Structure LaunchOption
        Dim display As String
        Dim windowTitle As String
        Dim programLocation As String
        Dim minimise As Boolean
        Dim maximise As Boolean
        Dim inhibitMinimiseList As Boolean
    End Structure

#End Region

#Region "Declare APIs for restoring and minimising windows"
    Private Declare Function SetThreadExecutionState Lib "kernel32" (ByVal esFlags As Integer) As Integer
    ''' <summary>
    ''' The ANSI version with string marshalling; passing Nothing for either argument leaves that
    ''' criterion unused.
    ''' </summary>
    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpClassName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpWindowName As String) As IntPtr

    ''' <summary>
    ''' Sequential layout makes these structures match the Win32 RECT, POINT and WINDOWPLACEMENT
    ''' layouts field for field.
    ''' </summary>
    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential)> _
    Public Structure Rect
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
    End Structure
    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential)> _
    Structure PointAPI
        Dim x As Integer
        Dim y As Integer
    End Structure
    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential)> _
    Structure WindowPlacement
        Dim Length As Integer
        Dim flags As Integer
        Dim showCmd As Integer
        Dim ptMinPosition As PointAPI
        Dim ptMaxPosition As PointAPI
        Dim rcNormalPosition As Rect
    End Structure
    ''' <summary>
    ''' Both calls return nonzero on success, and callers here treat 0 as failure.
    ''' </summary>
    Private Declare Function GetWindowPlacement Lib "user32" (ByVal hwnd As IntPtr, ByRef lpwndpl As WindowPlacement) As Integer
    Private Declare Function SetWindowPlacement Lib "user32" (ByVal hwnd As IntPtr, ByRef lpwndpl As WindowPlacement) As Integer

    'WINDOWPLACEMENT->showCmd values
    Const SW_SHOWNOACTIVATE As Integer = 4
    Const SW_SHOWMINIMIZED As Integer = 2
    Const SW_NORMAL As Integer = 1
    Const SW_MINIMIZE As Integer = 6
    Const SW_MAXIMIZE As Integer = 3
    Const SW_SHOW As Integer = 5

    'WINDOWPLACEMENT->flags values
    Const WPF_RESTORETOMAXIMIZED As Integer = 2

#End Region

#Region "Handle all errors"

    ''' <summary>
    ''' Both global exception routes end in ErrorHandler, which always closes the program.
    ''' </summary>
    Private Sub HandleThreadException(ByVal Sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
        ErrorHandler(e.Exception)
    End Sub

    Private Sub HandleUnhandledException(ByVal Sender As Object, ByVal SuppliedException As UnhandledExceptionEventArgs)

        ErrorHandler(SuppliedException.ExceptionObject)

    End Sub

    ''' <summary>
    ''' Appends the error details and stack trace to TFLError.log in the Documents folder and shows
    ''' a message giving the file path. If logging fails, a box shows both errors instead. Either
    ''' way, Finally ends the program.
    ''' </summary>
    Private Sub ErrorHandler(ByVal e As Exception)

        ' Captured before the Try so the fallback message can still show it.
        Dim errorDetails As String = e.Message

        Try

            Dim logFileName As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments)
            logFileName = logFileName & "\TFLError.log"
            ' FileMode.Append creates the file if needed and keeps earlier entries.
            Dim logStream As New FileStream(logFileName, FileMode.Append)
            ' ASCII encoding turns any non-ASCII characters into question marks.
            Dim wHandle As New StreamWriter(logStream, Encoding.ASCII)

            wHandle.WriteLine("=========================================================================================")
            wHandle.WriteLine("Please send this file to help@support.example")
            wHandle.WriteLine("Thank you for your assistance and our apology")
            wHandle.WriteLine("for the inconvenience.")
            wHandle.WriteLine("")
            wHandle.WriteLine("Error encountered at " & Format(Now, "d MMMM yyyy HH:mm"))
            wHandle.WriteLine("")
            wHandle.WriteLine("Ten Foot Launcher version: " & versionNumber & minorVersionNumber)
            wHandle.WriteLine("")
            wHandle.WriteLine("Error was:")
            wHandle.WriteLine("  " & errorDetails)
            wHandle.WriteLine("")
            wHandle.WriteLine("Error was in object: " & e.Source)
            wHandle.WriteLine("")
            wHandle.WriteLine("Stack trace follows:")
            wHandle.WriteLine(e.StackTrace)
            wHandle.WriteLine("")
            wHandle.WriteLine("")


            wHandle.Close()

            MessageBox.Show("We are sorry, but an unexpected problem has occurred in the Ten Foot Launcher." & vbNewLine & vbNewLine & "Details of the problem have been written to file:" & vbNewLine & logFileName & "." & vbNewLine & vbNewLine & "It would help us understand and correct the problem if you could send a copy of" & vbNewLine & "this file to us at Email address help@support.example" & vbNewLine & vbNewLine & "The program will close when you click 'OK'.", "Unexpected Problem", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Catch ex As Exception
            MessageBox.Show("We are sorry, but an unexpected problem has occurred in the Ten Foot Launcher." & vbNewLine & vbNewLine & "Unfortunately we have also been unable to log the error." & vbNewLine & vbNewLine & "It would help us understand and correct the problem if you could Email us at help@support.example with this detail:" & vbNewLine & vbNewLine & "Original error:" & vbNewLine & errorDetails & vbNewLine & "Logging error:" & vbNewLine & ex.Message & vbNewLine & vbNewLine & "The program will close when you click 'OK'.", "Unexpected Problem", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs after whichever message box was dismissed; End stops the process at once.
            Application.Exit()
            End
        End Try

    End Sub

#End Region



End Class
