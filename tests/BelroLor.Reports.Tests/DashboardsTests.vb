' 009's generic and CRM reporting dashboards over HTTP, signed in as the administrator from the data script: a
' stored report run by its id, a definition posted from the page, and one its query check refuses.
Imports System.Text.RegularExpressions

<Collection("belrolor")>
Public Class DashboardsTests
    Private ReadOnly _fx As BelroLorFixture

    Public Sub New(fx As BelroLorFixture)
        _fx = fx
        Assert.True(fx.StartError Is Nothing, fx.StartError)
        BelroLorFixture.Scalar("DELETE FROM tbl_UserLockout WHERE UserID = (SELECT UserID FROM tbl_Users WHERE Username = @p0)", "admin")
    End Sub

    <Fact>
    Public Sub GenericAndCrmDashboards_CountFromTheRecords()
        Dim s = SignedIn()
        Dim strTag = "DSH" & Guid.NewGuid.ToString("N").Substring(0, 6)
        Dim strReport = "<Report><Title>Open calls " & strTag & "</Title>" &
            "<Query>SELECT 'Open " & strTag & "' AS Kind, COUNT(*) AS NumCalls FROM tbl_Calls WHERE CallStatusID IN (1, 2, 4, 5, 7)</Query></Report>"
        Dim intReportID = CInt(BelroLorFixture.Scalar("INSERT INTO tbl_Reports (ReportName, Description, Report, ReportTypeID, Security, Status, CreatedBy, LastUpdated) " &
            "VALUES (@p0, @p0, @p1, 1, 2, 1, 0, GETDATE()); SELECT CAST(SCOPE_IDENTITY() AS int)", "Open calls " & strTag, strReport))
        Dim intOpen = CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_Calls WHERE CallStatusID IN (1, 2, 4, 5, 7)"))

        ' The generic dashboard runs the stored report: its count of the open calls.
        Dim g = s.Get("reporting_dashboard_generic.aspx?reportid=" & intReportID.ToString)
        Assert.True(g.Status = 200, g.Body)
        Assert.Matches("Open " & strTag & "\s*</td>\s*<td[^>]*>\s*" & intOpen.ToString & "\s*</td>", g.Body)

        ' The CRM dashboard offers its parameters, and runs a definition posted from it over the CRM contacts.
        Dim c = s.Get("crm_reporting_dashboard.aspx")
        Assert.True(c.Status = 200, c.Body)
        Assert.Matches("<select name=""lstParam1""[^>]*>\s*<option[^>]*value=""0"">All</option>", c.Body)
        Dim intContacts = CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_VCRMContact"))
        Dim fields As New Dictionary(Of String, String) From {{"txtPrint", "0"}, {"txtFreeText", ""}, {"startDate", "2020-01-01"}, {"endDate", "2030-01-01"}, {"rbExport", "rbExport1"},
            {"txtReport", "<Report><Title>Contacts</Title><Query>SELECT 'Contacts " & strTag & "' AS Kind, COUNT(*) AS Num FROM tbl_VCRMContact</Query></Report>"}}
        Dim r = s.PostBack(c, fields)
        Assert.True(r.Status = 200, r.Body)
        Assert.Matches("Contacts " & strTag & "\s*</td>\s*<td[^>]*>\s*" & intContacts.ToString & "\s*</td>", r.Body)

        ' A definition that would change data is refused.
        fields("txtReport") = "<Report><Title>Bad</Title><Query>DELETE FROM tbl_Calls</Query></Report>"
        Assert.Contains("Invalid Report", s.PostBack(s.Get("reporting_dashboard_generic.aspx"), fields).Body)
        Assert.Equal(intOpen, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_Calls WHERE CallStatusID IN (1, 2, 4, 5, 7)")))

        ' Free text with an apostrophe runs inside the query's quoted literal, an empty start date is left out,
        ' and a chart without a width or height is drawn at its default size.
        fields("txtFreeText") = "O'Neil " & strTag
        fields("startDate") = ""
        fields("txtReport") = "<Report><Title>Free</Title><Query>SELECT 'Name [FREETEXT1]' AS Kind, 1 AS Num</Query>" &
            "<ChartData type=""COLUMN"" xcol=""1"" ycol=""2"">TRUE</ChartData></Report>"
        Dim f = s.PostBack(s.Get("reporting_dashboard_generic.aspx"), fields)
        Assert.True(f.Status = 200, f.Body)
        Assert.Matches("Name O'Neil " & strTag & "\s*</td>", f.Body)
        Assert.Contains("class=""imgReportChart""", f.Body)

        ' The report service's contacts list (by library item) names the contacts.
        Dim gContact = Guid.NewGuid
        BelroLorFixture.Scalar("INSERT INTO tbl_VCRMContact (ContactID, FirstName, LastName) VALUES (@p0, @p1, N'Lookup')", gContact, "Ann " & strTag)
        Try
            Dim l = s.Send("Report1.asmx/GetLookupList", New Dictionary(Of String, String) From {{"LookupMode", "3"}, {"RecordTypeID", "102"}})
            Assert.True(l.Status = 200, l.Body)
            Assert.Matches("(?i)<text>Ann " & strTag & " Lookup</text>\s*<value>" & gContact.ToString & "</value>", l.Body)
        Finally
            BelroLorFixture.Scalar("DELETE FROM tbl_VCRMContact WHERE ContactID = @p0", gContact)
        End Try
    End Sub

    ' A parameters query value with an apostrophe stays inside the query's quoted text on the generic and CRM dashboards.
    <Fact>
    Public Sub GenericAndCrmDashboards_ParameterWithApostrophe_Run()
        Dim s = SignedIn()
        Dim strTag = "QPG" & Guid.NewGuid.ToString("N").Substring(0, 6)
        Dim fields As New Dictionary(Of String, String) From {{"txtPrint", "0"}, {"txtFreeText", ""}, {"startDate", "2020-01-01"}, {"endDate", "2030-01-01"}, {"rbExport", "rbExport1"},
            {"txtReport", "<Report><ParametersQuery>SELECT 'O''Neil " & strTag & "' AS Who</ParametersQuery><Title>Param</Title>" &
                "<Query>SELECT 'Name [QPARAM1]' AS Kind, 1 AS Num</Query></Report>"}}
        Dim g = s.PostBack(s.Get("reporting_dashboard_generic.aspx"), fields)
        Assert.True(g.Status = 200, g.Body)
        Assert.Matches("Name O'Neil " & strTag & "\s*</td>", g.Body)
        Dim c = s.PostBack(s.Get("crm_reporting_dashboard.aspx"), fields)
        Assert.True(c.Status = 200, c.Body)
        Assert.Matches("Name O'Neil " & strTag & "\s*</td>", c.Body)
    End Sub

    ' A report user who is not an administrator cannot edit the CRM dashboard's definition: a posted one is not run.
    <Fact>
    Public Sub CrmDashboard_PostedDefinition_NotRunForANonAdministrator()
        Dim strTag = "NAD" & Guid.NewGuid.ToString("N").Substring(0, 6)
        Using u As New PagesUser(2)
            BelroLorFixture.Scalar("UPDATE tbl_Users SET CanRunReports = 1 WHERE UserID = @p0", u.UserID)
            Dim c = u.Session.Get("crm_reporting_dashboard.aspx")
            Assert.True(c.Status = 200, c.Body)
            Dim fields As New Dictionary(Of String, String) From {{"txtPrint", "0"}, {"txtFreeText", ""}, {"startDate", "2020-01-01"}, {"endDate", "2030-01-01"}, {"rbExport", "rbExport1"},
                {"txtReport", "<Report><Title>Contacts</Title><Query>SELECT 'Contacts " & strTag & "' AS Kind, 1 AS Num</Query></Report>"}}
            Dim r = u.Session.PostBack(c, fields)
            Assert.True(r.Status = 200, r.Body)
            Assert.DoesNotMatch("Contacts " & strTag & "\s*</td>", r.Body)
        End Using
    End Sub

    ' The report service gives an admin report only to a user who may run admin reports, as the report list lists it.
    <Fact>
    Public Sub ReportService_AdminReport_OnlyForAdminReportUsers()
        Dim strName = "Admin only " & Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim intReportID = CInt(BelroLorFixture.Scalar("INSERT INTO tbl_Reports (ReportName, Description, Report, ReportTypeID, Security, Status, CreatedBy, LastUpdated) " &
            "VALUES (@p0, @p0, N'<Report />', 1, 1, 1, 0, GETDATE()); SELECT CAST(SCOPE_IDENTITY() AS int)", strName))
        Dim fields As New Dictionary(Of String, String) From {{"intReportID", intReportID.ToString}}
        Try
            Using u As New PagesUser(2)
                BelroLorFixture.Scalar("UPDATE tbl_Users SET CanRunReports = 1 WHERE UserID = @p0", u.UserID)
                Dim r = u.Session.Send("Report1.asmx/GetReportByID", fields)
                Assert.True(r.Status = 200, r.Body)
                Assert.DoesNotContain(strName, r.Body)
            End Using
            Assert.Contains("<ReportName>" & strName & "</ReportName>", SignedIn().Send("Report1.asmx/GetReportByID", fields).Body)
        Finally
            BelroLorFixture.Scalar("DELETE FROM tbl_Reports WHERE ReportID = @p0", intReportID)
        End Try
    End Sub

    ' The CRM dashboard substitutes the function and venue lists (its 10th and 11th parameters), shows every query of
    ' an aggregate, and says a report is invalid when its parameters query would change data or a query fails.
    <Fact>
    Public Sub CrmDashboard_AllParametersAndAggregates_BadQueriesInvalid()
        Dim s = SignedIn()
        Dim strTag = "CRD" & Guid.NewGuid.ToString("N").Substring(0, 6)
        Dim c = s.Get("crm_reporting_dashboard.aspx")
        Assert.True(c.Status = 200, c.Body)
        Dim fields As New Dictionary(Of String, String) From {{"txtPrint", "0"}, {"txtFreeText", ""}, {"startDate", "2020-01-01"}, {"endDate", "2030-01-01"}, {"rbExport", "rbExport1"},
            {"lstParam10", Guid.Empty.ToString}, {"lstParam11", Guid.Empty.ToString},
            {"txtReport", "<Report><Title>Lists</Title><Query>SELECT 'Lists " & strTag & " [PARAM10]/[PARAM11]' AS Kind, COUNT(*) AS Num FROM tbl_VCRMContact</Query></Report>"}}
        Assert.Contains("Lists " & strTag & " " & Guid.Empty.ToString & "/" & Guid.Empty.ToString, s.PostBack(c, fields).Body)

        fields("txtReport") = "<Report><Title>Both</Title><AggregateQuery><Query>SELECT 'First " & strTag & "' AS Kind, COUNT(*) AS Num FROM tbl_VCRMContact</Query>" &
            "<Query>SELECT 'Second " & strTag & "' AS Kind, COUNT(*) AS Num FROM tbl_VCRMContact</Query></AggregateQuery></Report>"
        Dim r = s.PostBack(c, fields)
        Assert.Contains("First " & strTag, r.Body)
        Assert.Contains("Second " & strTag, r.Body)

        fields("txtReport") = "<Report><Title>Missing</Title><Query>SELECT Kind FROM tbl_NoSuchTable" & strTag & "</Query></Report>"
        Assert.Contains("Invalid Report", s.PostBack(c, fields).Body)

        Dim gContact = Guid.NewGuid
        BelroLorFixture.Scalar("INSERT INTO tbl_VCRMContact (ContactID, FirstName, LastName) VALUES (@p0, @p1, N'Kept')", gContact, strTag)
        Try
            fields("txtReport") = "<Report><ParametersQuery>DELETE FROM tbl_VCRMContact WHERE ContactID = '" & gContact.ToString & "'</ParametersQuery>" &
                "<Title>Bad</Title><Query>SELECT 'x' AS Kind, COUNT(*) AS Num FROM tbl_VCRMContact</Query></Report>"
            Assert.Contains("Invalid Report", s.PostBack(c, fields).Body)
            Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_VCRMContact WHERE ContactID = @p0", gContact)))
        Finally
            BelroLorFixture.Scalar("DELETE FROM tbl_VCRMContact WHERE ContactID = @p0", gContact)
        End Try
    End Sub
End Class
