' A button whose arrow keys and Enter reach the KeyDown handlers (the form's too, with KeyPreview)
' instead of moving the focus. Enter that no handler suppresses still clicks the button.
' The browser's Menu and the BitTorrent client's Main both use it: this one file is linked into both.
Public Class MyButton
    Inherits Button

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyBase.New()
        container.Add(Me)
    End Sub

    Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
        Select Case keyData And Keys.KeyCode
            Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.Enter
                Return True
        End Select
        Return MyBase.IsInputKey(keyData)
    End Function

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        If e.KeyCode = Keys.Enter AndAlso Not e.SuppressKeyPress AndAlso Not e.Handled Then Me.PerformClick()
    End Sub

End Class
