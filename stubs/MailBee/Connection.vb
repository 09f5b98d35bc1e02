' Part of the MailBee.NET stand-in (not the original library): what Smtp, Pop3 and Imap share, the SSL settings
' turned into MailKit's, and MailKit's errors turned into MailBeeException.

Imports System.Security.Authentication
Imports MailKit
Imports MailKit.Security
Imports MailBee.Security

Namespace MailBee

    Friend Module Connection

        Friend Function SocketOptions(ByVal mode As SslStartupMode) As SecureSocketOptions
            Select Case mode
                Case SslStartupMode.OnConnect
                    Return SecureSocketOptions.SslOnConnect
                Case SslStartupMode.UseStartTls
                    Return SecureSocketOptions.StartTls
                Case SslStartupMode.UseStartTlsIfSupported
                    Return SecureSocketOptions.StartTlsWhenAvailable
                Case Else
                    Return SecureSocketOptions.None
            End Select
        End Function

        ''' <summary>Sets the protocol versions; like MailBee by default, the server's certificate is not checked.</summary>
        Friend Sub ApplySsl(ByVal client As MailService, ByVal protocol As SecurityProtocol)
            If protocol <> SecurityProtocol.Auto Then client.SslProtocols = CType(CInt(protocol), SslProtocols)
            client.ServerCertificateValidationCallback = Function(sender, certificate, chain, errors) True
        End Sub

        ''' <summary>Keeps only the SASL mechanisms the methods name (Auto keeps all; Regular/None keeps none).</summary>
        Friend Sub LimitMechanisms(ByVal client As MailService, ByVal methods As AuthenticationMethods)
            If methods = AuthenticationMethods.Auto Then Exit Sub
            Dim keep As New List(Of String)
            If (methods And AuthenticationMethods.SaslLogin) <> 0 Then keep.Add("LOGIN")
            If (methods And AuthenticationMethods.SaslPlain) <> 0 Then keep.Add("PLAIN")
            If (methods And AuthenticationMethods.SaslCramMD5) <> 0 Then keep.Add("CRAM-MD5")
            If (methods And AuthenticationMethods.SaslNtlm) <> 0 Then keep.Add("NTLM")
            If (methods And AuthenticationMethods.SaslGssApi) <> 0 Then keep.Add("GSSAPI")
            If (methods And AuthenticationMethods.SaslDigestMD5) <> 0 Then keep.Add("DIGEST-MD5")
            For Each strMech As String In client.AuthenticationMechanisms.ToList()
                If Not keep.Contains(strMech.ToUpperInvariant()) Then client.AuthenticationMechanisms.Remove(strMech)
            Next
        End Sub

        ''' <summary>A MailKit/socket error as the component's exception.</summary>
        Friend Function Wrap(ByVal ex As Exception, ByVal what As String) As Exception
            If TypeOf ex Is MailBeeException Then Return ex
            Return New MailBeeException(what & ": " & ex.Message, ex)
        End Function

    End Module

End Namespace
