' Stand-in for MailBee.Global and MailBee.MailBeeLicenseException (MailBee.NET Objects). Not the original library.
' The real components need a licence key (a bought key, or a trial key the vendor issues for 30 days); creating an
' Smtp, Pop3 or Imap object without a valid key throws MailBeeLicenseException. This stand-in cannot tell a vendor's
' key from any other string, so it takes no key as valid: every component refuses as the real one does without a
' valid key. Only a test may switch the components to licensed, by calling Global.SetLicensedForTests() itself.

Namespace MailBee

    Public NotInheritable Class [Global]

        Private Shared _licenseKey As String = ""
        Private Shared _licensedForTests As Boolean

        Private Sub New()
        End Sub

        ''' <summary>The licence key for all MailBee.NET components (set once at start-up).</summary>
        Public Shared Property LicenseKey() As String
            Get
                Return _licenseKey
            End Get
            Set(ByVal value As String)
                _licenseKey = If(value, "")
            End Set
        End Property

        ''' <summary>FOR TESTS ONLY: switches the components to licensed (True) or back to unlicensed (False).</summary>
        Public Shared Sub SetLicensedForTests(Optional ByVal licensed As Boolean = True)
            _licensedForTests = licensed
        End Sub

        ''' <summary>Throws MailBeeLicenseException unless the components may run.</summary>
        Friend Shared Sub CheckLicense(ByVal component As String)
            If _licensedForTests Then Exit Sub
            If _licenseKey = "" Then Throw New MailBeeLicenseException("MailBee.NET " & component & ": no license key has been set.")
            Throw New MailBeeLicenseException("MailBee.NET " & component & ": the license key is not valid.")
        End Sub

    End Class

    ''' <summary>Base of the exceptions the components throw.</summary>
    Public Class MailBeeException
        Inherits Exception
        Public Sub New(ByVal message As String, Optional ByVal inner As Exception = Nothing)
            MyBase.New(message, inner)
            Me.Source = "MailBee.NET"
        End Sub
    End Class

    Public Class MailBeeLicenseException
        Inherits MailBeeException
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>Authentication methods a Login may use (flags; Auto lets the component choose).</summary>
    <Flags()>
    Public Enum AuthenticationMethods
        ''' <summary>Plain login: USER/PASS for POP3, LOGIN for IMAP.</summary>
        None = 0
        ''' <summary>Plain login: USER/PASS for POP3, LOGIN for IMAP.</summary>
        Regular = 1
        Apop = 2
        SaslLogin = 4
        SaslPlain = 8
        SaslCramMD5 = 16
        SaslNtlm = 32
        SaslGssApi = 64
        SaslDigestMD5 = 128
        ''' <summary>The best method the server offers.</summary>
        Auto = 2047
    End Enum

End Namespace

Namespace MailBee.Security

    ''' <summary>SSL/TLS protocol versions (the values of System.Security.Authentication.SslProtocols).</summary>
    <Flags()>
    Public Enum SecurityProtocol
        ''' <summary>Whatever the system negotiates.</summary>
        Auto = 0
        Ssl2 = 12
        Ssl3 = 48
        Tls1 = 192
        Tls11 = 768
        Tls12 = 3072
    End Enum

    ''' <summary>When the connection turns secure.</summary>
    Public Enum SslStartupMode
        ''' <summary>SSL/TLS from the moment of connecting (dedicated port).</summary>
        OnConnect = 0
        ''' <summary>No SSL/TLS unless asked for later.</summary>
        Manual = 1
        ''' <summary>STARTTLS after connecting; fails if the server does not offer it.</summary>
        UseStartTls = 2
        ''' <summary>STARTTLS after connecting when the server offers it.</summary>
        UseStartTlsIfSupported = 3
    End Enum

End Namespace
