' Stand-in for the VB runtime's Shell, which under Mono runs a program only when given its full path.
' Windows looks for a program named without a folder first in the folder of the program that asks,
' and for any other relative path in the current folder; this does the same, then hands the full
' path to the runtime's Shell. Being a module in the global namespace, it binds ahead of
' Microsoft.VisualBasic.Interaction.Shell in the programs that reference this assembly.
Imports System.IO

Public Module ShellStandIn

    Public Function Shell(ByVal PathName As String, Optional ByVal Style As AppWinStyle = AppWinStyle.MinimizedFocus, Optional ByVal Wait As Boolean = False, Optional ByVal Timeout As Integer = -1) As Integer
        ' The program is the quoted text at the start, or else the text up to the first space
        Dim command As String = PathName.Trim
        Dim programEnd As Integer = command.IndexOf(" "c)
        If command.StartsWith("""") AndAlso command.IndexOf(""""c, 1) > 0 Then programEnd = command.IndexOf(""""c, 1) + 1
        If programEnd < 0 Then programEnd = command.Length
        Dim program As String = command.Substring(0, programEnd).Trim(""""c)
        If program <> "" AndAlso Not Path.IsPathRooted(program) Then
            Dim beside As String = Path.Combine(Application.StartupPath, program)
            If Path.GetFileName(program) = program AndAlso File.Exists(beside) Then
                program = beside
            Else
                program = Path.GetFullPath(program)
            End If
            command = """" & program & """" & command.Substring(programEnd)
        End If
        Return Interaction.Shell(command, Style, Wait, Timeout)
    End Function

End Module
