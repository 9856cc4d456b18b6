' Lists the visible top-level windows of other programs and applies a chosen command to the
' selected one: activate, minimise, maximise, restore, close, refresh, help or shut down. Input
' comes from the keyboard or from remote-control presses. On load the form reads its settings,
' scales and centres itself, fills the command list and builds the window list through an
' EnumWindows callback that records each title and handle in the windows array. DoAction reads the
' selected index of both list boxes and acts through window-placement calls, AppActivate or a
' posted WM_CLOSE. Shutting down takes two steps, with closingProgramManager carrying the pending
' confirmation between the Close TFPM command and Enter.
Imports TenFootClasses
Public Class Main
    Inherits System.Windows.Forms.Form

    ' These functions manipulate windows other than our own.
    ' The one I wanted to use (GetWindowModuleFileName(Handle)) 
    ' was not in Win95/98/Me

    Declare Function EnumWindows Lib "user32" Alias "EnumWindows" (ByVal lpfn As EnumWinProcDelegate, ByRef lParam As Integer) As Boolean
    ''' <summary>
    ''' The A aliases are the ANSI forms, so titles come back as single-byte text; the length lets
    ''' the caller size the buffer for GetWindowText.
    ''' </summary>
    Private Declare Function GetWindowTextLength Lib "user32" Alias "GetWindowTextLengthA" (ByVal hWnd As IntPtr) As Integer
    Private Declare Function IsWindowVisible Lib "user32" Alias "IsWindowVisible" (ByVal hWnd As IntPtr) As Boolean
    Private Declare Function PostMessage Lib "User32" Alias "PostMessageA" (ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Boolean
    Private Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" (ByVal hWnd As IntPtr, ByVal lpString As System.Text.StringBuilder, ByVal cch As Integer) As Integer
    ''' <summary>
    ''' The structure is passed ByRef so the API can fill it in, and its Length field must be set to
    ''' the structure's marshalled size before the call.
    ''' </summary>
    Private Declare Function GetWindowPlacement Lib "user32" (ByVal hwnd As IntPtr, ByRef lpwndpl As WindowPlacement) As Integer
    Private Declare Function SetWindowPlacement Lib "user32" (ByVal hwnd As IntPtr, ByRef lpwndpl As WindowPlacement) As Integer

    ''' <summary>
    ''' Kept as the base for every status message's scaled font, so repeated scaling never
    ''' compounds; ShowStatus takes care never to dispose it.
    ''' </summary>
    Private initialStatusLabelFont As System.Drawing.Font
    ''' <summary>
    ''' Gap in pixels between the status label and the form's edges, read from settings with a
    ''' default of 30.
    ''' </summary>
    Private statusMargin As Integer
    ''' <summary>
    ''' Milliseconds a non-persistent status message stays up, default 1500, used as the timer
    ''' interval.
    ''' </summary>
    Private timeToShow As Integer
    ''' <summary>
    ''' Set only by the last command and cleared by any non-Enter key or any remote button, so Enter
    ''' exits only straight after the confirmation prompt.
    ''' </summary>
    Private closingProgramManager As Boolean
    ''' <summary>
    ''' Main_Activated skips a rebuild when this is under a second old.
    ''' </summary>
    Private timeOfLastScreenBuild As Date = Now()

    ''' <summary>
    ''' Values for the showCmd field; the normal pair share 1 and the maximised pair share 3, so
    ''' testing against either name matches the same state.
    ''' </summary>
    Private Const SW_SHOWNORMAL As Integer = 1
    Private Const SW_NORMAL As Integer = 1
    Private Const SW_SHOWMINIMIZED As Integer = 2
    Private Const SW_SHOWMAXIMIZED As Integer = 3
    Private Const SW_MAXIMIZE As Integer = 3
    Private Const SW_MINIMIZE As Integer = 6

    ''' <summary>
    ''' WPF_RESTORETOMAXIMIZED is a bit in the placement flags saying a minimised window should come
    ''' back maximised.
    ''' </summary>
    Private Const WM_CLOSE As Integer = &H10
    Private Const WPF_RESTORETOMAXIMIZED As Integer = 2

    ''' <summary>
    ''' Field order matches the Win32 POINT layout, two 32-bit integers.
    ''' </summary>
    Public Structure PointAPI
        Dim x As Integer
        Dim y As Integer
    End Structure

    ''' <summary>
    ''' Field order matches the Win32 RECT layout; reordering it would corrupt the placement data.
    ''' </summary>
    Public Structure Rect
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
    End Structure

    ''' <summary>
    ''' Pairs a title, which AppActivate uses, with the handle that the placement calls and the
    ''' close message use.
    ''' </summary>
    Public Structure Window
        Dim WindowTitle As String
        Dim WindowHandle As IntPtr
    End Structure

    ''' <summary>
    ''' Mirrors the Win32 WINDOWPLACEMENT layout field for field, so Marshal.SizeOf on it yields the
    ''' Length the API expects.
    ''' </summary>
    Public Structure WindowPlacement
        Dim Length As Integer
        Dim flags As Integer
        Dim showCmd As Integer
        Dim ptMinPosition As PointAPI
        Dim ptMaxPosition As PointAPI
        Dim rcNormalPosition As Rect
    End Structure

    ''' <summary>
    ''' Grown one slot at a time by EnumWindowsProc; numberOfWindows counts the slots filled in the
    ''' current build.
    ''' </summary>
    Dim windows As Window()
    Dim numberOfWindows As Integer

    Private Sub Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf HandleUnhandledException
        AddHandler Application.ThreadException, AddressOf HandleThreadException

        ' Create tf bar settings object
        tfbSettings = New ProgramSettings(System.IO.Path.Combine(Application.StartupPath, "TenFootProgramManagerSettings.xml"), System.IO.Path.Combine(Application.StartupPath, "Personal.TenFootProgramManagerSettings.xml"), System.IO.Path.Combine(Application.StartupPath, "Regional.TenFootProgramManagerSettings.xml"), "")

        ' Read settings values
        timeToShow = tfbSettings.GetIntegerSetting("timeToShowStatus", 1500)
        ' Settings keys with the defaults used when the settings files lack them.
        statusMargin = tfbSettings.GetIntegerSetting("statusMessageMargin", 30)

        ' Status labelfont
        initialStatusLabelFont = labStatus.Font

        ' Resize form if screen resolution bigger than 640 x 480
        If CSng(System.Windows.Forms.Screen.GetWorkingArea(Me).Width / 640) > CSng(System.Windows.Forms.Screen.GetWorkingArea(Me).Height / 480) Then
            ' Picks the smaller of the width and height ratios so the form fits both ways; at
            ' 1920x1080, 3 > 2.25 so it scales by height, 2.25; at 1280x1024, 2 < 2.133 so it
            ' scales by width, 2.
            ScaleForm(Me, (System.Windows.Forms.Screen.GetWorkingArea(Me).Height / 480))
        Else
            ScaleForm(Me, (System.Windows.Forms.Screen.GetWorkingArea(Me).Width / 640))
        End If

        ' Make any adjustment due to scaling
        If listCommands.Left + listCommands.Width < listWindows.Left Then
            ' Scaling can leave a gap or an overlap between the lists; a gap is closed by widening
            ' the commands list, an overlap by shrinking the windows list by the overlapping
            ' amount.
            listCommands.Width = listWindows.Left - 1
        Else
            listWindows.Width = listWindows.Width - (listCommands.Width + 1 - listWindows.Left)
        End If

        ' Centre form (small so Y matters)
        Me.Left = (System.Windows.Forms.Screen.GetWorkingArea(Me).Width - Me.Width) / 2
        ' Assigning the division result to an Integer property rounds it to whole pixels.
        Me.Top = (System.Windows.Forms.Screen.GetWorkingArea(Me).Height - Me.Height) / 2

        ' Make form bottom label blank
        labSelected.Text = ""

        ' Build commands list for the list box
        listCommands.Items.Clear()
        ' The order of these items is the contract with DoAction's Select Case: indexes 0 to 6 map
        ' to its cases, and Close TFPM at index 7 falls into Case Else.
        listCommands.Items.Add(RegionaliseText("main1", "Activate"))
        listCommands.Items.Add(RegionaliseText("main2", "Minimise"))
        listCommands.Items.Add(RegionaliseText("main3", "Maximise"))
        listCommands.Items.Add(RegionaliseText("main16", "Restore"))
        listCommands.Items.Add(RegionaliseText("main4", "Close"))
        listCommands.Items.Add(RegionaliseText("main5", "Refresh"))
        listCommands.Items.Add(RegionaliseText("main15", "Help"))
        listCommands.Items.Add(RegionaliseText("main6", "Close TFPM"))

        ' Preselecting the first command means DoAction always finds a valid command.
        listCommands.SelectedIndex = 0

        ' Build windows list for the list box
        BuildWindowsList()

        ' Show version # on bottom bar
        labSelected.Text = RegionaliseText("main14", "Version") & ": " & versionNumber & minorVersionNumber

        ' Grab focus
        Me.Focus()

        ' Start receiving remote button presses
        MceRemote.Initialize(Me.Handle, 0)

    End Sub
    ''' <summary>
    ''' Rebuilds the list on returning to this form, but not within a second of the last build, such
    ''' as the one Load has just done.
    ''' </summary>
    Private Sub Main_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

        If Now.Subtract(timeOfLastScreenBuild).TotalSeconds > 1 Then
            BuildWindowsList()
        End If

    End Sub
    ' Override windProc to receive MCE button presses
    Protected Overrides Sub WndProc(ByRef msg As System.Windows.Forms.Message)

        ' The handler returns True when it has consumed the message; only other messages reach the
        ' base form processing.
        If MceRemote.WndProcHandler(msg.Msg, msg.LParam, tfbSettings, "") = False Then MyBase.WndProc(msg)

    End Sub
    Private Sub listWindows_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles listWindows.DoubleClick
        DoAction()
    End Sub
    ''' <summary>
    ''' The focused list turns black on white and the other yellow on black, showing which list the
    ''' arrow keys move in.
    ''' </summary>
    Private Sub listWindows_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles listWindows.GotFocus
        listWindows.ForeColor = System.Drawing.Color.Black
        listWindows.BackColor = System.Drawing.Color.White

        listCommands.ForeColor = System.Drawing.Color.Yellow
        listCommands.BackColor = System.Drawing.Color.Black

    End Sub
    Private Sub listWindows_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles listWindows.SelectedIndexChanged
        ' Guards against -1, which SelectedIndex holds while the list is empty or just cleared.
        If listWindows.SelectedIndex >= 0 Then labSelected.Text = windows(listWindows.SelectedIndex).WindowTitle
    End Sub
    Private Sub listCommands_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles listCommands.DoubleClick
        DoAction()
    End Sub
    Private Sub listCommands_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles listCommands.GotFocus

        listCommands.ForeColor = System.Drawing.Color.Black
        listCommands.BackColor = System.Drawing.Color.White

        listWindows.ForeColor = System.Drawing.Color.Yellow
        listWindows.BackColor = System.Drawing.Color.Black

    End Sub
    ''' <summary>
    ''' Shared by the form and both lists. Modifier keys alone return early so that pressing Shift,
    ''' Ctrl or Alt does not cancel a pending shutdown confirmation.
    ''' </summary>
    Private Sub Main_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown, listCommands.KeyDown, listWindows.KeyDown
        ' Drop SHIFT and CONTROL and ALT modifications, and then look for known values in settings file

        If e.KeyCode = Keys.ShiftKey Then Exit Sub
        If e.KeyCode = Keys.Menu Then Exit Sub
        If e.KeyCode = Keys.ControlKey Then Exit Sub

        Dim keyPressed, actionToTake As String

        ' KeyCode names such as D8 for the 8 key become the lookup keys; Shift+8 and Shift+3 are
        ' renamed Star and Hash.
        keyPressed = e.KeyCode.ToString()
        If keyPressed = "Back" Then keyPressed = "Backspace"
        If keyPressed = "D8" AndAlso e.Shift = True Then keyPressed = "Star" ' Test for an '*'
        If keyPressed = "D3" AndAlso e.Shift = True Then keyPressed = "Hash" ' Test for a '#'

        ' Return any mapped action
        actionToTake = tfbSettings.LookupValue("actionToTake", keyPressed)

        ' Action to take found, so use it
        If actionToTake <> "" Then

            ' If have been told to send some text, use sendKeys to type it
            If actionToTake.StartsWith("Send") AndAlso actionToTake.Length > 4 Then
                ' A value like SendHello types Hello; the length test keeps a bare Send, with
                ' nothing after it, out of this branch.
                My.Computer.Keyboard.SendKeys(actionToTake.Substring(4))

            Else
                ' Action found, so fake it
                MceRemote_ButtonPressed(actionToTake)
            End If

            e.SuppressKeyPress = True
            Exit Sub

        End If

        ' No action to take was found, so process the keypress

        If e.KeyCode = Keys.Enter Then
            ' Enter confirms shutdown only when the last command armed it; End then stops the
            ' process at once.
            If closingProgramManager = True Then
                Me.Close()
                Application.Exit()
                End
            Else
                DoAction()
            End If
            e.SuppressKeyPress = True

        Else

            ' Kill status line
            ShowStatus("", False)
            closingProgramManager = False

        End If

        If e.KeyCode = Keys.F1 Then

            ' Activate help screen
            ShowHelp("programManagerHelp")

            ' Re-grab keyboard focus
            MceRemote.Initialize(Me.Handle, 0)

            ' Make sure normal action not done for this key
            e.SuppressKeyPress = True

        ElseIf e.KeyCode = Keys.Left Then
            ' Left and Right move focus between the two lists; suppressing the key keeps the list
            ' box from handling the arrow itself.
            If listWindows.Focused Then listCommands.Focus()

            ' Make sure normal action not done for this key
            e.SuppressKeyPress = True
        ElseIf e.KeyCode = Keys.Right Then
            If listCommands.Focused Then listWindows.Focus()

            ' Make sure normal action not done for this key
            e.SuppressKeyPress = True

        End If

    End Sub
    ''' <summary>
    ''' Reached from real remote presses and from mapped keys. Any press cancels a pending shutdown,
    ''' and navigation names are replayed as keystrokes to the focused control. Names not listed
    ''' here do nothing.
    ''' </summary>
    Private Sub MceRemote_ButtonPressed(ByVal keyPressed As String) Handles MceRemote.ButtonPressed

        If closingProgramManager = True Then
            ShowStatus("", False)
            closingProgramManager = False
        End If

        ' Act on any other codes
        If keyPressed = "Tab" Then
            My.Computer.Keyboard.SendKeys("{TAB}")
        ElseIf keyPressed = "BackTab" Then
            My.Computer.Keyboard.SendKeys("+{TAB}")
        ElseIf keyPressed = "Help" Then
            ShowHelp("programManagerHelp")
            ' Re-grab keyboard focus
            MceRemote.Initialize(Me.Handle, 0)
        ElseIf keyPressed = "PageUp" Then
            My.Computer.Keyboard.SendKeys("{PgUp}")
        ElseIf keyPressed = "PageDown" Then
            My.Computer.Keyboard.SendKeys("{PgDn}")
        ElseIf keyPressed = "Refresh" Then
            BuildWindowsList()
        End If
    End Sub
    ''' <summary>
    ''' EnumWindows calls EnumWindowsProc once for each top-level window and returns only when done,
    ''' so the list is complete when the timestamp is recorded for the Activated throttle.
    ''' </summary>
    Public Sub BuildWindowsList()
        numberOfWindows = 0
        listWindows.Items.Clear()
        Dim CallBackDelegate As New EnumWinProcDelegate(AddressOf EnumWindowsProc)
        Dim result As Boolean
        result = EnumWindows(CallBackDelegate, Nothing)
        timeOfLastScreenBuild = Now()
    End Sub
    ''' <summary>
    ''' Keeps visible windows with a non-blank title, leaving out the desktop shell's Program
    ''' Manager and this form's own title. Returning True lets the enumeration continue.
    ''' </summary>
    Private Function EnumWindowsProc(ByVal hWnd As IntPtr, ByVal lParam As Integer) As Boolean

        If IsWindowVisible(hWnd) Then
            Dim length As Int32 = GetWindowTextLength(hWnd)
            ' A nonzero length converts to True, so windows with no title are skipped.
            If length Then
                ' The extra character leaves room for the terminating null, and passing the
                ' capacity makes GetWindowText truncate to fit.
                Dim sb As New System.Text.StringBuilder("", length + 1)
                GetWindowText(hWnd, sb, sb.Capacity)

                Dim winText As String = sb.ToString.Trim

                If winText.Trim <> "" AndAlso winText.Trim <> "Program Manager" AndAlso winText.Trim <> "Ten Foot Program Manager" Then
                    ' ReDim Preserve windows(n) gives n+1 elements, so the first window accepted
                    ' in a rebuild shrinks the array to one slot and drops the previous build's
                    ' entries.
                    ReDim Preserve windows(numberOfWindows)
                    windows(numberOfWindows).WindowHandle = hWnd
                    windows(numberOfWindows).WindowTitle = winText
                    numberOfWindows += 1

                    ' Re-sorts after every insert, so the array stays ordered by title throughout
                    ' the enumeration.
                    SortWindows()

                    ' Update GUI
                    listWindows.Items.Add(winText)

                    ' Make sure something is selected
                    listWindows.SelectedIndex = 0

                End If

            End If

        End If

        ' Returning False would stop EnumWindows early.
        Return True

    End Function
    ''' <summary>
    ''' Bubble sort by title with String.Compare, repeating passes until one makes no swap. For
    ''' titles C, A, B the first pass gives A, C, B and then A, B, C, and the second pass makes no
    ''' swap and stops. With a single element the inner loop runs 0 To -1 and does nothing.
    ''' </summary>
    Public Sub SortWindows()
        Dim h As Window

        Dim swapped As Boolean = True

        While swapped
            swapped = False

            For i As Integer = 0 To windows.GetUpperBound(0) - 1
                If String.Compare(windows(i).WindowTitle, windows(i + 1).WindowTitle) > 0 Then
                    swapped = True
                    h = windows(i + 1)
                    windows(i + 1) = windows(i)
                    windows(i) = h
                End If
            Next

        End While

    End Sub
    ''' <summary>
    ''' Acts on the windows entry at the windows list's selection, using the command list's index.
    ''' If a window turns out to be gone, the user is told through ShowStatus and the list is
    ''' rebuilt.
    ''' </summary>
    Public Sub DoAction()
        Dim Placement As WindowPlacement
        Select Case listCommands.SelectedIndex

            Case 0
                ' This window needs activating
                Try
                    ' A minimised window is first restored, maximised if its flags ask for that
                    ' and normal otherwise. Any failure here is swallowed so that activation is
                    ' still tried.
                    Placement.Length = System.Runtime.InteropServices.Marshal.SizeOf(Placement)
                    Dim i = GetWindowPlacement(windows(listWindows.SelectedIndex).WindowHandle, Placement)
                    If i <> 0 Then
                        If Placement.showCmd = SW_SHOWMINIMIZED Then
                            If (Placement.flags And WPF_RESTORETOMAXIMIZED) = WPF_RESTORETOMAXIMIZED Then
                                Placement.showCmd = SW_MAXIMIZE
                            Else
                                Placement.showCmd = SW_NORMAL
                            End If
                            i = SetWindowPlacement(windows(listWindows.SelectedIndex).WindowHandle, Placement)
                        End If
                    End If
                Catch ex As Exception

                End Try
                Try
                    ' AppActivate finds the window by title and throws ArgumentException when no
                    ' window has that title.
                    AppActivate(windows(listWindows.SelectedIndex).WindowTitle)
                Catch ex As ArgumentException
                    ' No window has that title any more
                    ShowStatus(RegionaliseText("main8", "It appears that window is no longer available"), False)
                    BuildWindowsList()
                End Try

            Case 1
                ' This window needs minimising
                Dim placementState As WindowPlacement = GetWindowPlacement(windows(listWindows.SelectedIndex).WindowHandle)
                If placementState.showCmd = -1 Then
                    ShowStatus(RegionaliseText("main8", "It appears that window is no longer available"), False)
                    BuildWindowsList()
                ElseIf placementState.showCmd = SW_SHOWMINIMIZED Then
                    ShowStatus(RegionaliseText("main9", "That window is already minimised"), False)
                Else
                    ' Only the show state changes; the other placement fields are written back as
                    ' they were read.
                    placementState.showCmd = SW_MINIMIZE
                    Dim i = SetWindowPlacement(windows(listWindows.SelectedIndex).WindowHandle, placementState)
                    ShowStatus(RegionaliseText("main10", "Window minimised"), False)
                End If

            Case 2
                ' This window needs maximising
                Dim placementState As WindowPlacement = GetWindowPlacement(windows(listWindows.SelectedIndex).WindowHandle)
                If placementState.showCmd = -1 Then
                    ShowStatus(RegionaliseText("main8", "It appears that window is no longer available"), False)
                    BuildWindowsList()
                ElseIf placementState.showCmd = SW_MAXIMIZE Then
                    ' Already maximised, so the window is just brought to the front.
                    AppActivate(windows(listWindows.SelectedIndex).WindowTitle)
                Else
                    placementState.showCmd = SW_MAXIMIZE
                    Dim i = SetWindowPlacement(windows(listWindows.SelectedIndex).WindowHandle, placementState)
                    AppActivate(windows(listWindows.SelectedIndex).WindowTitle)
                End If

            Case 3
                ' This window needs restoring
                Dim placementState As WindowPlacement = GetWindowPlacement(windows(listWindows.SelectedIndex).WindowHandle)
                If placementState.showCmd = -1 Then
                    ShowStatus(RegionaliseText("main8", "It appears that window is no longer available"), False)
                    BuildWindowsList()
                ElseIf placementState.showCmd = SW_SHOWNORMAL Then
                    AppActivate(windows(listWindows.SelectedIndex).WindowTitle)
                Else
                    placementState.showCmd = SW_SHOWNORMAL
                    Dim i = SetWindowPlacement(windows(listWindows.SelectedIndex).WindowHandle, placementState)
                    AppActivate(windows(listWindows.SelectedIndex).WindowTitle)
                End If

            Case 4
                ' This window needs closing
                Dim placementState As WindowPlacement = GetWindowPlacement(windows(listWindows.SelectedIndex).WindowHandle)
                If placementState.showCmd = -1 Then
                    ShowStatus(RegionaliseText("main11", "It appears that window is already closed"), False)
                Else
                    ' PostMessage returns without waiting, and the target may prompt the user or
                    ' ignore the request, so the rebuild below can still list the window.
                    Dim i As Integer = PostMessage(windows(listWindows.SelectedIndex).WindowHandle, WM_CLOSE, 0, 0)
                    ShowStatus(RegionaliseText("main12", "Window closing"), False)
                End If
                ' The list is rebuilt in both branches.
                BuildWindowsList()

            Case 5
                ' A refresh is required
                BuildWindowsList()

            Case 6
                ' Same help screen as F1 and the Help remote button.
                ShowHelp("programManagerHelp")

            ' Only arms the confirmation; KeepShowing True keeps the prompt up until the next key
            ' or button press clears it.
            Case Else
                ' The program manager needs closing, once confirmed
                closingProgramManager = True
                ShowStatus(RegionaliseText("main7", "Press OK or Enter to confirm shut down"), True)

        End Select
    End Sub
    ''' <summary>
    ''' Sets Length, then calls the API Declare overload; because valid show states are never
    ''' negative, a failed call (result 0) is reported as showCmd -1.
    ''' </summary>
    Public Function GetWindowPlacement(ByVal hwnd As Object) As WindowPlacement
        Dim res As Integer
        Dim placement As WindowPlacement
        placement.Length = System.Runtime.InteropServices.Marshal.SizeOf(placement)
        res = GetWindowPlacement(hwnd, placement)
        If res = 0 Then placement.showCmd = -1
        Return placement
    End Function
    Public Sub ShowStatus(ByVal Message As String, ByVal KeepShowing As Boolean)

        ' Kill any existing status msg
        labStatus.Hide()
        ' Stopping the timer keeps an earlier message's countdown from hiding the new one early.
        timerStatus.Enabled = False

        ' Only if we were given something to show
        If Message = "" Then Exit Sub

        ' Remove previous font resizing
        labStatus.AutoSize = True

        ' Show message
        labStatus.Text = Message

        ' Resize to 640*480 (to keep most x,y numbers same),
        ' then scale to the current screen resolution
        Dim widthScale As Double
        ' Scales the font by form width over the 640 design width; on a 1280-wide form a 10pt base
        ' font becomes 20pt.
        widthScale = Me.Width / 640

        Dim newFont As System.Drawing.Font
        ' Always built from the designer font, so repeated calls do not grow the size.
        newFont = New Drawing.Font(initialStatusLabelFont.FontFamily, CSng(initialStatusLabelFont.Size * widthScale), initialStatusLabelFont.Style)
        Dim oldFont As System.Drawing.Font = labStatus.Font
        labStatus.Font = newFont
        ' The replaced font is freed, but for the designer's one that each message scales from
        If oldFont IsNot initialStatusLabelFont Then oldFont.Dispose()

        ' If label longer than form width, set a margin top & left and make as wide as possible
        If labStatus.Width > Me.Width - (2 * statusMargin) Then
            Dim currentLabHeight As Integer = labStatus.Height
            labStatus.AutoSize = False
            labStatus.Height = currentLabHeight
            labStatus.Width = Me.Width - (2 * statusMargin)
            labStatus.Left = statusMargin
            labStatus.Top = statusMargin
        Else
            ' Position in top, right margin
            labStatus.Left = Me.Width - labStatus.Width - statusMargin
            labStatus.Top = statusMargin
        End If
        labStatus.Show()

        ' Sets timer to count off screen time
        If Not KeepShowing Then
            ' When KeepShowing is True the timer stays off, so the label remains until the next
            ' ShowStatus call.
            timerStatus.Interval = timeToShow
            timerStatus.Enabled = True
        End If

        ' Do screen update so message visible
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Hides the label and disables the timer, so each message is hidden at most once.
    ''' </summary>
    Private Sub timerStatus_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerStatus.Tick
        labStatus.Hide()
        timerStatus.Enabled = False
    End Sub
    ''' <summary>
    ''' Signature matches the callback EnumWindows expects; lParam is not used.
    ''' </summary>
    Public Delegate Function EnumWinProcDelegate(ByVal hWnd As IntPtr, ByVal lParam As Integer) As Boolean
#Region "Error Handling"
    ''' <summary>
    ''' Both the UI-thread and the app-domain routes funnel into ErrorHandler.
    ''' </summary>
    Private Sub HandleThreadException(ByVal Sender As Object, ByVal e As Threading.ThreadExceptionEventArgs)
        ErrorHandler(e.Exception)
    End Sub

    Private Sub HandleUnhandledException(ByVal Sender As Object, ByVal SuppliedException As UnhandledExceptionEventArgs)
        ' ExceptionObject is typed Object, hence the cast to Exception.
        ErrorHandler(CType(SuppliedException.ExceptionObject, Exception))
    End Sub

    ''' <summary>
    ''' Appends the details to a log, then tells the user where it is; if logging fails, a second
    ''' message shows both errors instead. Finally exits in every case, so any exception that
    ''' reaches here ends the program.
    ''' </summary>
    Private Sub ErrorHandler(ByVal e As Exception)
        ' try to log to disk. Try to let the user know something went wrong
        Dim originalMessage As String = e.Message

        Try
            ' Kept in the user's Documents folder; FileMode.Append creates the file when it is
            ' missing.
            Dim _LogFile As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\TFPMError.log"
            Dim _FileStream As System.IO.FileStream = New System.IO.FileStream(_LogFile, System.IO.FileMode.Append)
            Dim _Writer As System.IO.StreamWriter = New System.IO.StreamWriter(_FileStream, System.Text.Encoding.ASCII)

            _Writer.WriteLine("=========================================================================================")
            _Writer.WriteLine("Please send this file to support@program.example")
            _Writer.WriteLine("Thank you for your assistance and our apology")
            _Writer.WriteLine("for the inconvenience.")
            _Writer.WriteLine("")
            _Writer.WriteLine("Error encountered at " & Format(Now, "d MMMM yyyy HH:mm"))
            _Writer.WriteLine("")
            _Writer.WriteLine("Ten Foot Program Manager version: " & versionNumber & minorVersionNumber)
            _Writer.WriteLine("")
            _Writer.WriteLine("Error was:")
            _Writer.WriteLine("  " & originalMessage)
            _Writer.WriteLine("")
            _Writer.WriteLine("Error was in object: " & e.Source)
            _Writer.WriteLine("")
            _Writer.WriteLine("Stack trace follows:")

            _Writer.WriteLine(e.StackTrace)
            _Writer.WriteLine("")
            _Writer.WriteLine("")

            ' Closing flushes the buffered writer and also closes the underlying stream; without
            ' it the log could stay empty.
            _Writer.Close()

            MessageBox.Show("We are sorry, but an unexpected problem has occurred in the Ten Foot Program Manager." & vbNewLine & vbNewLine & "Details of the problem have been written to file:" & vbNewLine & _LogFile & "." & vbNewLine & vbNewLine & "It would help us understand and correct the problem if you could send a copy of" & vbNewLine & "this file to us at Email address support@program.example" & vbNewLine & vbNewLine & "The program will close when you click 'OK'.", "Unexpected Problem", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Catch ex As Exception
            MessageBox.Show("We are sorry, but an unexpected problem has occurred in the Ten Foot Program Manager." & vbNewLine & vbNewLine & "Unfortunately we have also been unable to log the error." & vbNewLine & vbNewLine & "It would help us understand and correct the problem if you could Email us at support@program.example with this detail:" & vbNewLine & vbNewLine & "Original error:" & vbNewLine & originalMessage & vbNewLine & "Logging error:" & vbNewLine & ex.Message & vbNewLine & vbNewLine & "The program will close when you click 'OK'.", "Unexpected Problem", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally

            ' Application.Exit asks the forms to close, and the End that follows stops the process
            ' outright.
            Application.Exit()
            End

        End Try

    End Sub

#End Region

End Class
