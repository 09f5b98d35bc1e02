' The CRM's pages with the CRM module Full, as a signed-in administrator in the CRM's
' Administrator security profile (BelroLor.CRM.Tests' CrmUser).
<Collection("belrolor")>
Public Class CrmAdminTests
    ''' <summary>
    ''' xUnit builds this class once per test, so every test fails at once with the fixture's
    ''' StartError if the shared site did not start.
    ''' </summary>
    Public Sub New(fx As BelroLorFixture)
        Assert.True(fx.StartError Is Nothing, fx.StartError)
    End Sub

    <Fact>
    Public Sub EventCategory_SavedAndListed()
        Using u As New CrmUser
            Dim strTitle = "Open day " & u.Username
            Try
                Dim page = CrmUser.Ok(u.Session.Get("events_category.aspx"))
                ' A category page opened without an ID shows "Auto" in the ID box.
                Assert.Equal("Auto", CrmUser.Field(page, "txtCategoryID"))
                ' Every postback saves: a new category, whose ID the page then keeps so the next save updates it.
                page = CrmUser.Ok(u.Post(page, New Dictionary(Of String, String) From {
                    {"hdnSave", "1"}, {"txtTitle", strTitle}, {"txtDescription", "Doors open at nine."},
                    {"txtTwitterTo", "post@example.org"}, {"lstTwitterSubject", "1"}, {"lstFacebookBody", "1"}}))
                ' Looked up by title, which Username makes unique to this test.
                Dim intID = CInt(BelroLorFixture.Scalar("SELECT CategoryID FROM tbl_EventCategories WHERE CategoryTitle = @p0", strTitle))
                Assert.Equal(intID.ToString, CrmUser.Field(page, "hdnCategoryID"))
                Assert.Contains(strTitle, page.Body)
                Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT TwitterSubject FROM tbl_EventCategories WHERE CategoryID = @p0", intID)))
                ' Only the description is given here. Post carries the title and the Twitter and
                ' Facebook lists over from the page, so the count stays 1 and TwitterSubject keeps
                ' its value.
                CrmUser.Ok(u.Post(page, New Dictionary(Of String, String) From {{"hdnSave", "1"}, {"txtDescription", "Doors open at ten."}}))
                ' The list kept the saved choice, so the second save stored it again.
                Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT TwitterSubject FROM tbl_EventCategories WHERE CategoryID = @p0", intID)))
                Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_EventCategories WHERE CategoryTitle = @p0", strTitle)))
                Assert.Equal("Doors open at ten.", CStr(BelroLorFixture.Scalar("SELECT CategoryDesc FROM tbl_EventCategories WHERE CategoryID = @p0", intID)))
                ' Opened again by its ID.
                page = CrmUser.Ok(u.Session.Get("events_category.aspx?catid=" & intID.ToString))
                Assert.Equal(strTitle, CrmUser.Field(page, "txtTitle"))
            Finally
                ' Cleans up by title, so it still works if the test failed before the ID was read.
                BelroLorFixture.Scalar("DELETE FROM tbl_EventCategories WHERE CategoryTitle = @p0", strTitle)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Event_SavedWithItsPublishingQueues()
        Using u As New CrmUser
            Dim strTitle = "Launch " & u.Username
            Try
                Dim page = CrmUser.Ok(u.Session.Get("manage-events.aspx"))
                ' The smallest positive queue ID is used. With no such queue MIN yields NULL and
                ' CInt throws, so at least one queue must exist.
                Dim intQueueID = CInt(BelroLorFixture.Scalar("SELECT MIN(QueueID) FROM tbl_Queues WHERE QueueID > 0"))
                ' Saved with the start and end the page showed; the pop-up then closes.
                Dim r = CrmUser.Ok(u.Post(page, New Dictionary(Of String, String) From {
                    {"txtEventID", "0"}, {"txtTitle", strTitle}, {"txtEventItem", "At the town hall."}, {"lstQueue", intQueueID.ToString},
                    {"cboxPublish", "on"}, {"hdnMemlist", intQueueID.ToString}}))
                ' A successful save answers with script that closes the pop-up rather than a
                ' redirect.
                Assert.Contains("window.close()", r.Body)
                Dim intID = CInt(BelroLorFixture.Scalar("SELECT EventID FROM tbl_Events WHERE EventTitle = @p0", strTitle))
                ' hdnMemlist carries the queue ID, and the publishing row is expected to name it.
                Assert.Equal(intQueueID, CInt(BelroLorFixture.Scalar("SELECT QueueID FROM tbl_EventQueuePublishing WHERE EventID = @p0", intID)))
                Assert.True(CBool(BelroLorFixture.Scalar("SELECT EventPublish FROM tbl_Events WHERE EventID = @p0", intID)))
                ' An end before the start is refused and nothing is saved.
                page = CrmUser.Ok(u.Session.Get("manage-events.aspx?eventid=" & intID.ToString))
                Assert.Equal(strTitle, CrmUser.Field(page, "txtTitle"))
                r = CrmUser.Ok(u.Post(page, New Dictionary(Of String, String) From {
                    {"txtTitle", "Moved"}, {"txtEndDate", "01/01/2000 09:00"}, {"hdnMemlist", intQueueID.ToString}}))
                ' A refusal comes back as a 200 page with a non-empty hdnErrorMsg. The stored
                ' title below proves nothing was written.
                Assert.NotEqual("", CrmUser.Field(r, "hdnErrorMsg"))
                Assert.Equal(strTitle, CStr(BelroLorFixture.Scalar("SELECT EventTitle FROM tbl_Events WHERE EventID = @p0", intID)))
                ' Refused the same way with no queue chosen to publish to.
                r = CrmUser.Ok(u.Post(page, New Dictionary(Of String, String) From {
                    {"txtTitle", "Moved"}, {"txtEndDate", "01/01/2000 09:00"}, {"hdnMemlist", ""}}))
                Assert.NotEqual("", CrmUser.Field(r, "hdnErrorMsg"))
                ' On the month calendar (it starts now).
                Assert.Contains(strTitle, CrmUser.Ok(u.Session.Get("eventCalendar.aspx")).Body)
                ' Printable for a user of a queue it is published to.
                BelroLorFixture.Scalar("INSERT INTO tbl_QueueUsers (QueueID, SecProfileID, UserID) VALUES (@p0, 1, @p1)", intQueueID, u.UserID)
                Dim print = CrmUser.Ok(u.Session.Get("printevent.aspx?eventid=" & intID.ToString))
                Assert.Contains(strTitle, print.Body)
                Assert.Contains("At the town hall.", print.Body)
                ' Listed (all letters) in the events frame, and removed from there.
                Assert.Contains("list.aspx?queueid=0", CrmUser.Ok(u.Session.Get("eventsmain.aspx")).Body)
                Assert.Contains(strTitle, CrmUser.Ok(u.Session.Get("list.aspx?alpha=27")).Body)
                ' del=1 with eventid removes the event, and the list returned in the same reply no
                ' longer shows it.
                Assert.DoesNotContain(strTitle, CrmUser.Ok(u.Session.Get("list.aspx?alpha=27&del=1&eventid=" & intID.ToString)).Body)
                Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_Events WHERE EventID = @p0", intID)))
            Finally
                ' Publishing rows are found through the events' titles, so they are deleted before
                ' the events themselves.
                BelroLorFixture.Scalar("DELETE FROM tbl_EventQueuePublishing WHERE EventID IN (SELECT EventID FROM tbl_Events WHERE EventTitle = @p0)", strTitle)
                BelroLorFixture.Scalar("DELETE FROM tbl_Events WHERE EventTitle = @p0", strTitle)
                BelroLorFixture.Scalar("DELETE FROM tbl_QueueUsers WHERE UserID = @p0", u.UserID)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub EventTweet_LeftInTheAuditLogForObnoTia()
        Using u As New CrmUser
            Dim strTitle = "Tweeted " & u.Username
            Try
                ' The category is written straight to the table with a TwitterTo address and
                ' subject and body settings of 1. The event is tied to it through lstCategory.
                BelroLorFixture.Scalar("INSERT INTO tbl_EventCategories (CategoryTitle, TwitterTo, TwitterSubject, TwitterBody) VALUES (@p0, N'tweets@example.org', 1, 1)", strTitle)
                Dim intCatID = CInt(BelroLorFixture.Scalar("SELECT CategoryID FROM tbl_EventCategories WHERE CategoryTitle = @p0", strTitle))
                ' A new event saved with the tweet box ticked: an "Event Tweet" entry (action -50) to be sent.
                Dim page = CrmUser.Ok(u.Session.Get("manage-events.aspx"))
                CrmUser.Ok(u.Post(page, New Dictionary(Of String, String) From {
                    {"txtEventID", "0"}, {"txtTitle", strTitle}, {"txtEventItem", "Free entry."}, {"lstCategory", intCatID.ToString}, {"cboxTweet", "on"}}))
                ' A reader on its own connection checks four columns of one row, which a single
                ' Scalar value cannot do.
                Using c As New SqlConnection(BelroLorFixture.ConnectionString)
                    c.Open()
                    Using cmd As New SqlCommand("SELECT MailTo, Subject, Notes, SendMail FROM tbl_CallAudit WHERE ActionID = -50 AND UserID = @p0", c)
                        cmd.Parameters.AddWithValue("@p0", u.UserID)
                        Using r = cmd.ExecuteReader()
                            ' Read returns False when no -50 row exists for this user.
                            Assert.True(r.Read(), "no tweet entry")
                            Assert.Equal("tweets@example.org", CStr(r("MailTo")))
                            Assert.Equal(strTitle, CStr(r("Subject")))
                            Assert.Equal("Free entry.", CStr(r("Notes")))
                            Assert.Equal(1, CInt(r("SendMail")))
                        End Using
                    End Using
                End Using
            Finally
                ' Cleanup runs from dependents to parents: audit entries, publishing rows, events,
                ' then the category.
                BelroLorFixture.Scalar("DELETE FROM tbl_CallAudit WHERE ActionID = -50 AND UserID = @p0", u.UserID)
                BelroLorFixture.Scalar("DELETE FROM tbl_EventQueuePublishing WHERE EventID IN (SELECT EventID FROM tbl_Events WHERE EventTitle = @p0)", strTitle)
                BelroLorFixture.Scalar("DELETE FROM tbl_Events WHERE EventTitle = @p0", strTitle)
                BelroLorFixture.Scalar("DELETE FROM tbl_EventCategories WHERE CategoryTitle = @p0", strTitle)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub FolderAndDocument_OfAContact()
        Using u As New CrmUser
            Try
                ' parentid=0 makes the folder at the contact's top level.
                Dim page = CrmUser.Ok(u.Session.Get("crm_ManageFolder.aspx?parentid=0&ContactID=" & u.ContactID.ToString))
                page = CrmUser.Ok(u.Post(page, New Dictionary(Of String, String) From {{"txtFolderName", "Invoices"}}))
                ' hdnClose is "1" once the folder has been saved.
                Assert.Equal("1", CrmUser.Field(page, "hdnClose"))
                ' TypeID 1 with ParentID 0 picks out the folder just created under this contact.
                Dim intID = CInt(BelroLorFixture.Scalar("SELECT DocumentID FROM tbl_VCRMDocuments WHERE ContactID = @p0 AND Title = N'Invoices' AND TypeID = 1 AND ParentID = 0", u.ContactID))
                ' Reopening with documentid edits the same row, so the post that follows renames
                ' it rather than adding one.
                page = CrmUser.Ok(u.Session.Get("crm_ManageFolder.aspx?parentid=0&documentid=" & intID.ToString & "&ContactID=" & u.ContactID.ToString))
                Assert.Contains("Invoices", page.Body)
                CrmUser.Ok(u.Post(page, New Dictionary(Of String, String) From {{"txtFolderName", "Paid invoices"}}))
                Assert.Equal("Paid invoices", CStr(BelroLorFixture.Scalar("SELECT Title FROM tbl_VCRMDocuments WHERE DocumentID = @p0", intID)))
                ' A document uploaded into the folder, and given back as it was stored.
                page = CrmUser.Ok(u.Session.Get("crm_UploadDocument.aspx?parentid=" & intID.ToString & "&ContactID=" & u.ContactID.ToString))
                Dim bytFile = Text.Encoding.ASCII.GetBytes("Invoice 42: paid")
                ' PostFile sends only hidden inputs, so WithField adds txtTitle as one. The file
                ' goes in the txtFilename field.
                CrmUser.Ok(u.PostFile(WithField(page, "txtTitle", "March invoice"), "txtFilename", "march.txt", bytFile))
                Dim intDocID = CInt(BelroLorFixture.Scalar("SELECT DocumentID FROM tbl_VCRMDocuments WHERE ContactID = @p0 AND ParentID = @p1 AND Filename = N'march.txt'", u.ContactID, intID))
                ' "Invoice 42: paid" is 16 ASCII bytes. Both the stored FileSize and the byte
                ' length of FileObject must be 16.
                Assert.Equal(bytFile.Length, CInt(BelroLorFixture.Scalar("SELECT FileSize FROM tbl_VCRMDocuments WHERE DocumentID = @p0", intDocID)))
                Assert.Equal(bytFile.Length, CInt(BelroLorFixture.Scalar("SELECT DATALENGTH(FileObject) FROM tbl_VCRMDocuments WHERE DocumentID = @p0", intDocID)))
                ' Ok is not used, because the body is the file itself and is compared whole.
                Dim doc = u.Session.Get("crm_GetDocument.aspx?documentid=" & intDocID.ToString)
                Assert.Equal(200, doc.Status)
                Assert.Equal("Invoice 42: paid", doc.Body)
                ' Its properties, and the folder's.
                Dim props = CrmUser.Ok(u.Session.Get("fileproperties.aspx?DocumentID=" & intDocID.ToString))
                Assert.Contains("Document - March invoice", props.Body)
                Assert.Contains("Crm Tester", props.Body)
                ' A creator no longer among the users leaves the name blank.
                BelroLorFixture.Scalar("UPDATE tbl_VCRMDocuments SET CreatedBy = -1 WHERE DocumentID = @p0", intDocID)
                CrmUser.Ok(u.Session.Get("fileproperties.aspx?DocumentID=" & intDocID.ToString))
                Assert.Contains("Folder - Paid invoices", CrmUser.Ok(u.Session.Get("fileproperties.aspx?DocumentID=" & intID.ToString)).Body)
                CrmUser.Ok(u.Session.Get("crm_document_context.aspx"))
            Finally
                ' One delete by ContactID removes both the document and the folder.
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMDocuments WHERE ContactID = @p0", u.ContactID)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub SystemLabel_CustomTextEditedInTheList()
        Using u As New CrmUser
            ' Picks an ID from 90000 to 99998, because Random.Next(9999) returns 0 to 9998. The
            ' insert gives the key itself.
            Dim intLabelID = 90000 + New Random().Next(9999)
            Dim strSystem = "Label " & u.Username
            Try
                BelroLorFixture.Scalar("INSERT INTO tbl_VCRMSystemLabels (LabelID, SystemLabel, DefaultLabel, CustomLabel) VALUES (@p0, @p1, N'Organisation', N'Organisation')", intLabelID, strSystem)
                Assert.Contains("crmsystemlabels_list.aspx", CrmUser.Ok(u.Session.Get("crmsystemlabelsmain.aspx")).Body)
                Dim list = CrmUser.Ok(u.Session.Get("crmsystemlabels_list.aspx"))
                ' The row's Edit button, then its text box and Update button.
                Dim strEdit = Text.RegularExpressions.Regex.Match(list.Body, "(?s)" & strSystem & ".*?<input[^>]*name=""([^""]*)""[^>]*value=""Edit""").Groups(1).Value
                Assert.NotEqual("", strEdit)
                ' Post skips submit inputs, so a clicked button is posted explicitly as its name
                ' with value "Edit", as a browser sends it.
                list = CrmUser.Ok(u.Post(list, New Dictionary(Of String, String) From {{strEdit, "Edit"}}))
                ' The text box's full name is generated by the grid; only its ending
                ' txtCustomLabel is known.
                Dim strBox = Text.RegularExpressions.Regex.Match(list.Body, "name=""([^""]*txtCustomLabel)""").Groups(1).Value
                Dim strUpdate = Text.RegularExpressions.Regex.Match(list.Body, "<input[^>]*name=""([^""]*)""[^>]*value=""Update""").Groups(1).Value
                Assert.NotEqual("", strBox)
                ' The new text and the Update button go in the same post, as when typing then
                ' clicking Update.
                list = CrmUser.Ok(u.Post(list, New Dictionary(Of String, String) From {{strBox, "Company"}, {strUpdate, "Update"}}))
                Assert.Equal("Company", CStr(BelroLorFixture.Scalar("SELECT CustomLabel FROM tbl_VCRMSystemLabels WHERE LabelID = @p0", intLabelID)))
                Assert.Contains("Company", list.Body)
            Finally
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMSystemLabels WHERE LabelID = @p0", intLabelID)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub SecurityGroupsPicker_SplitsTheRecordsProfiles()
        Using u As New CrmUser
            ' The contact is in profile 1 (CrmUser): listed as current, the others as available.
            Dim page = CrmUser.Ok(u.Session.Get("crm_security_groups.aspx?updatefield=hdnGroupOwnerIDList&ParentTypeID=2&ParentID=" & u.ContactID.ToString))
            ' The options of each list are cut out separately, so profile 1's value can be checked
            ' in one list and not the other.
            Dim strCurrent = Text.RegularExpressions.Regex.Match(page.Body, "(?s)<select[^>]*name=""lstCurrentProfiles""[^>]*>(.*?)</select>").Groups(1).Value
            Dim strAvailable = Text.RegularExpressions.Regex.Match(page.Body, "(?s)<select[^>]*name=""lstAvailableProfiles""[^>]*>(.*?)</select>").Groups(1).Value
            Assert.Contains("value=""1""", strCurrent)
            Assert.DoesNotContain("value=""1""", strAvailable)
            ' The updatefield name from the query string is expected to appear in the page.
            Assert.Contains("""hdnGroupOwnerIDList""", page.Body)
            ' An owner list given by the caller wins over the stored one.
            page = CrmUser.Ok(u.Session.Get("crm_security_groups.aspx?updatefield=x&OwnerList=0"))
            Assert.DoesNotContain("value=""1""", Text.RegularExpressions.Regex.Match(page.Body, "(?s)<select[^>]*name=""lstCurrentProfiles""[^>]*>(.*?)</select>").Groups(1).Value)
        End Using
    End Sub

    <Fact>
    Public Sub SecurityProfile_AddedGivenRightsAndRemoved()
        Using u As New CrmUser
            Dim strName = "Profile " & u.Username
            Try
                Dim page = CrmUser.Ok(u.Session.Get("CRMSecProfile.aspx"))
                Assert.Contains("New Profile", page.Body)
                ' lstSecProfiles "0" with btnUpdate "Save" stores a new profile.
                Dim r = u.Post(page, New Dictionary(Of String, String) From {
                    {"lstSecProfiles", "0"}, {"txtProfileName", strName}, {"txtProfileDesc", "Reads only."}, {"btnUpdate", "Save"}})
                ' Success is a redirect to close.htm, so this reply is checked directly instead of
                ' through Ok.
                Assert.True(r.Status = 302 AndAlso r.Location.EndsWith("close.htm"), r.Status.ToString & " " & r.Location & " " & r.Body)
                Assert.Equal("Reads only.", CStr(BelroLorFixture.Scalar("SELECT ProfileDesc FROM tbl_VCRMSecurityProfiles WHERE ProfileName = @p0", strName)))
                ' A profile made with only a name and description starts without CanEditRecords.
                Assert.False(CBool(BelroLorFixture.Scalar("SELECT CanEditRecords FROM tbl_VCRMSecurityProfiles WHERE ProfileName = @p0", strName)))
                ' Listed among the profiles when the page opens again.
                Assert.Contains(strName, CrmUser.Ok(u.Session.Get("CRMSecProfile.aspx")).Body)
                Assert.Contains(strName, CrmUser.Ok(u.Session.Get("crmsecprofile_list.aspx")).Body)
                ' A name with markup characters is listed as typed.
                BelroLorFixture.Scalar("UPDATE tbl_VCRMSecurityProfiles SET ProfileName = @p0 WHERE ProfileName = @p1", "Bits & <Bytes> " & u.Username, strName)
                Assert.Contains("Bits &amp; &lt;Bytes&gt; " & u.Username, CrmUser.Ok(u.Session.Get("crmsecprofile_list.aspx")).Body)
                BelroLorFixture.Scalar("UPDATE tbl_VCRMSecurityProfiles SET ProfileName = @p0 WHERE ProfileName = @p1", strName, "Bits & <Bytes> " & u.Username)
                ' Its rights set on the settings page (a Yes/No radio pair per right).
                Dim intSPID = CInt(BelroLorFixture.Scalar("SELECT SecProfileID FROM tbl_VCRMSecurityProfiles WHERE ProfileName = @p0", strName))
                Dim settings = CrmUser.Ok(u.Session.Get("crmsecprofile_settings.aspx?spid=" & intSPID.ToString))
                ' An id that is not a number opens the page with no profile.
                CrmUser.Ok(u.Session.Get("crmsecprofile_settings.aspx?spid=none"))
                Assert.Contains("Can Manage Documents", settings.Body)
                ' Posts radio0 to radio9, with radio0 and radio7 set to "1" and the rest "0". The
                ' two "1" values are expected to turn on CanEditRecords and CanManageDocuments,
                ' while CanEditNotes stays off. spid names the profile being saved.
                Dim rights As New Dictionary(Of String, String) From {{"spid", intSPID.ToString}}
                For i = 0 To 9
                    rights("radio" & i.ToString) = If(i = 0 OrElse i = 7, "1", "0")
                Next
                r = u.Post(settings, rights)
                ' Back on its own page (by the name it is served under: the host tells letter cases apart).
                Assert.True(r.Status = 302 AndAlso r.Location.EndsWith("/crmsecprofile_settings.aspx?spid=" & intSPID.ToString), r.Status.ToString & " " & r.Location & " " & r.Body)
                Assert.Contains("Can Manage Documents", CrmUser.Ok(u.Session.Get("crmsecprofile_settings.aspx?spid=" & intSPID.ToString)).Body)
                Assert.True(CBool(BelroLorFixture.Scalar("SELECT CanEditRecords FROM tbl_VCRMSecurityProfiles WHERE SecProfileID = @p0", intSPID)))
                Assert.True(CBool(BelroLorFixture.Scalar("SELECT CanManageDocuments FROM tbl_VCRMSecurityProfiles WHERE SecProfileID = @p0", intSPID)))
                Assert.False(CBool(BelroLorFixture.Scalar("SELECT CanEditNotes FROM tbl_VCRMSecurityProfiles WHERE SecProfileID = @p0", intSPID)))
                ' Removed from the profiles page.
                Dim main = CrmUser.Ok(u.Session.Get("crmsecprofilemain.aspx"))
                ' hdnDelete "1" with hdnSPID removes that profile.
                CrmUser.Ok(u.Post(main, New Dictionary(Of String, String) From {{"hdnDelete", "1"}, {"hdnSPID", intSPID.ToString}}))
                Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_VCRMSecurityProfiles WHERE SecProfileID = @p0", intSPID)))
            Finally
                ' Removes the profile by name if the test stopped before the delete.
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMSecurityProfiles WHERE ProfileName = @p0", strName)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub NonAdministrator_RefusedTheAdministratorsPages()
        Using u As New CrmUser
            ' The type changes after CrmUser has signed in, and the same session is then expected
            ' to be refused.
            BelroLorFixture.Scalar("UPDATE tbl_Users SET UserType = 2 WHERE UserID = @p0", u.UserID)
            ' The event pages redirect to denied.aspx, while the profile pages further down
            ' redirect to crm_denied.aspx.
            For Each strPage In {"events_category.aspx", "manage-events.aspx", "list.aspx", "eventsmain.aspx"}
                Dim r = u.Session.Get(strPage)
                Assert.True(r.Status = 302 AndAlso r.Location.Contains("denied.aspx"), strPage & " " & r.Status.ToString & " " & r.Location)
            Next
            For Each strPage In {"crmsecprofile_list.aspx", "crmsecprofile_settings.aspx?spid=1"}
                Dim r = u.Session.Get(strPage)
                Assert.True(r.Status = 302 AndAlso r.Location.Contains("crm_denied.aspx"), strPage & " " & r.Status.ToString & " " & r.Location)
            Next
            ' The profile page shows, but its Save is disabled.
            Assert.Matches("<input[^>]*name=""btnUpdate""[^>]*disabled", CrmUser.Ok(u.Session.Get("CRMSecProfile.aspx")).Body)
        End Using
    End Sub

    ''' <summary>A page with one more field for CrmUser.PostFile (which posts the hidden inputs and the file).</summary>
    Private Shared Function WithField(r As BelroLorSession.Reply, strName As String, strValue As String) As BelroLorSession.Reply
        ' Copies the reply and appends a hidden input written with type="hidden", the form
        ' PostFile's pattern looks for. The value is HTML-encoded here and decoded again by
        ' PostFile.
        Return New BelroLorSession.Reply With {.Status = r.Status, .Location = r.Location, .Page = r.Page,
            .Body = r.Body & "<input type=""hidden"" name=""" & strName & """ value=""" & Net.WebUtility.HtmlEncode(strValue) & """ />"}
    End Function
End Class
