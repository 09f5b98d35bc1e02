' J59-J65 from their pages with the CRM module Full (CRMModule 2 of the data script), as a signed-in user of the
' CRM's Administrator security profile working on a contact of its own.
<Collection("belrolor")>
Public Class CrmTests
    Public Sub New(fx As BelroLorFixture)
        Assert.True(fx.StartError Is Nothing, fx.StartError)
    End Sub

    <Fact>
    Public Sub J59_NoteAndAddress_SavedOnTheirPages()
        Using u As New CrmUser
            Dim strQuery = "ParentTypeID=2&ParentID=" & u.ContactID.ToString
            Dim page = CrmUser.Ok(u.Session.Get("ManageNote.aspx?" & strQuery))
            CrmUser.Ok(u.Session.PostBack(page, New Dictionary(Of String, String) From {
                {"hdnSave", "1"}, {"txtSubject", "Rang back"}, {"txtMessage", "Wants a quote."}}))
            Assert.Equal("Wants a quote.", CStr(BelroLorFixture.Scalar("SELECT Body FROM tbl_VCRMNotes WHERE ParentTypeID = 2 AND ParentID = @p0 AND Subject = N'Rang back'", u.ContactID)))

            page = CrmUser.Ok(u.Session.Get("crm_Address_Manage.aspx?" & strQuery))
            Dim strType = Text.RegularExpressions.Regex.Match(page.Body, "<option value=""([1-9][0-9]*)""").Groups(1).Value
            CrmUser.Ok(u.Session.PostBack(page, New Dictionary(Of String, String) From {
                {"hdnSave", "1"}, {"selAddressType", strType}, {"selCountries", "0"}, {"selStates", "0"},
                {"txtAddressName", "Head office"}, {"txtStreet1", "1 Mill Lane"}, {"txtCity", "Leeds"}, {"txtEmail1", "cora@example.org"}}))
            Assert.Equal("Leeds", CStr(BelroLorFixture.Scalar("SELECT City FROM tbl_VCRMAddresses WHERE ParentTypeID = 2 AND ParentID = @p0 AND Address1 = N'1 Mill Lane'", u.ContactID)))
            BelroLorFixture.Scalar("DELETE FROM tbl_VCRMNotes WHERE ParentID = @p0", u.ContactID)
            BelroLorFixture.Scalar("DELETE FROM tbl_VCRMAddresses WHERE ParentID = @p0", u.ContactID)
        End Using
    End Sub
End Class
