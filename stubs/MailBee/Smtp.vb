' Stand-in for MailBee.SmtpMail.Smtp and SmtpServer (MailBee.NET SMTP component). Not the original library: only the
' members 009 calls (a test message through the outgoing server's settings). The message is built with MimeKit and
' sent with MailKit's SmtpClient. Needs a licence (Global.vb).

Imports System.Net
Imports MailKit.Net.Smtp
Imports MimeKit
Imports MailBee.Mime
Imports MailBee.Security

Namespace MailBee.SmtpMail

    Public Class SmtpServer
        Private _name As String = ""
        Private _accountName As String = ""
        Private _password As String = ""
        Private _port As Integer = 25
        Private _sslMode As SslStartupMode = SslStartupMode.Manual
        Private _sslProtocol As SecurityProtocol = SecurityProtocol.Auto
        Private _authMethods As AuthenticationMethods = AuthenticationMethods.Auto

        Public Sub New(ByVal name As String, ByVal accountName As String, ByVal password As String)
            _name = If(name, "")
            _accountName = If(accountName, "")
            _password = If(password, "")
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property AccountName() As String
            Get
                Return _accountName
            End Get
        End Property

        Public ReadOnly Property Password() As String
            Get
                Return _password
            End Get
        End Property

        Public Property Port() As Integer
            Get
                Return _port
            End Get
            Set(ByVal value As Integer)
                _port = value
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

        Public Property AuthMethods() As AuthenticationMethods
            Get
                Return _authMethods
            End Get
            Set(ByVal value As AuthenticationMethods)
                _authMethods = value
            End Set
        End Property
    End Class

    Public Class SmtpServerCollection
        Inherits CollectionBase

        Default Public ReadOnly Property Item(ByVal index As Integer) As SmtpServer
            Get
                Return CType(List(index), SmtpServer)
            End Get
        End Property

        Public Function Add(ByVal serverName As String, ByVal accountName As String, ByVal password As String) As SmtpServer
            Dim server As New SmtpServer(serverName, accountName, password)
            List.Add(server)
            Return server
        End Function
    End Class

    Public Class Smtp
        Implements IDisposable

        Private ReadOnly _client As New SmtpClient()
        Private ReadOnly _servers As New SmtpServerCollection()
        Private ReadOnly _from As New EmailAddress()
        Private ReadOnly _to As New EmailAddressCollection()
        Private ReadOnly _attachments As New List(Of String)
        Private _subject As String = ""
        Private _bodyHtmlText As String = ""

        Public Sub New()
            MailBee.Global.CheckLicense("SMTP")
        End Sub

        Public ReadOnly Property SmtpServers() As SmtpServerCollection
            Get
                Return _servers
            End Get
        End Property

        Public ReadOnly Property From() As EmailAddress
            Get
                Return _from
            End Get
        End Property

        Public ReadOnly Property [To]() As EmailAddressCollection
            Get
                Return _to
            End Get
        End Property

        Public Property Subject() As String
            Get
                Return _subject
            End Get
            Set(ByVal value As String)
                _subject = If(value, "")
            End Set
        End Property

        Public Property BodyHtmlText() As String
            Get
                Return _bodyHtmlText
            End Get
            Set(ByVal value As String)
                _bodyHtmlText = If(value, "")
            End Set
        End Property

        Public Sub AddAttachment(ByVal filename As String)
            If Not File.Exists(filename) Then Throw New MailBeeException("Attachment file not found: " & filename)
            _attachments.Add(filename)
        End Sub

        ''' <summary>Connects to the first server of SmtpServers.</summary>
        Public Sub Connect()
            If _servers.Count = 0 Then Throw New MailBeeException("No SMTP server has been specified.")
            Dim server As SmtpServer = _servers(0)
            Try
                Connection.ApplySsl(_client, server.SslProtocol)
                _client.Connect(server.Name, server.Port, Connection.SocketOptions(server.SslMode))
            Catch ex As Exception
                Throw Connection.Wrap(ex, "Cannot connect to SMTP server " & server.Name & ":" & server.Port)
            End Try
        End Sub

        ''' <summary>EHLO: MailKit greets the server when it connects, so this only asks for the connection.</summary>
        Public Sub Hello()
            If Not _client.IsConnected Then Throw New MailBeeException("Not connected to the SMTP server.")
        End Sub

        ''' <summary>Authenticates with the server's account; a server given no account name is not logged in to.</summary>
        Public Sub Login()
            If Not _client.IsConnected Then Throw New MailBeeException("Not connected to the SMTP server.")
            Dim server As SmtpServer = _servers(0)
            If server.AccountName = "" Then Exit Sub
            Try
                Connection.LimitMechanisms(_client, server.AuthMethods)
                _client.Authenticate(New NetworkCredential(server.AccountName, server.Password))
            Catch ex As Exception
                Throw Connection.Wrap(ex, "SMTP login failed")
            End Try
        End Sub

        ''' <summary>Sends the message (connecting and logging in first when not connected); True when sent.</summary>
        Public Function Send() As Boolean
            Dim blnOwnConnection As Boolean = Not _client.IsConnected
            If blnOwnConnection Then
                Connect()
                Login()
            End If
            Try
                _client.Send(BuildMessage())
            Catch ex As Exception
                Throw Connection.Wrap(ex, "Sending failed")
            Finally
                If blnOwnConnection AndAlso _client.IsConnected Then _client.Disconnect(True)
            End Try
            Return True
        End Function

        Private Function BuildMessage() As MimeMessage
            If _from.Email = "" Then Throw New MailBeeException("The sender (From) is not set.")
            If _to.Count = 0 Then Throw New MailBeeException("No recipients (To) are set.")
            Dim msg As New MimeMessage()
            msg.From.Add(New MailboxAddress(_from.DisplayName, _from.Email))
            For Each addr As EmailAddress In _to
                msg.To.Add(MailboxAddress.Parse(addr.Email))
            Next
            msg.Subject = _subject
            Dim builder As New BodyBuilder()
            builder.HtmlBody = _bodyHtmlText
            For Each strFile As String In _attachments
                builder.Attachments.Add(strFile)
            Next
            msg.Body = builder.ToMessageBody()
            Return msg
        End Function

        Public Sub Disconnect()
            If _client.IsConnected Then _client.Disconnect(True)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _client.Dispose()
        End Sub

    End Class

End Namespace
