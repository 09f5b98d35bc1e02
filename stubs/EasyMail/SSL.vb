' Stand-in for Quiksoft.EasyMail.SSL (EasyMail .NET's SSL/TLS add-on). Not the original library: it holds the
' protocol choice that SMTP.Connect, POP3.Connect and IMAP4.Connect hand on to MailKit.

Imports System.Security.Authentication
Imports MailKit.Security

Namespace Quiksoft.EasyMail.SSL

    ''' <summary>Protocols the secure connection may use. The values are the SSPI protocol bits
    ''' (the same as System.Security.Authentication.SslProtocols), so callers may also cast such numbers.</summary>
    <Flags()>
    Public Enum SecureProtocol
        None = 0
        SSL2 = 12
        SSL3 = 48
        TLS1 = 192
        AllSSL3TLS1 = SSL3 Or TLS1
        All = SSL2 Or SSL3 Or TLS1
    End Enum

    Public Class SSL

        Private _secureProtocol As SecureProtocol = SecureProtocol.All
        Private _startTLS As Boolean

        Public Property SecureProtocol() As SecureProtocol
            Get
                Return _secureProtocol
            End Get
            Set(ByVal value As SecureProtocol)
                _secureProtocol = value
            End Set
        End Property

        ''' <summary>True: connect in plain text and switch to TLS with STARTTLS/STLS; False: TLS from the first byte.</summary>
        Public Property StartTLS() As Boolean
            Get
                Return _startTLS
            End Get
            Set(ByVal value As Boolean)
                _startTLS = value
            End Set
        End Property

        ''' <summary>The settings to pass to a Connect call of SMTP, POP3 or IMAP4.</summary>
        Public Function GetInterface() As Object
            License.Check()
            Return New SecureSettings(_secureProtocol, _startTLS)
        End Function

    End Class

    ''' <summary>Snapshot of an SSL object's settings, as GetInterface hands it to a Connect call.</summary>
    Friend NotInheritable Class SecureSettings

        Private ReadOnly _protocol As SecureProtocol
        Private ReadOnly _startTLS As Boolean

        Friend Sub New(ByVal protocol As SecureProtocol, ByVal startTLS As Boolean)
            _protocol = protocol
            _startTLS = startTLS
        End Sub

        ''' <summary>How MailKit opens the connection for the settings passed (Nothing: no SSL).</summary>
        Friend Shared Function SocketOptions(ByVal sslInterface As Object) As SecureSocketOptions
            If sslInterface Is Nothing Then Return SecureSocketOptions.None
            Dim settings As SecureSettings = TryCast(sslInterface, SecureSettings)
            If settings Is Nothing Then Throw New ArgumentException("The value is not the result of SSL.GetInterface().", "sslInterface")
            If settings._protocol = SecureProtocol.None Then Return SecureSocketOptions.None
            If settings._startTLS Then Return SecureSocketOptions.StartTls
            Return SecureSocketOptions.SslOnConnect
        End Function

        ''' <summary>The protocols for MailKit's SslProtocols. TLS1 stands for the TLS family the runtime has
        ''' (1.0 to 1.2); bits that name no protocol leave the choice to the runtime (None).</summary>
        Friend Shared Function Protocols(ByVal sslInterface As Object) As SslProtocols
            Dim settings As SecureSettings = TryCast(sslInterface, SecureSettings)
            If settings Is Nothing Then Return SslProtocols.None
            Dim result As SslProtocols = SslProtocols.None
#Disable Warning BC40000
            If (settings._protocol And SecureProtocol.SSL2) = SecureProtocol.SSL2 Then result = result Or SslProtocols.Ssl2
            If (settings._protocol And SecureProtocol.SSL3) = SecureProtocol.SSL3 Then result = result Or SslProtocols.Ssl3
#Enable Warning BC40000
            If (settings._protocol And SecureProtocol.TLS1) = SecureProtocol.TLS1 Then result = result Or SslProtocols.Tls Or SslProtocols.Tls11 Or SslProtocols.Tls12
            Return result
        End Function

    End Class

End Namespace
