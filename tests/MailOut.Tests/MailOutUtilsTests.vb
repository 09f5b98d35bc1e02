' The one MailOutUtils both services build (012's file, linked into 008): each service's setting codes keep their own
' meaning. obnoTia's SMTPAuthentication: 1 Login, 2 CRAM-MD5, 4 Plain; briteLio's CRMSMTPServerAuthentication (the CRM
' table): 1 Plain, 2 Login. The SMTP log shows which mechanism went to the local mail host.
Imports MimeKit

<Collection("MailOut")>
Public Class MailOutUtilsTests

    Public Sub New(host As MailOutHost)
    End Sub

    ''' <summary>Sends one message with the given authentication code and returns the SMTP conversation.</summary>
    Private Shared Function SendWithCode(utils As Object, intAuthCode As Integer, strSubject As String,
                                         Optional intSSLTLSCode As Integer = 0) As String
        Dim strLog = Path.Combine(MailOutHost.TempFolder, Guid.NewGuid().ToString("N") & ".smtp.txt")
        Dim msg As New Quiksoft.EasyMail.SMTP.EmailMessage()
        msg.From.Email = MailOutHost.QueueAddress
        msg.Subject = strSubject
        msg.BodyParts.Add("Body", Quiksoft.EasyMail.SMTP.BodyPartFormat.Plain)
        utils.AddRecipients(msg, MailOutHost.Address("requestor"), "", "")
        MailOutHost.Licensed(True)
        ' TLS is checked against the mail host's certificate, made for "localhost"
        Dim blnSent As Boolean = utils.SendEmailObject(msg, New String() {"", "localhost", ""}, MailOutHost.SmtpPort, intAuthCode, "requestor", "requestor-pw",
                                                       intSSLTLSCode, True, True, strLog, "", "", 1, True)
        Assert.True(blnSent, CStr(utils.SendMailErrorMessage))
        Return File.ReadAllText(strLog)
    End Function

    <Fact>
    Public Sub ObnoTiaCodes_1IsLogin_2IsCramMD5()
        Dim utils As New obnoTia.MailOutUtils() With {.LogFile = Path.Combine(MailOutHost.TempFolder, "MailOutUtilsTests.txt")}
        Assert.Contains("C: AUTH LOGIN", SendWithCode(utils, 1, "obnoTia code 1"))
        Assert.Contains("C: AUTH CRAM-MD5", SendWithCode(utils, 2, "obnoTia code 2"))
        Assert.Contains("C: AUTH PLAIN", SendWithCode(utils, 4, "obnoTia code 4"))
        Assert.Equal(3, MailOutHost.Mails("requestor", "obnoTia code").Count)
    End Sub

    <Fact>
    Public Sub CRMCodes_1IsPlain_2IsLogin()
        Dim utils As New briteLio.MailOutUtils() With {.LogFile = Path.Combine(MailOutHost.TempFolder, "MailOutUtilsTests.txt"), .SettingCodes = briteLio.MailOutSettingCodes.CRM}
        Assert.Contains("C: AUTH PLAIN", SendWithCode(utils, 1, "CRM code 1"))
        Assert.Contains("C: AUTH LOGIN", SendWithCode(utils, 2, "CRM code 2"))
        Dim strNone = SendWithCode(utils, 0, "CRM code 0")
        Assert.DoesNotContain("C: AUTH", strNone)
        Assert.Equal(3, MailOutHost.Mails("requestor", "CRM code").Count)
    End Sub

    <Fact>
    Public Sub TLSCodes_CRM3AndObnoTia5_SendOverSTARTTLS()
        ' both name TLS 1 (the CRM table's 3, obnoTia's 5); the mail host offers STARTTLS
        Dim crm As New briteLio.MailOutUtils() With {.LogFile = Path.Combine(MailOutHost.TempFolder, "MailOutUtilsTests.txt"), .SettingCodes = briteLio.MailOutSettingCodes.CRM}
        Assert.Contains("C: STARTTLS", SendWithCode(crm, 0, "CRM TLS code 3", 3))
        Dim obno As New obnoTia.MailOutUtils() With {.LogFile = Path.Combine(MailOutHost.TempFolder, "MailOutUtilsTests.txt")}
        Assert.Contains("C: STARTTLS", SendWithCode(obno, 0, "obnoTia TLS code 5", 5))
        Assert.Equal(1, MailOutHost.Mails("requestor", "CRM TLS code 3").Count)
        Assert.Equal(1, MailOutHost.Mails("requestor", "obnoTia TLS code 5").Count)
    End Sub

End Class
