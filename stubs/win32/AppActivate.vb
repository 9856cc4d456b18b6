' Stand-in for the VB runtime's AppActivate, which under Mono finds no window ("Process 'x' was not found").
' Being a module in the global namespace, it binds ahead of Microsoft.VisualBasic.Interaction.AppActivate
' in the programs that reference this assembly. It brings the shown window with that title (or, failing
' that, the first whose title begins with it) to the front through the user32 stand-in on the X11
' desktop, and throws ArgumentException when there is none, as the original does.
Public Module AppActivateStandIn

    Private Declare Function StandInAppActivate Lib "user32" (ByVal Title As String) As Boolean

    Public Sub AppActivate(ByVal Title As String)
        If Not StandInAppActivate(Title) Then Throw New ArgumentException("Process '" & Title & "' was not found.")
    End Sub

End Module
