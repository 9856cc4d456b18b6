Namespace My

    Partial Friend Class MyApplication

        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = True
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        ' Under Mono the GDI text rendering that the VB start picks by default draws nothing in the status
        ' label, its auto size being measured too short for the text; GDI+ rendering draws it.
        Protected Shared Shadows ReadOnly Property UseCompatibleTextRendering() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = My.Forms.Main
        End Sub
    End Class

End Namespace
