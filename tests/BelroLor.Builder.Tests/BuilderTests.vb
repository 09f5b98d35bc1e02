' 009's report design pages over HTTP, signed in as the administrator from the data script. The pages are opened
' directly, as the report list opens them in their own windows.
Imports System.Text.RegularExpressions

<Collection("belrolor")>
Public Class BuilderTests
    Private ReadOnly _fx As BelroLorFixture
    Private ReadOnly _intAdminID As Integer

    Public Sub New(fx As BelroLorFixture)
        _fx = fx
        Assert.True(fx.StartError Is Nothing, fx.StartError)
        _intAdminID = CInt(BelroLorFixture.Scalar("SELECT UserID FROM tbl_Users WHERE Username = @p0", "admin"))
        BelroLorFixture.Scalar("DELETE FROM tbl_UserLockout WHERE UserID = @p0", _intAdminID)
    End Sub

    <Fact>
    Public Sub DesignReport_SavedAndReopened_KeepsDefinition()
        Dim s = SignedIn()
        Dim strName = "Open calls " & Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim strXml = "<Report><SQL>SELECT CallID FROM tbl_Calls</SQL></Report>"

        ' A new report, as the administrator saves it on manage_report.aspx; the window closes after the save.
        Dim r = s.Get("manage_report.aspx")
        Assert.True(r.Status = 200, r.Body)
        Assert.Equal("0", Field(r, "txtReportID"))
        Dim saved = Submit(s, r, New Dictionary(Of String, String) From {
            {"txtReportName", strName}, {"lstType", "1"}, {"lstSecurity", "2"}, {"cboxStatus", "on"},
            {"txtDescription", "Calls still open"}, {"txtReport", strXml}})
        Assert.True(saved.Status = 200, saved.Body)
        Assert.Contains("window.close", saved.Body)
        Dim intReportID = CInt(BelroLorFixture.Scalar("SELECT ReportID FROM tbl_Reports WHERE ReportName = @p0 AND ReportTypeID = 1 AND Security = 2 AND Status = 1", strName))

        ' Reopened, the form holds what was saved; a negative id opens it read-only with OK switched off.
        r = s.Get("manage_report.aspx?reportid=" & intReportID.ToString)
        Assert.Equal(intReportID.ToString, Field(r, "txtReportID"))
        Assert.Equal(strName, Field(r, "txtReportName"))
        Assert.Contains(Net.WebUtility.HtmlEncode(strXml), r.Body)
        Assert.Matches("<option selected=""selected"" value=""2"">User</option>", r.Body)
        r = s.Get("manage_report.aspx?reportid=-" & intReportID.ToString)
        Assert.Contains("Manage Report (READONLY)", r.Body)
        Assert.Matches("<input[^>]*name=""btnOK""[^>]*disabled", r.Body)

        ' The properties of a stored versaReport name it and its author.
        Dim intVersaID = CInt(BelroLorFixture.Scalar("INSERT INTO tbl_versaReports (ReportName, CreatedBy, DateEntered, LastUpdatedBy, LastUpdated) VALUES (@p0, @p1, GETDATE(), @p1, GETDATE()); SELECT CAST(SCOPE_IDENTITY() AS int)", strName, _intAdminID))
        Dim p = s.Get("ReportProperties.aspx?ReportID=" & intVersaID.ToString)
        Assert.True(p.Status = 200, p.Body)
        Assert.Contains(">" & strName & "<", p.Body)
        Dim strAdmin = CStr(BelroLorFixture.Scalar("SELECT FirstName + ' ' + LastName FROM tbl_Users WHERE UserID = @p0", _intAdminID))
        Assert.Contains(">" & strAdmin & "<", p.Body)
    End Sub

    <Fact>
    Public Sub Campaign_SavedAndRun_ListsTargets()
        Dim s = SignedIn()
        Dim strName = "Spring mailing " & Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim fields As New Dictionary(Of String, String) From {
            {"hdnBaseTable", "tbl_Users"}, {"hdnReportFields", "Username,tbl_Users.Username,Login,0;UserID,tbl_Users.UserID,Number,1"},
            {"hdnAppliedFilters", "0,tbl_Users.UserID,1," & _intAdminID.ToString}, {"hdnDateField", "0"}}

        ' Saved under a name, the campaign is listed with its target list definition.
        Dim r = s.Get("manage_campaign.aspx")
        Assert.True(r.Status = 200, r.Body)
        Dim save As New Dictionary(Of String, String)(fields)
        save("hdnSave") = "1"
        save("hdnCampaignName") = strName
        Dim saved = Submit(s, r, save)
        Assert.True(saved.Status = 200, saved.Body)
        Dim intCampaignID = CInt(BelroLorFixture.Scalar("SELECT CampaignID FROM tbl_ixvadorCampaigns WHERE CampaignName = @p0 AND CreatedBy = @p1", strName, _intAdminID))
        Assert.Equal(intCampaignID.ToString, Field(saved, "hdnCampaignID"))
        Assert.Contains("<Fields>" & fields("hdnReportFields") & "</Fields>", CStr(BelroLorFixture.Scalar("SELECT CampaignData FROM tbl_ixvadorCampaigns WHERE CampaignID = @p0", intCampaignID)))
        Assert.Contains(">" & strName & "<", saved.Body)
        Assert.Contains("CmdRowSelected(" & intCampaignID.ToString & ");", saved.Body)

        ' Run, the list holds the users the filter keeps: the administrator alone.
        Dim run As New Dictionary(Of String, String)(fields)
        run("hdnSave") = "0"
        Dim ran = Submit(s, saved, run)
        Assert.True(ran.Status = 200, ran.Body)
        Assert.Matches("<td>admin</td>\s*<td>" & _intAdminID.ToString & "</td>", ran.Body)
        Assert.Equal("2", Field(ran, "hdnTabID"))
    End Sub

    <Fact>
    Public Sub Campaign_TextFilterAndAliasWithMarkup_SavedAsXmlAndRun()
        Dim s = SignedIn()
        Dim strName = "Autumn mailing " & Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim fields As New Dictionary(Of String, String) From {
            {"hdnBaseTable", "tbl_Users"}, {"hdnReportFields", "Username,tbl_Users.Username,Bits & <Bytes>,0"},
            {"hdnAppliedFilters", "0,tbl_Users.Username,1,admin"}, {"hdnDateField", "0"}}

        ' Saved, the target list definition is well-formed XML that holds the fields and filters as posted.
        Dim save As New Dictionary(Of String, String)(fields)
        save("hdnSave") = "1"
        save("hdnCampaignName") = strName
        Dim saved = Submit(s, s.Get("manage_campaign.aspx"), save)
        Assert.True(saved.Status = 200, saved.Body)
        Dim xData = Xml.Linq.XDocument.Parse(CStr(BelroLorFixture.Scalar("SELECT CampaignData FROM tbl_ixvadorCampaigns WHERE CampaignName = @p0", strName))).Root
        Assert.Equal(fields("hdnReportFields"), xData.Element("Fields").Value)
        Assert.Equal(fields("hdnAppliedFilters"), xData.Element("Filters").Value)

        ' Run, a text filter value keeps the user of that login name.
        Dim run As New Dictionary(Of String, String)(fields)
        run("hdnSave") = "0"
        Dim ran = Submit(s, saved, run)
        Assert.True(ran.Status = 200, ran.Body)
        Assert.Matches("<td>admin</td>", ran.Body)
    End Sub

    ' Run, a target list names its columns with the aliases as posted, brackets and all.
    <Fact>
    Public Sub Campaign_AliasWithBrackets_Run()
        Dim s = SignedIn()
        Dim ran = Submit(s, s.Get("manage_campaign.aspx"), New Dictionary(Of String, String) From {
            {"hdnBaseTable", "tbl_Users"}, {"hdnReportFields", "Username,tbl_Users.Username,Login [name],0"},
            {"hdnAppliedFilters", "0,tbl_Users.Username,1,admin"}, {"hdnDateField", "0"}, {"hdnSave", "0"}})
        Assert.True(ran.Status = 200, ran.Body)
        Assert.Matches("Login \[name\]</a></th>\s*</tr>\s*<tr[^>]*>\s*<td>admin</td>", ran.Body)
    End Sub

    <Fact>
    Public Sub ReportBuilder_TypeChosenFromItsTemplate_RunsItsFields()
        Dim s = SignedIn()
        ' The builder's type and category lists come from versaReportBuilderService's templates; template 2 is the
        ' users, with its base table, date field and fields, which the chosen type hands to the page's hidden fields.
        Dim t = s.Get("versaReportBuilderService.asmx/GetReportTemplate?TemplateId=2")
        Assert.True(t.Status = 200, t.Body)
        Dim xTemplate = Xml.Linq.XDocument.Parse(t.Body).Root
        Assert.Equal("Users", xTemplate.Attribute("name").Value)
        Dim strBaseTable = xTemplate.Attribute("basetable").Value
        Dim strFields = String.Join(";", xTemplate.Elements("Field").Take(2).Select(Function(x) String.Join("|", {strBaseTable, x.Attribute("name").Value, x.Attribute("alias").Value, "null", "", "0"})))

        Dim strPage = "modules/ixvadorReportBuilder/ixvadorReportBuilder.aspx"
        Dim r = s.Get(strPage)
        Assert.True(r.Status = 200, r.Body)
        Assert.Contains("versaReportBuilderService.asmx/GetReportTemplate", r.Body)
        Dim ran = Submit(s, r, New Dictionary(Of String, String) From {
            {"hdnReportTemplateID", "2"}, {"hdnBaseTable", strBaseTable}, {"hdnReportFields", strFields},
            {"hdnDateField", xTemplate.Attribute("datefield").Value}, {"hdnSave", "0"}})
        Assert.True(ran.Status = 200, ran.Body)
        Assert.Matches("<td>admin</td>\s*<td>" & _intAdminID.ToString & "</td>", ran.Body)
    End Sub

    <Fact>
    Public Sub ReportBuilder_SavedRunExportedDeleted()
        Dim s = SignedIn()
        Dim strName = "Users by login " & Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim strPage = "modules/ixvadorReportBuilder/ixvadorReportBuilder.aspx"
        Dim fields As New Dictionary(Of String, String) From {
            {"hdnBaseTable", "tbl_Users"}, {"hdnReportFields", "tbl_Users|tbl_Users.Username|Login|null||0;tbl_Users|tbl_Users.UserID|Number|null||0"},
            {"hdnAppliedFilters", "0,tbl_Users.Username,1,admin"}, {"hdnDateField", "0"}, {"hdnReportChart", "PIE"}, {"startDate", "2025-02-03"}}

        ' Saved under a name, the report is listed with its definition.
        Dim r = s.Get(strPage)
        Assert.True(r.Status = 200, r.Body)
        Dim save As New Dictionary(Of String, String)(fields)
        save("hdnSave") = "1"
        save("hdnReportName") = strName
        Dim saved = Submit(s, r, save)
        Assert.True(saved.Status = 200, saved.Body)
        Dim intReportID = CInt(BelroLorFixture.Scalar("SELECT ReportID FROM tbl_ixvadorReports WHERE ReportName = @p0 AND CreatedBy = @p1", strName, _intAdminID))
        Assert.Equal(intReportID.ToString, Field(saved, "hdnReportID"))
        Assert.Contains("<Fields>" & fields("hdnReportFields") & "</Fields>", CStr(BelroLorFixture.Scalar("SELECT ReportData FROM tbl_ixvadorReports WHERE ReportID = @p0", intReportID)))
        Assert.Contains("CmdDeleteReport(" & intReportID.ToString & ", '" & strName & "');", Net.WebUtility.HtmlDecode(saved.Body))

        ' Reopened by its ID (a double-click in the list), the page holds its fields, filters, chart and dates; Run, the
        ' results hold the row the filter (a text value, sent as a parameter) keeps.
        Dim reopened = s.Get(strPage & "?reportid=" & intReportID.ToString)
        For Each strField In {"hdnBaseTable", "hdnReportFields", "hdnAppliedFilters", "hdnReportChart"}
            Assert.Equal(fields(strField), Field(reopened, strField))
        Next
        Assert.Contains("<option selected=""selected"" value=""2025"">2025</option>", reopened.Body)
        Dim run As New Dictionary(Of String, String) From {{"hdnSave", "0"}}
        Dim ran = Submit(s, reopened, run)
        Assert.True(ran.Status = 200, ran.Body)
        Assert.Matches("<td>admin</td>\s*<td>" & _intAdminID.ToString & "</td>", ran.Body)
        Assert.Equal("2", Field(ran, "hdnTabID"))

        ' Exported, the same rows come as an Excel download.
        run("hdnExport") = "1"
        Dim xls = Submit(s, ran, run)
        Assert.True(xls.Status = 200, xls.Body)
        Assert.Contains("admin", xls.Body)
        Assert.DoesNotContain("hdnReportFields", xls.Body)

        ' Deleted from the list, it is gone.
        Dim del = Submit(s, ran, New Dictionary(Of String, String) From {{"hdnDelete", intReportID.ToString}, {"hdnExport", ""}})
        Assert.True(del.Status = 200, del.Body)
        Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_ixvadorReports WHERE ReportID = @p0", intReportID)))
        Assert.DoesNotContain("CmdRowSelected(" & intReportID.ToString & ");", del.Body)
    End Sub

    ' A user who is no administrator cannot delete a report of another user's by posting its number.
    <Fact>
    Public Sub ReportBuilder_OtherUsersReport_NotDeletedByNonAdministrator()
        Dim strUser = "rb" & Guid.NewGuid.ToString("N").Substring(0, 10)
        Dim intReportID = CInt(BelroLorFixture.Scalar("INSERT INTO tbl_ixvadorReports (ReportName, Description, ReportData, CreatedBy, LastUpdatedBy, DateEntered, LastUpdated) " &
            "VALUES (@p0, N'', N'<ReportData></ReportData>', @p1, @p1, GETDATE(), GETDATE()); SELECT CAST(SCOPE_IDENTITY() AS int)", "Admin's report " & strUser, _intAdminID))
        BelroLorFixture.Scalar("INSERT INTO tbl_Users (Username, Password, UserCode, FirstName, LastName, Email, UserType, LogonStatus, Archived, LoggedIn, " &
            "CanBeAssignedJobs, CanManageAssets, CanManageLibrary, CanRunReports, CanRunAdminReports, MustChangePassword, PasswordNeverExpires, " &
            "CannotChangePassword, DefaultQueueID, UserTimezone, UserRegion, PasswordLastUpdated) " &
            "VALUES (@p0, @p1, N'', N'Report', N'Reader', @p2, 2, 1, 0, 0, 1, 0, 0, 1, 0, 0, 1, 0, 1, N'UTC', N'en-US', GETDATE())", strUser, "pw-" & strUser, strUser & "@localhost")
        Try
            Dim s As New BelroLorSession
            Assert.Equal(302, s.SignIn(strUser, "pw-" & strUser).Status)
            Dim strPage = "modules/ixvadorReportBuilder/ixvadorReportBuilder.aspx"
            Dim del = Submit(s, Ok(s.Get(strPage)), New Dictionary(Of String, String) From {{"hdnDelete", intReportID.ToString}})
            Assert.True(del.Status = 200, del.Body)
            Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_ixvadorReports WHERE ReportID = @p0", intReportID)))
        Finally
            BelroLorFixture.Scalar("DELETE FROM tbl_ixvadorReports WHERE ReportID = @p0", intReportID)
            BelroLorFixture.Scalar("DELETE FROM tbl_UserLockout WHERE UserID = (SELECT UserID FROM tbl_Users WHERE Username = @p0)", strUser)
            BelroLorFixture.Scalar("DELETE FROM tbl_Users WHERE Username = @p0", strUser)
        End Try
    End Sub

    ' A filter value with "&" and angle brackets is kept as text in the saved definition: the report reopens with it.
    <Fact>
    Public Sub ReportBuilder_FilterWithAngleBrackets_ReopensAsSaved()
        Dim s = SignedIn()
        Dim strName = "Bits report " & Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim strPage = "modules/ixvadorReportBuilder/ixvadorReportBuilder.aspx"
        Dim strFilters = "0,tbl_Users.Username,1,Bits & <Bytes>"
        Dim saved = Submit(s, s.Get(strPage), New Dictionary(Of String, String) From {
            {"hdnBaseTable", "tbl_Users"}, {"hdnReportFields", "tbl_Users|tbl_Users.Username|Login|null||0"}, {"hdnAppliedFilters", strFilters},
            {"hdnDateField", "0"}, {"hdnReportChart", "PIE"}, {"startDate", "2025-02-03"}, {"hdnSave", "1"}, {"hdnReportName", strName}})
        Assert.True(saved.Status = 200, saved.Body)
        Dim intReportID = CInt(BelroLorFixture.Scalar("SELECT ReportID FROM tbl_ixvadorReports WHERE ReportName = @p0", strName))
        Try
            Dim reopened = s.Get(strPage & "?reportid=" & intReportID.ToString)
            Assert.True(reopened.Status = 200, reopened.Body)
            ' (Field stops at the ">" the value holds)
            Assert.Equal(strFilters, Net.WebUtility.HtmlDecode(Regex.Match(reopened.Body, "<input[^<]*name=""hdnAppliedFilters""[^<]*?value=""([^""]*)""").Groups(1).Value))
        Finally
            BelroLorFixture.Scalar("DELETE FROM tbl_ixvadorReports WHERE ReportID = @p0", intReportID)
        End Try
    End Sub

    ' Run, a report holds the fields its report types offer, under their aliases as posted; a field no type offers is left out.
    <Fact>
    Public Sub ReportBuilder_FieldNoTypeOffers_LeftOut()
        Dim s = SignedIn()
        Dim ran = Submit(s, s.Get("modules/ixvadorReportBuilder/ixvadorReportBuilder.aspx"), New Dictionary(Of String, String) From {
            {"hdnBaseTable", "tbl_Users"}, {"hdnReportFields", "tbl_Users|tbl_Users.Username|Login [name]|null||0;tbl_Users|tbl_Users.UserType|Kind of user|null||0"},
            {"hdnAppliedFilters", "0,tbl_Users.Username,1,admin"}, {"hdnDateField", "0"}, {"hdnSave", "0"}})
        Assert.True(ran.Status = 200, ran.Body)
        Assert.Matches("Login \[name\]</a></th>\s*</tr>\s*<tr[^>]*>\s*<td>admin</td>", ran.Body)
        Assert.DoesNotContain(">Kind of user</a></th>", ran.Body)
    End Sub

    <Fact>
    Public Sub CrmReport_SavedAndReopened_KeepsDefinition()
        Dim s = SignedIn()
        Dim strName = "Contacts by town " & Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim strXml = "<Report><SQL>SELECT ContactID FROM tbl_VCRMContact</SQL></Report>"

        ' A new CRM report, saved by the administrator; the page then closes its window.
        Dim r = s.Get("crm_manage_report.aspx")
        Assert.True(r.Status = 200, r.Body)
        Dim saved = Submit(s, r, New Dictionary(Of String, String) From {
            {"txtReportName", strName}, {"lstType", "1"}, {"cboxStatus", "on"}, {"txtDescription", "CRM contacts"}, {"txtReport", strXml}})
        Assert.Equal(302, saved.Status)
        Assert.EndsWith("close.htm", saved.Location)
        Dim intReportID = CInt(BelroLorFixture.Scalar("SELECT ReportID FROM tbl_Reports WHERE ReportName = @p0 AND Security = 1 AND Status = 1", strName))

        ' Reopened, the form holds the report and its security level.
        r = s.Get("crm_manage_report.aspx?reportid=" & intReportID.ToString)
        Assert.Equal(intReportID.ToString, Field(r, "txtReportID"))
        Assert.Contains(Net.WebUtility.HtmlEncode(strXml), r.Body)
        Assert.Matches("<option selected=""selected"" value=""1"">Administrator</option>", r.Body)
    End Sub

End Class
