Imports Quiksoft.EasyMail

''' <summary>
''' Which table the authentication and SSL/TLS setting codes handed to the send methods come from.
''' obnoTia: the SMTP* and FaxSMTP* settings (0 None, 1 Login, 2 CRAM-MD5, 4 Plain; SSL/TLS 1..5 =
''' protocol bits 3, 252, 12, 48, 192, as 009's test mail reads SMTPSSLTLS too).
''' CRM: the CRMSMTP* settings briteLio reads (0 None, 1 Plain, 2 Login, 4 NTLM; SSL/TLS 1 SSL3 and
''' TLS1, 2 All, 3 TLS1, 4 SSL3, 5 SSL2).
''' </summary>
Public Enum MailOutSettingCodes
    obnoTia = 0
    CRM = 1
End Enum

Partial Public Class MailOutUtils

    Private intSettingCodes As MailOutSettingCodes = MailOutSettingCodes.obnoTia

    Public Property SettingCodes() As MailOutSettingCodes
        Get
            Return intSettingCodes
        End Get
        Set(value As MailOutSettingCodes)
            intSettingCodes = value
        End Set
    End Property

    '\\ The send methods read the codes as obnoTia's; with the CRM table the server's
    '\\ AuthMode and the SSL protocol are set again from the CRM meaning of the same codes
    Private Sub ApplySettingCodes(ByVal objServer As SMTP.SMTPServer, _
                                  ByVal objSSL As SSL.SSL, _
                                  ByVal intAuthentication As Integer, _
                                  ByVal intSSLTLS As Integer)

        If Not intSettingCodes = MailOutSettingCodes.CRM Then Return

        Select Case intAuthentication
            Case Is = 1
                objServer.AuthMode = SMTP.SMTPAuthMode.Plain
            Case Is = 2
                objServer.AuthMode = SMTP.SMTPAuthMode.Login
            Case Is = 4
                objServer.AuthMode = SMTP.SMTPAuthMode.NTLM
            Case Else
                objServer.AuthMode = SMTP.SMTPAuthMode.None
        End Select

        Select Case intSSLTLS
            Case Is = 1
                objSSL.SecureProtocol = SSL.SecureProtocol.AllSSL3TLS1
            Case Is = 2
                objSSL.SecureProtocol = SSL.SecureProtocol.All
            Case Is = 3
                objSSL.SecureProtocol = SSL.SecureProtocol.TLS1
            Case Is = 4
                objSSL.SecureProtocol = SSL.SecureProtocol.SSL3
            Case Is = 5
                objSSL.SecureProtocol = SSL.SecureProtocol.SSL2
        End Select

    End Sub

End Class
