' Shared helpers that look up user-facing text under "regionalisation/" settings keys, falling
' back to built-in text, and append timestamped lines to an optional log file. Every routine reads
' tfbSettings, so it must be assigned before any of them is called.
Imports System.Configuration
Imports System.Windows.Forms
Imports System.Security.Permissions
Imports System.Security.Cryptography
Imports System.IO
Imports System.Reflection
Imports System.Net.Sockets
Imports Microsoft.Win32
Imports TenFootClasses

Module Module1

    Public tfbSettings As ProgramSettings
    Public versionNumber As String = "3.0"
    Public minorVersionNumber As String = ""

  Public Sub RegionaliseButton(ByRef myButton As Button, ByVal setting As String)
    Dim regionalisedText As String = tfbSettings.GetStringSetting("regionalisation/" + setting, "")
    ' A blank or whitespace-only entry leaves the button's existing text untouched.
    If regionalisedText.Trim <> "" Then
      myButton.Text = regionalisedText
    End If
  End Sub

  Public Function RegionaliseText(ByVal setting As String, ByVal DefaultValue As String) As String
    Dim regionalisedText As String = tfbSettings.GetStringSetting("regionalisation/" + setting, "")
    If regionalisedText.Trim = "" Then
      Return DefaultValue
    Else
      Return regionalisedText
    End If
  End Function

  Public Sub LogAction(ByVal LogText As String)
    Dim dtmNow As DateTime = Now()
    ' Logging is off when no log file name is configured; the file is in the user's Documents
    ' folder and opened in append mode, so it is created on first use.
    If tfbSettings.GetStringSetting("launcherLogFileName", "") <> "" Then
      Try
        Dim myStream As New IO.FileStream(System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\" & tfbSettings.GetStringSetting("launcherLogFileName"), IO.FileMode.Append)
        Dim messageWriter As IO.StreamWriter = New IO.StreamWriter(myStream, System.Text.Encoding.ASCII)
        ' The timestamp goes to the minute and spells out the month.
        messageWriter.WriteLine("{0}: {1}", dtmNow.ToString("d MMMM yyyy HH:mm"), LogText)
        messageWriter.Close()
      Catch ex As Exception
        MessageBox.Show("Cannot add entries to the log.  Problem is: " + ex.Message, "Log problem", MessageBoxButtons.OK, MessageBoxIcon.Error)
      End Try
    End If
  End Sub

End Module
