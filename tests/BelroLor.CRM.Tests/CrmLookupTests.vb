' The CRM's look-up pages and services, as CrmTests'
' signed-in user of the CRM's Administrator security profile with a contact of its own (CRM module 2).
Imports System.Text.RegularExpressions

<Collection("belrolor")>
Public Class CrmLookupTests
    Public Sub New(fx As BelroLorFixture)
        Assert.True(fx.StartError Is Nothing, fx.StartError)
    End Sub

    <Fact>
    Public Sub RequesterLookup_SearchPickAndSLA()
        Using u As New CrmUser
            ' The look-up opened with the requester's e-mail address searches the settings' e-mail field for it.
            Dim page = CrmUser.Ok(u.Session.Get("ixvadorContax_Search.aspx?mode=1&reqemail=" & Uri.EscapeDataString(u.Email)))
            Assert.Contains("document.getElementById(""txtArea7"").value = f.hdnEmailLookup.value", page.Body)
            ' Search by last name in the results panel: the contact's row hands its organisation, contact and e-mail on.
            Dim results = CrmUser.Ok(u.Session.Send("versaContax_Search_Panel1.aspx", New Dictionary(Of String, String) From {
                {"txtFRM2Mode", "1"}, {"txtFRM2Rec", "0"}, {"txtFRM2KeyWords", u.Username}, {"txtFRM2SearchAreas", "3"},
                {"txtFRM2SearchMode", "1"}, {"txtFRM2SearchUsing", "1"}}))
            Assert.Contains("cmdSelect(this, '" & u.OrganizationID.ToString & "', '" & u.ContactID.ToString & "', '1','" & u.Email & "')", Net.WebUtility.HtmlDecode(results.Body))
            ' Another name finds no one.
            results = CrmUser.Ok(u.Session.Send("versaContax_Search_Panel1.aspx", New Dictionary(Of String, String) From {
                {"txtFRM2KeyWords", "nobody" & u.Username}, {"txtFRM2SearchAreas", "2,3"}, {"txtFRM2SearchMode", "1"}, {"txtFRM2SearchUsing", "1"}}))
            Assert.DoesNotContain(u.ContactID.ToString, results.Body)
            ' All words: the last name with a word it lacks finds no one.
            results = CrmUser.Ok(u.Session.Send("versaContax_Search_Panel1.aspx", New Dictionary(Of String, String) From {
                {"txtFRM2KeyWords", u.Username & " nobody"}, {"txtFRM2SearchAreas", "3"}, {"txtFRM2SearchMode", "1"}, {"txtFRM2SearchUsing", "1"}}))
            Assert.DoesNotContain(u.ContactID.ToString, results.Body)
            ' Posted with no search area, the panel still answers, in either search mode.
            For Each strMode In {"1", "2"}
                CrmUser.Ok(u.Session.Send("versaContax_Search_Panel1.aspx", New Dictionary(Of String, String) From {
                    {"txtFRM2KeyWords", u.Username}, {"txtFRM2SearchAreas", ""}, {"txtFRM2SearchMode", strMode}, {"txtFRM2SearchUsing", "1"}}))
            Next
            ' The chosen contact, with the call form's requester commands.
            Dim details = CrmUser.Ok(u.Session.Get("versaContax_Search_Panel2.aspx?mode=1&rec=0&companyid=" & u.OrganizationID.ToString &
                "&contactid=" & u.ContactID.ToString & "&companynum=1"))
            Assert.Contains(u.Email, details.Body)
            Assert.Contains("Org " & u.Username, details.Body)
            Assert.Contains("id=""btnAddPrimary""", details.Body)
            ' With no contact the panel closes.
            Dim r = u.Session.Get("versaContax_Search_Panel2.aspx?mode=1&rec=0")
            Assert.Equal(302, r.Status)
            Assert.EndsWith("close.htm", r.Location)
            ' The type-ahead finds the contact by last name.
            Assert.Contains(u.ContactID.ToString, CrmUser.Ok(u.Session.Get("type_ahead_contacts.asmx/GetContacts?intMode=3&strFilter=" & u.Username)).Body)

            ' An unmanaged contact (tbl_Contacts) from the directory (CID) gets its SLA from the SLA mapping of its company,
            ' which the SLA look-up hands the call form; on its form the SLA list offers the mapped SLAs.
            Dim intRec = -900000 - New Random().Next(99999)
            Dim strCompany = "Co " & u.Username
            BelroLorFixture.Scalar("INSERT INTO tbl_SLAMapping (Company, SLA) VALUES (@p0, N'Gold')", strCompany)
            BelroLorFixture.Scalar("INSERT INTO tbl_Contacts (RecNum, CID, FirstName, Surname, Company, Status) VALUES (@p0, @p1, N'Una', @p2, @p3, 1)", intRec, -intRec, u.Username, strCompany)
            Try
                Dim sla = CrmUser.Ok(u.Session.Get("slalookup.asmx/GetSLA?intCallID=0&intContactID=" & (-intRec).ToString & "&intMode=1&intUpdate=0"))
                Assert.Matches("<SLA>(<!\[CDATA\[)?Gold(\]\]>)?</SLA>", sla.Body)
                ' A contact of a company with no mapping has no SLA.
                BelroLorFixture.Scalar("UPDATE tbl_Contacts SET Company = N'elsewhere' WHERE RecNum = @p0", intRec)
                sla = CrmUser.Ok(u.Session.Get("slalookup.asmx/GetSLA?intCallID=0&intContactID=" & (-intRec).ToString & "&intMode=1&intUpdate=0"))
                Assert.DoesNotContain("Gold", sla.Body)
                page = CrmUser.Ok(u.Session.Get("CRM_Contact.aspx?recnum=" & intRec.ToString))
                Assert.Contains("value=""Una""", page.Body)
                r = u.Post(page, New Dictionary(Of String, String) From {{"txtEmail", "una@example.org"}, {"lstTCustom1", "Gold"}})
                Assert.Equal(302, r.Status)
                Assert.Equal("Gold una@example.org", CStr(BelroLorFixture.Scalar("SELECT tCustom1 + N' ' + BEmail FROM tbl_Contacts WHERE RecNum = @p0", intRec)))
            Finally
                BelroLorFixture.Scalar("DELETE FROM tbl_Contacts WHERE RecNum = @p0", intRec)
                BelroLorFixture.Scalar("DELETE FROM tbl_SLAMapping WHERE Company = @p0", strCompany)
            End Try
        End Using
    End Sub
    ' A 1x1 PNG, as an uploaded photo or logo is stored.
    Private Shared ReadOnly Png As Byte() = Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAAAEAAAABCAYAAAAfFcSJAAAADUlEQVR42mP8z8BQDwAEhQGAhKmMIQAAAABJRU5ErkJggg==")
    ' A 1x1 GIF.
    Private Shared ReadOnly Gif As Byte() = Convert.FromBase64String("R0lGODlhAQABAIAAAP///wAAACH5BAEAAAAALAAAAAABAAEAAAICRAEAOw==")

    ' A page's reply as bytes (an image), in the user's session.
    Private Shared Function Bytes(u As CrmUser, strPage As String) As Byte()
        Dim req = CType(Net.WebRequest.Create(BelroLorSession.Url(strPage)), Net.HttpWebRequest)
        req.CookieContainer = u.Session.Cookies
        Using resp = req.GetResponse(), ms As New MemoryStream
            resp.GetResponseStream().CopyTo(ms)
            Return ms.ToArray()
        End Using
    End Function

    <Fact>
    Public Sub Organisation_PickedSummarisedWithItsLogo()
        Using u As New CrmUser
            BelroLorFixture.Scalar("INSERT INTO tbl_VCRMRecordSecurity (ParentTypeID, ParentID, SecProfileID) VALUES (1, @p0, 1)", u.OrganizationID)
            Try
                ' The picker lists the organisations the user may see, each with its id for the opener's hidden field.
                Dim page = CrmUser.Ok(u.Session.Get("OrganizationSelection.aspx?updateField=txtOrganizationName&hiddenField=hdnOrganizationID"))
                Assert.Contains("<option value=""" & u.OrganizationID.ToString & """>Org " & u.Username & "</option>", page.Body)
                ' Without the field to fill it refuses.
                Assert.Contains("crm_denied.aspx", u.Session.Get("OrganizationSelection.aspx").Location)
                ' The summary: the organisation, its primary contact and, ticked, its contacts.
                page = CrmUser.Ok(u.Session.Get("OrganizationSummary.aspx?orgcon=1&OrganizationID=" & u.OrganizationID.ToString))
                Assert.Contains("Org " & u.Username, page.Body)
                Assert.Contains("Cora", page.Body)
                Assert.Contains("GetOrganizationLogo.aspx?OrganizationID=" & u.OrganizationID.ToString, page.Body)
                ' The logo as stored, the image alone.
                BelroLorFixture.Scalar("UPDATE tbl_VCRMOrganization SET LogoFilename = N'logo.png', LogoWidth = 1, LogoHeight = 1, LogoSize = @p1, LogoImage = @p2 WHERE OrganizationID = @p0", u.OrganizationID, Png.Length, Png)
                Dim logo = Bytes(u, "GetOrganizationLogo.aspx?OrganizationID=" & u.OrganizationID.ToString & "&iWidth=170")
                Assert.Equal(Png, logo)
                ' A GIF logo wider than iWidth is scaled down and sent as the PNG it becomes.
                BelroLorFixture.Scalar("UPDATE tbl_VCRMOrganization SET LogoFilename = N'logo.gif', LogoWidth = 200, LogoHeight = 100, LogoSize = @p1, LogoImage = @p2 WHERE OrganizationID = @p0", u.OrganizationID, Gif.Length, Gif)
                Dim req = CType(Net.WebRequest.Create(BelroLorSession.Url("GetOrganizationLogo.aspx?OrganizationID=" & u.OrganizationID.ToString & "&iWidth=170")), Net.HttpWebRequest)
                req.CookieContainer = u.Session.Cookies
                Using resp = req.GetResponse()
                    Assert.Equal("image/png", resp.ContentType)
                End Using
            Finally
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMRecordSecurity WHERE ParentID = @p0", u.OrganizationID)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Contact_PickedSummarisedWithItsPhoto_AndAddedToAnotherOrganisation()
        Using u As New CrmUser
            Dim gOther = Guid.NewGuid
            BelroLorFixture.Scalar("INSERT INTO tbl_VCRMOrganization (OrganizationID, Name1, IsDisabled, ToBeDeleted) VALUES (@p0, @p1, 0, 0)", gOther, "Other " & u.Username)
            Try
                ' The picker lists the contact with its organisation; without the record type it refuses.
                Dim page = CrmUser.Ok(u.Session.Get("ContactSelection.aspx?ParentTypeID=3&selMode=2&updateField=txtTo&hiddenField=hdnTo"))
                Assert.Contains(u.OrganizationID.ToString & ",Org " & u.Username & "," & u.ContactID.ToString & ",-1,Cora,," & u.Username & "," & u.Email, page.Body)
                Assert.Contains("crm_denied.aspx", u.Session.Get("ContactSelection.aspx").Location)
                ' The summary with the photo as stored.
                BelroLorFixture.Scalar("INSERT INTO tbl_VCRMContactPhoto (ContactID, ImageFileName1, ImageWidth1, ImageHeight1, ImageSize1, ImageBinary1) VALUES (@p0, N'me.png', 1, 1, @p1, @p2)", u.ContactID, Png.Length, Png)
                page = CrmUser.Ok(u.Session.Get("ContactSummary.aspx?ContactID=" & u.ContactID.ToString & "&OrganizationID=" & u.OrganizationID.ToString))
                Assert.Contains("Cora", page.Body)
                Assert.Contains(u.Email, page.Body)
                Assert.Contains("GetContactPhoto.aspx?ContactID=" & u.ContactID.ToString, page.Body)
                Assert.Equal(Png, Bytes(u, "GetContactPhoto.aspx?ContactID=" & u.ContactID.ToString & "&iWidth=170"))
                ' The contact joins a further organisation (its number 2) with its job title there.
                page = CrmUser.Ok(u.Session.Get("ManageContactOrganization.aspx?ContactID=" & u.ContactID.ToString))
                CrmUser.Ok(u.Post(page, New Dictionary(Of String, String) From {
                    {"hdnSave", "1"}, {"hdnOrganizationID", gOther.ToString}, {"hdnOrganization", "Other " & u.Username}, {"txtJobTitle", "Buyer"}, {"txtCity", "York"}}))
                Assert.Equal(2, CInt(BelroLorFixture.Scalar("SELECT OrganizationNumber FROM tbl_VCRMContactOrganization WHERE ContactID = @p0 AND OrganizationID = @p1 AND JobTitle = N'Buyer'", u.ContactID, gOther)))
                page = CrmUser.Ok(u.Session.Get("ManageContactOrganization.aspx?OrgNum=2&ContactID=" & u.ContactID.ToString))
                Assert.Equal("York", CrmUser.Field(page, "txtCity"))
            Finally
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMContactPhoto WHERE ContactID = @p0", u.ContactID)
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMOrganization WHERE OrganizationID = @p0", gOther)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub AddressCountryStatesAndCategorySets()
        Using u As New CrmUser
            Dim strName = u.Username
            BelroLorFixture.Scalar("INSERT INTO tbl_VCRMCountries (CountryCode, CountryName) VALUES (N'ZZ', @p0)", strName)
            Dim intCountry = CInt(BelroLorFixture.Scalar("SELECT CountryID FROM tbl_VCRMCountries WHERE CountryName = @p0", strName))
            BelroLorFixture.Scalar("INSERT INTO tbl_VCRMStateProvince (CountryID, StateCode, StateID, StateName) VALUES (@p0, N'NR', 990001, N'North Riding')", intCountry)
            BelroLorFixture.Scalar("INSERT INTO tbl_VCRMContactPrimaryCategory (PrimaryCategory) VALUES (@p0)", "P " & strName)
            BelroLorFixture.Scalar("INSERT INTO tbl_VCRMContactSecondaryCategory (SecondaryCategory) VALUES (@p0)", "S " & strName)
            Dim intP = CInt(BelroLorFixture.Scalar("SELECT PrimaryCategoryID FROM tbl_VCRMContactPrimaryCategory WHERE PrimaryCategory = @p0", "P " & strName))
            Dim intS = CInt(BelroLorFixture.Scalar("SELECT SecondaryCategoryID FROM tbl_VCRMContactSecondaryCategory WHERE SecondaryCategory = @p0", "S " & strName))
            Try
                ' The contact's addresses to choose from; without a contact it refuses.
                Dim page = CrmUser.Ok(u.Session.Get("addressSelection.aspx?updateField=txtAddress&hiddenField=hdnAddressID&ContactID=" & u.ContactID.ToString))
                Assert.Contains("value=""" & u.AddressID.ToString & """", page.Body)
                Assert.Contains("crm_denied.aspx", u.Session.Get("addressSelection.aspx?updateField=txtAddress").Location)
                ' A country's states.
                Assert.Contains("<StateName>North Riding</StateName>", CrmUser.Ok(u.Session.Get("CRM-Country-State.asmx/GetStatesByCountry?CountryID=" & intCountry.ToString)).Body)
                ' A category set made on its page pairs the secondary category with the primary one, as the
                ' category service then offers it; made again it stays one set; deleted, the service offers none.
                page = CrmUser.Ok(u.Session.Get("categorysets.aspx?ParentTypeID=2"))
                Dim fields As New Dictionary(Of String, String) From {{"ParentTypeID", "2"}, {"CategorySetID", "0"}, {"Category1", intP.ToString}, {"Category2", intS.ToString}, {"delmode", "0"}}
                Dim r = u.Session.Send("categorysets.aspx?ParentTypeID=2", fields)
                Assert.Equal(302, r.Status)
                u.Session.Send("categorysets.aspx?ParentTypeID=2", fields)
                Dim intSet = CInt(BelroLorFixture.Scalar("SELECT MIN(CategorySetID) FROM tbl_VCRMCategorySets WHERE ParentTypeID = 2 AND PrimaryCategoryID = @p0", intP))
                Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_VCRMCategorySets WHERE ParentTypeID = 2 AND PrimaryCategoryID = @p0", intP)))
                page = CrmUser.Ok(u.Session.Get("categorysets.aspx?ParentTypeID=2"))
                Assert.Contains("cmdRecordDblClick(this, &#39;2&#39;, &#39;" & intSet.ToString & "&#39;", page.Body)
                Dim strService = "category_service.asmx/GetSecondaryCategories?intParentTypeID=2&intPrimaryCategoryID=" & intP.ToString
                Assert.Contains("S " & strName, CrmUser.Ok(u.Session.Get(strService)).Body)
                u.Session.Send("categorysets.aspx?ParentTypeID=2", New Dictionary(Of String, String) From {{"ParentTypeID", "2"}, {"CategorySetID", intSet.ToString}, {"Category1", "0"}, {"Category2", "0"}, {"delmode", "1"}})
                Assert.DoesNotContain("S " & strName, CrmUser.Ok(u.Session.Get(strService)).Body)
                ' The CRM search offers the contacts' primary categories.
                Assert.Contains("P " & strName, CrmUser.Ok(u.Session.Get("CRMSearch.aspx?ParentTypeID=2")).Body)
            Finally
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMCategorySets WHERE PrimaryCategoryID = @p0 AND ParentTypeID = 2", intP)
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMContactPrimaryCategory WHERE PrimaryCategoryID = @p0", intP)
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMContactSecondaryCategory WHERE SecondaryCategoryID = @p0", intS)
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMStateProvince WHERE CountryID = @p0", intCountry)
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMCountries WHERE CountryID = @p0", intCountry)
            End Try
        End Using
    End Sub
End Class
