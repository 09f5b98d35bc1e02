' The jobs of 012 obnoTia: rows put into the database, one timer tick of the service, then the mails the local SMTP
' server took and the rows the service changed. Each test switches the EasyMail stand-in to licensed itself.
<Collection("MailOut")>
Public Class ObnoTiaTests

    ''' <summary>
    ''' Tests the mail-out service end to end. Each test writes rows through the MailOutHost
    ''' helpers, runs one or two ticks of the shared service held in _svc, then checks the mails the
    ''' local SMTP server received and the rows the tick changed. The database, the mailboxes and
    ''' the queue's settings are shared by every test in the "MailOut" collection. Subjects are
    ''' therefore made unique, mail counts are taken before a tick where a subject repeats, and
    ''' tests that change watcher lists or SendMail flags undo them afterwards. The licence must be
    ''' switched on before each tick.
    ''' </summary>
    Private ReadOnly _svc As ObnoTiaService

    ''' <summary>
    ''' The host reaches the constructor as the "MailOut" collection fixture, so every test class in
    ''' the collection drives this same service instance.
    ''' </summary>
    Public Sub New(host As MailOutHost)
        _svc = host.ObnoTia
    End Sub

    ''' <summary>
    ''' The "N" format gives 32 hex digits without hyphens, and the first eight are appended, e.g.
    ''' "Task assigned 3f9a0c1b". Mails are looked up by subject, so the suffix keeps a test from
    ''' counting mails left by other tests or earlier runs.
    ''' </summary>
    Private Shared Function Unique(strText As String) As String
        Return strText & " " & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ''' <summary>
    ''' The licence flag is set again before every tick because the unlicensed test switches it off
    ''' and nothing else switches it back on.
    ''' </summary>
    Private Sub TickLicensed()
        MailOutHost.Licensed(True)
        _svc.Tick()
    End Sub

    ''' <summary>A call in the tests' queue, requested by requestor@localhost.</summary>
    Private Shared Function NewCall(strSubject As String, Optional dueDate As Object = Nothing) As Integer
        ' CallID is supplied by the insert, so the next number is worked out here. ISNULL turns
        ' the NULL MAX of an empty table into 0, so the first call gets 1.
        Dim intCallID = CInt(MailOutHost.Scalar("SELECT ISNULL(MAX(CallID), 0) + 1 FROM tbl_Calls"))
        ' Two-argument If keeps dueDate unless it is Nothing, so calls fall due two days ahead by
        ' default. The due-date test passes a time ten minutes in the past instead.
        MailOutHost.Run("INSERT INTO tbl_Calls (CallID, QueueID, SiteID, CallStatusID, Subject, Description, Email, FirstName, LastName, DateEntered, DueDate, UserID, GroupID, PriorityID) " &
            "VALUES (@id, @q, 1, 1, @s, 'Description', @e, 'Rita', 'Requestor', GETDATE(), @d, 0, 1, 2)",
            New SqlParameter("@id", intCallID), New SqlParameter("@q", MailOutHost.QueueID), New SqlParameter("@s", strSubject),
            New SqlParameter("@e", MailOutHost.Address("requestor")), New SqlParameter("@d", If(dueDate, DateTime.Now.AddDays(2))))
        ' Returned so tests can attach watchers, audit rows and tasks to the new call.
        Return intCallID
    End Function

    ''' <summary>An audit row of a record waiting for the mailer (SendMail = 1); returns its ActionCount.</summary>
    Private Shared Function NewAudit(strTable As String, strIDColumn As String, intID As Integer, intActionID As Integer, strSubject As String, strNotes As String,
                                     Optional strMailCc As String = "", Optional strMailTo As String = "", Optional intRecordTypeID As Integer = 0, Optional intRecordID As Integer = 0) As Integer
        ' The same MAX + 1 numbering is used for ActionCount. The helper serves every audit table,
        ' and table and column names cannot be SQL parameters, so they are concatenated into the
        ' text.
        Dim intCount = CInt(MailOutHost.Scalar("SELECT ISNULL(MAX(ActionCount), 0) + 1 FROM " & strTable))
        ' SendMail = 1 marks the row as waiting for the mail pass. RecordTypeID and RecordID are
        ' written only when a record type is given, as the task audit test does. The @rt and @r
        ' parameters are passed either way.
        MailOutHost.Run("INSERT INTO " & strTable & " (ActionCount, " & strIDColumn & ", ActionID, ActionDate, PerformedOn, UserID, Description, Subject, Notes, MailTo, MailCc, SendMail" &
            If(intRecordTypeID <> 0, ", RecordTypeID, RecordID", "") & ") VALUES (@n, @id, @a, GETDATE(), GETDATE(), 0, 'Test', @s, @t, @to, @cc, 1" &
            If(intRecordTypeID <> 0, ", @rt, @r", "") & ")",
            New SqlParameter("@n", intCount), New SqlParameter("@id", intID), New SqlParameter("@a", intActionID),
            New SqlParameter("@s", strSubject), New SqlParameter("@t", strNotes), New SqlParameter("@to", strMailTo), New SqlParameter("@cc", strMailCc),
            New SqlParameter("@rt", intRecordTypeID), New SqlParameter("@r", intRecordID))
        ' Tests keep this ActionCount to read the row's SendMail flag back after the tick.
        Return intCount
    End Function

    ''' <summary>
    ''' Used for the task, problem, change request and approval-log keys, which are also inserted
    ''' with explicit IDs. An empty table yields 1.
    ''' </summary>
    Private Shared Function NextID(strTable As String, strIDColumn As String) As Integer
        Return CInt(MailOutHost.Scalar("SELECT ISNULL(MAX(" & strIDColumn & "), 0) + 1 FROM " & strTable))
    End Function

    ''' <summary>
    ''' After a successful mail pass the service sets this to 0. Tests compare with 0 to show the
    ''' row will not be sent again.
    ''' </summary>
    Private Shared Function SendMailFlag(strTable As String, intActionCount As Integer) As Integer
        Return CInt(MailOutHost.Scalar("SELECT SendMail FROM " & strTable & " WHERE ActionCount = @n", New SqlParameter("@n", intActionCount)))
    End Function

    ''' <summary>
    ''' One call audit row with action 21 should reach both the requestor and the call's watcher.
    ''' Action 21 is flagged with Watchers = 1, and the queue's call-watcher subject and message
    ''' supply the watcher's mail.
    ''' </summary>
    <Fact>
    Public Sub CallAuditRow_IsMailedToTheRequestorAndTheCallWatchers_AndItsFlagCleared()
        Dim strSubject = Unique("Your call is logged")
        Dim intCallID = NewCall(strSubject)
        MailOutHost.Run("INSERT INTO tbl_CallWatchers (CallID, Email) VALUES (@c, @e)", New SqlParameter("@c", intCallID), New SqlParameter("@e", MailOutHost.Address("watcher")))
        ' Delete-then-insert leaves exactly one action 21 row with Watchers = 1, however earlier
        ' tests or runs left that table.
        MailOutHost.Run("DELETE FROM tbl_SystemActions WHERE ActionID = 21; INSERT INTO tbl_SystemActions (ActionID, ActionName, Watchers) VALUES (21, 'Open Confirmation', 1)")
        MailOutHost.Run("UPDATE tbl_Queues SET CWSubject = 'Watched call updated', CWMessage = 'A call you watch was updated.' WHERE QueueID = @q", New SqlParameter("@q", MailOutHost.QueueID))
        Dim intCount = NewAudit("tbl_CallAudit", "CallID", intCallID, 21, strSubject, "We have logged your request.")

        TickLicensed()

        Dim mails = MailOutHost.Mails("requestor", strSubject)
        Assert.Equal(1, mails.Count)
        ' The sender is the queue's address, not the address on the call.
        Assert.Equal(MailOutHost.QueueAddress, mails(0).From.Mailboxes.First().Address)
        Assert.Contains("We have logged your request.", mails(0).HtmlBody)
        ' The watcher's mail carries the queue's CWSubject rather than the audit row's subject.
        Assert.Equal(1, MailOutHost.Mails("watcher", "Watched call updated").Count)
        Assert.Equal(0, SendMailFlag("tbl_CallAudit", intCount))
    End Sub

    ''' <summary>
    ''' A refused recipient makes the service log the failure and write an action 19 audit row on
    ''' the same call, copying the failed row's subject and notes.
    ''' </summary>
    <Fact>
    Public Sub CallAuditRow_WhoseDeliveryFails_WritesTheMailDeliveryErrorRow()
        Dim strSubject = Unique("Undeliverable update")
        Dim intCallID = NewCall(strSubject)
        ' the local SMTP server refuses this mailbox
        Dim intCount = NewAudit("tbl_CallAudit", "CallID", intCallID, 21, strSubject, "Update text.", "nobody-here@localhost")

        ' LogDuring runs the given tick and returns the log text written meanwhile, so the
        ' assertions see only this tick's lines.
        Dim strLog = _svc.LogDuring(AddressOf TickLicensed)

        Assert.Contains("About To Log Mail Delivery Failure For Action Count: " & intCount, strLog)
        Dim dt = MailOutHost.Rows("SELECT * FROM tbl_CallAudit WHERE CallID = @c AND ActionID = 19", New SqlParameter("@c", intCallID))
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal(strSubject, dt.Rows(0)("Subject"))
        Assert.Contains("Update text.", CStr(dt.Rows(0)("Notes")))
        ' The requestor's mailbox stays empty, so the message was not delivered to the remaining
        ' recipient either.
        Assert.Equal(0, MailOutHost.Mails("requestor", strSubject).Count)
    End Sub

    ''' <summary>
    ''' Every queue watcher gets the queue's QW template once. The "&amp;" in the message must
    ''' arrive as a single "&amp;amp;", not "&amp;amp;amp;" and not a raw "&amp;".
    ''' </summary>
    <Fact>
    Public Sub CallAuditRow_OfAWatchedAction_MailsEachQueueWatcherTheTemplateEscapedOnce()
        Dim strSubject = Unique("Queue watchers told")
        MailOutHost.Run("DELETE FROM tbl_SystemActions WHERE ActionID = 21; INSERT INTO tbl_SystemActions (ActionID, ActionName, Watchers) VALUES (21, 'Open Confirmation', 1)")
        ' QWSubject is the unique subject, so the assertions match these mails even though the
        ' audit row's own subject, "Call logged", repeats across runs.
        MailOutHost.Run("UPDATE tbl_Queues SET QWSubject = @s, QWMessage = 'Fish & chips' WHERE QueueID = @q", New SqlParameter("@s", strSubject), New SqlParameter("@q", MailOutHost.QueueID))
        For Each strUser In {"watcher", "queuewatch"}
            MailOutHost.Run("INSERT INTO tbl_QueueWatchers (QueueID, Email) VALUES (@q, @e)", New SqlParameter("@q", MailOutHost.QueueID), New SqlParameter("@e", MailOutHost.Address(strUser)))
        Next
        NewAudit("tbl_CallAudit", "CallID", NewCall(Unique("Watched queue")), 21, "Call logged", "Logged.")

        TickLicensed()
        ' The watchers are removed straight after the tick, before any assertion can fail. This
        ' keeps them from receiving queue mails in later tests.
        MailOutHost.Run("DELETE FROM tbl_QueueWatchers WHERE QueueID = @q", New SqlParameter("@q", MailOutHost.QueueID))

        For Each strUser In {"watcher", "queuewatch"}
            ' Single() fails on zero or on two mails, so this checks one mail per watcher as well
            ' as the escaping.
            Assert.Contains("Fish &amp; chips", MailOutHost.Mails(strUser, strSubject).Single().HtmlBody)
        Next
    End Sub

    ''' <summary>
    ''' Action 80 sends the call as an attachment named Fax.htm. The folder the service makes under
    ''' TempFolder for it must be gone after the tick.
    ''' </summary>
    <Fact>
    Public Sub CallFaxRow_IsSentAsFaxHtm_AndItsTemporaryFolderRemoved()
        Dim strSubject = Unique("Fax of the call")
        ' TempFolder is shared with other files and folders, so the test compares folder counts
        ' before and after rather than expecting an empty folder.
        Dim intFolders = Directory.GetDirectories(MailOutHost.TempFolder).Length
        ' MailTo holds the bare name "requestor", and the mail is still expected in that mailbox.
        Dim intCount = NewAudit("tbl_CallAudit", "CallID", NewCall(strSubject), 80, strSubject, "Fax text.", strMailTo:="requestor")

        TickLicensed()

        Assert.Equal("Fax.htm", MailOutHost.Mails("requestor", strSubject).Single().Attachments.Single().ContentDisposition.FileName)
        Assert.Equal(intFolders, Directory.GetDirectories(MailOutHost.TempFolder).Length)
        Assert.Equal(0, SendMailFlag("tbl_CallAudit", intCount))
    End Sub

    ''' <summary>
    ''' A custom row (action -1) with an empty MailTo is sent to the error mailbox. Its subject is
    ''' prefixed "No To: Address Specified - ", and the row's flag is still cleared.
    ''' </summary>
    <Fact>
    Public Sub CustomCallAuditRow_WithoutMailTo_GoesToTheErrorAddress_WithTheSubjectMarked()
        Dim strSubject = Unique("Custom notice")
        Dim intCount = NewAudit("tbl_CallAudit", "CallID", NewCall(strSubject), -1, strSubject, "Custom text.")
        ' NewAudit has no MailFrom column, so the sender is set in a second statement before the
        ' tick.
        MailOutHost.Run("UPDATE tbl_CallAudit SET MailFrom = @f WHERE ActionCount = @n", New SqlParameter("@f", MailOutHost.QueueAddress), New SqlParameter("@n", intCount))

        TickLicensed()

        Assert.Equal(1, MailOutHost.Mails("errors", "No To: Address Specified - " & strSubject).Count)
        Assert.Equal(0, SendMailFlag("tbl_CallAudit", intCount))
    End Sub

    ''' <summary>
    ''' Without a licence the tick sends nothing and logs EasyMail's licence error.
    ''' </summary>
    <Fact>
    Public Sub WithoutTheEasyMailLicence_NothingIsSent_AndTheFailureIsLogged()
        Dim strSubject = Unique("Unlicensed")
        Dim intCallID = NewCall(strSubject)
        Dim intCount = NewAudit("tbl_CallAudit", "CallID", intCallID, 21, strSubject, "Some notes.")
        MailOutHost.Licensed(False)

        ' Tick is called directly, because TickLicensed would switch the licence back on.
        Dim strLog = _svc.LogDuring(AddressOf _svc.Tick)

        Assert.Contains("EasyMail SMTP: the license key is not valid.", strLog)
        Assert.Equal(0, MailOutHost.Mails("requestor", strSubject).Count)
        ' The row is still pending after this tick, so its flag is cleared here. Otherwise the
        ' next licensed tick in another test would mail it.
        MailOutHost.Run("UPDATE tbl_CallAudit SET SendMail = 0 WHERE CallID = @c", New SqlParameter("@c", intCallID))
    End Sub

    ''' <summary>
    ''' Task audit rows live in tbl_ActionAudit keyed by TaskID. Action 86 goes to the row's MailTo,
    ''' here the manager also named as the task's assignee.
    ''' </summary>
    <Fact>
    Public Sub TaskAuditRow_IsMailedToItsAddressee_AndItsFlagCleared()
        Dim strSubject = Unique("Task assigned")
        Dim intCallID = NewCall(strSubject)
        Dim intTaskID = NextID("tbl_Actions", "TaskID")
        MailOutHost.Run("INSERT INTO tbl_Actions (TaskID, CallID, RecordID, RecordTypeID, ActionTitle, ActionStatusID, AssignedToEmail, SiteID, DateEntered) VALUES (@t, @c, @c, 1, @s, 1, @e, 1, GETDATE())",
                        New SqlParameter("@t", intTaskID), New SqlParameter("@c", intCallID), New SqlParameter("@s", strSubject), New SqlParameter("@e", MailOutHost.Address("manager")))
        ' RecordTypeID 1 and RecordID tie the audit row to the call, matching the task row's own
        ' RecordTypeID and RecordID.
        Dim intCount = NewAudit("tbl_ActionAudit", "TaskID", intTaskID, 86, strSubject, "Please do this task.", strMailTo:=MailOutHost.Address("manager"), intRecordTypeID:=1, intRecordID:=intCallID)

        TickLicensed()

        Dim mails = MailOutHost.Mails("manager", strSubject)
        Assert.Equal(1, mails.Count)
        Assert.Contains("Please do this task.", mails(0).HtmlBody)
        Assert.Equal(0, SendMailFlag("tbl_ActionAudit", intCount))
    End Sub

    ''' <summary>
    ''' Problem audit rows (action 128) go to the problem's Email, since no MailTo is given.
    ''' </summary>
    <Fact>
    Public Sub ProblemAuditRow_IsMailedToTheRequestor_AndItsFlagCleared()
        Dim strSubject = Unique("Problem logged")
        Dim intProblemID = NextID("tbl_Problems", "ProblemID")
        MailOutHost.Run("INSERT INTO tbl_Problems (ProblemID, QueueID, ProblemStatusID, Subject, Email, FirstName, LastName, DateEntered, UserID, GroupID) VALUES (@p, @q, 1, @s, @e, 'Rita', 'Requestor', GETDATE(), 0, 1)",
                        New SqlParameter("@p", intProblemID), New SqlParameter("@q", MailOutHost.QueueID), New SqlParameter("@s", strSubject), New SqlParameter("@e", MailOutHost.Address("requestor")))
        Dim intCount = NewAudit("tbl_ProblemAudit", "ProblemID", intProblemID, 128, strSubject, "Your problem record is open.")

        TickLicensed()

        Dim mails = MailOutHost.Mails("requestor", strSubject)
        Assert.Equal(1, mails.Count)
        Assert.Contains("Your problem record is open.", mails(0).HtmlBody)
        Assert.Equal(0, SendMailFlag("tbl_ProblemAudit", intCount))
    End Sub

    ''' <summary>
    ''' Change request audit rows (action 237) likewise go to the request's Email.
    ''' </summary>
    <Fact>
    Public Sub ChangeRequestAuditRow_IsMailedToTheRequestor_AndItsFlagCleared()
        Dim strSubject = Unique("Change request logged")
        Dim intChangeRequestID = NextID("tbl_ChangeRequests", "ChangeRequestID")
        MailOutHost.Run("INSERT INTO tbl_ChangeRequests (ChangeRequestID, QueueID, ChangeRequestStatusID, ApprovalStatusID, Subject, Email, FirstName, LastName, DateEntered, UserID, GroupID) VALUES (@r, @q, 1, 0, @s, @e, 'Rita', 'Requestor', GETDATE(), 0, 1)",
                        New SqlParameter("@r", intChangeRequestID), New SqlParameter("@q", MailOutHost.QueueID), New SqlParameter("@s", strSubject), New SqlParameter("@e", MailOutHost.Address("requestor")))
        Dim intCount = NewAudit("tbl_ChangeRequestAudit", "ChangeRequestID", intChangeRequestID, 237, strSubject, "Your change request is open.")

        TickLicensed()

        Dim mails = MailOutHost.Mails("requestor", strSubject)
        Assert.Equal(1, mails.Count)
        Assert.Contains("Your change request is open.", mails(0).HtmlBody)
        Assert.Equal(0, SendMailFlag("tbl_ChangeRequestAudit", intCount))
    End Sub

    ''' <summary>
    ''' Action 248 does not fall back to the request's Email. With no MailTo it goes to the error
    ''' mailbox under the marked subject.
    ''' </summary>
    <Fact>
    Public Sub ChangeRequestEmailedToClient_WithoutMailTo_GoesToTheErrorAddress()
        Dim strSubject = Unique("Change request sent")
        Dim intChangeRequestID = NextID("tbl_ChangeRequests", "ChangeRequestID")
        MailOutHost.Run("INSERT INTO tbl_ChangeRequests (ChangeRequestID, QueueID, ChangeRequestStatusID, ApprovalStatusID, Subject, Email, DateEntered, UserID, GroupID) VALUES (@r, @q, 1, 0, @s, @e, GETDATE(), 0, 1)",
                        New SqlParameter("@r", intChangeRequestID), New SqlParameter("@q", MailOutHost.QueueID), New SqlParameter("@s", strSubject), New SqlParameter("@e", MailOutHost.Address("requestor")))
        Dim intCount = NewAudit("tbl_ChangeRequestAudit", "ChangeRequestID", intChangeRequestID, 248, strSubject, "Your change request, as sent.")
        ' NewAudit writes an empty string, so MailTo is set to NULL here. This shows NULL is
        ' handled like the empty MailTo of the custom-row test.
        MailOutHost.Run("UPDATE tbl_ChangeRequestAudit SET MailTo = NULL WHERE ActionCount = @n", New SqlParameter("@n", intCount))

        TickLicensed()

        Assert.Equal(1, MailOutHost.Mails("errors", "No To: Address Specified - " & strSubject).Count)
        Assert.Equal(0, SendMailFlag("tbl_ChangeRequestAudit", intCount))
    End Sub

    ''' <summary>
    ''' Creates a pending change request (ApprovalStatusID 2, MinNumApprovers '0') with one
    ''' mandatory approval-log row per status passed. Passing 1, 3 gives SeqNum 1 with status 1 and
    ''' SeqNum 2 with status 3, both for the approver mailbox. The tests read 1 as approved, 3 as
    ''' rejected, 0 as still waiting and 4 as waiting to be notified.
    ''' </summary>
    Private Shared Function NewChangeRequestForApproval(strSubject As String, ParamArray approvers() As Integer) As Integer
        Dim intChangeRequestID = NextID("tbl_ChangeRequests", "ChangeRequestID")
        MailOutHost.Run("INSERT INTO tbl_ChangeRequests (ChangeRequestID, QueueID, ChangeRequestStatusID, ApprovalStatusID, PolicyID, PolicyType, MinNumApprovers, Subject, Email, DateEntered, UserID, GroupID) " &
                        "VALUES (@r, @q, 1, 2, 1, 1, '0', @s, @e, GETDATE(), 0, 1)",
                        New SqlParameter("@r", intChangeRequestID), New SqlParameter("@q", MailOutHost.QueueID), New SqlParameter("@s", strSubject), New SqlParameter("@e", MailOutHost.Address("requestor")))
        For i = 0 To approvers.Length - 1
            ' ApprovalLogID is computed for each row inside the loop, so each insert sees the row
            ' written before it.
            MailOutHost.Run("INSERT INTO tbl_ChangeRequestApprovalLog (ApprovalLogID, ChangeRequestID, SeqNum, FirstName, LastName, Email, IsMandatory, ApprovalStatusID, DateEntered) " &
                            "VALUES (@id, @r, @n, 'Ann', 'Approver', @e, 1, @st, GETDATE())",
                            New SqlParameter("@id", NextID("tbl_ChangeRequestApprovalLog", "ApprovalLogID")), New SqlParameter("@r", intChangeRequestID), New SqlParameter("@n", i + 1),
                            New SqlParameter("@e", MailOutHost.Address("approver")), New SqlParameter("@st", approvers(i)))
        Next
        Return intChangeRequestID
    End Function

    Private Shared Function ChangeRequestRow(intChangeRequestID As Integer) As DataRow
        ' Rows(0) throws if the request is missing, which fails the test at that point.
        Return MailOutHost.Rows("SELECT * FROM tbl_ChangeRequests WHERE ChangeRequestID = @r", New SqlParameter("@r", intChangeRequestID)).Rows(0)
    End Function

    <Fact>
    Public Sub ChangeRequest_WhoseApproversAllApproved_IsSetApproved()
        ' Two approvals with MinNumApprovers '0'.
        Dim intChangeRequestID = NewChangeRequestForApproval(Unique("Upgrade the switch"), 1, 1)
        ' three approvals where two are needed
        Dim intMoreThanEnoughID = NewChangeRequestForApproval(Unique("Upgrade the router"), 1, 1, 1)
        ' Three approvals against a minimum of two must also end approved.
        MailOutHost.Run("UPDATE tbl_ChangeRequests SET MinNumApprovers = '2' WHERE ChangeRequestID = @r", New SqlParameter("@r", intMoreThanEnoughID))

        TickLicensed()

        Dim r = ChangeRequestRow(intChangeRequestID)
        Assert.Equal(1, CInt(r("ApprovalStatusID")))
        ' The decision date is filled in when the request is decided.
        Assert.False(IsDBNull(r("PolicyDecisionCompletedDate")))
        Assert.Equal(1, CInt(ChangeRequestRow(intMoreThanEnoughID)("ApprovalStatusID")))
    End Sub

    <Fact>
    Public Sub ChangeRequest_WithARejection_IsSetRejected()
        ' One approval and one rejection. The rejection decides it, and the request becomes 3.
        Dim intChangeRequestID = NewChangeRequestForApproval(Unique("Replace the firewall"), 1, 3)

        TickLicensed()

        Assert.Equal(3, CInt(ChangeRequestRow(intChangeRequestID)("ApprovalStatusID")))
    End Sub

    <Fact>
    Public Sub ChangeRequest_StillWaitingForAnApprover_StaysPending()
        ' With the second approver at 0, the tick must neither approve nor reject.
        Dim intChangeRequestID = NewChangeRequestForApproval(Unique("Move the server room"), 1, 0)

        TickLicensed()

        Dim r = ChangeRequestRow(intChangeRequestID)
        Assert.Equal(2, CInt(r("ApprovalStatusID")))
        Assert.True(IsDBNull(r("PolicyDecisionCompletedDate")))
    End Sub

    ''' <summary>
    ''' The first tick writes an action 259 audit row to the approver, built from the queue's
    ''' approver template, and moves that log row from 4 to 2. The request itself stays pending. The
    ''' second tick's mail pass then sends the row.
    ''' </summary>
    <Fact>
    Public Sub ChangeRequest_WithAnApproverToNotify_WritesTheApproverNotification_AndMarksTheApproverNotified()
        MailOutHost.Run("UPDATE tbl_Queues SET ChangeRequestApproverNotificationSubject = 'Approval needed', ChangeRequestApproverNotificationMessage = 'Dear [APPROVERFIRSTNAME], please decide.' WHERE QueueID = @q",
                        New SqlParameter("@q", MailOutHost.QueueID))
        ' status 4: this approver is still to be notified
        Dim intChangeRequestID = NewChangeRequestForApproval(Unique("New printer fleet"), 1, 4)
        ' Counted first because "Approval needed" is not unique, so mails from earlier runs may
        ' already be in the mailbox.
        Dim intMailed = MailOutHost.Mails("approver", "Approval needed").Count

        TickLicensed()

        Dim dt = MailOutHost.Rows("SELECT * FROM tbl_ChangeRequestAudit WHERE ChangeRequestID = @r AND ActionID = 259", New SqlParameter("@r", intChangeRequestID))
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal(MailOutHost.Address("approver"), dt.Rows(0)("MailTo"))
        Assert.Equal("Approval needed", dt.Rows(0)("Subject"))
        ' [APPROVERFIRSTNAME] is filled from the FirstName of the approval-log row, not the
        ' requestor's.
        Assert.Equal("Dear Ann, please decide.", dt.Rows(0)("Notes"))
        Assert.Equal(2, CInt(MailOutHost.Scalar("SELECT ApprovalStatusID FROM tbl_ChangeRequestApprovalLog WHERE ChangeRequestID = @r AND SeqNum = 2", New SqlParameter("@r", intChangeRequestID))))
        Assert.Equal(2, CInt(ChangeRequestRow(intChangeRequestID)("ApprovalStatusID")))

        ' the mail pass of the next tick sends it to the approver and clears it
        TickLicensed()
        ' The flag is cleared by the second tick's mail pass.
        Assert.Equal(0, CInt(MailOutHost.Scalar("SELECT SendMail FROM tbl_ChangeRequestAudit WHERE ChangeRequestID = @r AND ActionID = 259", New SqlParameter("@r", intChangeRequestID))))
        Dim mails = MailOutHost.Mails("approver", "Approval needed")
        Assert.Equal(intMailed + 1, mails.Count)
        Assert.Contains(mails, Function(m) m.HtmlBody.Contains("Dear Ann, please decide.") AndAlso m.From.Mailboxes.First().Address = MailOutHost.QueueAddress)
    End Sub

    ''' <summary>
    ''' One call is three hours overdue and the other is due in seven days. Under level 1 with
    ''' AlertTime '30', only the overdue call has Trigger1 set and gets a notice. Two ticks still
    ''' give a single audit row and a single mail, so an escalation is not repeated.
    ''' </summary>
    <Fact>
    Public Sub CallPastItsSLA_IsEscalatedOnce_AndTheManagerIsMailed()
        ' level 1 of the queue's escalations: calls due within 30 minutes or overdue, to the manager
        MailOutHost.Run("DELETE FROM tbl_QueueEscalations WHERE QueueID = @q; INSERT INTO tbl_QueueEscalations (QueueID, AlertTime, EscalationLevel, Recipients) VALUES (@q, '30', 1, @r)",
                        New SqlParameter("@q", MailOutHost.QueueID), New SqlParameter("@r", MailOutHost.Address("manager")))
        ' [SUBJECT] is replaced by the call's subject, which CallDetails saves from Problem. That
        ' is why the mail is looked up as "Escalation: " plus strSubject.
        MailOutHost.Run("UPDATE tbl_Queues SET ESubject = 'Escalation: [SUBJECT]' WHERE QueueID = @q", New SqlParameter("@q", MailOutHost.QueueID))
        ' both calls saved as the pages and services save a new call: by number and CallDetails
        Dim oSystemTools As New SystemTools With {.ConnectionString = MailOutHost.ConnectionString}
        Dim strSubject = Unique("Overdue call")
        Dim intCallID = oSystemTools.Get_NewCall(False), intLaterCallID = oSystemTools.Get_NewCall(False)
        For Each c In {New CallDetails With {.CallID = intCallID, .Problem = strSubject, .DueDate = DateTime.Now.AddHours(-3)},
                       New CallDetails With {.CallID = intLaterCallID, .Problem = Unique("Call due next week"), .DueDate = DateTime.Now.AddDays(7)}}
            c.ConnectionString = MailOutHost.ConnectionString
            c.QueueID = MailOutHost.QueueID : c.SiteID = 1 : c.CallStatusID = 1 : c.DateEntered = DateTime.Now
            Assert.True(c.SetCallDetails())
        Next

        ' The first tick's log is kept to check the escalation pass ran. The second tick must not
        ' escalate again.
        Dim strLog = _svc.LogDuring(AddressOf TickLicensed)
        TickLicensed()

        Assert.Contains("Checking Calls for Escalation Alerts - Enabled", strLog)
        Assert.Equal(1, CInt(MailOutHost.Scalar("SELECT Trigger1 FROM tbl_CallEscalations WHERE CallID = @c", New SqlParameter("@c", intCallID))))
        Assert.Equal(0, CInt(MailOutHost.Scalar("SELECT Trigger1 FROM tbl_CallEscalations WHERE CallID = @c", New SqlParameter("@c", intLaterCallID))))
        ' one notice in the call's history (29, mailed to its MailTo), sent and in the manager's mailbox once
        Dim dt = MailOutHost.Rows("SELECT * FROM tbl_CallAudit WHERE CallID = @c AND ActionID = 29", New SqlParameter("@c", intCallID))
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal(MailOutHost.Address("manager"), dt.Rows(0)("MailTo"))
        Assert.Equal(0, CInt(dt.Rows(0)("SendMail")))
        Dim mails = MailOutHost.Mails("manager", "Escalation: " & strSubject)
        Assert.Equal(1, mails.Count)
        Assert.Contains("This call has passed its SLA.", mails(0).HtmlBody)
    End Sub

    ''' <summary>
    ''' Trigger 1 was due an hour ago and trigger 2 is due tomorrow. After two ticks only
    ''' TriggerStatus1 is 1, and one action 75 notice has been written and mailed to Recipients1.
    ''' </summary>
    <Fact>
    Public Sub TaskPastItsEscalationTime_IsEscalated_AndTheManagerIsMailed()
        MailOutHost.Run("UPDATE tbl_Queues SET AENSubject = 'Task overdue: [SUBJECT]', AENMessage = 'A task has reached its escalation time.' WHERE QueueID = @q", New SqlParameter("@q", MailOutHost.QueueID))
        Dim strSubject = Unique("Call with a late task")
        Dim intCallID = NewCall(strSubject)
        Dim intTaskID = NextID("tbl_Actions", "TaskID")
        ' The task's title is "Late task", yet the mail subject below uses the call's subject.
        ' [SUBJECT] in AENSubject therefore takes the call's subject, not the task's title.
        MailOutHost.Run("INSERT INTO tbl_Actions (TaskID, CallID, RecordID, RecordTypeID, ActionTitle, ActionStatusID, SiteID, DateEntered) VALUES (@t, @c, @c, 1, 'Late task', 2, 1, GETDATE())",
                        New SqlParameter("@t", intTaskID), New SqlParameter("@c", intCallID))
        MailOutHost.Run("INSERT INTO tbl_ActionEscalations (TaskID, Trigger1, Recipients1, TriggerStatus1, Trigger2, Recipients2, TriggerStatus2) VALUES (@t, @d1, @r, 0, @d2, @r, 0)",
                        New SqlParameter("@t", intTaskID), New SqlParameter("@d1", DateTime.Now.AddHours(-1)), New SqlParameter("@d2", DateTime.Now.AddDays(1)),
                        New SqlParameter("@r", MailOutHost.Address("manager")))

        Dim strLog = _svc.LogDuring(AddressOf TickLicensed)
        TickLicensed()

        Assert.Contains("Checking Tasks for Escalation Alerts - Enabled", strLog)
        Dim r = MailOutHost.Rows("SELECT TriggerStatus1, TriggerStatus2 FROM tbl_ActionEscalations WHERE TaskID = @t", New SqlParameter("@t", intTaskID)).Rows(0)
        Assert.Equal(1, CInt(r("TriggerStatus1")))
        Assert.Equal(0, CInt(r("TriggerStatus2")))
        ' one notice (75, a task's escalation notification), sent and in the manager's mailbox
        Dim dt = MailOutHost.Rows("SELECT * FROM tbl_ActionAudit WHERE TaskID = @t AND ActionID = 75", New SqlParameter("@t", intTaskID))
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal(MailOutHost.Address("manager"), dt.Rows(0)("MailTo"))
        Assert.Equal(0, CInt(dt.Rows(0)("SendMail")))
        Dim mails = MailOutHost.Mails("manager", "Task overdue: " & strSubject)
        Assert.Equal(1, mails.Count)
        Assert.Contains("A task has reached its escalation time.", mails(0).HtmlBody)
    End Sub

    <Fact>
    Public Sub CallPastItsDueDate_RaisesTheDueDateAlert_MailedToTheQueuesSecondaryAddress()
        MailOutHost.Run("UPDATE tbl_Queues SET SecondaryAddress = @a, DDSubject = 'Due date passed', DDMessage = 'A call in your queue is past its due date.' WHERE QueueID = @q",
                        New SqlParameter("@a", MailOutHost.Address("queuewatch")), New SqlParameter("@q", MailOutHost.QueueID))
        Dim intCallID = NewCall(Unique("Late call"), DateTime.Now.AddMinutes(-10))
        ' The subject is shared by any late call in the queue, so the test only asks for more
        ' mails than before rather than an exact count.
        Dim intBefore = MailOutHost.Mails("queuewatch", "Due date passed").Count

        TickLicensed()

        Assert.Equal(1, CInt(MailOutHost.Scalar("SELECT DueDateNotification FROM tbl_Calls WHERE CallID = @c", New SqlParameter("@c", intCallID))))
        Dim dt = MailOutHost.Rows("SELECT * FROM tbl_CallAudit WHERE CallID = @c AND ActionID = 23", New SqlParameter("@c", intCallID))
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal(0, CInt(dt.Rows(0)("SendMail")))
        Assert.True(MailOutHost.Mails("queuewatch", "Due date passed").Count > intBefore)
    End Sub

    <Fact>
    Public Sub EachTick_WritesTheHeartbeat()
        MailOutHost.Run("UPDATE tbl_ServiceState SET ObnoTia = NULL WHERE RecID = 1")
        TickLicensed()
        Dim stamp = MailOutHost.Scalar("SELECT ObnoTia FROM tbl_ServiceState WHERE RecID = 1")
        Assert.IsType(Of DateTime)(stamp)
        Assert.True(Math.Abs((CDate(stamp) - DateTime.Now).TotalMinutes) < 2)
    End Sub

End Class
