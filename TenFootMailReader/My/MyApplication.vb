Namespace My
    
    Partial Class MyApplication
        ' Under Mono the GDI text rendering that the VB start picks by default draws nothing in the status
        ' label, its auto size being measured too short for the text; GDI+ rendering draws it.
        Protected Shared Shadows ReadOnly Property UseCompatibleTextRendering() As Boolean
            Get
                Return True
            End Get
        End Property
    End Class
End Namespace
