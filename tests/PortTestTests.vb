Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Xunit

' PortTest (003), through its own Main form: the text boxes filled, the buttons clicked, the timer left to tick.
Public Class PortTestTests

    Private Function OpenPortTest() As PortTest.Main
        Dim form As New PortTest.Main
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    <Fact>
    Public Sub ConnectingToAListeningPortSucceeds()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim form As PortTest.Main = OpenPortTest()
        Try
            form.txtAddress.Text = "127.0.0.1"
            form.txtPort.Text = CType(listener.LocalEndpoint, IPEndPoint).Port.ToString
            form.txtInterval.Text = ""
            form.btnStart.PerformClick()
            Assert.Equal("Succeeded", form.labResult.Text)
        Finally
            form.Close()
            listener.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub AClosedPortFails()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Dim form As PortTest.Main = OpenPortTest()
        Try
            form.txtAddress.Text = "127.0.0.1"
            form.txtPort.Text = port.ToString
            form.btnStart.PerformClick()
            Assert.StartsWith("Failed: ", form.labResult.Text)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ABadPortNumberOrIntervalIsRefusedWithItsMessage()
        Dim form As PortTest.Main = OpenPortTest()
        Try
            form.txtPort.Text = "abc"
            Assert.Equal({"Port number must be numeric"}, AnswerDialogs(Sub() form.btnStart.PerformClick()))
            form.txtPort.Text = "0"
            Assert.Equal({"Port number must be greater than zero"}, AnswerDialogs(Sub() form.btnStart.PerformClick()))
            form.txtPort.Text = "80"
            form.txtInterval.Text = "abc"
            Assert.Equal({"Interval must be numeric"}, AnswerDialogs(Sub() form.btnStart.PerformClick()))
            Assert.True(form.btnStart.Enabled)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ARepeatedTestLogsEachResultUntilStopped()
        Dim logFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "PortTest.log")
        Dim before As Long = If(File.Exists(logFile), New FileInfo(logFile).Length, 0)
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim form As PortTest.Main = OpenPortTest()
        Try
            form.txtAddress.Text = "127.0.0.1"
            form.txtPort.Text = CType(listener.LocalEndpoint, IPEndPoint).Port.ToString
            form.txtInterval.Text = "1"
            form.btnStart.PerformClick()
            Assert.False(form.btnStart.Enabled)
            Assert.True(PumpUntil(Function() form.labResult.Text = "Succeeded", 5000))
            form.btnStop.PerformClick()
            Assert.True(PumpUntil(Function() form.labResult.Text = "Stopped", 5000))
            Assert.True(form.btnStart.Enabled)
        Finally
            form.Close()
            listener.Stop()
        End Try
        Dim logged As String
        Using reader As New FileStream(logFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            reader.Seek(before, SeekOrigin.Begin)
            logged = New StreamReader(reader).ReadToEnd
        End Using
        Assert.Contains("Address: 127.0.0.1    Port: ", logged)
        Assert.Matches(", \d+\.\d{4}, Succeeded", logged)
    End Sub

End Class
