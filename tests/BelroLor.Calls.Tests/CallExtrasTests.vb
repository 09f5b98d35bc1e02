' 009's call extras over HTTP: deep links, a call's properties, the lite pages, archive and stored mail.
Imports System.Text.RegularExpressions

Partial Public Class CallsTests

    ' goto_record.aspx finds a call by its number and hands it to gotocall.asmx, whose answer opens it.
    <Fact>
    Public Sub DeepLink_GotoRecord_FindsTheCallAndGotoCallChecksIt()
        Dim s = SignedIn()
        For Each intCallID In {LogCall(s, "Deep link A"), LogCall(s, "Deep link B")}
            Dim r = s.Get("goto_record.aspx?recordid=" & intCallID.ToString)
            Assert.True(r.Status = 200, r.Body)
            Assert.Contains("cmdGotoRecord(" & intCallID.ToString & ", 1);", r.Body)
            Dim check = s.Send("gotocall.asmx/CheckCall", New Dictionary(Of String, String) From {{"intCallID", intCallID.ToString}, {"intUserID", _intAdminID.ToString}, {"intFMode", "0"}})
            Assert.True(check.Status = 200, check.Body)
            Assert.Contains("<callvalid>true</callvalid>", check.Body)
            Assert.Contains("<uservalid>true</uservalid>", check.Body)
        Next
        Dim intNone = CInt(BelroLorFixture.Scalar("SELECT MAX(CallID) FROM tbl_Calls")) + 1000
        Assert.Equal("0", Field(s.Get("goto_record.aspx?recordid=" & intNone.ToString), "hdnRecordCount"))
        Assert.Contains("<callvalid>false</callvalid>", s.Send("gotocall.asmx/CheckCall", New Dictionary(Of String, String) From {{"intCallID", intNone.ToString}, {"intUserID", _intAdminID.ToString}, {"intFMode", "0"}}).Body)
    End Sub

    ' A call locked by a user whose name holds an ampersand and angle brackets: gotocall.asmx still answers.
    <Fact>
    Public Sub GotoCall_LockedByANameWithAnAmpersand_Answers()
        Dim s = SignedIn()
        Dim intCallID = LogCall(s, "Locked by Bits")
        Dim intUserID = CInt(BelroLorFixture.Scalar("INSERT INTO tbl_Users (Username, FirstName, LastName, LogonStatus, Archived) VALUES (@p0, N'Bits &', N'<Bytes>', 1, 0); SELECT CAST(SCOPE_IDENTITY() AS int)", "bits" & Guid.NewGuid.ToString("N").Substring(0, 8)))
        BelroLorFixture.Scalar("UPDATE tbl_Calls SET CallLocked = @p1 WHERE CallID = @p0", intCallID, intUserID)
        Dim check = s.Send("gotocall.asmx/CheckCall", New Dictionary(Of String, String) From {{"intCallID", intCallID.ToString}, {"intUserID", _intAdminID.ToString}, {"intFMode", "0"}})
        Assert.True(check.Status = 200, check.Body)
        Assert.Contains("<lockedby>Bits &amp; &lt;Bytes&gt;</lockedby>", check.Body)
    End Sub

    ' properties.aspx shows a call's logged date and saves another one typed there; a date that is none changes nothing.
    <Fact>
    Public Sub Properties_LoggedDateChanged_Saved()
        Dim s = SignedIn()
        For Each strSubject In {"Properties A", "Properties B"}
            Dim intCallID = LogCall(s, strSubject)
            Dim r = s.Get("properties.aspx?recordid=" & intCallID.ToString & "&recordtypeid=1")
            Assert.True(r.Status = 200, r.Body)
            Dim strShown = Field(r, "txtLoggedDate")
            Assert.NotEqual("", strShown)
            Dim datBefore = CDate(BelroLorFixture.Scalar("SELECT DateEntered FROM tbl_Calls WHERE CallID = @p0", intCallID))
            Assert.Equal(302, Submit(s, r, New Dictionary(Of String, String) From {{"txtLoggedDate", "not a date"}}).Status)
            Assert.Equal(datBefore, CDate(BelroLorFixture.Scalar("SELECT DateEntered FROM tbl_Calls WHERE CallID = @p0", intCallID)))
            Assert.Equal(302, Submit(s, r, New Dictionary(Of String, String) From {{"txtLoggedDate", strShown.Replace(datBefore.Year.ToString, (datBefore.Year - 1).ToString)}}).Status)
            Assert.Equal(datBefore.Year - 1, CDate(BelroLorFixture.Scalar("SELECT DateEntered FROM tbl_Calls WHERE CallID = @p0", intCallID)).Year)
        Next
    End Sub

    ' The lite user interface: its frame stays behind the licence check; a call logged in manage_call_lite.aspx is listed
    ' by its queue in mainlite8.aspx (callslite), gets a comment and is closed in updatelite.aspx, which goes to closelite.htm.
    <Fact>
    Public Sub Lite_LogListUpdateClose_TwoCalls()
        Dim s = SignedIn()
        Assert.EndsWith("License.aspx?error=1", s.Get("mainlite.aspx").Location)
        For Each strSubject In {"Lite printer " & Guid.NewGuid.ToString("N").Substring(0, 8), "Lite scanner " & Guid.NewGuid.ToString("N").Substring(0, 8)}
            Dim form = s.Get("manage_call_lite.aspx")
            Assert.True(form.Status = 200, form.Body)
            Dim intCallID = CInt(Field(form, "txtCallID"))
            Dim saved = Submit(s, form, New Dictionary(Of String, String) From {
                {"hdnSaveMode", "1"}, {"txtProblem", strSubject}, {"txtDetails", "Paper jam."}, {"lstQueue", "1"}, {"lstSkillGroup", "1"},
                {"lstUser", _intAdminID.ToString}, {"lstPriority", "2"}, {"lstCallType", "1"}, {"lstReceivedBy", "1"},
                {"txtFirstName", "Bo"}, {"txtLastName", "Ek"}, {"txtEmail", "bo.ek@example.com"}})
            Assert.True(saved.Status = 200, saved.Body)
            Assert.Equal(strSubject, Field(saved, "txtProblem"))
            Assert.Equal(strSubject, CStr(BelroLorFixture.Scalar("SELECT Subject FROM tbl_Calls WHERE CallID = @p0", intCallID)))
            Assert.Contains("manage_call_lite.aspx?callid=" & intCallID.ToString & """", s.Get("mainlite8.aspx?pagemode=2&queueid=1&callstatusid=-1").Body)

            Dim update = s.Get("updatelite.aspx?callid=" & intCallID.ToString)
            Assert.True(update.Status = 200, update.Body)
            Dim sent = Submit(s, update, New Dictionary(Of String, String) From {{"lstUpdateType", "1"}, {"lstStatus", "2"}, {"txtBody", "Tray two cleared."}})
            Assert.True(sent.Status = 302 AndAlso sent.Location.EndsWith("closelite.htm"), sent.Body)
            Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_CallAudit WHERE CallID = @p0 AND Notes LIKE '%Tray two cleared%'", intCallID)))
            ' A reply to that update, which has no subject, takes the call's subject.
            Dim intAction = CInt(BelroLorFixture.Scalar("SELECT ActionCount FROM tbl_CallAudit WHERE CallID = @p0 AND Notes LIKE '%Tray two cleared%'", intCallID))
            BelroLorFixture.Scalar("UPDATE tbl_CallAudit SET Subject = '' WHERE ActionCount = @p0", intAction)
            Assert.Equal("RE: " & strSubject, Field(s.Get("updatelite.aspx?callid=" & intCallID.ToString & "&reqactioncount=" & intAction.ToString), "txtSubject"))

            sent = Submit(s, s.Get("updatelite.aspx?callid=" & intCallID.ToString), New Dictionary(Of String, String) From {
                {"lstUpdateType", "3"}, {"lstStatus", "3"}, {"lstClosureType", "1"}, {"lstResolvedBy", _intAdminID.ToString}, {"txtBody", "Fixed."}})
            Assert.Equal(302, sent.Status)
            Assert.Equal(3, CInt(BelroLorFixture.Scalar("SELECT CallStatusID FROM tbl_Calls WHERE CallID = @p0", intCallID)))
            Assert.DoesNotContain("manage_call_lite.aspx?callid=" & intCallID.ToString & """", s.Get("mainlite8.aspx?pagemode=2&queueid=1&callstatusid=-1").Body)
        Next
        ' A call of no such number is refused.
        Dim intNone = CInt(BelroLorFixture.Scalar("SELECT MAX(CallID) FROM tbl_Calls")) + 1000
        Assert.Contains("SystemMsg.aspx?msgmode=2", s.Get("manage_call_lite.aspx?callid=" & intNone.ToString).Location)
    End Sub

    ' Sends an update of the call with a file uploaded as the update form's script uploads it; gives the file's
    ' ActionCount and SeqNum.
    Private Function AttachToUpdate(s As BelroLorSession, intCallID As Integer, strFileName As String, bytFile As Byte()) As Integer()
        Dim form = s.Get("updaterich.aspx?callid=" & intCallID.ToString)
        Dim strGuid = Field(form, "updateguid")
        Dim mgr = s.Get("attachmentmgr.aspx?recordtypeid=1&recordid=" & intCallID.ToString & "&attactioncount=0&updateguid=" & strGuid)
        Dim strToken = Regex.Match(mgr.Body, "var AuthToken = ""([^""]*)""").Groups(1).Value
        Assert.Contains("Success: 1", Text.Encoding.UTF8.GetString(Bytes(s, "api/versaUploadAttachment/FileUploadService/" & Uri.EscapeDataString(strToken),
            New Dictionary(Of String, String) From {{"RecordTypeID", "1"}, {"RecordID", intCallID.ToString}, {"ActionCount", "0"}, {"UpdateGUID", strGuid}, {"TemplateID", "0"}},
            strFileName, bytFile)))
        Submit(s, form, New Dictionary(Of String, String) From {{"lstUpdateType", "1"}, {"txtHTMLDocument", "File attached."}})
        Return {CInt(BelroLorFixture.Scalar("SELECT ActionCount FROM tbl_CallAuditAttach WHERE CallID = @p0 AND FileName = @p1", intCallID, strFileName)),
                CInt(BelroLorFixture.Scalar("SELECT SeqNum FROM tbl_CallAuditAttach WHERE CallID = @p0 AND FileName = @p1", intCallID, strFileName))}
    End Function

    ' A stored e-mail opens in modules/ShowMessage/ShowMessage.aspx (where getattachment.aspx sends it), whose parser
    ' stays behind its licence; a stored file is shown in place through getstream.aspx; ShowMessageStream.aspx has
    ' nothing to give before a message was shown.
    <Fact>
    Public Sub StoredMail_OpensInShowMessage_FileThroughGetStream()
        Dim s = SignedIn()
        ' getattachment.aspx shows a stored e-mail when RenderEMLAttachments is set (the settings page reloads them).
        Dim reload = Sub(strValue As String)
                         BelroLorFixture.Scalar("UPDATE tbl_ApplicationSettings SET Value1 = @p0 WHERE Name = @p1", strValue, "RenderEMLAttachments")
                         s.Send("manage_global_settings.aspx?typeid=1", New Dictionary(Of String, String) From {{"__EVENTTARGET", ""}, {"hdnReload", "1"}})
                     End Sub
        reload("1")
        Try
        For Each strName In {"Stored mail A", "Stored mail B"}
            Dim intCallID = LogCall(s, strName)
            Dim bytMail = Text.Encoding.ASCII.GetBytes("From: ann.lee@example.com" & vbCrLf & "To: desk@example.com" & vbCrLf & "Subject: " & strName & vbCrLf & vbCrLf & "Hello." & vbCrLf)
            Dim ids = AttachToUpdate(s, intCallID, "mail.eml", bytMail)
            Dim r = s.Get("getattachment.aspx?siteid=1&recordtypeid=1&actioncount=" & ids(0).ToString & "&seqnum=" & ids(1).ToString)
            Assert.True(r.Status = 302 AndAlso r.Location.Contains("modules/ShowMessage/ShowMessage.aspx?"), r.Body)
            Dim shown = s.Follow(r)
            Assert.True(shown.Status = 200, shown.Body)
            Assert.Contains("There was an error parsing the message.", shown.Body)
            Assert.Contains("LicenseException", shown.Body)

            Dim bytText = Text.Encoding.ASCII.GetBytes("report of " & strName)
            ids = AttachToUpdate(s, intCallID, "report.txt", bytText)
            Assert.Equal(bytText, Bytes(s, "getstream.aspx?recordtypeid=1&actioncount=" & ids(0).ToString & "&seqnum=" & ids(1).ToString))
        Next
        Finally
            reload("0")
        End Try
        Assert.Equal(404, s.Get("modules/ShowMessage/ShowMessageStream.aspx?index=1").Status)
    End Sub

    ' The call forms label each requester field by its name (SysLabel15-18 are Division, Department, Location, Computer)
    ' and the solution type list by SysLabel6.
    <Fact>
    Public Sub CallForms_EachFieldBesideItsLabel()
        Dim s = SignedIn()
        For Each strPage In {"manage_call_rich.aspx", "manage_call_lite.aspx"}
            Dim r = Open(s, strPage)
            Assert.Matches("<td>E-mail</td><td><input[^>]*id=""txtEmail""", r.Body)
            Assert.Matches(">Computer</span></td><td><input[^>]*id=""txtComputer""", r.Body)
            Assert.Matches("<h4>Solution &nbsp; <span[^>]*>Solution Type</span> <select[^>]*id=""lstSolutionType""", r.Body)
        Next
    End Sub

    ' An archived call is read from its archive volume (here this database): its details, and its files through
    ' getarchivedattachment.aspx and getarchivedstream.aspx; a call not archived is refused.
    <Fact>
    Public Sub ArchivedCall_ReadFromItsVolume_WithItsFiles()
        Dim s = SignedIn()
        BelroLorFixture.Scalar("DELETE FROM tbl_ArchiveVolumes WHERE ArchiveID = 79; INSERT INTO tbl_ArchiveVolumes (ArchiveID, ArchiveServer, ArchiveDatabase, ArchiveUID, ArchivePWD) VALUES (79, '127.0.0.1', 'belroLor', 'sa', 'StandIn#1433')")
        For Each strSubject In {"Archived printer", "Archived scanner"}
            Dim intCallID = LogCall(s, strSubject)
            Dim bytFile = Text.Encoding.ASCII.GetBytes("log of " & strSubject)
            Dim ids = AttachToUpdate(s, intCallID, "archived.log", bytFile)
            ' the file as one logged with the call (the archived page lists those)
            ids(0) = CInt(BelroLorFixture.Scalar("SELECT ActionCount FROM tbl_CallAudit WHERE CallID = @p0 AND ActionID = 20", intCallID))
            BelroLorFixture.Scalar("UPDATE tbl_CallAuditAttach SET ActionCount = @p1 WHERE CallID = @p0", intCallID, ids(0))
            Assert.Contains("was not found", s.Get("viewArchivedCall.aspx?callid=" & intCallID.ToString).Body)

            BelroLorFixture.Scalar("UPDATE tbl_Calls SET ArchiveID = 79 WHERE CallID = @p0", intCallID)
            Dim r = s.Get("viewArchivedCall.aspx?callid=" & intCallID.ToString)
            Assert.True(r.Status = 200, r.Body)
            Assert.Contains(intCallID.ToString & ": " & strSubject, r.Body)
            ' each field beside its label
            Assert.Contains("<td>E-mail</td><td>ann.lee@example.com</td>", r.Body)
            Assert.Contains("Description</span></h4><div class=""readingtext"">", r.Body)
            Dim strLink = Net.WebUtility.HtmlDecode(Regex.Match(r.Body, "href=""(getarchivedattachment\.aspx\?[^""]*)""").Groups(1).Value)
            Assert.Contains("&seqnum=" & ids(1).ToString, strLink)
            Assert.Equal(bytFile, Bytes(s, strLink))
            Assert.Equal(bytFile, Bytes(s, "getarchivedstream.aspx?recordid=" & intCallID.ToString & "&recordtypeid=1&actioncount=" & ids(0).ToString & "&seqnum=" & ids(1).ToString))
        Next
    End Sub

    ' An archived call's number beside another call's update and file numbers: getarchivedattachment.aspx and
    ' getarchivedstream.aspx give nothing of the other call's file.
    <Fact>
    Public Sub ArchivedCall_AnotherCallsFileNumbers_NothingGiven()
        Dim s = SignedIn()
        BelroLorFixture.Scalar("DELETE FROM tbl_ArchiveVolumes WHERE ArchiveID = 79; INSERT INTO tbl_ArchiveVolumes (ArchiveID, ArchiveServer, ArchiveDatabase, ArchiveUID, ArchivePWD) VALUES (79, '127.0.0.1', 'belroLor', 'sa', 'StandIn#1433')")
        Dim intArchivedID = LogCall(s, "Archived desk")
        Dim ids = AttachToUpdate(s, LogCall(s, "Other desk"), "other.log", Text.Encoding.ASCII.GetBytes("log of other desk"))
        BelroLorFixture.Scalar("UPDATE tbl_Calls SET ArchiveID = 79 WHERE CallID = @p0", intArchivedID)
        For Each strPage In {"getarchivedattachment.aspx", "getarchivedstream.aspx"}
            Assert.Empty(Bytes(s, strPage & "?recordid=" & intArchivedID.ToString & "&recordtypeid=1&actioncount=" & ids(0).ToString & "&seqnum=" & ids(1).ToString))
        Next
    End Sub

    ' The custom view of a queue (custom_calls.aspx): its calls with the columns of custom_calls.xml, a header sorting;
    ' a view of no queue, user or custom mode is refused.
    <Fact>
    Public Sub CustomCalls_QueueListedWithConfiguredColumns()
        Dim s = SignedIn()
        Dim intFirst = LogCall(s, "Custom view " & Guid.NewGuid.ToString("N").Substring(0, 8))
        Dim intSecond = LogCall(s, "Custom view " & Guid.NewGuid.ToString("N").Substring(0, 8))
        Dim r = s.Get("custom_calls.aspx?queueid=1&orderbyid=-10")
        Assert.True(r.Status = 200, r.Body)
        For Each intCallID In {intFirst, intSecond}
            Assert.Contains("cmdRecordDblClick(this, &#39;" & intCallID.ToString & "&#39;)", r.Body)
        Next
        Assert.Contains("javascript:cmdSort(", r.Body)
        ' newest first
        Assert.True(r.Body.IndexOf("cmdRecordDblClick(this, &#39;" & intSecond.ToString & "&#39;)") < r.Body.IndexOf("cmdRecordDblClick(this, &#39;" & intFirst.ToString & "&#39;)"))
        Assert.EndsWith("denied.aspx", s.Get("custom_calls.aspx").Location)
    End Sub

    ' An agent outside queue 1 is refused another user's custom view, and a bulk close it posts from its own view
    ' leaves queue 1's call open; its mark as read, posted from its own custom view or list, leaves the call's
    ' history unread, which a member of queue 1 marks read.
    <Fact>
    Public Sub CustomCalls_AgentOutsideTheQueue_NoOtherUsersViewNoBulkCloseNoMarkAsRead()
        Dim s = SignedIn()
        Dim intCallID = LogCall(s, "Custom bulk " & Guid.NewGuid.ToString("N").Substring(0, 8))
        Dim strUser = "cc" & Guid.NewGuid.ToString("N").Substring(0, 10)
        BelroLorFixture.Scalar("INSERT INTO tbl_Users (Username, Password, UserCode, FirstName, LastName, Email, UserType, LogonStatus, Archived, LoggedIn, " &
            "CanBeAssignedJobs, CanManageAssets, CanManageLibrary, CanRunReports, CanRunAdminReports, MustChangePassword, PasswordNeverExpires, " &
            "CannotChangePassword, DefaultQueueID, UserTimezone, UserRegion, PasswordLastUpdated) " &
            "VALUES (@p0, @p1, N'', N'Agent', N'Outside', @p2, 2, 1, 0, 0, 1, 0, 0, 0, 0, 0, 1, 0, 1, N'UTC', N'en-US', GETDATE())",
            strUser, "pw-" & strUser, strUser & "@localhost")
        Dim intAgentID = CInt(BelroLorFixture.Scalar("SELECT UserID FROM tbl_Users WHERE Username = @p0", strUser))
        Try
            Dim a As New BelroLorSession
            Assert.Equal(302, a.SignIn(strUser, "pw-" & strUser).Status)
            Assert.EndsWith("denied.aspx", If(a.Get("custom_calls.aspx?userid=" & _intAdminID.ToString).Location, ""))
            Dim own = a.Get("custom_calls.aspx?userid=" & intAgentID.ToString)
            Assert.True(own.Status = 200, own.Body)
            a.PostBack(own, New Dictionary(Of String, String) From {{"hdnBulkClose", intCallID.ToString}})
            Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT CallStatusID FROM tbl_Calls WHERE CallID = @p0", intCallID)))
            Dim strUnread = "SELECT COUNT(*) FROM tbl_CallAudit WHERE CallID = @p0 AND IsUnRead = 1"
            Assert.True(CInt(BelroLorFixture.Scalar("UPDATE tbl_CallAudit SET IsUnRead = 1 WHERE CallID = @p0; " & strUnread, intCallID)) > 0)
            For Each strPage In {"custom_calls.aspx", "calls.aspx"}
                Dim view = a.Get(strPage & "?userid=" & intAgentID.ToString)
                Assert.True(view.Status = 200, view.Body)
                Assert.True(a.PostBack(view, New Dictionary(Of String, String) From {{"txtMarkAsRead", intCallID.ToString}}).Status = 200, strPage)
                Assert.True(CInt(BelroLorFixture.Scalar(strUnread, intCallID)) > 0, strPage)
            Next
            s.PostBack(s.Get("custom_calls.aspx?queueid=1&orderbyid=-10"), New Dictionary(Of String, String) From {{"txtMarkAsRead", intCallID.ToString}})
            Assert.Equal(0, CInt(BelroLorFixture.Scalar(strUnread, intCallID)))
        Finally
            BelroLorFixture.Scalar("DELETE FROM tbl_UserLockout WHERE UserID = @p0", intAgentID)
            BelroLorFixture.Scalar("DELETE FROM tbl_Users WHERE UserID = @p0", intAgentID)
        End Try
    End Sub

    ' With the VIP tag cleared no name in the custom view is marked as a VIP's (an empty tag is found in every
    ' user name); the calls list marks none either.
    <Fact>
    Public Sub CustomCalls_EmptyVipTag_NoNameMarkedVip()
        Dim s = SignedIn()
        LogCall(s, "No VIP " & Guid.NewGuid.ToString("N").Substring(0, 8))
        Dim strOld = CStr(BelroLorFixture.Scalar("SELECT Value1 FROM tbl_ApplicationSettings WHERE Name = N'VIPTag'"))
        Dim strColor = CStr(BelroLorFixture.Scalar("SELECT Value1 FROM tbl_ApplicationSettings WHERE Name = N'VIPColor'"))
        BelroLorFixture.Scalar("UPDATE tbl_ApplicationSettings SET Value1 = N'' WHERE Name = N'VIPTag'")
        Try
            For Each strPage In {"custom_calls.aspx", "calls.aspx"}
                Dim r = s.Get(strPage & "?queueid=1&orderbyid=-10")
                Assert.True(r.Status = 200, r.Body)
                Assert.Contains("Ann&nbsp;Lee", r.Body)
                Assert.DoesNotContain("<FONT COLOR=""" & strColor & """><b>", r.Body)
            Next
        Finally
            BelroLorFixture.Scalar("UPDATE tbl_ApplicationSettings SET Value1 = @p0 WHERE Name = N'VIPTag'", strOld)
        End Try
    End Sub
End Class
