' MailBee.NET stand-in (stubs/MailBee) in the call shapes of 009's SystemController (TestOutgoingMailAccount,
' TestIncomingMailAccount) against a local mail host (scripts/mail-up.sh): a message sent over SMTP and found in the
' mailbox over POP3 and IMAP, logins with the methods the controller picks, and the licence check.
Imports MailKit.Net.Imap
Imports MailKit.Net.Pop3

''' <summary>
''' MailBee.Global holds licence state for the whole process, and xUnit runs tests of one collection
''' one at a time, so these tests never see each other's licence changes.
''' </summary>
<Collection("MailBee")>
Public Class MailBeeTests
    Implements IClassFixture(Of MailHostFixture), IDisposable

    Private ReadOnly strAddress As String = MailHostFixture.User & "@localhost"

    ''' <summary>
    ''' xUnit constructs the class for each test, so every test starts with this key and the test
    ''' switch on; Dispose turns the switch off again.
    ''' </summary>
    Public Sub New()
        MailBee.Global.LicenseKey = "YOUR-MAILBEE-LICENSE-KEY"
        MailBee.Global.SetLicensedForTests()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        MailBee.Global.SetLicensedForTests(False)
    End Sub

    ''' <summary>
    ''' The steps follow the controller's order: connect, greet, log in, then fill and send the
    ''' message. The result is what Send returned, and attachment may be Nothing for a message
    ''' without one.
    ''' </summary>
    Private Shared Function SendTest(ByVal subject As String, ByVal attachment As String) As Boolean
        Dim objSMTP As New MailBee.SmtpMail.Smtp
        Dim objSmtpServer As MailBee.SmtpMail.SmtpServer =
                objSMTP.SmtpServers.Add("127.0.0.1", MailHostFixture.User, MailHostFixture.Password)
        objSmtpServer.Port = MailHostFixture.SmtpPort
        objSmtpServer.SslMode = CType(1, MailBee.Security.SslStartupMode)
        objSmtpServer.SslProtocol = CType(0, MailBee.Security.SecurityProtocol)
        objSMTP.Connect()
        objSMTP.Hello()
        objSMTP.Login()
        objSMTP.From.Email = "queue@localhost"
        objSMTP.To.Add(MailHostFixture.User & "@localhost")
        objSMTP.Subject = subject
        objSMTP.BodyHtmlText = "<p><font size=2 face=Arial>This is only a test email to verify obnoTia is working...</font></p>"
        If attachment IsNot Nothing Then objSMTP.AddAttachment(attachment)
        Dim blnResult As Boolean = objSMTP.Send
        objSMTP.Disconnect()
        objSMTP.Dispose()
        Return blnResult
    End Function

    <Fact>
    Public Sub Message_sent_over_smtp_is_read_back_over_pop3_and_imap()
        Dim strAttachment As String = Path.Combine(Path.GetTempPath(), "testing123.txt")
        File.WriteAllText(strAttachment, "testing 1 2 3")
        ' A fresh GUID in the subject lets the lookups find this message among any that earlier
        ' runs left in the mailbox.
        Dim strSubject As String = "obnoTia Email Test " & Guid.NewGuid().ToString("N")

        Assert.True(SendTest(strSubject, strAttachment))

        ' The mailbox is read with MailKit, a separate client, so the check does not depend on the
        ' code under test.
        Using pop As New Pop3Client()
            pop.Connect("127.0.0.1", MailHostFixture.Pop3Port, MailKit.Security.SecureSocketOptions.None)
            pop.Authenticate(MailHostFixture.User, MailHostFixture.Password)
            ' POP3 has no search command, so every message is fetched and the first one with the
            ' exact subject is taken.
            Dim found = Enumerable.Range(0, pop.Count).Select(Function(i) pop.GetMessage(i)).FirstOrDefault(Function(m) m.Subject = strSubject)
            Assert.NotNull(found)
            Assert.Contains("only a test email", found.HtmlBody)
            ' Only the file name, without the temporary folder, is expected to travel with the
            ' attachment.
            Assert.Equal("testing123.txt", found.Attachments.OfType(Of MimeKit.MimePart)().Single().FileName)
        End Using
        Using imap As New ImapClient()
            imap.Connect("127.0.0.1", MailHostFixture.ImapPort, MailKit.Security.SecureSocketOptions.None)
            imap.Authenticate(MailHostFixture.User, MailHostFixture.Password)
            imap.Inbox.Open(MailKit.FolderAccess.ReadOnly)
            Assert.NotEmpty(imap.Inbox.Search(MailKit.Search.SearchQuery.SubjectContains(strSubject)))
        End Using
    End Sub

    <Theory>
    <InlineData(2)>    ' USER PASS
    <InlineData(1)>    ' CRAM-MD5 (as the controller numbers it)
    <InlineData(64)>   ' APOP (as the controller numbers it)
    <InlineData(2047)> ' automatically
    <InlineData(0)>
    Public Sub Pop3_login_with_the_controllers_methods(ByVal intAuth As Integer)
        ' Each value is cast straight to AuthenticationMethods, as the controller casts its stored
        ' setting, and every one, 0 included, must log in against the local host.
        Dim objPop3Mail As New MailBee.Pop3Mail.Pop3
        objPop3Mail.Timeout = 20000
        objPop3Mail.SslProtocol = CType(0, MailBee.Security.SecurityProtocol)
        objPop3Mail.SslMode = CType(1, MailBee.Security.SslStartupMode)
        ' The port is passed as a string, as the controller passes it.
        objPop3Mail.Connect("127.0.0.1", MailHostFixture.Pop3Port.ToString)
        objPop3Mail.Login(MailHostFixture.User, MailHostFixture.Password, CType(intAuth, MailBee.AuthenticationMethods))
        objPop3Mail.Dispose()
    End Sub

    <Theory>
    <InlineData(1)>
    <InlineData(2047)>
    <InlineData(0)>
    Public Sub Imap_login_with_the_controllers_methods(ByVal intAuth As Integer)
        Dim objImapMail As New MailBee.ImapMail.Imap
        objImapMail.Timeout = 20000
        objImapMail.SslProtocol = CType(0, MailBee.Security.SecurityProtocol)
        objImapMail.SslMode = CType(1, MailBee.Security.SslStartupMode)
        objImapMail.Connect("127.0.0.1", MailHostFixture.ImapPort.ToString)
        objImapMail.Login(MailHostFixture.User, MailHostFixture.Password, CType(intAuth, MailBee.AuthenticationMethods))
        objImapMail.Dispose()
    End Sub

    <Fact>
    Public Sub Wrong_password_fails_the_login()
        Dim objImapMail As New MailBee.ImapMail.Imap
        objImapMail.Connect("127.0.0.1", MailHostFixture.ImapPort)
        ' A rejected password must surface as MailBeeException with a message that names the IMAP
        ' login.
        Dim ex = Assert.Throws(Of MailBee.MailBeeException)(Sub() objImapMail.Login(MailHostFixture.User, "wrong", MailBee.AuthenticationMethods.Auto))
        Assert.Contains("IMAP login failed", ex.Message)
    End Sub

    <Fact>
    Public Sub Nothing_listens_so_connect_fails()
        Dim objPop3Mail As New MailBee.Pop3Mail.Pop3
        objPop3Mail.Timeout = 5000
        ' Nothing listens on port 1 of the loopback address, so Connect must throw
        ' MailBeeException, and the shorter timeout bounds the wait.
        Assert.Throws(Of MailBee.MailBeeException)(Sub() objPop3Mail.Connect("127.0.0.1", 1))
    End Sub

    <Fact>
    Public Sub Placeholder_key_is_refused()
        ' With the switch off, only the key set in the constructor remains, and each constructor
        ' is expected to reject it as not valid.
        MailBee.Global.SetLicensedForTests(False)

        Dim ex = Assert.Throws(Of MailBee.MailBeeLicenseException)(Function() New MailBee.SmtpMail.Smtp)
        Assert.Contains("not valid", ex.Message)
        Assert.Throws(Of MailBee.MailBeeLicenseException)(Function() New MailBee.Pop3Mail.Pop3)
        ' An empty key is expected to be refused with a different message from the one for an
        ' invalid key.
        MailBee.Global.LicenseKey = ""
        Assert.Contains("no license key", Assert.Throws(Of MailBee.MailBeeLicenseException)(Function() New MailBee.ImapMail.Imap).Message)
    End Sub

End Class
