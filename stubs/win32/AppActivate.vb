' Stand-in for the VB runtime's AppActivate, which under Mono finds no window ("Process 'x' was not found").
' Being a module in the global namespace, it binds ahead of Microsoft.VisualBasic.Interaction.AppActivate
' in the programs that reference this assembly.
Public Module AppActivateStandIn

    Public Sub AppActivate(ByVal Title As String)
        Throw New ArgumentException("Process '" & Title & "' was not found.")
    End Sub

End Module
