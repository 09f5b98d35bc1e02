' 010, the client portal: a client logs on (Forms mode), sees own calls and their history, logs a call by
' mail through SendEmail.aspx, asks for a password reminder and logs out; wrong passwords and other
' clients' calls are refused.
<Collection("portal")>
Public Class PortalTests
    ''' <summary>
    ''' A new tag for each test instance keeps the user names, addresses and subjects of different
    ''' tests apart.
    ''' </summary>
    Private ReadOnly _tag As String = Guid.NewGuid.ToString("N").Substring(0, 8)

    Public Sub New(f As PortalFixture)
        ' Fails each test early with the start script's output when the portal did not start.
        Assert.True(f.StartError Is Nothing, f.StartError)
    End Sub

    ''' <summary>A portal account in tbl_ClientAccess (as 009's VersaCAT contacts page keeps them).</summary>
    Private Function NewClient(strUser As String, strPassword As String, strEmail As String) As Integer
        ' Takes the next RecNum after the current maximum, or 1 on an empty table. The user name
        ' doubles as the first name, and Status 1 is set on every account.
        Dim max = PortalFixture.Scalar("SELECT MAX(RecNum) FROM tbl_ClientAccess")
        Dim id = If(IsDBNull(max), 0, CInt(max)) + 1
        PortalFixture.Scalar("INSERT INTO tbl_ClientAccess (RecNum, Username, Password, BEmail, FirstName, Surname, Status, DateEntered) " &
            "VALUES (@p0, @p1, @p2, @p3, @p4, N'Client', 1, @p5)", id, strUser, strPassword, strEmail, strUser, Date.Now)
        Return id
    End Function

    ''' <summary>
    ''' Creates an open call with CallPID equal to its id and LastUpdated equal to the time it was
    ''' entered. The email address decides which client owns the call.
    ''' </summary>
    Private Function NewCall(strEmail As String, strSubject As String, strDescription As String) As Integer
        Dim max = PortalFixture.Scalar("SELECT MAX(CallID) FROM tbl_Calls")
        Dim id = If(IsDBNull(max), 0, CInt(max)) + 1
        PortalFixture.Scalar("INSERT INTO tbl_Calls (CallID, CallPID, SiteID, QueueID, CallStatusID, Email, Subject, Description, DateEntered, DueDate, LastUpdated) " &
            "VALUES (@p0, @p0, 1, 1, 1, @p1, @p2, @p3, @p4, @p5, @p4)", id, strEmail, strSubject, strDescription, Date.Now, Date.Now.AddDays(2))
        Return id
    End Function

    ''' <summary>
    ''' Checks that the logon page loads, then posts it back with the credentials. The reply is
    ''' returned so callers can expect 302 for success or 200 for a refusal.
    ''' </summary>
    Private Function LogOn(s As PortalSession, strUser As String, strPassword As String) As PortalSession.Reply
        Dim page = s.Get("logon1.aspx")
        Assert.Equal(200, page.Status)
        Return s.PostBack("logon1.aspx", page.Body, New Dictionary(Of String, String) From {
            {"txtUsername", strUser}, {"txtPassword", strPassword}, {"btnLogon", "Log on"}})
    End Function

    <Fact>
    Public Sub ClientLogsOn_AndSeesOwnCallButNotAnotherClients()
        NewClient("anna" & _tag, "pw-" & _tag, "anna" & _tag & "@portal.example")
        Dim intOwn = NewCall("anna" & _tag & "@portal.example", "Printer jammed " & _tag, "Paper stuck in tray 2")
        ' Created under an address with no account, so the list must leave this call out.
        NewCall("other" & _tag & "@portal.example", "Other client's call " & _tag, "not for Anna")
        Dim s As New PortalSession

        Dim r = LogOn(s, "anna" & _tag, "pw-" & _tag)
        Assert.Equal(302, r.Status)
        Dim strPage As String = "logon1.aspx"
        ' Follow updates strPage through the redirects, so it names the page the session ended on.
        Dim main = s.Follow(r, strPage)
        Assert.Equal("main.aspx", strPage)
        Assert.Equal(200, main.Status)
        Assert.Contains("frmCalls", main.Body)

        Dim calls = s.Get("calls.aspx")
        Assert.Equal(200, calls.Status)
        Assert.Contains("Printer jammed " & _tag, calls.Body)
        Assert.DoesNotContain("Other client's call " & _tag, calls.Body)

        Dim pane = s.Get("ReadingPane.aspx?callid=" & intOwn)
        Assert.Equal(200, pane.Status)
        Assert.Contains("Paper stuck in tray 2", pane.Body)
    End Sub

    <Fact>
    Public Sub WrongPassword_IsRefused()
        NewClient("ben" & _tag, "right-" & _tag, "ben" & _tag & "@portal.example")
        Dim s As New PortalSession

        Dim r = LogOn(s, "ben" & _tag, "wrong")
        ' A refused logon redisplays the logon page with 200 instead of redirecting. main.aspx
        ' then redirects back to logon1.aspx because the session has no logon.
        Assert.Equal(200, r.Status)
        Assert.Contains("Invalid credentials", r.Body)
        Dim main = s.Get("main.aspx")
        Assert.Equal(302, main.Status)
        Assert.EndsWith("logon1.aspx", main.Location)
    End Sub

    <Fact>
    Public Sub AnotherClientsCall_IsDenied()
        NewClient("cara" & _tag, "pw-" & _tag, "cara" & _tag & "@portal.example")
        ' Owned by an address that has no account, so no client can claim the call.
        Dim intOther = NewCall("someone" & _tag & "@portal.example", "Not Cara's " & _tag, "secret details " & _tag)
        Dim s As New PortalSession
        Assert.Equal(302, LogOn(s, "cara" & _tag, "pw-" & _tag).Status)

        Dim pane = s.Get("ReadingPane.aspx?callid=" & intOther)
        Assert.Contains("Access denied", pane.Body)
        Assert.DoesNotContain("secret details " & _tag, pane.Body)
    End Sub

    <Fact>
    Public Sub NewCallIsMailedToTheHelpdeskMailbox()
        NewClient("dan" & _tag, "pw-" & _tag, "dan" & _tag & "@portal.example")
        Dim s As New PortalSession
        Assert.Equal(302, LogOn(s, "dan" & _tag, "pw-" & _tag).Status)

        Dim page = s.Get("SendEmail.aspx")
        Assert.Equal(200, page.Status)
        Dim r = s.PostBack("SendEmail.aspx", page.Body, New Dictionary(Of String, String) From {
            {"txtSubject", "Screen flickers " & _tag}, {"txtHTMLDocument", "<p>Since this morning.</p>"}})
        ' A successful send redirects to close.htm. The mail is delivered to the local mailtest
        ' mailbox and carries the client's own address.
        Assert.Equal(302, r.Status)
        Assert.EndsWith("close.htm", r.Location)

        Dim mails = PortalFixture.MailsContaining("mailtest", "Screen flickers " & _tag)
        Assert.Single(mails)
        Assert.Contains("dan" & _tag & "@portal.example", mails(0))
    End Sub

    <Fact>
    Public Sub NewCallAndReplyWindows_ShowTheirHeading()
        NewClient("hal" & _tag, "pw-" & _tag, "hal" & _tag & "@portal.example")
        Dim intOwn = NewCall("hal" & _tag & "@portal.example", "Disk full " & _tag, "drive C")
        Dim s As New PortalSession
        Assert.Equal(302, LogOn(s, "hal" & _tag, "pw-" & _tag).Status)

        ' The same page shows a new-call heading without callid and a reply heading with one.
        Assert.Contains("<h3>Log A New ", s.Get("SendEmail.aspx").Body)
        Assert.Contains("<h3>Reply To An Existing ", s.Get("SendEmail.aspx?callid=" & intOwn).Body)
    End Sub

    <Fact>
    Public Sub MenuItems_CallFunctionsOfThePageThatShowsThem()
        NewClient("gil" & _tag, "pw-" & _tag, "gil" & _tag & "@portal.example")
        Dim s As New PortalSession
        Assert.Equal(302, LogOn(s, "gil" & _tag, "pw-" & _tag).Status)

        ' On each page every menu item onclick="cmdA(" must have a matching "function cmdA(" in
        ' the same page body, and each page needs at least two such items.
        For Each strPage In {"main.aspx", "SendEmail.aspx"}
            Dim body = s.Get(strPage).Body
            Dim items = Text.RegularExpressions.Regex.Matches(body, "onclick=""(cmd\w+)\(")
            Assert.True(items.Count >= 2, strPage)
            For Each m As Text.RegularExpressions.Match In items
                Assert.Contains("function " & m.Groups(1).Value & "(", body)
            Next
        Next
    End Sub

    <Fact>
    Public Sub ReplyToOwnCall_IsMailedWithTheCallTag_AndAnotherClientsCallIsDenied()
        NewClient("ivy" & _tag, "pw-" & _tag, "ivy" & _tag & "@portal.example")
        Dim intOwn = NewCall("ivy" & _tag & "@portal.example", "VPN drops " & _tag, "every hour")
        Dim intOther = NewCall("not-ivy" & _tag & "@portal.example", "Other VPN " & _tag, "x")
        Dim s As New PortalSession
        Assert.Equal(302, LogOn(s, "ivy" & _tag, "pw-" & _tag).Status)

        ' The reply form refuses a call that belongs to another address.
        Assert.Contains("Access denied", s.Get("SendEmail.aspx?callid=" & intOther).Body)
        Dim page = s.Get("SendEmail.aspx?callid=" & intOwn)
        Assert.Contains("Reply To An Existing", page.Body)
        ' Posts to the URL with callid kept, so the reply is tied to the client's own call.
        Dim r = s.PostBack("SendEmail.aspx?callid=" & intOwn, page.Body, New Dictionary(Of String, String) From {{"txtHTMLDocument", "Still dropping " & _tag}})
        Assert.Equal(302, r.Status)

        Dim mails = PortalFixture.MailsContaining("mailtest", "Still dropping " & _tag)
        Assert.Single(mails)
        ' The subject must be "RE: " and the call subject, then a space and a token with no spaces
        ' that contains the call number. For call 57 that is "VPN drops <tag> " followed by
        ' non-space characters and then 57.
        Assert.Matches("Subject: RE: VPN drops " & _tag & " \S*" & intOwn, mails(0))
    End Sub

    <Fact>
    Public Sub PasswordReminder_IsMailedToTheClient()
        ' Deactivates accounts from earlier runs that share the address, so only the account
        ' created next is active for it.
        PortalFixture.Scalar("UPDATE tbl_ClientAccess SET Status = 0 WHERE BEmail = @p0", "mailtest2@localhost")
        NewClient("erin" & _tag, "pw-" & _tag, "mailtest2@localhost")
        Dim s As New PortalSession
        Dim page = s.Get("logon1.aspx")

        ' hdnReminder 1 makes the logon form send a reminder for txtEmail instead of logging on.
        ' It answers with 200 and a confirmation, and the mail in mailtest2 holds the plain
        ' password.
        Dim r = s.PostBack("logon1.aspx", page.Body, New Dictionary(Of String, String) From {{"hdnReminder", "1"}, {"txtEmail", "mailtest2@localhost"}})
        Assert.Equal(200, r.Status)
        Assert.Contains("Password reminder has been sent.", r.Body)
        Dim mails = PortalFixture.MailsContaining("mailtest2", "erin" & _tag)
        Assert.Single(mails)
        Assert.Contains("Password: pw-" & _tag, mails(0))
    End Sub

    <Fact>
    Public Sub LogOut_EndsTheSession()
        NewClient("fay" & _tag, "pw-" & _tag, "fay" & _tag & "@portal.example")
        Dim s As New PortalSession
        Assert.Equal(302, LogOn(s, "fay" & _tag, "pw-" & _tag).Status)

        ' Logging out redirects. Afterwards main.aspx redirects to logon1.aspx, which shows the
        ' session no longer counts as logged on.
        Dim r = s.Get("logout.aspx")
        Assert.Equal(302, r.Status)
        Assert.EndsWith("logon1.aspx", s.Get("main.aspx").Location)
    End Sub

End Class
