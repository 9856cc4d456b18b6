' Stand-in for the VB runtime's Shell, which under Mono runs a program given by a relative path only when
' it is found on PATH. Windows looks for a program named without a folder first in the folder of the
' program that asks, and takes any other relative path from the current folder; this does the same, then
' hands the full path to the runtime's Shell (other names go to it as given). Being a module in the global
' namespace, it binds ahead of Microsoft.VisualBasic.Interaction.Shell in the programs that reference this
' assembly.
Imports System.IO

Public Module ShellStandIn

    Public Function Shell(ByVal PathName As String, Optional ByVal Style As AppWinStyle = AppWinStyle.MinimizedFocus, Optional ByVal Wait As Boolean = False, Optional ByVal Timeout As Integer = -1) As Integer
        ' The program is the quoted text at the start, or else the text up to the first space
        Dim command As String = PathName.Trim
        Dim programEnd As Integer = command.IndexOf(" "c)
        If command.StartsWith("""") AndAlso command.IndexOf(""""c, 1) > 0 Then programEnd = command.IndexOf(""""c, 1) + 1
        If programEnd < 0 Then programEnd = command.Length
        Dim program As String = command.Substring(0, programEnd).Trim(""""c)
        Dim found As String = program
        If Path.IsPathRooted(program) Then
            ' Already a full path
        ElseIf Path.GetFileName(program) <> program Then
            found = Path.GetFullPath(program)
        ElseIf File.Exists(Path.Combine(Application.StartupPath, program)) Then
            found = Path.Combine(Application.StartupPath, program)
        End If
        If found <> program Then command = """" & found & """" & command.Substring(programEnd)
        Return Interaction.Shell(command, Style, Wait, Timeout)
    End Function

End Module
