' 009's report builder service (versaReportBuilderService.asmx) and the page that shows a stored builder report
' (modules/versaReportBuilder, opened by the home page's report widgets), signed in as the administrator.
<Collection("belrolor")>
Public Class ReportBuilderServiceTests
    Private ReadOnly _fx As BelroLorFixture

    Public Sub New(fx As BelroLorFixture)
        _fx = fx
        Assert.True(fx.StartError Is Nothing, fx.StartError)
        BelroLorFixture.Scalar("DELETE FROM tbl_UserLockout WHERE UserID = (SELECT UserID FROM tbl_Users WHERE Username = @p0)", "admin")
    End Sub

    <Fact>
    Public Sub StoredReport_ReadAndItsQueryRun_ThroughTheService()
        Dim s = SignedIn()
        Dim strName = "Sign-ins " & Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim strQuery = "SELECT Username, UserID + 0 AS Num FROM tbl_Users WHERE Username = 'admin'"
        Dim intReportID = CInt(BelroLorFixture.Scalar("INSERT INTO tbl_versaReports (ReportName, ReportData, CreatedBy, DateEntered, LastUpdated) VALUES (@p0, @p1, 1, GETDATE(), GETDATE()); SELECT CAST(SCOPE_IDENTITY() AS int)",
            strName, "<Query>" & Net.WebUtility.HtmlEncode(strQuery) & "</Query>"))
        Dim intAdminID = CInt(BelroLorFixture.Scalar("SELECT UserID FROM tbl_Users WHERE Username = 'admin'"))

        ' The report: its name and its data.
        Dim d = s.Get("versaReportBuilderService.asmx/GetReportData?ReportID=" & intReportID.ToString)
        Assert.True(d.Status = 200, d.Body)
        Assert.Contains("<ReportName>" & strName & "</ReportName>", d.Body)
        Assert.Contains("<Query>" & Net.WebUtility.HtmlEncode(strQuery).Replace("&#39;", "'") & "</Query>", d.Body)
        ' The lookup runs the query the page hands it (+ sent as |PLUS|): its rows as a data set.
        Dim l = s.Get("versaReportBuilderService.asmx/GetLookup?LookupQuery=" & Uri.EscapeDataString(strQuery.Replace("+", "|PLUS|")))
        Assert.True(l.Status = 200, l.Body)
        Assert.Matches("<Username>admin</Username>\s*<Num>" & intAdminID.ToString & "</Num>", l.Body)
        ' Not run for a user who may run no reports, nor when it changes data.
        Using u As New PagesUser
            Assert.DoesNotContain("<Username>", u.Session.Get("versaReportBuilderService.asmx/GetLookup?LookupQuery=" & Uri.EscapeDataString(strQuery)).Body)
            s.Get("versaReportBuilderService.asmx/GetLookup?LookupQuery=" & Uri.EscapeDataString("UPDATE tbl_Users SET LastName = N'Changed' WHERE UserID = " & u.UserID.ToString))
            Assert.Equal("Tester", CStr(BelroLorFixture.Scalar("SELECT LastName FROM tbl_Users WHERE UserID = @p0", u.UserID)))
        End Using
        ' A report that is not there gives an empty builder document.
        Assert.Contains("<versaReportBuilder />", s.Get("versaReportBuilderService.asmx/GetReportData?ReportID=-1").Body)

        ' The page the widgets open reads both.
        Dim p = s.Get("modules/versaReportBuilder/versaReportBuilder.aspx?print=1&reportid=" & intReportID.ToString)
        Assert.True(p.Status = 200, p.Body)
        Assert.Contains("versaReportBuilderService.asmx/", p.Body)
    End Sub
End Class
