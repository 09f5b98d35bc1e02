' Operate the back-end services: sysinfo.aspx shows each service's last heartbeat (tbl_ServiceState) and
' a Restart link that sets the service's restart flag; the licence facts read as unlicensed. getlogfile.aspx shows
' a service's log from the temp folder.
<Collection("belrolor")>
Public Class ServicesTests
    ''' <summary>
    ''' Every test in the collection shares the fixture, so a failed start is reported here with its
    ''' own message and not as a later connection error.
    ''' </summary>
    Public Sub New(fx As BelroLorFixture)
        Assert.True(fx.StartError Is Nothing, fx.StartError)
    End Sub

    <Fact>
    Public Sub SysInfo_ShowsHeartbeats_RestartSetsFlag()
        ' The restart flag and scheduler heartbeat of row 1 are read first so that the Finally
        ' block can put them back, because tbl_ServiceState is shared by the whole collection.
        Dim oldRestart = BelroLorFixture.Scalar("SELECT obnoTiaRestart FROM tbl_ServiceState WHERE RecID = 1")
        Dim oldScheduler = BelroLorFixture.Scalar("SELECT BelroLorScheduler FROM tbl_ServiceState WHERE RecID = 1")
        ' The flag is cleared and the heartbeat is set to a known 13:42 time. The pattern below
        ' accepts both the 12-hour and the 24-hour rendering of that time.
        BelroLorFixture.Scalar("UPDATE tbl_ServiceState SET obnoTiaRestart = 0, BelroLorScheduler = @p0 WHERE RecID = 1", New Date(2026, 3, 7, 13, 42, 0))
        Try
            Using u As New PagesUser
                Dim page = PagesUser.Ok(u.Session.Get("sysinfo.aspx"))
                Assert.Matches("id=""lblBelroLorScheduler"">[^<]*(1:42:00 PM|13:42)", page.Body)
                Assert.Contains("javascript:cmdRestartService(2);", page.Body)
                Assert.Matches("id=""lblLicenseKey""></span>", page.Body)

                ' The postback carries hdnRestart = 2, the same id as in the link, and afterwards
                ' obnoTiaRestart in row 1 must read true.
                Dim r = PagesUser.Ok(u.Session.PostBack(page, New Dictionary(Of String, String) From {{"hdnRestart", "2"}}))
                Assert.True(CBool(BelroLorFixture.Scalar("SELECT obnoTiaRestart FROM tbl_ServiceState WHERE RecID = 1")))
                Assert.Matches("id=""lblObnoTiaRestart"">Pending Restart...", r.Body)
                ' Once the flag is set, the row reads Pending Restart and the page offers a
                ' restart link for service 1.
                Assert.Contains("javascript:cmdRestartService(1);", r.Body)
            End Using
        Finally
            ' When the first read gave Nothing, False is written back in its place. The heartbeat
            ' is restored as it was read.
            BelroLorFixture.Scalar("UPDATE tbl_ServiceState SET obnoTiaRestart = @p0, BelroLorScheduler = @p1 WHERE RecID = 1", If(oldRestart, CObj(False)), oldScheduler)
        End Try
    End Sub

    <Fact>
    Public Sub SysInfo_NotForNonAdministrators()
        ' PagesUser(2) signs in user 2, for whom the page must answer with a 302 redirect to
        ' denied.aspx.
        Using u As New PagesUser(2)
            Dim r = u.Session.Get("sysinfo.aspx")
            Assert.Equal(302, r.Status)
            Assert.Contains("denied.aspx", r.Location)
        End Using
    End Sub

    <Fact>
    Public Sub ServiceLog_ReadFromTempFolder()
        ' The log path comes from the TempFolder application setting, the folder that
        ' getlogfile.aspx is expected to read.
        Dim strLog = Path.Combine(CStr(BelroLorFixture.Scalar("SELECT Value1 FROM tbl_ApplicationSettings WHERE Name = N'TempFolder'")), "versaAssetsAgentLog.txt")
        ' Any existing log text is kept so the test can append one line and restore the file
        ' afterwards. Nothing marks that no file existed, and in that case the Finally block
        ' deletes it.
        Dim strOld As String = If(File.Exists(strLog), File.ReadAllText(strLog), Nothing)
        Dim strLine = "Agent check-in " & Guid.NewGuid.ToString("N")
        File.WriteAllText(strLog, If(strOld, "") & strLine & vbCrLf)
        Try
            Using u As New PagesUser
                ' serviceid 8 must show this log, because the unique line appended above has to
                ' appear in the body.
                Dim r = PagesUser.Ok(u.Session.Get("getlogfile.aspx?serviceid=8"))
                Assert.Contains(strLine, r.Body)
                ' Once the page has answered, no _Copy file may be left beside the log.
                Assert.False(File.Exists(Path.Combine(Path.GetDirectoryName(strLog), "versaAssetsAgentLog_Copy.txt")))
            End Using
        Finally
            If strOld Is Nothing Then File.Delete(strLog) Else File.WriteAllText(strLog, strOld)
        End Try
    End Sub

    <Fact>
    Public Sub SplashAboutAndSystemReport_Shown()
        Using u As New PagesUser
            Dim r = PagesUser.Ok(u.Session.Get("system_report.aspx"))
            Assert.Contains("Database Usage Report", r.Body)
            Dim a = PagesUser.Ok(u.Session.Get("about.aspx"))
            ' The build label must equal tbl_CurrentVersion exactly. Regex.Escape stops dots in
            ' the version from matching any character, and the trailing < rejects a longer label.
            Assert.Matches("id=""lblBuild"">" & Text.RegularExpressions.Regex.Escape(CStr(BelroLorFixture.Scalar("SELECT CurrentVersion FROM tbl_CurrentVersion"))) & "<", a.Body)
            Dim sp = PagesUser.Ok(u.Session.Get("splash.aspx"))
            Assert.Matches("id=""lblBuild"">" & Text.RegularExpressions.Regex.Escape(CStr(BelroLorFixture.Scalar("SELECT CurrentVersion FROM tbl_CurrentVersion"))) & "<", sp.Body)
            Assert.Contains("<title>BelroLor</title>", sp.Body)
        End Using
    End Sub
End Class
