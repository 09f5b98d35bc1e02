' The jobs of 011 dalvaRia: mail put into its mailbox, one timer tick of the service, then the rows it wrote.
' Each test switches the EasyMail stand-in to licensed itself (the service sets only the placeholder keys).
Imports MimeKit

''' <summary>
''' All tests here share one MailInHost through the MailIn collection. That means one database, one
''' mailbox and three service instances, and the tests run one after another. Any message one test
''' leaves in the mailbox would be picked up by the next tick, which is why many tests end by
''' asserting that nothing is waiting.
''' </summary>
<Collection("MailIn")>
Public Class MailInTests

    ''' <summary>
    ''' These are the host's instances: MailInHost.Dispose stops and disposes them, and the tests
    ''' only tick them.
    ''' </summary>
    Private ReadOnly _svc As MailInService
    Private ReadOnly _imap As MailInService
    Private ReadOnly _multi As MailInService

    ''' <summary>
    ''' xUnit passes in the one MailInHost of the collection fixture.
    ''' </summary>
    Public Sub New(host As MailInHost)
        _svc = host.Service
        _imap = host.ImapService
        _multi = host.MultiMailboxService
    End Sub

    ''' <summary>
    ''' Appends the first eight hex digits of a new GUID, giving for example "Printer jam 3f2a9c1b".
    ''' Subjects therefore stay unique in the shared database, and CallBySubject finds exactly one
    ''' call.
    ''' </summary>
    Private Shared Function Unique(strText As String) As String
        Return strText & " " & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ''' <summary>
    ''' The licence flag is set again before every tick, because an earlier test may have left it
    ''' False.
    ''' </summary>
    Private Sub TickLicensed()
        MailInService.Licensed(True)
        _svc.Tick()
    End Sub

    Private Shared Function CallBySubject(strSubject As String) As DataRow
        Dim dt = MailInHost.Rows("SELECT * FROM tbl_Calls WHERE Subject = @p", New SqlParameter("@p", strSubject))
        ' Fails if the mail produced no call, or if more than one call carries the subject.
        Assert.Equal(1, dt.Rows.Count)
        Return dt.Rows(0)
    End Function

    Private Shared Function CallAudit(intCallID As Integer, intActionID As Integer) As DataTable
        ' Returns all audit rows for the call and action, which may be an empty table.
        Return MailInHost.Rows("SELECT * FROM tbl_CallAudit WHERE CallID = @c AND ActionID = @a",
                               New SqlParameter("@c", intCallID), New SqlParameter("@a", intActionID))
    End Function

    <Fact>
    Public Sub WithThePlaceholderKeys_TheLicenceErrorIsLogged_AndTheMailStaysOnTheServer()
        Dim strSubject = Unique("Unlicensed")
        MailInHost.Deliver(MailInHost.NewMessage("Ann", "ann@mailin.example", MailInHost.SupportAddress, strSubject, "body"))
        ' Turns the licence off, so logon fails and the tick has to leave the message on the
        ' server.
        MailInService.Licensed(False)
        ' LogDuring records the log file's length before the tick and returns only the text
        ' written after it.
        Dim strLog = _svc.LogDuring(AddressOf _svc.Tick)
        Assert.Contains("Unable to logon to POP3 server", strLog)
        Assert.Contains("EasyMail POP3: the license key is not valid.", strLog)
        Assert.Equal(0, MailInHost.Rows("SELECT CallID FROM tbl_Calls WHERE Subject = @p", New SqlParameter("@p", strSubject)).Rows.Count)
        Assert.True(MailInHost.Waiting() >= 1)

        ' The second, licensed tick logs the same message and empties the mailbox. This proves the
        ' failed tick neither deleted nor logged it.
        TickLicensed()
        CallBySubject(strSubject)
        Assert.Equal(0, MailInHost.Waiting())
    End Sub

    <Fact>
    Public Sub NewMail_ToTheSupportAddress_BecomesACallInItsQueue_WithTheSenderAsRequestor()
        ' ContactLookup is on, so the requestor fields of the call are filled from this contact,
        ' found by the sender's address.
        MailInHost.Run("INSERT INTO tbl_Contacts (FirstName, Surname, Company, BEmail, BPhone, BDepartment) VALUES ('Grace', 'Hopper', 'Navy Labs', 'grace@navy.example', '0100 200', 'Compilers')")
        Dim strSubject = Unique("Printer jam")
        MailInHost.Deliver(MailInHost.NewMessage("G Hopper", "grace@navy.example", MailInHost.SupportAddress, strSubject, "The printer on floor 2 is jammed."))

        TickLicensed()

        Dim rCall = CallBySubject(strSubject)
        Dim intCallID = CInt(rCall("CallID"))
        Assert.Equal(MailInHost.SupportQueueID, CInt(rCall("QueueID")))
        Assert.Equal(1, CInt(rCall("CallStatusID")))
        Assert.Equal("grace@navy.example", rCall("Email"))
        ' The first name comes from the contact row, not from the display name of the From header.
        Assert.Equal("Grace", rCall("FirstName"))
        Assert.Equal("Hopper", rCall("LastName"))
        Assert.Equal("Navy Labs", rCall("CompanyName"))
        Assert.Equal("0100 200", rCall("Phone"))
        Assert.Contains("The printer on floor 2 is jammed.", CStr(rCall("Description")))
        ' the logged entry, and the open confirmation 012 mails to the requestor
        Assert.Equal(1, CallAudit(intCallID, 20).Rows.Count)
        Dim rOpen = CallAudit(intCallID, 21).Rows(0)
        Assert.Equal(1, CInt(rOpen("SendMail")))
        ' The open confirmation subject is the queue's OpenSubject followed by " [CALL:" plus the
        ' ID and "]". Call 1234, for example, gives "Support request received [CALL:1234]". The
        ' reply tests use this same tag form.
        Assert.Equal("Support request received [CALL:" & intCallID & "]", rOpen("Subject"))
        Assert.Equal("We have logged your request.", rOpen("Notes"))
        ' After being logged, the message is deleted from the mailbox.
        Assert.Equal(0, MailInHost.Waiting())
    End Sub

    <Fact>
    Public Sub NewMail_MatchingARoutingRule_GoesToTheRulesQueue()
        Dim strSubject = Unique("Your invoice 42 is overdue")
        ' The sender is in the rule's domain and the subject holds "invoice", so both rule
        ' conditions match. The call goes to the Billing queue with priority 4 and call type 2,
        ' and the rule's OpenConfirmation gives SendMail 1.
        MailInHost.Deliver(MailInHost.NewMessage("Accounts Payable", "ap@billing.example", MailInHost.SupportAddress, strSubject, "Please pay."))

        TickLicensed()

        Dim rCall = CallBySubject(strSubject)
        Assert.Equal(MailInHost.BillingQueueID, CInt(rCall("QueueID")))
        Assert.Equal(4, CInt(rCall("PriorityID")))
        Assert.Equal(2, CInt(rCall("CallType")))
        Assert.Equal(1, CInt(CallAudit(CInt(rCall("CallID")), 21).Rows(0)("SendMail")))
    End Sub

    <Fact>
    Public Sub NewMail_FromTheRulesSenderWithoutItsWords_StaysInTheQueueOfItsAddress()
        Dim strSubject = Unique("Question about the portal")
        ' The same sender without "invoice" or "receipt" in the subject fails the word condition.
        ' The call therefore goes to the queue whose PrimaryAddress matches the To address, which
        ' shows that the rule needs both conditions.
        MailInHost.Deliver(MailInHost.NewMessage("Accounts Payable", "ap@billing.example", MailInHost.SupportAddress, strSubject, "Hello"))

        TickLicensed()

        Assert.Equal(MailInHost.SupportQueueID, CInt(CallBySubject(strSubject)("QueueID")))
    End Sub

    <Fact>
    Public Sub ReplyWithACallTag_UpdatesThatCall_AndReopensItWhenClosed()
        Dim intCallID = 80001
        MailInHost.Run("INSERT INTO tbl_Calls (CallID, SiteID, QueueID, CallStatusID, PriorityID, Subject, Email, DueDate, DateEntered) " &
                       "VALUES (@c, 1, @q, 3, 2, 'Closed call', 'grace@navy.example', GETDATE(), GETDATE())",
                       New SqlParameter("@c", intCallID), New SqlParameter("@q", MailInHost.SupportQueueID))
        Dim intCalls = CInt(MailInHost.Scalar("SELECT COUNT(*) FROM tbl_Calls"))
        ' The subject carries the [CALL:id] tag in the same form the open confirmation sends.
        MailInHost.Deliver(MailInHost.NewMessage("Grace", "grace@navy.example", MailInHost.SupportAddress, "RE: Support request received [CALL:" & intCallID & "]", "It jammed again."))

        TickLicensed()

        ' An unchanged call count shows that the tag routed the mail into the existing call
        ' instead of creating a new one.
        Assert.Equal(intCalls, CInt(MailInHost.Scalar("SELECT COUNT(*) FROM tbl_Calls")))
        Dim rUpdate = CallAudit(intCallID, 19).Rows(0)
        Assert.Equal("grace@navy.example", rUpdate("MailFrom"))
        Assert.Contains("It jammed again.", CStr(rUpdate("Notes")))
        Assert.Equal(1, CInt(rUpdate("SendMail")))
        ' The closed call (status 3) now has status 7, and one audit row with action 17 is written
        ' for the reopen.
        Assert.Equal(7, CInt(MailInHost.Scalar("SELECT CallStatusID FROM tbl_Calls WHERE CallID = @c", New SqlParameter("@c", intCallID))))
        Assert.Equal(1, CallAudit(intCallID, 17).Rows.Count)
    End Sub

    <Fact>
    Public Sub ReplyWithACallTag_AndTheRedirectTag_BecomesANewCallInTheRedirectQueue_LinkedToThatCall()
        Dim intCallID = 80002
        MailInHost.Run("INSERT INTO tbl_Calls (CallID, SiteID, QueueID, CallStatusID, PriorityID, Subject, Email, DueDate, DateEntered) " &
                       "VALUES (@c, 1, @q, 1, 2, 'Open call', 'grace@navy.example', GETDATE(), GETDATE())",
                       New SqlParameter("@c", intCallID), New SqlParameter("@q", MailInHost.SupportQueueID))
        ' A subject carrying both the call tag and the RedirectTag creates a new call rather than
        ' updating the tagged one.
        MailInHost.Deliver(MailInHost.NewMessage("Grace", "grace@navy.example", MailInHost.SupportAddress, "RE: Open call [CALL:" & intCallID & "] [REDIRECT]", "For billing."))

        TickLicensed()

        ' The new call points at the tagged call through CallPID and sits in the Billing queue,
        ' which the host set as RedirectQueue.
        Dim dt = MailInHost.Rows("SELECT QueueID FROM tbl_Calls WHERE CallPID = @c", New SqlParameter("@c", intCallID))
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal(MailInHost.BillingQueueID, CInt(dt.Rows(0)("QueueID")))
    End Sub

    <Theory>
    <InlineData("[TASK:", 81001, "INSERT INTO tbl_Actions (TaskID, SiteID, RecordID, RecordTypeID, ActionStatusID) VALUES (@id, 1, 80001, 1, 1)", "SELECT ActionID FROM tbl_ActionAudit WHERE TaskID = @id", 76)>
    <InlineData("[PROBLEM:", 81002, "INSERT INTO tbl_Problems (ProblemID, SiteID, QueueID, PriorityID, ProblemStatusID, DueDate) VALUES (@id, 1, 1, 2, 1, GETDATE())", "SELECT ActionID FROM tbl_ProblemAudit WHERE ProblemID = @id", 132)>
    <InlineData("[CR:", 81003, "INSERT INTO tbl_ChangeRequests (ChangeRequestID, SiteID, QueueID, PriorityID, ChangeRequestStatusID, DueDate) VALUES (@id, 1, 1, 2, 1, GETDATE())", "SELECT ActionID FROM tbl_ChangeRequestAudit WHERE ChangeRequestID = @id", 241)>
    Public Sub MailTaggedForARecord_UpdatesThatRecord(strTag As String, intID As Integer, strInsert As String, strAudit As String, intActionID As Integer)
        ' Each data row inserts a record with its own ID. The mail subject is the row's tag
        ' prefix, then the ID, then "]", for example "Progress [TASK:81001]".
        MailInHost.Run(strInsert, New SqlParameter("@id", intID))
        Dim intCalls = CInt(MailInHost.Scalar("SELECT COUNT(*) FROM tbl_Calls"))
        MailInHost.Deliver(MailInHost.NewMessage("Grace", "grace@navy.example", MailInHost.SupportAddress, "Progress " & strTag & intID & "]", "Work is going on."))

        TickLicensed()

        Assert.Equal(intCalls, CInt(MailInHost.Scalar("SELECT COUNT(*) FROM tbl_Calls")))
        Dim dt = MailInHost.Rows(strAudit, New SqlParameter("@id", intID))
        ' Contains, not Equal, because the record may have other audit rows besides the update the
        ' mail wrote.
        Assert.Contains(intActionID, dt.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("ActionID"))))
    End Sub

    <Fact>
    Public Sub ReplyToATask_KeepsItsFilesUnderTheTaskUpdate()
        Dim intTaskID = 81010
        ' The task ID differs from those in the theory, so the audit and attachment rows of the
        ' two tests do not mix.
        MailInHost.Run("INSERT INTO tbl_Actions (TaskID, SiteID, RecordID, RecordTypeID, ActionStatusID) VALUES (@id, 1, 80001, 1, 1)", New SqlParameter("@id", intTaskID))
        Dim msg = MailInHost.NewMessage("Grace", "grace@navy.example", MailInHost.SupportAddress, "RE: Task [TASK:" & intTaskID & "]", "Logs attached.")
        Dim builder As New BodyBuilder With {.TextBody = "Logs attached."}
        builder.Attachments.Add("first.log", System.Text.Encoding.UTF8.GetBytes("one"), New ContentType("text", "plain"))
        builder.Attachments.Add("second.log", System.Text.Encoding.UTF8.GetBytes("two"), New ContentType("text", "plain"))
        msg.Body = builder.ToMessageBody()
        MailInHost.Deliver(msg)

        TickLicensed()

        ' The ActionCount of the task's update audit row identifies that update. Attachments are
        ' keyed by TaskID and ActionCount, and SeqNum keeps them in the order they were attached.
        Dim intActionCount = CInt(MailInHost.Scalar("SELECT ActionCount FROM tbl_ActionAudit WHERE TaskID = @id AND ActionID = 76", New SqlParameter("@id", intTaskID)))
        Dim dt = MailInHost.Rows("SELECT FileName FROM tbl_ActionAuditAttach WHERE TaskID = @id AND ActionCount = @a ORDER BY SeqNum",
                                 New SqlParameter("@id", intTaskID), New SqlParameter("@a", intActionCount))
        Assert.Equal({"first.log", "second.log"}, dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("FileName"))))
    End Sub

    <Fact>
    Public Sub ReplyToATask_WithAnActionUpdate_SetsTheTasksProgressAndNotes()
        Dim intTaskID = 81011
        MailInHost.Run("INSERT INTO tbl_Actions (TaskID, SiteID, RecordID, RecordTypeID, ActionStatusID) VALUES (@id, 1, 80001, 1, 1)", New SqlParameter("@id", intTaskID))
        ' The body uses the brace markup: PercentComplete and Notes are written to the task. The
        ' notes hold "&" and literal braces "{2 of 3}", which must survive the parsing.
        MailInHost.Deliver(MailInHost.NewMessage("Grace", "grace@navy.example", MailInHost.SupportAddress, "RE: Task [TASK:" & intTaskID & "]",
                                                 "{ActionUpdate}{PercentComplete}50{/PercentComplete}{Notes}Cable & plug replaced {2 of 3}{/Notes}{/ActionUpdate}"))

        TickLicensed()

        Dim rTask = MailInHost.Rows("SELECT PercentComplete, Notes FROM tbl_Actions WHERE TaskID = @id", New SqlParameter("@id", intTaskID)).Rows(0)
        Assert.Equal(50, CInt(rTask("PercentComplete")))
        Assert.Contains("Cable & plug replaced {2 of 3}", CStr(rTask("Notes")))
    End Sub

    <Fact>
    Public Sub XmlMail_CreatesACallFromItsData()
        Dim strSubject = Unique("Logged from the web form")
        ' The brace block follows a plain first line. CheckEmailXML is on, so the queue, priority
        ' and impact come from the data rather than from the To address, which would have picked
        ' the support queue.
        Dim strBody = "Form data follows" & vbCrLf & "{LogCall}{CallData}{SiteID}1{/SiteID}{QueueID}" & MailInHost.BillingQueueID & "{/QueueID}{CallStatusID}1{/CallStatusID}" &
                      "{PriorityID}3{/PriorityID}{ImpactID}2{/ImpactID}{Subject}" & strSubject & "{/Subject}{Description}Printer on fire{/Description}" &
                      "{Email}form@mailin.example{/Email}{FirstName}Web{/FirstName}{LastName}Form{/LastName}{/CallData}{/LogCall}"
        MailInHost.Deliver(MailInHost.NewMessage("Web Form", "form@mailin.example", MailInHost.SupportAddress, "Web form", strBody))

        TickLicensed()

        Dim rCall = CallBySubject(strSubject)
        Assert.Equal(MailInHost.BillingQueueID, CInt(rCall("QueueID")))
        Assert.Equal(3, CInt(rCall("PriorityID")))
        Assert.Equal(2, CInt(rCall("ImpactID")))
        ' The description equals the data value exactly, not the whole mail body.
        Assert.Equal("Printer on fire", rCall("Description"))
        Assert.Equal("Web", rCall("FirstName"))
        Assert.Equal(1, CallAudit(CInt(rCall("CallID")), 20).Rows.Count)
    End Sub

    <Fact>
    Public Sub Attachments_AreStoredWithTheNewCall()
        Dim strSubject = Unique("Screenshot attached")
        Dim msg = MailInHost.NewMessage("Grace", "grace@navy.example", MailInHost.SupportAddress, strSubject, "See the file.")
        ' The stored FileSize must equal this byte count (18), and FileObject must hold these same
        ' bytes.
        Dim bytes = System.Text.Encoding.UTF8.GetBytes("error 42 at line 7")
        Dim builder As New BodyBuilder With {.TextBody = "See the file."}
        builder.Attachments.Add("notes.txt", bytes, New ContentType("text", "plain"))
        msg.Body = builder.ToMessageBody()
        MailInHost.Deliver(msg)

        TickLicensed()

        Dim intCallID = CInt(CallBySubject(strSubject)("CallID"))
        Dim dt = MailInHost.Rows("SELECT * FROM tbl_CallAuditAttach WHERE CallID = @c", New SqlParameter("@c", intCallID))
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal("notes.txt", dt.Rows(0)("FileName"))
        Assert.Equal(bytes.Length, CInt(dt.Rows(0)("FileSize")))
        Assert.Equal(bytes, CType(dt.Rows(0)("FileObject"), Byte()))
    End Sub

    <Fact>
    Public Sub OverImap_NewMail_BecomesACall_AndIsRemovedFromTheMailbox()
        Dim strSubject = Unique("Read over IMAP")
        MailInHost.Deliver(MailInHost.NewMessage("Grace", "grace@navy.example", MailInHost.SupportAddress, strSubject, "Hello over IMAP."))
        MailInHost.Deliver(MailInHost.NewMessage("Grace", "grace@navy.example", MailInHost.SupportAddress, strSubject & " (2)", "Second one."))

        MailInService.Licensed(True)
        ' The IMAP instance reads the same mailbox. Both messages become calls in a single tick.
        _imap.Tick()

        Assert.Equal(MailInHost.SupportQueueID, CInt(CallBySubject(strSubject)("QueueID")))
        CallBySubject(strSubject & " (2)")
        ' Waiting counts over POP3. Zero therefore confirms that the IMAP instance removed the
        ' messages from the shared mailbox.
        Assert.Equal(0, MailInHost.Waiting())
    End Sub

    <Fact>
    Public Sub WithSeveralMailboxes_NewMailGoesToTheQueueOfItsMailbox()
        Dim strSubject = Unique("Mailbox of the billing team")
        MailInHost.Deliver(MailInHost.NewMessage("Grace", "grace@navy.example", MailInHost.SupportAddress, strSubject, "Hello billing."))

        MailInService.Licensed(True)
        ' The multi-mailbox instance ties the mailbox to the Billing queue. The mailbox's queue
        ' wins over the support address in the To header.
        _multi.Tick()

        Assert.Equal(MailInHost.BillingQueueID, CInt(CallBySubject(strSubject)("QueueID")))
        Assert.Equal(0, MailInHost.Waiting())
    End Sub

    <Fact>
    Public Sub WithSeveralMailboxes_MailInTheFirstQueuesMailboxGoesToThatQueue()
        ' QueueID 1, the Service Desk of a new database, is the first row of the queues the service reads
        MailInHost.Run("UPDATE tbl_MailBoxes SET MailboxQueueID = 1")
        Try
            Dim strSubject = Unique("Mailbox of the service desk")
            MailInHost.Deliver(MailInHost.NewMessage("Grace", "grace@navy.example", MailInHost.SupportAddress, strSubject, "Hello desk."))

            MailInService.Licensed(True)
            _multi.Tick()

            ' QueueID 1 is used even though it is the first queue row, so that queue is not
            ' skipped when mailboxes are matched to queues.
            Assert.Equal(1, CInt(CallBySubject(strSubject)("QueueID")))
        Finally
            ' Puts the mailbox back on the Billing queue, which the other multi-mailbox test
            ' expects.
            MailInHost.Run("UPDATE tbl_MailBoxes SET MailboxQueueID = @q", New SqlParameter("@q", MailInHost.BillingQueueID))
        End Try
    End Sub

    <Fact>
    Public Sub ReplyToAnArchivedCall_IsLoggedAsANewCall()
        Dim intCallID = 80010
        ' The call is inserted with status 9, the archived status in this test's name.
        MailInHost.Run("INSERT INTO tbl_Calls (CallID, SiteID, QueueID, CallStatusID, PriorityID, Subject, DueDate, DateEntered) VALUES (@c, 1, 1, 9, 2, 'Archived call', GETDATE(), GETDATE())",
                       New SqlParameter("@c", intCallID))
        MailInHost.Deliver(MailInHost.NewMessage("Grace", "grace@navy.example", MailInHost.SupportAddress, "RE: old issue [CALL:" & intCallID & "]", "Still broken."))

        TickLicensed()

        ' A new call is logged, and its subject no longer carries the old tag in its original
        ' form: the tag reads "[CALL: Archived" plus the ID. The archived call gets no update
        ' audit row, and its status stays 9.
        Dim rCall = CallBySubject("RE: old issue [CALL: Archived" & intCallID & "]")
        Assert.NotEqual(intCallID, CInt(rCall("CallID")))
        Assert.Equal(0, CallAudit(intCallID, 19).Rows.Count)
        Assert.Equal(9, CInt(MailInHost.Scalar("SELECT CallStatusID FROM tbl_Calls WHERE CallID = @c", New SqlParameter("@c", intCallID))))
    End Sub

    <Fact>
    Public Sub AddressOfTwoQueues_GoesToTheDefaultQueue_WithoutOpenConfirmation()
        ' One queue holds the address with a display name and the other holds it bare. Both match
        ' the To address, and with two matches the call goes to the default queue.
        MailInHost.Run("INSERT INTO tbl_Queues (QueueName, QueueStatus, PriorityStart, PrimaryAddress) VALUES ('Shared A', 1, 2, 'Shared <shared@mailin.example>')")
        MailInHost.Run("INSERT INTO tbl_Queues (QueueName, QueueStatus, PriorityStart, PrimaryAddress) VALUES ('Shared B', 1, 2, 'shared@mailin.example')")
        Dim strSubject = Unique("To both queues")
        MailInHost.Deliver(MailInHost.NewMessage("Grace", "grace@navy.example", "shared@mailin.example", strSubject, "Which queue?"))

        TickLicensed()

        Dim rCall = CallBySubject(strSubject)
        ' DefaultQueue is 1, the Service Desk of a new database; its OpenConfirmationOnAutoLog is not set
        Assert.Equal(1, CInt(rCall("QueueID")))
        Assert.Equal(0, CInt(CallAudit(CInt(rCall("CallID")), 21).Rows(0)("SendMail")))
    End Sub

    <Fact>
    Public Sub NewMail_ToNoQueue_WhileTheDefaultQueueIsDisabled_IsNotLogged_AndTheServiceRunsOn()
        ' DefaultQueue is 1, the Service Desk of a new database
        MailInHost.Run("UPDATE tbl_Queues SET QueueStatus = 0 WHERE QueueID = 1")
        Try
            Dim strSubject = Unique("Addressed to no queue")
            MailInHost.Deliver(MailInHost.NewMessage("Grace", "grace@navy.example", "nobody@mailin.example", strSubject, "Anyone?"))

            MailInService.Licensed(True)
            ' The tick must not end in the catch-all error. The message is not logged, but it is
            ' still removed from the mailbox, so it does not come back on every tick.
            Dim strLog = _svc.LogDuring(AddressOf _svc.Tick)

            Assert.DoesNotContain("Unhandled Critical Error", strLog)
            Assert.Equal(0, MailInHost.Rows("SELECT CallID FROM tbl_Calls WHERE Subject = @p", New SqlParameter("@p", strSubject)).Rows.Count)
            Assert.Equal(0, MailInHost.Waiting())
        Finally
            ' Turns queue 1 back on, since other tests rely on it as the default queue.
            MailInHost.Run("UPDATE tbl_Queues SET QueueStatus = 1 WHERE QueueID = 1")
        End Try
    End Sub

    <Fact>
    Public Sub BounceWithoutACallTag_IsDroppedAsJunk()
        Dim strSubject = Unique("Undeliverable: your message")
        ' This is a bounce-like message from a postmaster sender with no call tag. It produces no
        ' call and is deleted.
        MailInHost.Deliver(MailInHost.NewMessage("Mail System", "postmaster@mailin.example", MailInHost.SupportAddress, strSubject, "Delivery failed."))

        TickLicensed()

        Assert.Equal(0, MailInHost.Rows("SELECT CallID FROM tbl_Calls WHERE Subject = @p", New SqlParameter("@p", strSubject)).Rows.Count)
        Assert.Equal(0, MailInHost.Waiting())
    End Sub

    <Fact>
    Public Sub NewMail_InAQueueWorkingEveryDay_IsDueAfterItsWorkingMinutes_WeekendIncluded()
        ' the support queue works 00:00-23:59 on every day (OnlyWeekdays 0): seven working days are seven days
        MailInHost.Run("INSERT INTO tbl_QueueDueDates (QueueID, PriorityID, NumMins, AbsoluteMins) VALUES (@q, 2, 7 * 1439, 0)", New SqlParameter("@q", MailInHost.SupportQueueID))
        Try
            Dim strSubject = Unique("Due in a week")
            MailInHost.Deliver(MailInHost.NewMessage("Grace", "grace@navy.example", MailInHost.SupportAddress, strSubject, "No rush."))

            TickLicensed()

            Dim rCall = CallBySubject(strSubject)
            Dim dblDays = (CDate(rCall("DueDate")) - CDate(rCall("DateEntered"))).TotalDays
            ' The range allows for the minute missing from each working day and for the time the
            ' tick takes.
            Assert.InRange(dblDays, 6.9, 7.1)
        Finally
            MailInHost.Run("DELETE FROM tbl_QueueDueDates WHERE QueueID = @q AND PriorityID = 2", New SqlParameter("@q", MailInHost.SupportQueueID))
        End Try
    End Sub

    <Fact>
    Public Sub EveryTick_WritesTheHeartbeat()
        ' Clears the heartbeat first, so a value found afterwards must have been written by this
        ' tick.
        MailInHost.Run("UPDATE tbl_ServiceState SET DalvaRia = NULL WHERE RecID = 1")

        TickLicensed()

        Dim datStamp = CDate(MailInHost.Scalar("SELECT DalvaRia FROM tbl_ServiceState WHERE RecID = 1"))
        ' A five-minute tolerance either way allows for clock differences between the test process
        ' and the database.
        Assert.True(Math.Abs((Now - datStamp).TotalMinutes) < 5)
    End Sub

End Class
