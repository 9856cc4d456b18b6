Imports System.IO
Imports System.Reflection

' Helpers shared by the tests: the folder the programs run from, a message pump for the forms'
' timers, the forms' private members, and the modal dialogs the forms open.
Public Module TestSupport

    ' The programs read their settings beside the running program: here, beside the test runner.
    Public Function ProgramFolder() As String
        Return Application.StartupPath
    End Function

    ' Writes a settings file into the program folder
    Public Sub WriteSettings(ByVal fileName As String, ByVal xml As String)
        File.WriteAllText(Path.Combine(ProgramFolder, fileName), xml)
    End Sub

    ' Deletes settings files written by a test
    Public Sub DeleteSettings(ByVal ParamArray fileNames() As String)
        For Each fileName As String In fileNames
            File.Delete(Path.Combine(ProgramFolder, fileName))
        Next
    End Sub

    ' Runs the message loop until the condition holds or the time runs out; returns the condition
    Public Function PumpUntil(ByVal condition As Func(Of Boolean), Optional ByVal milliseconds As Integer = 5000) As Boolean
        Dim until As Date = Now.AddMilliseconds(milliseconds)
        Do
            Application.DoEvents()
            If condition() Then Return True
            Threading.Thread.Sleep(10)
        Loop While Now < until
        Return condition()
    End Function

    ' Runs the message loop for a while
    Public Sub Pump(ByVal milliseconds As Integer)
        PumpUntil(Function() False, milliseconds)
    End Sub

    ' A private field or property of an object
    Public Function GetMember(ByVal target As Object, ByVal name As String) As Object
        Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic
        Dim field As FieldInfo = target.GetType.GetField(name, flags)
        If field IsNot Nothing Then Return field.GetValue(target)
        Return target.GetType.GetProperty(name, flags).GetValue(target, Nothing)
    End Function

    ' Calls a private method of an object
    Public Function CallMember(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic
        Return target.GetType.GetMethod(name, flags).Invoke(target, args)
    End Function

    ' The window of that title on the display (the user32 stand-in), and whether it is shown
    <Runtime.InteropServices.DllImport("user32", EntryPoint:="FindWindowA")>
    Public Function FindWindow(ByVal className As String, ByVal title As String) As IntPtr
    End Function
    <Runtime.InteropServices.DllImport("user32")>
    Public Function IsWindowVisible(ByVal hWnd As IntPtr) As Boolean
    End Function

    ' Runs the action; each modal dialog that opens meanwhile is answered with the result
    ' and closed. Returns the text each dialog showed (a message box's message, or a form's title).
    Public Function AnswerDialogs(ByVal action As Action, Optional ByVal result As DialogResult = DialogResult.OK) As List(Of String)
        Dim seen As New List(Of String)
        Dim before As New List(Of Form)(Application.OpenForms.Cast(Of Form))
        WhileTicking(100, Sub()
                              For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
                                  If Not before.Contains(f) AndAlso f.Modal Then
                                      seen.Add(DialogText(f))
                                      f.DialogResult = result
                                  End If
                              Next
                          End Sub, action)
        Return seen
    End Function

    ' Runs the action; the dialogs of type T it opens are handed in turn to the onDialogs, which answer them as a
    ' user would. Each is activated first, as a window manager would do it (there is none in most tests).
    Public Sub WithDialog(Of T As Form)(ByVal action As Action, ByVal ParamArray onDialogs() As Action(Of T))
        Dim handled As New List(Of T)
        WhileTicking(100, Sub()
                              For Each dialog As T In Application.OpenForms.OfType(Of T).ToList
                                  If dialog.Visible AndAlso Not handled.Contains(dialog) AndAlso handled.Count < onDialogs.Length Then
                                      handled.Add(dialog)
                                      CallMember(dialog, "OnActivated", EventArgs.Empty)
                                      onDialogs(handled.Count - 1)(dialog)
                                  End If
                              Next
                          End Sub, action)
        Xunit.Assert.Equal(onDialogs.Length, handled.Count)
    End Sub

    ' Runs the action with onTick called every interval (milliseconds) by the message loop, which modal
    ' dialogs and a program's own loop keep running
    Public Sub WhileTicking(ByVal interval As Integer, ByVal onTick As Action, ByVal action As Action)
        Dim watcher As New Timer With {.Interval = interval}
        AddHandler watcher.Tick, Sub() onTick()
        watcher.Start()
        Try
            action()
        Finally
            watcher.Stop()
            watcher.Dispose()
        End Try
    End Sub

    Private Function DialogText(ByVal f As Form) As String
        ' Mono's message box keeps its message in a private field
        Dim message As FieldInfo = f.GetType.GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
        If message IsNot Nothing Then Return CStr(message.GetValue(f))
        Return f.Text
    End Function

End Module

' An X11 window manager on the test display while a test class runs: the programs' minimise,
' maximise, restore and activate are asked of it, as Windows' desktop does them itself, and it activates their windows.
Public Class WindowManager
    Implements IDisposable

    Private openbox As Process

    Public Sub New()
        Dim started As String = Path.Combine(Path.GetTempPath, "openbox-started-" & Guid.NewGuid.ToString)
        openbox = Process.Start(New ProcessStartInfo("sh", "-c ""exec openbox --sm-disable --startup 'touch " & started & "' >/dev/null 2>&1""") With {.UseShellExecute = False})
        ' Ends at once when another window manager already runs on the display
        Dim until As Date = Now.AddSeconds(10)
        Do Until File.Exists(started) OrElse openbox.HasExited OrElse Now > until
            Threading.Thread.Sleep(50)
        Loop
        File.Delete(started)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not openbox.HasExited Then openbox.Kill()
        openbox.WaitForExit()
    End Sub

End Class
