Imports System.IO
Imports Xunit

' TenFootLauncher (002), through its own Main form: its list chosen with Enter, the Green button and the remote,
' its timers left to tick, its help dialog read and closed, the windows it finds, minimises and activates managed
' by a window manager. Programs it launches are PortTest.exe beside the tests, killed afterwards.
Public Class LauncherTests
    Implements IClassFixture(Of WindowManager), IDisposable

    Private Declare Function SetThreadExecutionState Lib "kernel32" (ByVal esFlags As Integer) As Integer

    Private ReadOnly before As List(Of Integer) = Running("PortTest.exe")

    ' Kills what a test launched and deletes its settings
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each id As Integer In Running("PortTest.exe").Except(before)
            Process.GetProcessById(id).Kill()
        Next
        DeleteSettings("TenFootLauncherSettings.xml")
    End Sub

    ' The ids of the processes whose command line names the program
    Private Shared Function Running(ByVal program As String) As List(Of Integer)
        Dim ids As New List(Of Integer)
        For Each folder As String In Directory.GetDirectories("/proc")
            Dim id As Integer
            Try
                If Integer.TryParse(Path.GetFileName(folder), id) AndAlso File.ReadAllText(Path.Combine(folder, "cmdline")).Contains(program) Then ids.Add(id)
            Catch ex As IOException
            End Try
        Next
        Return ids
    End Function

    Private Function Launched() As Boolean
        Return PumpUntil(Function() Running("PortTest.exe").Except(before).Any(), 10000)
    End Function

    ' Opens the launcher as the program does, on settings holding the given elements, and shows it
    Private Function OpenLauncher(ByVal settings As String) As TenFootLauncher.Main
        WriteSettings("TenFootLauncherSettings.xml", "<settings>" & settings & "</settings>")
        Dim form As New TenFootLauncher.Main
        form.Show()
        ' Its first activation minimises it, and it is restored only once the window manager has done so
        PumpUntil(Function() Not CBool(GetMember(form, "firstActive")) AndAlso form.WindowState = FormWindowState.Minimized)
        form.WindowState = FormWindowState.Normal
        Assert.True(PumpUntil(Function() form.WindowState = FormWindowState.Normal))
        Return form
    End Function

    ' Closes the launcher and takes back the error handlers its Load added (they end the program)
    Private Sub CloseLauncher(ByVal form As TenFootLauncher.Main)
        RemoveHandler AppDomain.CurrentDomain.UnhandledException, CType([Delegate].CreateDelegate(GetType(UnhandledExceptionEventHandler), form, "HandleUnhandledException"), UnhandledExceptionEventHandler)
        RemoveHandler Application.ThreadException, CType([Delegate].CreateDelegate(GetType(Threading.ThreadExceptionEventHandler), form, "HandleThreadException"), Threading.ThreadExceptionEventHandler)
        form.Close()
        Application.DoEvents()
    End Sub

    Private Sub PressKey(ByVal form As TenFootLauncher.Main, ByVal key As Keys)
        CallMember(form, "Main_KeyDown", form.listActions, New KeyEventArgs(key))
    End Sub

    Private Function Minimised(ByVal form As Form) As Boolean
        Return PumpUntil(Function() form.WindowState = FormWindowState.Minimized)
    End Function

    ' Runs xdotool on the test display; returns its exit code (0 when a search found a window)
    Private Function Xdotool(ByVal arguments As String) As Integer
        Using run As Process = Process.Start(New ProcessStartInfo("xdotool", arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            run.StandardOutput.ReadToEnd()
            run.WaitForExit()
            Return run.ExitCode
        End Using
    End Function

    Private Sub PressRemote(ByVal form As TenFootLauncher.Main, ByVal action As String)
        CallMember(form, "MceRemote_ButtonPressed", action)
    End Sub

    <Fact>
    Public Sub TheListShowsTheLaunchOptionsThenTheSleepHelpAndCloseRows()
        Dim form As TenFootLauncher.Main = OpenLauncher(
            "<launchOptions><option><display>Port test</display></option><option /></launchOptions>" &
            "<regionalisation><TFL5>Launcher help</TFL5></regionalisation>")
        Try
            Assert.Equal({"Port test", "Exit option 2", "Prevent auto sleep/hibernate", "Launcher help", "Close down the launcher"},
                         form.listActions.Items.Cast(Of String))
            Assert.Equal(0, form.listActions.SelectedIndex)
            Assert.Equal("Version: 3.0", form.labVersion.Text)
        Finally
            CloseLauncher(form)
        End Try
    End Sub

    <Fact>
    Public Sub EnterOrGreenLaunchesTheSelectedOptionOrSaysItCannot()
        Dim form As TenFootLauncher.Main = OpenLauncher(
            "<launchOptions><option><display>Port test</display><windowTitle>Port test</windowTitle><programLocation>PortTest.exe</programLocation></option>" &
            "<option><display>Missing</display><programLocation>NoSuchProgram.exe</programLocation></option></launchOptions>" &
            "<hotButtons><item>ShowLauncher</item></hotButtons>")
        Try
            form.listActions.SelectedIndex = 1
            PressRemote(form, "GreenButton")
            Assert.True(form.labStatus.Visible)
            Assert.Equal("Unable to activate or run the selected option", form.labStatus.Text)

            form.listActions.SelectedIndex = 0
            PressKey(form, Keys.Enter)
            Assert.True(Launched())
            Assert.True(Minimised(form))
        Finally
            CloseLauncher(form)
        End Try
    End Sub

    <Fact>
    Public Sub AnOpenWindowIsActivatedInsteadAfterTheMinimiseListWindowsAreMinimised()
        Dim target As New Form With {.Text = "Launcher test target"}
        Dim other As New Form With {.Text = "Launcher test other"}
        target.Show()
        other.Show()
        Assert.True(PumpUntil(Function() IsWindowVisible(FindWindow(Nothing, "Launcher test target")) AndAlso IsWindowVisible(FindWindow(Nothing, "Launcher test other"))))
        target.WindowState = FormWindowState.Minimized
        Assert.True(Minimised(target))
        Dim form As TenFootLauncher.Main = OpenLauncher(
            "<launchOptions><option><display>Target</display><windowTitle>Launcher test target</windowTitle><programLocation>PortTest.exe not-activated</programLocation></option></launchOptions>" &
            "<minimiseList><item>Launcher test other</item></minimiseList>")
        Try
            PressKey(form, Keys.Enter)
            Assert.True(Minimised(other))
            Assert.True(PumpUntil(Function() target.WindowState = FormWindowState.Normal))
            Assert.True(Minimised(form))
            Assert.False(PumpUntil(Function() Running("not-activated").Any(), 1000))
        Finally
            CloseLauncher(form)
            target.Close()
            other.Close()
        End Try
    End Sub

    <Fact>
    Public Sub PreventingSleepKeepsTellingTheHostUntilAllowedOrResumed()
        Dim form As TenFootLauncher.Main = OpenLauncher("")
        Try
            form.listActions.SelectedIndex = 0
            form.btnGreen.PerformClick()
            Assert.True(form.timerPreventSleep.Enabled)
            Assert.Equal("Allow auto sleep/hibernate", form.listActions.Items(0))
            form.timerPreventSleep.Interval = 50
            SetThreadExecutionState(0)
            Assert.True(PumpUntil(Function() SetThreadExecutionState(0) = 1))

            form.btnGreen.PerformClick()
            Assert.False(form.timerPreventSleep.Enabled)
            Assert.Equal("Prevent auto sleep/hibernate", form.listActions.Items(0))

            ' Resuming from sleep switches it off again
            form.btnGreen.PerformClick()
            CallMember(form, "WndProc", Message.Create(form.Handle, &H218, New IntPtr(&H12), IntPtr.Zero))
            Assert.False(form.timerPreventSleep.Enabled)
            Assert.Equal("Prevent auto sleep/hibernate", form.listActions.Items(0))
        Finally
            CloseLauncher(form)
        End Try
    End Sub

    <Fact>
    Public Sub HelpShowsTheLauncherHelpTextOnlyWhenThereIsOne()
        Dim form As TenFootLauncher.Main = OpenLauncher("<launcherHelp>How to use the launcher</launcherHelp>")
        Dim shown As String = Nothing
        Try
            form.listActions.SelectedIndex = 1
            WhileTicking(50, Sub()
                                 For Each help As TenFootLauncher.Help In Application.OpenForms.OfType(Of TenFootLauncher.Help).ToList
                                     shown = help.txtHelp.Text
                                     help.Close()
                                 Next
                             End Sub, Sub() form.btnGreen.PerformClick())
            Assert.Equal("How to use the launcher", shown)

            TenFootLauncher.Module1.tfbSettings = New TenFootClasses.ProgramSettings("", "", "", "")
            Assert.Empty(AnswerDialogs(Sub() form.btnGreen.PerformClick()))
        Finally
            CloseLauncher(form)
        End Try
    End Sub

    <Fact>
    Public Sub TheCloseRowAsksFirstAndAnyOtherKeyCancels()
        Dim form As TenFootLauncher.Main = OpenLauncher("")
        Try
            form.listActions.SelectedIndex = 2
            PressKey(form, Keys.Enter)
            Assert.True(form.labStatus.Visible)
            Assert.Equal("Press OK or Enter to confirm shut down", form.labStatus.Text)
            Assert.True(CBool(GetMember(form, "closingLauncher")))

            PressKey(form, Keys.Down)
            Assert.False(form.labStatus.Visible)
            Assert.False(CBool(GetMember(form, "closingLauncher")))
        Finally
            CloseLauncher(form)
        End Try
    End Sub

    ' The confirmed close ends the program, so it runs as a program of its own, its keys pressed on the display
    <Fact>
    Public Sub EnterAsksAndTheRemotesGreenConfirmsTheCloseAndTheLauncherEnds()
        WriteSettings("TenFootLauncherSettings.xml", "<settings><actionToTake><item key=""G"">GreenButton</item></actionToTake></settings>")
        Dim launcher As Process = Process.Start(New ProcessStartInfo(Path.Combine(ProgramFolder, "TenFootLauncher.exe")) With {.UseShellExecute = False})
        Try
            ' It minimises itself when first activated, so it is activated until it stays shown, as a user would
            Assert.True(PumpUntil(Function() FindWindow(Nothing, "Ten Foot Launcher") <> IntPtr.Zero, 20000))
            Assert.True(PumpUntil(Function()
                                      Xdotool("search --name ""^Ten Foot Launcher$"" windowactivate")
                                      Threading.Thread.Sleep(1000)
                                      Return Xdotool("search --onlyvisible --name ""^Ten Foot Launcher$""") = 0
                                  End Function, 10000))
            Xdotool("key --delay 300 End Return")
            Assert.False(launcher.WaitForExit(1000))
            ' The G key stands for the remote's green button
            Xdotool("key g")
            Assert.True(launcher.WaitForExit(10000))
        Finally
            If Not launcher.HasExited Then launcher.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub AHotButtonPressedTwiceBringsTheLauncherBackAndEHomeLaunchesItsProgram()
        Dim form As TenFootLauncher.Main = OpenLauncher(
            "<hotButtons><item>ShowLauncher</item></hotButtons><hotButtonDelay>0</hotButtonDelay><launcherClickInterval>200</launcherClickInterval>" &
            "<eHomeLaunch><programLocation>PortTest.exe</programLocation></eHomeLaunch>" &
            "<actionToTake><item key=""BrowserHome"">eHome</item></actionToTake>")
        Try
            form.WindowState = FormWindowState.Minimized
            Assert.True(Minimised(form))
            PressRemote(form, "ShowLauncher")
            Assert.True(PumpUntil(Function() CStr(GetMember(form, "lastKey")) = ""))
            PressRemote(form, "ShowLauncher")
            Assert.Equal(FormWindowState.Minimized, form.WindowState)
            PressRemote(form, "ShowLauncher")
            Assert.True(PumpUntil(Function() form.WindowState = FormWindowState.Normal))

            PressKey(form, Keys.BrowserHome)
            Assert.True(Launched())
            Assert.True(Minimised(form))
        Finally
            CloseLauncher(form)
        End Try
    End Sub

    <Fact>
    Public Sub LogLinesAreWrittenWhenALogFileIsNamed()
        Dim logFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "TFLauncherTest.log")
        File.Delete(logFile)
        Dim form As TenFootLauncher.Main = OpenLauncher("<launcherLogFileName>TFLauncherTest.log</launcherLogFileName>")
        Try
            PressKey(form, Keys.Down)
        Finally
            CloseLauncher(form)
        End Try
        Dim logged As String = File.ReadAllText(logFile)
        File.Delete(logFile)
        Assert.Contains(": --------Program start--------", logged)
        Assert.Contains(": Processed keyboard key: Down", logged)
    End Sub

End Class
