Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports System.Xml
Imports MonoTorrent.Common
Imports TenFootBTClient
Imports Xunit

' The BitTorrent client (009), through its Main form: torrents made here (bencoded, pieces of 1024 bytes)
' in a temporary torrent folder that a Personal settings file points the client at, its timers ticking
' every second, its keys pressed and its dialogs answered.
Public Class BTClientTests
    Implements IDisposable

    Private Const PersonalFile As String = "Personal.TenFootBTClientSettings.xml"
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath, "btclient-" & Guid.NewGuid.ToString("N"))
    Private form As TenFootBTClient.Main
    Private made As Integer = 0

    Public Sub New()
        ' The client's globals as a fresh process has them
        numberOfTorrents = 0
        myTorrents = Nothing
        showingTorrent = 0
        stopTheClient = False
        noNewTorrents = False
        processingTorrents = False
        updatingScreen = False
        Directory.CreateDirectory(Path.Combine(folder, "Torrents"))
        Directory.CreateDirectory(Path.Combine(folder, "Downloads"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If form IsNot Nothing Then
            form.Close()
            RemoveHandler Application.ThreadException, CType([Delegate].CreateDelegate(GetType(ThreadExceptionEventHandler), form, "HandleThreadException"), ThreadExceptionEventHandler)
            RemoveHandler AppDomain.CurrentDomain.UnhandledException, CType([Delegate].CreateDelegate(GetType(UnhandledExceptionEventHandler), form, "HandleUnhandledException"), UnhandledExceptionEventHandler)
        End If
        For i As Integer = 0 To numberOfTorrents - 1
            If myTorrents(i).torrentManager IsNot Nothing Then myTorrents(i).torrentManager.Stop().WaitOne(5000)
        Next
        DeleteSettings(PersonalFile)
        Directory.Delete(folder, True)
    End Sub

    ' Points the client at the temporary folder, shows it and lets it start as a desktop's window manager would
    Private Sub StartClient(ByVal settings As String)
        WriteSettings(PersonalFile, UserSettings(settings))
        form = New TenFootBTClient.Main
        form.Show()
        ' Under Xvfb no window manager activates the window, so the Activated event it would raise is raised here
        CallMember(form, "OnActivated", EventArgs.Empty)
    End Sub

    Private Function UserSettings(ByVal settings As String) As String
        Return "<TenFootBTClient><torrentFolder>" & folder & "</torrentFolder><checkFolderInterval>1</checkFolderInterval>" &
               If(settings.Contains("<displayUpdateInterval>"), "", "<displayUpdateInterval>1</displayUpdateInterval>") & settings & "</TenFootBTClient>"
    End Function

    ' Writes name.torrent into Torrents, for one file called name or, given file names, for files in a folder
    ' called name, and with withData their content into Downloads; returns the content of each file
    Private Function MakeTorrent(ByVal name As String, ByVal withData As Boolean, ByVal ParamArray fileNames() As String) As List(Of Byte())
        made += 1
        Dim contents As New List(Of Byte())
        Dim all As New MemoryStream
        Dim files As New List(Of Object)
        For Each fileName As String In If(fileNames.Length = 0, {name}, fileNames)
            Dim data(2999) As Byte
            For i As Integer = 0 To data.Length - 1
                data(i) = CByte((i * 7 + made * 31 + contents.Count) Mod 256)
            Next
            contents.Add(data)
            all.Write(data, 0, data.Length)
            files.Add(New SortedDictionary(Of String, Object) From {{"length", data.Length}, {"path", New List(Of Object) From {fileName}}})
            If withData Then
                Dim target As String = If(fileNames.Length = 0, Path.Combine(folder, "Downloads", name), Path.Combine(folder, "Downloads", name, fileName))
                Directory.CreateDirectory(Path.GetDirectoryName(target))
                File.WriteAllBytes(target, data)
            End If
        Next
        Dim pieces As New MemoryStream
        Dim bytes As Byte() = all.ToArray
        For i As Integer = 0 To bytes.Length - 1 Step 1024
            pieces.Write(SHA1.Create.ComputeHash(bytes, i, Math.Min(1024, bytes.Length - i)), 0, 20)
        Next
        Dim info As New SortedDictionary(Of String, Object) From {{"name", name}, {"piece length", 1024}, {"pieces", pieces.ToArray}}
        If fileNames.Length = 0 Then info("length") = bytes.Length Else info("files") = files
        WriteTorrentFile(name & ".torrent", Bencode(New SortedDictionary(Of String, Object) From {{"announce", "http://localhost/announce"}, {"info", info}}))
        Return contents
    End Function

    ' A file in the Torrents folder, each one written later (by its file times) than the one before
    Private Sub WriteTorrentFile(ByVal name As String, ByVal content As Byte())
        Dim target As String = Path.Combine(folder, "Torrents", name)
        File.WriteAllBytes(target, content)
        File.SetLastWriteTime(target, Now.AddMinutes(made - 100))
        File.SetCreationTime(target, Now.AddMinutes(made - 100))
    End Sub

    Private Shared Function Bencode(ByVal value As Object) As Byte()
        Dim out As New MemoryStream
        If TypeOf value Is Integer Then
            out.Write(Encoding.ASCII.GetBytes("i" & CInt(value) & "e"), 0, ("i" & CInt(value) & "e").Length)
        ElseIf TypeOf value Is String Then
            Return Bencode(Encoding.UTF8.GetBytes(CStr(value)))
        ElseIf TypeOf value Is Byte() Then
            Dim data As Byte() = CType(value, Byte())
            out.Write(Encoding.ASCII.GetBytes(data.Length & ":"), 0, (data.Length & ":").Length)
            out.Write(data, 0, data.Length)
        ElseIf TypeOf value Is List(Of Object) Then
            out.WriteByte(AscW("l"c))
            For Each item As Object In CType(value, List(Of Object))
                Dim b As Byte() = Bencode(item)
                out.Write(b, 0, b.Length)
            Next
            out.WriteByte(AscW("e"c))
        Else
            out.WriteByte(AscW("d"c))
            For Each entry As KeyValuePair(Of String, Object) In CType(value, SortedDictionary(Of String, Object))
                Dim k As Byte() = Bencode(entry.Key), v As Byte() = Bencode(entry.Value)
                out.Write(k, 0, k.Length)
                out.Write(v, 0, v.Length)
            Next
            out.WriteByte(AscW("e"c))
        End If
        Return out.ToArray
    End Function

    Private Function StateOf(ByVal i As Integer) As TorrentState
        Return myTorrents(i).torrentManager.State
    End Function

    Private Sub Press(ByVal key As Keys)
        CallMember(form, "Form_KeyDown", form, New KeyEventArgs(key))
    End Sub

    ' Opens the torrent status dialog on the shown torrent and clicks the button showing that action
    Private Sub ChooseStatusAction(ByVal action As String)
        WithDialog(Of TorrentStatus)(Sub() form.btnYellow.PerformClick(),
                                     Sub(d)
                                         Dim button As Button = {d.btnGreen, d.btnYellow, d.btnBlue}.Single(Function(b) b.Visible AndAlso b.Text = action)
                                         button.PerformClick()
                                     End Sub)
    End Sub

    Private Function SavedRecord(ByVal torrentFileName As String, ByVal field As String) As String
        Dim saved As New XmlDocument
        saved.Load(Path.Combine(ProgramFolder, PersonalFile))
        Return saved.SelectSingleNode("/*/torrents/torrent[fileName='" & torrentFileName & "']/" & field).InnerText
    End Function

    <Fact>
    Public Sub ATorrentWhoseDataArrivesSeedsAndIsCopiedToItsCompletedFolder()
        Dim videos As String = Path.Combine(folder, "Videos")
        Dim album As List(Of Byte()) = MakeTorrent("album", True, "a.txt", "b.txt")
        Dim film As List(Of Byte()) = MakeTorrent("film.mkv", False)
        File.Delete(Path.Combine(folder, "Downloads", "album", "b.txt"))
        StartClient("<maximumConcurrentDownloads>2</maximumConcurrentDownloads><resuscitateAfterLowDLRate>2</resuscitateAfterLowDLRate>" &
                    "<completedDownLoadLocations><item key=""mkv"">" & videos & "</item></completedDownLoadLocations>")
        Assert.True(PumpUntil(Function() numberOfTorrents = 2 AndAlso StateOf(0) = TorrentState.Downloading AndAlso StateOf(1) = TorrentState.Downloading))

        ' The rest of the data arrives; the client's own resuscitation of a slow download hashes it again
        File.WriteAllBytes(Path.Combine(folder, "Downloads", "album", "b.txt"), album(1))
        File.WriteAllBytes(Path.Combine(folder, "Downloads", "film.mkv"), film(0))
        Assert.True(PumpUntil(Function() File.Exists(Path.Combine(videos, "film.mkv")) AndAlso
                                  File.Exists(Path.Combine(folder, "Completed Downloads", "album", "b.txt")), 10000))
        Assert.Equal(film(0), File.ReadAllBytes(Path.Combine(videos, "film.mkv")))
        Assert.Equal(album(0), File.ReadAllBytes(Path.Combine(folder, "Completed Downloads", "album", "a.txt")))
        Assert.Equal(album(1), File.ReadAllBytes(Path.Combine(folder, "Completed Downloads", "album", "b.txt")))
        Assert.Equal({TorrentState.Seeding, TorrentState.Seeding}, {StateOf(0), StateOf(1)})
        Assert.True(PumpUntil(Function() form.labBasicsDetail.Text.StartsWith("Status: Seeding")))
        Assert.Equal("100.00%", form.labPercent.Text)
    End Sub

    <Fact>
    Public Sub NewTorrentsAreStartedQueuedOrMarkedInvalid()
        WriteTorrentFile("broken.torrent", Encoding.ASCII.GetBytes("this is no torrent"))
        made += 1
        MakeTorrent("empty.bin", False)
        MakeTorrent("later.bin", False)
        StartClient("<maximumConcurrentDownloads>1</maximumConcurrentDownloads>")

        Assert.True(PumpUntil(Function() numberOfTorrents = 3 AndAlso StateOf(1) = TorrentState.Downloading))
        Assert.Equal({"broken.torrent", "empty.bin.torrent", "later.bin.torrent"}, myTorrents.Take(3).Select(Function(t) t.torrentFileName))
        Assert.Equal({"Invalid", "Started", "Waiting"}, myTorrents.Take(3).Select(Function(t) t.status))
        Assert.Equal(0.0, myTorrents(1).torrentManager.Progress)
        Assert.NotEqual("", myTorrents(0).problemFound)
        Assert.Equal("This download is invalid" & vbCrLf & vbCrLf & "Problem is: " & myTorrents(0).problemFound, form.labMessage.Text)
        Press(Keys.F8 Or Keys.Shift)
        Assert.StartsWith("Status: Downloading", form.labBasicsDetail.Text)
        Assert.Equal("0.00%", form.labPercent.Text)
        Press(Keys.F8 Or Keys.Shift)
        Assert.Equal("Waiting for current download(s) to complete", form.labMessage.Text)
    End Sub

    <Fact>
    Public Sub PagesAndTorrentsSwitchWithTheArrowsAndShiftF7F8()
        MakeTorrent("one.bin", False)
        MakeTorrent("two.bin", False)
        StartClient("<maximumConcurrentDownloads>2</maximumConcurrentDownloads>")
        Assert.True(PumpUntil(Function() numberOfTorrents = 2 AndAlso form.pnlTorrent.Visible))

        Press(Keys.Right)
        Assert.Equal(1, form.tabTorrentDetail.SelectedIndex)
        Assert.Contains("Pieces: 3 ", form.labTorrentDetail.Text)
        Assert.Equal("helpTorrent", currentHelpContext)
        Press(Keys.Right)
        Assert.Equal(2, form.tabTorrentDetail.SelectedIndex)
        Assert.StartsWith("Seeds...", form.labSwarmDetail.Text)
        Press(Keys.Right)
        Assert.Equal(0, form.tabTorrentDetail.SelectedIndex)
        Press(Keys.Left)
        Assert.Equal(2, form.tabTorrentDetail.SelectedIndex)

        Press(Keys.F8 Or Keys.Shift)
        Assert.Equal("two.bin.torrent", form.labTorrentName.Text)
        Assert.Equal(0, form.tabTorrentDetail.SelectedIndex)
        Press(Keys.F8 Or Keys.Shift)
        Assert.Equal("one.bin.torrent", form.labTorrentName.Text)
        Assert.Equal(2, form.tabTorrentDetail.SelectedIndex)
        Press(Keys.F7 Or Keys.Shift)
        Assert.Equal("two.bin.torrent", form.labTorrentName.Text)
        Assert.Equal(1, showingTorrent)
    End Sub

    <Fact>
    Public Sub TuningChangesAreSavedAndInForceAfterOK()
        MakeTorrent("first.bin", False)
        MakeTorrent("second.bin", False)
        StartClient("<maximumConcurrentDownloads>1</maximumConcurrentDownloads>")
        Assert.True(PumpUntil(Function() numberOfTorrents = 2))
        Dim saved As New XmlDocument

        ' Red leaves without a change
        WithDialog(Of Tuning)(Sub() form.btnGreen.PerformClick(),
                              Sub(t)
                                  t.nupdMaximumConcurrentDownloads.Value = 2
                                  t.btnRed.PerformClick()
                              End Sub)
        Assert.Equal(1, maximumConcurrentDownloads)

        WithDialog(Of Tuning)(Sub() form.btnGreen.PerformClick(),
                              Sub(t)
                                  t.nupdMaximumConcurrentDownloads.Value = 2
                                  t.nupdDisplayUpdateInterval.Value = 2
                                  t.btnYellow.PerformClick()
                              End Sub)
        saved.Load(Path.Combine(ProgramFolder, PersonalFile))
        Assert.Equal("2", saved.SelectSingleNode("/*/maximumConcurrentDownloads").InnerText)
        Assert.Equal("2", saved.SelectSingleNode("/*/displayUpdateInterval").InnerText)
        Assert.Equal("Waiting", myTorrents(1).status)
        Assert.Equal(2000, form.UpdateScreenTimer.Interval)
        Assert.True(PumpUntil(Function() myTorrents(1).status = "Started"))
    End Sub

    <Fact>
    Public Sub TheStatusDialogPausesResumesAndResuscitates()
        Dim content As List(Of Byte()) = MakeTorrent("late.bin", False)
        StartClient("")
        Assert.True(PumpUntil(Function() numberOfTorrents = 1 AndAlso StateOf(0) = TorrentState.Downloading))

        ChooseStatusAction("Pause")
        Assert.Equal(TorrentState.Paused, StateOf(0))
        ChooseStatusAction("Resume")
        Assert.Equal(TorrentState.Downloading, StateOf(0))

        ' Resuscitating stops and starts the torrent, which hashes the data that has arrived meanwhile
        File.WriteAllBytes(Path.Combine(folder, "Downloads", "late.bin"), content(0))
        ChooseStatusAction("Resuscitate")
        Assert.True(PumpUntil(Function() StateOf(0) = TorrentState.Seeding))
        Assert.Equal("Started", myTorrents(0).status)
    End Sub

    <Fact>
    Public Sub TheStatusDialogStartsStopsAndRestarts()
        MakeTorrent("first.bin", False)
        MakeTorrent("second.bin", False)
        StartClient("<maximumConcurrentDownloads>1</maximumConcurrentDownloads>")
        Assert.True(PumpUntil(Function() numberOfTorrents = 2))
        Press(Keys.F8 Or Keys.Shift)
        Assert.Equal("Waiting", myTorrents(1).status)

        ChooseStatusAction("Start")
        Assert.Equal("Started", myTorrents(1).status)
        Assert.True(PumpUntil(Function() StateOf(1) = TorrentState.Downloading))
        ChooseStatusAction("Stop")
        Assert.Equal("Cancelled", myTorrents(1).status)
        Assert.Equal(TorrentState.Stopped, StateOf(1))
        Assert.Equal("Cancelled", SavedRecord("second.bin.torrent", "status"))
        Assert.Equal("This download is cancelled", form.labMessage.Text)
        ChooseStatusAction("Restart")
        Assert.Equal("Started", myTorrents(1).status)
        Assert.True(PumpUntil(Function() StateOf(1) = TorrentState.Downloading))
    End Sub

    <Fact>
    Public Sub AnInvalidTorrentWaitingItsTurnIsMarkedInvalid()
        MakeTorrent("first.bin", False)
        made += 1
        WriteTorrentFile("broken.torrent", Encoding.ASCII.GetBytes("this is no torrent"))
        StartClient("<maximumConcurrentDownloads>1</maximumConcurrentDownloads>")
        Assert.True(PumpUntil(Function() numberOfTorrents = 2 AndAlso StateOf(0) = TorrentState.Downloading))
        Assert.Equal("Waiting", myTorrents(1).status)

        ChooseStatusAction("Stop")
        Assert.True(PumpUntil(Function() myTorrents(1).status = "Invalid"))
        Assert.NotEqual("", myTorrents(1).problemFound)
        ' The client runs on: the ticks after raise nothing
        Pump(1500)
    End Sub

    ' A real Enter, through the X server, on a focused Yes/No label of Tuning
    <Fact>
    Public Sub EnterOnAYesNoLabelSwitchesItOnce()
        StartClient("")
        Dim shown As String = Nothing
        WithDialog(Of Tuning)(Sub() form.btnGreen.PerformClick(),
                              Sub(t)
                                  t.llUPnP.Focus()
                                  Process.Start("xdotool", "search --name ""^BitTorrent Client - Tuning$"" windowfocus --sync key Return").WaitForExit()
                                  Pump(500)
                                  shown = t.llUPnP.Text
                                  t.btnRed.PerformClick()
                              End Sub)
        Assert.Equal("Yes", shown)
    End Sub

    <Fact>
    Public Sub DeletingAsksForConfirmationThenRemovesTheTorrentAndItsData()
        MakeTorrent("gone.txt", True)
        StartClient("")
        Assert.True(PumpUntil(Function() numberOfTorrents = 1 AndAlso StateOf(0) = TorrentState.Seeding))
        ChooseStatusAction("Stop")

        ' Any other key cancels the deletion
        ChooseStatusAction("Delete")
        Assert.True(form.labStatus.Visible)
        Assert.Equal("Press OK or Enter to confirm deletion", form.labStatus.Text)
        Press(Keys.Right)
        Assert.False(form.labStatus.Visible)
        Assert.True(File.Exists(Path.Combine(folder, "Torrents", "gone.txt.torrent")))

        ChooseStatusAction("Delete")
        Press(Keys.Return)
        Assert.False(File.Exists(Path.Combine(folder, "Torrents", "gone.txt.torrent")))
        Assert.False(File.Exists(Path.Combine(folder, "Downloads", "gone.txt")))
        Assert.Equal("Deleted", myTorrents(0).status)
        Assert.Equal("This download has been deleted", form.labMessage.Text)
    End Sub

    <Fact>
    Public Sub NonewAndStopFilesHoldBackNewTorrentsAndStopAll()
        MakeTorrent("kept.bin", False)
        ' No display ticks but the one made below: each scan is the only timer here. Logging is on, each torrent to its log
        StartClient("<maximumConcurrentDownloads>2</maximumConcurrentDownloads><displayUpdateInterval>60</displayUpdateInterval><logTorrentProgress>Yes</logTorrentProgress><logProgressInterval>1</logProgressInterval>")
        Assert.True(PumpUntil(Function() numberOfTorrents = 1))

        WriteTorrentFile("nonew.torrent", {})
        MakeTorrent("new.bin", False)
        Assert.True(PumpUntil(Function() form.labStatus.Visible))
        Assert.Equal("Not accepting new torrents for now", form.labStatus.Text)
        Assert.Equal(1, numberOfTorrents)
        File.Delete(Path.Combine(folder, "Torrents", "nonew.torrent"))
        Assert.True(PumpUntil(Function() numberOfTorrents = 2))

        Dim managers As MonoTorrent.Client.TorrentManager() = {myTorrents(0).torrentManager, myTorrents(1).torrentManager}
        WriteTorrentFile("stop.torrent", {})
        Assert.True(PumpUntil(Function() numberOfTorrents = 0))
        Assert.StartsWith("Processing is stopped by a stop.torrent file in folder", form.labMessage.Text)
        Assert.Equal({TorrentState.Stopped, TorrentState.Stopped}, {managers(0).State, managers(1).State})
        File.Delete(Path.Combine(folder, "Torrents", "stop.torrent"))
        Assert.True(PumpUntil(Function() numberOfTorrents = 2 AndAlso StateOf(0) = TorrentState.Downloading AndAlso StateOf(1) = TorrentState.Downloading))
        CallMember(form, "UpdateScreenTimer_Tick", form, EventArgs.Empty)
        Assert.Equal(2, File.ReadAllLines(Path.Combine(folder, "new.bin.log")).Length)
    End Sub

    <Fact>
    Public Sub AStopFileFoundInTheMiddleOfADisplayUpdateStopsAllAtTheNextScan()
        MakeTorrent("one.bin", False)
        ' No display ticks but the one made below
        StartClient("<displayUpdateInterval>60</displayUpdateInterval>")
        Assert.True(PumpUntil(Function() numberOfTorrents = 1))
        WriteTorrentFile("stop.torrent", {})
        ' The scan comes due meanwhile, so the display update's DoEvents runs it
        Thread.Sleep(1500)
        ' A UI thread still held after 10 seconds is let go, so that the test ends
        Dim updated As Boolean = False, heldUp As Boolean = False
        Dim watchdog As New Thread(Sub()
                                       Thread.Sleep(10000)
                                       If Not updated Then
                                           heldUp = True
                                           processingTorrents = False
                                           updatingScreen = False
                                       End If
                                   End Sub)
        watchdog.Start()
        CallMember(form, "UpdateScreenTimer_Tick", form, EventArgs.Empty)
        updated = True
        Assert.False(heldUp)
        Assert.True(PumpUntil(Function() numberOfTorrents = 0))
        Assert.StartsWith("Processing is stopped by a stop.torrent file in folder", form.labMessage.Text)
    End Sub

    <Fact>
    Public Sub TorrentsLeftAfterAStopStartWithTheirOwnData()
        MakeTorrent("gone.bin", True)
        MakeTorrent("kept.bin", False)
        ' Each scan is the only timer here
        StartClient("<maximumConcurrentDownloads>2</maximumConcurrentDownloads><displayUpdateInterval>60</displayUpdateInterval>")
        Assert.True(PumpUntil(Function() numberOfTorrents = 2 AndAlso StateOf(0) = TorrentState.Seeding))
        WriteTorrentFile("stop.torrent", {})
        Assert.True(PumpUntil(Function() numberOfTorrents = 0))
        File.Delete(Path.Combine(folder, "Torrents", "gone.bin.torrent"))
        File.Delete(Path.Combine(folder, "Torrents", "stop.torrent"))
        Assert.True(PumpUntil(Function() numberOfTorrents = 1 AndAlso myTorrents(0).status = "Started"))
        Assert.Equal("kept.bin", myTorrents(0).torrentManager.Torrent.Name)
        Assert.Equal("kept.bin", SavedRecord("kept.bin.torrent", "downloadName"))
        Assert.True(PumpUntil(Function() StateOf(0) = TorrentState.Downloading))
    End Sub

    <Fact>
    Public Sub ByteTotalsPast2GBAreKeptAndShownInMb()
        MakeTorrent("big.bin", False)
        ' As an earlier run saved them: 3,000,000,000 bytes down and 1,048,576 up
        StartClient("<torrents><torrent><fileName>big.bin.torrent</fileName><uploadedBytes>1048576</uploadedBytes><downloadedBytes>3000000000</downloadedBytes>" &
                    "<startTime/><finishTime/><elapsedTime>0</elapsedTime><status>Started</status><problemFound/><downloadName>big.bin</downloadName>" &
                    "<numberOfFiles>1</numberOfFiles><elapsedToFinishDownloading>0</elapsedToFinishDownloading><elapsedToFinishSeeding>0</elapsedToFinishSeeding></torrent></torrents>")
        Assert.True(PumpUntil(Function() numberOfTorrents = 1 AndAlso form.pnlTorrent.Visible))
        Assert.Equal("3000000000", SavedRecord("big.bin.torrent", "downloadedBytes"))
        Press(Keys.Right)
        Assert.Contains("Downloaded data: 2,861.02Mb", form.labTorrentDetail.Text)
        Assert.Contains("Uploaded data: 1.00Mb", form.labTorrentDetail.Text)
    End Sub

    <Fact>
    Public Sub F1ShowsTheHelpOfTheShownPage()
        MakeTorrent("one.bin", False)
        StartClient("")
        Assert.True(PumpUntil(Function() form.pnlTorrent.Visible))
        Dim shown As String = Nothing
        WithDialog(Of Help)(Sub() Press(Keys.F1), Sub(h)
                                                      shown = h.txtHelp.Text
                                                      h.Close()
                                                  End Sub)
        Assert.StartsWith("Basics:", shown)
        Press(Keys.Right)
        WithDialog(Of Help)(Sub() Press(Keys.F1), Sub(h)
                                                      shown = h.txtHelp.Text
                                                      h.Close()
                                                  End Sub)
        Assert.StartsWith("Torrent:", shown)
    End Sub

    ' The exit ends the process, so this runs the program itself, on the same X display, and presses its keys there
    <Fact>
    Public Sub ExitNeedsConfirmingAndSavesEveryTorrent()
        MakeTorrent("one.bin", False)
        MakeTorrent("two.bin", True)
        WriteSettings(PersonalFile, UserSettings("<maximumConcurrentDownloads>2</maximumConcurrentDownloads><saveProgressInterval>100</saveProgressInterval>"))
        Dim display As New X11Display
        ' Windows of that title this process still holds are not the program's
        Dim ours As List(Of IntPtr) = display.Windows("BitTorrent Client")
        Dim client As Process = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(ProgramFolder, "TenFootBTClient.exe") & """") With {.UseShellExecute = False})
        Try
            display.Activate("BitTorrent Client", ours, 20000)
            Assert.True(PumpUntil(Function() File.ReadAllText(Path.Combine(ProgramFolder, PersonalFile)).Contains("two.bin.torrent"), 20000))
            Thread.Sleep(2500)
            display.Key("Shift_L", "F2")
            Thread.Sleep(1000)
            Assert.False(client.HasExited)
            display.Key("Return")
            Assert.True(client.WaitForExit(15000))
            For Each name As String In {"one.bin.torrent", "two.bin.torrent"}
                Assert.Equal("Started", SavedRecord(name, "status"))
                Assert.True(Double.Parse(SavedRecord(name, "elapsedTime"), Globalization.CultureInfo.InvariantCulture) > 0)
            Next
        Finally
            display.Dispose()
            If Not client.HasExited Then client.Kill()
        End Try
    End Sub

    ' What a window manager and a keyboard do to a program's window on the X display the tests run on
    Private Class X11Display
        Implements IDisposable

        <DllImport("libX11.so.6")> Private Shared Function XOpenDisplay(ByVal name As IntPtr) As IntPtr
        End Function
        <DllImport("libX11.so.6")> Private Shared Function XCloseDisplay(ByVal display As IntPtr) As Integer
        End Function
        <DllImport("libX11.so.6")> Private Shared Function XDefaultRootWindow(ByVal display As IntPtr) As IntPtr
        End Function
        <DllImport("libX11.so.6")> Private Shared Function XQueryTree(ByVal display As IntPtr, ByVal window As IntPtr, ByRef root As IntPtr, ByRef parent As IntPtr, ByRef children As IntPtr, ByRef count As Integer) As Integer
        End Function
        <DllImport("libX11.so.6")> Private Shared Function XFetchName(ByVal display As IntPtr, ByVal window As IntPtr, ByRef name As IntPtr) As Integer
        End Function
        <DllImport("libX11.so.6")> Private Shared Function XFree(ByVal data As IntPtr) As Integer
        End Function
        <DllImport("libX11.so.6")> Private Shared Function XInternAtom(ByVal display As IntPtr, ByVal name As String, ByVal onlyIfExists As Boolean) As IntPtr
        End Function
        <DllImport("libX11.so.6")> Private Shared Function XChangeProperty(ByVal display As IntPtr, ByVal window As IntPtr, ByVal [property] As IntPtr, ByVal type As IntPtr, ByVal format As Integer, ByVal mode As Integer, ByRef data As IntPtr, ByVal count As Integer) As Integer
        End Function
        <DllImport("libX11.so.6")> Private Shared Function XDeleteProperty(ByVal display As IntPtr, ByVal window As IntPtr, ByVal [property] As IntPtr) As Integer
        End Function
        <DllImport("libX11.so.6")> Private Shared Function XSetInputFocus(ByVal display As IntPtr, ByVal window As IntPtr, ByVal revertTo As Integer, ByVal time As IntPtr) As Integer
        End Function
        <DllImport("libX11.so.6")> Private Shared Function XStringToKeysym(ByVal name As String) As IntPtr
        End Function
        <DllImport("libX11.so.6")> Private Shared Function XKeysymToKeycode(ByVal display As IntPtr, ByVal keysym As IntPtr) As Byte
        End Function
        <DllImport("libX11.so.6")> Private Shared Function XFlush(ByVal display As IntPtr) As Integer
        End Function
        <DllImport("libXtst.so.6")> Private Shared Function XTestFakeKeyEvent(ByVal display As IntPtr, ByVal keycode As Integer, ByVal isPress As Boolean, ByVal delay As IntPtr) As Integer
        End Function

        Private ReadOnly display As IntPtr = XOpenDisplay(IntPtr.Zero)
        Private ReadOnly activeWindow As IntPtr = XInternAtom(display, "_NET_ACTIVE_WINDOW", False)

        ' The top-level windows with that title
        Public Function Windows(ByVal title As String) As List(Of IntPtr)
            Dim found As New List(Of IntPtr)
            Dim root, parent, children As IntPtr, count As Integer
            XQueryTree(display, XDefaultRootWindow(display), root, parent, children, count)
            For i As Integer = 0 To count - 1
                Dim child As IntPtr = Marshal.ReadIntPtr(children, i * IntPtr.Size), name As IntPtr
                If XFetchName(display, child, name) <> 0 AndAlso name <> IntPtr.Zero Then
                    If Marshal.PtrToStringAnsi(name) = title Then found.Add(child)
                    XFree(name)
                End If
            Next
            If children <> IntPtr.Zero Then XFree(children)
            Return found
        End Function

        ' Waits for a new top-level window with that title and makes it the active window with the keyboard focus
        Public Sub Activate(ByVal title As String, ByVal others As List(Of IntPtr), ByVal milliseconds As Integer)
            Dim window As IntPtr = IntPtr.Zero
            Dim until As Date = Now.AddMilliseconds(milliseconds)
            Do While window = IntPtr.Zero AndAlso Now < until
                Thread.Sleep(200)
                window = Windows(title).Except(others).FirstOrDefault
            Loop
            Assert.NotEqual(IntPtr.Zero, window)
            XChangeProperty(display, XDefaultRootWindow(display), activeWindow, New IntPtr(33), 32, 0, window, 1)
            XSetInputFocus(display, window, 2, IntPtr.Zero)
            XFlush(display)
        End Sub

        ' Presses the keys (by X keysym name) together, then releases them
        Public Sub Key(ByVal ParamArray keys() As String)
            For Each name As String In keys
                XTestFakeKeyEvent(display, XKeysymToKeycode(display, XStringToKeysym(name)), True, IntPtr.Zero)
            Next
            For Each name As String In keys.Reverse
                XTestFakeKeyEvent(display, XKeysymToKeycode(display, XStringToKeysym(name)), False, IntPtr.Zero)
            Next
            XFlush(display)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            XDeleteProperty(display, XDefaultRootWindow(display), activeWindow)
            XCloseDisplay(display)
        End Sub
    End Class

End Class
