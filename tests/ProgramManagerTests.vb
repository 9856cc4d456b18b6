Imports System.IO
Imports Xunit
Imports TenFootProgramManager

' The program manager (004), through its own Main form: its lists filled from the desktop's other windows,
' its commands chosen and carried out, its keys pressed.
Public Class ProgramManagerTests
    Implements IClassFixture(Of WindowManager)

    Private Const PersonalSettings As String = "Personal.TenFootProgramManagerSettings.xml"

    ' Waits until the window manager shows a window of that title
    Private Function Shown(ByVal title As String, Optional ByVal milliseconds As Integer = 5000) As Boolean
        Return PumpUntil(Function() IsWindowVisible(FindWindow(Nothing, title)), milliseconds)
    End Function

    Private Function OpenWindow(ByVal title As String) As Form
        Dim window As New Form With {.Text = title}
        window.Show()
        Assert.True(Shown(title))
        Return window
    End Function

    Private Function OpenProgramManager() As Main
        Dim manager As New Main
        manager.Show()
        Application.DoEvents()
        Return manager
    End Function

    ' Closes the program manager, and takes its error handlers off this test process
    Private Sub CloseProgramManager(ByVal manager As Main)
        RemoveHandler Application.ThreadException, CType([Delegate].CreateDelegate(GetType(Threading.ThreadExceptionEventHandler), manager, "HandleThreadException"), Threading.ThreadExceptionEventHandler)
        RemoveHandler AppDomain.CurrentDomain.UnhandledException, CType([Delegate].CreateDelegate(GetType(UnhandledExceptionEventHandler), manager, "HandleUnhandledException"), UnhandledExceptionEventHandler)
        manager.Close()
    End Sub

    ' Chooses the window and the command (by its place in the commands list), then carries it out
    Private Sub DoCommand(ByVal manager As Main, ByVal title As String, ByVal command As Integer)
        manager.listWindows.SelectedIndex = manager.listWindows.Items.IndexOf(title)
        manager.listCommands.SelectedIndex = command
        manager.DoAction()
    End Sub

    ' The window's state as the program manager reads it: 1 normal, 2 minimised, 3 maximised
    Private Function StateOf(ByVal manager As Main, ByVal title As String) As Integer
        Dim windows As Main.Window() = CType(GetMember(manager, "windows"), Main.Window())
        Return manager.GetWindowPlacement(windows(manager.listWindows.Items.IndexOf(title)).WindowHandle).showCmd
    End Function

    <Fact>
    Public Sub TheOtherWindowsAreListedInOrderWithTheSelectedTitleShown()
        ' Titles that a case-blind ordinal sort and the list's own sort put in different orders
        Dim first As Form = OpenWindow("a-c window")
        Dim second As Form = OpenWindow("Ab window")
        Dim manager As Main = OpenProgramManager()
        Try
            Dim items As List(Of String) = manager.listWindows.Items.Cast(Of String).ToList
            Assert.Contains("a-c window", items)
            Assert.Contains("Ab window", items)
            Assert.DoesNotContain("Ten Foot Program Manager", items)
            ' Each row acts on the window it shows
            Dim windows As Main.Window() = CType(GetMember(manager, "windows"), Main.Window())
            Assert.Equal(items, windows.Select(Function(w) w.WindowTitle).ToList)
            manager.listWindows.SelectedIndex = items.IndexOf("a-c window")
            Assert.Equal("a-c window", manager.labSelected.Text)
        Finally
            CloseProgramManager(manager)
            first.Close()
            second.Close()
        End Try
    End Sub

    ' xdotool renames a window with a _NET_WM_NAME that is not UTF-8 text: its WM_NAME is the title then
    <Fact>
    Public Sub AWindowRenamedByAnotherProgramIsListedByItsNewTitle()
        Dim window As Form = OpenWindow("Program manager test window")
        Dim manager As Main = Nothing
        Try
            Process.Start("xdotool", "search --name ""^Program manager test window$"" set_window --name ""Renamed test window""").WaitForExit()
            manager = OpenProgramManager()
            Assert.Contains("Renamed test window", manager.listWindows.Items.Cast(Of String))
        Finally
            If manager IsNot Nothing Then CloseProgramManager(manager)
            window.Close()
        End Try
    End Sub

    <Fact>
    Public Sub MinimiseSaysSoAndActivateBringsTheWindowBackToTheFront()
        Dim window As Form = OpenWindow("Program manager test window")
        Dim manager As Main = OpenProgramManager()
        Try
            DoCommand(manager, window.Text, 1)
            Assert.Equal("Window minimised", manager.labStatus.Text)
            Assert.Equal(2, StateOf(manager, window.Text))
            DoCommand(manager, window.Text, 1)
            Assert.Equal("That window is already minimised", manager.labStatus.Text)
            DoCommand(manager, window.Text, 0)
            Assert.Equal(1, StateOf(manager, window.Text))
            Assert.True(PumpUntil(Function() Form.ActiveForm Is window))
        Finally
            CloseProgramManager(manager)
            window.Close()
        End Try
    End Sub

    <Fact>
    Public Sub MaximiseAndRestoreTheSelectedWindow()
        Dim window As Form = OpenWindow("Program manager test window")
        Dim manager As Main = OpenProgramManager()
        Try
            DoCommand(manager, window.Text, 2)
            Assert.Equal(3, StateOf(manager, window.Text))
            DoCommand(manager, window.Text, 3)
            Assert.Equal(1, StateOf(manager, window.Text))
        Finally
            CloseProgramManager(manager)
            window.Close()
        End Try
    End Sub

    <Fact>
    Public Sub CloseClosesAnotherProgramsWindow()
        Dim portTest As Process = Process.Start(New ProcessStartInfo("mono", Path.Combine(ProgramFolder, "PortTest.exe")) With {.UseShellExecute = False})
        Dim manager As Main = Nothing
        Try
            Assert.True(Shown("Port test", 20000))
            manager = OpenProgramManager()
            DoCommand(manager, "Port test", 4)
            Assert.Equal("Window closing", manager.labStatus.Text)
            Assert.True(portTest.WaitForExit(10000))
        Finally
            If manager IsNot Nothing Then CloseProgramManager(manager)
            If Not portTest.HasExited Then portTest.Kill()
        End Try
    End Sub

    ' Lists a window, then closes it
    Private Sub ListThenClose(ByVal manager As Main, ByVal title As String)
        Dim window As Form = OpenWindow(title)
        manager.listCommands.SelectedIndex = 5
        manager.DoAction()
        window.Close()
        Assert.True(PumpUntil(Function() FindWindow(Nothing, title) = IntPtr.Zero))
    End Sub

    <Fact>
    Public Sub ACommandOnAWindowGoneSinceTheListWasMadeSaysSo()
        Dim manager As Main = OpenProgramManager()
        Try
            ListThenClose(manager, "Program manager test window")
            DoCommand(manager, "Program manager test window", 4)
            Assert.Equal("It appears that window is already closed", manager.labStatus.Text)
            ListThenClose(manager, "Program manager test window")
            DoCommand(manager, "Program manager test window", 1)
            Assert.Equal("It appears that window is no longer available", manager.labStatus.Text)
            Assert.DoesNotContain("Program manager test window", manager.listWindows.Items.Cast(Of String))
            ListThenClose(manager, "Program manager test window")
            DoCommand(manager, "Program manager test window", 0)
            Assert.Equal("It appears that window is no longer available", manager.labStatus.Text)
        Finally
            CloseProgramManager(manager)
        End Try
    End Sub

    <Fact>
    Public Sub AMappedKeyRefreshesTheList()
        WriteSettings(PersonalSettings, "<settings><actionToTake><item key=""F5"">Refresh</item></actionToTake></settings>")
        Dim manager As Main = OpenProgramManager()
        Dim window As Form = OpenWindow("Program manager test window")
        Try
            Assert.DoesNotContain(window.Text, manager.listWindows.Items.Cast(Of String))
            CallMember(manager, "Main_KeyDown", manager, New KeyEventArgs(Keys.F5))
            Assert.Contains(window.Text, manager.listWindows.Items.Cast(Of String))
        Finally
            CloseProgramManager(manager)
            window.Close()
            DeleteSettings(PersonalSettings)
        End Try
    End Sub

    <Fact>
    Public Sub HelpShowsTheProgramManagersHelpText()
        WriteSettings(PersonalSettings, "<settings><programManagerHelp>How to use the program manager</programManagerHelp></settings>")
        Dim manager As Main = OpenProgramManager()
        Dim shownText As String = Nothing
        Try
            WhileTicking(100, Sub()
                                  For Each helpForm As Help In Application.OpenForms.OfType(Of Help).ToList
                                      shownText = helpForm.txtHelp.Text
                                      helpForm.Close()
                                  Next
                              End Sub, Sub() CallMember(manager, "Main_KeyDown", manager, New KeyEventArgs(Keys.F1)))
            Assert.Equal("How to use the program manager", shownText)
        Finally
            CloseProgramManager(manager)
            DeleteSettings(PersonalSettings)
        End Try
    End Sub

    <Fact>
    Public Sub CloseTFPMAsksForConfirmationWhichAnotherKeyCancels()
        Dim manager As Main = OpenProgramManager()
        Try
            manager.listCommands.SelectedIndex = 7
            manager.DoAction()
            Assert.Equal("Press OK or Enter to confirm shut down", manager.labStatus.Text)
            Pump(2000)
            Assert.True(manager.labStatus.Visible)
            CallMember(manager, "Main_KeyDown", manager, New KeyEventArgs(Keys.Down))
            Assert.False(manager.labStatus.Visible)
            Assert.False(CBool(GetMember(manager, "closingProgramManager")))
        Finally
            CloseProgramManager(manager)
        End Try
    End Sub

    <Fact>
    Public Sub CloseTFPMThenEnterEndsTheProgram()
        Dim program As Process = Process.Start(New ProcessStartInfo("mono", Path.Combine(ProgramFolder, "TenFootProgramManager.exe")) With {.UseShellExecute = False})
        Try
            Assert.True(Shown("Ten Foot Program Manager", 20000))
            Process.Start("xdotool", "search --name ""^Ten Foot Program Manager$"" windowactivate --sync").WaitForExit()
            ' End goes to the last command, Close TFPM; the first Enter asks, the second confirms
            Process.Start("xdotool", "key End Return").WaitForExit()
            Assert.False(program.WaitForExit(1000))
            Process.Start("xdotool", "key Return").WaitForExit()
            Assert.True(program.WaitForExit(10000))
        Finally
            If Not program.HasExited Then program.Kill()
        End Try
    End Sub

End Class
