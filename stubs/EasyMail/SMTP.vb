' Stand-in for Quiksoft.EasyMail.SMTP (EasyMail .NET's SMTP component). Not the original library: only the types and
' members the suite calls. A message is built with MimeKit and sent with MailKit's SmtpClient; MailKit's errors come
' back as the exception types the callers catch. Send needs a licence (License.vb).

Imports System.Net
Imports MailKit
Imports MailKit.Net.Smtp
Imports MailKit.Security
Imports MimeKit

Namespace Quiksoft.EasyMail.SMTP

    Public Enum SMTPAuthMode
        None = 0
        Plain = 1
        Login = 2
        CRAMMD5 = 3
        NTLM = 4
    End Enum

    Public Enum BodyPartFormat
        Plain = 0
        HTML = 1
    End Enum

    Public Enum BodyPartEncoding
        ''' <summary>The encoding is chosen when the message is sent.</summary>
        Automatic = 0
        ''' <summary>The text is sent as it is (8bit).</summary>
        NoEncoding = 1
        SevenBit = 2
        QuotedPrintable = 3
        ''' <summary>Quoted-printable.</summary>
        Quote = QuotedPrintable
        Base64 = 4
    End Enum

    Public Enum RecipientType
        [To] = 0
        CC = 1
        BCC = 2
    End Enum

    <Flags()>
    Public Enum OptionFlags
        None = 0
        ''' <summary>The message carries the headers in CustomHeaders.</summary>
        CustomHeaders = 1
        ''' <summary>A "Date" custom header takes the place of the date the component writes.</summary>
        OverrideMessageDate = 2
    End Enum

    ' ---- exceptions the callers catch ----

    Public Class FileIOException
        Inherits Exception
        Public Sub New(ByVal message As String, ByVal inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

    Public Class SMTPAuthenticationException
        Inherits Exception
        Public Sub New(ByVal message As String, ByVal inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

    Public Class SMTPConnectionException
        Inherits Exception
        Public Sub New(ByVal message As String, ByVal inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

    Public Class SMTPProtocolException
        Inherits Exception
        Public Sub New(ByVal message As String, ByVal inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

    ' ---- collections ----

    ''' <summary>Base of the component's collections (Recipients, BodyParts, Attachments, ...).</summary>
    Public MustInherit Class Collection
        Inherits CollectionBase
    End Class

    Public Class Address
        Private _email As String = ""
        Private _name As String = ""

        Public Property Email() As String
            Get
                Return _email
            End Get
            Set(ByVal value As String)
                _email = If(value, "")
            End Set
        End Property

        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = If(value, "")
            End Set
        End Property
    End Class

    Public Class Recipient
        Inherits Address

        Private _type As RecipientType = RecipientType.To

        Public Property Type() As RecipientType
            Get
                Return _type
            End Get
            Set(ByVal value As RecipientType)
                _type = value
            End Set
        End Property
    End Class

    Public Class RecipientCollection
        Inherits Collection

        Default Public ReadOnly Property Item(ByVal index As Integer) As Recipient
            Get
                Return CType(List(index), Recipient)
            End Get
        End Property

        Public Function Add(ByVal email As String, Optional ByVal name As String = "", Optional ByVal type As RecipientType = RecipientType.To) As Integer
            Dim r As New Recipient()
            r.Email = email
            r.Name = name
            r.Type = type
            Return List.Add(r)
        End Function

        Public Function Add(ByVal recipient As Recipient) As Integer
            Return List.Add(recipient)
        End Function
    End Class

    Public Class BodyPart
        Private _body As String = ""
        Private _format As BodyPartFormat = BodyPartFormat.Plain
        Private _encoding As BodyPartEncoding = BodyPartEncoding.Automatic

        Public Property Body() As String
            Get
                Return _body
            End Get
            Set(ByVal value As String)
                _body = If(value, "")
            End Set
        End Property

        Public Property Format() As BodyPartFormat
            Get
                Return _format
            End Get
            Set(ByVal value As BodyPartFormat)
                _format = value
            End Set
        End Property

        Public Property Encoding() As BodyPartEncoding
            Get
                Return _encoding
            End Get
            Set(ByVal value As BodyPartEncoding)
                _encoding = value
            End Set
        End Property
    End Class

    Public Class BodyPartCollection
        Inherits Collection

        Default Public ReadOnly Property Item(ByVal index As Integer) As BodyPart
            Get
                Return CType(List(index), BodyPart)
            End Get
        End Property

        Public Function Add(ByVal body As String, Optional ByVal format As BodyPartFormat = BodyPartFormat.Plain) As Integer
            Dim bp As New BodyPart()
            bp.Body = body
            bp.Format = format
            Return List.Add(bp)
        End Function
    End Class

    ''' <summary>A file to attach; it is read when the message is sent.</summary>
    Public Class Attachment
        Private _fileName As String = ""
        Private _name As String = ""

        ''' <summary>Path of the file to send.</summary>
        Public Property FileName() As String
            Get
                Return _fileName
            End Get
            Set(ByVal value As String)
                _fileName = If(value, "")
            End Set
        End Property

        ''' <summary>Name the recipient sees; the file's own name when empty.</summary>
        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = If(value, "")
            End Set
        End Property
    End Class

    Public Class AttachmentCollection
        Inherits Collection

        Default Public ReadOnly Property Item(ByVal index As Integer) As Attachment
            Get
                Return CType(List(index), Attachment)
            End Get
        End Property

        Public Function Add(ByVal fileName As String, Optional ByVal name As String = "") As Integer
            Dim a As New Attachment()
            a.FileName = fileName
            a.Name = name
            Return List.Add(a)
        End Function

        Public Function Add(ByVal attachment As Attachment) As Integer
            Return List.Add(attachment)
        End Function
    End Class

    Public Class CustomHeader
        Private _name As String = ""
        Private _value As String = ""

        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = If(value, "")
            End Set
        End Property

        Public Property Value() As String
            Get
                Return _value
            End Get
            Set(ByVal value As String)
                _value = If(value, "")
            End Set
        End Property
    End Class

    Public Class CustomHeaderCollection
        Inherits Collection

        Default Public ReadOnly Property Item(ByVal index As Integer) As CustomHeader
            Get
                Return CType(List(index), CustomHeader)
            End Get
        End Property

        Public Function Add(ByVal header As CustomHeader) As Integer
            Return List.Add(header)
        End Function
    End Class

    ' ---- the message ----

    Public Class EmailMessage

        Private _from As New Address()
        Private _subject As String = ""
        Private _messageID As String = ""
        Private _optionFlags As OptionFlags = OptionFlags.None
        Private _charsetEncoding As System.Text.Encoding = System.Text.Encoding.UTF8
        Private ReadOnly _recipients As New RecipientCollection()
        Private ReadOnly _bodyParts As New BodyPartCollection()
        Private ReadOnly _attachments As New AttachmentCollection()
        Private ReadOnly _customHeaders As New CustomHeaderCollection()

        Public ReadOnly Property From() As Address
            Get
                Return _from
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

        ''' <summary>Message-ID without angle brackets. Empty: one is made when the message is sent and kept here.</summary>
        Public Property MessageID() As String
            Get
                Return _messageID
            End Get
            Set(ByVal value As String)
                _messageID = If(value, "")
            End Set
        End Property

        Public Property OptionFlags() As OptionFlags
            Get
                Return _optionFlags
            End Get
            Set(ByVal value As OptionFlags)
                _optionFlags = value
            End Set
        End Property

        ''' <summary>Character set of the text body parts and headers.</summary>
        Public Property CharsetEncoding() As System.Text.Encoding
            Get
                Return _charsetEncoding
            End Get
            Set(ByVal value As System.Text.Encoding)
                _charsetEncoding = If(value, System.Text.Encoding.UTF8)
            End Set
        End Property

        Public ReadOnly Property Recipients() As RecipientCollection
            Get
                Return _recipients
            End Get
        End Property

        Public ReadOnly Property BodyParts() As BodyPartCollection
            Get
                Return _bodyParts
            End Get
        End Property

        Public ReadOnly Property Attachments() As AttachmentCollection
            Get
                Return _attachments
            End Get
        End Property

        Public ReadOnly Property CustomHeaders() As CustomHeaderCollection
            Get
                Return _customHeaders
            End Get
        End Property

        ''' <summary>Empties the message: sender, subject, ID, recipients, body parts, attachments, headers, options.</summary>
        Public Sub Reset()
            _from = New Address()
            _subject = ""
            _messageID = ""
            _optionFlags = OptionFlags.None
            _charsetEncoding = System.Text.Encoding.UTF8
            _recipients.Clear()
            _bodyParts.Clear()
            _attachments.Clear()
            _customHeaders.Clear()
        End Sub

        ''' <summary>The MIME message to send; reads the attachment files.</summary>
        Friend Function ToMimeMessage() As MimeMessage
            Dim msg As New MimeMessage()
            msg.From.Add(New MailboxAddress(_charsetEncoding, _from.Name, _from.Email))
            For i As Integer = 0 To _recipients.Count - 1
                Dim r As Recipient = _recipients(i)
                Dim mb As New MailboxAddress(_charsetEncoding, r.Name, r.Email)
                Select Case r.Type
                    Case RecipientType.CC
                        msg.Cc.Add(mb)
                    Case RecipientType.BCC
                        msg.Bcc.Add(mb)
                    Case Else
                        msg.To.Add(mb)
                End Select
            Next
            msg.Headers.Replace(HeaderId.Subject, _charsetEncoding, _subject)
            msg.Date = DateTimeOffset.Now
            If _messageID = "" Then
                Dim strDomain As String = "localhost"
                If _from.Email.Contains("@") Then strDomain = _from.Email.Substring(_from.Email.LastIndexOf("@"c) + 1)
                _messageID = MimeKit.Utils.MimeUtils.GenerateMessageId(strDomain)
            End If
            msg.MessageId = _messageID.Trim("<"c, ">"c)

            For i As Integer = 0 To _customHeaders.Count - 1
                Dim h As CustomHeader = _customHeaders(i)
                If String.Equals(h.Name, "Date", StringComparison.OrdinalIgnoreCase) Then
                    msg.Headers.Replace(h.Name, h.Value) ' a message has one Date header
                Else
                    msg.Headers.Add(h.Name, h.Value)
                End If
            Next

            Dim body As MimeEntity
            Dim texts As New List(Of MimeEntity)
            For i As Integer = 0 To _bodyParts.Count - 1
                Dim bp As BodyPart = _bodyParts(i)
                Dim tp As New TextPart(If(bp.Format = BodyPartFormat.HTML, "html", "plain"))
                tp.SetText(_charsetEncoding, bp.Body)
                Select Case bp.Encoding
                    Case BodyPartEncoding.NoEncoding
                        tp.ContentTransferEncoding = ContentEncoding.EightBit
                    Case BodyPartEncoding.SevenBit
                        tp.ContentTransferEncoding = ContentEncoding.SevenBit
                    Case BodyPartEncoding.QuotedPrintable
                        tp.ContentTransferEncoding = ContentEncoding.QuotedPrintable
                    Case BodyPartEncoding.Base64
                        tp.ContentTransferEncoding = ContentEncoding.Base64
                    Case Else
                        tp.ContentTransferEncoding = tp.GetBestEncoding(EncodingConstraint.SevenBit)
                End Select
                texts.Add(tp)
            Next
            If texts.Count = 0 Then
                Dim tp As New TextPart("plain")
                tp.SetText(_charsetEncoding, "")
                texts.Add(tp)
            End If
            If texts.Count = 1 Then
                body = texts(0)
            Else
                Dim alt As New Multipart("alternative")
                For Each e As MimeEntity In texts
                    alt.Add(e)
                Next
                body = alt
            End If

            If _attachments.Count > 0 Then
                Dim mixed As New Multipart("mixed")
                mixed.Add(body)
                For i As Integer = 0 To _attachments.Count - 1
                    Dim a As Attachment = _attachments(i)
                    Dim bytData As Byte()
                    Try
                        bytData = File.ReadAllBytes(a.FileName)
                    Catch ex As Exception
                        Throw New FileIOException("Unable to read attachment file " & a.FileName & ": " & ex.Message, ex)
                    End Try
                    Dim strName As String = If(a.Name <> "", a.Name, Path.GetFileName(a.FileName))
                    Dim part As New MimePart(MimeTypes.GetMimeType(strName))
                    part.Content = New MimeContent(New MemoryStream(bytData))
                    part.ContentDisposition = New ContentDisposition(ContentDisposition.Attachment)
                    part.FileName = strName
                    part.ContentTransferEncoding = ContentEncoding.Base64
                    mixed.Add(part)
                Next
                body = mixed
            End If
            msg.Body = body
            Return msg
        End Function

    End Class

    ' ---- servers and the client ----

    Public Class SMTPServer
        Private _name As String = ""
        Private _port As Integer = 25
        Private _account As String = ""
        Private _password As String = ""
        Private _authMode As SMTPAuthMode = SMTPAuthMode.None

        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = If(value, "")
            End Set
        End Property

        Public Property Port() As Integer
            Get
                Return _port
            End Get
            Set(ByVal value As Integer)
                _port = value
            End Set
        End Property

        Public Property Account() As String
            Get
                Return _account
            End Get
            Set(ByVal value As String)
                _account = If(value, "")
            End Set
        End Property

        Public Property Password() As String
            Get
                Return _password
            End Get
            Set(ByVal value As String)
                _password = If(value, "")
            End Set
        End Property

        Public Property AuthMode() As SMTPAuthMode
            Get
                Return _authMode
            End Get
            Set(ByVal value As SMTPAuthMode)
                _authMode = value
            End Set
        End Property
    End Class

    Public Class SMTPServerCollection
        Inherits Collection

        Default Public ReadOnly Property Item(ByVal index As Integer) As SMTPServer
            Get
                Return CType(List(index), SMTPServer)
            End Get
        End Property

        Public Function Add(ByVal name As String) As Integer
            Dim s As New SMTPServer()
            s.Name = name
            Return List.Add(s)
        End Function
    End Class

    Public Class SMTP
        Implements IDisposable

        Private ReadOnly _servers As New SMTPServerCollection()
        Private _logFile As String = ""
        Private _client As SmtpClient

        ''' <summary>Servers tried in turn by Connect; the first that answers is used.</summary>
        Public ReadOnly Property SMTPServers() As SMTPServerCollection
            Get
                Return _servers
            End Get
        End Property

        ''' <summary>File the SMTP conversation is appended to (empty: none).</summary>
        Public Property LogFile() As String
            Get
                Return _logFile
            End Get
            Set(ByVal value As String)
                _logFile = If(value, "")
            End Set
        End Property

        Public Sub Connect()
            Connect(Nothing)
        End Sub

        ''' <summary>Connects to the first server of SMTPServers that answers and logs in as its AuthMode says.
        ''' sslInterface is the value of SSL.GetInterface(), or Nothing for a plain connection.</summary>
        Public Sub Connect(ByVal sslInterface As Object)
            If _client IsNot Nothing AndAlso _client.IsConnected Then Return
            If _servers.Count = 0 Then Throw New SMTPConnectionException("No SMTP server has been added to SMTPServers.", Nothing)
            Dim lastError As Exception = Nothing
            For i As Integer = 0 To _servers.Count - 1
                Dim server As SMTPServer = _servers(i)
                Dim client As SmtpClient = If(_logFile <> "", New SmtpClient(New ProtocolLogger(_logFile, True)), New SmtpClient())
                Try
                    client.SslProtocols = Quiksoft.EasyMail.SSL.SecureSettings.Protocols(sslInterface)
                    client.Connect(server.Name, server.Port, Quiksoft.EasyMail.SSL.SecureSettings.SocketOptions(sslInterface))
                    Login(client, server)
                    _client = client
                    Return
                Catch ex As Exception
                    client.Dispose()
                    lastError = Translate(ex)
                    If TypeOf lastError Is SMTPAuthenticationException Then Exit For
                End Try
            Next
            Throw lastError
        End Sub

        Private Shared Sub Login(ByVal client As SmtpClient, ByVal server As SMTPServer)
            Dim cred As New NetworkCredential(server.Account, server.Password)
            Select Case server.AuthMode
                Case SMTPAuthMode.None
                    Return
                Case SMTPAuthMode.Plain
                    client.Authenticate(New SaslMechanismPlain(cred))
                Case SMTPAuthMode.Login
                    client.Authenticate(New SaslMechanismLogin(cred))
                Case SMTPAuthMode.CRAMMD5
                    client.Authenticate(New SaslMechanismCramMd5(cred))
                Case SMTPAuthMode.NTLM
                    client.Authenticate(New SaslMechanismNtlm(cred))
            End Select
        End Sub

        ''' <summary>Sends the message. Without a Connect before, connects to SMTPServers for this message only.</summary>
        Public Sub Send(ByVal message As EmailMessage)
            If message Is Nothing Then Throw New ArgumentNullException("message")
            License.Check()
            Dim mime As MimeMessage = message.ToMimeMessage()
            Dim blnOwnConnection As Boolean = (_client Is Nothing OrElse Not _client.IsConnected)
            If blnOwnConnection Then Connect(Nothing)
            Try
                _client.Send(mime)
            Catch ex As Exception
                Throw Translate(ex)
            Finally
                If blnOwnConnection Then Disconnect()
            End Try
        End Sub

        Public Sub Disconnect()
            If _client Is Nothing Then Return
            Try
                If _client.IsConnected Then _client.Disconnect(True)
            Catch ex As Exception
                ' the server may already have closed the connection
            Finally
                _client.Dispose()
                _client = Nothing
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Disconnect()
        End Sub

        ''' <summary>MailKit's and the network's errors as the component's exception types.</summary>
        Private Shared Function Translate(ByVal ex As Exception) As Exception
            If TypeOf ex Is LicenseException OrElse TypeOf ex Is FileIOException OrElse TypeOf ex Is SMTPAuthenticationException _
               OrElse TypeOf ex Is SMTPConnectionException OrElse TypeOf ex Is SMTPProtocolException Then Return ex
            If TypeOf ex Is AuthenticationException Then Return New SMTPAuthenticationException(ex.Message, ex)
            If TypeOf ex Is SmtpCommandException AndAlso CType(ex, SmtpCommandException).StatusCode = SmtpStatusCode.AuthenticationInvalidCredentials Then Return New SMTPAuthenticationException(ex.Message, ex)
            If TypeOf ex Is NotSupportedException AndAlso ex.Message.IndexOf("authentication", StringComparison.OrdinalIgnoreCase) >= 0 Then Return New SMTPAuthenticationException(ex.Message, ex)
            If TypeOf ex Is SmtpCommandException OrElse TypeOf ex Is SmtpProtocolException Then Return New SMTPProtocolException(ex.Message, ex)
            If TypeOf ex Is Sockets.SocketException OrElse TypeOf ex Is IOException OrElse TypeOf ex Is SslHandshakeException _
               OrElse TypeOf ex Is ServiceNotConnectedException OrElse TypeOf ex Is TimeoutException OrElse TypeOf ex Is OperationCanceledException Then
                Return New SMTPConnectionException(ex.Message, ex)
            End If
            Return ex
        End Function

    End Class

End Namespace
