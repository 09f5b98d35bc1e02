' 009's task, billing and record template pages over HTTP, signed in as the administrator from the data script.
' The database has no licence key: the pages of module 6 (Tasks) that check it (manage_action_rich, tasks,
' call_actions, task_workflow) send the user to LicenseRestriction.aspx, which shows the page compiled; the module's
' own code past that gate is tested through the library classes, pages and services it uses.
Imports System.Text.RegularExpressions

<Collection("belrolor")>
Public Class TasksTests
    ''' <summary>
    ''' This is the administrator's user id, used as the acting user on the mail audit entry written
    ''' in the update test.
    ''' </summary>
    Private ReadOnly _intAdminID As Integer

    Public Sub New(fx As BelroLorFixture)
        Assert.True(fx.StartError Is Nothing, fx.StartError)
        ' The id is looked up by username rather than assumed.
        _intAdminID = CInt(BelroLorFixture.Scalar("SELECT UserID FROM tbl_Users WHERE Username = @p0", "admin"))
        ' Lockout rows for the administrator are cleared so that an earlier lockout cannot stop
        ' SignedIn.
        BelroLorFixture.Scalar("DELETE FROM tbl_UserLockout WHERE UserID = @p0", _intAdminID)
    End Sub

    ' A record of type 1 (call), 4 (problem) or 8 (change request) in queue 1, numbered as the record forms number them.
    Private Shared Function NewRecord(intRecordTypeID As Integer, strSubject As String) As Integer
        ' Ids come from the SystemTools allocators, so the rows get the numbers the record forms
        ' would give them.
        Dim oTools As New SystemTools With {.ConnectionString = BelroLorFixture.ConnectionString}
        Select Case intRecordTypeID
            Case 1
                Dim intID = oTools.Get_NewCall(False)
                ' Only the columns the tests need are set: queue 1, status 1, and a due date two
                ' days after entry.
                BelroLorFixture.Scalar("INSERT INTO tbl_Calls (CallID, Subject, QueueID, CallStatusID, DateEntered, DueDate) VALUES (@p0, @p1, 1, 1, GETDATE(), GETDATE() + 2)", intID, strSubject)
                Return intID
            Case 4
                Dim intID = oTools.Get_NewProblem(False)
                BelroLorFixture.Scalar("INSERT INTO tbl_Problems (ProblemID, Subject, QueueID, ProblemStatusID, DateEntered, DueDate) VALUES (@p0, @p1, 1, 1, GETDATE(), GETDATE() + 2)", intID, strSubject)
                Return intID
            ' Any type other than 1 or 4 gives a change request, not only type 8.
            Case Else
                Dim intID = oTools.Get_NewChangeRequest(False)
                BelroLorFixture.Scalar("INSERT INTO tbl_ChangeRequests (ChangeRequestID, Subject, QueueID, ChangeRequestStatusID, DateEntered, DueDate) VALUES (@p0, @p1, 1, 1, GETDATE(), GETDATE() + 2)", intID, strSubject)
                Return intID
        End Select
    End Function

    ' A task on a record as manage_action_rich saves it past its gate (Get_Form, then SetTaskDetails).
    Private Shared Function NewTask(intRecordID As Integer, intRecordTypeID As Integer, strTitle As String) As TaskDetails
        Dim oTools As New SystemTools With {.ConnectionString = BelroLorFixture.ConnectionString}
        Dim oTask As New TaskDetails With {.ConnectionString = BelroLorFixture.ConnectionString}
        ' The task id is allocated before the fields are filled, and SetTaskDetails writes the
        ' task under that id.
        oTask.TaskID = oTools.Get_NewTask(False)
        ' RecordID 0 with RecordTypeID 0 gives a task on no record, which the update test uses.
        oTask.RecordID = intRecordID
        oTask.RecordTypeID = intRecordTypeID
        oTask.ActionTitle = strTitle
        oTask.ActionDescription = "Swap the drum unit."
        oTask.ActionStatusID = 1
        oTask.ActionTypeID = 1
        oTask.AssignedToFirstName = "Tom"
        oTask.AssignedToLastName = "Tech"
        oTask.AssignedToEmail = "tom.tech@example.com"
        oTask.DateEntered = Now
        oTask.LastUpdated = Now
        oTask.DueDate = Now.AddDays(1)
        oTask.HDUserID = 1
        ' The save must succeed, so a failure stops the test here and not on a later page.
        Assert.True(oTask.SetTaskDetails())
        Return oTask
    End Function

    <Fact>
    Public Sub CreateTask_OnCallAndProblem_ShownInReadingPane_BehindTheTasksGate()
        Dim s = SignedIn()
        Dim intCallID = NewRecord(1, "Printer jam " & Guid.NewGuid.ToString("N").Substring(0, 6))
        Dim intProblemID = NewRecord(4, "Printers jam")
        ' With no licence key, these pages redirect to the Tasks gate. AssertGate checks that
        ' redirect for each page.
        AssertGate(s, "manage_action_rich.aspx?recordid=" & intCallID & "&recordtypeid=1", "Tasks")
        AssertGate(s, "call_actions.aspx?callid=" & intCallID, "Tasks")
        AssertGate(s, "tasks.aspx?recordid=" & intProblemID & "&recordtypeid=4", "Tasks")
        ' The same checks run for a task on the call (type 1) and on the problem (type 4). Titles
        ' end in the type, for example "Drum 4".
        For Each rec In {Tuple.Create(intCallID, 1), Tuple.Create(intProblemID, 4)}
            Dim oTask = NewTask(rec.Item1, rec.Item2, "Drum " & rec.Item2)
            AssertGate(s, "manage_action_rich.aspx?taskid=" & oTask.TaskID, "Tasks")
            ' The reading pane is not behind the gate, so it must show the heading "Task <id>:
            ' <title>", the description and the assignee's email.
            Dim pane = s.Get("ActionReadingPane.aspx?taskid=" & oTask.TaskID)
            Assert.True(pane.Status = 200, pane.Body)
            Assert.Contains("Task " & oTask.TaskID & ": Drum " & rec.Item2, pane.Body)
            Assert.Contains("Swap the drum unit.", pane.Body)
            Assert.Contains("tom.tech@example.com", pane.Body)
        Next
        ' A task that is not there is refused.
        Dim missing = s.Get("ActionReadingPane.aspx?taskid=987654")
        ' An unknown task id must redirect to denied.aspx. On failure, the message shows the
        ' status and body.
        Assert.True(missing.Status = 302 AndAlso missing.Location.Contains("denied.aspx"), missing.Status & " " & missing.Body)
    End Sub
    <Fact>
    Public Sub UpdateTask_CommentsAndParentUpdate_InHistory_ArchivedTaskViewed()
        Dim s = SignedIn()
        Dim intCallID = NewRecord(1, "Toner low")
        Dim intProblemID = NewRecord(4, "Toner runs out")
        Dim oCallTask = NewTask(intCallID, 1, "Order toner")
        Dim oProblemTask = NewTask(intProblemID, 4, "Find the toner supplier")

        ' Comments with an hour of time on the call's task.
        Dim form = s.Get("update_action_rich.aspx?taskid=" & oCallTask.TaskID)
        Assert.True(form.Status = 200, form.Body)
        Assert.Contains("Task Number " & oCallTask.TaskID, form.Body)
        ' A new update's subject is the task title prefixed with "RE: ".
        Assert.Equal("RE: Order toner", Field(form, "txtSubject"))
        ' Update type 1 with lstHours 1 must be stored as 3600 seconds of TimeWorked on an
        ' ActionID 84 row.
        Dim sent = Submit(s, form, New Dictionary(Of String, String) From {{"lstUpdateType", "1"}, {"txtHTMLDocument", "Toner ordered from the usual supplier."}, {"lstHours", "1"}})
        Assert.True(sent.Status = 200, sent.Body)
        ' MAX picks the task's latest ActionID 84 entry, which is the one just written.
        Dim intActionCount = CInt(BelroLorFixture.Scalar("SELECT MAX(ActionCount) FROM tbl_ActionAudit WHERE TaskID = @p0 AND ActionID = 84", oCallTask.TaskID))
        Assert.Equal(3600, CInt(BelroLorFixture.Scalar("SELECT TimeWorked FROM tbl_ActionAudit WHERE ActionCount = @p0", intActionCount)))
        Dim details = s.Get("Task-Action-Details.aspx?actioncount=" & intActionCount)
        Assert.True(details.Status = 200, details.Body)
        ' hdnMessage holds the comment HTML-encoded, so it is decoded before the search.
        Assert.Contains("Toner ordered from the usual supplier.", Net.WebUtility.HtmlDecode(Field(details, "hdnMessage")))
        Assert.Equal(oCallTask.TaskID.ToString, Field(details, "hdnTaskID"))
        ' A reply to a mail of the task that had no subject is headed "No Subject".
        Dim oTaskActions As New TaskActionDetails With {.ConnectionString = BelroLorFixture.ConnectionString}
        ' Update_AuditLog writes a mail entry (action 86) with an empty subject and returns its
        ' action count. The form is then opened with reqactioncount and reqmode 8 to reply to it.
        Dim intMailCount = oTaskActions.Update_AuditLog(oCallTask.TaskID, intCallID, 1, 0, 86, _intAdminID, "Email Sent", "ann@example.com", "tom.tech@example.com", "", "", "", "Is the toner in?", "", 0, 0, 0, 1)
        Assert.Equal("RE: No Subject", Field(s.Get("update_action_rich.aspx?taskid=" & oCallTask.TaskID & "&reqactioncount=" & intMailCount & "&reqmode=8"), "txtSubject"))

        ' An update to the parent goes into the problem's history too (264).
        form = s.Get("update_action_rich.aspx?taskid=" & oProblemTask.TaskID)
        ' The problem's task must offer Update Parent with value 10.
        Assert.Contains("<option value=""10"">Update Parent</option>", form.Body)
        Submit(s, form, New Dictionary(Of String, String) From {{"lstUpdateType", "10"}, {"txtHTMLDocument", "Supplier found."}})
        ' One update of type 10 must write ActionID 262 in the task's history and ActionID 264 in
        ' the problem's.
        Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_ActionAudit WHERE TaskID = @p0 AND ActionID = 262", oProblemTask.TaskID)))
        Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_ProblemAudit WHERE ProblemID = @p0 AND ActionID = 264", intProblemID)))

        ' A task of no record is updated as its form was opened.
        Dim oOwnTask = NewTask(0, 0, "Clean the printers")
        sent = Submit(s, s.Get("update_action_rich.aspx?taskid=" & oOwnTask.TaskID), New Dictionary(Of String, String) From {{"lstUpdateType", "1"}, {"txtHTMLDocument", "Printers cleaned."}})
        ' If the request redirects, the message shows the redirect target.
        Assert.True(sent.Status = 200, sent.Status & " " & sent.Location)
        Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_ActionAudit WHERE TaskID = @p0 AND ActionID = 84", oOwnTask.TaskID)))

        ' Archived: the task is read from its archive volume (this database), with its comments.
        Assert.Contains("The archived copy of record  was not found.", s.Get("viewArchivedTask.aspx?taskid=" & oCallTask.TaskID).Body)
        ' Volume 77 is pointed at this same database, so the archive reader finds the task where
        ' it already is. Deleting first stops the insert from clashing with a row left by an
        ' earlier run.
        BelroLorFixture.Scalar("DELETE FROM tbl_ArchiveVolumes WHERE ArchiveID = 77; INSERT INTO tbl_ArchiveVolumes (ArchiveID, ArchiveServer, ArchiveDatabase, ArchiveUID, ArchivePWD) VALUES (77, '127.0.0.1', 'belroLor', 'sa', 'StandIn#1433')")
        ' Setting ArchiveID on the task row makes viewArchivedTask read the task from volume 77.
        ' Before this step, the page reported the archived copy as missing.
        BelroLorFixture.Scalar("UPDATE tbl_Actions SET ArchiveID = 77 WHERE TaskID = @p0", oCallTask.TaskID)
        Dim archived = s.Get("viewArchivedTask.aspx?taskid=" & oCallTask.TaskID)
        Assert.True(archived.Status = 200, archived.Body)
        Assert.Contains("Task " & oCallTask.TaskID & ": Order toner", archived.Body)
        ' The comment saved earlier must also be read through the archive volume.
        Assert.Contains("Toner ordered from the usual supplier.", archived.Body)
    End Sub
    <Fact>
    Public Sub RecordTemplates_CallAndUpdateFilled_DueDateReasonAsked()
        Dim s = SignedIn()
        ' Two call templates: the new call form carries the one asked for, calltemplate.asmx gives its fields.
        For Each strName In {"Printer", "Network"}
            ' A GUID tag makes TemplateName unique, so the id lookup finds exactly this template.
            Dim strTag = strName & " " & Guid.NewGuid.ToString("N").Substring(0, 6)
            ' The description holds HTML with a raw ampersand, which must come back unescaped
            ' inside CDATA.
            BelroLorFixture.Scalar("INSERT INTO tbl_CallTemplates (TemplateName, Subject, Description, QueueID, PriorityID, FirstName, Email) VALUES (@p0, @p1, N'<p>Steps & checks</p>', 1, 3, N'Ann', N'ann@example.com')", strTag, strName & " fault")
            Dim intTemplateID = CInt(BelroLorFixture.Scalar("SELECT TemplateID FROM tbl_CallTemplates WHERE TemplateName = @p0", strTag))
            ' The new call form must carry the requested template id in txtReqTemplateID.
            Assert.Equal(intTemplateID.ToString, Field(s.Get("manage_call_rich.aspx?reqtemplateid=" & intTemplateID), "txtReqTemplateID"))
            Dim xml = s.Send("calltemplate.asmx/CallTemplate", New Dictionary(Of String, String) From {{"intTemplateID", intTemplateID.ToString}})
            Assert.True(xml.Status = 200, xml.Body)
            ' The template's Subject is returned in the Problem element.
            Assert.Contains("<Problem>" & strName & " fault</Problem>", xml.Body)
            Assert.Contains("<Description><![CDATA[<p>Steps & checks</p>]]></Description>", xml.Body)
            Assert.Contains("<PriorityID>3</PriorityID>", xml.Body)
            Assert.Contains("<Email>ann@example.com</Email>", xml.Body)
        Next
        ' A description holding the CDATA closing sequence (a pasted code line) is given whole.
        Dim strCode = "CDATA " & Guid.NewGuid.ToString("N").Substring(0, 6)
        ' The description contains "]]>" inside a[b[0]]>1, the sequence that would otherwise end a
        ' CDATA section.
        BelroLorFixture.Scalar("INSERT INTO tbl_CallTemplates (TemplateName, Subject, Description, QueueID, PriorityID, FirstName, Email) VALUES (@p0, N'Script fault', N'if (a[b[0]]>1) stop', 1, 3, N'Ann', N'ann@example.com')", strCode)
        Dim intCodeID = CInt(BelroLorFixture.Scalar("SELECT TemplateID FROM tbl_CallTemplates WHERE TemplateName = @p0", strCode))
        Dim code = s.Send("calltemplate.asmx/CallTemplate", New Dictionary(Of String, String) From {{"intTemplateID", intCodeID.ToString}})
        Assert.True(code.Status = 200, code.Body)
        ' The text is split at "]]>" into two sections. The first section holds "if (a[b[0]]" and
        ' the second holds ">1) stop", so together they read "if (a[b[0]]>1) stop".
        Assert.Contains("<Description><![CDATA[if (a[b[0]]]]><![CDATA[>1) stop]]></Description>", code.Body)
        ' A template that is not there fills nothing.
        Assert.Matches("<Problem>\s*</Problem>", s.Send("calltemplate.asmx/CallTemplate", New Dictionary(Of String, String) From {{"intTemplateID", "999999"}}).Body)

        ' An update template: its text for the update form, its file staged under the update's GUID.
        Dim intCallID = NewRecord(1, "Password reset")
        BelroLorFixture.Scalar("INSERT INTO tbl_CallUpdateTemplates (TemplateName, Subject, Body, UpdateTypeID, CallStatusID) VALUES (N'Reset done', N'Your password', N'It has been reset.', 4, 3)")
        ' The template just inserted has the highest TemplateID.
        Dim intUpdateTemplateID = CInt(BelroLorFixture.Scalar("SELECT MAX(TemplateID) FROM tbl_CallUpdateTemplates"))
        ' The attachment is type 13 with a 4-byte object matching FileSize 4, attached to that
        ' update template.
        BelroLorFixture.Scalar("INSERT INTO tbl_TemplateAttachments (TemplateID, TemplateTypeID, ActionCount, SeqNum, FileName, FileSize, FileObject, SiteID) VALUES (@p0, 13, 1, 1, N'howto.txt', 4, 0x74657374, 0)", intUpdateTemplateID)
        Dim strGuid = Guid.NewGuid.ToString
        ' The update's GUID ties the attachment the service copies to the update the form will
        ' save.
        Dim upd = s.Send("updatetemplate.asmx/UpdateTemplate", New Dictionary(Of String, String) From {
            {"intTemplateID", intUpdateTemplateID.ToString}, {"intRecordID", intCallID.ToString}, {"intRecordTypeID", "1"}, {"strUpdateGUID", strGuid}})
        Assert.True(upd.Status = 200, upd.Body)
        Assert.Contains("<Subject>Your password</Subject>", upd.Body)
        Assert.Contains("<UpdateTypeID>4</UpdateTypeID>", upd.Body)
        ' The copied attachment is found by the call id together with the GUID.
        Assert.Equal("howto.txt", CStr(BelroLorFixture.Scalar("SELECT FileName FROM tbl_CallAuditAttach WHERE CallID = @p0 AND UpdateGUID = @p1", intCallID, strGuid)))
        ' An ampersand of the subject comes as the character, not as the text of its entity.
        BelroLorFixture.Scalar("INSERT INTO tbl_CallUpdateTemplates (TemplateName, Subject, Body, UpdateTypeID, CallStatusID) VALUES (N'Fan & filter', N'Fan & filter swapped', N'Done.', 1, 2)")
        ' Record id 0 is sent with the same GUID, and only the subject is checked.
        upd = s.Send("updatetemplate.asmx/UpdateTemplate", New Dictionary(Of String, String) From {
            {"intTemplateID", BelroLorFixture.Scalar("SELECT MAX(TemplateID) FROM tbl_CallUpdateTemplates").ToString}, {"intRecordID", "0"}, {"intRecordTypeID", "1"}, {"strUpdateGUID", strGuid}})
        ' Inside XML, the character & is written as &amp;. The text of the entity would appear as
        ' &amp;amp;.
        Assert.Contains("<Subject>Fan &amp; filter swapped</Subject>", upd.Body)

        ' Why the due date moved: the child calls' box only for a call with open children.
        Dim ask = s.Get("DueDate_Comments.aspx?callid=" & intCallID)
        Assert.True(ask.Status = 200, ask.Body)
        ' For a call with no children, the cbOverride box is rendered disabled.
        Assert.Matches("<input[^>]*id=""cbOverride""[^>]*disabled", ask.Body)
        ' A child call whose CallPID points at this call, with status 1, must make the box
        ' enabled.
        BelroLorFixture.Scalar("INSERT INTO tbl_Calls (CallID, CallPID, Subject, QueueID, CallStatusID) VALUES (@p0, @p1, N'Child', 1, 1)", New SystemTools With {.ConnectionString = BelroLorFixture.ConnectionString}.Get_NewCall(False), intCallID)
        Assert.DoesNotMatch("<input[^>]*id=""cbOverride""[^>]*disabled", s.Get("DueDate_Comments.aspx?callid=" & intCallID).Body)
    End Sub
    <Fact>
    Public Sub TaskTemplates_ListedDatedApplied_TimelineAndWorkflow()
        Dim s = SignedIn()
        ' A GUID tag keeps the template names unique across runs.
        Dim strTag = Guid.NewGuid.ToString("N").Substring(0, 6)
        Dim ids As New List(Of Integer)
        ' Both names start with Z, so both fall under letter 26 of the alphabetical list.
        For Each strName In {"Zeta check " & strTag, "Zeta swap " & strTag}
            BelroLorFixture.Scalar("INSERT INTO tbl_ActionTemplates (TemplateName, ActionTitle, ActionStatusID, PercentComplete, LastUpdated) VALUES (@p0, @p1, 1, 50, GETDATE())", strName, strName & " title")
            ids.Add(CInt(BelroLorFixture.Scalar("SELECT TemplateID FROM tbl_ActionTemplates WHERE TemplateName = @p0", strName)))
        Next
        ' The list by letter; a template applied to a task form; one removed.
        Dim list = s.Get("actiontemplate_list.aspx?alpha=26")
        Assert.True(list.Status = 200, list.Body)
        ' The body is HTML-decoded because the quotes in the cmdSelect attribute are encoded. The
        ' first template must appear with its id and name.
        Assert.Contains("cmdSelect(this, '" & ids(0) & "', 'Zeta check " & strTag & "');", Net.WebUtility.HtmlDecode(list.Body))
        ' Letter 1 must list no Zeta template.
        Assert.DoesNotContain("Zeta", s.Get("actiontemplate_list.aspx?alpha=1").Body)
        Dim xml = s.Send("actiontemplate.asmx/ActionTemplate", New Dictionary(Of String, String) From {{"intTemplateID", ids(1).ToString}})
        Assert.True(xml.Status = 200, xml.Body)
        Assert.Contains("<ActionTitle>Zeta swap " & strTag & " title</ActionTitle>", xml.Body)
        Assert.Contains("<PercentComplete>50</PercentComplete>", xml.Body)
        ' del=1 removes the second template, which the count below confirms.
        s.Get("actiontemplate_list.aspx?del=1&templateid=" & ids(1))
        Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_ActionTemplates WHERE TemplateID = @p0", ids(1))))
        ' Applying a template on the task form is behind the Tasks gate.
        AssertGate(s, "manage_action_rich.aspx?templateid=" & ids(0), "Tasks")

        ' On a call template (as its task tab adds it), the task is dated 1 day after the call is logged, due 2 hours later.
        BelroLorFixture.Scalar("INSERT INTO tbl_RecordTemplatesActions (TemplateID, RecordTypeID, ActionTemplateID, InstanceID) VALUES (1, 1, @p0, 1)", ids(0))
        AssertGate(s, "tasks.aspx?templateid=1&recordtypeid=1", "Tasks")
        Dim dates = s.Get("actiontemplate_duedate.aspx?templateid=1&recordtypeid=1&actiontemplateid=" & ids(0) & "&instanceid=1")
        Assert.True(dates.Status = 200, dates.Body)
        ' The logged date is relative to 1, sign 1, 1 day, and the due date is relative to 3, sign
        ' 1, 2 hours. These are stored in seconds: 1 × 86400 = 86400 and 2 × 3600 = 7200.
        Dim saved = Submit(s, dates, New Dictionary(Of String, String) From {{"lstLoggedRelativeTo", "1"}, {"lstLoggedSign", "1"}, {"lstLoggedDays", "1"},
            {"lstDueRelativeTo", "3"}, {"lstDueSign", "1"}, {"lstDueHours", "2"}})
        ' window.close() in the reply shows the dialog saved its values.
        Assert.Contains("window.close()", saved.Body)
        Assert.Equal(86400, CInt(BelroLorFixture.Scalar("SELECT LoggedRelativeToValue FROM tbl_RecordTemplatesActions WHERE TemplateID = 1 AND ActionTemplateID = @p0", ids(0))))
        Assert.Equal(7200, CInt(BelroLorFixture.Scalar("SELECT RelativeToValue FROM tbl_RecordTemplatesActions WHERE TemplateID = 1 AND ActionTemplateID = @p0", ids(0))))

        ' A call's tasks on the time line; the workflow behind its gate; a record type without tasks refused.
        Dim intCallID = NewRecord(1, "Office move")
        ' Two tasks on one call must both appear on its time line.
        NewTask(intCallID, 1, "Pack desks")
        NewTask(intCallID, 1, "Move printers")
        Dim timeline = s.Get("task_timeline.aspx?recordid=" & intCallID & "&recordtypeid=1")
        Assert.True(timeline.Status = 200, timeline.Body)
        Assert.Contains("Pack desks", timeline.Body)
        Assert.Contains("Move printers", timeline.Body)
        Assert.Contains("lstDisplayRes", timeline.Body)
        ' Record type 2 is refused with a redirect to denied.aspx.
        Dim wrong = s.Get("task_timeline.aspx?recordid=" & intCallID & "&recordtypeid=2")
        Assert.True(wrong.Status = 302 AndAlso wrong.Location.Contains("denied.aspx"), wrong.Status & " " & wrong.Body)
        Dim gate = s.Get("task_workflow.aspx?recordid=" & intCallID & "&recordtypeid=1")
        ' The workflow page's gate is module 18, not the Tasks module 6.
        Assert.Contains("LicenseRestriction.aspx?moduleid=18", gate.Location)
        ' Follow loads the redirect target, which must say the module is not included.
        Assert.Contains("The Task Workflow module is not included", s.Follow(gate).Body)
    End Sub
    <Fact>
    Public Sub Billing_TaskTimeAndCharge_TotalsShownOnTheArchivedTask()
        Dim s = SignedIn()
        ' Volume 78 points at this database in the same way as volume 77 in the update test, and
        ' its row is cleared first.
        BelroLorFixture.Scalar("DELETE FROM tbl_ArchiveVolumes WHERE ArchiveID = 78; INSERT INTO tbl_ArchiveVolumes (ArchiveID, ArchiveServer, ArchiveDatabase, ArchiveUID, ArchivePWD) VALUES (78, '127.0.0.1', 'belroLor', 'sa', 'StandIn#1433')")
        Dim intCallID = NewRecord(1, "Laptop repair")
        ' Each tuple holds the seconds booked, the charge, the expected time text and the expected
        ' charge text. For example, 5400 s shows as 1:30:00 and 12.5 shows as 12.50. The second
        ' task books nothing and must show 0:00:00 and 0.00.
        For Each bill In {Tuple.Create(5400, 12.5D, "1:30:00", "12.50"), Tuple.Create(0, 0D, "0:00:00", "0.00")}
            Dim oTask = NewTask(intCallID, 1, "Replace keyboard")
            ' Setting ArchiveID makes viewArchivedTask read the task through volume 78.
            BelroLorFixture.Scalar("UPDATE tbl_Actions SET ArchiveID = 78 WHERE TaskID = @p0", oTask.TaskID)
            ' As the task form's billing control saves it (the second task has no time or charge booked).
            If bill.Item1 <> 0 Then
                Dim oBilling As New TaskBillingDetails With {.ConnectionString = BelroLorFixture.ConnectionString, .TaskID = oTask.TaskID,
                    .CumulativeTime = bill.Item1, .EstimatedTime = 7200, .Charge = bill.Item2, .Quote = 20D, .RefNum = "PO-77", .NumTransactions = 2}
                ' SetBillingDetails writes the task's billing values. Its result is not checked
                ' here because the archived page must show them.
                oBilling.SetBillingDetails()
            End If
            Dim archived = s.Get("viewArchivedTask.aspx?taskid=" & oTask.TaskID)
            Assert.True(archived.Status = 200, archived.Body)
            Assert.Matches("<td>Time</td><td>" & bill.Item3 & "</td>", archived.Body)
            ' The space after the amount requires the charge text to end there, so 12.50 cannot
            ' match a longer figure.
            Assert.Matches("<td>Charge</td><td>" & bill.Item4 & " ", archived.Body)
        Next
    End Sub
End Class
