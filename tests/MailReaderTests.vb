Imports System.IO
Imports System.Xml
Imports TenFootMailReader
Imports Xunit

' The mail reader (007), through its own forms as the program joins them, against the POP3 server that
' tests/pop3server.sh starts on 127.0.0.1:11110 (user tester, three test mails; .ci/run starts it). The modal forms the program
' opens one after another, or one inside another, are answered through WithDialog.
Public Class MailReaderTests
    Implements IDisposable

    Private Const PersonalFile As String = "Personal.TenFootMailReaderSettings.xml"
    Private Const RegionalFile As String = "Regional.TenFootMailReaderSettings.xml"
    Private Const Mailbox As String = "/tmp/tenfoot-pop3/home/tester/Maildir"

    Public Sub New()
        DeleteSettings(PersonalFile, RegionalFile)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DeleteSettings(PersonalFile, RegionalFile)
    End Sub

    ' Puts the server's mailbox back to the three test mails (the server itself is started before the tests)
    Private Sub ResetServer()
        Dim script As Process = Process.Start("bash", Path.Combine(ProgramFolder, "..", "pop3server.sh") & " fill")
        Assert.True(script.WaitForExit(30000))
        Assert.Equal(0, script.ExitCode)
    End Sub

    ' A Personal file with accounts on the test server, the password stored as the program stores it
    Private Sub WriteAccounts(ByVal ParamArray titles() As String)
        Dim password As String = ""
        Module1.Encrypt("tenfoot", password, "jW0vQsPKK7na*l")
        Dim accounts As String = ""
        For Each title As String In titles
            accounts &= "<account><title>" & title & "</title><address>127.0.0.1</address><id>tester</id><password>" & password &
                        "</password><encryptionPassword /><port>11110</port></account>"
        Next
        WriteSettings(PersonalFile, "<TenFootMailReader><pop3>" & accounts & "</pop3></TenFootMailReader>")
    End Sub

    Private Function OpenMain() As TenFootMailReader.Main
        Dim form As New TenFootMailReader.Main
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    Private Shared Function Items(ByVal list As ListBox) As String()
        Return list.Items.Cast(Of Object).Select(Function(item) item.ToString).ToArray
    End Function

    ' Presses keys through the form's own KeyDown handler
    Private Shared Sub Press(ByVal form As Form, ByVal ParamArray keys() As Keys)
        Dim handler As String = If(TypeOf form Is FormEntry, "DataEntry_KeyDown", form.GetType.Name & "_KeyDown")
        If TypeOf form Is TenFootMailReader.Main Then handler = "Mail_KeyDown"
        For Each key As Keys In keys
            CallMember(form, handler, form, New KeyEventArgs(key))
        Next
    End Sub

    ' Types the text into the entry form and presses OK
    Private Shared Sub Answer(ByVal form As FormEntry, ByVal text As String)
        form.txtDataEntry.Text = text
        Press(form, Keys.Enter)
    End Sub

    ' Answers the entry form, which must ask for the named element
    Private Shared Function Entry(ByVal name As String, ByVal act As Action(Of FormEntry)) As Action(Of FormEntry)
        Return Sub(f)
                   Assert.Equal(name, f.FormElementName)
                   act(f)
               End Sub
    End Function

    ' The numbers of the mails left on the server
    Private Shared Function MailsOnServer() As String()
        Return Directory.GetFiles(Mailbox, "*", SearchOption.AllDirectories).Select(Function(f) Path.GetFileName(f)).
            Where(Function(f) f.StartsWith("1700")).Select(Function(f) f.Substring(0, 10)).OrderBy(Function(f) f).ToArray
    End Function

    <Fact>
    Public Sub TheAccountsListShowsEachAccountOrThatThereIsNone()
        Dim form As TenFootMailReader.Main = OpenMain()
        Try
            Assert.Equal({"No accounts defined yet"}, Items(form.listEmailAccounts))
            Assert.False(form.btnGreen.Visible)
            Assert.False(form.btnBlue.Visible)
        Finally
            form.Close()
        End Try
        WriteAccounts("Home", "Work")
        form = OpenMain()
        Try
            Assert.Equal({"Home", "Work"}, Items(form.listEmailAccounts))
            Assert.True(form.btnGreen.Visible)
            Assert.True(form.btnBlue.Visible)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AnAccountIsAddedStepByStepAndItsProtectionPasswordAskedForBeforeItsMail()
        ResetServer()
        Dim form As TenFootMailReader.Main = OpenMain()
        Dim typed As String = "", backAt As String = "", portRefused As String = "", statistics As String = ""
        Try
            WithDialog(Sub() form.btnYellow.PerformClick(), Entry("title", Sub(f) f.btnRed.PerformClick()))
            Assert.Equal("Account update cancelled", form.labStatus.Text)
            Assert.Equal({"No accounts defined yet"}, Items(form.listEmailAccounts))

            ' Multi-tap: PageUp to the capitals, T; back to the small letters, e (3 twice), s (7 four times), t
            WithDialog(Sub() form.btnYellow.PerformClick(),
                Entry("title", Sub(f)
                                   Press(f, Keys.PageUp, Keys.D8, Keys.PageDown, Keys.D3, Keys.D3, Keys.D7, Keys.D7, Keys.D7, Keys.D7, Keys.D8)
                                   typed = f.txtDataEntry.Text
                                   Press(f, Keys.Enter)
                               End Sub),
                Entry("address", Sub(f) CallMember(f, "MceRemote_ButtonPressed", "Back")),
                Entry("title", Sub(f)
                                   backAt = f.txtDataEntry.Text
                                   Press(f, Keys.Enter)
                               End Sub),
                Entry("address", Sub(f) Answer(f, "127.0.0.1")),
                Entry("id", Sub(f) Answer(f, "tester")),
                Entry("password", Sub(f) Answer(f, "tenfoot")),
                Entry("useSSL", Sub(f) Press(f, Keys.D2, Keys.Enter)),
                Entry("port", Sub(f) Answer(f, "pop")),
                Entry("port", Sub(f)
                                  portRefused = f.ErrorMessage
                                  Answer(f, "11110")
                              End Sub),
                Entry("protectionPassword", Sub(f) Answer(f, "1234")))
            Assert.Equal("Test", typed)
            Assert.Equal("Test", backAt)
            Assert.Equal("Invalid port number", portRefused)
            Assert.Equal({"Test"}, Items(form.listEmailAccounts))
            Assert.Equal("Account added", form.labStatus.Text)

            ' The program started again asks for the protection password
            form.Close()
            form = OpenMain()
            WithDialog(Sub() form.btnGreen.PerformClick(), Entry("authenticate", Sub(f) Answer(f, "4321")))
            Assert.Equal("Invalid password", form.labStatus.Text)
            WithDialog(Of ShowStatistics)(Sub() WithDialog(Sub() form.btnGreen.PerformClick(), Entry("authenticate", Sub(f) Answer(f, "1234"))),
                                          Sub(f)
                                              statistics = f.labStatistics.Text
                                              f.btnRed.PerformClick()
                                          End Sub)
            Assert.Contains("Number of Emails: 3", statistics)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AnAccountIsChangedKeepingItsPasswordThenDeleted()
        WriteAccounts("Test")
        Dim form As TenFootMailReader.Main = OpenMain()
        Dim kept As String = ""
        Try
            WithDialog(Sub() form.btnBlue.PerformClick(),
                Entry("changeAccount", Sub(f) Press(f, Keys.Enter)),
                Entry("title", Sub(f) Answer(f, "Renamed")),
                Entry("address", Sub(f) Press(f, Keys.Enter)),
                Entry("id", Sub(f) Press(f, Keys.Enter)),
                Entry("password", Sub(f) Press(f, Keys.BrowserBack)),   ' Back a step and forward again: the password is still kept
                Entry("id", Sub(f) Press(f, Keys.Enter)),
                Entry("password", Sub(f)
                                      kept = f.txtDataEntry.Text
                                      Press(f, Keys.Enter)
                                  End Sub),
                Entry("useSSL", Sub(f) Press(f, Keys.Enter)),
                Entry("port", Sub(f) Press(f, Keys.Enter)),
                Entry("protectionPassword", Sub(f) Press(f, Keys.Enter)))
            Assert.Equal("Keep existing password", kept)
            Assert.Equal({"Renamed"}, Items(form.listEmailAccounts))
            Assert.Equal("Account updated", form.labStatus.Text)
            Dim saved As New XmlDocument
            saved.Load(Path.Combine(ProgramFolder, PersonalFile))
            Dim password As String = ""
            Assert.True(Module1.Decrypt(saved.SelectSingleNode("//account/password").InnerText, password, "jW0vQsPKK7na*l"))
            Assert.Equal("tenfoot", password)

            WithDialog(Sub() form.btnBlue.PerformClick(), Entry("changeAccount", Sub(f) Press(f, Keys.D2, Keys.Enter)))
            Assert.Equal("Account deleted", form.labStatus.Text)
            Assert.Equal({"No accounts defined yet"}, Items(form.listEmailAccounts))
        Finally
            form.Close()
        End Try
    End Sub

    ' A Y / N answer whose key holds both letters (a regional keypad): pressed again, the key steps to its next letter
    <Fact>
    Public Sub AOneLetterAnswerStepsThroughTheLettersOfItsKey()
        WriteAccounts("Test")
        WriteSettings(RegionalFile, "<TenFootMailReader><keysYesNo><key1Reg1>YN</key1Reg1></keysYesNo></TenFootMailReader>")
        Dim form As TenFootMailReader.Main = OpenMain()
        Dim answered As String = ""
        Try
            WithDialog(Sub() form.btnBlue.PerformClick(), Entry("changeAccount", Sub(f)
                                                                                    Press(f, Keys.D1, Keys.D1)
                                                                                    answered = f.txtDataEntry.Text
                                                                                    f.btnRed.PerformClick()
                                                                                End Sub))
            Assert.Equal("N", answered)
        Finally
            form.Close()
        End Try
    End Sub

    ' A subject with an encoded word that is not well formed is listed as it stands
    <Fact>
    Public Sub AMalformedEncodedWordIsLeftAsItStands()
        Using titles As New ShowTitles
            Assert.Equal("=?UTF-8?Q?50=_off?=", titles.RemoveDecoding("=?UTF-8?Q?50=_off?="))
        End Using
    End Sub

    <Fact>
    Public Sub ReadingMailShowsTheStatisticsTheSubjectsAndEachMessage()
        ResetServer()
        WriteAccounts("Test server")
        Dim form As TenFootMailReader.Main = OpenMain()
        Dim statistics As String = "", subjects() As String = Nothing, second As String = "", third As String = ""
        Try
            WithDialog(Of ShowStatistics)(Sub() form.btnGreen.PerformClick(), Sub(s)
                statistics = s.labStatistics.Text
                WithDialog(Of ShowTitles)(Sub() Press(s, Keys.Enter), Sub(t)
                    subjects = Items(t.listEmailTitles)
                    t.listEmailTitles.SelectedIndex = 1
                    WithDialog(Of ShowText)(Sub() Press(t, Keys.Enter), Sub(f)
                        second = f.txtText.Text
                        Press(f, Keys.Enter)
                    End Sub)
                    t.listEmailTitles.SelectedIndex = 2
                    WithDialog(Of ShowText)(Sub() Press(t, Keys.Enter), Sub(f)
                        third = f.txtText.Text
                        Press(f, Keys.Enter)
                    End Sub)
                    t.btnRed.PerformClick()
                End Sub)
            End Sub)
            Assert.Equal("Test server" & vbCrLf & vbCrLf & "Number of Emails: 3" & vbCrLf & "Total size: 1,162", statistics)
            Assert.Equal({"Welcome to the test server", "Grüße aus Köln", "Report with an attachment"}, subjects)
            Dim sent As Date = New DateTimeOffset(2023, 11, 15, 9, 30, 0, TimeSpan.FromHours(1)).LocalDateTime
            Assert.StartsWith("From: ""Sender aus Zürich"" <greetings@example.com>" & vbCrLf &
                              "Sent: " & sent.ToLongDateString & " " & sent.ToLongTimeString & vbCrLf &
                              "To: tester@example.com" & vbCrLf & vbCrLf &
                              "Subject: Grüße aus Köln" & vbCrLf & vbCrLf &
                              "Schöne Grüße, das kostet 10 €.", second)
            Assert.Contains("Number of attachments: 1" & vbCrLf, third)
            Assert.Contains(vbCrLf & "Voilà le rapport de l'été.", third)
            Assert.Equal({"1700000001", "1700000002", "1700000003"}, MailsOnServer)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub MarkedMessagesAreDeletedOnTheServerWhenLeaving()
        ResetServer()
        WriteAccounts("Test server")
        Dim form As TenFootMailReader.Main = OpenMain()
        Dim marked() As String = Nothing, yellow As String = ""
        Try
            WithDialog(Of ShowStatistics)(Sub() form.btnGreen.PerformClick(), Sub(s)
                WithDialog(Of ShowTitles)(Sub() s.btnGreen.PerformClick(), Sub(f)
                    f.listEmailTitles.SelectedIndex = 2
                    Press(f, Keys.Left, Keys.Right)
                    f.listEmailTitles.SelectedIndex = 1
                    Press(f, Keys.Left)
                    yellow = f.btnYellow.Text
                    marked = Items(f.listEmailTitles)
                    Press(f, Keys.Escape)
                End Sub)
            End Sub)
            Assert.Equal({"Welcome to the test server", "<Delete>Grüße aus Köln", "Report with an attachment"}, marked)
            Assert.Equal("Unmark highlighted for deletion", yellow)
            Assert.True(PumpUntil(Function() MailsOnServer.Length = 2))
            Assert.Equal({"1700000001", "1700000003"}, MailsOnServer)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheTextViewsWrapAndZoomAreRememberedForTheNextMessage()
        ResetServer()
        WriteAccounts("Test server")
        Dim form As TenFootMailReader.Main = OpenMain()
        Dim size As Single, offered As String = "", offeredAfterToggle As String = ""
        Dim nextSize As Single, nextWraps As Boolean = True, nextOffered As String = ""
        Try
            WithDialog(Of ShowStatistics)(Sub() form.btnGreen.PerformClick(), Sub(s)
                WithDialog(Of ShowTitles)(Sub() s.btnGreen.PerformClick(), Sub(t)
                    WithDialog(Of ShowText)(Sub() Press(t, Keys.Enter), Sub(f)
                        size = f.txtText.Font.SizeInPoints
                        offered = f.btnGreen.Text
                        Press(f, Keys.Add, Keys.F3 Or Keys.Shift)
                        offeredAfterToggle = f.btnGreen.Text
                        Press(f, Keys.Escape)
                    End Sub)
                    t.listEmailTitles.SelectedIndex = 1
                    WithDialog(Of ShowText)(Sub() Press(t, Keys.Enter), Sub(f)
                        nextSize = f.txtText.Font.SizeInPoints
                        nextWraps = f.txtText.WordWrap
                        nextOffered = f.btnGreen.Text
                        Press(f, Keys.Enter)
                    End Sub)
                    t.btnRed.PerformClick()
                End Sub)
            End Sub)
            Assert.Equal("Do not wrap text", offered)
            Assert.Equal("Wrap text", offeredAfterToggle)
            Assert.Equal(size + 2, nextSize)
            Assert.False(nextWraps)
            Assert.Equal("Wrap text", nextOffered)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub HelpShowsTheScreensPageAndAnyKeyClosesIt()
        Dim form As TenFootMailReader.Main = OpenMain()
        Dim shown As String = ""
        Try
            WithDialog(Of Help)(Sub() Press(form, Keys.F1), Sub(f)
                                                                shown = f.txtHelp.Text
                                                                CallMember(f, "txtHelp_PreviewKeyDown", f.txtHelp, New PreviewKeyDownEventArgs(Keys.Escape))
                                                            End Sub)
            Assert.StartsWith("Ten Foot Mail Reader", shown)
            Assert.Contains("Yellow (Shift+F4): add an account", shown)
        Finally
            form.Close()
        End Try
    End Sub

    ' The second step (OK or Enter) ends the process, so only the first is tried here
    <Fact>
    Public Sub ExitAsksForConfirmationAndAnyOtherKeyCancelsIt()
        Dim form As TenFootMailReader.Main = OpenMain()
        Try
            Press(form, Keys.F2 Or Keys.Shift)
            Assert.True(form.labStatus.Visible)
            Assert.Equal("Press OK or Enter to confirm shut down", form.labStatus.Text)
            Assert.True(CBool(GetMember(form, "closingMailReader")))
            Press(form, Keys.Down)
            Assert.False(form.labStatus.Visible)
            Assert.False(CBool(GetMember(form, "closingMailReader")))
        Finally
            form.Close()
        End Try
    End Sub

End Class
