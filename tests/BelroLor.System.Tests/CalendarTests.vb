' Calendars: My Calendar (CalendarPage with its CalendarModule, framed by versaCalendar_Nav) shows the user's
' calls and tasks on their due dates, each opening its summary (CalendarSummary, behind the main licence check);
' the date picker (versafctcalendar) hands the chosen day to its opener.
Imports System.Text.RegularExpressions

<Collection("belrolor")>
Public Class CalendarTests
    Public Sub New(fx As BelroLorFixture)
        Assert.True(fx.StartError Is Nothing, fx.StartError)
    End Sub

    <Fact>
    Public Sub MyCalendar_ShowsTheUsersCallsAndTasksOnTheirDates()
        Dim strTag = Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim intID = 700000 + New Random().Next(99999)
        Dim dt10 = New Date(Today.Year, Today.Month, 10, 9, 0, 0)
        Using u As New PagesUser
            Try
                BelroLorFixture.Scalar("INSERT INTO tbl_Calls (CallID, Subject, QueueID, CallStatusID, UserID, DueDate) VALUES (@p0, @p1, 1, 1, @p2, @p3), (@p4, @p5, 1, 1, @p6, @p3)",
                                       intID, "Call " & strTag, u.UserID, dt10, intID + 1, "Other " & strTag, u.UserID + 100000)
                BelroLorFixture.Scalar("INSERT INTO tbl_Actions (TaskID, RecordID, RecordTypeID, ActionTitle, ActionStatusID, HDUserID, DueDate) VALUES (@p0, @p1, 1, @p2, 2, @p3, @p4)",
                                       intID + 2, intID, "Task " & strTag, u.UserID, dt10.AddDays(10))
                Assert.Contains("src=""versaCalendar.aspx""", PagesUser.Ok(u.Session.Get("versaCalendar_Nav.aspx")).Body)
                Dim page = PagesUser.Ok(u.Session.Get("versaCalendar.aspx"))
                Assert.Matches(">10</a><br /><a class=""calendarevent"" href=""CalendarSummary.aspx\?recordid=" & intID & "&amp;recordtypeid=1"" target=""_blank"">Call " & strTag & "</a>", page.Body)
                Assert.Matches(">20</a><br /><a class=""calendarevent"" href=""CalendarSummary.aspx\?recordid=" & (intID + 2) & "&amp;recordtypeid=2"" target=""_blank"">Task " & strTag & "</a>", page.Body)
                Assert.DoesNotContain("Other " & strTag, page.Body)
                ' The summary sits behind the main licence check (no key).
                Assert.Contains("License.aspx?error=1", u.Session.Get("CalendarSummary.aspx?recordid=" & intID & "&recordtypeid=1").Location)

                ' The date picker, date alone: the chosen day goes to the opener's field, with no time.
                Dim picker = PagesUser.Ok(u.Session.Get("versafctcalendar.aspx?dfield=txtGotoDate&dmode=1"))
                Assert.DoesNotContain("TimeBox1", picker.Body)
                Dim chosen = PagesUser.Ok(u.Session.PostBack(picker, New Dictionary(Of String, String) From {
                    {"__EVENTTARGET", "Calendar1"}, {"__EVENTARGUMENT", CInt((dt10.Date - New Date(2000, 1, 1)).TotalDays).ToString}}))
                Assert.Matches("var strValue = ""[^""]*10[^""]*"";\s*var strTime = """";", chosen.Body)
                Assert.Contains("<script>update();</script>", chosen.Body)
            Finally
                BelroLorFixture.Scalar("DELETE FROM tbl_Actions WHERE TaskID = @p0", intID + 2)
                BelroLorFixture.Scalar("DELETE FROM tbl_Calls WHERE CallID IN (@p0, @p1)", intID, intID + 1)
            End Try
        End Using
    End Sub
End Class
