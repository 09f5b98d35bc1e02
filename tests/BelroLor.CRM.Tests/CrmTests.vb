' The CRM's pages with the CRM module Full (CRMModule 2 of the data script), as a signed-in user of the
' CRM's Administrator security profile working on a contact of its own.
Imports System.Text.RegularExpressions
''' <summary>
''' Drives the CRM's pages and web services over HTTP as a signed-in user, then checks both the HTML
''' or XML they return and the rows they write. Every fact opens a CrmUser in a Using block, which
''' gives it a session plus its own user, contact, organisation and address ids. Each fact sets up
''' its case by writing rows directly through BelroLorFixture.Scalar, requests or posts pages
''' through the session, and reads the tables back to see what the server stored. Rows a fact adds
''' are mostly removed in Finally blocks, with child rows deleted before the rows they point at.
''' Settings that change site behaviour are put back and reloaded through sysinfo.aspx, so the next
''' fact sees the original state.
''' </summary>
<Collection("belrolor")>
Public Class CrmTests
    ''' <summary>
    ''' xUnit builds this class once for each fact and passes in the shared fixture of the
    ''' "belrolor" collection, so a failed startup stops each fact here with the fixture's own error
    ''' text as the message.
    ''' </summary>
    Public Sub New(fx As BelroLorFixture)
        Assert.True(fx.StartError Is Nothing, fx.StartError)
    End Sub

    ''' <summary>
    ''' The business fields never reach the server from businessinfo.aspx itself. They travel as
    ''' hidden fields of ManageContact.aspx, so the fact posts those hidden fields with the contact
    ''' and reloads the page to see them again.
    ''' </summary>
    <Fact>
    Public Sub BusinessInformation_FromItsDialog_SavedWithTheContact()
        Using u As New CrmUser
            ' The flag starts at 1 so that the assertion after the save can pass only if the save
            ' itself wrote DoNotEMail back to false.
            BelroLorFixture.Scalar("UPDATE tbl_VCRMContact SET DoNotEMail = 1 WHERE ContactID = @p0", u.ContactID)
            Dim strPage = "ManageContact.aspx?ContactID=" & u.ContactID.ToString
            Dim page = CrmUser.Ok(u.Session.Get(strPage))
            ' The contact page must contain the script call that opens the dialog. The dialog is
            ' checked only for its employee field, since its values are saved through the contact
            ' page's post and not through its own.
            Assert.Contains("CmdBusinessInfo();", page.Body)
            Assert.Contains("name=""txtEmployeeID""", CrmUser.Ok(u.Session.Get("businessinfo.aspx")).Body)
            ' the dialog's OK writes its fields into the contact page's hidden fields, saved with the contact (whose
            ' e-mail is switched from "Do not" back to "Allow" with them)
            CrmUser.Ok(u.Post(page, New Dictionary(Of String, String) From {
                {"hdnEmployeeID", "E-42"}, {"hdnOrgLevel1", "Sales"}, {"hdnManagerName", "Max Boss"}, {"hdnManagerPhone", "0113 496 0000"}, {"optEmail", "radAEmail"}}))
            Assert.False(CBool(BelroLorFixture.Scalar("SELECT DoNotEMail FROM tbl_VCRMContact WHERE ContactID = @p0", u.ContactID)))
            ' A fresh GET after the save shows the stored values rather than the posted form
            ' echoed back in the post's response.
            page = CrmUser.Ok(u.Session.Get(strPage))
            Assert.Equal("E-42", CrmUser.Field(page, "hdnEmployeeID"))
            Assert.Equal("Sales", CrmUser.Field(page, "hdnOrgLevel1"))
            Assert.Equal("Max Boss", CrmUser.Field(page, "hdnManagerName"))
        End Using
    End Sub

    <Fact>
    Public Sub NoteAndAddress_SavedOnTheirPages()
        Using u As New CrmUser
            ' Notes and addresses name their owner by parent type and parent id. Type 2 with the
            ' contact's GUID is the pair this file uses for a contact everywhere.
            Dim strQuery = "ParentTypeID=2&ParentID=" & u.ContactID.ToString
            Dim page = CrmUser.Ok(u.Session.Get("ManageNote.aspx?" & strQuery))
            CrmUser.Ok(u.Post(page, New Dictionary(Of String, String) From {
                {"hdnSave", "1"}, {"txtSubject", "Rang back"}, {"txtMessage", "Wants a quote."}}))
            ' The note's id is generated by the page, so the saved row is found by its parent and
            ' its subject instead.
            Assert.Equal("Wants a quote.", CStr(BelroLorFixture.Scalar("SELECT Body FROM tbl_VCRMNotes WHERE ParentTypeID = 2 AND ParentID = @p0 AND Subject = N'Rang back'", u.ContactID)))
            ' Listed on the contact's notes page, and deleted from there.
            Dim notes = CrmUser.Ok(u.Session.Get("Notes.aspx?" & strQuery))
            Assert.Contains("Rang back", notes.Body)
            ' This contact has exactly one note at this point, the one just saved, so selecting by
            ' parent alone yields its GUID, as text, for the delete post.
            Dim strNoteID = CStr(BelroLorFixture.Scalar("SELECT CONVERT(nvarchar(36), NoteID) FROM tbl_VCRMNotes WHERE ParentID = @p0", u.ContactID))
            notes = CrmUser.Ok(u.Post(notes, New Dictionary(Of String, String) From {{"hdnDeleteNoteID", strNoteID}}))
            Assert.DoesNotContain("Rang back", notes.Body)
            ' The row count proves the note was removed from the table, not only hidden from the
            ' listing.
            Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_VCRMNotes WHERE ParentID = @p0", u.ContactID)))
            ' The contact's summary shows a note's subject as typed, a tag in it as text.
            CrmUser.Ok(u.Post(CrmUser.Ok(u.Session.Get("ManageNote.aspx?" & strQuery)), New Dictionary(Of String, String) From {
                {"hdnSave", "1"}, {"txtSubject", "Call <b>Ann</b>"}, {"txtMessage", "Soon."}}))
            ' The subject is posted with tags. The summary must show the entity-encoded form,
            ' which means the tags were printed as text and not as markup.
            Assert.Contains("Call &lt;b&gt;Ann&lt;/b&gt;", CrmUser.Ok(u.Session.Get("ContactSummary.aspx?notes=1&ContactID=" & u.ContactID.ToString)).Body)

            ' The address page is opened with the same parent pair as the notes, so the address is
            ' saved under the contact.
            page = CrmUser.Ok(u.Session.Get("crm_Address_Manage.aspx?" & strQuery))
            ' Takes the first option whose value is a positive integer with no leading zero, which
            ' skips a 0 entry. The fact then does not rely on the ids the address types received,
            ' and it reuses the same type for the further address below.
            Dim strType = Text.RegularExpressions.Regex.Match(page.Body, "<option value=""([1-9][0-9]*)""").Groups(1).Value
            CrmUser.Ok(u.Post(page, New Dictionary(Of String, String) From {
                {"hdnSave", "1"}, {"selAddressType", strType}, {"selCountries", "0"}, {"selStates", "0"},
                {"txtAddressName", "Head office"}, {"txtStreet1", "1 Mill Lane"}, {"txtCity", "Leeds"}, {"txtEmail1", "cora@example.org"}}))
            ' Finding the row by parent type 2, the contact and the posted street confirms the
            ' address was stored under the contact with the city that was typed.
            Assert.Equal("Leeds", CStr(BelroLorFixture.Scalar("SELECT City FROM tbl_VCRMAddresses WHERE ParentTypeID = 2 AND ParentID = @p0 AND Address1 = N'1 Mill Lane'", u.ContactID)))
            ' A further address (after the business and home ones) is listed among the contact's more addresses,
            ' and deleted from there when ticked.
            ' (moreaddresses' "New address" opens the page with the number after the highest listed: 3 for a contact)
            page = CrmUser.Ok(u.Session.Get("crm_Address_Manage.aspx?AddressNum=3&" & strQuery))
            ' The AddressNum=3 passed in the GET decides the number the post stores. The assertion
            ' on the next line reads that number back from the row found by its street line.
            CrmUser.Ok(u.Post(page, New Dictionary(Of String, String) From {
                {"hdnSave", "1"}, {"selAddressType", strType}, {"txtAddressName", "Depot"}, {"txtStreet1", "9 Mill Lane"}, {"txtCity", "Leeds"}}))
            Assert.Equal(3, CInt(BelroLorFixture.Scalar("SELECT AddressNumber FROM tbl_VCRMAddresses WHERE ParentID = @p0 AND Address1 = N'9 Mill Lane'", u.ContactID)))
            ' The contact's summary lists it, a tag in its name as text.
            BelroLorFixture.Scalar("UPDATE tbl_VCRMAddresses SET AddressName = N'Depot <b>2</b>' WHERE ParentID = @p0 AND AddressNumber = 3", u.ContactID)
            ' The name is changed directly in the table, so the markup reaches storage unchanged
            ' and only the summary decides how it is printed.
            Assert.Contains("Depot &lt;b&gt;2&lt;/b&gt;", CrmUser.Ok(u.Session.Get("ContactSummary.aspx?addy=1&ContactID=" & u.ContactID.ToString)).Body)
            ' The list of further addresses is loaded by the same parent pair. The address saved
            ' first must be absent from it, and the one stored as number 3 must be present.
            Dim list = CrmUser.Ok(u.Session.Get("moreaddresses.aspx?" & strQuery))
            Assert.Contains("9 Mill Lane", list.Body)
            Assert.DoesNotContain("1 Mill Lane", list.Body)
            ' Finds the delete checkbox of the right grid row. It matches an input whose name
            ' starts with gvAddresses and ends with chkDelete, followed by an input whose value is
            ' that row's AddressID GUID read from the table, and captures the checkbox's name. The
            ' match ignores case because the GUID text from SQL and the one in the page may differ
            ' in letter case.
            Dim strBox = Text.RegularExpressions.Regex.Match(list.Body, "name=""(gvAddresses[^""]*chkDelete)""[^>]*/>\s*<input[^>]*value=""" & CStr(BelroLorFixture.Scalar(
                "SELECT CONVERT(nvarchar(36), AddressID) FROM tbl_VCRMAddresses WHERE ParentID = @p0 AND Address1 = N'9 Mill Lane'", u.ContactID)) & """", Text.RegularExpressions.RegexOptions.IgnoreCase).Groups(1).Value
            ' An empty capture means the row or its checkbox was not found. Failing here names
            ' that cause, instead of a later delete that silently removes nothing.
            Assert.NotEqual("", strBox)
            ' hdnDelete 1 runs the delete, and the checkbox posted as "on" selects the row. The
            ' same response must already list the address without it.
            list = CrmUser.Ok(u.Post(list, New Dictionary(Of String, String) From {{"hdnDelete", "1"}, {strBox, "on"}}))
            Assert.DoesNotContain("9 Mill Lane", list.Body)
            Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_VCRMAddresses WHERE ParentID = @p0 AND Address1 = N'9 Mill Lane'", u.ContactID)))
            ' Removes the contact's remaining notes and addresses so later facts on the same
            ' CrmUser data start without them.
            BelroLorFixture.Scalar("DELETE FROM tbl_VCRMNotes WHERE ParentID = @p0", u.ContactID)
            BelroLorFixture.Scalar("DELETE FROM tbl_VCRMAddresses WHERE ParentID = @p0", u.ContactID)
        End Using
    End Sub

    <Fact>
    Public Sub ContactSummary_HeadingShowsJobTitleAndAddressAsTyped()
        Using u As New CrmUser
            ' The summary's heading shows the contact's job title and business address, a tag in them as text.
            BelroLorFixture.Scalar("UPDATE tbl_VCRMContactOrganization SET JobTitle = N'Head <b>buyer</b>' WHERE ContactID = @p0 AND OrganizationNumber = 1", u.ContactID)
            BelroLorFixture.Scalar("UPDATE tbl_VCRMAddresses SET Address1 = N'1 <b>Mill</b> Lane' WHERE ParentID = @p0 AND AddressNumber = 1", u.ContactID)
            ' Both values hold tags written directly to the tables. The entity-encoded text in the
            ' page proves that the heading prints them as text.
            Dim page = CrmUser.Ok(u.Session.Get("ContactSummary.aspx?ContactID=" & u.ContactID.ToString))
            Assert.Contains("Head &lt;b&gt;buyer&lt;/b&gt;", page.Body)
            Assert.Contains("1 &lt;b&gt;Mill&lt;/b&gt; Lane", page.Body)
            ' So does the organisation's summary for its address, the contact being its primary one.
            BelroLorFixture.Scalar("UPDATE tbl_VCRMContact SET Salutation = N'<b>Dr</b>' WHERE ContactID = @p0", u.ContactID)
            ' The organisation summary prints its primary contact's salutation before the first
            ' name. The tagged salutation set just above checks the same encoding there.
            Assert.Contains("&lt;b&gt;Dr&lt;/b&gt; Cora", CrmUser.Ok(u.Session.Get("OrganizationSummary.aspx?OrganizationID=" & u.OrganizationID.ToString)).Body)
        End Using
    End Sub

    <Fact>
    Public Sub Correspondence_EmailToAContact_LeftForBriteLio()
        Using u As New CrmUser
            ' The contact's business address (number 1) and home address (number 2).
            BelroLorFixture.Scalar("UPDATE tbl_VCRMAddresses SET Address1 = N'1 Mill Lane' WHERE AddressID = @p0", u.AddressID)
            ' A second address row under the contact, numbered 2, gives the home placeholder a
            ' street line that differs from address 1. The saved message then shows which number
            ' each placeholder reads.
            BelroLorFixture.Scalar("INSERT INTO tbl_VCRMAddresses (AddressID, ParentID, ParentTypeID, AddressNumber, AddressTypeID, Address1) VALUES (@p0, @p1, 2, 2, 2, N'7 Home Row')", Guid.NewGuid, u.ContactID)
            Try
                ' The page opened for the contact must offer the contact's e-mail, which the form
                ' then sends back in hdnTo.
                Dim page = CrmUser.Ok(u.Session.Get("ManageCorrespondence.aspx?ContactID=" & u.ContactID.ToString))
                Assert.Contains(u.Email, page.Body)
                CrmUser.Ok(u.Post(page, New Dictionary(Of String, String) From {
                    {"hdnSave", "1"}, {"selType", "4"}, {"lstMins", "05"}, {"hdnTo", u.Email},
                    {"txtSubject", "Your order, [FIRSTNAME]"}, {"txtHTMLDocument", "<p>Dear [FIRSTNAME], it has shipped to [HADDRESS1], not [BADDRESS1].</p>"}}))
                ' Several columns of the one saved row are needed, so a plain reader is used
                ' instead of BelroLorFixture.Scalar, which returns a single value.
                Using c As New SqlConnection(BelroLorFixture.ConnectionString)
                    c.Open()
                    Using cmd As New SqlCommand("SELECT SendMail, ActionID, MailTo, Subject, Message, Duration FROM tbl_VCRMCorrespondence WHERE ContactID = @p0", c)
                        cmd.Parameters.AddWithValue("@p0", u.ContactID)
                        Using r = cmd.ExecuteReader()
                            ' Read returns false when the save wrote no row for the contact, and
                            ' the message then names that cause.
                            Assert.True(r.Read(), "no correspondence saved")
                            ' 008 briteLio mails rows with SendMail = 1 and ActionID 1.
                            Assert.True(CBool(r("SendMail")))
                            Assert.Equal(1, CInt(r("ActionID")))
                            Assert.Equal(u.Email, CStr(r("MailTo")))
                            Assert.Equal("Your order, Cora", CStr(r("Subject")))
                            Assert.Equal("<p>Dear Cora, it has shipped to 7 Home Row, not 1 Mill Lane.</p>", CStr(r("Message")))
                            ' The duration was posted as the text 05 and is stored as the integer
                            ' 5.
                            Assert.Equal(5, CInt(r("Duration")))
                        End Using
                    End Using
                End Using
                ' Listed on the contact's correspondence page; once 008 has sent it (SendMail 0), "send again" sets SendMail.
                BelroLorFixture.Scalar("UPDATE tbl_VCRMCorrespondence SET SendMail = 0 WHERE ContactID = @p0", u.ContactID)
                ' The flag is forced to 0 first, so the resend post is the only thing that can set
                ' it back to 1.
                Dim list = CrmUser.Ok(u.Session.Get("Correspondences.aspx?ContactID=" & u.ContactID.ToString))
                Assert.Contains("Your order, Cora", list.Body)
                ' The row's GUID as text names the correspondence both in the resend post and in
                ' the view page's query string below.
                Dim strID = CStr(BelroLorFixture.Scalar("SELECT CONVERT(nvarchar(36), CorrespondenceID) FROM tbl_VCRMCorrespondence WHERE ContactID = @p0", u.ContactID))
                CrmUser.Ok(u.Post(list, New Dictionary(Of String, String) From {{"hdnCorrespondenceID", strID}, {"hdnResend", "1"}}))
                Assert.True(CBool(BelroLorFixture.Scalar("SELECT SendMail FROM tbl_VCRMCorrespondence WHERE ContactID = @p0", u.ContactID)))
                ' Read on its own page (the reading pane marks it read).
                BelroLorFixture.Scalar("UPDATE tbl_VCRMCorrespondence SET IsUnread = 1 WHERE ContactID = @p0", u.ContactID)
                ' IsUnread was set to 1 just before this GET, so the false read next shows that
                ' opening the view page alone cleared it.
                Assert.Contains("Your order, Cora", CrmUser.Ok(u.Session.Get("view.aspx?mode=1&CorrespondenceID=" & strID)).Body)
                Assert.False(CBool(BelroLorFixture.Scalar("SELECT IsUnread FROM tbl_VCRMCorrespondence WHERE ContactID = @p0", u.ContactID)))
                ' A user who is no administrator sets its flag there; once the contact is outside the user's groups the
                ' page is read-only and keeps it.
                BelroLorFixture.Scalar("UPDATE tbl_Users SET UserType = 2 WHERE UserID = @p0", u.UserID)
                Dim view = CrmUser.Ok(u.Session.Get("view.aspx?mode=1&CorrespondenceID=" & strID))
                ' Both flag posts reuse the same view response. The first is posted while the
                ' contact still has its record-security rows and sets Flag to 1. Those rows are
                ' then deleted, so the second post, asking for 0, must be ignored. The assertion
                ' proves this by still finding 1.
                CrmUser.Ok(u.Post(view, New Dictionary(Of String, String) From {{"hdnFlagID", "1"}}))
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMRecordSecurity WHERE ParentID = @p0", u.ContactID)
                CrmUser.Ok(u.Post(view, New Dictionary(Of String, String) From {{"hdnFlagID", "0"}}))
                Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT Flag FROM tbl_VCRMCorrespondence WHERE ContactID = @p0", u.ContactID)))
                ' Opened without a correspondence, the page posts back.
                CrmUser.Ok(u.Post(CrmUser.Ok(u.Session.Get("view.aspx?mode=1")), New Dictionary(Of String, String)))
            Finally
                ' Only the correspondence rows are removed here. The user-type change and the
                ' security deletions are left in place.
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMCorrespondence WHERE ContactID = @p0", u.ContactID)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Correspondence_ToTwoContactsWithAnAttachment()
        Using u As New CrmUser
            ' A second contact of the organisation, with an address of its own.
            Dim guidContactID = Guid.NewGuid, guidAddressID = Guid.NewGuid, strEmail = "second" & u.Email
            ' The second contact, its address number 1 holding the second e-mail, and its link to
            ' the user's organisation are inserted in that order, each pointing at the row before.
            ' The Finally block deletes them in reverse.
            BelroLorFixture.Scalar("INSERT INTO tbl_VCRMContact (ContactID, CreatedBy, FirstName, LastName, IsDisabled, ToBeDeleted) VALUES (@p0, @p1, N'Sam', @p2, 0, 0)", guidContactID, u.UserID, u.Username)
            BelroLorFixture.Scalar("INSERT INTO tbl_VCRMAddresses (AddressID, ParentID, ParentTypeID, AddressNumber, AddressTypeID, EmailAddress1) VALUES (@p0, @p1, 2, 1, 1, @p2)", guidAddressID, guidContactID, strEmail)
            BelroLorFixture.Scalar("INSERT INTO tbl_VCRMContactOrganization (ContactID, OrganizationID, AddressID, IsPrimaryOrganization, OrganizationNumber) VALUES (@p0, @p1, @p2, 1, 1)", guidContactID, u.OrganizationID, guidAddressID)
            Try
                Dim page = CrmUser.Ok(u.Session.Get("ManageCorrespondence.aspx?ContactID=" & u.ContactID.ToString))
                ' The hidden UpdateGuid ties files uploaded in the separate attachment window to
                ' this mail before the mail has an id. The same value is passed to the manager and
                ' the list, and the page's later post carries it into the save.
                Dim strGuid = CrmUser.Field(page, "hdnUpdateGuid")
                ' The file uploaded in the attachments window, kept under the mail's UpdateGuid and listed there.
                Dim mgr = CrmUser.Ok(u.Session.Get("CorrespondenceAttachmentMgr.aspx?CorrespondenceID=&TemplateID=&UpdateGuid=" & strGuid))
                ' ASCII bytes of a short text let the served file be compared as a string and let
                ' its length be counted in bytes.
                Dim bytFile = Text.Encoding.ASCII.GetBytes("Terms: thirty days.")
                CrmUser.Ok(u.PostFile(mgr, "txtFilename", "terms.txt", bytFile))
                Assert.Contains("terms.txt", CrmUser.Ok(u.Session.Get("CorrespondenceAttachments.aspx?UpdateGuid=" & strGuid)).Body)
                ' hdnTo names both addresses, separated by a semicolon and a space. The loop below
                ' expects one saved row for each address.
                CrmUser.Ok(u.Post(page, New Dictionary(Of String, String) From {
                    {"hdnSave", "1"}, {"selType", "4"}, {"hdnTo", u.Email & "; " & strEmail}, {"txtSubject", "Terms"}, {"txtHTMLDocument", "<p>Attached.</p>"}}))
                ' One mail for each, left for 008 with the file as uploaded (its own length), and opened from the mail.
                For Each strTo In {u.Email, strEmail}
                    ' Each recipient's row is found by its MailTo among the rows that still have
                    ' SendMail set.
                    Dim strID = CStr(BelroLorFixture.Scalar("SELECT CONVERT(nvarchar(36), CorrespondenceID) FROM tbl_VCRMCorrespondence WHERE SendMail = 1 AND MailTo = @p0", strTo))
                    ' DATALENGTH is the stored byte count. It must equal bytFile.Length, with
                    ' FileSize filtered to the same value, so each mail has its own attachment row
                    ' holding the whole upload.
                    Assert.Equal(bytFile.Length, CInt(BelroLorFixture.Scalar("SELECT DATALENGTH(FileObject) FROM tbl_VCRMCorrespondenceAttachments WHERE CorrespondenceID = @p0 AND FileName = N'terms.txt' AND FileSize = @p1", strID, bytFile.Length)))
                    ' Both pages take the mail id and sequence number 1, the first attachment, and
                    ' must return the uploaded text unchanged.
                    For Each strPage In {"getcrmattachment.aspx", "getcrmstream.aspx"}
                        Assert.Equal("Terms: thirty days.", CrmUser.Ok(u.Session.Get(strPage & "?CorrespondenceID=" & strID & "&SeqNum=1")).Body)
                    Next
                    ' Opened again (read-only), the mail lists its file.
                    Assert.Equal("terms.txt", CrmUser.Field(CrmUser.Ok(u.Session.Get("ManageCorrespondence.aspx?CorrespondenceID=" & strID)), "lblAttachments"))
                    ' No file named: refused.
                    Assert.Contains("crm_denied", CrmUser.Ok(u.Session.Get("getcrmattachment.aspx?CorrespondenceID=" & strID)).Body.ToLower)
                Next
            Finally
                ' Attachment rows are found through the user's mails by a subquery, so they are
                ' deleted while those mail rows still exist.
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMCorrespondenceAttachments WHERE CorrespondenceID IN (SELECT CorrespondenceID FROM tbl_VCRMCorrespondence WHERE ContactID = @p0)", u.ContactID)
                ' Each statement receives both values: @p0 is the user's contact and @p1 is the
                ' second contact. The order removes the second contact's links and address before
                ' the contact row itself.
                For Each strSql In {"DELETE FROM tbl_VCRMCorrespondence WHERE ContactID = @p0", "DELETE FROM tbl_VCRMContactOrganization WHERE ContactID = @p1",
                                    "DELETE FROM tbl_VCRMAddresses WHERE ParentID = @p1", "DELETE FROM tbl_VCRMContact WHERE ContactID = @p1"}
                    BelroLorFixture.Scalar(strSql, u.ContactID, guidContactID)
                Next
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Correspondence_EmailToAContactWithNoOrganisation_Saved()
        Using u As New CrmUser
            Dim guidContactID = Guid.NewGuid
            BelroLorFixture.Scalar("INSERT INTO tbl_VCRMContact (ContactID, CreatedBy, FirstName, LastName, IsDisabled, ToBeDeleted) VALUES (@p0, @p1, N'Solo', @p2, 0, 0)", guidContactID, u.UserID, u.Username)
            ' The new contact gets a record-security row under profile 1, and the Finally block
            ' removes it with the contact.
            BelroLorFixture.Scalar("INSERT INTO tbl_VCRMRecordSecurity (ParentTypeID, ParentID, SecProfileID) VALUES (2, @p0, 1)", guidContactID)
            ' As ManageContact saves a contact of no organisation: its address linked with an empty organisation.
            Dim guidAddressID = Guid.NewGuid, strEmail = "solo" & u.Email
            BelroLorFixture.Scalar("INSERT INTO tbl_VCRMAddresses (AddressID, ParentID, ParentTypeID, AddressNumber, AddressTypeID, EmailAddress1) VALUES (@p0, @p1, 2, 1, 1, @p2)", guidAddressID, guidContactID, strEmail)
            ' OrganizationID is left out of the link row, so it is null. This is the case the
            ' fact's name covers.
            BelroLorFixture.Scalar("INSERT INTO tbl_VCRMContactOrganization (ContactID, AddressID, IsPrimaryOrganization, OrganizationNumber) VALUES (@p0, @p1, 1, 1)", guidContactID, guidAddressID)
            Try
                Dim page = CrmUser.Ok(u.Session.Get("ManageCorrespondence.aspx?ContactID=" & guidContactID.ToString))
                ' [COMPANYNAME1] sits in the subject so the save must resolve it for a contact
                ' whose organisation link is null.
                CrmUser.Ok(u.Post(page, New Dictionary(Of String, String) From {
                    {"hdnSave", "1"}, {"selType", "4"}, {"lstMins", "05"}, {"hdnTo", strEmail},
                    {"txtSubject", "Hello [FIRSTNAME][COMPANYNAME1]"}, {"txtHTMLDocument", "<p>Dear [FIRSTNAME]</p>"}}))
                ' "Hello [FIRSTNAME][COMPANYNAME1]" becomes "Hello Solo": the first name is filled
                ' in and the company placeholder becomes nothing.
                Assert.Equal("Hello Solo", CStr(BelroLorFixture.Scalar("SELECT Subject FROM tbl_VCRMCorrespondence WHERE ContactID = @p0 AND SendMail = 1", guidContactID)))
            Finally
                ' All five statements take the new contact's GUID as @p0. Correspondence, links
                ' and addresses go before the security row and the contact.
                For Each strSql In {"DELETE FROM tbl_VCRMCorrespondence WHERE ContactID = @p0", "DELETE FROM tbl_VCRMContactOrganization WHERE ContactID = @p0", "DELETE FROM tbl_VCRMAddresses WHERE ParentID = @p0",
                                    "DELETE FROM tbl_VCRMRecordSecurity WHERE ParentID = @p0", "DELETE FROM tbl_VCRMContact WHERE ContactID = @p0"}
                    BelroLorFixture.Scalar(strSql, guidContactID)
                Next
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub MoreAddresses_PrivateAddressShownToAMemberOfTheContactsProfile()
        Using u As New CrmUser
            ' A user who is no administrator, in the contact's profile (Administrator, which may view private records).
            BelroLorFixture.Scalar("UPDATE tbl_Users SET UserType = 2 WHERE UserID = @p0", u.UserID)
            ' AddressNumber 3 puts the row among the further addresses that moreaddresses.aspx
            ' lists. IsPrivate 1 makes whether its text is shown depend on the user's profiles.
            BelroLorFixture.Scalar("INSERT INTO tbl_VCRMAddresses (AddressID, ParentID, ParentTypeID, AddressNumber, AddressTypeID, AddressName, Address1, IsPrivate) VALUES (@p0, @p1, 2, 3, 1, N'Depot', N'9 Mill Lane', 1)", Guid.NewGuid, u.ContactID)
            Dim strPage = "moreaddresses.aspx?ParentTypeID=2&ParentID=" & u.ContactID.ToString
            ' The same page is fetched before and after the contact's record-security rows are
            ' deleted. Only that deletion differs between the two fetches, so it alone explains
            ' the street line disappearing.
            Assert.Contains("9 Mill Lane", CrmUser.Ok(u.Session.Get(strPage)).Body)
            ' Once the contact is outside the user's profiles, the private address shows as such.
            BelroLorFixture.Scalar("DELETE FROM tbl_VCRMRecordSecurity WHERE ParentID = @p0", u.ContactID)
            Assert.DoesNotContain("9 Mill Lane", CrmUser.Ok(u.Session.Get(strPage)).Body)
        End Using
    End Sub

    <Fact>
    Public Sub CustomTabOfContacts_ShownOnTheContactAndSaved()
        ' The current value is kept and restored in Finally. A missing setting reads as Nothing,
        ' which the restore turns into "0".
        Dim strOld = CStr(BelroLorFixture.Scalar("SELECT Value1 FROM tbl_ApplicationSettings WHERE Name = N'EnableCustomControls'"))
        ' The next free tab id is one past the largest, or 1 when the table is empty.
        Dim intTabID = CInt(BelroLorFixture.Scalar("SELECT ISNULL(MAX(TabID), 0) + 1 FROM tbl_CustomControls"))
        Using u As New CrmUser
            Try
                ' A tab of contacts with one text field, as manage-custom-tab saves it; custom controls turned on.
                BelroLorFixture.Scalar("INSERT INTO tbl_CustomControls (ControlPath, ParentTypeID, Status, TabBodyNumCols, TabID, TabName) " &
                    "VALUES (N'~/Controls/CustomControls/CustomContact1.ascx', 2, 1, 2, @p0, @p1)", intTabID, "Tab" & u.Username)
                ' INSERT ... SELECT takes the ControlID produced by the previous insert, found by
                ' its TabID. The username suffix on the field name lets the regex below find this
                ' field's input and no other.
                BelroLorFixture.Scalar("INSERT INTO tbl_CustomControlFields (ControlID, ParentTypeID, CustomTabID, FieldType, FieldName, FieldLabel, FieldSeqOrder, FieldStatus, TableLookup) " &
                    "SELECT ControlID, 2, @p0, 1, @p1, N'Licence no.', 1, 1, 0 FROM tbl_CustomControls WHERE TabID = @p0", intTabID, "Lic" & u.Username)
                BelroLorFixture.Scalar("UPDATE tbl_ApplicationSettings SET Value1 = N'1' WHERE Name = N'EnableCustomControls'")
                ' Posting hdnReload to sysinfo.aspx follows every change to EnableCustomControls
                ' in this file, both when it is turned on and when it is restored.
                CrmUser.Ok(u.Session.PostBack(CrmUser.Ok(u.Session.Get("sysinfo.aspx")), New Dictionary(Of String, String) From {{"hdnReload", "1"}}))

                Dim page = CrmUser.Ok(u.Session.Get("ManageContact.aspx?ContactID=" & u.ContactID.ToString))
                Assert.Contains(">Tab" & u.Username & "</td>", page.Body)
                ' The input's posted name carries its containers' prefix, with $ as the separator,
                ' before txt and the field name. The regex captures the whole name so the post can
                ' address that input.
                Dim strField = Regex.Match(page.Body, "name=""([^""]*\$txtLic" & u.Username & ")""").Groups(1).Value
                Assert.NotEqual("", strField)
                ' Beside it, the Addresses and Notes tabs list the contact's addresses and notes.
                Assert.Contains("moreaddresses.aspx?ParentTypeID=2&amp;ParentID=" & u.ContactID.ToString, page.Body)
                Assert.Contains("Notes.aspx?ParentTypeID=2&amp;ParentID=" & u.ContactID.ToString, page.Body)

                ' Only the custom field is added to the form the page already holds. The value is
                ' expected as the tab's CustomData row for the contact.
                Dim saved = CrmUser.Ok(u.Post(page, New Dictionary(Of String, String) From {{strField, "L-4711"}}))
                Assert.Equal("L-4711", CStr(BelroLorFixture.Scalar("SELECT CustomData FROM tbl_CustomControlData WHERE ParentID = @p0 AND CustomTabID = @p1", u.ContactID, intTabID)))
                ' After the save the response must render the same input again, already holding
                ' the posted value.
                Assert.Matches("name=""" & Regex.Escape(strField) & """[^>]*value=""L-4711""", saved.Body)
            Finally
                ' Restores the saved value first and then reloads, so the site stops showing
                ' custom tabs before their rows are deleted.
                BelroLorFixture.Scalar("UPDATE tbl_ApplicationSettings SET Value1 = @p0 WHERE Name = N'EnableCustomControls'", If(strOld, "0"))
                CrmUser.Ok(u.Session.PostBack(CrmUser.Ok(u.Session.Get("sysinfo.aspx")), New Dictionary(Of String, String) From {{"hdnReload", "1"}}))
                ' Data rows go first, then field definitions, then the control, each found by the
                ' tab id chosen at the start.
                BelroLorFixture.Scalar("DELETE FROM tbl_CustomControlData WHERE CustomTabID = @p0", intTabID)
                BelroLorFixture.Scalar("DELETE FROM tbl_CustomControlFields WHERE CustomTabID = @p0", intTabID)
                BelroLorFixture.Scalar("DELETE FROM tbl_CustomControls WHERE TabID = @p0", intTabID)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub TypedChoices_SavedByTheDesigner_OfferedOnTheContact()
        Dim strOld = CStr(BelroLorFixture.Scalar("SELECT Value1 FROM tbl_ApplicationSettings WHERE Name = N'EnableCustomControls'"))
        Using u As New CrmUser
            Try
                ' A contacts' tab saved by manage-custom-tab's script: a drop-down (type 3) and radio buttons (4), each with typed choices.
                Dim fields As New Dictionary(Of String, String) From {{"lstTabType", "2"}, {"lstTabID", "-1"}, {"txtTabLabel", "Tab" & u.Username},
                    {"lstColumns", "2"}, {"chkTabStatus", "on"}, {"hdnSaveMe", "1"}, {"hdnMaxNumControls", "2"}}
                For i = 1 To 2
                    ' Builds the JSON for each control. For i = 1 this gives hdnData_001 with
                    ' FieldType 3, name Colour1 and SeqNo 1. For i = 2 it gives hdnData_002 with
                    ' FieldType 4, name Colour2 and SeqNo 2. Both carry the choices "Red;Blue" and
                    ' the label Colour.
                    fields("hdnData_00" & i) = "{""CssStyle"":"""",""DataChoices"":""Red;Blue"",""DataMember"":"""",""DataSource"":"""",""DataType"":0,""DataValue"":""""," &
                        """FieldID"":-1,""FieldType"":" & (i + 2) & ",""Label"":""Colour"",""MaxChars"":0,""MinChars"":0,""Name"":""Colour" & i & """,""SeqNo"":" & i & "}"
                Next
                ' The tab is saved through the designer's own post and not with SQL. What follows
                ' therefore tests how the designer stores DataChoices.
                CrmUser.Ok(u.Post(CrmUser.Ok(u.Session.Get("manage-custom-tab.aspx")), fields))
                BelroLorFixture.Scalar("UPDATE tbl_ApplicationSettings SET Value1 = N'1' WHERE Name = N'EnableCustomControls'")
                CrmUser.Ok(u.Session.PostBack(CrmUser.Ok(u.Session.Get("sysinfo.aspx")), New Dictionary(Of String, String) From {{"hdnReload", "1"}}))

                Dim page = CrmUser.Ok(u.Session.Get("ManageContact.aspx?ContactID=" & u.ContactID.ToString))
                ' The choices "Red;Blue" must come out split at the semicolon, as two options in
                ' that order.
                Assert.Matches("<option value=""Red"">Red</option>\s*<option value=""Blue"">Blue</option>", page.Body)
                ' The drop-down's full posted name ends in $lstColour1.
                Dim strList = Regex.Match(page.Body, "name=""([^""]*\$lstColour1)""").Groups(1).Value
                ' The outer match finds the radio input whose value is Blue, and the inner match
                ' takes its name attribute. This reaches the Blue button without knowing its
                ' container prefix.
                Dim strRadio = Regex.Match(Regex.Match(page.Body, "<input[^>]*value=""Blue""[^>]*type=""radio""[^>]*>").Value, "name=""([^""]*)""").Groups(1).Value
                Assert.Contains(">Red</label>", page.Body)
                ' Blue chosen in each: saved, and shown chosen again.
                Dim saved = CrmUser.Ok(u.Post(page, New Dictionary(Of String, String) From {{strList, "Blue"}, {strRadio, "Blue"}}))
                ' Blue is saved once for each control, so the contact has two data rows holding
                ' it.
                Assert.Equal(2, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_CustomControlData WHERE ParentID = @p0 AND CustomData = N'Blue'", u.ContactID)))
                ' The response after the save must show Blue selected in the list and checked
                ' among the radio buttons.
                Assert.Matches("<option selected=""selected"" value=""Blue"">", saved.Body)
                Assert.Matches("<input[^>]*value=""Blue""[^>]*checked", saved.Body)
            Finally
                BelroLorFixture.Scalar("UPDATE tbl_ApplicationSettings SET Value1 = @p0 WHERE Name = N'EnableCustomControls'", If(strOld, "0"))
                CrmUser.Ok(u.Session.PostBack(CrmUser.Ok(u.Session.Get("sysinfo.aspx")), New Dictionary(Of String, String) From {{"hdnReload", "1"}}))
                ' Each statement receives the tab name as @p0 and the contact as @p1. Data goes
                ' before fields, and fields before the control.
                For Each strSql In {"DELETE FROM tbl_CustomControlData WHERE ParentID = @p1", "DELETE FROM tbl_CustomControlFields WHERE ControlID IN (SELECT ControlID FROM tbl_CustomControls WHERE TabName = @p0)",
                                    "DELETE FROM tbl_CustomControls WHERE TabName = @p0"}
                    BelroLorFixture.Scalar(strSql, "Tab" & u.Username, u.ContactID)
                Next
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Contract_SavedOnItsPage()
        Using u As New CrmUser
            Try
                Dim page = CrmUser.Ok(u.Session.Get("ManageContract.aspx?ParentTypeID=2&ContactID=" & u.ContactID.ToString))
                ' The contract's id is already in the page before anything is saved. The post
                ' stores the contract under it and the assertions look it up by that id.
                Dim intID = CInt(CrmUser.Field(page, "hdnContractID"))
                ' The amount is typed with a currency sign and a thousands separator. hdnSave 2 is
                ' answered with a redirect to close.htm instead of the page.
                Dim r = u.Post(page, New Dictionary(Of String, String) From {
                    {"hdnSave", "2"}, {"txtContractTitle", "Support " & u.Username}, {"selContact", u.ContactID.ToString},
                    {"selOrganization", u.OrganizationID.ToString}, {"txtContractAmount", "$1,200.50"}, {"txtMonthlyCost", "100"}, {"txtPONumber", "PO-7"}})
                Assert.Equal(302, r.Status)
                Assert.EndsWith("close.htm", r.Location)
                ' The row must hold the chosen contact and organisation as well as the PO number.
                Assert.Equal("PO-7", CStr(BelroLorFixture.Scalar("SELECT PONumber FROM tbl_VCRMContracts WHERE ContractID = @p0 AND ContactID = @p1 AND OrganizationID = @p2", intID, u.ContactID, u.OrganizationID)))
                ' "$1,200.50" is stored as the decimal 1200.5, with the sign and the comma
                ' dropped.
                Assert.Equal(1200.5D, CDec(BelroLorFixture.Scalar("SELECT ContractAmount FROM tbl_VCRMContracts WHERE ContractID = @p0", intID)))
                Dim list = CrmUser.Ok(u.Session.Get("ContractList.aspx?ContactID=" & u.ContactID.ToString))
                Assert.Contains("Support " & u.Username, list.Body)
                ' A keyword search while no text field of contracts is searchable: the list shows none.
                Assert.DoesNotContain("Support " & u.Username, CrmUser.Ok(u.Post(list, New Dictionary(Of String, String) From {
                    {"hdnKeywords", "Support"}, {"hdnUsing", "0"}, {"hdnSearchWithin", "0"}})).Body)

                ' Its money: a transaction saved on the contract's transactions page is listed there.
                page = CrmUser.Ok(u.Session.Get("ManageTransaction.aspx?ContractID=" & intID.ToString))
                ' The credit "$250.00" is parsed to 250, and hours are posted as 1.5.
                r = CrmUser.Ok(u.Post(page, New Dictionary(Of String, String) From {
                    {"hdnSave", "1"}, {"txtTransName", "First instalment"}, {"txtCredit", "$250.00"}, {"txtHours", "1.5"}}))
                Assert.Equal(250.0, CDbl(BelroLorFixture.Scalar("SELECT Credit FROM tbl_VCRMContractFinancials WHERE ContractID = @p0 AND TransactionName = N'First instalment'", intID)))
                Assert.Contains("First instalment", r.Body)
                ' Saved again from its own form: the cleared form offers no delete and keeps the flag a delete sets.
                Dim intTransID = CInt(BelroLorFixture.Scalar("SELECT TransactionID FROM tbl_VCRMContractFinancials WHERE ContractID = @p0 AND TransactionName = N'First instalment'", intID))
                ' Opened with its TransactionID, the form edits the saved transaction and offers
                ' btnDelete.
                page = CrmUser.Ok(u.Session.Get("ManageTransaction.aspx?ContractID=" & intID.ToString & "&TransactionID=" & intTransID.ToString))
                Assert.Matches("<input[^>]*name=""btnDelete""", page.Body)
                ' Posting only hdnSave and hours changes Hours from 1.5 to 2. The response must be
                ' the cleared form, with the hdnDelete field but without btnDelete.
                r = CrmUser.Ok(u.Post(page, New Dictionary(Of String, String) From {{"hdnSave", "1"}, {"txtHours", "2"}}))
                Assert.Equal(2.0, CDbl(BelroLorFixture.Scalar("SELECT Hours FROM tbl_VCRMContractFinancials WHERE TransactionID = @p0", intTransID)))
                Assert.Matches("<input[^>]*name=""hdnDelete""", r.Body)
                Assert.DoesNotMatch("<input[^>]*name=""btnDelete""", r.Body)
                ' An account code chosen, then the list paged before saving: the choice stays.
                Dim intCodeID = CInt(BelroLorFixture.Scalar("INSERT INTO tbl_VCRMAccountCodes (AccountCode) VALUES (@p0); SELECT CAST(SCOPE_IDENTITY() AS int)", "Code " & u.Username))
                page = CrmUser.Ok(u.Session.Get("ManageTransaction.aspx?ContractID=" & intID.ToString))
                ' hdnDir posts a paging step without hdnSave. The account code chosen before it
                ' must come back as the selected option.
                r = CrmUser.Ok(u.Post(page, New Dictionary(Of String, String) From {{"selAccountCode", intCodeID.ToString}, {"hdnDir", "1"}}))
                Assert.Matches("<option selected=""selected"" value=""" & intCodeID.ToString & """>", r.Body)

                ' Its documents: a file uploaded for the contract is listed and opened from there.
                page = CrmUser.Ok(u.Session.Get("ContractDocumentMgr.aspx?RecordID=" & intID.ToString))
                ' The text file is uploaded through the manager's txtFilename field for this
                ' contract's RecordID.
                CrmUser.Ok(u.PostFile(page, "txtFilename", "terms.txt", Text.Encoding.ASCII.GetBytes("Terms and conditions")))
                Dim docs = CrmUser.Ok(u.Session.Get("ContractDocumentList.aspx?RecordID=" & intID.ToString))
                Assert.Contains("terms.txt", docs.Body)
                ' Its right-click menu, whose items the list carries out.
                Assert.Contains("dtPickerContract_DocumentMgr.aspx", docs.Body)
                ' The context page's items call parent.cmdContextMenu with a number that the list
                ' page handles.
                Assert.Contains("parent.cmdContextMenu(3)", CrmUser.Ok(u.Session.Get("dtPickerContract_DocumentMgr.aspx")).Body)
                ' SeqNum 1 is the first file stored for the record. The body and the text/plain
                ' content type must match the upload.
                Dim doc = u.Session.Get("ContractDocumentView.aspx?RecordID=" & intID.ToString & "&SeqNum=1")
                Assert.Equal("Terms and conditions", doc.Body)
                Assert.Equal("text/plain", doc.ContentType)
            Finally
                ' Documents and financial rows are found through the user's contracts, so they are
                ' removed while those contracts still exist. The contracts go last.
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMAttachments WHERE RecordID IN (SELECT ContractID FROM tbl_VCRMContracts WHERE ContactID = @p0)", u.ContactID)
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMContractFinancials WHERE ContractID IN (SELECT ContractID FROM tbl_VCRMContracts WHERE ContactID = @p0)", u.ContactID)
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMAccountCodes WHERE AccountCode = @p0", "Code " & u.Username)
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMContracts WHERE ContactID = @p0", u.ContactID)
            End Try
        End Using
    End Sub

    ' A contract's document opens past the sign-in check its list makes: the sign-in ticket alone (its session gone)
    ' of an account since switched off is sent to crm_denied.aspx, as the list sends it.
    <Fact>
    Public Sub ContractDocument_NotOpenedForASwitchedOffAccount()
        Using u As New CrmUser
            ' The RecordID is the user id made negative, so each test user has its own document
            ' row, attached straight to the table without a contract.
            Dim intRecordID = -u.UserID
            Try
                BelroLorFixture.Scalar("INSERT INTO tbl_VCRMAttachments (RecordID, SeqNum, FileName, FileSize, FileObject, CreatedBy, DateEntered) VALUES (@p0, 1, N'terms.txt', 5, @p1, @p2, GETDATE())",
                    intRecordID, Text.Encoding.ASCII.GetBytes("Terms"), u.UserID)
                Dim strPage = "ContractDocumentView.aspx?RecordID=" & intRecordID.ToString & "&SeqNum=1"
                ' The live session is served the file first, so the later refusal is due to the
                ' account's state and not to the row.
                Assert.Equal("Terms", u.Session.Get(strPage).Body)
                ' LogonStatus 0 switches the account off while its sign-in cookie is still held.
                BelroLorFixture.Scalar("UPDATE tbl_Users SET LogonStatus = 0 WHERE UserID = @p0", u.UserID)
                Dim stale As New BelroLorSession
                ' The new session holds only the .BELROLORAUTH cookie, taken from the live
                ' session's cookies for the site's base address, and no session of its own.
                stale.Cookies.Add(u.Session.Cookies.GetCookies(New Uri(BelroLorSession.Url("")))(".BELROLORAUTH"))
                Assert.Contains("crm_denied.aspx", stale.Get("ContractDocumentList.aspx?RecordID=" & intRecordID.ToString).Location)
                Dim r = stale.Get(strPage)
                ' The message gives the status and the body, so a page that serves the file
                ' instead of redirecting shows what it sent.
                Assert.True(r.Status = 302 AndAlso r.Location.Contains("crm_denied.aspx"), r.Status & " " & r.Body)
            Finally
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMAttachments WHERE RecordID = @p0", intRecordID)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Contract_NotSavedWhileItsContactIsLockedByAnother()
        Using u As New CrmUser
            Try
                ' UserID + 1 names a user other than the one signed in, so the contact counts as
                ' locked by someone else.
                BelroLorFixture.Scalar("UPDATE tbl_VCRMContact SET RecordLockedBy = @p1 WHERE ContactID = @p0", u.ContactID, u.UserID + 1)
                Dim page = CrmUser.Ok(u.Session.Get("ManageContract.aspx?ParentTypeID=2&ContactID=" & u.ContactID.ToString))
                Assert.Equal("1", CrmUser.Field(page, "hdnReadonly"))
                ' The response is not checked. Only the number of contract rows afterwards decides
                ' the outcome, and it must be zero.
                u.Post(page, New Dictionary(Of String, String) From {
                    {"hdnSave", "2"}, {"txtContractTitle", "Support " & u.Username}, {"selContact", u.ContactID.ToString}, {"selOrganization", u.OrganizationID.ToString}})
                Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_VCRMContracts WHERE ContactID = @p0", u.ContactID)))
            Finally
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMContracts WHERE ContactID = @p0", u.ContactID)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Contact_NotSavedForAViewOnlyProfile_ThoughPostedBackAsEditable()
        Using u As New CrmUser
            ' Creates a profile that may view but not edit. SCOPE_IDENTITY in the same batch
            ' returns its new id.
            Dim intProfileID = CInt(BelroLorFixture.Scalar("INSERT INTO tbl_VCRMSecurityProfiles (ProfileName, CanViewRecords, CanEditRecords) VALUES (@p0, 1, 0); SELECT CAST(SCOPE_IDENTITY() AS int)", "View " & u.Username))
            Try
                ' The user and the contact are both moved to the view-only profile, so that
                ' profile alone governs the edit.
                BelroLorFixture.Scalar("UPDATE tbl_VCRMUserSecurityProfiles SET SecProfileID = @p1 WHERE UserID = @p0", u.UserID, intProfileID)
                BelroLorFixture.Scalar("UPDATE tbl_VCRMRecordSecurity SET SecProfileID = @p1 WHERE ParentID = @p0", u.ContactID, intProfileID)
                Dim page = CrmUser.Ok(u.Session.Get("ManageContact.aspx?ContactID=" & u.ContactID.ToString))
                Assert.Equal("1", CrmUser.Field(page, "hdnReadonly"))
                ' The post sets hdnReadonly back to 0 and changes the first name. The stored first
                ' name must stay as seeded.
                u.Post(page, New Dictionary(Of String, String) From {{"hdnReadonly", "0"}, {"txtFirstName", "Changed"}})
                Assert.Equal("Cora", CStr(BelroLorFixture.Scalar("SELECT FirstName FROM tbl_VCRMContact WHERE ContactID = @p0", u.ContactID)))
            Finally
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMSecurityProfiles WHERE SecProfileID = @p0", intProfileID)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub QuoteItem_NotSavedForAUserTurnedAwayByTheSignInCheck()
        Using u As New CrmUser
            ' A bare quote for the contact, whose new id comes back from the same batch.
            Dim intQuoteID = CInt(BelroLorFixture.Scalar("INSERT INTO tbl_VCRMQuotes (Name, ContactID) VALUES (N'Quote', @p0); SELECT CAST(SCOPE_IDENTITY() AS int)", u.ContactID))
            Try
                ' The item form is fetched while the account is still active, so a valid form is
                ' available to replay from the other session.
                Dim page = CrmUser.Ok(u.Session.Get("ManageItemCatalog.aspx?ContactIDGUID=" & u.ContactID.ToString & "&QuoteID=" & intQuoteID.ToString))
                ' The account is disabled; its sign-in ticket outlives its session (a new session, the ticket alone).
                BelroLorFixture.Scalar("UPDATE tbl_Users SET LogonStatus = 0 WHERE UserID = @p0", u.UserID)
                Dim ss As New BelroLorSession
                ' As in the contract document fact, the new session carries only the sign-in
                ' cookie.
                ss.Cookies.Add(u.Session.Cookies.GetCookies(New Uri(BelroLorSession.Url("")))(".BELROLORAUTH"))
                Assert.Contains("crm_denied.aspx", ss.Get("QuoteItems.aspx?quoteID=" & intQuoteID.ToString).Location)
                ' PostBack sends the form the active session fetched. The redirect to
                ' crm_denied.aspx and the empty item table show that the save was refused.
                Dim r = ss.PostBack(page, New Dictionary(Of String, String) From {
                    {"btnUpdate", "Save"}, {"txtQuantity", "1"}, {"txtCode", "W-2"}, {"txtDescription", "Gadget"},
                    {"txtUnitCost", "10"}, {"txtPriceModifier", "0"}, {"txtTaxRate", "0"}, {"txtUnitPrice", "10"}})
                Assert.Contains("crm_denied.aspx", r.Location)
                Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_VCRMQuoteItems WHERE QuoteID = @p0", intQuoteID)))
            Finally
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMQuoteItems WHERE QuoteID = @p0", intQuoteID)
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMQuotes WHERE QuoteID = @p0", intQuoteID)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Venue_SavedOnItsPage()
        Using u As New CrmUser
            Dim strName = "Hall " & u.Username
            Try
                Dim page = CrmUser.Ok(u.Session.Get("CRM_ManageVenue.aspx"))
                ' hdnSave 1 with a name, a location and one street address. The response is kept
                ' because the venue's id is read from it.
                Dim r = u.Post(page, New Dictionary(Of String, String) From {
                    {"hdnSave", "1"}, {"txtVenueName1", strName}, {"txtLocation1", "Main hall"}, {"txtStreet1", "2 Park Row"}, {"txtCity", "York"}})
                CrmUser.Ok(r)
                ' The new venue's GUID as text, used below both as a Guid parameter and in page
                ' markup.
                Dim strVenueID = CrmUser.Field(r, "hdnVenueID")
                Assert.Equal(strName, CStr(BelroLorFixture.Scalar("SELECT VenueName1 FROM tbl_VCRMVenue WHERE VenueID = @p0", New Guid(strVenueID))))
                ' Its one address, and its owning security group.
                Assert.Equal("York", CStr(BelroLorFixture.Scalar("SELECT City FROM tbl_VCRMAddresses WHERE ParentTypeID = 3 AND ParentID = @p0", New Guid(strVenueID))))
                ' The venue's address row uses parent type 3, while its security row uses parent
                ' type 5. The Finally block deletes each under the same type.
                Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_VCRMRecordSecurity WHERE ParentTypeID = 5 AND ParentID = @p0", New Guid(strVenueID))))

                ' Listed among the venues; MainVenues marks it to be deleted.
                Assert.Contains(strName, CrmUser.Ok(u.Session.Get("VenueList.aspx")).Body)
                ' Offered in the venue picker (which needs the field it fills).
                Assert.Contains("<option value=""" & strVenueID & """>" & strName & "</option>", CrmUser.Ok(u.Session.Get("VenueSelection.aspx?updateField=txtVenue&hiddenField=hdnVenueID")).Body)
                ' Opened without updateField and hiddenField, the picker redirects to
                ' crm_denied.aspx.
                Assert.Contains("crm_denied.aspx", u.Session.Get("VenueSelection.aspx").Location)
                Dim main = CrmUser.Ok(u.Session.Get("MainVenues.aspx"))
                ' The delete post redirects (302). The row stays in the table with ToBeDeleted
                ' set, which the next assertion reads.
                Assert.Equal(302, u.Post(main, New Dictionary(Of String, String) From {{"hdnVenueID", strVenueID}, {"hdnDelete", "1"}}).Status)
                Assert.True(CBool(BelroLorFixture.Scalar("SELECT ToBeDeleted FROM tbl_VCRMVenue WHERE VenueID = @p0", New Guid(strVenueID))))

                ' A function held at the venue is listed among the functions (no page of the tree creates one).
                Dim guidFunction = Guid.NewGuid
                ' The function is inserted with today's date and tied to the venue, so the list
                ' shows the venue's name beside it.
                BelroLorFixture.Scalar("INSERT INTO tbl_VCRMFunction (FunctionID, FunctionName, FunctionDate, VenueID, ToBeDeleted, DateEntered, LastUpdated) " &
                    "VALUES (@p0, @p1, GETDATE(), @p2, 0, GETDATE(), GETDATE())", guidFunction, "Gala " & u.Username, New Guid(strVenueID))
                Dim functions = CrmUser.Ok(u.Session.Get("FunctionList.aspx?AFilter=Gala"))
                Assert.Contains("Gala " & u.Username, functions.Body)
                Assert.Contains(strName, functions.Body)
                ' Found by CRM-Function.asmx: by the start of its name, by its whole name and by its ID.
                For Each strQuery In {"GetFunctionByName?FunctionName=Gala", "GetExactFunctionByName?FunctionName=Gala%20" & u.Username, "GetFunctionNameByID?FunctionID=" & guidFunction.ToString}
                    Assert.Contains("<FunctionName>Gala " & u.Username & "</FunctionName>", CrmUser.Ok(u.Session.Get("CRM-Function.asmx/" & strQuery)).Body)
                Next
                ' "Gala" alone is only the start of the name, so the exact lookup returns
                ' NotFound.
                Assert.Contains("<NotFound />", CrmUser.Ok(u.Session.Get("CRM-Function.asmx/GetExactFunctionByName?FunctionName=Gala")).Body)
            Finally
                ' Rows are found through the venue's name. Addresses, security and functions are
                ' deleted before the venue they point at.
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMAddresses WHERE ParentTypeID = 3 AND ParentID IN (SELECT VenueID FROM tbl_VCRMVenue WHERE VenueName1 = @p0)", strName)
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMRecordSecurity WHERE ParentTypeID = 5 AND ParentID IN (SELECT VenueID FROM tbl_VCRMVenue WHERE VenueName1 = @p0)", strName)
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMFunction WHERE VenueID IN (SELECT VenueID FROM tbl_VCRMVenue WHERE VenueName1 = @p0)", strName)
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMVenue WHERE VenueName1 = @p0", strName)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub QuoteItem_AddedTotalledAndPrinted()
        Using u As New CrmUser
            ' A new quote's header saved from its page: the quote, its from and to addresses and its settings.
            BelroLorFixture.Scalar("UPDATE tbl_VCRMAddresses SET Address1 = N'4 Quay St', City = N'Hull' WHERE AddressID = @p0", u.AddressID)
            ' QuoteID=0 opens a new quote. Its hidden address is filled from the contact's
            ' address, whose first line was set just before.
            Dim quote = CrmUser.Ok(u.Session.Get("QuoteInterface.aspx?ContactIDGUID=" & u.ContactID.ToString & "&QuoteID=0"))
            Assert.Contains("4 Quay St", CrmUser.Field(quote, "hdnAddress"))
            ' The header post saves the from name, the to name and address, the phone, and the
            ' hide-address tick as "on". The response carries the new QuoteID.
            quote = CrmUser.Ok(u.Post(quote, New Dictionary(Of String, String) From {{"hdnSave", "1"}, {"txtName", "Quote"}, {"txtFromName", "Sales"},
                {"txtCRMName", "Cora"}, {"txtAddress", "4 Quay St"}, {"txtCity", "Hull"}, {"txtPhone", "01482 1"}, {"chkHideAddress", "on"}}))
            Dim intQuoteID = CInt(CrmUser.Field(quote, "hdnQuoteID"))
            Try
                ' AddressCategory 1 holds the from address and 2 the to address. The settings row
                ' is found by the posted phone and must hold HideAddress.
                Assert.Equal(u.ContactID, CType(BelroLorFixture.Scalar("SELECT ContactID FROM tbl_VCRMQuotes WHERE QuoteID = @p0 AND Name = N'Quote'", intQuoteID), Guid))
                Assert.Equal("Sales", CStr(BelroLorFixture.Scalar("SELECT Name FROM tbl_VCRMQuoteAddresses WHERE QuoteID = @p0 AND AddressCategory = 1", intQuoteID)))
                Assert.Equal("4 Quay St", CStr(BelroLorFixture.Scalar("SELECT Address FROM tbl_VCRMQuoteAddresses WHERE QuoteID = @p0 AND AddressCategory = 2", intQuoteID)))
                Assert.True(CBool(BelroLorFixture.Scalar("SELECT HideAddress FROM tbl_VCRMQuoteSettings WHERE QuoteID = @p0 AND Phone = N'01482 1'", intQuoteID)))
                ' Opened again, it shows its header.
                quote = CrmUser.Ok(u.Session.Get("QuoteInterface.aspx?ContactIDGUID=" & u.ContactID.ToString & "&QuoteID=" & intQuoteID.ToString))
                Assert.Equal("Quote", CrmUser.Field(quote, "txtName"))
                Assert.Equal("01482 1", CrmUser.Field(quote, "txtPhone"))
                ' A stored country name that is not in the list leaves the country unchosen.
                BelroLorFixture.Scalar("UPDATE tbl_VCRMQuoteAddresses SET CountryName = N'Atlantis' WHERE QuoteID = @p0", intQuoteID)
                ' After the country name is changed to one the list lacks, the page must still
                ' open and show its header.
                Assert.Equal("Quote", CrmUser.Field(CrmUser.Ok(u.Session.Get("QuoteInterface.aspx?ContactIDGUID=" & u.ContactID.ToString & "&QuoteID=" & intQuoteID.ToString)), "txtName"))
                Dim page = CrmUser.Ok(u.Session.Get("ManageItemCatalog.aspx?ContactIDGUID=" & u.ContactID.ToString & "&QuoteID=" & intQuoteID.ToString))
                ' Quantity 3 at unit cost 10 with a price modifier of 20 gives the unit price 12
                ' (10 + 20%). The tax rate is 10.
                CrmUser.Ok(u.Post(page, New Dictionary(Of String, String) From {
                    {"btnUpdate", "Save"}, {"txtQuantity", "3"}, {"txtCode", "W-1"}, {"txtDescription", "Widget"},
                    {"txtUnitCost", "10"}, {"txtPriceModifier", "20"}, {"txtTaxRate", "10"}, {"txtUnitPrice", "12"}}))
                Assert.Equal("Widget", CStr(BelroLorFixture.Scalar("SELECT Description FROM tbl_VCRMQuoteItems WHERE QuoteID = @p0 AND Code = N'W-1'", intQuoteID)))

                ' The items page lists it and totals the quote (with the shipping cost given).
                Dim items = CrmUser.Ok(u.Session.Get("QuoteItems.aspx?quoteID=" & intQuoteID.ToString & "&shipping=4"))
                ' The totals trace as follows: 3 × 12 = 36, tax is 10% of 36 = 3.60, and 36 + 3.60
                ' + 4 shipping = 43.60. QuoteTotal stores 36, the total before tax and shipping.
                Assert.Contains("Widget", items.Body)
                Assert.Equal("3.60", CrmUser.Field(items, "hdnTax"))
                Assert.Equal("43.60", CrmUser.Field(items, "hdnTotal"))
                Assert.Equal(36.0, CDbl(BelroLorFixture.Scalar("SELECT QuoteTotal FROM tbl_VCRMQuotes WHERE QuoteID = @p0", intQuoteID)))

                ' Its printable summary lists the item (one not yet saved has none to show); a header image stored for the quote is served to it.
                Assert.Contains("Widget", CrmUser.Ok(u.Session.Get("QuoteSummary.aspx?QuoteID=" & intQuoteID.ToString)).Body)
                ' QuoteID 0 has no saved quote, so the summary returns a message instead of items.
                Assert.Contains("Quote must be saved", CrmUser.Ok(u.Session.Get("QuoteSummary.aspx?QuoteID=0")).Body)
                ' A header image row of TypeID 3 holding four raw bytes. The handler must return
                ' those bytes for the quote and type.
                BelroLorFixture.Scalar("INSERT INTO tbl_VCRMQuoteAttachments (QuoteID, TypeID, FileName, ContentType, FileSize, FileObject) VALUES (@p0, 3, N'head.png', N'image/png', 4, @p1)", intQuoteID, New Byte() {137, 80, 78, 71})
                Dim img = u.Session.Get("ixvadorQuoteImageHandler.ashx?TypeID=3&QuoteID=" & intQuoteID.ToString)
                Assert.Equal(200, img.Status)
                Assert.EndsWith("PNG", img.Body)

                ' Printed through EvoPdf (the stand-in, unlicensed: a PDF in evaluation mode).
                Dim pdf = u.Session.Send("QuoteToPDF.aspx", New Dictionary(Of String, String) From {
                    {"QuoteID", intQuoteID.ToString}, {"RenderTypeID", "-1"}, {"HtmlDoc", "<html><body><p>Quote: Widget x 3</p></body></html>"}})
                ' Only the PDF's header and its closing marker are checked, after trailing
                ' whitespace is trimmed.
                Assert.Equal(200, pdf.Status)
                Assert.Equal("application/pdf", pdf.ContentType)
                Assert.StartsWith("%PDF", pdf.Body)
                Assert.EndsWith("%%EOF", pdf.Body.TrimEnd())

                ' The contact's quotes list shows it; removing it there deletes the quote and its items.
                Dim main = CrmUser.Ok(u.Session.Get("quotemain.aspx?ContactIDGUID=" & u.ContactID.ToString))
                ' The list shows the stored QuoteTotal of 36 with two decimals.
                Assert.Contains("36.00", main.Body)
                ' hdnRemoveCheck "True" with the quote's id deletes the quote and its items, as
                ' the two counts then show.
                CrmUser.Ok(u.Post(main, New Dictionary(Of String, String) From {{"hdnQuoteID", intQuoteID.ToString}, {"hdnRemoveCheck", "True"}}))
                Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_VCRMQuoteItems WHERE QuoteID = @p0", intQuoteID)))
                Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_VCRMQuotes WHERE QuoteID = @p0", intQuoteID)))

                ' The defaults a quote starts from (QuoteID 0), saved on their settings page.
                Dim settings = CrmUser.Ok(u.Session.Get("Quotes.Settings.aspx"))
                ' The defaults are stored under QuoteID 0. The from name lands in AddressCategory
                ' 3, and the page shows the phone again after the save.
                settings = CrmUser.Ok(u.Post(settings, New Dictionary(Of String, String) From {{"hdnSaveClose", "True"}, {"txtName", "Sales"}, {"txtPhone", "01482 0"}}))
                Assert.Equal("01482 0", CrmUser.Field(settings, "txtPhone"))
                Assert.Equal("Sales", CStr(BelroLorFixture.Scalar("SELECT Name FROM tbl_VCRMQuoteAddresses WHERE QuoteID = 0 AND AddressCategory = 3")))
            Finally
                ' Every quote row is deleted by id in Finally, whether or not the list's remove
                ' already deleted it.
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMQuoteItems WHERE QuoteID = @p0", intQuoteID)
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMQuoteAttachments WHERE QuoteID = @p0", intQuoteID)
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMQuoteAddresses WHERE QuoteID = @p0", intQuoteID)
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMQuotes WHERE QuoteID = @p0", intQuoteID)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub CallsOfAContact_ListedForAMemberOfTheirQueue()
        Using u As New CrmUser
            ' The next free call id, one past the largest, or 1 when the table is empty.
            Dim intCallID = CInt(BelroLorFixture.Scalar("SELECT ISNULL(MAX(CallID), 0) + 1 FROM tbl_Calls"))
            ' A call in queue 1, entered one day ago and due in one day. ContactIDGUID holds the
            ' contact's GUID as text.
            BelroLorFixture.Scalar("INSERT INTO tbl_Calls (CallID, Subject, CallStatusID, QueueID, GroupID, UserID, PriorityID, ContactIDGUID, FirstName, LastName, DateEntered, DueDate) " &
                "VALUES (@p0, @p1, 1, 1, 1, 0, 2, @p2, N'Cora', @p3, DATEADD(d, -1, GETDATE()), DATEADD(d, 1, GETDATE()))", intCallID, "Printer " & u.Username, u.ContactID.ToString, u.Username)
            Try
                ' Not a member of the call's queue: the contact's calls list shows nothing.
                Dim page = CrmUser.Ok(u.Session.Get("velverex_calls.aspx?contactidguid=" & u.ContactID.ToString))
                ' The user is not yet in queue 1, so the call is missing and the empty-list text
                ' is shown.
                Assert.DoesNotContain("Printer " & u.Username, page.Body)
                Assert.Contains("No Records To Display", page.Body)
                ' This empty history is kept and posted back later, after the user can see the
                ' call.
                Dim emptyLog = CrmUser.Ok(u.Session.Get("velverex_action_log.aspx?contactidguid=" & u.ContactID.ToString))
                ' Its mark as read, posted while not a member, leaves the call's e-mails unread.
                Dim intUnread = CInt(BelroLorFixture.Scalar("SELECT ISNULL(MAX(ActionCount), 0) + 1 FROM tbl_CallAudit"))
                ' An unread e-mail on the call, with the next free ActionCount as its key.
                BelroLorFixture.Scalar("INSERT INTO tbl_CallAudit (ActionCount, CallID, ActionID, ActionDate, Subject, SendMail, IsUnRead, Flag) VALUES (@p0, @p1, 19, GETDATE(), @p2, 0, 1, 0)",
                    intUnread, intCallID, "Earlier " & u.Username)
                ' The mark-as-read post names the call while the user is still outside its queue.
                ' The row must stay unread.
                CrmUser.Ok(u.Post(page, New Dictionary(Of String, String) From {{"txtMarkAsRead", intCallID.ToString}}))
                Assert.True(CBool(BelroLorFixture.Scalar("SELECT IsUnRead FROM tbl_CallAudit WHERE ActionCount = @p0", intUnread)))

                ' Adds the user to queue 1 under profile 1, so the call's rows become visible.
                BelroLorFixture.Scalar("INSERT INTO tbl_QueueUsers (QueueID, UserID, SecProfileID) VALUES (1, @p0, 1)", u.UserID)
                ' The list with no records, posted back now, shows the call.
                Assert.Contains("Printer " & u.Username, CrmUser.Ok(u.Post(page, New Dictionary(Of String, String))).Body)
                page = CrmUser.Ok(u.Session.Get("velverex_calls.aspx?contactidguid=" & u.ContactID.ToString))
                Assert.Contains("Printer " & u.Username, page.Body)
                ' The one call fits on one page.
                Assert.Equal("1", CrmUser.Field(page, "txtMaxPages"))
                ' Open and half way to its due date, the call's row takes its queue's first alert colour (alert times as a percentage).
                BelroLorFixture.Scalar("DELETE FROM tbl_VisualAlerts WHERE QueueID = 1")
                ' The call was entered one day before now and is due one day after, so half of its
                ' span has passed: 50%. That is past the 25 set for Alert1, so the row takes
                ' Alert1's colour.
                BelroLorFixture.Scalar("INSERT INTO tbl_VisualAlerts (QueueID, Alert1, Alert1Colour) VALUES (1, 25, N'#ffcc00')")
                Assert.Contains("background-color: #ffcc00;", CrmUser.Ok(u.Session.Get("velverex_calls.aspx?contactidguid=" & u.ContactID.ToString)).Body)

                ' Their history: the e-mail sent on the call is listed, and "send again" sets SendMail for 012.
                Dim intCount = CInt(BelroLorFixture.Scalar("SELECT ISNULL(MAX(ActionCount), 0) + 1 FROM tbl_CallAudit"))
                ' A second e-mail on the call, with SendMail 0 and already read.
                BelroLorFixture.Scalar("INSERT INTO tbl_CallAudit (ActionCount, CallID, ActionID, ActionDate, Subject, SendMail, IsUnRead, Flag) VALUES (@p0, @p1, 19, GETDATE(), @p2, 0, 0, 0)",
                    intCount, intCallID, "Reply " & u.Username)
                Dim log = CrmUser.Ok(u.Session.Get("velverex_action_log.aspx?contactidguid=" & u.ContactID.ToString))
                Assert.Contains("Reply " & u.Username, log.Body)
                ' hdnMarkAs 10 on the history row named by call and ActionCount sets SendMail on
                ' it.
                CrmUser.Ok(u.Post(log, New Dictionary(Of String, String) From {{"hdnCallID", intCallID.ToString}, {"hdnActionCount", intCount.ToString}, {"hdnMarkAs", "10"}}))
                Assert.True(CBool(BelroLorFixture.Scalar("SELECT SendMail FROM tbl_CallAudit WHERE ActionCount = @p0", intCount)))
                ' The history seen before with no records, posted back now, shows the e-mail.
                Assert.Contains("Reply " & u.Username, CrmUser.Ok(u.Post(emptyLog, New Dictionary(Of String, String))).Body)

                ' The call's e-mails marked read; one arriving later stays unread when the list is posted again.
                Dim marked = CrmUser.Ok(u.Post(page, New Dictionary(Of String, String) From {{"txtMarkAsRead", intCallID.ToString}}))
                ' The e-mail is made unread again after the mark-as-read post. Posting the marked
                ' list back with no fields must leave it unread.
                BelroLorFixture.Scalar("UPDATE tbl_CallAudit SET IsUnRead = 1 WHERE ActionCount = @p0", intCount)
                CrmUser.Ok(u.Post(marked, New Dictionary(Of String, String)))
                Assert.True(CBool(BelroLorFixture.Scalar("SELECT IsUnRead FROM tbl_CallAudit WHERE ActionCount = @p0", intCount)))

                ' Maintenance due for the contact next week is listed among the scheduled maintenance.
                BelroLorFixture.Scalar("UPDATE tbl_VCRMContact SET ScheduledMaintenance = DATEADD(d, 7, GETDATE()) WHERE ContactID = @p0", u.ContactID)
                ' The contact's maintenance is set seven days ahead. The list must show the
                ' contact's full name.
                Dim maint = CrmUser.Ok(u.Session.Get("crm_scheduledmaintenance.aspx?SortBy=-2"))
                Assert.Contains("Cora " & u.Username, maint.Body)
                ' Posted back as after a view with no records (no pages), it still shows the first page.
                Assert.Contains("Cora " & u.Username, CrmUser.Ok(u.Post(maint, New Dictionary(Of String, String) From {{"hdnMaxPages", "0"}})).Body)

                ' Closed calls are not "current" (the list's first choice); the status list's closed entry shows them.
                BelroLorFixture.Scalar("UPDATE tbl_Calls SET CallStatusID = 3 WHERE CallID = @p0", intCallID)
                ' Status 3 removes the call from the default view. Posting txtCallStatusID 3 must
                ' bring it back.
                Assert.DoesNotContain("Printer " & u.Username, CrmUser.Ok(u.Post(page, New Dictionary(Of String, String))).Body)
                page = CrmUser.Ok(u.Post(page, New Dictionary(Of String, String) From {{"txtCallStatusID", "3"}}))
                Assert.Contains("Printer " & u.Username, page.Body)
            Finally
                ' Queue membership, audit rows, the call and queue 1's alerts are all removed, the
                ' alerts being deleted whatever they held before.
                BelroLorFixture.Scalar("DELETE FROM tbl_QueueUsers WHERE UserID = @p0", u.UserID)
                BelroLorFixture.Scalar("DELETE FROM tbl_CallAudit WHERE CallID = @p0", intCallID)
                BelroLorFixture.Scalar("DELETE FROM tbl_Calls WHERE CallID = @p0", intCallID)
                BelroLorFixture.Scalar("DELETE FROM tbl_VisualAlerts WHERE QueueID = 1")
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub CrmPages_RefuseAUserOutsideTheCrmSecurityProfiles()
        Using u As New CrmUser
            ' With no CRM security profile rows for the user, each page below must redirect.
            BelroLorFixture.Scalar("DELETE FROM tbl_VCRMUserSecurityProfiles WHERE UserID = @p0", u.UserID)
            For Each strPage In {"ManageNote.aspx?ParentTypeID=2&ParentID=" & u.ContactID.ToString,
                                 "ManageCorrespondence.aspx?ContactID=" & u.ContactID.ToString,
                                 "ManageContract.aspx?ParentTypeID=2&ContactID=" & u.ContactID.ToString, "CRM_ManageVenue.aspx"}
                Dim r = u.Session.Get(strPage)
                Assert.Equal(302, r.Status)
                ' Every refusal carries errorid 1002 in its redirect.
                Assert.Contains("crm_denied.aspx?errorid=1002", r.Location)
            Next
            ' Following the redirect shows the denial text, and no note was created by opening the
            ' note page.
            Dim denied = CrmUser.Ok(u.Session.Follow(u.Session.Get("CRM_ManageVenue.aspx")))
            Assert.Contains("security profile does not allow", denied.Body)
            Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_VCRMNotes WHERE ParentID = @p0", u.ContactID)))
        End Using
    End Sub

    <Fact>
    Public Sub DistributionGroup_SavedAndEmailedThrough()
        Using u As New CrmUser
            Dim strGroup = "Group " & u.Username
            Try
                Dim page = CrmUser.Ok(u.Session.Get("ManageDistributionGroup.aspx"))
                ' The group is saved with the contact's GUID as its only member. The response
                ' carries the new group id and shows the member's e-mail.
                page = CrmUser.Ok(u.Post(page, New Dictionary(Of String, String) From {
                    {"hdnSave", "1"}, {"txtName", strGroup}, {"hdnMemberList", u.ContactID.ToString}}))
                Dim intGroupID = CInt(CrmUser.Field(page, "hdnDistGroupID"))
                Assert.Equal(strGroup, CStr(BelroLorFixture.Scalar("SELECT DistributionGroup FROM tbl_VCRMDistributionGroups WHERE DistributionGroupID = @p0", intGroupID)))
                Assert.Contains(u.Email, page.Body)
                ' A member with no address of its own is kept in the list the page saves back.
                Dim guidNoAddress = Guid.NewGuid
                ' A member added with SQL and no address row. Reloading the group must keep its
                ' GUID in hdnMemberList next to the first member's GUID.
                BelroLorFixture.Scalar("INSERT INTO tbl_VCRMContact (ContactID, CreatedBy, FirstName, LastName, IsDisabled, ToBeDeleted) VALUES (@p0, @p1, N'Nell', @p2, 0, 0)", guidNoAddress, u.UserID, u.Username)
                BelroLorFixture.Scalar("INSERT INTO tbl_VCRMDistributionGroupMembers (ContactID, DistributionGroupID) VALUES (@p0, @p1)", guidNoAddress, intGroupID)
                Dim strMembers = CrmUser.Field(CrmUser.Ok(u.Session.Get("ManageDistributionGroup.aspx?dgroupid=" & intGroupID.ToString)), "hdnMemberList")
                Assert.Contains(guidNoAddress.ToString, strMembers)
                Assert.Contains(u.ContactID.ToString, strMembers)
                ' The extra member is removed at once, so the e-mail below goes to the one member
                ' with an address.
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMDistributionGroupMembers WHERE ContactID = @p0", guidNoAddress)
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMContact WHERE ContactID = @p0", guidNoAddress)

                ' An e-mail to the group ("Name [id]") is one correspondence row per member, left for 008.
                Dim mail = CrmUser.Ok(u.Session.Get("ManageCorrespondence.aspx"))
                ' hdnTo names the group as "name [id]" instead of an address. The save turns it
                ' into correspondence rows for its members.
                CrmUser.Ok(u.Post(mail, New Dictionary(Of String, String) From {
                    {"selType", "4"}, {"hdnTo", strGroup & " [" & intGroupID.ToString & "]"}, {"txtSubject", "News"}, {"txtHTMLDocument", "<p>News</p>"}}))
                ' The member's row holds the member's e-mail, waiting with SendMail 1 and ActionID
                ' 1.
                Assert.Equal(u.Email, CStr(BelroLorFixture.Scalar("SELECT MailTo FROM tbl_VCRMCorrespondence WHERE ContactID = @p0 AND SendMail = 1 AND ActionID = 1", u.ContactID)))
            Finally
                ' Mails, membership and group are deleted in that order, the group by its name.
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMCorrespondence WHERE ContactID = @p0", u.ContactID)
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMDistributionGroupMembers WHERE ContactID = @p0", u.ContactID)
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMDistributionGroups WHERE DistributionGroup = @p0", strGroup)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub CorrespondenceTemplate_SavedAndListed()
        Using u As New CrmUser
            Dim strName = "Welcome " & u.Username
            Try
                ' The page is opened with a negative TemplateID to make a new template. The save
                ' returns the new id in hdnTemplateID.
                Dim page = CrmUser.Ok(u.Session.Get("ManageCorrespondence.aspx?TemplateID=-99"))
                page = CrmUser.Ok(u.Post(page, New Dictionary(Of String, String) From {
                    {"selType", "4"}, {"txtTemplateName", strName}, {"txtSubject", "Welcome, [FIRSTNAME]"}, {"txtHTMLDocument", "<p>Hello</p>"}}))
                Dim intID = CInt(CrmUser.Field(page, "hdnTemplateID"))
                ' The template keeps its placeholder unreplaced, unlike a sent mail.
                Assert.Equal("Welcome, [FIRSTNAME]", CStr(BelroLorFixture.Scalar("SELECT Subject FROM tbl_VCRMCorrespondenceTemplates WHERE TemplateID = @p0 AND TemplateName = @p1", intID, strName)))
                Assert.Contains(strName, CrmUser.Ok(u.Session.Get("CorrespondenceTemplateList.aspx?alpha=23")).Body)
                ' A file of the saved template, stored weeks ago, is still the template's when it opens again.
                BelroLorFixture.Scalar("INSERT INTO tbl_VCRMTemplateAttachments (TemplateTypeID, DateEntered, FileName, FileSize, SeqNum, TemplateID, UpdateGUID) VALUES (4, @p0, N'terms.txt', 0, 1, @p1, @p2)",
                    Now.AddDays(-30), intID, Guid.NewGuid.ToString)
                Assert.Equal("terms.txt", CrmUser.Field(CrmUser.Ok(u.Session.Get("ManageCorrespondence.aspx?TemplateID=" & intID.ToString)), "lblAttachments"))
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMTemplateAttachments WHERE TemplateID = @p0", intID)
                ' Chosen in the template chooser, whose Apply reads it through CRM-Correspondence.asmx (none: NotFound).
                Assert.Contains("CorrespondenceTemplateList.aspx", CrmUser.Ok(u.Session.Get("CorrespondenceTemplateMain.aspx?dmode=1")).Body)
                ' The service returns the template's name as an XML element, and returns NotFound
                ' for id 0.
                Assert.Contains("<TemplateName>" & strName & "</TemplateName>", CrmUser.Ok(u.Session.Get("CRM-Correspondence.asmx/GetCorrespondenceTemplate?TemplateID=" & intID.ToString)).Body)
                Assert.Contains("<NotFound />", CrmUser.Ok(u.Session.Get("CRM-Correspondence.asmx/GetCorrespondenceTemplate?TemplateID=0")).Body)
                ' A GET with del=1 and the template id deletes the row, as the count then shows.
                CrmUser.Ok(u.Session.Get("CorrespondenceTemplateList.aspx?del=1&alpha=27&templateid=" & intID.ToString))
                Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_VCRMCorrespondenceTemplates WHERE TemplateID = @p0", intID)))
            Finally
                ' Attachments are found through templates of this name, so they are deleted before
                ' the templates.
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMTemplateAttachments WHERE TemplateID IN (SELECT TemplateID FROM tbl_VCRMCorrespondenceTemplates WHERE TemplateName = @p0)", strName)
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMCorrespondenceTemplates WHERE TemplateName = @p0", strName)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub CrmReports_ListedReadAndRemoved()
        Using u As New CrmUser
            Dim strName = "Zeta " & u.Username
            Dim intID = CInt(BelroLorFixture.Scalar("INSERT INTO tbl_Reports (ReportName, Description, Report, ReportTypeID, Security, Status, CreatedBy, LastUpdated) " &
                "VALUES (@p0, N'Calls & contacts', N'<Report />', 1, 2, 1, @p1, GETDATE()); SELECT CAST(SCOPE_IDENTITY() AS int)", strName, u.UserID))
            Try
                ' A user who may run no reports is refused the list.
                Dim denied = CrmUser.Ok(u.Session.Get("crm_report_list.aspx?alpha=26"))
                ' The user may not run reports yet, so the list leaves the report out and shows a
                ' mailto link instead.
                Assert.DoesNotContain(strName, denied.Body)
                Assert.Contains("mailto:", denied.Body)
                BelroLorFixture.Scalar("UPDATE tbl_Users SET CanRunReports = 1 WHERE UserID = @p0", u.UserID)
                Dim ss As New BelroLorSession
                ' A new session signs in with the user's password after CanRunReports is set. The
                ' fresh sign-in must answer with a redirect.
                Assert.Equal(302, ss.SignIn(u.Username, "pw-" & u.Username).Status)
                Dim main = CrmUser.Ok(ss.Get("crm_reportsmain.aspx"))
                Assert.Contains("crm_report_list.aspx", main.Body)
                Dim list = CrmUser.Ok(ss.Get("crm_report_list.aspx?alpha=26&dmode=0&rmode=0"))
                ' The list's select call carries the id and the name, with quotes encoded as
                ' &#39;.
                Assert.Contains("cmdSelect(&#39;" & intID.ToString & "&#39;, &#39;" & strName & "&#39;)", list.Body)
                ' Read back through crm_report.asmx, as the reports' pages ask for it.
                Dim xml = CrmUser.Ok(ss.Get("crm_report.asmx/GetReportByID?intReportID=" & intID.ToString)).Body
                ' The description's ampersand comes back encoded as &amp;. The stored report XML
                ' is nested as elements inside ReportData.
                Assert.Contains("<ReportName>" & strName & "</ReportName>", xml)
                Assert.Contains("<Description>Calls &amp; contacts</Description>", xml)
                ' The report's own XML is given as elements.
                Assert.Matches("<ReportData>\s*<Report />\s*</ReportData>", xml)
                ' Removed from the list by an administrator, with the token the reports page hands on; a link without it removes nothing.
                Assert.Contains(strName, CrmUser.Ok(ss.Get("crm_report_list.aspx?alpha=26&del=1&reportid=" & intID.ToString)).Body)
                ' The token is taken from the reports page's script, from the string passed to
                ' encodeURIComponent after &token=. It is escaped again for the link.
                Dim strToken = Regex.Match(main.Body, "&token="" \+ encodeURIComponent\(""([^""]+)""\)").Groups(1).Value
                ' An empty token fails the fact, with the reports page as the message.
                Assert.True(strToken <> "", main.Body)
                ' With the token the report leaves the list, and the next count shows the row was
                ' deleted.
                Assert.DoesNotContain(strName, CrmUser.Ok(ss.Get("crm_report_list.aspx?alpha=26&del=1&reportid=" & intID.ToString & "&token=" & Uri.EscapeDataString(strToken))).Body)
                Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_Reports WHERE ReportID = @p0", intID)))
            Finally
                BelroLorFixture.Scalar("DELETE FROM tbl_Reports WHERE ReportID = @p0", intID)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub CrmReport_ReadOnlyByAUserWhoMayRunIt()
        Using u As New CrmUser
            Dim strName = "Admin only " & u.Username
            Dim intID = CInt(BelroLorFixture.Scalar("INSERT INTO tbl_Reports (ReportName, Description, Report, ReportTypeID, Security, Status, CreatedBy, LastUpdated) " &
                "VALUES (@p0, N'', N'<Report />', 1, 1, 1, @p1, GETDATE()); SELECT CAST(SCOPE_IDENTITY() AS int)", strName, u.UserID))
            Try
                ' This report is stored with Security 1. The same URL is asked for three times
                ' while the user's rights grow.
                Dim strUrl = "crm_report.asmx/GetReportByID?intReportID=" & intID.ToString
                ' Not given to a user who may run no reports, nor to one who may run only user reports.
                Assert.DoesNotContain(strName, CrmUser.Ok(u.Session.Get(strUrl)).Body)
                ' CanRunReports alone still yields no report. Only with CanRunAdminReports set as
                ' well does the service return the report's name.
                BelroLorFixture.Scalar("UPDATE tbl_Users SET CanRunReports = 1 WHERE UserID = @p0", u.UserID)
                Assert.DoesNotContain(strName, CrmUser.Ok(u.Session.Get(strUrl)).Body)
                BelroLorFixture.Scalar("UPDATE tbl_Users SET CanRunAdminReports = 1 WHERE UserID = @p0", u.UserID)
                Assert.Contains("<ReportName>" & strName & "</ReportName>", CrmUser.Ok(u.Session.Get(strUrl)).Body)
            Finally
                BelroLorFixture.Scalar("DELETE FROM tbl_Reports WHERE ReportID = @p0", intID)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ActivityContextMenus_AndMaintenanceAlert()
        Using u As New CrmUser
            ' Maintenance is due now with a note. The alert page must show the contact's full name
            ' and the note.
            BelroLorFixture.Scalar("UPDATE tbl_VCRMContact SET ScheduledMaintenance = GETDATE(), ScheduledMaintenanceNotes = N'Replace the filters.' WHERE ContactID = @p0", u.ContactID)
            Dim alert = CrmUser.Ok(u.Session.Get("AlertMaintenance.aspx?ParentTypeID=2&ParentID=" & u.ContactID.ToString)).Body
            Assert.Contains("Cora " & u.Username, alert)
            Assert.Contains("Replace the filters.", alert)
            ' The calls' and the call history's right-click menus, each item handed to its list.
            Assert.Contains("VelveRex_calls_context.aspx", CrmUser.Ok(u.Session.Get("velverex_calls.aspx?contactidguid=" & u.ContactID.ToString)).Body)
            ' Each context page's items call parent.cmdContextMenu with a number that the list
            ' page handles: 2 for calls, 10 for the history.
            Assert.Contains("parent.cmdContextMenu(2)", CrmUser.Ok(u.Session.Get("VelveRex_calls_context.aspx")).Body)
            Assert.Contains("velverex_action_log_context.aspx", CrmUser.Ok(u.Session.Get("velverex_action_log.aspx?contactidguid=" & u.ContactID.ToString)).Body)
            Assert.Contains("parent.cmdContextMenu(10)", CrmUser.Ok(u.Session.Get("velverex_action_log_context.aspx")).Body)
        End Using
    End Sub

    <Fact>
    Public Sub Categories_AddedListedAndRemoved()
        Using u As New CrmUser
            ' One pass for each kind. The kind's name builds the page names, the form fields, the
            ' table and its columns, and the category's name.
            For Each strKind In {"Primary", "Secondary"}
                Dim strName = strKind & " " & u.Username
                Try
                    Dim page = CrmUser.Ok(u.Session.Get("Manage" & strKind & "Category.aspx?ParentTypeID=2"))
                    ' hdnSave 1 adds the category, which is then found by its name and listed.
                    CrmUser.Ok(u.Post(page, New Dictionary(Of String, String) From {{"hdnSave", "1"}, {"txt" & strKind & "Category", strName}}))
                    Dim intID = CInt(BelroLorFixture.Scalar("SELECT " & strKind & "CategoryID FROM tbl_VCRMContact" & strKind & "Category WHERE " & strKind & "Category = @p0", strName))
                    Assert.Contains(strName, CrmUser.Ok(u.Session.Get(strKind & "CategoryList.aspx?ParentTypeID=2")).Body)
                    ' The same page is posted with hdnDelete and the id, and the count must drop
                    ' to zero.
                    CrmUser.Ok(u.Post(page, New Dictionary(Of String, String) From {{"hdnDelete", "1"}, {"hdn" & strKind & "CategoryID", intID.ToString}}))
                    Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_VCRMContact" & strKind & "Category WHERE " & strKind & "Category = @p0", strName)))
                Finally
                    ' Removes the category by name in case a step above failed before the delete.
                    BelroLorFixture.Scalar("DELETE FROM tbl_VCRMContact" & strKind & "Category WHERE " & strKind & "Category = @p0", strName)
                End Try
            Next
        End Using
    End Sub
End Class
