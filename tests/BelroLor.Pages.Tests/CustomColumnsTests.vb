' Grid columns from customise_columns.aspx (an administrator's page, open while custom views are on): the choice
' is saved in tbl_Users.Customisation and the contacts list's columns (api/ContactsPaging/GetGridColumns) follow it.
Imports System.Text.RegularExpressions

<Collection("belrolor-customviews")>
Public Class CustomColumnsTests
    Public Sub New(fx As CustomViewsFixture)
        Assert.True(fx.StartError Is Nothing, fx.StartError)
    End Sub

    <Fact>
    Public Sub ContactColumns_ChosenOnThePage_SavedAndUsedByTheList()
        Using u As New PagesUser
            ' Without a choice of their own the page shows the file's layout (custom_contacts.xml).
            Dim page = PagesUser.Ok(u.Session.Get("customise_columns.aspx?recordtypeid=-102"))
            Assert.Contains("Customising Contacts Columns", page.Body)
            Assert.Matches("id=""divTarget\d+""[^>]*data-datafield=""Telephone1""", page.Body)

            ' Phone taken off the shown columns, e-mail moved before the organisation; sorted by e-mail, descending.
            Dim strColumns = "1||True||FullName||||False||Name||200;5||True||EmailAddress1||||False||E-mail||180;3||True||Name1||||True||Organisation||200;" &
                "4||False||Telephone1||||False||Phone||110;"
            Dim r = PagesUser.Ok(Submit(u.Session, page, New Dictionary(Of String, String) From {
                {"hdnSaveMode", "1"}, {"hdnCustomisedColumns", strColumns}, {"hdnDefaultSortID", "-5"}}))
            Dim strXml = CStr(BelroLorFixture.Scalar("SELECT Customisation FROM tbl_Users WHERE UserID = @p0", u.UserID))
            Dim xml = XDocument.Parse(strXml)
            Dim cols = xml.Descendants("MyContactColumns").Descendants("Column").ToList()
            Assert.Equal({"FullName", "EmailAddress1", "Name1", "Telephone1"}, cols.Select(Function(c) c.Attribute("datafield").Value).ToArray())
            Assert.Equal("False", cols(3).Attribute("visible").Value)
            Assert.Equal("-5", xml.Descendants("MyContactColumns").Descendants("Columns").First().Attribute("defaultsort").Value)
            ' The page now shows the saved layout: phone among the available (hidden) columns.
            Assert.Matches("id=""divSource\d+""[^>]*data-datafield=""Telephone1""", r.Body)

            ' The contacts list asks for its columns with the user's API token: the shown ones, in the chosen order.
            Dim strToken = "pages-" & u.Username
            BelroLorFixture.Scalar("UPDATE tbl_Users SET AuthenticationToken = @p0 WHERE UserID = @p1", New AlreRen.belroLor.Library.utils1().SimpleEncryptDecrypt(strToken, 18, 0), u.UserID)
            Dim api = PagesUser.Ok(u.Session.Get("api/ContactsPaging/GetGridColumns/" & strToken))
            Dim strCols = Regex.Replace(api.Body, "\s", "")
            ' "header,sortid" of each shown column (the organisation's header is a system label)
            Assert.Matches("^\[""Name,1"",""E-mail,5"",""[^""]+,3""\]$", strCols)
        End Using
    End Sub

    <Fact>
    Public Sub CustomiseColumns_RefusedToANonAdministrator()
        Using u As New PagesUser(2)
            Dim r = u.Session.Get("customise_columns.aspx?recordtypeid=-102")
            Assert.Equal(302, r.Status)
            Assert.Contains("denied.aspx", r.Location)
        End Using
    End Sub
End Class
