Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports Xunit

' TFBT (005), through its own Sub Main run with the command line it is given: with no argument it
' writes the .torrent association, with a path it submits that torrent to the BitTorrent client. A window
' manager runs meanwhile (as for the client itself), through which the client's window is brought forward.
Public Class TFBTTests
    Implements IDisposable, IClassFixture(Of WindowManager)

    ' Mono keeps HKEY_CLASSES_ROOT in its machine registry (/etc/mono/registry); the tests keep a
    ' fresh one beside them
    Private Shared ReadOnly registryFolder As String = Path.Combine(ProgramFolder, "registry")

    Shared Sub New()
        If Directory.Exists(registryFolder) Then Directory.Delete(registryFolder, True)
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", registryFolder)
    End Sub

    ' Sets the command line that Command() reads (Mono's own entry point)
    <DllImport("__Internal")>
    Private Shared Function mono_runtime_set_main_args(ByVal argc As Integer, ByVal argv() As String) As Integer
    End Function

    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath, "tfbt" & Guid.NewGuid.ToString("N"))
    Private ReadOnly torrent As String = Path.Combine(folder, "show.torrent")
    Private ReadOnly submitted As String = Path.Combine(folder, "BitTorrents", "Torrents", "show.torrent")
    Private ReadOnly started As String = Path.Combine(folder, "started")
    Private ReadOnly clientTitle As String = "BitTorrent Client " & Guid.NewGuid.ToString("N")

    Public Sub New()
        Directory.CreateDirectory(folder)
        File.WriteAllText(torrent, "d8:announce16:http://127.0.0.1e")
        ' the client stand-in: a command that leaves a file when it runs, and a title no other window has
        WriteClientSettings("touch " & started)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DeleteSettings("Personal.TenFootBTClientSettings.xml")
        Directory.Delete(folder, True)
    End Sub

    Private Sub WriteClientSettings(ByVal client As String)
        WriteSettings("Personal.TenFootBTClientSettings.xml", "<TenFootBTClient><torrentFolder>" & Path.Combine(folder, "BitTorrents") &
                      "</torrentFolder><TFBTClientWindowName>" & clientTitle & "</TFBTClientWindowName><TFBTClientFullPath>" & client &
                      "</TFBTClientFullPath><SecondsToShowSuccessMessage>2</SecondsToShowSuccessMessage></TenFootBTClient>")
    End Sub

    ' Runs TFBT's Sub Main as "TFBT.exe <arguments>" would, then takes away what it leaves in this process
    ' (its error handlers, the quit message its Application.Exit posts)
    Private Sub RunWithArguments(ByVal run As Action, ByVal ParamArray arguments() As String)
        Dim saved() As String = Environment.GetCommandLineArgs
        Dim line As New List(Of String) From {Path.Combine(ProgramFolder, "TFBT.exe")}
        line.AddRange(arguments)
        TFBT.Module1.actionTaken = ""
        TFBT.Module1.autoClose = False
        mono_runtime_set_main_args(line.Count, line.ToArray)
        Try
            run()
        Finally
            mono_runtime_set_main_args(saved.Length, saved)
            RemoveHandler AppDomain.CurrentDomain.UnhandledException, CType([Delegate].CreateDelegate(GetType(UnhandledExceptionEventHandler), GetType(TFBT.Module1), "HandleUnhandledException"), UnhandledExceptionEventHandler)
            RemoveHandler Application.ThreadException, CType([Delegate].CreateDelegate(GetType(Threading.ThreadExceptionEventHandler), GetType(TFBT.Module1), "HandleThreadException"), Threading.ThreadExceptionEventHandler)
            Application.DoEvents()
        End Try
    End Sub

    ' Submits a torrent as "TFBT.exe <path>"; returns each text its result dialog showed. An error
    ' dialog is closed with a key, as the user would; the success dialog is left to close itself.
    Private Function Submit(ByVal torrentPath As String) As List(Of String)
        Dim texts As New List(Of String)
        Dim watch As Stopwatch = Stopwatch.StartNew
        WhileTicking(50, Sub()
                             For Each dialog As TFBT.Main In Application.OpenForms.OfType(Of TFBT.Main).ToList
                                 If texts.LastOrDefault <> dialog.labMessage.Text Then texts.Add(dialog.labMessage.Text)
                                 If Not TFBT.Module1.autoClose OrElse watch.ElapsedMilliseconds > 10000 Then CallMember(dialog, "Main_KeyDown", dialog, New KeyEventArgs(Keys.Enter))
                             Next
                         End Sub, Sub() RunWithArguments(AddressOf TFBT.Module1.Main, torrentPath))
        Return texts
    End Function

    <Fact>
    Public Sub WithNoArgumentTheAssociationIsWrittenOnceTheUserAgrees()
        Dim seen As List(Of String) = Nothing
        Dim question As String = "The BitTorrent handler is either not installed or not fully installed." & vbCrLf & vbCrLf & "Do you want to install it now?"
        RunWithArguments(Sub() seen = AnswerDialogs(AddressOf TFBT.Module1.Main, DialogResult.No))
        Assert.Equal({question, "The BitTorrent handler has not been fully installed.  To complete installation, rerun the handler."}, seen)
        Assert.Null(Registry.ClassesRoot.OpenSubKey(".torrent"))

        RunWithArguments(Sub() seen = AnswerDialogs(AddressOf TFBT.Module1.Main, DialogResult.Yes))
        Assert.Equal({question, "The Ten Foot BitTorrent handler has been installed successfully."}, seen)
        ' the keys named as TFBT names them, "\\" and all
        Assert.Equal("TenFootBitTorrent", Registry.ClassesRoot.OpenSubKey(".torrent").GetValue(""))
        Assert.Equal(ProgramFolder() & "\TFBT.exe %1", Registry.ClassesRoot.OpenSubKey(".torrent\\shell\\open\\command").GetValue(""))
        Assert.Equal(ProgramFolder() & "\TFBT.exe", Registry.ClassesRoot.OpenSubKey("TenFootBitTorrent\\DefaultIcon").GetValue(""))
        Assert.Equal(".torrent", Registry.ClassesRoot.OpenSubKey("MIME\\Database\\Content Type\\x-bittorrent").GetValue("Extension"))
        Assert.True(Directory.Exists(Path.Combine(registryFolder, "ClassesRoot", ".torrent", "shell", "open", "command")))

        RunWithArguments(Sub() seen = AnswerDialogs(AddressOf TFBT.Module1.Main, DialogResult.Yes))
        Assert.Equal({"The Ten Foot BitTorrent handler was already installed correctly.  No change needed."}, seen)
    End Sub

    <Fact>
    Public Sub ATorrentIsCopiedTheClientStartedAndTheMessageCountsDownAndCloses()
        Dim watch As Stopwatch = Stopwatch.StartNew
        Dim texts As List(Of String) = Submit(torrent)
        Dim message As String = "This torrent has been submitted for processing:" & vbCrLf & vbCrLf & submitted
        Assert.Equal({message, message & vbCrLf & vbCrLf & "Window will close in 1 seconds."}, texts)
        Assert.InRange(watch.ElapsedMilliseconds, 1500, 6000)
        Assert.Equal(File.ReadAllText(torrent), File.ReadAllText(submitted))
        Assert.True(PumpUntil(Function() File.Exists(started)))
    End Sub

    <Fact>
    Public Sub APathWithASpaceIsSubmitted()
        Dim spaced As String = Path.Combine(folder, "my partial.torrent")
        File.Copy(torrent, spaced)
        Submit(spaced)
        Assert.True(File.Exists(Path.Combine(Path.GetDirectoryName(submitted), "my partial.torrent")))
    End Sub

    <Fact>
    Public Sub ARunningClientIsBroughtForwardNotStartedAgain()
        Dim client As New Form With {.Text = clientTitle}
        client.Show()
        Pump(300)
        Try
            Assert.StartsWith("This torrent has been submitted for processing:", Submit(torrent)(0))
            Assert.True(File.Exists(submitted))
            Pump(300)
            Assert.False(File.Exists(started))
        Finally
            client.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ATorrentAlreadyInTheFolderIsNotSubmittedAgain()
        Directory.CreateDirectory(Path.GetDirectoryName(submitted))
        File.WriteAllText(submitted, "earlier")
        Assert.Equal({"That torrent has already been submitted, no action taken"}, Submit(torrent))
        Assert.Equal("earlier", File.ReadAllText(submitted))
        Pump(300)
        Assert.False(File.Exists(started))
    End Sub

    <Fact>
    Public Sub APathThatDoesNotExistIsAnsweredWithItsError()
        Dim missing As String = Path.Combine(folder, "missing.torrent")
        Dim texts As List(Of String) = Submit(missing)
        Assert.Single(texts)
        Assert.StartsWith("Problem encountered when copying file: " & vbCrLf & missing & vbCrLf & "to: " & Path.Combine(Path.GetDirectoryName(submitted), "missing.torrent") & vbCrLf & vbCrLf & "Problem is: ", texts(0))
    End Sub

    <Fact>
    Public Sub AClientThatCannotBeStartedIsReported()
        Dim client As String = Path.Combine(folder, "TenFootBTClient.exe")
        WriteClientSettings(client)
        Dim texts As List(Of String) = Submit(torrent)
        Assert.Single(texts)
        Assert.StartsWith("Problem encountered when running program: " & vbCrLf & client & vbCrLf & "Problem is: ", texts(0))
        Assert.True(File.Exists(submitted))
    End Sub

End Class
