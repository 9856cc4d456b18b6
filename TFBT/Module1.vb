' Acts as the entry point of a small launcher with two modes, chosen by the command line. With no
' argument it checks the Windows registry entries that tie .torrent files and the x-bittorrent
' content type to this executable, and asks the user once before it creates or corrects any of
' them. With an argument it treats the command line as a torrent file path and copies that file
' into a Torrents subfolder of the configured torrent folder. It then brings up or starts the
' client program and reports the result through a Main dialog. Both modes read their text through
' RegionaliseText, so tfbSettings must be built first, and any exception that escapes goes to
' ErrorHandler, which logs it and ends the process.
Imports Microsoft.Win32
Imports System.IO
Module Module1
    ''' <summary>
    ''' Shared settings object; it is assigned once at the start of Main and read by
    ''' RegionaliseText, RegionaliseButton and the torrent-submission steps.
    ''' </summary>
    Public tfbSettings As TenFootClasses.ProgramSettings
    ''' <summary>
    ''' Joined with minorVersionNumber only for the error log, so "3.0" followed by "" is written as
    ''' "3.0".
    ''' </summary>
    Public versionNumber As String = "3.0"
    Public minorVersionNumber As String = ""
    ''' <summary>
    ''' Message for the current run, assigned just before each Main dialog is created; autoClose is
    ''' set True only on the successful-submission path.
    ''' </summary>
    Public actionTaken As String = ""
    Public autoClose As Boolean = False

    Public Sub Main()
        ' Both handlers are registered before anything else, so even a failure while loading
        ' settings reaches ErrorHandler.
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf HandleUnhandledException
        AddHandler Application.ThreadException, AddressOf HandleThreadException

        ' Three XML files beside the executable plus a name build the settings; the later lookups
        ' all depend on this object existing.
        tfbSettings = New TenFootClasses.ProgramSettings(IO.Path.Combine(Application.StartupPath, "TenFootBTClientSettings.xml"), _
            IO.Path.Combine(Application.StartupPath, "Personal.TenFootBTClientSettings.xml"), _
            IO.Path.Combine(Application.StartupPath, "Regional.TenFootBTClientSettings.xml"), "TenFootBitTorrent")

        ' A blank or whitespace-only command line selects registry setup; anything else is treated
        ' as a file to submit.
        If Command.Trim = "" Then
            'no file provided to add as a download - we are installing the handler if required.
            Dim changesAgreed As Boolean = False
            ' One key variable is reused for every entry below; each block opens the key writable,
            ' creates it if missing, and then checks its value.
            Dim myKey As RegistryKey
            Try
                myKey = Registry.ClassesRoot.OpenSubKey(".torrent", True)
                If myKey Is Nothing Then
                    ' CheckChange prompts only on the first needed change; a No there exits at
                    ' once, so the user is asked at most once per run.
                    If CheckChange(changesAgreed) Then
                        myKey = Registry.ClassesRoot.CreateSubKey(".torrent")
                    Else
                        Application.Exit()
                        Exit Sub
                    End If
                End If
                ' A missing default value and a different one are handled alike, so an association
                ' already pointing elsewhere is replaced once the user agrees.
                If (myKey.GetValue("") Is Nothing) OrElse CStr(myKey.GetValue("")) <> "TenFootBitTorrent" Then
                    If CheckChange(changesAgreed) Then
                        myKey.SetValue("", "TenFootBitTorrent")
                    Else
                        Application.Exit()
                        Exit Sub
                    End If
                End If

                myKey = Registry.ClassesRoot.OpenSubKey(".torrent\\shell\\open\\command", True)
                If myKey Is Nothing Then
                    If CheckChange(changesAgreed) Then
                        myKey = Registry.ClassesRoot.CreateSubKey(".torrent\\shell\\open\\command")
                    Else
                        Application.Exit()
                        Exit Sub
                    End If
                End If
                ' The shell replaces %1 with the clicked file's path, e.g. a startup path of
                ' C:\Apps gives C:\Apps\TFBT.exe %1 as the expected value.
                If (myKey.GetValue("") Is Nothing) OrElse CStr(myKey.GetValue("")) <> Application.StartupPath & "\TFBT.exe %1" Then
                    If CheckChange(changesAgreed) Then
                        myKey.SetValue("", Application.StartupPath & "\TFBT.exe %1")
                    Else
                        Application.Exit()
                        Exit Sub
                    End If
                End If

                myKey = Registry.ClassesRoot.OpenSubKey(".torrent\\DefaultIcon", True)
                If myKey Is Nothing Then
                    If CheckChange(changesAgreed) Then
                        myKey = Registry.ClassesRoot.CreateSubKey(".torrent\\DefaultIcon")
                    Else
                        Application.Exit()
                        Exit Sub
                    End If
                End If
                If (myKey.GetValue("") Is Nothing) OrElse CStr(myKey.GetValue("")) <> Application.StartupPath & "\TFBT.exe" Then
                    If CheckChange(changesAgreed) Then
                        myKey.SetValue("", Application.StartupPath & "\TFBT.exe")
                    Else
                        Application.Exit()
                        Exit Sub
                    End If
                End If

                ' The class key named by the .torrent default value set above, given the same open
                ' command and icon as the extension key.
                myKey = Registry.ClassesRoot.OpenSubKey("TenFootBitTorrent", True)
                If myKey Is Nothing Then
                    If CheckChange(changesAgreed) Then
                        myKey = Registry.ClassesRoot.CreateSubKey("TenFootBitTorrent")
                    Else
                        Application.Exit()
                        Exit Sub
                    End If
                End If
                If (myKey.GetValue("") Is Nothing) OrElse CStr(myKey.GetValue("")) <> "BitTorrent" Then
                    If CheckChange(changesAgreed) Then
                        myKey.SetValue("", "BitTorrent")
                    Else
                        Application.Exit()
                        Exit Sub
                    End If
                End If

                myKey = Registry.ClassesRoot.OpenSubKey("TenFootBitTorrent\\shell\\open\\command", True)
                If myKey Is Nothing Then
                    If CheckChange(changesAgreed) Then
                        myKey = Registry.ClassesRoot.CreateSubKey("TenFootBitTorrent\\shell\\open\\command")
                    Else
                        Application.Exit()
                        Exit Sub
                    End If
                End If
                If (myKey.GetValue("") Is Nothing) OrElse CStr(myKey.GetValue("")) <> Application.StartupPath & "\TFBT.exe %1" Then
                    If CheckChange(changesAgreed) Then
                        myKey.SetValue("", Application.StartupPath & "\TFBT.exe %1")
                    Else
                        Application.Exit()
                        Exit Sub
                    End If
                End If

                myKey = Registry.ClassesRoot.OpenSubKey("TenFootBitTorrent\\DefaultIcon", True)
                If myKey Is Nothing Then
                    If CheckChange(changesAgreed) Then
                        myKey = Registry.ClassesRoot.CreateSubKey("TenFootBitTorrent\\DefaultIcon")
                    Else
                        Application.Exit()
                        Exit Sub
                    End If
                End If
                If (myKey.GetValue("") Is Nothing) OrElse CStr(myKey.GetValue("")) <> Application.StartupPath & "\TFBT.exe" Then
                    If CheckChange(changesAgreed) Then
                        myKey.SetValue("", Application.StartupPath & "\TFBT.exe")
                    Else
                        Application.Exit()
                        Exit Sub
                    End If
                End If

                ' For the content type the named value Extension is checked rather than the
                ' default value.
                myKey = Registry.ClassesRoot.OpenSubKey("MIME\\Database\\Content Type\\x-bittorrent", True)
                If myKey Is Nothing Then
                    If CheckChange(changesAgreed) Then
                        myKey = Registry.ClassesRoot.CreateSubKey("MIME\\Database\\Content Type\\x-bittorrent")
                    Else
                        Application.Exit()
                        Exit Sub
                    End If
                End If
                If (myKey.GetValue("Extension") Is Nothing) OrElse CStr(myKey.GetValue("Extension")) <> ".torrent" Then
                    If CheckChange(changesAgreed) Then
                        myKey.SetValue("Extension", ".torrent")
                    Else
                        Application.Exit()
                        Exit Sub
                    End If
                End If


            Catch ex As System.Exception
                ' Any registry exception, such as lacking write access to the classes root, ends
                ' setup here; entries already written before the failure stay in place.
                MessageBox.Show(RegionaliseText("TFBT5", "Problem updating the registry.  The Ten Foot BitTorrent handler is not fully installed.  Re-run this program to retry installation.") & vbCrLf & vbCrLf & "Problem is: " & ex.Message, RegionaliseText("TFBT3", "Registry setup"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Application.Exit()
                Exit Sub
            End Try
            ' changesAgreed is True only if the user agreed to at least one change.
            If changesAgreed Then
                ' Reached only when no block exited, so every entry now matches.
                MessageBox.Show(RegionaliseText("TFBT7", "The Ten Foot BitTorrent handler has been installed successfully."), RegionaliseText("TFBT3", "Registry setup"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show(RegionaliseText("TFBT8", "The Ten Foot BitTorrent handler was already installed correctly.  No change needed."), RegionaliseText("TFBT3", "Registry setup"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Else
            'we need to process this as a new torrent to add
            Dim f As IO.FileInfo = Nothing
            Try
                ' The whole untrimmed command line is used as one path; the file's existence is
                ' not checked here, so a missing file fails later at CopyTo.
                f = New IO.FileInfo(Command())
            Catch ex As System.Exception
                actionTaken = RegionaliseText("TFBT12", "Problem encountered reading file") & ": " & vbCrLf & Command.Trim & vbCrLf & RegionaliseText("TFBT6", "Problem is") & ": " & ex.Message
                Dim errorDialog As Main = New Main
                errorDialog.ShowDialog()
                errorDialog.Dispose()
                Application.Exit()
                Exit Sub
            End Try


            ' Keeps only the file's own name, e.g. C:\Downloads\show.torrent gives show.torrent.
            Dim torrentFileName As String = f.Name
            While torrentFileName.Contains("\")
                torrentFileName = torrentFileName.Substring(torrentFileName.IndexOf("\") + 1)
            End While

            ' Defaults to a BitTorrents folder under the user's Personal folder when no setting
            ' exists.
            Dim torrentFolder As String = tfbSettings.GetStringUserSetting("torrentFolder", IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "BitTorrents"))

            Try
                ' CreateDirectory also creates any missing parents and does nothing if the folder
                ' exists.
                IO.Directory.CreateDirectory(Path.Combine(torrentFolder, "Torrents"))
            Catch ex As System.Exception
                actionTaken = RegionaliseText("TFBT14", "Problem encountered creating directory") & ": " & vbCrLf & IO.Path.Combine(torrentFolder, "Torrents") & vbCrLf & RegionaliseText("TFBT6", "Problem is") & ": " & ex.Message
                Dim errorDialog As Main = New Main
                errorDialog.ShowDialog()
                errorDialog.Dispose()
                Application.Exit()
                Exit Sub
            End Try


            ' Duplicates are detected by file name alone, so a different torrent with the same
            ' name is reported as already submitted.
            If IO.File.Exists(IO.Path.Combine(IO.Path.Combine(torrentFolder, "Torrents"), torrentFileName)) Then
                actionTaken = RegionaliseText("TFBT11", "That torrent has already been submitted, no action taken")
                Dim errorDialog As Main = New Main
                errorDialog.ShowDialog()
                errorDialog.Dispose()
                Application.Exit()
                Exit Sub
            End If

            Try
                ' Overwrite is allowed, but the existence check above has already stopped the
                ' usual same-name case.
                f.CopyTo(IO.Path.Combine(IO.Path.Combine(torrentFolder, "Torrents"), torrentFileName), True)
            Catch ex As System.Exception
                actionTaken = RegionaliseText("TFBT9", "Problem encountered when copying file") & ": " & vbCrLf & f.FullName & vbCrLf & RegionaliseText("TFBT10", "to") & ": " & IO.Path.Combine(IO.Path.Combine(torrentFolder, "Torrents"), torrentFileName) & vbCrLf & vbCrLf & RegionaliseText("TFBT6", "Problem is") & ": " & ex.Message
                Dim errorDialog As Main = New Main
                errorDialog.ShowDialog()
                errorDialog.Dispose()
                Application.Exit()
                Exit Sub
            End Try

            Dim clientIsRunning As Boolean = False
            Try
                ' AppActivate throws when no window has that title, leaving clientIsRunning False
                ' so the client is started below.
                AppActivate(tfbSettings.GetStringSetting("TFBTClientWindowName", "BitTorrent Client"))
                clientIsRunning = True
            Catch ex As System.Exception

            End Try

            If tfbSettings.GetStringSetting("TFBTClientNeedsDirectory", "") <> "" Then
                Try
                    ' Applied to this process before Shell, so a client started below inherits
                    ' this working directory.
                    IO.Directory.SetCurrentDirectory(tfbSettings.GetStringSetting("TFBTClientNeedsDirectory", ""))
                Catch ex As System.Exception
                    actionTaken = RegionaliseText("TFBT17", "Problem encountered when changing current directory to") & ": " & vbCrLf & tfbSettings.GetStringSetting("TFBTClientNeedsDirectory", "") & vbCrLf & RegionaliseText("TFBT6", "Problem is") & ": " & ex.Message
                    Dim errorDialog As Main = New Main
                    errorDialog.ShowDialog()
                    errorDialog.Dispose()
                    Application.Exit()
                    Exit Sub
                End Try
            End If


            If Not clientIsRunning Then
                Try
                    ' Wait is False, so the launcher does not block on the client and goes on to
                    ' show its confirmation.
                    Shell(tfbSettings.GetStringSetting("TFBTClientFullPath", IO.Path.Combine(Application.StartupPath, "TenFootBTClient.exe")), AppWinStyle.NormalFocus, False)
                Catch ex As System.Exception
                    actionTaken = RegionaliseText("TFBT15", "Problem encountered when running program") & ": " & vbCrLf & tfbSettings.GetStringSetting("TFBTClientFullPath", IO.Path.Combine(Application.StartupPath, "TenFootBTClient.exe")) & vbCrLf & RegionaliseText("TFBT6", "Problem is") & ": " & ex.Message
                    Dim errorDialog As Main = New Main
                    errorDialog.ShowDialog()
                    errorDialog.Dispose()
                    Application.Exit()
                    Exit Sub
                End Try
            End If

            ' The message names the copied file inside the Torrents folder, not the original path.
            actionTaken = RegionaliseText("TFBT20", "This torrent has been submitted for processing") & ":" & vbCrLf & vbCrLf & IO.Path.Combine(IO.Path.Combine(torrentFolder, "Torrents"), torrentFileName)
            autoClose = True
            Dim completedDialog As Main = New Main
            completedDialog.ShowDialog()
            completedDialog.Dispose()

            ' Explicit exit after the dialog closes, as on every other path through Main.
            Application.Exit()
            Exit Sub
        End If


    End Sub

    Private Sub HandleThreadException(ByVal Sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
        ' Exceptions on the Windows Forms UI thread arrive here; both handlers pass to the same
        ' logging routine.
        ErrorHandler(e.Exception)
    End Sub

    Private Sub HandleUnhandledException(ByVal Sender As Object, ByVal SuppliedException As UnhandledExceptionEventArgs)
        ErrorHandler(SuppliedException.ExceptionObject)
    End Sub

    Private Sub ErrorHandler(ByVal e As Exception)
        ' Captured before the Try so the fallback message can still show the original error if
        ' logging fails.
        Dim messageToSaveAndDisplay As String = e.Message

        Try
            Dim logfile As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\TFBTError.log"
            ' Append mode creates the log if it is missing and adds each new report after any
            ' earlier ones.
            Dim fs As New IO.FileStream(logfile, IO.FileMode.Append)
            Dim sw As New IO.StreamWriter(fs, System.Text.Encoding.ASCII)
            sw.WriteLine("=========================================================================================")
            sw.WriteLine("Please send this file to support@helpdesk.example")
            sw.WriteLine("Thank you for your assistance and our apology")
            sw.WriteLine("for the inconvenience.")
            sw.WriteLine("")
            ' The timestamp uses a day, month-name, year and 24-hour time pattern, e.g. 5 March
            ' 2020 14:07.
            sw.WriteLine("Error encountered at " & Format(Now(), "d MMMM yyyy HH:mm"))
            sw.WriteLine("")
            sw.WriteLine("TFBT version: " & versionNumber & minorVersionNumber)
            sw.WriteLine("")
            sw.WriteLine("Error was:")
            sw.WriteLine("  " & messageToSaveAndDisplay)
            sw.WriteLine("")
            sw.WriteLine("Error was in object: " & e.Source)
            sw.WriteLine("")
            sw.WriteLine("Stack trace follows:")
            sw.WriteLine(e.StackTrace)
            sw.WriteLine("")
            sw.WriteLine("")
            ' Closing the writer also flushes it and closes the underlying FileStream.
            sw.Close()
            MessageBox.Show("We are sorry, but an unexpected problem has occurred in TFBT." & vbCrLf & vbCrLf & "Details of the problem have been written to file:" & vbCrLf & logfile & "." & vbCrLf & vbCrLf & "It would help us understand and correct the problem if you could send a copy of" & vbCrLf & "this file to us at Email address support@helpdesk.example" & vbCrLf & vbCrLf & "The program will close when you click 'OK'.", "Unexpected Problem", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            ' Reached when the log cannot be opened or written; it shows both the original and the
            ' logging error instead of a file path.
            MessageBox.Show("We are sorry, but an unexpected problem has occurred in TFBT." & vbCrLf & vbCrLf & "Unfortunately we have also been unable to log the error." & vbCrLf & vbCrLf & "It would help us understand and correct the problem if you could Email us at support@helpdesk.example with this detail:" & vbCrLf & vbCrLf & "Original error:" & vbCrLf & messageToSaveAndDisplay & vbCrLf & "Logging error:" & vbCrLf & ex.Message & vbCrLf & vbCrLf & "The program will close when you click 'OK'.", "Unexpected Problem", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The Finally runs on both branches, and End then stops the process immediately, so no
            ' handled error ever lets the program continue.
            Application.Exit()
            End
        End Try

    End Sub

    ''' <summary>
    ''' AlreadyChecked is passed ByRef so one Yes is remembered by the caller; later calls then
    ''' return True without prompting.
    ''' </summary>
    Public Function CheckChange(ByRef AlreadyChecked As Boolean) As Boolean
        If AlreadyChecked Then
            Return True
        End If

        ' Yes records consent and allows the change; any other answer falls through to the notice
        ' below and returns False.
        If MessageBox.Show(RegionaliseText("TFBT1", "The BitTorrent handler is either not installed or not fully installed.") & vbCrLf & vbCrLf & RegionaliseText("TFBT2", "Do you want to install it now?"), RegionaliseText("TFBT3", "Registry setup"), MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then
            AlreadyChecked = True
            Return True
        End If

        MessageBox.Show(RegionaliseText("TFBT4", "The BitTorrent handler has not been fully installed.  To complete installation, rerun the handler."), RegionaliseText("TFBT3", "Registry setup"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        Return False

    End Function

    ''' <summary>
    ''' Looks up regionalisation/ plus the key; a missing, empty or whitespace-only value returns
    ''' the default, e.g. an unset TFBT3 gives Registry setup.
    ''' </summary>
    Public Function RegionaliseText(ByVal setting As String, ByVal DefaultValue As String) As String
        Dim setValue As String = tfbSettings.GetStringSetting("regionalisation/" & setting, "")
        If setValue.Trim = "" Then
            Return DefaultValue
        Else
            Return setValue
        End If
    End Function

    ''' <summary>
    ''' Unlike RegionaliseText there is no default: a blank setting leaves the button's existing
    ''' text unchanged.
    ''' </summary>
    Public Sub RegionaliseButton(ByRef myButton As Button, ByVal setting As String)
        Dim setValue As String = tfbSettings.GetStringSetting("regionalisation/" & setting, "")
        If setValue.Trim <> "" Then
            myButton.Text = setValue
        End If

    End Sub

End Module
