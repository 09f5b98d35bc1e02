' Stand-in for MailBee.ImapMail.Imap (MailBee.NET IMAP component). Not the original library: only the members 009
' calls (connect and log in to check a mailbox's settings), done with MailKit's ImapClient. Needs a licence (Global.vb).

Imports System.Net
Imports MailKit.Net.Imap
Imports MailBee.Security

Namespace MailBee.ImapMail

    Public Class Imap
        Implements IDisposable

        Private ReadOnly _client As New ImapClient()
        Private _timeout As Integer = 100000
        Private _sslMode As SslStartupMode = SslStartupMode.Manual
        Private _sslProtocol As SecurityProtocol = SecurityProtocol.Auto

        Public Sub New()
            MailBee.Global.CheckLicense("IMAP")
        End Sub

        ''' <summary>How long to wait for the server, in milliseconds.</summary>
        Public Property Timeout() As Integer
            Get
                Return _timeout
            End Get
            Set(ByVal value As Integer)
                _timeout = value
            End Set
        End Property

        Public Property SslMode() As SslStartupMode
            Get
                Return _sslMode
            End Get
            Set(ByVal value As SslStartupMode)
                _sslMode = value
            End Set
        End Property

        Public Property SslProtocol() As SecurityProtocol
            Get
                Return _sslProtocol
            End Get
            Set(ByVal value As SecurityProtocol)
                _sslProtocol = value
            End Set
        End Property

        Public Sub Connect(ByVal serverName As String, ByVal port As Integer)
            Try
                _client.Timeout = _timeout
                Connection.ApplySsl(_client, _sslProtocol)
                _client.Connect(serverName, port, Connection.SocketOptions(_sslMode))
            Catch ex As Exception
                Throw Connection.Wrap(ex, "Cannot connect to IMAP server " & serverName & ":" & port)
            End Try
        End Sub

        ''' <summary>Logs in; Regular (or None) is the plain LOGIN command.</summary>
        Public Sub Login(ByVal accountName As String, ByVal password As String, ByVal authMethods As AuthenticationMethods)
            Try
                Connection.LimitMechanisms(_client, authMethods)
                _client.Authenticate(New NetworkCredential(accountName, password))
            Catch ex As Exception
                Throw Connection.Wrap(ex, "IMAP login failed")
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _client.Dispose()
        End Sub

    End Class

End Namespace
