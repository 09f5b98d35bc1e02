' The CRM's pages with the CRM module Full (CRMModule 2 of the data script): an organisation and a contact
' created on ManageOrganization.aspx / ManageContact.aspx and listed by OrganizationList.aspx / ContactList.aspx;
' the requester lookup pop-up of the call form finds a contact.
Imports System.Text.RegularExpressions

''' <summary>
''' The collection attribute puts these tests in the "belrolor" collection. They share one
''' BelroLorFixture instance, and xUnit does not run them in parallel with the other tests in that
''' collection.
''' </summary>
<Collection("belrolor")>
Public Class CrmTests
    ''' <summary>
    ''' Every test class in the collection checks the fixture first. When the site failed to start,
    ''' fx.StartError is both the failure condition and the assertion message, so each test fails
    ''' with the start error rather than with a page that cannot be reached.
    ''' </summary>
    Public Sub New(fx As BelroLorFixture)
        Assert.True(fx.StartError Is Nothing, fx.StartError)
    End Sub

    ''' <summary>A user of the CRM's Administrator security profile (full access).</summary>
    Private Shared Function CrmUser() As PagesUser
        ' The base PagesUser is created and signed in first. Then the row granting it CRM security
        ' profile 1 is added. Without that row, ManageOrganization.aspx redirects to the denied
        ' page, as NewOrganisation_RefusedWithoutACrmSecurityProfile shows.
        Dim u As New PagesUser
        BelroLorFixture.Scalar("INSERT INTO tbl_VCRMUserSecurityProfiles (UserID, SecProfileID) VALUES (@p0, 1)", u.UserID)
        Return u
    End Function

    ''' <summary>Removes the user with the organisations and contacts it made (with their addresses and links).</summary>
    Private Shared Sub RemoveCrmUser(u As PagesUser)
        ' Order matters here. Addresses, contact–organisation links and record-security rows are
        ' found only through the contacts and organisations this user created. They must therefore
        ' be deleted before those contacts and organisations, or the subqueries would find
        ' nothing. Every statement binds the same UserID to @p0.
        For Each strSql In {"DELETE FROM tbl_VCRMAddresses WHERE ParentID IN (SELECT ContactID FROM tbl_VCRMContact WHERE CreatedBy = @p0) OR ParentID IN (SELECT OrganizationID FROM tbl_VCRMOrganization WHERE CreatedBy = @p0)",
                            "DELETE FROM tbl_VCRMContactOrganization WHERE ContactID IN (SELECT ContactID FROM tbl_VCRMContact WHERE CreatedBy = @p0) OR OrganizationID IN (SELECT OrganizationID FROM tbl_VCRMOrganization WHERE CreatedBy = @p0)",
                            "DELETE FROM tbl_VCRMRecordSecurity WHERE ParentID IN (SELECT ContactID FROM tbl_VCRMContact WHERE CreatedBy = @p0) OR ParentID IN (SELECT OrganizationID FROM tbl_VCRMOrganization WHERE CreatedBy = @p0)",
                            "DELETE FROM tbl_VCRMContact WHERE CreatedBy = @p0",
                            "DELETE FROM tbl_VCRMOrganization WHERE CreatedBy = @p0",
                            "DELETE FROM tbl_VCRMUserSecurityProfiles WHERE UserID = @p0"}
            BelroLorFixture.Scalar(strSql, u.UserID)
        Next
        ' Dispose removes the lockout rows and the user row. It runs last, after every CRM row
        ' whose CreatedBy or UserID refers to this user is gone.
        u.Dispose()
    End Sub

    <Fact>
    Public Sub Organisation_CreatedOnItsPage_SavedAndListed()
        ' Each test makes its own CRM user and always cleans up in Finally, even when an assertion
        ' fails. Names are built from the random Username, so the Name1 and LastName lookups find
        ' only this run's rows.
        Dim u = CrmUser()
        Dim strName = "Org " & u.Username
        Try
            Dim page = PagesUser.Ok(u.Session.Get("ManageOrganization.aspx"))
            ' The form posts the organisation fields. hdnContactName "Ann Example" is saved as a
            ' contact with FirstName Ann and LastName Example, linked to the new organisation, as
            ' the count query below checks. Follow then loads the page the save answered with, and
            ' that page must show the name.
            Dim r = PagesUser.Ok(u.Session.Follow(u.Session.PostBack(page, New Dictionary(Of String, String) From {
                {"txtOrganization", strName}, {"hdnContactName", "Ann Example"}, {"txtCity", "Leeds"}, {"txtPhone1", "0113 000"}})))
            ' OrganizationID is a uniqueidentifier. Converting it to nvarchar(36) gives its text
            ' form, which later queries turn back with CONVERT(uniqueidentifier, @p0). An empty or
            ' null result means the save wrote no row.
            Dim strID = CStr(BelroLorFixture.Scalar("SELECT CONVERT(nvarchar(36), OrganizationID) FROM tbl_VCRMOrganization WHERE Name1 = @p0", strName))
            Assert.False(String.IsNullOrEmpty(strID))
            Assert.Contains(strName, r.Body)
            ' The primary contact named on the form was created and linked to the organisation.
            Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_VCRMContact c JOIN tbl_VCRMContactOrganization co ON co.ContactID = c.ContactID " &
                "WHERE c.FirstName = N'Ann' AND c.LastName = N'Example' AND co.OrganizationID = CONVERT(uniqueidentifier, @p0)", strID)))

            ' afilter=O lists organisations by their first letter; the name here starts with
            ' "Org".
            Dim list = PagesUser.Ok(u.Session.Get("OrganizationList.aspx?afilter=O"))
            Assert.Contains(strName, list.Body)
        Finally
            RemoveCrmUser(u)
        End Try
    End Sub
    <Fact>
    Public Sub Organisation_WithMarkupInItsName_ListedAsText()
        Dim u = CrmUser()
        ' The name carries &, < and >. Rendered unencoded, it would put a <Bytes> tag into the
        ' page. The assertions look for the HtmlEncode form and for the absence of the raw
        ' "<Bytes>".
        Dim strName = "Bits & <Bytes> " & u.Username
        Try
            Dim page = PagesUser.Ok(u.Session.Get("ManageOrganization.aspx"))
            PagesUser.Ok(u.Session.Follow(u.Session.PostBack(page, New Dictionary(Of String, String) From {
                {"txtOrganization", strName}, {"hdnContactName", "Ann Example"}})))
            Dim strID = CStr(BelroLorFixture.Scalar("SELECT CONVERT(nvarchar(36), OrganizationID) FROM tbl_VCRMOrganization WHERE Name1 = @p0", strName))

            ' The organisation list and its contacts' list show the name as text.
            Dim strShown = Net.WebUtility.HtmlEncode(strName)
            ' afilter=B matches the leading "Bits" of the name.
            Dim list = PagesUser.Ok(u.Session.Get("OrganizationList.aspx?afilter=B"))
            Assert.Contains(strShown, list.Body)
            Assert.DoesNotContain("<Bytes>", list.Body)
            ' The organisation's contact list also shows the organisation's name. It must be
            ' encoded there as well.
            list = PagesUser.Ok(u.Session.Get("ContactList.aspx?OrganizationID=" & strID))
            Assert.Contains(strShown, list.Body)
            Assert.DoesNotContain("<Bytes>", list.Body)
        Finally
            RemoveCrmUser(u)
        End Try
    End Sub
    <Fact>
    Public Sub Contact_CreatedOnItsPage_SavedWithOrganisationAndListed()
        Dim u = CrmUser()
        Dim strLast = "Contact" & u.Username
        Try
            ' An organisation first (its page), then a contact of it.
            Dim org = PagesUser.Ok(u.Session.Get("ManageOrganization.aspx"))
            ' Only the name is posted. The organisation's ID is read back by that name, so the
            ' contact below can be tied to it.
            PagesUser.Ok(u.Session.Follow(Submit(u.Session, org, New Dictionary(Of String, String) From {{"txtOrganization", "Org " & u.Username}})))
            Dim strOrgID = CStr(BelroLorFixture.Scalar("SELECT CONVERT(nvarchar(36), OrganizationID) FROM tbl_VCRMOrganization WHERE Name1 = @p0", "Org " & u.Username))

            ' Opening the contact page with OrganizationID makes the saved contact a member of
            ' that organisation; the link-table count below checks this.
            Dim page = PagesUser.Ok(u.Session.Get("ManageContact.aspx?OrganizationID=" & strOrgID))
            ' Its menu bar saves (Save runs the page's CmdSave) with versaMenu's script loaded.
            Assert.Matches("id=""GM1_Item1""[^>]*onclick=""CmdSave\(1\);""", page.Body)
            Assert.Contains("scripts/versamenu.js", page.Body)
            Dim r = PagesUser.Ok(u.Session.Follow(Submit(u.Session, page, New Dictionary(Of String, String) From {
                {"txtFirstName", "Bea"}, {"txtLastName", strLast}, {"txtJobTitle", "Buyer"}, {"txtBEmail1", strLast & "@example.org"}, {"txtBPhone1", "0113 111"}})))
            Dim strID = CStr(BelroLorFixture.Scalar("SELECT CONVERT(nvarchar(36), ContactID) FROM tbl_VCRMContact WHERE LastName = @p0", strLast))
            Assert.False(String.IsNullOrEmpty(strID))
            Assert.Contains(strLast, r.Body)
            Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_VCRMContactOrganization WHERE ContactID = CONVERT(uniqueidentifier, @p0) AND OrganizationID = CONVERT(uniqueidentifier, @p1)", strID, strOrgID)))
            ' The e-mail typed in txtBEmail1 is stored as EmailAddress1 of the address row whose
            ' ParentID is the contact and whose ParentTypeID is 2.
            Assert.Equal(strLast & "@example.org", CStr(BelroLorFixture.Scalar("SELECT EmailAddress1 FROM tbl_VCRMAddresses WHERE ParentID = CONVERT(uniqueidentifier, @p0) AND ParentTypeID = 2", strID)))

            Dim list = PagesUser.Ok(u.Session.Get("ContactList.aspx?OrganizationID=" & strOrgID))
            Assert.Contains(strLast, list.Body)

            ' Found by the contacts list's search box (any word, all fields); a double-click opens the contact.
            Dim found = PagesUser.Ok(u.Session.Send("ContactList.aspx", New Dictionary(Of String, String) From {
                {"hdnKeywords", strLast}, {"hdnUsing", "1"}, {"hdnSearchWithin", "0"}}))
            Assert.Contains(strLast, found.Body)
            ' HtmlDecode undoes entity-encoded quotes such as &#39;. Lowering both sides makes the
            ' GUID match whatever its letter case, since SQL Server's text form of a
            ' uniqueidentifier is upper case.
            Assert.Contains(("CmdEditContact('" & strID & "');").ToLower, Net.WebUtility.HtmlDecode(found.Body).ToLower)
        Finally
            RemoveCrmUser(u)
        End Try
    End Sub
    <Fact>
    Public Sub RequesterLookup_FindsContactByName_AndHandsItsIdsToTheCallForm()
        Dim u = CrmUser()
        Dim strLast = "Req" & u.Username
        Try
            ' This contact is made without an OrganizationID, so it belongs to no organisation.
            Dim page = PagesUser.Ok(u.Session.Get("ManageContact.aspx"))
            PagesUser.Ok(u.Session.Follow(Submit(u.Session, page, New Dictionary(Of String, String) From {
                {"txtFirstName", "Cy"}, {"txtLastName", strLast}, {"txtBEmail1", strLast & "@example.org"}})))
            Dim strID = CStr(BelroLorFixture.Scalar("SELECT CONVERT(nvarchar(36), ContactID) FROM tbl_VCRMContact WHERE LastName = @p0", strLast))

            ' The lookup pop-up of the call form (mode 1 = requester): its search areas come from its settings file.
            Dim lookup = PagesUser.Ok(u.Session.Get("CRM_Search.aspx?mode=1&rec=0"))
            Assert.Contains("Last name", lookup.Body)
            ' The hidden txtMode field carries the mode from the address into the pop-up, so its
            ' later posts keep mode 1.
            Assert.Matches("id=""txtMode""[^>]*value=""1""", lookup.Body)

            ' Its search form posts to the results panel: last name (area 3), any word.
            Dim results = PagesUser.Ok(u.Session.Send("CRM_Search_Panel1.aspx", New Dictionary(Of String, String) From {
                {"txtFRM2Mode", "1"}, {"txtFRM2Rec", "0"}, {"txtFRM2KeyWords", strLast}, {"txtFRM2SearchAreas", "2,3"}, {"txtFRM2SearchUsing", "1"}}))
            ' The results list shows last name then first name. The details panel below shows them
            ' in the other order.
            Assert.Contains(strLast & " Cy", results.Body)
            ' Matching on the cmdSelect call ties the results row to this contact's ID. Decoding
            ' and lowering are used for the same reason as in the contacts-list search.
            Assert.Contains(("cmdSelect(this, '', '" & strID & "'").ToLower, Net.WebUtility.HtmlDecode(results.Body).ToLower)
            Assert.Contains(strLast.ToLower & "@example.org", Net.WebUtility.HtmlDecode(results.Body).ToLower)

            ' Posted with no search area, the panel still answers with its list.
            PagesUser.Ok(u.Session.Send("CRM_Search_Panel1.aspx", New Dictionary(Of String, String) From {
                {"txtFRM2Mode", "1"}, {"txtFRM2Rec", "0"}, {"txtFRM2KeyWords", strLast}, {"txtFRM2SearchAreas", ""}, {"txtFRM2SearchUsing", "1"}}))

            ' Chosen, it shows in the details panel with the requester commands of mode 1 (no e-mail recipients).
            Dim details = PagesUser.Ok(u.Session.Get("CRM_Search_Panel2.aspx?mode=1&rec=0&companyid=&contactid=" & strID & "&companynum=1"))
            Assert.Contains("Cy " & strLast, details.Body)
            Assert.Contains(strLast & "@example.org", details.Body)
            Assert.Contains("id=""btnAddPrimary""", details.Body)
            Assert.Contains("id=""btnAddToBoth""", details.Body)
            ' Mode 1 offers the primary and both-fields buttons. The test requires that the Cc
            ' button is not rendered at all.
            Assert.DoesNotContain("id=""btnAddCc""", details.Body)

            ' The first-letter list (no post) finds it too.
            Dim alpha = PagesUser.Ok(u.Session.Get("CRM_Search_Panel1.aspx?alpha=" & strLast.Substring(0, 3) & "&mode=1&rec=0"))
            Assert.Contains(strLast & " Cy", alpha.Body)
        Finally
            RemoveCrmUser(u)
        End Try
    End Sub
    <Fact>
    Public Sub NewOrganisation_RefusedWithoutACrmSecurityProfile()
        ' This is a plain administrator with no CRM security profile row, so the CRM denies the
        ' page.
        Using u As New PagesUser
            Dim r = u.Session.Get("ManageOrganization.aspx")
            ' The reply is a redirect, not a page, so Ok is not used on it.
            Assert.Equal(302, r.Status)
            ' TrimStart removes a leading slash, so "/crm_denied.aspx..." and "crm_denied.aspx..."
            ' both match.
            Assert.Equal("crm_denied.aspx?errorid=1002", r.Location.TrimStart("/"c))
            Dim denied = PagesUser.Ok(u.Session.Follow(r))
            Assert.Contains("Your velveRex security profile does not allow to view this section!", denied.Body)
        End Using
    End Sub

    <Fact>
    Public Sub OrganisationList_ArchivesCheckedRows()
        Dim u = CrmUser()
        Dim strName = "Arch " & u.Username
        Try
            Dim org = PagesUser.Ok(u.Session.Get("ManageOrganization.aspx"))
            PagesUser.Ok(u.Session.Follow(Submit(u.Session, org, New Dictionary(Of String, String) From {{"txtOrganization", strName}})))

            ' The list filtered by the first letters of the new organisation's name (afilter); "show archived" shows the archive boxes and button.
            Dim list = PagesUser.Ok(u.Session.Get("OrganizationList.aspx?afilter=" & Uri.EscapeDataString(strName)))
            Assert.Contains(strName, list.Body)
            ' The reply to this post is the list itself, with no redirect, so Follow is not
            ' needed.
            list = PagesUser.Ok(Submit(u.Session, list, New Dictionary(Of String, String) From {{"chkShowArchive", "on"}}))
            ' (?s) lets . cross line breaks, and the lazy .*? stops at the first </tr>, so each
            ' match is one table row. First throws when no row holds the name, which fails the
            ' test.
            Dim strRow = Text.RegularExpressions.Regex.Matches(list.Body, "(?s)<tr.*?</tr>").Cast(Of Text.RegularExpressions.Match)().First(Function(m) m.Value.Contains(strName)).Value
            ' The grid generates the checkbox's field name. Taking it from this row's markup makes
            ' the post check only this organisation.
            Dim strBox = Text.RegularExpressions.Regex.Match(strRow, "name=""(gvOrganizations[^""]*chkDelete)""").Groups(1).Value
            Assert.NotEqual("", strBox)
            ' With the box checked and hdnDelete 1, the organisation is marked ToBeDeleted rather
            ' than removed. Because archived rows are shown, it stays in the reply.
            Dim r = PagesUser.Ok(Submit(u.Session, list, New Dictionary(Of String, String) From {{strBox, "on"}, {"hdnDelete", "1"}}))
            Assert.True(CBool(BelroLorFixture.Scalar("SELECT ToBeDeleted FROM tbl_VCRMOrganization WHERE Name1 = @p0", strName)))
            Assert.Contains(strName, r.Body)
            ' Archived rows leave the list once "show archived" is off.
            Assert.DoesNotContain(">" & strName & "<", PagesUser.Ok(Submit(u.Session, r, New Dictionary(Of String, String) From {{"chkShowArchive", Nothing}})).Body)
        Finally
            RemoveCrmUser(u)
        End Try
    End Sub
    <Fact>
    Public Sub ContactList_OfAnOrganisation_RemovesCheckedContactFromIt()
        Dim u = CrmUser()
        Dim strLast = "Rem" & u.Username
        Try
            ' Saved and closed: the organisation is not left locked (a locked one keeps its contacts).
            Dim org = PagesUser.Ok(u.Session.Get("ManageOrganization.aspx"))
            ' hdnClose 1 saves and closes the page.
            PagesUser.Ok(u.Session.Follow(Submit(u.Session, org, New Dictionary(Of String, String) From {{"txtOrganization", "Org " & u.Username}, {"hdnClose", "1"}})))
            Dim strOrgID = CStr(BelroLorFixture.Scalar("SELECT CONVERT(nvarchar(36), OrganizationID) FROM tbl_VCRMOrganization WHERE Name1 = @p0", "Org " & u.Username))
            Dim page = PagesUser.Ok(u.Session.Get("ManageContact.aspx?OrganizationID=" & strOrgID))
            PagesUser.Ok(u.Session.Follow(Submit(u.Session, page, New Dictionary(Of String, String) From {{"txtFirstName", "Di"}, {"txtLastName", strLast}})))
            Dim strID = CStr(BelroLorFixture.Scalar("SELECT CONVERT(nvarchar(36), ContactID) FROM tbl_VCRMContact WHERE LastName = @p0", strLast))
            ' The same link count is run before and after the removal, with the contact and
            ' organisation IDs as @p0 and @p1.
            Dim strCount = "SELECT COUNT(*) FROM tbl_VCRMContactOrganization WHERE ContactID = CONVERT(uniqueidentifier, @p0) AND OrganizationID = CONVERT(uniqueidentifier, @p1)"
            Assert.Equal(1, CInt(BelroLorFixture.Scalar(strCount, strID, strOrgID)))

            Dim list = PagesUser.Ok(u.Session.Get("ContactList.aspx?OrganizationID=" & strOrgID))
            ' The Remove button appears on a contact list opened for an organisation.
            Assert.Contains("value=""Remove""", list.Body)
            Dim strRow = Text.RegularExpressions.Regex.Matches(list.Body, "(?s)<tr.*?</tr>").Cast(Of Text.RegularExpressions.Match)().First(Function(m) m.Value.Contains(strLast)).Value
            Dim strBox = Text.RegularExpressions.Regex.Match(strRow, "name=""(gvContacts[^""]*chkDelete)""").Groups(1).Value
            Assert.NotEqual("", strBox)
            ' Checking the box and posting hdnDelete 1 on this list drops the contact–organisation
            ' link. The count below reads link rows only, and the reply no longer lists the
            ' contact.
            Dim r = PagesUser.Ok(Submit(u.Session, list, New Dictionary(Of String, String) From {{strBox, "on"}, {"hdnDelete", "1"}}))
            Assert.Equal(0, CInt(BelroLorFixture.Scalar(strCount, strID, strOrgID)))
            Assert.DoesNotContain(strLast, r.Body)
        Finally
            RemoveCrmUser(u)
        End Try
    End Sub
End Class
