' 010, the client portal: paging, the status filter and the alert colours of the call list, a call's attachments, a change
' request's history and approvals, hot news, staged attachments, and the client's own profile and CRM details.
<Collection("portal")>
Public Class PortalRecordsTests
    ''' <summary>
    ''' xUnit creates a new instance for each test, so every test gets its own eight-character tag.
    ''' It also gets its own user and calls, which is what lets the text assertions find only this
    ''' test's rows.
    ''' </summary>
    Private ReadOnly _tag As String = Guid.NewGuid.ToString("N").Substring(0, 8)
    Private ReadOnly _user As String
    Private ReadOnly _email As String

    ''' <summary>
    ''' Fails every test at once with the start script's output if the portal did not come up. It
    ''' then inserts this test's client account with password "pw-" plus the tag, job title Clerk
    ''' and Status 1.
    ''' </summary>
    Public Sub New(f As PortalFixture)
        Assert.True(f.StartError Is Nothing, f.StartError)
        _user = "gus" & _tag
        _email = _user & "@portal.example"
        ' MAX over an empty table is DBNull, which the If below turns into 0, so the first account
        ' gets RecNum 1.
        Dim max = PortalFixture.Scalar("SELECT MAX(RecNum) FROM tbl_ClientAccess")
        PortalFixture.Scalar("INSERT INTO tbl_ClientAccess (RecNum, Username, Password, BEmail, FirstName, Surname, JobTitle, Status, DateEntered) " &
            "VALUES (@p0, @p1, @p2, @p3, N'Gus', N'Client', N'Clerk', 1, @p4)", If(IsDBNull(max), 0, CInt(max)) + 1, _user, "pw-" & _tag, _email, Date.Now)
    End Sub

    ''' <summary>
    ''' Fetches the logon page first so its hidden form fields go back with the credentials. A 302
    ''' reply is taken as a successful logon, and the returned session keeps the logon cookie.
    ''' Passing no password uses the one the constructor stored.
    ''' </summary>
    Private Function LoggedOn(Optional strPassword As String = Nothing) As PortalSession
        Dim s As New PortalSession
        Dim page = s.Get("logon1.aspx")
        Dim r = s.PostBack("logon1.aspx", page.Body, New Dictionary(Of String, String) From {
            {"txtUsername", _user}, {"txtPassword", If(strPassword, "pw-" & _tag)}, {"btnLogon", "Log on"}})
        Assert.Equal(302, r.Status)
        Return s
    End Function

    ''' <summary>
    ''' CallPID is set to the CallID itself. Email ties the call to this client. DateEntered is
    ''' offset by id minutes, so a call created later in a test also has a later logged time. The
    ''' call is due in two days.
    ''' </summary>
    Private Function NewCall(strSubject As String, intStatus As Integer) As Integer
        Dim max = PortalFixture.Scalar("SELECT MAX(CallID) FROM tbl_Calls")
        Dim id = If(IsDBNull(max), 0, CInt(max)) + 1
        PortalFixture.Scalar("INSERT INTO tbl_Calls (CallID, CallPID, SiteID, QueueID, CallStatusID, Email, Subject, Description, DateEntered, DueDate) " &
            "VALUES (@p0, @p0, 1, 1, @p1, @p2, @p3, N'details', @p4, @p5)", id, intStatus, _email, strSubject, Date.Now.AddMinutes(id), Date.Now.AddDays(2))
        Return id
    End Function

    <Fact>
    Public Sub CallList_PagesByTenAndFiltersByStatus()
        ' Eleven open calls plus one on hold make twelve calls for this client, one more than a
        ' page of ten plus one.
        For i = 1 To 11
            NewCall("Open call " & i & " " & _tag, 1)
        Next
        NewCall("On hold call " & _tag, 4)
        Dim s = LoggedOn()

        Dim page1 = s.Get("calls.aspx")
        Assert.Contains("12</span> records", page1.Body)
        ' The pattern only matches subject text between ">" and "<", so it counts subject cells of
        ' this test's calls. For example, it matches ">Open call 7 <tag><" and ">On hold call
        ' <tag><".
        Assert.Equal(10, Text.RegularExpressions.Regex.Matches(page1.Body, ">(Open|On hold) call[ \d]* " & _tag & "<").Count)

        ' Posting txtDir 1 back with the first page's hidden state moves to the next page, which
        ' holds the remaining two of the twelve calls.
        Dim page2 = s.PostBack("calls.aspx", page1.Body, New Dictionary(Of String, String) From {{"txtDir", "1"}})
        Assert.Equal(2, Text.RegularExpressions.Regex.Matches(page2.Body, ">(Open|On hold) call[ \d]* " & _tag & "<").Count)

        ' Status 4 together with page 1 filters the list down to the single on-hold call.
        Dim onHold = s.PostBack("calls.aspx", page1.Body, New Dictionary(Of String, String) From {{"txtCallStatusID", "4"}, {"txtPageNum", "1"}})
        Assert.Contains("On hold call " & _tag, onHold.Body)
        Assert.DoesNotContain("Open call 1 " & _tag, onHold.Body)
    End Sub

    <Fact>
    Public Sub StatusFilter_ReturnsToCurrentCallsAfterAnEmptyStatus()
        NewCall("Open call " & _tag, 1)
        Dim s = LoggedOn()

        Dim closed = s.PostBack("calls.aspx", s.Get("calls.aspx").Body, New Dictionary(Of String, String) From {{"txtCallStatusID", "3"}, {"txtPageNum", "1"}})
        Assert.Contains("No Records To Display", closed.Body)
        Dim current = s.PostBack("calls.aspx", closed.Body, New Dictionary(Of String, String) From {{"txtCallStatusID", "0"}, {"txtPageNum", "1"}})
        Assert.Contains("Open call " & _tag, current.Body)
        Assert.DoesNotContain("No Records To Display", current.Body)
    End Sub

    <Fact>
    Public Sub CallList_ColoursAnOpenCallByItsQueuesAlert()
        NewCall("Due soon " & _tag, 1)
        ' Any existing alert rows for queue 1 are removed first, so the inserted row is the only
        ' one that applies to the test call.
        PortalFixture.Scalar("DELETE FROM tbl_VisualAlerts WHERE QueueID = 1")
        PortalFixture.Scalar("INSERT INTO tbl_VisualAlerts (QueueID, Alert1, Alert1Colour) VALUES (1, 5000, N'#ffcc00')")
        Try
            Assert.Contains("background-color: #ffcc00;", LoggedOn().Get("calls.aspx").Body)
        Finally
            PortalFixture.Scalar("DELETE FROM tbl_VisualAlerts WHERE QueueID = 1")
        End Try
    End Sub

    <Fact>
    Public Sub CallList_SortsByCallNumberAndByLoggedDate()
        ' The call made first, "Logged later", gets the lower CallID. The next statement moves
        ' "Logged earlier" three days into the past, so number order and logged-date order
        ' disagree.
        Dim intLater = NewCall("Logged later " & _tag, 1)
        Dim intEarlier = NewCall("Logged earlier " & _tag, 1)
        PortalFixture.Scalar("UPDATE tbl_Calls SET DateEntered = @p0 WHERE CallID = @p1", Date.Now.AddDays(-3), intEarlier)
        Dim s = LoggedOn()

        Dim list = s.Get("calls.aspx")
        ' Checks that the subject cell is followed directly by a cell holding the call number.
        Assert.Matches(">Logged later " & _tag & "</span></td><td>" & intLater & "</td>", list.Body)
        ' txtOrderByID 10 sorts by logged date, oldest first, so "Logged earlier" comes first
        ' although it has the higher number.
        Dim byLogged = s.PostBack("calls.aspx", list.Body, New Dictionary(Of String, String) From {{"txtOrderByID", "10"}})
        Assert.True(byLogged.Body.IndexOf("Logged earlier " & _tag) < byLogged.Body.IndexOf("Logged later " & _tag))
        ' txtOrderByID -1 sorts by call number. The call with the higher CallID ("Logged earlier")
        ' is expected first, so this order is descending.
        Dim byNumber = s.PostBack("calls.aspx", byLogged.Body, New Dictionary(Of String, String) From {{"txtOrderByID", "-1"}})
        Assert.True(byNumber.Body.IndexOf("Logged earlier " & _tag) < byNumber.Body.IndexOf("Logged later " & _tag))
    End Sub

    <Fact>
    Public Sub ReadingPane_ShowsTheCallsQueuePriorityAndAssignee()
        Dim intCall = NewCall("Assigned call " & _tag, 1)
        ' A fixed user, priority 3 and no due date, so the pane's assignee, priority and Due rows
        ' can be checked exactly; the Due cell must be empty.
        PortalFixture.Scalar("UPDATE tbl_Calls SET UserID = 1, PriorityID = 3, DueDate = NULL WHERE CallID = @p0", intCall)
        ' Reads the configured caption for SysLabel<n>. The pane labels its rows with these
        ' captions, so the test does not depend on their wording.
        Dim strLabel = Function(n As Integer) CStr(PortalFixture.Scalar("SELECT CustomLabel FROM tbl_SystemLabels WHERE SystemLabel = @p0", "SysLabel" & n))

        Dim pane = LoggedOn().Get("ReadingPane.aspx?callid=" & intCall).Body
        ' Label 8 heads the queue row, label 11 the priority and label 10 the assignee, whose name
        ' is first name, a space and last name.
        Assert.Contains(">" & strLabel(8) & "</span></td><td>" & CStr(PortalFixture.Scalar("SELECT QueueName FROM tbl_Queues WHERE QueueID = 1")) & "</td>", pane)
        Assert.Contains(">" & strLabel(11) & "</span></td><td>3</td>", pane)
        Assert.Contains(">" & strLabel(10) & "</span></td><td>" & CStr(PortalFixture.Scalar("SELECT FirstName + N' ' + LastName FROM tbl_Users WHERE UserID = 1")) & "</td>", pane)
        Assert.Contains("<td>Due</td><td></td>", pane)
    End Sub

    <Fact>
    Public Sub CallAttachment_IsListedAndDownloadedByItsOwnerOnly()
        Dim intCall = NewCall("With log file " & _tag, 1)
        ' Derived from the call id so each test uses its own action numbers. For call 42 the
        ' actions are 900042 and, further down, 1900042. Both attachments use SeqNum 1 under
        ' different actions.
        Dim intAction = 900000 + intCall
        PortalFixture.Scalar("INSERT INTO tbl_CallAudit (ActionCount, CallID, ActionID, ActionDate, SiteID, Subject) VALUES (@p0, @p1, 20, @p2, 1, N'Attachment added')",
                             intAction, intCall, Date.Now)
        PortalFixture.Scalar("INSERT INTO tbl_CallAuditAttach (ActionCount, CallID, SeqNum, SiteID, FileName, FileSize, FileObject) VALUES (@p0, @p1, 1, 1, N'error.log', 5, @p2)",
                             intAction, intCall, Text.Encoding.ASCII.GetBytes("ERROR"))
        ' A second logged action with its own attachment is listed too.
        PortalFixture.Scalar("INSERT INTO tbl_CallAudit (ActionCount, CallID, ActionID, ActionDate, SiteID, Subject) VALUES (@p0, @p1, 20, @p2, 1, N'Attachment added')",
                             intAction + 1000000, intCall, Date.Now)
        PortalFixture.Scalar("INSERT INTO tbl_CallAuditAttach (ActionCount, CallID, SeqNum, SiteID, FileName, FileSize, FileObject) VALUES (@p0, @p1, 1, 1, N'trace.log', 5, @p2)",
                             intAction + 1000000, intCall, Text.Encoding.ASCII.GetBytes("TRACE"))
        Dim s = LoggedOn()

        Dim pane = s.Get("ReadingPane.aspx?callid=" & intCall)
        Assert.Contains("error.log", pane.Body)
        Assert.Contains("trace.log", pane.Body)
        ' Fetches the first action's file by its action count and sequence number. The content is
        ' compared byte for byte as ASCII text.
        Dim file = s.Get("getattachment.aspx?siteid=1&recordtypeid=1&actioncount=" & intAction & "&seqnum=1")
        Assert.Equal(200, file.Status)
        Assert.Equal("ERROR", Text.Encoding.ASCII.GetString(file.Bytes))

        ' A second client whose address does not match the call's Email. Its RecNum is computed
        ' inside the INSERT, and it logs on with its own session and cookies.
        Dim stranger As New PortalSession
        Dim page = stranger.Get("logon1.aspx")
        PortalFixture.Scalar("INSERT INTO tbl_ClientAccess (RecNum, Username, Password, BEmail, Status) VALUES ((SELECT MAX(RecNum) + 1 FROM tbl_ClientAccess), @p0, N'x', @p1, 1)",
                             "hal" & _tag, "hal" & _tag & "@portal.example")
        stranger.PostBack("logon1.aspx", page.Body, New Dictionary(Of String, String) From {{"txtUsername", "hal" & _tag}, {"txtPassword", "x"}, {"btnLogon", "Log on"}})
        ' The same download URL must refuse this client and show an access message.
        Assert.Contains("Access denied", stranger.Get("getattachment.aspx?siteid=1&recordtypeid=1&actioncount=" & intAction & "&seqnum=1").Body)
    End Sub

    <Fact>
    Public Sub ChangeRequest_ShowsItsUpdatesAndApprovals()
        ' Uses the next free change request id, with two audit entries keyed from it, so the pane
        ' must list both notes of this test.
        Dim max = PortalFixture.Scalar("SELECT MAX(ChangeRequestID) FROM tbl_ChangeRequests")
        Dim intCR = If(IsDBNull(max), 0, CInt(max)) + 1
        PortalFixture.Scalar("INSERT INTO tbl_ChangeRequests (ChangeRequestID, ChangeRequestPID, SiteID, QueueID, ChangeRequestStatusID, Email, Subject, Description, DateEntered, DueDate) " &
            "VALUES (@p0, @p0, 1, 1, 1, @p1, N'New printer', N'Replace the old printer', @p2, @p3)", intCR, _email, Date.Now, Date.Now.AddDays(5))
        PortalFixture.Scalar("INSERT INTO tbl_ChangeRequestAudit (ActionCount, ChangeRequestID, ActionID, ActionDate, Subject, Notes) VALUES (@p0, @p1, 236, @p2, N'Update', N'Ordered " & _tag & "')",
                             800000 + intCR, intCR, Date.Now)
        PortalFixture.Scalar("INSERT INTO tbl_ChangeRequestAudit (ActionCount, ChangeRequestID, ActionID, ActionDate, Subject, Notes) VALUES (@p0, @p1, 237, @p2, N'Approval', N'Approved by finance " & _tag & "')",
                             810000 + intCR, intCR, Date.Now)
        Dim s = LoggedOn()

        Dim pane = s.Get("ApprovalReadingPane.aspx?changerequestid=" & intCR)
        Assert.Equal(200, pane.Status)
        Assert.Contains("Replace the old printer", pane.Body)
        Assert.Contains("<td>" & CStr(PortalFixture.Scalar("SELECT QueueName FROM tbl_Queues WHERE QueueID = 1")) & "</td>", pane.Body)
        Assert.Contains("Ordered " & _tag, pane.Body)
        Assert.Contains("Approved by finance " & _tag, pane.Body)
    End Sub

    <Fact>
    Public Sub HotNews_ShowsPublishedPublicNewsOnly()
        ' Two items valid from yesterday to tomorrow and both published. Only the one with
        ' EnablePublicAccess 1 may appear.
        Dim max = PortalFixture.Scalar("SELECT MAX(NewsID) FROM tbl_HotNews")
        Dim id = If(IsDBNull(max), 0, CInt(max)) + 1
        PortalFixture.Scalar("INSERT INTO tbl_HotNews (NewsID, NewsTitle, NewsItem, NewsStartDate, NewsEndDate, NewsPublish, EnablePublicAccess, NewsColour, DateEntered) " &
            "VALUES (@p0, @p1, N'Back at noon', @p2, @p3, 1, 1, 1, @p2)", id, "Mail outage " & _tag, Date.Today.AddDays(-1), Date.Today.AddDays(1))
        PortalFixture.Scalar("INSERT INTO tbl_HotNews (NewsID, NewsTitle, NewsItem, NewsStartDate, NewsEndDate, NewsPublish, EnablePublicAccess, DateEntered) " &
            "VALUES (@p0, @p1, N'internal', @p2, @p3, 1, 0, @p2)", id + 1, "Staff only " & _tag, Date.Today.AddDays(-1), Date.Today.AddDays(1))

        ' A fresh session with no logon, so the page is checked as an anonymous visitor sees it.
        Dim news = New PortalSession().Get("HotNews.aspx")
        Assert.Equal(200, news.Status)
        Assert.Contains("Mail outage " & _tag, news.Body)
        Assert.DoesNotContain("Staff only " & _tag, news.Body)
    End Sub

    <Fact>
    Public Sub StagedAttachments_AreListedDeletedAndMailedWithTheCall()
        Dim s = LoggedOn()
        Dim form = s.Get("SendEmail.aspx")
        ' The new-call form carries an updateguid hidden field that names the staging folder for
        ' its attachments.
        Dim strGuid = Text.RegularExpressions.Regex.Match(form.Body, "name=""updateguid""[^>]*value=""([^""]*)""").Groups(1).Value
        Assert.NotEqual("", strGuid)
        ' The folder is the guid followed by "_0", matching callid=0 for a new call. Writing a
        ' file straight into it stands for an attachment staged earlier.
        Dim strFolder = "/tmp/galnevo-uploads/" & strGuid & "_0/"
        Directory.CreateDirectory(strFolder)
        File.WriteAllText(strFolder & "drop-" & _tag & ".txt", "dropped")

        Dim list = s.Get("attachments.aspx?callid=0&updateguid=" & strGuid)
        ' An empty field set plus a file makes a multipart post through the filAttachment box. The
        ' upload must land in the same staging folder.
        list = s.PostBack("attachments.aspx", list.Body, New Dictionary(Of String, String), Tuple.Create("filAttachment", "keep-" & _tag & ".txt", "kept"))
        Assert.Contains("keep-" & _tag & ".txt", list.Body)
        Assert.Equal("kept", File.ReadAllText(strFolder & "keep-" & _tag & ".txt"))
        ' hdnPageMode -1 together with hdnDelFilename deletes that staged file, both from the list
        ' and from disk.
        Dim afterDelete = s.PostBack("attachments.aspx", list.Body, New Dictionary(Of String, String) From {
            {"hdnPageMode", "-1"}, {"hdnDelFilename", "drop-" & _tag & ".txt"}})
        Assert.DoesNotContain("drop-" & _tag & ".txt", afterDelete.Body)
        Assert.False(File.Exists(strFolder & "drop-" & _tag & ".txt"))

        ' Posts the original form, which still holds the same updateguid, so the mail takes the
        ' staged files: the uploaded one is attached and the deleted one is absent.
        Dim sent = s.PostBack("SendEmail.aspx", form.Body, New Dictionary(Of String, String) From {
            {"txtSubject", "With attachment " & _tag}, {"txtHTMLDocument", "see file"}})
        Assert.Equal(302, sent.Status)
        Dim mails = PortalFixture.MailsContaining("mailtest", "With attachment " & _tag)
        ' The tag in the subject makes this test's mail the only match in the shared mailtest
        ' mailbox.
        Assert.Single(mails)
        Assert.Contains("keep-" & _tag & ".txt", mails(0))
        Assert.DoesNotContain("drop-" & _tag & ".txt", mails(0))
    End Sub

    <Fact>
    Public Sub PortalProfile_SavesDetailsAndANewPassword()
        ' Sets the values before the page loads. The page must show EmployeeNumber in
        ' txtEmployeeNumber and BOrg2 in txtOrgLevel2, and the constructor's job title Clerk.
        PortalFixture.Scalar("UPDATE tbl_ClientAccess SET EmployeeNumber = N'E-77', BOrg2 = N'Finance' WHERE Username = @p0", _user)
        Dim s = LoggedOn()
        Dim page = s.Get("manageversaCATProfile.aspx")
        Assert.Equal(200, page.Status)
        Assert.Contains("value=""Clerk""", page.Body)
        Assert.Matches("id=""txtEmployeeNumber""[^>]*value=""E-77""", page.Body)
        Assert.Matches("id=""txtOrgLevel2""[^>]*value=""Finance""", page.Body)

        ' Saves the details together with a matching new password and confirmation. A 302 reply
        ' means the save was accepted.
        Dim r = s.PostBack("manageversaCATProfile.aspx", page.Body, New Dictionary(Of String, String) From {
            {"txtFirstName", "Gus"}, {"txtLastName", "Client"}, {"txtJobTitle", "Manager"}, {"txtCity", "York"},
            {"txtNewPassword", "new-" & _tag}, {"txtConfirmPassword", "new-" & _tag}, {"txtEmployeeNumber", "E-77"}, {"txtOrgLevel2", "Finance"}, {"txtCostCentre", "CC-9"}})
        Assert.Equal(302, r.Status)
        ' The checks confirm where the form fields are stored: txtCity goes to BCity and
        ' txtCostCentre to CostCentre.
        Assert.Equal("CC-9", CStr(PortalFixture.Scalar("SELECT CostCentre FROM tbl_ClientAccess WHERE Username = @p0", _user)))
        Assert.Equal("E-77", CStr(PortalFixture.Scalar("SELECT EmployeeNumber FROM tbl_ClientAccess WHERE Username = @p0", _user)))
        Assert.Equal("Manager", CStr(PortalFixture.Scalar("SELECT JobTitle FROM tbl_ClientAccess WHERE Username = @p0", _user)))
        Assert.Equal("York", CStr(PortalFixture.Scalar("SELECT BCity FROM tbl_ClientAccess WHERE Username = @p0", _user)))
        ' Logging on again with the new password must give a 302, which proves the password was
        ' changed.
        LoggedOn("new-" & _tag)
    End Sub

    <Fact>
    Public Sub CRMContactDetails_AreEditedByTheContactThroughThePortal()
        Dim oContact As Guid = Guid.NewGuid()
        ' The CRM contact is linked to the portal user through Username. It gets one primary
        ' organization, number 1.
        PortalFixture.Scalar("INSERT INTO tbl_VCRMContact (ContactID, Username, FirstName, LastName, Salutation) VALUES (@p0, @p1, N'Gus', N'Client', N'Mr')", oContact, _user)
        PortalFixture.Scalar("INSERT INTO tbl_VCRMContactOrganization (ContactID, OrganizationNumber, Name1, JobTitle, IsPrimaryOrganization) VALUES (@p0, 1, N'Gus Ltd', N'Clerk', 1)", oContact)
        Dim s = LoggedOn()
        Dim page = s.Get("modules/profile/manage_velverex_profile.aspx")
        Assert.Equal(200, page.Status)
        Assert.Contains("value=""Gus Ltd""", page.Body)

        ' The zero state and country selections post the form with no state or country chosen.
        Dim r = s.PostBack("modules/profile/manage_velverex_profile.aspx", page.Body, New Dictionary(Of String, String) From {
            {"txtSalutation", "Dr"}, {"txtFirstName", "Gustav"}, {"txtLastName", "Client"}, {"txtJobTitle", "Director"},
            {"txtBStreet1", "5 Mill Lane"}, {"txtBCity", "Hull"}, {"txtBEmail1", "gus@hull.example"}, {"selBStates", "0"}, {"selBCountries", "0"}, {"selHStates", "0"}, {"selHCountries", "0"}})
        Assert.Equal(302, r.Status)
        Assert.Equal("Gustav", CStr(PortalFixture.Scalar("SELECT FirstName FROM tbl_VCRMContact WHERE ContactID = @p0", oContact)))
        Assert.Equal("Director", CStr(PortalFixture.Scalar("SELECT JobTitle FROM tbl_VCRMContactOrganization WHERE ContactID = @p0", oContact)))
        ' No address row was inserted, so address number 1 under the contact must be created by
        ' the save from the txtB fields.
        Assert.Equal("5 Mill Lane", CStr(PortalFixture.Scalar("SELECT Address1 FROM tbl_VCRMAddresses WHERE ParentID = @p0 AND AddressNumber = 1", oContact)))
        Assert.Equal("gus@hull.example", CStr(PortalFixture.Scalar("SELECT EmailAddress1 FROM tbl_VCRMAddresses WHERE ParentID = @p0 AND AddressNumber = 1", oContact)))
    End Sub

End Class
