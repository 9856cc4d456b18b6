' Stand-in for the POP3 client library's Pop3MimeClient (see README.md, "Stand-ins"): a Pop3MailClient that
' fetches a message (RETR, through MailKit) and gives it as an RxMailMessage.
Option Strict On
Option Explicit On

Namespace Pop3

    Public Class Pop3MimeClient
        Inherits Pop3MailClient

        Public Sub New(ByVal PopServer As String, ByVal Port As Integer, ByVal useSSL As Boolean, ByVal Username As String, ByVal Password As String)
            MyBase.New(PopServer, Port, useSSL, Username, Password)
        End Sub

        ' RETR n: the message numbered MessageNo; Message is left as it was when the fetch throws
        Public Function GetEmail(ByVal MessageNo As Integer, ByRef Message As RxMailMessage) As Boolean
            EnsureConnected()
            Message = New RxMailMessage(Client.GetMessage(MessageNo - 1))
            Return True
        End Function

    End Class

End Namespace
