' 009's call and report schedules (module 3) over HTTP, signed in as the administrator from the data script. The
' schedule forms check the Scheduling licence (no key here): they reach LicenseRestriction.aspx, which shows the
' page compiled; the report schedules' frame and list are not behind it.
Imports System.Text.RegularExpressions

<Collection("belrolor")>
Public Class SchedulingTests
    Private ReadOnly _fx As BelroLorFixture

    Public Sub New(fx As BelroLorFixture)
        _fx = fx
        Assert.True(fx.StartError Is Nothing, fx.StartError)
        BelroLorFixture.Scalar("DELETE FROM tbl_UserLockout WHERE UserID = (SELECT UserID FROM tbl_Users WHERE Username = @p0)", "admin")
    End Sub

    <Fact>
    Public Sub CallSchedules_PagesReachTheSchedulingGate()
        Dim s = SignedIn()
        For Each strPage In {"schedulemain.aspx", "schedule_list.aspx?alpha=27", "schedule.aspx?scheduleid=0"}
            AssertGate(s, strPage, "Scheduling", 3)
        Next
    End Sub

    <Fact>
    Public Sub ReportSchedules_ListedByLetterAndDeleted()
        Dim s = SignedIn()
        Dim strTag = Guid.NewGuid.ToString("N").Substring(0, 6)
        ' Two schedules as reporting_schedule.aspx saves them (weekly and monthly, mailed as PDF and Excel).
        Dim intWeekly = CInt(BelroLorFixture.Scalar("INSERT INTO tbl_ReportSchedules (DateEntered, ScheduleStatus, ScheduleName, ReportParameters, ExportReportAs, MailTo, ReportID, StartDate, EndDateStatus, NextDate, Frequency, Every, Mon) VALUES (GETDATE(), 1, @p0, N'QueueID=0', 4, N'boss@example.com', 1, '2030-01-07', 1, '2030-01-07 08:00:00', 2, 1, 1); SELECT MAX(ScheduleID) FROM tbl_ReportSchedules", "Weekly " & strTag))
        Dim intMonthly = CInt(BelroLorFixture.Scalar("INSERT INTO tbl_ReportSchedules (DateEntered, ScheduleStatus, ScheduleName, ReportParameters, ExportReportAs, MailTo, ReportID, StartDate, EndDateStatus, NextDate, Frequency, Every, DayNum) VALUES (GETDATE(), 0, @p0, N'QueueID=0', 3, N'boss@example.com', 1, '2030-02-01', 1, NULL, 3, 1, 1); SELECT MAX(ScheduleID) FROM tbl_ReportSchedules", "Monthly " & strTag))

        Dim m = s.Get("schedule_report_main.aspx")
        Assert.True(m.Status = 200, m.Body)
        Assert.Contains("src=""schedule_report_list.aspx?alpha=27""", m.Body)

        ' All of them: each row selects its schedule, with its state and next date (the data script's region, month first).
        Dim l = s.Get("schedule_report_list.aspx?alpha=27")
        Assert.True(l.Status = 200, l.Body)
        Assert.True(Net.WebUtility.HtmlDecode(l.Body).Contains("cmdSelect(this, '" & intWeekly.ToString & "', 'Weekly " & strTag & "');"), l.Body)
        Assert.Matches("Weekly " & strTag & "</td><td><span[^>]*>Active</span></td><td><span[^>]*>01/07/2030 08:00:00</span>", l.Body)
        Assert.Matches("Monthly " & strTag & "</td><td><span[^>]*>Inactive</span>", l.Body)
        ' By letter: W lists the weekly one only; a letter out of range is taken as A.
        Dim w = s.Get("schedule_report_list.aspx?alpha=23")
        Assert.Contains("Weekly " & strTag, w.Body)
        Assert.DoesNotContain("Monthly " & strTag, w.Body)
        Assert.DoesNotContain(strTag, s.Get("schedule_report_list.aspx?alpha=99").Body)

        ' Removed from the frame, the list no longer holds it; the form (module 3) is behind its gate.
        Dim d = s.Get("schedule_report_list.aspx?alpha=27&del=1&scheduleid=" & intWeekly.ToString)
        Assert.DoesNotContain("Weekly " & strTag, d.Body)
        Assert.Contains("Monthly " & strTag, d.Body)
        Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_ReportSchedules WHERE ScheduleID = @p0", intWeekly)))
        AssertGate(s, "reporting_schedule.aspx?scheduleid=" & intMonthly.ToString, "Scheduling", 3)
    End Sub
End Class
