' J56-J59 through the CRM's look-up pages and services (group H of the pages without markup), as CrmTests'
' signed-in user of the CRM's Administrator security profile with a contact of its own (CRM module 2).
Imports System.Text.RegularExpressions

<Collection("belrolor")>
Public Class CrmLookupTests
    Public Sub New(fx As BelroLorFixture)
        Assert.True(fx.StartError Is Nothing, fx.StartError)
    End Sub

    <Fact>
    Public Sub J56_RequesterLookup_SearchPickAndSLA()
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
End Class
