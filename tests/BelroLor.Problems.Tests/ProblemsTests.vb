' 009's problem, change request and approval policy pages over HTTP, signed in as the administrator from the data
' script. The database has no licence key: the pages of modules 12 (Problems) and 13 (Change Requests) that check
' their module send the user to LicenseRestriction.aspx, which shows the page compiled; the modules' own code past
' that gate is tested through the pages, services and procedures it uses.
Imports System.Text.RegularExpressions

''' <summary>
''' Tests the Problems and Change Requests modules against a shared database fixture, mixing HTTP
''' calls through a signed-in session with direct SQL reads and calls to the record classes.
''' LogProblem and LogChangeRequest create a record and one audit entry the way the gated forms
''' would, so the history, reading pane, print and service pages can be checked on real rows.
''' AssertAttachmentGrid and AssertBulkDeadMessage run one check for both modules, given the
''' controller, table, id column and record type. The constructor resolves the administrator's id
''' and clears its lockout before each test. The approval tests delete clashing policies so that a
''' policy match finds exactly the policies they expect.
''' </summary>
<Collection("belrolor")>
Public Class ProblemsTests
    ''' <summary>
    ''' The administrator's UserID, looked up by username for each test instance. It is passed as
    ''' intUserID to the go-to services and as the user of the Email Approver update.
    ''' </summary>
    Private ReadOnly _intAdminID As Integer

    Public Sub New(fx As BelroLorFixture)
        ' When the fixture failed to start, every test in the class fails here with the start-up
        ' error as its message, instead of failing later in a confusing way.
        Assert.True(fx.StartError Is Nothing, fx.StartError)
        _intAdminID = CInt(BelroLorFixture.Scalar("SELECT UserID FROM tbl_Users WHERE Username = @p0", "admin"))
        ' Clears lockout rows for the administrator so that a lockout left by earlier activity
        ' cannot stop the sign-in each test makes. Scalar is called here only for its side effect.
        BelroLorFixture.Scalar("DELETE FROM tbl_UserLockout WHERE UserID = @p0", _intAdminID)
    End Sub

    <Fact>
    Public Sub ApprovalPolicies_AddEditCheckConflict_BehindTheChangeRequestGate()
        Dim s = SignedIn()
        AssertGate(s, "ChangeRequestPolicies.aspx", "Change Requests")
        ' An eight-character slice of a new GUID makes the names unique, so the PolicyName lookups
        ' below find only this test's rows.
        Dim strName = "Policy " & Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim strContactID = Guid.NewGuid.ToString
        Dim ids As New List(Of Integer)
        ' Two policies that differ only in queue. The first is edited later, and the second is the
        ' one the conflict check on queue 2 can find.
        For Each intQueueID In {1, 2}
            Dim form = s.Get("changerequestpolicy.aspx")
            Assert.True(form.Status = 200, form.Body)
            ' A form opened without policyid carries 0 in hdnPolicyID, the value that marks a new
            ' policy.
            Assert.Equal("0", Field(form, "hdnPolicyID"))
            ' Skill group and keys are sent as -2, the same value the conflict check below sends
            ' for every criterion. Hours 3, days 2 and weeks 1 set the due date checked after the
            ' loop, and the approvers go in as a JSON array in the hidden field.
            Dim saved = Submit(s, form, New Dictionary(Of String, String) From {
                {"txtPolicyName", strName & " q" & intQueueID}, {"lstPolicyType", "2"}, {"cboxEnablePolicy", "on"}, {"lstQueue", intQueueID.ToString},
                {"lstSkillGroup", "-2"}, {"lstKey1", "-2"}, {"lstKey2", "-2"}, {"lstKey3", "-2"}, {"lstHours", "3"}, {"lstDays", "2"}, {"lstWeeks", "1"},
                {"lstMinApprovers", "1"}, {"hdnJSONApprovers", "[{""ContactID"":""" & strContactID & """,""FirstName"":""Ann"",""LastName"":""Lee"",""Email"":""ann.lee@example.com"",""IsMandatory"":true,""ProcessingOrder"":1}]"}})
            ' The save counts as done only when it redirects to a URL ending in close.htm; any
            ' other response fails with the page body as the message.
            Assert.True(saved.Status = 302 AndAlso saved.Location.EndsWith("close.htm"), saved.Body)
            ' The redirect carries no id, so each new policy's id is read back by its unique name.
            ids.Add(CInt(BelroLorFixture.Scalar("SELECT PolicyID FROM tbl_ChangeRequestPolicies WHERE PolicyName = @p0", strName & " q" & intQueueID)))
        Next
        ' 219 equals 3 hours plus 2 days of 24 hours (48) plus 1 week of 168 hours, so the due
        ' date is stored as a count of hours.
        Assert.Equal(219, CInt(BelroLorFixture.Scalar("SELECT RelativeDueDate FROM tbl_ChangeRequestPolicies WHERE PolicyID = @p0", ids(1))))
        ' The single approver that was sent is stored as row SeqNum 1 of the approvers table, with
        ' the email from the JSON.
        Assert.Equal("ann.lee@example.com", CStr(BelroLorFixture.Scalar("SELECT Email FROM tbl_ChangeRequestPolicyApprovers WHERE PolicyID = @p0 AND SeqNum = 1", ids(1))))

        ' Edited: the form shows the policy and its approver, and saves the new name without the approver.
        Dim edit = s.Get("changerequestpolicy.aspx?policyid=" & ids(0))
        ' Opening the form with policyid loads the stored policy, so its id is now in the hidden
        ' field instead of 0.
        Assert.Equal(ids(0).ToString, Field(edit, "hdnPolicyID"))
        ' The approver's ContactID appearing in the page shows that the stored approvers are sent
        ' back to the form.
        Assert.Contains(strContactID, edit.Body)
        ' Posting an empty JSON array replaces the approver list, and the count below must drop to
        ' zero.
        Dim edited = Submit(s, edit, New Dictionary(Of String, String) From {{"txtPolicyName", strName & " edited"}, {"hdnJSONApprovers", "[]"}})
        Assert.Equal(302, edited.Status)
        Assert.Equal(strName & " edited", CStr(BelroLorFixture.Scalar("SELECT PolicyName FROM tbl_ChangeRequestPolicies WHERE PolicyID = @p0", ids(0))))
        Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_ChangeRequestPolicyApprovers WHERE PolicyID = @p0", ids(0))))

        ' The save's conflict check names the policy with the same criteria.
        Dim conflict = s.Send("ChangeRequestPolicyService.asmx/CheckForPolicyConflict", New Dictionary(Of String, String) From {
            {"ChangeRequestTypeID", "-2"}, {"QueueID", "2"}, {"GroupID", "-2"}, {"PriorityID", "-2"}, {"Key1", "-2"}, {"key2", "-2"}, {"key3", "-2"},
            {"ProductTypeID", "-2"}, {"ProductID", "-2"}, {"ServiceAreaID", "-2"}, {"SymptomCodeID", "-2"}})
        ' The criteria match the second policy: queue 2, and -2 for everything else.
        Assert.True(conflict.Status = 200, conflict.Body)
        ' Only the presence of the element is checked, not which policy id it holds.
        Assert.Contains("<ConflictPolicyID>", conflict.Body)

        ' A policy that is not there opens as a new one.
        Assert.Equal("0", Field(s.Get("changerequestpolicy.aspx?policyid=999999"), "hdnPolicyID"))
        ' The list and its delete stay behind the module's gate: the policy is still there.
        AssertGate(s, "ChangeRequestPolicies_list.aspx?del=1&policyid=" & ids(1), "Change Requests")
        ' The row is still there, so the del=1 request was stopped at the gate before any delete
        ' ran.
        Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_ChangeRequestPolicies WHERE PolicyID = @p0", ids(1))))
    End Sub

    ' A problem as manage_problem_rich.aspx saves it past its gate: a new number, the record, and an update's
    ' audit entry as update_problem_rich.aspx writes it.
    Private Shared Function LogProblem(strSubject As String, ByRef intActionCount As Integer) As Integer
        Dim oSystemTools As New SystemTools With {.ConnectionString = BelroLorFixture.ConnectionString}
        ' The new id comes from SystemTools before any details exist, so ProblemDetails saves
        ' against an id that has already been reserved.
        Dim intProblemID = oSystemTools.Get_NewProblem(False)
        Dim oProblem As New ProblemDetails With {.ConnectionString = BelroLorFixture.ConnectionString, .ProblemID = intProblemID}
        oProblem.Problem = strSubject
        oProblem.ProblemStatusID = 1
        oProblem.QueueID = 1
        oProblem.DateEntered = Now
        oProblem.WorkaroundDetails = "Restart the spooler."
        ' Writes the fields set above under ProblemID. The reading pane and the history pages then
        ' have a record to show.
        oProblem.SetProblemDetails()
        Dim oActions As New ProblemActionDetails With {.ConnectionString = BelroLorFixture.ConnectionString}
        ' Update_AuditLog returns the new entry's ActionCount, which is handed back through the
        ' ByRef parameter. Callers use it to find the entry in the log page and in the audit
        ' table, and the details page is later checked for the text "Spooler restarted.".
        intActionCount = oActions.Update_AuditLog(intProblemID, 0, 0, 1, 1, "Comments", "", "", "", "", strSubject & " update", "Spooler restarted.", "", 0, 0, 1, 0)
        Return intProblemID
    End Function

    <Fact>
    Public Sub Problems_HistoryReadingPaneAndServices_PagesBehindTheProblemGate()
        Dim s = SignedIn()
        For Each strPage In {"Problems.aspx", "custom_problems.aspx", "manage_problem_rich.aspx", "update_problem_rich.aspx?problemid=1", "printproblem.aspx?problemid=1"}
            AssertGate(s, strPage, "Problems")
        Next
        ' Each subject carries a GUID slice, so the same checks run on two fresh problems that the
        ' reading pane can tell apart.
        For Each strSubject In {"Print spooler " & Guid.NewGuid.ToString("N").Substring(0, 8), "Mail relay " & Guid.NewGuid.ToString("N").Substring(0, 8)}
            Dim intActionCount As Integer
            Dim intProblemID = LogProblem(strSubject, intActionCount)
            Dim log = s.Get("Problem_Action_Log.aspx?problemid=" & intProblemID)
            Assert.True(log.Status = 200, log.Body)
            ' The log renders each entry with a double-click handler that carries its ActionCount
            ' between HTML-encoded apostrophes (&#39;), so this finds the entry just written.
            Assert.Contains("cmdRecordDblClick(this, &#39;" & intActionCount & "&#39;)", log.Body)
            ' Marked unread, then read, from the log's menu.
            For Each kv In {New With {.MarkAs = "9", .Unread = True}, New With {.MarkAs = "16", .Unread = False}}
                ' Each PostBack starts from the previous response, so the second mark posts the
                ' page the first one returned. hdnActionCount picks the entry and hdnMarkAs picks
                ' the menu item.
                log = s.PostBack(log, New Dictionary(Of String, String) From {{"hdnActionCount", intActionCount.ToString}, {"hdnMarkAs", kv.MarkAs}})
                Assert.True(log.Status = 200, log.Body)
                ' The IsUnRead flag is read straight from the audit table after each post: true
                ' after item 9 and false after item 16.
                Assert.Equal(kv.Unread, CBool(BelroLorFixture.Scalar("SELECT IsUnRead FROM tbl_ProblemAudit WHERE ActionCount = @p0", intActionCount)))
            Next
            Dim details = s.Get("Problem_Action_Details.aspx?problemid=" & intProblemID & "&actioncount=" & intActionCount)
            Assert.True(details.Status = 200, details.Body)
            Assert.Contains("Spooler restarted.", details.Body)
            Dim pane = s.Get("ProblemReadingPane.aspx?problemid=" & intProblemID)
            Assert.True(pane.Status = 200, pane.Body)
            Assert.Contains(strSubject, pane.Body)
            ' Closed (as the update form's Resolve and Close leaves it): the pane shows it closed.
            Dim oClosed As New ProblemDetails With {.ConnectionString = BelroLorFixture.ConnectionString, .ProblemID = intProblemID}
            ' The stored details are loaded first, so SetProblemDetails rewrites the record with
            ' only the status and the closed date changed.
            oClosed.GetProblemDetails()
            oClosed.ProblemStatusID = 3
            oClosed.Closed = Now
            oClosed.SetProblemDetails()
            ' Assert.Matches takes a regular expression, but this pattern has no special
            ' characters, so it matches the literal table cell for status 3.
            Assert.Matches("Status</td><td>Closed<", s.Get("ProblemReadingPane.aspx?problemid=" & intProblemID).Body)
            ' The go-to service receives the problem id, the administrator's id and mode 0, and
            ' answers XML with a problemvalid element.
            Dim check = s.Send("gotoproblem.asmx/CheckProblem", New Dictionary(Of String, String) From {{"intProblemID", intProblemID.ToString}, {"intUserID", _intAdminID.ToString}, {"intFMode", "0"}})
            Assert.True(check.Status = 200, check.Body)
            Assert.Contains("<problemvalid>true</problemvalid>", check.Body)
        Next
        ' A number that is no problem: the go-to service says so.
        Dim missing = s.Send("gotoproblem.asmx/CheckProblem", New Dictionary(Of String, String) From {{"intProblemID", "99999999"}, {"intUserID", _intAdminID.ToString}, {"intFMode", "0"}})
        Assert.Contains("<problemvalid>false</problemvalid>", missing.Body)
        ' The template service gives a template's fields to the form (its requester's CRM ids are text).
        Dim oTemplate As New ProblemTemplateDetails With {.ConnectionString = BelroLorFixture.ConnectionString, .TemplateID = -99,
            .TemplateName = "Spooler template", .Problem = "Print spooler stopped", .QueueID = 1, .CompanyIDGUID = Guid.NewGuid.ToString}
        ' The service is queried with the id that SetProblemTemplateDetails returns, not with the
        ' -99 set on the object.
        Dim intTemplateID = oTemplate.SetProblemTemplateDetails()
        Dim template = s.Send("problemtemplate.asmx/ProblemTemplate", New Dictionary(Of String, String) From {{"intTemplateID", intTemplateID.ToString}})
        Assert.True(template.Status = 200, template.Body)
        Assert.Contains("<Problem>Print spooler stopped</Problem>", template.Body)
        ' The GUID generated for CompanyIDGUID must come back unchanged inside its element.
        Assert.Contains("<CompanyIDGUID>" & oTemplate.CompanyIDGUID & "</CompanyIDGUID>", template.Body)
    End Sub

    ' The attachments grid of a record's history (api/<controller>/GetAttachmentsByPage, with the token the attachment
    ' manager gives its script) lists the files of the update asked for, or of the update being written (its GUID),
    ' from the record asked for only. On the second record: a file sent with its update, and one waiting under a GUID.
    Private Shared Sub AssertAttachmentGrid(strController As String, strTable As String, strIDColumn As String, intRecordTypeID As Integer,
                                            intFirst As Integer, intSecond As Integer, intSecondCount As Integer)
        Dim s = SignedIn()
        Dim strGuid = Guid.NewGuid.ToString
        Dim oSystemTools As New SystemTools With {.ConnectionString = BelroLorFixture.ConnectionString}
        ' One INSERT with parameters for record id, action count, file name and update GUID. The
        ' table and id column are spliced in from the caller's constants, and every row gets
        ' SeqNum 1, size 3 and a three-byte file body.
        Dim strInsert = "INSERT INTO " & strTable & " (" & strIDColumn & ", ActionCount, SeqNum, FileName, FileSize, FileObject, UpdateGUID, SiteID, SysReplication) VALUES (@p0, @p1, 1, @p2, 3, 0x010203, @p3, 0, 0)"
        ' The first file belongs to the update whose action count is intSecondCount, and it has an
        ' empty GUID.
        BelroLorFixture.Scalar(strInsert, intSecond, intSecondCount, "fan-log.txt", "")
        ' The second file waits under the new GUID, with an action count from
        ' Get_TempAttachmentCount instead of a real update.
        BelroLorFixture.Scalar(strInsert, intSecond, oSystemTools.Get_TempAttachmentCount(), "fan-photo.txt", strGuid)
        ' The manager page is opened for the second record only to read the API token from its
        ' script.
        Dim mgr = Open(s, "attachmentmgr.aspx?recordtypeid=" & intRecordTypeID & "&recordid=" & intSecond & "&attactioncount=0&updateguid=" & strGuid)
        ' Captures the token from the script line var AuthToken = "...". When the pattern does not
        ' match, the capture is empty, and the next assert rejects that.
        Dim strToken = Regex.Match(mgr.Body, "var AuthToken = ""([^""]*)""").Groups(1).Value
        Assert.NotEqual("", strToken)
        ' grid posts page 1, order 1 and mode 0 for the given record, action count and GUID to the
        ' controller's GetAttachmentsByPage, with the token escaped into the URL path, and returns
        ' the reply body.
        Dim grid = Function(intRecordID As Integer, intActionCount As Integer, strUpdateGUID As String) Ok(s.Send("api/" & strController & "/GetAttachmentsByPage/" & Uri.EscapeDataString(strToken),
            New Dictionary(Of String, String) From {{"PageNum", "1"}, {"OrderByID", "1"}, {"PageMode", "0"}, {"RecordID", intRecordID.ToString},
                {"ActionCount", intActionCount.ToString}, {"UpdateGUID", strUpdateGUID}})).Body
        ' The second record's grid lists its update's file and the waiting one.
        Assert.Contains("fan-log.txt", grid(intSecond, intSecondCount, ""))
        ' With action count 0 and the GUID, the waiting file is found by its GUID.
        Assert.Contains("fan-photo.txt", grid(intSecond, 0, strGuid))
        ' The first record's grid, given the second's update or GUID, lists none of them.
        For Each strBody In {grid(intFirst, intSecondCount, ""), grid(intFirst, 0, strGuid)}
            ' Both file names start with "fan-", so this single check covers both of them.
            Assert.DoesNotContain("fan-", strBody)
            ' TotalRecords must be 0 in the JSON, so matching on the action count or the GUID
            ' alone is not enough to list a file.
            Assert.Contains("""TotalRecords"":0", strBody)
        Next
    End Sub

    <Fact>
    Public Sub ProblemAttachments_GridListsTheFilesOfTheProblemAskedFor()
        Dim intFirstCount, intSecondCount As Integer
        Dim intFirst = LogProblem("Disk full " & Guid.NewGuid.ToString("N").Substring(0, 8), intFirstCount)
        Dim intSecond = LogProblem("Fan noise " & Guid.NewGuid.ToString("N").Substring(0, 8), intSecondCount)
        ' Two problems are made: the second holds the files, and the first must see none of them.
        ' 4 is the record type passed to the attachment manager for problems.
        AssertAttachmentGrid("ProblemsPaging", "tbl_ProblemAuditAttach", "ProblemID", 4, intFirst, intSecond, intSecondCount)
    End Sub

    ' The bulk dead of a record's menu (api/<controller>/MarkRecordAs, item 16, with the token the attachment manager
    ' gives its script), on a record with a requester: the record is dead, and the message lists its subject as text.
    Private Shared Sub AssertBulkDeadMessage(strController As String, strTable As String, strIDColumn As String, strStatusColumn As String,
                                             intRecordTypeID As Integer, intRecordID As Integer, strSubject As String)
        Dim s = SignedIn()
        ' The requester fields are set directly in SQL. The table and id column are spliced in
        ' from the caller's constants, and only the record id is a parameter.
        BelroLorFixture.Scalar("UPDATE " & strTable & " SET FirstName = N'Ann', LastName = N'Lee', Email = N'ann.lee@example.com' WHERE " & strIDColumn & " = @p0", intRecordID)
        ' The fresh GUID is there only because the manager's URL takes one; the page is opened for
        ' its token.
        Dim mgr = Open(s, "attachmentmgr.aspx?recordtypeid=" & intRecordTypeID & "&recordid=" & intRecordID & "&attactioncount=0&updateguid=" & Guid.NewGuid.ToString)
        Dim strToken = Regex.Match(mgr.Body, "var AuthToken = ""([^""]*)""").Groups(1).Value
        Assert.NotEqual("", strToken)
        ' ContextItem 16 is the menu item sent, with GeoLocation left empty.
        Dim r = Ok(s.Send("api/" & strController & "/MarkRecordAs/" & Uri.EscapeDataString(strToken),
            New Dictionary(Of String, String) From {{"RecordID", intRecordID.ToString}, {"ContextItem", "16"}, {"GeoLocation", ""}}))
        ' The status column is read back by the name the caller gives, so the same check serves
        ' problems and change requests.
        Assert.Equal(6, CInt(BelroLorFixture.Scalar("SELECT " & strStatusColumn & " FROM " & strTable & " WHERE " & strIDColumn & " = @p0", intRecordID)))
        ' The expected text holds the HTML-encoded subject followed by a br tag, so a subject
        ' written raw into the message fails this check.
        Assert.Contains("Subject: " & Net.WebUtility.HtmlEncode(strSubject) & "<br />", r.Body)
    End Sub

    <Fact>
    Public Sub ProblemBulkDead_MessageShowsTheSubjectAsText()
        Dim intActionCount As Integer
        ' The subject contains <A4>, so the message must show it as &lt;A4&gt; and not as a tag.
        Dim strSubject = "Tray <A4> empty " & Guid.NewGuid.ToString("N").Substring(0, 8)
        AssertBulkDeadMessage("ProblemsPaging", "tbl_Problems", "ProblemID", "ProblemStatusID", 4, LogProblem(strSubject, intActionCount), strSubject)
    End Sub

    ' A change request as manage_changerequest_rich.aspx saves it past its gate, with an update's audit entry (comments).
    Private Shared Function LogChangeRequest(strSubject As String, intPriorityID As Integer, ByRef intActionCount As Integer) As Integer
        Dim oSystemTools As New SystemTools With {.ConnectionString = BelroLorFixture.ConnectionString}
        ' As for problems, the id is reserved first and the details are then written under it.
        Dim intChangeRequestID = oSystemTools.Get_NewChangeRequest(False)
        Dim oChange As New ChangeRequestDetails With {.ConnectionString = BelroLorFixture.ConnectionString, .ChangeRequestID = intChangeRequestID}
        oChange.ChangeRequest = strSubject
        oChange.ChangeRequestStatusID = 1
        oChange.ChangeRequestTypeID = 1
        oChange.QueueID = 1
        ' The priority comes from the caller, so the approval tests choose which policy matches: 3
        ' for the approval policy, 2 for none or for the twin policies.
        oChange.PriorityID = intPriorityID
        oChange.DateEntered = Now
        oChange.Justification = "Out of support."
        oChange.SetChangeRequestDetails()
        Dim oActions As New ChangeRequestActionDetails With {.ConnectionString = BelroLorFixture.ConnectionString}
        ' 237 is the action id passed for this comments entry. "Plan agreed." is the text the
        ' details page is later checked for, and the returned ActionCount goes back through the
        ' ByRef parameter.
        intActionCount = oActions.Update_AuditLog(intChangeRequestID, 0, 0, 237, 1, "Comments", "", "", "", "", strSubject & " update", "Plan agreed.", "", 0, 0, 1, 0)
        Return intChangeRequestID
    End Function

    <Fact>
    Public Sub ChangeRequestAttachments_GridListsTheFilesOfTheChangeRequestAskedFor()
        Dim intFirstCount, intSecondCount As Integer
        Dim intFirst = LogChangeRequest("Disk swap " & Guid.NewGuid.ToString("N").Substring(0, 8), 1, intFirstCount)
        Dim intSecond = LogChangeRequest("Fan swap " & Guid.NewGuid.ToString("N").Substring(0, 8), 1, intSecondCount)
        ' 8 is the record type passed to the attachment manager for change requests. The checks
        ' are the same as for problems.
        AssertAttachmentGrid("ChangeRequestsPaging", "tbl_ChangeRequestAuditAttach", "ChangeRequestID", 8, intFirst, intSecond, intSecondCount)
    End Sub

    <Fact>
    Public Sub ChangeRequestBulkDead_MessageShowsTheSubjectAsText()
        Dim intActionCount As Integer
        Dim strSubject = "Rack <B2> move " & Guid.NewGuid.ToString("N").Substring(0, 8)
        ' The subject contains <B2>, so the message must show it encoded.
        AssertBulkDeadMessage("ChangeRequestsPaging", "tbl_ChangeRequests", "ChangeRequestID", "ChangeRequestStatusID", 8, LogChangeRequest(strSubject, 1, intActionCount), strSubject)
    End Sub

    <Fact>
    Public Sub ChangeRequests_HistoryReadingPanePrintAndServices_PagesBehindTheChangeRequestGate()
        Dim s = SignedIn()
        For Each strPage In {"ChangeRequests.aspx", "custom_changerequests.aspx", "manage_changerequest_rich.aspx", "update_changerequest_rich.aspx?changerequestid=1"}
            AssertGate(s, strPage, "Change Requests")
        Next
        ' Each subject carries a GUID slice, so the reading pane and print view checks find this
        ' change request's text only.
        For Each strSubject In {"Mail upgrade " & Guid.NewGuid.ToString("N").Substring(0, 8), "Switch swap " & Guid.NewGuid.ToString("N").Substring(0, 8)}
            Dim intActionCount As Integer
            Dim intChangeRequestID = LogChangeRequest(strSubject, 1, intActionCount)
            Dim log = s.Get("changerequest_action_log.aspx?changerequestid=" & intChangeRequestID)
            Assert.True(log.Status = 200, log.Body)
            Assert.Contains("cmdRecordDblClick(this, &#39;" & intActionCount & "&#39;)", log.Body)
            Dim details = s.Get("changerequest_action_details.aspx?changerequestid=" & intChangeRequestID & "&actioncount=" & intActionCount)
            Assert.True(details.Status = 200, details.Body)
            Assert.Contains("Plan agreed.", details.Body)
            Dim pane = s.Get("ChangeRequestReadingPane.aspx?changerequestid=" & intChangeRequestID)
            Assert.True(pane.Status = 200, pane.Body)
            Assert.Contains(strSubject, pane.Body)
            ' The calendar's summary frame: the printable view with its history.
            Dim print = s.Get("printchangerequest.aspx?changerequestid=" & intChangeRequestID)
            Assert.True(print.Status = 200, print.Body)
            Assert.Contains(strSubject, print.Body)
            ' "Out of support." is the justification set in LogChangeRequest, so the print view
            ' must show more than the subject.
            Assert.Contains("Out of support.", print.Body)
            Dim check = s.Send("gotochangerequest.asmx/CheckChangeRequest", New Dictionary(Of String, String) From {{"intChangeRequestID", intChangeRequestID.ToString}, {"intUserID", _intAdminID.ToString}, {"intFMode", "0"}})
            Assert.True(check.Status = 200, check.Body)
            Assert.Contains("<changerequestvalid>true</changerequestvalid>", check.Body)
        Next
        Dim missing = s.Send("gotochangerequest.asmx/CheckChangeRequest", New Dictionary(Of String, String) From {{"intChangeRequestID", "99999999"}, {"intUserID", _intAdminID.ToString}, {"intFMode", "0"}})
        Assert.Contains("<changerequestvalid>false</changerequestvalid>", missing.Body)
        Dim oTemplate As New ChangeRequestTemplateDetails With {.ConnectionString = BelroLorFixture.ConnectionString, .TemplateID = -99,
            .TemplateName = "Upgrade template", .ChangeRequest = "Upgrade a server", .QueueID = 1}
        ' As for problems, the template is fetched by the id that the save returns.
        Dim intTemplateID = oTemplate.SetChangeRequestTemplateDetails()
        Dim template = s.Send("changerequesttemplate.asmx/ChangeRequestTemplate", New Dictionary(Of String, String) From {{"intTemplateID", intTemplateID.ToString}})
        Assert.True(template.Status = 200, template.Body)
        ' Only the subject text is checked, anywhere in the body.
        Assert.Contains("Upgrade a server", template.Body)
    End Sub

    ' The policy that matches a change request as its form's Apply policy (btnApplyPolicy) looks for it.
    Private Shared Function ApplyPolicy(intChangeRequestID As Integer) As Integer
        Dim oChange As New ChangeRequestDetails With {.ConnectionString = BelroLorFixture.ConnectionString, .ChangeRequestID = intChangeRequestID}
        ' Loading must succeed, because the policy criteria are copied from the stored record.
        Assert.True(oChange.GetChangeRequestDetails())
        ' Copies every criterion the conflict check also uses: type, queue, skill group (as
        ' GroupID), priority, three keys, product type, product, service area and symptom code.
        Dim oPolicy As New ChangeRequestPolicy With {.ConnectionString = BelroLorFixture.ConnectionString,
            .ChangeRequestTypeID = oChange.ChangeRequestTypeID, .QueueID = oChange.QueueID, .GroupID = oChange.SkillGroupID, .PriorityID = oChange.PriorityID,
            .Key1 = oChange.Key1, .Key2 = oChange.Key2, .Key3 = oChange.Key3, .ProductTypeID = oChange.ProductTypeID, .ProductID = oChange.ProductID,
            .ServiceAreaID = oChange.ServiceAreaID, .SymptomCodeID = oChange.SymptomCodeID}
        ' Matches and applies a policy to this change request. The tests expect PolicyID
        ' afterwards to hold the matched id, 0 when none matched, or minus the count when several
        ' matched.
        oPolicy.SetChangeRequestPolicy(intChangeRequestID)
        Return oPolicy.PolicyID
    End Function

    <Fact>
    Public Sub ChangeApproval_PolicyAppliedApproverMailedAndDecided_BehindTheChangeRequestGate()
        Dim s = SignedIn()
        ' An approval policy for the change requests of type 1, queue 1 and priority 3, with two approvers.
        BelroLorFixture.Scalar("DELETE FROM tbl_ChangeRequestPolicies WHERE ChangeRequestTypeID = 1 AND QueueID = 1 AND PriorityID = 3")
        Dim strName = "Approval " & Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim form = s.Get("changerequestpolicy.aspx")
        ' Policy type 1 for type 1, queue 1 and priority 3, with 0 for skill group and keys. The
        ' two approvers are sent in processing order 1 and 2, and only the first is mandatory.
        Dim saved = Submit(s, form, New Dictionary(Of String, String) From {
            {"txtPolicyName", strName}, {"lstPolicyType", "1"}, {"cboxEnablePolicy", "on"}, {"lstChangeRequestType", "1"}, {"lstQueue", "1"}, {"lstPriority", "3"},
            {"lstSkillGroup", "0"}, {"lstKey1", "0"}, {"lstKey2", "0"}, {"lstKey3", "0"}, {"lstDays", "1"}, {"lstMinApprovers", "0"},
            {"hdnJSONApprovers", "[{""ContactID"":""" & Guid.NewGuid.ToString & """,""FirstName"":""Bob"",""LastName"":""Jones"",""Email"":""bob@example.com"",""IsMandatory"":true,""ProcessingOrder"":1}," &
                                 "{""ContactID"":""" & Guid.NewGuid.ToString & """,""FirstName"":""Eve"",""LastName"":""Lee"",""Email"":""eve@example.com"",""IsMandatory"":false,""ProcessingOrder"":2}]"}})
        Assert.True(saved.Status = 302, saved.Body)
        Dim intPolicyID = CInt(BelroLorFixture.Scalar("SELECT PolicyID FROM tbl_ChangeRequestPolicies WHERE PolicyName = @p0", strName))

        ' One pass per decision, 1 approved and 3 rejected, each on a new change request of
        ' priority 3 so the policy matches.
        For Each intDecision In {1, 3}
            Dim intActionCount As Integer
            Dim intChangeRequestID = LogChangeRequest("Firewall rule " & intDecision, 3, intActionCount)
            Assert.Equal(intPolicyID, ApplyPolicy(intChangeRequestID))
            Dim oChange As New ChangeRequestDetails With {.ConnectionString = BelroLorFixture.ConnectionString, .ChangeRequestID = intChangeRequestID}
            oChange.GetChangeRequestDetails()
            ' Once the policy is applied, the approval status must read 2, and the approvers must
            ' come back in processing order.
            Assert.Equal(2, oChange.ApprovalStatusID)
            Assert.Equal({"bob@example.com", "eve@example.com"}, oChange.ChangeRequestApprovers.Select(Function(a) a.Email).ToArray())
            Dim pane = s.Get("ChangeRequestReadingPane.aspx?changerequestid=" & intChangeRequestID)
            ' The reading pane shows the name of the applied policy.
            Assert.Contains(strName, pane.Body)

            ' The form's approver row opens the update form to mail that approver (update type 260), behind the gate;
            ' past it the update is an "Email Approver" entry queued for obnoTia's mailer.
            Dim oBob = oChange.ChangeRequestApprovers(0)
            AssertGate(s, "update_changerequest_rich.aspx?nounlock=1&changerequestid=" & intChangeRequestID & "&approvallogid=" & oBob.ApprovalLogID, "Change Requests")
            Dim oActions As New ChangeRequestActionDetails With {.ConnectionString = BelroLorFixture.ConnectionString}
            ' Written as the mail entry: action 260, the administrator as the user and the
            ' approver's email as the recipient. The returned ActionCount is the entry's key.
            Dim intMailCount = oActions.Update_AuditLog(intChangeRequestID, 0, 0, 260, _intAdminID, "Email Approver", "", oBob.Email, "", "", "Please approve", "Firewall rule", "", 0, 0, 1, 0)
            ' Exactly one audit row must have that action count, action 260, SendMail set and the
            ' approver's address.
            Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_ChangeRequestAudit WHERE ActionCount = @p0 AND ActionID = 260 AND SendMail = 1 AND MailTo = @p1", intMailCount, "bob@example.com")))
            Assert.Contains("cmdRecordDblClick(this, &#39;" & intMailCount & "&#39;)", s.Get("changerequest_action_log.aspx?changerequestid=" & intChangeRequestID).Body)

            ' Bob's decision (1 approved, 3 rejected) is written to his row of the approval log.
            oBob.ApprovalStatusID = intDecision
            ' The decision is set on the object inside the loaded list, and the whole list is then
            ' saved, so the change reaches the store through SetChangeRequestApprovers.
            oChange.SetChangeRequestApprovers(oChange.ChangeRequestApprovers)
            ' Reading the approver back by ApprovalLogID confirms that the decision is on that
            ' approver's own row.
            Assert.Equal(intDecision, oChange.GetChangeRequestApproverByApprovalLogID(oBob.ApprovalLogID).ApprovalStatusID)
        Next

        ' A change request no policy matches (priority 2) gets no policy and no approvers.
        Dim intOther As Integer
        Dim intUnmatched = LogChangeRequest("Desk move", 2, intOther)
        ' Run after the change request exists and before matching, so no leftover policy for
        ' priority 2 can match it.
        BelroLorFixture.Scalar("DELETE FROM tbl_ChangeRequestPolicies WHERE ChangeRequestTypeID = 1 AND QueueID = 1 AND PriorityID = 2")
        Assert.Equal(0, ApplyPolicy(intUnmatched))
        ' With no match, the approval log has no rows for the change request.
        Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_ChangeRequestApprovalLog WHERE ChangeRequestID = @p0", intUnmatched)))
    End Sub

    ' Two stored policies that both match a change request: neither is applied, and the match gives minus their count.
    <Fact>
    Public Sub ChangeApproval_TwoMatchingPolicies_NeitherApplied()
        Dim intActionCount As Integer
        ' Priority 2 keeps this change request apart from the policy made in the approval test,
        ' which is for priority 3.
        Dim intChangeRequestID = LogChangeRequest("Two policies " & Guid.NewGuid.ToString("N").Substring(0, 8), 2, intActionCount)
        Dim oChange As New ChangeRequestDetails With {.ConnectionString = BelroLorFixture.ConnectionString, .ChangeRequestID = intChangeRequestID}
        Assert.True(oChange.GetChangeRequestDetails())
        Dim strName = "Twin " & intChangeRequestID.ToString
        ' Clears earlier policies with the same type, queue and priority, so exactly the two made
        ' here match.
        BelroLorFixture.Scalar("DELETE FROM tbl_ChangeRequestPolicies WHERE ChangeRequestTypeID = 1 AND QueueID = 1 AND PriorityID = 2")
        Try
            For Each strSuffix In {" a", " b"}
                ' Each policy is built from the change request's own fields, so both match it on
                ' every criterion.
                Dim oPolicy As New ChangeRequestPolicy With {.ConnectionString = BelroLorFixture.ConnectionString, .PolicyName = strName & strSuffix, .PolicyType = 1, .IsActive = True,
                    .ChangeRequestTypeID = oChange.ChangeRequestTypeID, .QueueID = oChange.QueueID, .GroupID = oChange.SkillGroupID, .PriorityID = oChange.PriorityID,
                    .Key1 = oChange.Key1, .Key2 = oChange.Key2, .Key3 = oChange.Key3, .ProductTypeID = oChange.ProductTypeID, .ProductID = oChange.ProductID,
                    .ServiceAreaID = oChange.ServiceAreaID, .SymptomCodeID = oChange.SymptomCodeID}
                ' The save returns the new policy's id, which must be positive.
                Assert.True(oPolicy.Save_ChangeRequestPolicy() > 0)
            Next
            ' Two matching policies give -2.
            Assert.Equal(-2, ApplyPolicy(intChangeRequestID))
            oChange.GetChangeRequestDetails()
            ' After reloading, the change request's PolicyID is still 0, so neither policy was
            ' applied.
            Assert.Equal(0, oChange.PolicyID)
        Finally
            ' The Finally removes both policies by name prefix even when an assert fails, so they
            ' cannot match later change requests of priority 2.
            BelroLorFixture.Scalar("DELETE FROM tbl_ChangeRequestPolicies WHERE PolicyName LIKE @p0", strName & "%")
        End Try
    End Sub
End Class
