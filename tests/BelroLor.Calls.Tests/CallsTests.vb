' 009's call pages over HTTP, signed in as the administrator from the data script. The main frame's licence
' check sends a signed-in user to License.aspx (no key); the call pages are opened directly, as the frame's
' content frame opens them.
Imports System.Text.RegularExpressions

<Collection("belrolor")>
Partial Public Class CallsTests
    Private ReadOnly _fx As BelroLorFixture
    Private ReadOnly _intAdminID As Integer

    Public Sub New(fx As BelroLorFixture)
        _fx = fx
        Assert.True(fx.StartError Is Nothing, fx.StartError)
        _intAdminID = CInt(BelroLorFixture.Scalar("SELECT UserID FROM tbl_Users WHERE Username = @p0", "admin"))
        BelroLorFixture.Scalar("DELETE FROM tbl_UserLockout WHERE UserID = @p0", _intAdminID)
    End Sub

    ' Logs a call on manage_call_rich.aspx as the form posts it (save mode 2: save and close, which leaves it
    ' unlocked; 1: save and stay, the form reloads with the call locked to the user); gives the call's ID.
    Private Function LogCall(s As BelroLorSession, strSubject As String, Optional intSaveMode As Integer = 2, Optional strSkillGroup As String = "1",
                             Optional r As BelroLorSession.Reply = Nothing) As Integer
        If r Is Nothing Then r = s.Get("manage_call_rich.aspx")
        Assert.True(r.Status = 200, r.Body)
        Dim intCallID = CInt(Field(r, "hdnCallID"))
        Dim saved = Submit(s, r, New Dictionary(Of String, String) From {
            {"hdnSaveMode", intSaveMode.ToString}, {"txtProblem", strSubject}, {"txtDetails", "Printer on floor 2 shows error 50."},
            {"lstQueue", "1"}, {"lstSkillGroup", strSkillGroup}, {"lstUser", _intAdminID.ToString}, {"lstPriority", "2"},
            {"lstCallType", "1"}, {"lstReceivedBy", "1"}, {"lstKey1", "0"}, {"lstKey2", "0"}, {"lstKey3", "0"},
            {"txtFirstName", "Ann"}, {"txtLastName", "Lee"}, {"txtEmail", "ann.lee@example.com"}, {"txtPhone", "555 0100"}})
        If intSaveMode = 1 Then
            Assert.True(saved.Status = 200, saved.Body)
            Assert.Contains("Details [ " & intCallID.ToString & " - ", saved.Body)
        Else
            Assert.True(saved.Status = 302 AndAlso saved.Location.EndsWith("close.htm"), saved.Body)
        End If
        Return intCallID
    End Function

    <Fact>
    Public Sub LogCall_NewCallForm_SavedToCalls()
        Dim s = SignedIn()
        Dim strSubject = "Printer jam " & Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim intCallID = LogCall(s, strSubject, 1)

        Assert.Equal(strSubject, CStr(BelroLorFixture.Scalar("SELECT Subject FROM tbl_Calls WHERE CallID = @p0", intCallID)))
        Assert.Equal("ann.lee@example.com", CStr(BelroLorFixture.Scalar("SELECT Email FROM tbl_Calls WHERE CallID = @p0", intCallID)))
        Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT QueueID FROM tbl_Calls WHERE CallID = @p0", intCallID)))
        Assert.Equal(_intAdminID, CInt(BelroLorFixture.Scalar("SELECT UserID FROM tbl_Calls WHERE CallID = @p0", intCallID)))
        Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT CallStatusID FROM tbl_Calls WHERE CallID = @p0", intCallID)))
        ' The form's cascading lists as its script fills them: the queue's skill groups, then the group's users.
        Dim groups = s.Send("HDAssignment.asmx/Assignment", New Dictionary(Of String, String) From {{"intAssignmentLevel", "2"}, {"intParent1ID", "1"}, {"intParent2ID", "0"}})
        Assert.True(groups.Status = 200, groups.Body)
        Assert.Contains("<value>1</value>", groups.Body)
        Dim users = s.Send("HDAssignment.asmx/Assignment", New Dictionary(Of String, String) From {{"intAssignmentLevel", "3"}, {"intParent1ID", "1"}, {"intParent2ID", "1"}})
        Assert.Contains("<value>" & _intAdminID.ToString & "</value>", users.Body)
        Dim keys = s.Send("HDKeys.asmx/Keys", New Dictionary(Of String, String) From {{"intKeyLevel", "1"}, {"intParent1ID", "0"}, {"intParent2ID", "0"}, {"intQueueID", "1"}})
        Assert.True(keys.Status = 200, keys.Body)
        Assert.Matches("<keydata>\s*<text>{ Select Below }</text>\s*<value>0</value>\s*</keydata>", keys.Body)

        ' "call logged" in its history
        Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_CallAudit WHERE CallID = @p0 AND ActionID = 20", intCallID)))
    End Sub

    ' 013 logs a call from a due schedule (one tick of its timer, in this process) while an agent's new-call form,
    ' which took its number when it opened, is still open; then the agent saves the form.
    <Fact>
    Public Sub NewCallForm_WhileTheSchedulerLogsACall_EachCallKeepsItsNumberAndHistory()
        Dim s = SignedIn()
        Dim form = s.Get("manage_call_rich.aspx")
        Dim intFormCallID = CInt(Field(form, "hdnCallID"))

        Dim strScheduled = "Scheduled " & Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim oTemplate As New CallTemplateDetails With {.ConnectionString = BelroLorFixture.ConnectionString, .TemplateName = strScheduled, .Problem = strScheduled,
                                                       .QueueID = 1, .CallStatusID = 1, .PriorityID = 2, .UserID = _intAdminID, .HDUserID = _intAdminID}
        Dim intTemplateID = oTemplate.SetCallTemplateDetails()
        ' its last repeat, due ten minutes ago
        BelroLorFixture.Scalar("INSERT INTO tbl_CallSchedules (ScheduleName, TemplateID, DateEntered, ScheduleStatus, StartDate, EndDateStatus, NextDate, Repeat, RepeatCount, Frequency, Every, Weekdays, " &
                               "Sun, Mon, Tue, Wed, Thu, Fri, Sat, DayNum, WeekOfMonth, DayOfWeek) VALUES (@p0, @p1, @p2, 1, @p2, 2, @p3, 3, 2, 1, 1, 0, 1, 1, 1, 1, 1, 1, 1, 0, 0, 0)",
                               strScheduled, intTemplateID, Now, Now.AddMinutes(-10))
        Dim oScheduler As New BelroLorScheduler.Service1
        GetType(BelroLorScheduler.Service1).GetMethod("Timer1_Elapsed", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oScheduler, New Object() {Nothing, Nothing})
        Dim intScheduledID = CInt(BelroLorFixture.Scalar("SELECT CallID FROM tbl_Calls WHERE Subject = @p0", strScheduled))
        Dim intHistory = CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_CallAudit WHERE CallID = @p0", intScheduledID))
        Assert.NotEqual(intFormCallID, intScheduledID)

        Dim strSubject = "Agent's call " & Guid.NewGuid.ToString("N").Substring(0, 8)
        Assert.Equal(intFormCallID, LogCall(s, strSubject, 2, "1", form))

        Assert.Equal(strScheduled, CStr(BelroLorFixture.Scalar("SELECT Subject FROM tbl_Calls WHERE CallID = @p0", intScheduledID)))
        Assert.Equal(intHistory, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_CallAudit WHERE CallID = @p0", intScheduledID)))
        Assert.Equal(strSubject, CStr(BelroLorFixture.Scalar("SELECT Subject FROM tbl_Calls WHERE CallID = @p0", intFormCallID)))
    End Sub

    ' The skill groups as one text, to see that logging a call leaves them as they were.
    Private Shared Function GroupRows() As String
        Return CStr(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_Groups")) & "|" &
               CStr(BelroLorFixture.Scalar("SELECT ISNULL(GroupName, '') + '/' + ISNULL(GroupDesc, '') FROM tbl_Groups WHERE GroupID = 1"))
    End Function

    <Fact>
    Public Sub LogCall_WithAndWithoutSkillGroup_GroupsUnchangedAndNameInHistory()
        Dim s = SignedIn()
        Dim strBefore = GroupRows()
        Dim intWith = LogCall(s, "Group " & Guid.NewGuid.ToString("N").Substring(0, 8))
        Dim intWithout = LogCall(s, "No group " & Guid.NewGuid.ToString("N").Substring(0, 8), 2, "0")

        Assert.Equal(strBefore, GroupRows())
        Assert.EndsWith("|Support/Support", strBefore)
        ' The "call logged" entry names the call's skill group, or none.
        Assert.Contains("Skill Group: Support<br>", CStr(BelroLorFixture.Scalar("SELECT Description FROM tbl_CallAudit WHERE CallID = @p0 AND ActionID = 20", intWith)))
        Assert.Contains("Skill Group: <br>", CStr(BelroLorFixture.Scalar("SELECT Description FROM tbl_CallAudit WHERE CallID = @p0 AND ActionID = 20", intWithout)))
    End Sub

    <Fact>
    Public Sub WorkQueue_QueueShowsNewCall_SortedAndFiltered()
        Dim s = SignedIn()
        Dim strSubject = "Queue list " & Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim intCallID = LogCall(s, strSubject)

        ' The queue selector's "My calls" page: the user's queues and their skill groups, and the list it opens.
        Dim nav = s.Get("queue_navbar.aspx?queueid=-1&recordtypeid=1")
        Assert.True(nav.Status = 200, nav.Body)
        Assert.Matches("cat1 = new Category\('1', '[^']*', '1', (true|false)\);", nav.Body)
        Assert.Matches("cat1\.addSubCategory\('[^']*', '1'\);", nav.Body)
        Assert.Contains("calls.aspx", nav.Body)

        ' Newest first (sort 10 = call number, negative = descending): the call is on the first page.
        Dim list = s.Get("calls.aspx?queueid=1&orderbyid=-10")
        Assert.True(list.Status = 200, list.Body)
        Assert.Contains(strSubject, list.Body)
        Assert.Contains("cmdRecordDblClick(this, &#39;" & intCallID.ToString & "&#39;)", list.Body)

        ' Filtered to closed calls (the status list posts txtCallStatusID): the open call is not there.
        Dim closed = Submit(s, list, New Dictionary(Of String, String) From {{"txtCallStatusID", "3"}})
        Assert.True(closed.Status = 200, closed.Body)
        Assert.DoesNotContain(strSubject, closed.Body)

        ' Back to current calls, oldest first: the list still counts it, on its last page.
        Dim current = Submit(s, closed, New Dictionary(Of String, String) From {{"txtCallStatusID", "0"}, {"txtOrderByID", "10"}})
        Dim intPages = CInt(Regex.Match(current.Body, "id=""lblNumPages"">(\d+)<").Groups(1).Value)
        Dim last = Submit(s, current, New Dictionary(Of String, String) From {{"lstPageNum", intPages.ToString}})
        Assert.Contains(strSubject, last.Body)
    End Sub

    ' Opens the call's update form and sends an update of the given type with the given text.
    Private Function SendUpdate(s As BelroLorSession, intCallID As Integer, fields As Dictionary(Of String, String)) As BelroLorSession.Reply
        Dim form = s.Get("updaterich.aspx?callid=" & intCallID.ToString)
        Assert.True(form.Status = 200, form.Body)
        Assert.Equal(intCallID.ToString, Field(form, "hdnCallID"))
        ' Opening the form locks the call to this user.
        Assert.Equal(_intAdminID, CInt(BelroLorFixture.Scalar("SELECT CallLocked FROM tbl_Calls WHERE CallID = @p0", intCallID)))
        Return Submit(s, form, fields)
    End Function

    <Fact>
    Public Sub UpdateCall_SendEmail_AuditRowQueuedForMail()
        Dim s = SignedIn()
        Dim intCallID = LogCall(s, "Update " & Guid.NewGuid.ToString("N").Substring(0, 8))
        Dim intBefore = CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_CallAudit WHERE CallID = @p0", intCallID))

        Dim r = SendUpdate(s, intCallID, New Dictionary(Of String, String) From {
            {"lstUpdateType", "4"}, {"lstStatus", "2"}, {"txtTo", "ann.lee@example.com"}, {"txtSubject", "Your printer"},
            {"txtHTMLDocument", "We have ordered a new fuser unit."}})
        Assert.True(r.Status = 200 OrElse r.Status = 302, r.Body)

        ' Audit 26 (e-mail), addressed, its subject tagged with the call, marked for 012's mail-out.
        Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_CallAudit WHERE CallID = @p0 AND ActionID = 26 AND SendMail = 1 AND MailTo = 'ann.lee@example.com' AND Subject LIKE '%Your printer%CALL:" & intCallID.ToString & "%' AND Notes LIKE '%new fuser unit%'", intCallID)))
        Assert.True(CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_CallAudit WHERE CallID = @p0", intCallID)) > intBefore)
        ' The status moved to In Progress and the call is unlocked again.
        Assert.Equal(2, CInt(BelroLorFixture.Scalar("SELECT CallStatusID FROM tbl_Calls WHERE CallID = @p0", intCallID)))
        Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT CallLocked FROM tbl_Calls WHERE CallID = @p0", intCallID)))
        ' A call of status 9 is refused by the form and left unlocked.
        BelroLorFixture.Scalar("UPDATE tbl_Calls SET CallStatusID = 9 WHERE CallID = @p0", intCallID)
        s.Get("updaterich.aspx?callid=" & intCallID.ToString)
        Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT CallLocked FROM tbl_Calls WHERE CallID = @p0", intCallID)))
    End Sub

    <Fact>
    Public Sub CloseCall_ResolveAndClose_StatusClosedWithClosureType()
        Dim s = SignedIn()
        Dim intCallID = LogCall(s, "Close " & Guid.NewGuid.ToString("N").Substring(0, 8))

        Dim r = SendUpdate(s, intCallID, New Dictionary(Of String, String) From {
            {"lstUpdateType", "3"}, {"lstStatus", "3"}, {"lstClosureType", "1"}, {"lstResolvedBy", _intAdminID.ToString},
            {"txtHTMLDocument", "Fuser unit replaced; test page printed."}})
        Assert.True(r.Status = 200 OrElse r.Status = 302, r.Body)

        Assert.Equal(3, CInt(BelroLorFixture.Scalar("SELECT CallStatusID FROM tbl_Calls WHERE CallID = @p0", intCallID)))
        Assert.Equal(_intAdminID, CInt(BelroLorFixture.Scalar("SELECT ResUserID FROM tbl_Calls WHERE CallID = @p0", intCallID)))
        ' Audit 16 (resolve and close) with the comments.
        Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_CallAudit WHERE CallID = @p0 AND ActionID = 16 AND Notes LIKE '%Fuser unit replaced%'", intCallID)))

        ' The closed call leaves the queue's current list and shows under "Closed".
        Dim list = s.Get("calls.aspx?queueid=1&orderbyid=-10&callstatusid=3")
        Assert.Contains("cmdRecordDblClick(this, &#39;" & intCallID.ToString & "&#39;)", list.Body)
    End Sub

    ' The list's "mark dead" and "close it and its duplicates": the calls of the same status, subject, requester
    ' and day as the one chosen (the day as CorrectFormat answers a date without a time).
    <Theory>
    <InlineData("hdnBulkDead", 6)>
    <InlineData("hdnBulkClose", 3)>
    Public Sub WorkQueue_BulkStatus_ReachesTheDuplicates(strField As String, intStatusID As Integer)
        Dim s = SignedIn()
        Dim strSubject = "Duplicate " & Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim intFirst = LogCall(s, strSubject), intSecond = LogCall(s, strSubject), intForeign = LogCall(s, strSubject)
        ' A duplicate moved to a queue the user is not a member of is left as it is.
        BelroLorFixture.Scalar("UPDATE tbl_Calls SET QueueID = 987654 WHERE CallID = @p0", intForeign)
        Dim list = s.Get("calls.aspx?queueid=1&orderbyid=-10")
        Dim r = Submit(s, list, New Dictionary(Of String, String) From {{strField, intFirst.ToString}})
        Assert.True(r.Status = 200, r.Body)
        For Each intCallID In {intFirst, intSecond}
            Assert.Equal(intStatusID, CInt(BelroLorFixture.Scalar("SELECT CallStatusID FROM tbl_Calls WHERE CallID = @p0", intCallID)))
        Next
        Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT CallStatusID FROM tbl_Calls WHERE CallID = @p0", intForeign)))
    End Sub

    ' A subject and a requester name holding markup characters are shown as text in the queue's list.
    <Fact>
    Public Sub WorkQueue_SubjectAndRequesterName_ShownAsText()
        Dim s = SignedIn()
        Dim strTag = Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim intCallID = LogCall(s, "Bits & <Bytes> " & strTag)
        BelroLorFixture.Scalar("UPDATE tbl_Calls SET FirstName = @p1 WHERE CallID = @p0", intCallID, "Ann <" & strTag & ">")
        Dim list = s.Get("calls.aspx?queueid=1&orderbyid=-10")
        Assert.True(list.Status = 200, list.Body)
        Assert.Contains("Bits &amp; &lt;Bytes&gt; " & strTag, list.Body)
        Assert.Contains("Ann &lt;" & strTag & "&gt;", list.Body)
        Assert.DoesNotContain("<" & strTag & ">", list.Body)
    End Sub

    <Fact>
    Public Sub OpenCall_ShowsItsDetails_EditSavedWithAudit()
        Dim s = SignedIn()
        Dim strSubject = "Open " & Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim intCallID = LogCall(s, strSubject)

        Dim r = s.Get("manage_call_rich.aspx?callid=" & intCallID.ToString)
        Assert.True(r.Status = 200, r.Body)
        Assert.Contains("Details [ " & intCallID.ToString & " - Open ]", r.Body)
        Assert.Equal(strSubject, Field(r, "txtProblem"))
        Assert.Equal("ann.lee@example.com", Field(r, "txtEmail"))
        Assert.Equal("1", Field(r, "hdnUpdate"))

        ' Edited and saved and closed: the call holds the new subject, its history the change, and it is unlocked.
        Dim saved = Submit(s, r, New Dictionary(Of String, String) From {{"hdnSaveMode", "2"}, {"txtProblem", strSubject & " (edited)"}})
        Assert.True(saved.Status = 302, saved.Body)
        Assert.Equal(strSubject & " (edited)", CStr(BelroLorFixture.Scalar("SELECT Subject FROM tbl_Calls WHERE CallID = @p0", intCallID)))
        Assert.True(CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_CallAudit WHERE CallID = @p0 AND ActionID <> 20 AND ActionID <> 23", intCallID)) > 0)
        Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT CallLocked FROM tbl_Calls WHERE CallID = @p0", intCallID)))

        ' A call locked by someone else is refused.
        BelroLorFixture.Scalar("UPDATE tbl_Calls SET CallLocked = 999 WHERE CallID = @p0", intCallID)
        Dim locked = s.Get("manage_call_rich.aspx?callid=" & intCallID.ToString)
        Assert.Equal(302, locked.Status)
        Assert.Equal("/SystemMsg.aspx?msgmode=1&callid=" & intCallID.ToString, locked.Location)
        Assert.Contains("is locked by another user", s.Follow(locked).Body)
        BelroLorFixture.Scalar("UPDATE tbl_Calls SET CallLocked = 0 WHERE CallID = @p0", intCallID)
    End Sub

    <Fact>
    Public Sub CallHistory_ListsTheUpdate_FlagMarksIt()
        Dim s = SignedIn()
        Dim intCallID = LogCall(s, "History " & Guid.NewGuid.ToString("N").Substring(0, 8))
        SendUpdate(s, intCallID, New Dictionary(Of String, String) From {
            {"lstUpdateType", "4"}, {"lstStatus", "2"}, {"txtTo", "ann.lee@example.com"}, {"txtSubject", "Toner on its way"},
            {"txtHTMLDocument", "A toner cartridge was sent."}})
        Dim intActionCount = CInt(BelroLorFixture.Scalar("SELECT ActionCount FROM tbl_CallAudit WHERE CallID = @p0 AND ActionID = 26", intCallID))

        Dim r = s.Get("action_log.aspx?recordtypeid=1&recordid=" & intCallID.ToString)
        Assert.True(r.Status = 200, r.Body)
        Assert.Contains("Toner on its way", r.Body)
        Assert.Contains("cmdRecordDblClick(this, &#39;" & intActionCount.ToString & "&#39;)", r.Body)
        Assert.Equal(CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_CallAudit WHERE CallID = @p0", intCallID)).ToString,
                     Regex.Match(r.Body, "id=""lblNumRecords"">(\d+)<").Groups(1).Value)

        ' The entry opened (a double click): its message and address, and it is marked read.
        Dim details = s.Get("action_details.aspx?callid=" & intCallID.ToString & "&actioncount=" & intActionCount.ToString)
        Assert.True(details.Status = 200, details.Body)
        Assert.Contains("A toner cartridge was sent.", Field(details, "hdnMessage"))
        Assert.Equal("ann.lee@example.com", Field(details, "txtTo"))
        Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT IsUnread FROM tbl_CallAudit WHERE ActionCount = @p0", intActionCount)))

        ' The row's menu flags the entry (mark 1).
        Dim flagged = Submit(s, r, New Dictionary(Of String, String) From {{"hdnActionCount", intActionCount.ToString}, {"hdnMarkAs", "1"}})
        Assert.True(flagged.Status = 200, flagged.Body)
        Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT Flag FROM tbl_CallAudit WHERE ActionCount = @p0", intActionCount)))
    End Sub

    ' A request of the session whose answer is read as bytes (a file download); multipart when a file is given.
    Private Shared Function Bytes(s As BelroLorSession, strPage As String, Optional fields As Dictionary(Of String, String) = Nothing,
                                  Optional strFileName As String = Nothing, Optional bytFile As Byte() = Nothing) As Byte()
        Dim req = CType(Net.WebRequest.Create(BelroLorSession.Url(strPage)), Net.HttpWebRequest)
        req.CookieContainer = s.Cookies
        req.AllowAutoRedirect = False
        If fields IsNot Nothing Then
            Dim strBoundary = "----calls" & Guid.NewGuid.ToString("N")
            req.Method = "POST"
            req.ContentType = "multipart/form-data; boundary=" & strBoundary
            Using body As New MemoryStream
                Dim write = Sub(t As String)
                            Dim b = Text.Encoding.UTF8.GetBytes(t)
                            body.Write(b, 0, b.Length)
                        End Sub
                For Each kv In fields
                    write("--" & strBoundary & vbCrLf & "Content-Disposition: form-data; name=""" & kv.Key & """" & vbCrLf & vbCrLf & kv.Value & vbCrLf)
                Next
                If bytFile IsNot Nothing Then
                    write("--" & strBoundary & vbCrLf & "Content-Disposition: form-data; name=""file0""; filename=""" & strFileName & """" & vbCrLf & "Content-Type: application/octet-stream" & vbCrLf & vbCrLf)
                    body.Write(bytFile, 0, bytFile.Length)
                    write(vbCrLf)
                End If
                write("--" & strBoundary & "--" & vbCrLf)
                Using rs = req.GetRequestStream()
                    body.WriteTo(rs)
                End Using
            End Using
        End If
        Using resp = CType(req.GetResponse(), Net.HttpWebResponse), ms As New MemoryStream
            resp.GetResponseStream().CopyTo(ms)
            Return ms.ToArray()
        End Using
    End Function

    <Fact>
    Public Sub AttachFile_UploadedWithUpdate_DownloadsByteForByte()
        Dim s = SignedIn()
        Dim intCallID = LogCall(s, "Attach " & Guid.NewGuid.ToString("N").Substring(0, 8))
        Dim bytFile(4999) As Byte
        Dim rnd As New Random(intCallID)
        rnd.NextBytes(bytFile)
        bytFile(0) = 0 : bytFile(1) = 13 : bytFile(2) = 10

        ' The update form's attachment key, and the upload page it opens for it (with the user's API token).
        Dim form = s.Get("updaterich.aspx?callid=" & intCallID.ToString)
        Dim strGuid = Field(form, "updateguid")
        Assert.NotEqual("", strGuid)
        Dim mgr = s.Get("attachmentmgr.aspx?recordtypeid=1&recordid=" & intCallID.ToString & "&attactioncount=0&updateguid=" & strGuid)
        Assert.True(mgr.Status = 200, mgr.Body)
        Dim strToken = Regex.Match(mgr.Body, "var AuthToken = ""([^""]*)""").Groups(1).Value
        Assert.NotEqual("", strToken)

        ' The page's script posts the file to the upload service.
        Dim strReply = Text.Encoding.UTF8.GetString(Bytes(s, "api/versaUploadAttachment/FileUploadService/" & Uri.EscapeDataString(strToken),
            New Dictionary(Of String, String) From {{"RecordTypeID", "1"}, {"RecordID", intCallID.ToString}, {"ActionCount", "0"}, {"UpdateGUID", strGuid}, {"TemplateID", "0"}},
            "error-log.pdf", bytFile))
        Assert.Contains("Success: 1", strReply)
        Assert.Contains("error-log.pdf", s.Get("attachments.aspx?pagemode=1&recordtypeid=1&actioncount=0&recordid=" & intCallID.ToString & "&updateguid=" & strGuid).Body)

        ' Sending the update binds the file to its history entry.
        Submit(s, form, New Dictionary(Of String, String) From {{"lstUpdateType", "1"}, {"txtHTMLDocument", "Log attached."}})
        Dim intActionCount = CInt(BelroLorFixture.Scalar("SELECT ActionCount FROM tbl_CallAuditAttach WHERE CallID = @p0 AND FileName = @p1", intCallID, "error-log.pdf"))
        ' stored as sent (010's getattachment.aspx hands out the whole stored object)
        Assert.Equal(bytFile.Length, CInt(BelroLorFixture.Scalar("SELECT DATALENGTH(FileObject) FROM tbl_CallAuditAttach WHERE CallID = @p0", intCallID)))
        Assert.Equal(14, CInt(BelroLorFixture.Scalar("SELECT ActionID FROM tbl_CallAudit WHERE ActionCount = @p0", intActionCount)))

        ' The call's file list links it; the link streams the same bytes.
        Dim list = s.Get("attachments.aspx?pagemode=0&recordtypeid=1&recordid=" & intCallID.ToString)
        Dim strLink = Net.WebUtility.HtmlDecode(Regex.Match(list.Body, "href=""(getattachment\.aspx\?[^""]*)""[^>]*>error-log\.pdf<").Groups(1).Value)
        Assert.NotEqual("", strLink)
        Assert.Equal(bytFile, Bytes(s, strLink))
        ' served with the content type of its file type
        Dim req = CType(Net.WebRequest.Create(BelroLorSession.Url(strLink)), Net.HttpWebRequest)
        req.CookieContainer = s.Cookies
        Using resp = req.GetResponse()
            Assert.StartsWith("application/pdf", resp.ContentType)
        End Using
    End Sub

    <Fact>
    Public Sub WorkQueue_UnlockIcon_FreesOnlyOwnLock()
        Dim s = SignedIn()
        Dim intMine = LogCall(s, "Lock mine " & Guid.NewGuid.ToString("N").Substring(0, 8), 1)
        Dim intTheirs = LogCall(s, "Lock theirs " & Guid.NewGuid.ToString("N").Substring(0, 8))
        BelroLorFixture.Scalar("UPDATE tbl_Calls SET CallLocked = 999 WHERE CallID = @p0", intTheirs)
        Try
            Dim list = s.Get("calls.aspx?queueid=1&orderbyid=-10")
            Assert.Contains("cmdUnlockCall(&#39;" & intMine.ToString & "&#39;)", list.Body)

            ' The lock icon posts txtUnlockCallID: the user's own lock is cleared, another user's stays.
            list = Submit(s, list, New Dictionary(Of String, String) From {{"txtUnlockCallID", intMine.ToString}})
            Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT CallLocked FROM tbl_Calls WHERE CallID = @p0", intMine)))
            Submit(s, list, New Dictionary(Of String, String) From {{"txtUnlockCallID", intTheirs.ToString}})
            Assert.Equal(999, CInt(BelroLorFixture.Scalar("SELECT CallLocked FROM tbl_Calls WHERE CallID = @p0", intTheirs)))
        Finally
            BelroLorFixture.Scalar("UPDATE tbl_Calls SET CallLocked = 0 WHERE CallID = @p0", intTheirs)
        End Try
    End Sub
End Class
