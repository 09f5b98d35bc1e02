' Stand-in for Quiksoft.EasyMail.POP3 (EasyMail .NET's POP3 component). Not the original library: only the members
' the suite calls, working through MailKit's Pop3Client. Message numbers are 1-based as in POP3 itself. Connect
' needs a licence (License.vb).

Imports System.Net
Imports MailKit
Imports MailKit.Net.Pop3
Imports MailKit.Security

Namespace Quiksoft.EasyMail.POP3

    Public Enum AuthMode
        ''' <summary>The best method the server offers (SASL, then APOP, then USER/PASS).</summary>
        Auto = 0
        ''' <summary>USER and PASS.</summary>
        Standard = 1
        APOP = 2
        CRAMMD5 = 3
    End Enum

    Public Class POP3
        Implements IDisposable

        Private _timeOut As Integer
        Private _client As Pop3Client

        ''' <summary>Seconds to wait for the server; 0 keeps the default.</summary>
        Public Property TimeOut() As Integer
            Get
                Return _timeOut
            End Get
            Set(ByVal value As Integer)
                _timeOut = value
            End Set
        End Property

        Public Sub Connect(ByVal server As String, ByVal port As Integer)
            Connect(server, port, Nothing)
        End Sub

        ''' <summary>Connects; sslInterface is the value of SSL.GetInterface(), or Nothing for a plain connection.</summary>
        Public Sub Connect(ByVal server As String, ByVal port As Integer, ByVal sslInterface As Object)
            License.Check()
            Disconnect()
            Dim client As New Pop3Client()
            Try
                If _timeOut > 0 Then client.Timeout = _timeOut * 1000
                client.SslProtocols = Quiksoft.EasyMail.SSL.SecureSettings.Protocols(sslInterface)
                client.Connect(server, port, Quiksoft.EasyMail.SSL.SecureSettings.SocketOptions(sslInterface))
            Catch
                client.Dispose()
                Throw
            End Try
            _client = client
        End Sub

        Public Sub Login(ByVal account As String, ByVal password As String, ByVal mode As AuthMode)
            Dim client As Pop3Client = Connected()
            Dim cred As New NetworkCredential(account, password)
            Select Case mode
                Case AuthMode.CRAMMD5
                    client.Authenticate(New SaslMechanismCramMd5(cred))
                Case AuthMode.APOP
                    If (client.Capabilities And Pop3Capabilities.Apop) = 0 Then Throw New AuthenticationException("The POP3 server does not offer APOP.")
                    client.AuthenticationMechanisms.Clear()
                    client.Authenticate(cred)
                Case AuthMode.Standard
                    client.AuthenticationMechanisms.Clear()
                    client.Capabilities = client.Capabilities And Not Pop3Capabilities.Apop
                    client.Authenticate(cred)
                Case Else
                    client.Authenticate(cred)
            End Select
        End Sub

        Public Function GetMessageCount() As Integer
            Return Connected().Count
        End Function

        ''' <summary>The server's unique ID (UIDL) of message number messageNumber.</summary>
        Public Function GetMessageID(ByVal messageNumber As Integer) As String
            Return Connected().GetMessageUid(Index(messageNumber))
        End Function

        ''' <summary>Writes the raw message number messageNumber to stream.</summary>
        Public Sub DownloadMessage(ByVal messageNumber As Integer, ByVal stream As Stream)
            If stream Is Nothing Then Throw New ArgumentNullException("stream")
            Using src As Stream = Connected().GetStream(Index(messageNumber))
                src.CopyTo(stream)
            End Using
        End Sub

        ''' <summary>Marks message number messageNumber deleted; the server removes it when the session ends with Disconnect.</summary>
        Public Sub DeleteMessage(ByVal messageNumber As Integer)
            Connected().DeleteMessage(Index(messageNumber))
        End Sub

        ''' <summary>Ends the session (QUIT), which removes the messages marked deleted.</summary>
        Public Sub Disconnect()
            If _client Is Nothing Then Return
            Try
                If _client.IsConnected Then _client.Disconnect(True)
            Finally
                _client.Dispose()
                _client = Nothing
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Disconnect()
        End Sub

        Private Function Connected() As Pop3Client
            If _client Is Nothing OrElse Not _client.IsConnected Then Throw New ServiceNotConnectedException("Not connected to a POP3 server.")
            Return _client
        End Function

        Private Function Index(ByVal messageNumber As Integer) As Integer
            If messageNumber < 1 OrElse messageNumber > _client.Count Then Throw New ArgumentOutOfRangeException("messageNumber", "There is no message number " & messageNumber.ToString & ".")
            Return messageNumber - 1
        End Function

    End Class

End Namespace
