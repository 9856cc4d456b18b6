' Stand-in for the VB runtime's Command, which under Mono hands back an argument holding a space inside
' quotes. Windows hands the path of the association's "TFBT.exe %1" over bare: this returns the
' program's arguments joined by single spaces, unquoted. Being a module in the global namespace, it
' binds ahead of Microsoft.VisualBasic.Interaction.Command in the programs that reference this assembly.
Public Module CommandStandIn

    Public Function Command() As String
        Return String.Join(" ", Environment.GetCommandLineArgs.Skip(1))
    End Function

End Module
