' A Windows form checks whether a TCP connection to a given address and port can be opened. Start
' validates the inputs; a blank or non-positive interval runs one blocking test, while a positive
' one opens a log and starts a timer whose ticks each test and log. Stop only sets a flag, which
' the next tick reads before FinishUp closes the log and restores the buttons.
Imports System.Net.Sockets
Imports System.IO
Imports System.Text

Public Class Main
    Private addressToTest As String
    Private portToTest As Integer
    ''' <summary>
    ''' Set by Stop and read by each tick; FinishUp clears it so a later run starts fresh.
    ''' </summary>
    Private stopSequence As Boolean = False
    Private fs As FileStream
    Private sw As StreamWriter

    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        ' Check the port
        If Not IsNumeric(Me.txtPort.Text) Then
            MessageBox.Show("Port number must be numeric", "Port error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.txtPort.Focus()
            Exit Sub
        End If
        ' CInt rounds, so "0.4" becomes 0 and is rejected here.
        If CInt(Me.txtPort.Text) <= 0 Then
            MessageBox.Show("Port number must be greater than zero", "Port error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.txtPort.Focus()
            Exit Sub
        End If
        If Me.txtInterval.Text <> "" AndAlso Not IsNumeric(Me.txtInterval.Text) Then
            MessageBox.Show("Interval must be numeric", "Interval error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.txtInterval.Focus()
            Exit Sub
        End If

        Me.addressToTest = Me.txtAddress.Text
        Me.portToTest = CInt(Me.txtPort.Text)

        ' An interval of "" or "0" gives a single test; "5" gives repeated tests.
        If Me.txtInterval.Text = "" OrElse (IsNumeric(txtInterval.Text) AndAlso CInt(Me.txtInterval.Text) <= 0) Then
            Me.btnStart.Enabled = False
            Me.UseWaitCursor = True
            Me.labResult.Text = "Attempting connection..."
            ' Lets the label repaint before the blocking Connect call freezes the form.
            Application.DoEvents()
            Me.labResult.Text = TestPort()
            Me.UseWaitCursor = False
            Me.btnStart.Enabled = True
        Else
            Me.btnStop.Focus()
            Me.btnStart.Enabled = False
            Me.btnStop.Enabled = True

            Dim logFile As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "PortTest.log")
            ' Append creates the file if missing and writes at its end, so runs accumulate in the
            ' user's Personal folder.
            Me.fs = New FileStream(logFile, FileMode.Append)
            Me.sw = New StreamWriter(Me.fs, Encoding.ASCII)
            Me.sw.WriteLine("=================================================================================")
            Me.sw.WriteLine("Address: " & Me.txtAddress.Text & "    Port: " & Me.txtPort.Text)
            Me.sw.Flush()

            ' Seconds to milliseconds, e.g. 5 becomes 5000.
            Me.intervalTimer.Interval = CInt(Me.txtInterval.Text) * 1000
            Me.intervalTimer.Start()
        End If
    End Sub

    Private Function TestPort() As String
        ' IPv4 only; a refused or unreachable connection surfaces as the caught exception's
        ' message.
        Dim sock As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        Try
            sock.Connect(Me.addressToTest, Me.portToTest)
        Catch ex As Exception
            sock.Close()
            Return "Failed: " & ex.Message
        End Try
        sock.Disconnect(False)
        sock.Close()
        Return "Succeeded"
    End Function

    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        Me.stopSequence = True
    End Sub

    Private Sub intervalTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles intervalTimer.Tick
        ' Disabling the timer keeps ticks from overlapping a slow test, and the next interval
        ' counts from the end of this one.
        Me.intervalTimer.Enabled = False
        If Me.stopSequence Then
            Me.FinishUp()
            Exit Sub
        End If

        Me.labResult.Text = "Attempting connection..."
        Application.DoEvents()
        Dim startTime As DateTime = Now
        Me.labResult.Text = Me.TestPort()
        Dim elapsed As TimeSpan = Now.Subtract(startTime)
        ' Elapsed time is written in seconds, e.g. 1234 ms becomes "1.2340".
        Me.sw.WriteLine(Now.ToString("d MMMM yyyy HH:mm:ss") & ", " & (elapsed.TotalMilliseconds / 1000.0).ToString("#0.0000") & ", " & Me.labResult.Text)
        Me.sw.Flush()

        ' Stop may have been clicked while DoEvents ran during the test.
        If Me.stopSequence Then
            Me.FinishUp()
        Else
            Me.intervalTimer.Enabled = True
        End If
    End Sub

    Private Sub FinishUp()
        Me.intervalTimer.Enabled = False
        ' Errors are swallowed so the buttons and label are always reset.
        Try
            Me.sw.Close()
            Me.sw.Dispose()
            Me.fs.Close()
            Me.fs.Dispose()
        Catch ex As Exception
        End Try
        Me.btnStart.Focus()
        Me.btnStop.Enabled = False
        Me.btnStart.Enabled = True
        Me.labResult.Text = "Stopped"
        Me.stopSequence = False
    End Sub

End Class
