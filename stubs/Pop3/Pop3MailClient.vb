' Stand-in for the POP3 client library's Pop3MailClient (see README.md, "Stand-ins"): the members the mail
' reader (007) calls, with the POP3 protocol handed to MailKit. Messages are numbered from 1, as in POP3.
Option Strict On
Option Explicit On

Imports MailKit.Net.Pop3
Imports MailKit.Security

Namespace Pop3

    Public Class Pop3MailClient

        Protected Client As New Pop3Client
        Private mPopServer As String
        Private mPort As Integer
        Private mUseSSL As Boolean
        Private mUsername As String
        Private mPassword As String

        Public Sub New(ByVal PopServer As String, ByVal Port As Integer, ByVal useSSL As Boolean, ByVal Username As String, ByVal Password As String)
            mPopServer = PopServer
            mPort = Port
            mUseSSL = useSSL
            mUsername = Username
            mPassword = Password
        End Sub

        ' Milliseconds to wait for the server
        Public Property ReadTimeout() As Integer
            Get
                Return Client.Timeout
            End Get
            Set(ByVal value As Integer)
                Client.Timeout = value
            End Set
        End Property

        ' When set, a command given after the connection was lost connects again first
        Public Property IsAutoReconnect As Boolean

        ' Connects and logs in; throws when either fails
        Public Sub Connect()
            If Client.IsConnected Then Client.Disconnect(False)
            Client.Connect(mPopServer, mPort, If(mUseSSL, SecureSocketOptions.SslOnConnect, SecureSocketOptions.None))
            Client.Authenticate(mUsername, mPassword)
        End Sub

        ' Ends the session (QUIT), which carries out the deletions
        Public Sub Disconnect()
            If Client.IsConnected Then Client.Disconnect(True)
        End Sub

        Protected Sub EnsureConnected()
            If IsAutoReconnect AndAlso Not (Client.IsConnected AndAlso Client.IsAuthenticated) Then Connect()
        End Sub

        ' STAT: the number of messages and their total size in bytes
        Public Function GetMailboxStats(ByRef NumberOfMails As Integer, ByRef MailboxSize As Integer) As Boolean
            EnsureConnected()
            NumberOfMails = Client.GetMessageCount()
            MailboxSize = Client.GetMessageSizes().Sum()
            Return True
        End Function

        ' LIST n: the size of one message in bytes
        Public Function GetEmailSize(ByVal msg_number As Integer) As Integer
            EnsureConnected()
            Return Client.GetMessageSize(msg_number - 1)
        End Function

        ' DELE n: marks a message for deletion when the session ends
        Public Function DeleteEmail(ByVal msg_number As Integer) As Boolean
            EnsureConnected()
            Client.DeleteMessage(msg_number - 1)
            Return True
        End Function

    End Class

End Namespace
