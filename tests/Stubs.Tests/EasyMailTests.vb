' EasyMail stand-in (stubs/EasyMail) against the local mail host (scripts/mail-up.sh), in the call shapes of 008, 011
' and 012: a message sent over SMTP arrives in the mailbox and is read back and deleted over POP3 and IMAP4; the
' licence check refuses until a test switches a component to licensed.
Imports Quiksoft.EasyMail

Public Class EasyMailTests
    Implements IClassFixture(Of MailHostFixture), IDisposable

    Private Const PopUser As String = "mailtest"
    Private Const PopPassword As String = "mailtest-pw"
    Private Const ImapUser As String = "mailtest2"
    Private Const ImapPassword As String = "mailtest2-pw"

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this runs before every test. Licensing has to
    ''' come first, because an unlicensed POP3 client refuses Connect (see the unlicensed test) and
    ''' EmptyMailbox would fail. Emptying both mailboxes is what lets later assertions expect exact
    ''' counts such as 1 or 2.
    ''' </summary>
    Public Sub New(ByVal fixture As MailHostFixture)
        SetLicensed(True)
        EmptyMailbox(PopUser, PopPassword)
        EmptyMailbox(ImapUser, ImapPassword)
    End Sub

    ''' <summary>
    ''' Runs after each test and undoes the constructor's switch, so every component goes back to
    ''' unlicensed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        SetLicensed(False)
    End Sub

    ''' <summary>
    ''' All five components are switched together, and the unlicensed test depends on each of them
    ''' refusing.
    ''' </summary>
    Private Shared Sub SetLicensed(ByVal licensed As Boolean)
        SMTP.License.SetLicensedForTests(licensed)
        POP3.License.SetLicensedForTests(licensed)
        IMAP4.License.SetLicensedForTests(licensed)
        Parse.License.SetLicensedForTests(licensed)
        SSL.License.SetLicensedForTests(licensed)
    End Sub

    Private Shared Sub EmptyMailbox(ByVal user As String, ByVal password As String)
        Dim pop As New POP3.POP3
        pop.Connect("127.0.0.1", MailHostFixture.Pop3Port)
        pop.Login(user, password, POP3.AuthMode.Standard)
        ' VB evaluates the upper bound once on entry, and POP3 message numbers stay fixed within a
        ' session, so deleting inside the loop skips nothing. With zero messages the loop body
        ' never runs.
        For i As Integer = 1 To pop.GetMessageCount()
            pop.DeleteMessage(i)
        Next
        pop.Disconnect()
    End Sub

    ''' <summary>
    ''' The client gets exactly one server, at index 0, and every setting goes to that entry.
    ''' Callers may still change its Name or Port before connecting.
    ''' </summary>
    Private Shared Function NewSmtp(ByVal account As String, ByVal password As String, ByVal mode As SMTP.SMTPAuthMode) As SMTP.SMTP
        Dim objSMTP As New SMTP.SMTP
        objSMTP.SMTPServers.Add("127.0.0.1")
        objSMTP.SMTPServers(0).Port = MailHostFixture.SmtpPort
        objSMTP.SMTPServers(0).Account = account
        objSMTP.SMTPServers(0).Password = password
        objSMTP.SMTPServers(0).AuthMode = mode
        Return objSMTP
    End Function

    ''' <summary>
    ''' The sender, display name and single HTML body part set here are what the read-back tests
    ''' assert. With no plain-text part, GetBodyPart(Text) comes back as Nothing.
    ''' </summary>
    Private Shared Function NewMessage(ByVal strTo As String, ByVal strSubject As String, ByVal strHtml As String) As SMTP.EmailMessage
        Dim email As New SMTP.EmailMessage
        email.From.Email = "helpdesk@belrolor.test"
        email.From.Name = "Help Desk"
        email.Recipients.Add(strTo, "Test User")
        email.Subject = strSubject
        email.BodyParts.Add(strHtml, SMTP.BodyPartFormat.HTML)
        Return email
    End Function

    <Fact>
    Public Sub SmtpSend_ArrivesAndIsReadBackAndDeletedOverPop3()
        ' The GUID in "N" format gives 32 hex digits without hyphens, so concurrent runs never
        ' share a temp file.
        Dim strAttachment As String = Path.Combine(Path.GetTempPath(), "stubs-tests-" & Guid.NewGuid().ToString("N") & ".txt")
        File.WriteAllText(strAttachment, "attached text ü")
        Try
            Dim email As SMTP.EmailMessage = NewMessage(PopUser & "@localhost", "Call 1234 update ü", "<p>Your call was <b>updated</b>.</p>")
            ' The CC copy lands in the IMAP user's mailbox, which the next test's constructor
            ' empties again.
            email.Recipients.Add(ImapUser & "@localhost", "Copy", SMTP.RecipientType.CC)
            email.Attachments.Add(strAttachment, "notes.txt")
            ' UTF-8 lets the non-ASCII subject survive the round trip checked after parsing.
            email.CharsetEncoding = System.Text.Encoding.GetEncoding("UTF-8")
            Dim objSMTP As SMTP.SMTP = NewSmtp(PopUser, PopPassword, SMTP.SMTPAuthMode.Login)
            objSMTP.Connect()
            objSMTP.Send(email)
            objSMTP.Disconnect()
            objSMTP.Dispose()
            ' After Send, MessageID holds a generated ID that contains the sender's domain.
            Assert.Contains("@belrolor.test", email.MessageID)
        Finally
            File.Delete(strAttachment)
        End Try

        Dim inBoundMail As New POP3.POP3
        inBoundMail.TimeOut = 30
        inBoundMail.Connect("127.0.0.1", MailHostFixture.Pop3Port)
        ' This test logs in with APOP here and CRAMMD5 after the delete, so two POP3 auth modes
        ' are exercised.
        inBoundMail.Login(PopUser, PopPassword, POP3.AuthMode.APOP)
        ' The count is exactly 1: the mailbox started empty and the CC went to the other user.
        Assert.Equal(1, inBoundMail.GetMessageCount())
        Assert.NotEqual("", inBoundMail.GetMessageID(1))
        Dim ms As New MemoryStream
        inBoundMail.DownloadMessage(1, ms)
        ' Writing the download leaves the stream position at its end, so it is rewound before
        ' parsing; otherwise the parser would see no data.
        ms.Position = 0
        Dim objMail As New Parse.EmailMessage(ms)
        Assert.Equal("Call 1234 update ü", objMail.Subject)
        Assert.Equal(PopUser & "@localhost", objMail.To(0).EmailAddress)
        Assert.Equal(ImapUser & "@localhost", objMail.CC.Item(0).EmailAddress)
        Assert.Equal("helpdesk@belrolor.test", objMail.From.Item(0).EmailAddress())
        Assert.Equal("Help Desk", objMail.From.Item(0).Name())
        Assert.Equal(1, objMail.BodyParts.Count)
        Assert.Equal(Parse.BodyPartFormat.HTML, objMail.BodyParts(0).Format)
        Assert.Contains("<b>updated</b>", objMail.BodyParts.GetBodyPart(Parse.BodyPartFormat.HTML).BodyText)
        Assert.Null(objMail.BodyParts.GetBodyPart(Parse.BodyPartFormat.Text))
        Assert.Equal(1, objMail.Attachments.Count)
        ' The name given to Attachments.Add comes back, not the random temp file name.
        Assert.Equal("notes.txt", objMail.Attachments(0).GetValidFileName())
        Dim strSaved As String = Path.Combine(Path.GetTempPath(), "stubs-tests-" & Guid.NewGuid().ToString("N") & ".tmp")
        Try
            objMail.Attachments(0).Save(strSaved, True, True)
            Assert.Equal("attached text ü", File.ReadAllText(strSaved))
            ' The first Save created the file, so saving again with the second argument False
            ' throws IOException instead of overwriting.
            Assert.Throws(Of IOException)(Sub() objMail.Attachments(0).Save(strSaved, False, True))
        Finally
            File.Delete(strSaved)
        End Try

        ' In POP3 a deletion is only marked until the session ends. The reconnect and zero count
        ' confirm it took effect when the session was closed.
        inBoundMail.DeleteMessage(1)
        inBoundMail.Disconnect()
        inBoundMail.Connect("127.0.0.1", MailHostFixture.Pop3Port)
        inBoundMail.Login(PopUser, PopPassword, POP3.AuthMode.CRAMMD5)
        Assert.Equal(0, inBoundMail.GetMessageCount())
        inBoundMail.Disconnect()
    End Sub

    <Fact>
    Public Sub SmtpSendWithoutConnect_IsReadBackAndDeletedOverImap4ByUniqueID()
        ' No Connect is called before Send, yet both messages arrive, as the count of 2 shows.
        Dim objSMTP As SMTP.SMTP = NewSmtp("", "", SMTP.SMTPAuthMode.None)
        objSMTP.Send(NewMessage(ImapUser & "@localhost", "First", "<p>one</p>"))
        objSMTP.Send(NewMessage(ImapUser & "@localhost", "Second", "<p>two</p>"))
        objSMTP.Dispose()

        Dim imap As New IMAP4.IMAP4
        imap.Connect("127.0.0.1", MailHostFixture.ImapPort)
        imap.Login(ImapUser, ImapPassword, IMAP4.IMAP4AuthMode.Standard)
        imap.SelectMailbox("Inbox")
        Assert.Equal(2, imap.MessageCount)
        Dim strNewMail As String = ""
        ' The loop keeps the UniqueID of the last envelope returned. The check below proves at
        ' least one came back.
        Dim allEmailEnvelopes As IMAP4.EnvelopeCollection = imap.GetEnvelopes("1", 1)
        For Each newEmail As IMAP4.Envelope In allEmailEnvelopes
            Assert.True(newEmail.From.MoveNext())
            Assert.Equal("helpdesk@belrolor.test", newEmail.From.Current)
            strNewMail = newEmail.UniqueID.ToString
        Next
        Assert.NotEqual("", strNewMail)
        Dim ms As New MemoryStream
        ' Sequence number 1 is "First" because it was delivered first.
        imap.DownloadMessage(CStr(1), 1, ms)
        ms.Position = 0
        Assert.Equal("First", New Parse.EmailMessage(ms).Subject)

        imap.DeleteMessages(strNewMail, 0)
        ' IMAP deletion only flags the message, and Expunge removes it. That drops the count from
        ' 2 to 1 and renumbers, so sequence "1" now names "Second".
        imap.Expunge()
        Assert.Equal(1, imap.MessageCount)
        ms = New MemoryStream
        imap.DownloadMessage("1", 1, ms)
        ms.Position = 0
        Assert.Equal("Second", New Parse.EmailMessage(ms).Subject)
        imap.Logout()
    End Sub

    <Fact>
    Public Sub SslAndStartTls_SendAndReadBack()
        ' as 008 and 012 set them: StartTLS on the SMTP port, or TLS from the first byte. The host is named as in
        ' the certificate (Mono checks the name, not the IP address).
        Dim objSSL As New SSL.SSL
        objSSL.SecureProtocol = SSL.SecureProtocol.TLS1
        objSSL.StartTLS = True
        Dim objSMTP As SMTP.SMTP = NewSmtp(PopUser, PopPassword, SMTP.SMTPAuthMode.Plain)
        objSMTP.SMTPServers(0).Name = "localhost"
        ' STARTTLS runs on the ordinary SMTP port and starts TLS after the plain greeting.
        objSMTP.Connect(objSSL.GetInterface())
        objSMTP.Send(NewMessage(PopUser & "@localhost", "over STARTTLS", "<p>x</p>"))
        objSMTP.Disconnect()

        ' The same SSL object is reused with new settings, and GetInterface is called again for
        ' each connection.
        objSSL.SecureProtocol = CType(252, SSL.SecureProtocol)
        objSSL.StartTLS = False
        objSMTP = NewSmtp(PopUser, PopPassword, SMTP.SMTPAuthMode.Login)
        objSMTP.SMTPServers(0).Name = "localhost"
        objSMTP.SMTPServers(0).Port = MailHostFixture.SmtpsPort
        objSMTP.Connect(objSSL.GetInterface())
        objSMTP.Send(NewMessage(PopUser & "@localhost", "over TLS", "<p>x</p>"))
        objSMTP.Disconnect()

        ' 011: POP3 over TLS, IMAP4 with STARTTLS
        Dim inBoundMail As New POP3.POP3
        ' objSSL still has StartTLS False, which matches the POP3 port that expects TLS from the
        ' start.
        inBoundMail.Connect("localhost", MailHostFixture.Pop3sPort, objSSL.GetInterface())
        inBoundMail.Login(PopUser, PopPassword, POP3.AuthMode.Standard)
        Dim subjects As New List(Of String)
        For i As Integer = 1 To inBoundMail.GetMessageCount()
            Dim ms As New MemoryStream
            inBoundMail.DownloadMessage(i, ms)
            ms.Position = 0
            subjects.Add(New Parse.EmailMessage(ms).Subject)
        Next
        inBoundMail.Disconnect()
        ' Arrival order isn't asserted, so the subjects are sorted first. "over STARTTLS" sorts
        ' before "over TLS" because S precedes T.
        subjects.Sort()
        Assert.Equal(New List(Of String) From {"over STARTTLS", "over TLS"}, subjects)

        Dim imapSSL As New SSL.SSL
        imapSSL.SecureProtocol = CType(3, SSL.SecureProtocol)
        imapSSL.StartTLS = True
        Dim imap As New IMAP4.IMAP4
        imap.Connect("localhost", MailHostFixture.ImapPort, imapSSL.GetInterface())
        ' This logs in as the POP3 user, whose two messages are still there because the POP3
        ' session deleted nothing.
        imap.Login(PopUser, PopPassword, IMAP4.IMAP4AuthMode.Auto)
        imap.SelectMailbox("Inbox")
        Assert.Equal(2, imap.MessageCount)
        imap.Logout()
    End Sub

    <Fact>
    Public Sub Unlicensed_ComponentsRefuseWhateverKeyIsSet()
        SetLicensed(False)
        ' Setting keys has no effect while the components are switched to unlicensed.
        SMTP.License.Key = "YOUR-EASYMAIL-SMTP-LICENSE-KEY"
        POP3.License.Key = "YOUR-EASYMAIL-LICENSE-KEY"
        Dim objSMTP As SMTP.SMTP = NewSmtp("", "", SMTP.SMTPAuthMode.None)
        ' Each component refuses at its first real step: SMTP at Send, POP3 and IMAP4 at Connect,
        ' SSL at GetInterface, and Parse in its constructor.
        Dim ex As SMTP.LicenseException = Assert.Throws(Of SMTP.LicenseException)(Sub() objSMTP.Send(NewMessage(PopUser & "@localhost", "refused", "<p>x</p>")))
        Assert.Contains("not valid", ex.Message)
        Dim inBoundMail As New POP3.POP3
        Assert.Throws(Of POP3.LicenseException)(Sub() inBoundMail.Connect("127.0.0.1", MailHostFixture.Pop3Port))
        Dim imap As New IMAP4.IMAP4
        Assert.Throws(Of IMAP4.LicenseException)(Sub() imap.Connect("127.0.0.1", MailHostFixture.ImapPort))
        Assert.Throws(Of SSL.LicenseException)(Function() New SSL.SSL().GetInterface())
        ' The input is a minimal message of one header, a blank line and a body, so only the
        ' licence can cause the refusal.
        Assert.Throws(Of Parse.LicenseException)(Function() New Parse.EmailMessage(New MemoryStream(System.Text.Encoding.ASCII.GetBytes("Subject: x" & vbCrLf & vbCrLf & "x"))))

        ' nothing was delivered
        SetLicensed(True)
        ' This runs after relicensing, since POP3 would refuse otherwise. Zero messages shows the
        ' refused Send delivered nothing.
        Dim pop As New POP3.POP3
        pop.Connect("127.0.0.1", MailHostFixture.Pop3Port)
        pop.Login(PopUser, PopPassword, POP3.AuthMode.Auto)
        Assert.Equal(0, pop.GetMessageCount())
        pop.Disconnect()
    End Sub

    <Fact>
    Public Sub SmtpErrors_ComeBackAsTheExceptionTypesCallersCatch()
        Dim objSMTP As SMTP.SMTP = NewSmtp(PopUser, "wrong", SMTP.SMTPAuthMode.CRAMMD5)
        ' A wrong password surfaces at Connect as an authentication exception.
        Assert.Throws(Of SMTP.SMTPAuthenticationException)(Sub() objSMTP.Connect())

        objSMTP = NewSmtp(PopUser, PopPassword, SMTP.SMTPAuthMode.Plain)
        ' Send connects by itself, and the server's refusal of the unknown recipient becomes a
        ' protocol exception.
        Assert.Throws(Of SMTP.SMTPProtocolException)(Sub() objSMTP.Send(NewMessage("nobody@localhost", "x", "<p>x</p>")))

        Dim email As SMTP.EmailMessage = NewMessage(PopUser & "@localhost", "x", "<p>x</p>")
        ' Attachments.Add accepts a path that doesn't exist. The failure comes only at Send, as
        ' FileIOException.
        email.Attachments.Add(Path.Combine(Path.GetTempPath(), "no-such-file-" & Guid.NewGuid().ToString("N")), "a.txt")
        Assert.Throws(Of SMTP.FileIOException)(Sub() objSMTP.Send(email))

        Dim closedPort As New SMTP.SMTP
        closedPort.SMTPServers.Add("127.0.0.1")
        closedPort.SMTPServers(0).Port = 1
        ' Port 1 has nothing listening, so Connect raises a connection exception.
        Assert.Throws(Of SMTP.SMTPConnectionException)(Sub() closedPort.Connect())
    End Sub

    <Fact>
    Public Sub DateCustomHeader_ReplacesTheMessageDate()
        Dim email As SMTP.EmailMessage = NewMessage(PopUser & "@localhost", "dated", "<p>x</p>")
        ' The flag makes the custom Date header replace the generated one instead of adding a
        ' second.
        email.OptionFlags = SMTP.OptionFlags.OverrideMessageDate
        Dim ch As New SMTP.CustomHeader
        ch.Name = "Date"
        ch.Value = "Mon, 06 Jan 2025 09:30:00 +0000"
        email.CustomHeaders.Add(ch)
        Dim objSMTP As SMTP.SMTP = NewSmtp("", "", SMTP.SMTPAuthMode.None)
        objSMTP.Send(email)

        Dim pop As New POP3.POP3
        pop.Connect("127.0.0.1", MailHostFixture.Pop3Port)
        pop.Login(PopUser, PopPassword, POP3.AuthMode.Standard)
        Dim ms As New MemoryStream
        pop.DownloadMessage(1, ms)
        pop.Disconnect()
        ms.Position = 0
        Dim objMail As New Parse.EmailMessage(ms)
        ' Multiline makes ^ match at each header line, so a count of 1 proves there is no
        ' duplicate Date line.
        Assert.Equal(1, System.Text.RegularExpressions.Regex.Matches(objMail.Header, "^Date:", System.Text.RegularExpressions.RegexOptions.Multiline).Count)
        ' The parsed Date is local time, so it is compared with the header's UTC value converted
        ' to local.
        Assert.Equal(New DateTimeOffset(2025, 1, 6, 9, 30, 0, TimeSpan.Zero).LocalDateTime, objMail.Date)
    End Sub

    <Fact>
    Public Sub HTMLStreamView_ServesEmbeddedImagesAndRewritesTheirLinks()
        ' The body part links to the image by cid, and the image carries the matching Content-ID.
        ' The PDF has a path-like filename that VB writes with literal double backslashes.
        Dim raw As String = String.Join(vbCrLf, {
            "From: someone@example.test", "To: helpdesk@belrolor.test", "Subject: with image", "MIME-Version: 1.0",
            "Content-Type: multipart/related; boundary=""b1""", "",
            "--b1", "Content-Type: text/html; charset=utf-8", "", "<p>logo <img src=""cid:logo@x""></p>",
            "--b1", "Content-Type: image/png", "Content-ID: <logo@x>", "Content-Transfer-Encoding: base64", "", Convert.ToBase64String(New Byte() {137, 80, 78, 71, 1, 2, 3}),
            "--b1", "Content-Type: application/pdf; name=""report.pdf""", "Content-Disposition: attachment; filename=""..\\reports\\report.pdf""", "Content-Transfer-Encoding: base64", "", Convert.ToBase64String(New Byte() {37, 80, 68, 70}),
            "--b1--", ""})
        Dim msg As New Parse.EmailMessage(New MemoryStream(System.Text.Encoding.ASCII.GetBytes(raw)))
        ' Only the PDF counts as an attachment, so the Content-ID image is not included.
        Assert.Equal(1, msg.Attachments.Count)
        ' Quoted-string unescaping turns each doubled backslash into one.
        Assert.Equal("..\reports\report.pdf", msg.Attachments(0).Filename)
        ' GetValidFileName drops the directory part and keeps only "report.pdf".
        Assert.Equal("report.pdf", msg.Attachments(0).GetValidFileName())
        ' Length is the 4 decoded bytes, not the 8 base64 characters.
        Assert.Equal(4, msg.Attachments(0).Length)

        Using view As New Parse.HTMLStreamView(msg, "getstream.aspx?index=")
            Assert.Equal(2, view.Streams.Length)
            ' The cid link is rewritten to the given prefix plus the index of the Streams slot
            ' that holds the decoded image bytes.
            Assert.Equal("<p>logo <img src=""getstream.aspx?index=1""></p>", view.Body)
            Assert.Equal(New Byte() {137, 80, 78, 71, 1, 2, 3}, CType(view.Streams(1), MemoryStream).ToArray())
        End Using
    End Sub

End Class
