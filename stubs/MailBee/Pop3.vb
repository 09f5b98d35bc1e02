' Stand-in for MailBee.Pop3Mail.Pop3 (MailBee.NET POP3 component). Not the original library: only the members 009
' calls (connect and log in to check a mailbox's settings), done with MailKit's Pop3Client. Needs a licence (Global.vb).

Imports System.Net
Imports MailKit.Net.Pop3
Imports MailBee.Security

Namespace MailBee.Pop3Mail

    Public Class Pop3
        Implements IDisposable

        Private ReadOnly _client As New Pop3Client()
        Private _timeout As Integer = 100000
        Private _sslMode As SslStartupMode = SslStartupMode.Manual
        Private _sslProtocol As SecurityProtocol = SecurityProtocol.Auto

        Public Sub New()
            MailBee.Global.CheckLicense("POP3")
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
                Throw Connection.Wrap(ex, "Cannot connect to POP3 server " & serverName & ":" & port)
            End Try
        End Sub

        Public Sub Login(ByVal accountName As String, ByVal password As String, ByVal authMethods As AuthenticationMethods)
            Try
                Connection.LimitMechanisms(_client, authMethods)
                If authMethods <> AuthenticationMethods.Auto AndAlso (authMethods And AuthenticationMethods.Apop) = 0 Then
                    _client.Capabilities = _client.Capabilities And Not Pop3Capabilities.Apop
                End If
                _client.Authenticate(New NetworkCredential(accountName, password))
            Catch ex As Exception
                Throw Connection.Wrap(ex, "POP3 login failed")
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _client.Dispose()
        End Sub

    End Class

End Namespace
