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
            CrmUser.Ok(u.Post(page, New Dictionary(Of String, String) From {
                {"hdnSave", "1"}, {"txtSubject", "Rang back"}, {"txtMessage", "Wants a quote."}}))
            Assert.Equal("Wants a quote.", CStr(BelroLorFixture.Scalar("SELECT Body FROM tbl_VCRMNotes WHERE ParentTypeID = 2 AND ParentID = @p0 AND Subject = N'Rang back'", u.ContactID)))

            page = CrmUser.Ok(u.Session.Get("crm_Address_Manage.aspx?" & strQuery))
            Dim strType = Text.RegularExpressions.Regex.Match(page.Body, "<option value=""([1-9][0-9]*)""").Groups(1).Value
            CrmUser.Ok(u.Post(page, New Dictionary(Of String, String) From {
                {"hdnSave", "1"}, {"selAddressType", strType}, {"selCountries", "0"}, {"selStates", "0"},
                {"txtAddressName", "Head office"}, {"txtStreet1", "1 Mill Lane"}, {"txtCity", "Leeds"}, {"txtEmail1", "cora@example.org"}}))
            Assert.Equal("Leeds", CStr(BelroLorFixture.Scalar("SELECT City FROM tbl_VCRMAddresses WHERE ParentTypeID = 2 AND ParentID = @p0 AND Address1 = N'1 Mill Lane'", u.ContactID)))
            BelroLorFixture.Scalar("DELETE FROM tbl_VCRMNotes WHERE ParentID = @p0", u.ContactID)
            BelroLorFixture.Scalar("DELETE FROM tbl_VCRMAddresses WHERE ParentID = @p0", u.ContactID)
        End Using
    End Sub

    <Fact>
    Public Sub J60_Correspondence_EmailToAContact_LeftForBriteLio()
        Using u As New CrmUser
            ' The contact works for an organisation; its first address holds the e-mail address.
            Dim guidOrg = Guid.NewGuid, guidAddress = Guid.NewGuid
            Dim strEmail = u.Username & "@example.org"
            BelroLorFixture.Scalar("INSERT INTO tbl_VCRMOrganization (OrganizationID, Name1, PrimaryContactID, IsDisabled, ToBeDeleted) VALUES (@p0, @p1, @p2, 0, 0)", guidOrg, "Org " & u.Username, u.ContactID)
            BelroLorFixture.Scalar("INSERT INTO tbl_VCRMAddresses (AddressID, ParentID, ParentTypeID, AddressNumber, AddressTypeID, EmailAddress1) VALUES (@p0, @p1, 2, 1, 1, @p2)", guidAddress, u.ContactID, strEmail)
            BelroLorFixture.Scalar("INSERT INTO tbl_VCRMContactOrganization (ContactID, OrganizationID, AddressID, IsPrimaryOrganization, OrganizationNumber) VALUES (@p0, @p1, @p2, 1, 1)", u.ContactID, guidOrg, guidAddress)
            Try
                Dim page = CrmUser.Ok(u.Session.Get("ManageCorrespondence.aspx?ContactID=" & u.ContactID.ToString))
                Assert.Contains(strEmail, page.Body)
                CrmUser.Ok(u.Post(page, New Dictionary(Of String, String) From {
                    {"hdnSave", "1"}, {"selType", "4"}, {"selCategory", "0"}, {"lstHours", "00"}, {"lstMins", "05"}, {"lstSec", "00"},
                    {"txtSubject", "Your order, [FIRSTNAME]"}, {"txtHTMLDocument", "<p>Dear [FIRSTNAME], it has shipped.</p>"}}))
                Using c As New SqlConnection(BelroLorFixture.ConnectionString)
                    c.Open()
                    Using cmd As New SqlCommand("SELECT SendMail, ActionID, MailTo, Subject, Message, Duration FROM tbl_VCRMCorrespondence WHERE ContactID = @p0", c)
                        cmd.Parameters.AddWithValue("@p0", u.ContactID)
                        Using r = cmd.ExecuteReader()
                            Assert.True(r.Read(), "no correspondence saved")
                            ' 008 briteLio mails rows with SendMail = 1 and ActionID 1.
                            Assert.True(CBool(r("SendMail")))
                            Assert.Equal(1, CInt(r("ActionID")))
                            Assert.Equal(strEmail, CStr(r("MailTo")))
                            Assert.Equal("Your order, Cora", CStr(r("Subject")))
                            Assert.Equal("<p>Dear Cora, it has shipped.</p>", CStr(r("Message")))
                            Assert.Equal(5, CInt(r("Duration")))
                        End Using
                    End Using
                End Using
            Finally
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMCorrespondence WHERE ContactID = @p0", u.ContactID)
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMContactOrganization WHERE ContactID = @p0", u.ContactID)
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMAddresses WHERE AddressID = @p0", guidAddress)
                BelroLorFixture.Scalar("DELETE FROM tbl_VCRMOrganization WHERE OrganizationID = @p0", guidOrg)
            End Try
        End Using
    End Sub
End Class
