' The job of 008 briteLio: a CRM correspondence row (tbl_VCRMCorrespondence) with its attachment, one timer tick of the
' service, then the mail the local SMTP server took and the rows the service changed.
<Collection("MailOut")>
Public Class BriteLioTests

    ''' <summary>
    ''' The service instance is owned by the collection fixture, so all tests here drive the same
    ''' instance against one database and one mail host, and they tell their mail apart by subject.
    ''' </summary>
    Private ReadOnly _svc As BriteLioService

    ''' <summary>
    ''' xUnit passes in the shared MailOutHost of the MailOut collection, which is built once for
    ''' the collection rather than once per test.
    ''' </summary>
    Public Sub New(host As MailOutHost)
        _svc = host.BriteLio
    End Sub

    ''' <summary>
    ''' Inserts one row marked for sending, with an empty Bcc and a fixed two-line body, and returns
    ''' its key so the test can read the row's flag back afterwards.
    ''' </summary>
    Private Shared Function NewCorrespondence(strSubject As String, intActionID As Integer, strMailTo As String, strMailCc As String, Optional strMailFrom As String = "") As Guid
        Dim id = Guid.NewGuid()
        MailOutHost.Run("INSERT INTO tbl_VCRMCorrespondence (CorrespondenceID, ActionID, DateEntered, Subject, Message, MailFrom, MailTo, MailCc, MailBcc, SendMail) " &
                        "VALUES (@id, @a, GETDATE(), @s, @m, @f, @to, @cc, '', 1)",
                        New SqlParameter("@id", id), New SqlParameter("@a", intActionID), New SqlParameter("@s", strSubject),
                        New SqlParameter("@m", "Dear customer," & vbCrLf & "your order has shipped."), New SqlParameter("@f", strMailFrom),
                        New SqlParameter("@to", strMailTo), New SqlParameter("@cc", strMailCc))
        Return id
    End Function

    ''' <summary>
    ''' A True result means the row is still waiting to be sent, and False means the service has
    ''' dealt with it.
    ''' </summary>
    Private Shared Function SendMailFlag(id As Guid) As Boolean
        Return CBool(MailOutHost.Scalar("SELECT SendMail FROM tbl_VCRMCorrespondence WHERE CorrespondenceID = @id", New SqlParameter("@id", id)))
    End Function

    ''' <summary>
    ''' Adds the first 8 of the 32 hex digits of a new GUID, for example "Order shipped 3f2a9c1e",
    ''' so that Mails finds only this test's messages among earlier ones.
    ''' </summary>
    Private Shared Function Unique(strText As String) As String
        Return strText & " " & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    <Fact>
    Public Sub CorrespondenceRow_IsMailedWithItsAttachment_AndItsFlagCleared()
        Dim strSubject = Unique("Order shipped")
        Dim id = NewCorrespondence(strSubject, 1, MailOutHost.Address("customer"), MailOutHost.Address("crmcc"), "Sales Team <sales@mailout.example>")
        Dim bytFile = System.Text.Encoding.ASCII.GetBytes("Invoice 42: 100.00 EUR")
        MailOutHost.Run("INSERT INTO tbl_VCRMCorrespondenceAttachments (CorrespondenceID, DateEntered, FileName, FileObject, FileSize, SeqNum) VALUES (@id, GETDATE(), 'invoice.txt', @f, @n, 1)",
                        New SqlParameter("@id", id), New SqlParameter("@f", bytFile), New SqlParameter("@n", bytFile.Length))
        ' The licence is set before every tick because another test turns it off on the shared
        ' fixture.
        MailOutHost.Licensed(True)

        _svc.Tick()

        ' Expecting exactly one match also shows the row was not sent twice.
        Dim mails = MailOutHost.Mails("customer", strSubject)
        Assert.Equal(1, mails.Count)
        Assert.Equal("sales@mailout.example", mails(0).From.Mailboxes.First().Address)
        Assert.Contains("your order has shipped.", mails(0).HtmlBody)
        ' Single fails the test if there is no MIME part attachment or more than one.
        Dim att = mails(0).Attachments.OfType(Of MimeKit.MimePart)().Single()
        Assert.Equal("invoice.txt", att.FileName)
        Using ms As New MemoryStream()
            ' DecodeTo removes the transfer encoding, so the content can be compared byte for byte
            ' with what was inserted.
            att.Content.DecodeTo(ms)
            Assert.Equal(bytFile, ms.ToArray())
        End Using
        ' The Cc recipient must get its own copy.
        Assert.Equal(1, MailOutHost.Mails("crmcc", strSubject).Count)
        Assert.False(SendMailFlag(id))
    End Sub

    <Fact>
    Public Sub CorrespondenceRow_WithoutMailFrom_IsSentFromTheDefaultAddress()
        Dim strSubject = Unique("Meeting notes")
        NewCorrespondence(strSubject, 1, MailOutHost.Address("customer"), "")
        MailOutHost.Licensed(True)

        _svc.Tick()

        Dim mails = MailOutHost.Mails("customer", strSubject)
        Assert.Equal(1, mails.Count)
        Assert.Equal("crm@mailout.example", mails(0).From.Mailboxes.First().Address)
    End Sub

    <Fact>
    Public Sub CorrespondenceRow_ToAnUnquotedNameAndAddress_IsMailedWithTheName()
        Dim strSubject = Unique("Quote ready")
        NewCorrespondence(strSubject, 1, "Cora Client <" & MailOutHost.Address("customer") & ">", "")
        MailOutHost.Licensed(True)

        _svc.Tick()

        Dim mails = MailOutHost.Mails("customer", strSubject)
        Assert.Equal(1, mails.Count)
        Assert.Equal("Cora Client", mails(0).To.Mailboxes.First().Name)
    End Sub

    ' The connection string file as the console writes it: a comment among the entries, a password with an ampersand.
    <Fact>
    Public Sub ConnectionStringXml_WithACommentAndAnAmpersand_GivesTheConnectionString()
        ' a bare name is looked up beside the service
        Dim strName = Guid.NewGuid().ToString("N") & ".xml"
        File.WriteAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, strName), "<?xml version=""1.0"" encoding=""utf-8""?><configuration><connectionStrings><!-- CRM database -->" &
                          "<add name=""SqlServerConnectionString"" connectionString=""Data Source=db;Password=a&amp;b;"" /></connectionStrings></configuration>")
        Assert.Equal("Data Source=db;Password=a&b;", _svc.Service.GetXMLConnectionString(strName))
        File.Delete(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, strName))
    End Sub

    <Fact>
    Public Sub CorrespondenceRow_OfAnotherAction_IsOnlyMarkedSent()
        Dim strSubject = Unique("Logged phone call")
        ' Action 3 instead of 1: no mail may go out, but the flag is still cleared.
        Dim id = NewCorrespondence(strSubject, 3, MailOutHost.Address("customer"), "")
        MailOutHost.Licensed(True)

        _svc.Tick()

        Assert.Equal(0, MailOutHost.Mails("customer", strSubject).Count)
        Assert.False(SendMailFlag(id))
    End Sub

    <Fact>
    Public Sub WithoutTheEasyMailLicence_NothingIsSent_ButTheRowIsMarkedSent()
        ' as the service does: a failed send is only logged
        Dim strSubject = Unique("Unlicensed CRM")
        Dim id = NewCorrespondence(strSubject, 1, MailOutHost.Address("customer"), "")
        MailOutHost.Licensed(False)

        ' LogDuring saves the log file's length first and returns only the text added during the
        ' tick.
        Dim strLog = _svc.LogDuring(AddressOf _svc.Tick)

        Assert.Contains("Mail Delivery Error, CorrespondenceID: " & id.ToString, strLog)
        Assert.Contains("EasyMail SMTP: the license key is not valid.", strLog)
        Assert.Equal(0, MailOutHost.Mails("customer", strSubject).Count)
        ' The flag is cleared even though the send failed and was only logged.
        Assert.False(SendMailFlag(id))
    End Sub

    <Fact>
    Public Sub EachTick_WritesTheHeartbeat()
        ' The column is set to NULL first, so a timestamp left by an earlier tick cannot pass the
        ' check.
        MailOutHost.Run("UPDATE tbl_VCRMServiceState SET BriteLio = NULL WHERE RecID = 1")
        MailOutHost.Licensed(True)
        _svc.Tick()
        Dim stamp = MailOutHost.Scalar("SELECT BriteLio FROM tbl_VCRMServiceState WHERE RecID = 1")
        Assert.IsType(Of DateTime)(stamp)
        ' The two-minute margin allows for clock differences and the time the tick takes to run.
        Assert.True(Math.Abs((CDate(stamp) - DateTime.Now).TotalMinutes) < 2)
    End Sub

End Class
