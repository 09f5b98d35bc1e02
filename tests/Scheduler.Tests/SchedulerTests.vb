' What one tick of BelroLorScheduler leaves in the database.
<Collection("SchedulerTick")>
Public Class SchedulerTests
    ''' <summary>
    ''' One SchedulerTick serves the whole collection: its constructor runs the tick once, before
    ''' any test here, and the tests only read what it left.
    ''' </summary>
    Private ReadOnly tick As SchedulerTick

    Public Sub New(tick As SchedulerTick)
        Me.tick = tick
    End Sub

    <Fact>
    Public Sub DueDailySchedule_LogsACallWithItsTaskAndMovesOnADay()
        ' The daily schedule, every 1 day, goes from Due to Due plus one day.
        Assert.Equal(tick.Due.AddDays(1), CDate(tick.Schedule(tick.DailyID)("NextDate")))
        ' It stays enabled after running.
        Assert.True(CBool(tick.Schedule(tick.DailyID)("ScheduleStatus")))

        ' Daily, weekly, monthly and the last repeat were due: four calls from the template.
        Dim oCalls = tick.Table("SELECT CallID, CallStatusID, QueueID, PriorityID, Description, DueDate FROM tbl_Calls WHERE Subject = @s ORDER BY CallID", New SqlParameter("@s", "Check last night's backup"))
        ' The subject is the template's Problem text, so only calls made from the template are
        ' counted.
        Assert.Equal(4, oCalls.Rows.Count)
        ' The lowest CallID is the one whose task and audit rows are checked below.
        Dim intCallID = CInt(oCalls.Rows(0)("CallID"))
        Assert.Equal(1, CInt(oCalls.Rows(0)("CallStatusID")))
        Assert.Equal("Restore one file and compare it.", oCalls.Rows(0)("Description"))

        ' RecordTypeID 1 ties a task to a call, as Seed does for its own tasks.
        Dim oTasks = tick.Table("SELECT TaskID, ActionTitle, ActionStatusID, AssignedToEmail, DateEntered, DueDate FROM tbl_Actions WHERE RecordID = @id AND RecordTypeID = 1", New SqlParameter("@id", intCallID))
        Assert.Equal(1, oTasks.Rows.Count)
        Assert.Equal("Verify the restored file", oTasks.Rows(0)("ActionTitle"))
        ' Status 3 comes from the task template's ActionStatusID.
        Assert.Equal(3, CInt(oTasks.Rows(0)("ActionStatusID")))
        Assert.Equal("tech@example.com", oTasks.Rows(0)("AssignedToEmail"))
        ' 3600 seconds is the RelativeToValue of the template link in Seed; precision 0 compares
        ' after rounding to whole numbers.
        Assert.Equal(3600.0, (CDate(oTasks.Rows(0)("DueDate")) - CDate(tick.Scalar("SELECT DateEntered FROM tbl_Calls WHERE CallID = @id", New SqlParameter("@id", intCallID)))).TotalSeconds, 0)

        ' The call's audit trail: logged (20) and the assignment alert to its user (25) for the mailer; the open
        ' confirmation (21) is written too, but mailed only when the queue says so, which queue 1 does not.
        Dim oAudit = tick.Table("SELECT ActionID, SendMail FROM tbl_CallAudit WHERE CallID = @id ORDER BY ActionCount", New SqlParameter("@id", intCallID))
        Assert.Equal({20, 21, 25}, oAudit.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("ActionID"))).ToArray())
        ' Both arrays follow ActionCount order, so each SendMail flag belongs to the ActionID at
        ' the same position.
        Assert.Equal({1, 0, 1}, oAudit.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("SendMail"))).ToArray())
    End Sub

    ''' <summary>
    ''' Every is 2 for this schedule, hence 14 days rather than 7.
    ''' </summary>
    <Fact>
    Public Sub WeeklySchedule_MovesOnByItsNumberOfWeeks()
        ' Only the due date's weekday is on and it is every 2 weeks.
        Assert.Equal(tick.Due.AddDays(14), CDate(tick.Schedule(tick.WeeklyID)("NextDate")))
    End Sub

    <Fact>
    Public Sub WeeklySchedule_MovesToTheNextEnabledDayOfTheWeek()
        ' Monday, Wednesday and Friday on; from Monday 14 December 2026 the next run is the Wednesday.
        Dim days(7) As Boolean
        ' days(7) has indexes 0 to 7 and vbSunday is 1, so vbMonday, vbWednesday and vbFriday are
        ' 2, 4 and 6, and index 0 is never used.
        days(vbMonday) = True
        days(vbWednesday) = True
        days(vbFriday) = True
        Dim datNext As Date
        ' Called directly on a new Service1, with no database involved; datNext must come back two
        ' days later at the same time, the Wednesday after the Monday.
        Call New BelroLorScheduler.Service1().Calculate_Weekly_NextDate(#12/14/2026 09:00#, datNext, 1, days, False)
        Assert.Equal(#12/16/2026 09:00#, datNext)
    End Sub

    <Fact>
    Public Sub MonthlySchedule_MovesToItsDayNumber()
        Dim expected As Date
        ' DayNum is 28: from a Due on the 10th the next run is the 28th of that month, and from
        ' the 28th or later it is the 28th of the next month; every month has a 28th, so AddMonths
        ' never moves the day.
        If tick.Due.Day >= 28 Then
            expected = New Date(tick.Due.Year, tick.Due.Month, 28).AddMonths(1)
        Else
            expected = New Date(tick.Due.Year, tick.Due.Month, 28)
        End If
        ' The time of day of Due is kept.
        expected = expected.Add(tick.Due.TimeOfDay)
        Assert.Equal(expected, CDate(tick.Schedule(tick.MonthlyID)("NextDate")))
    End Sub

    <Fact>
    Public Sub LastRepeat_IsLoggedAndEndsTheSchedule()
        Dim oRow = tick.Schedule(tick.LastRepeatID)
        ' Seeded with RepeatCount 2 of Repeat 3 and EndDateStatus 2, this run is the third and
        ' last, so the schedule ends up switched off.
        Assert.False(CBool(oRow("ScheduleStatus")))
        Assert.Equal(3, CInt(oRow("RepeatCount")))
    End Sub

    <Fact>
    Public Sub ScheduleNotYetDue_IsLeftAlone()
        Dim oRow = tick.Schedule(tick.FutureID)
        ' A NextDate three days ahead is neither moved nor disabled.
        Assert.Equal(tick.Due.AddDays(3), CDate(oRow("NextDate")))
        Assert.True(CBool(oRow("ScheduleStatus")))
    End Sub

    <Fact>
    Public Sub DormantCall_IsOpenedWithAnAuditRowForTheMailer()
        ' Seeded with CallStatusID 8, the call must now have 1.
        Assert.Equal(1, CInt(tick.Scalar("SELECT CallStatusID FROM tbl_Calls WHERE CallID = @id", New SqlParameter("@id", tick.DormantCallID))))
        ' Exactly one audit row with ActionID 17 must exist for it.
        Dim oAudit = tick.Table("SELECT Description, SendMail FROM tbl_CallAudit WHERE CallID = @id AND ActionID = 17", New SqlParameter("@id", tick.DormantCallID))
        Assert.Equal(1, oAudit.Rows.Count)
        Assert.EndsWith("Status changed from Logged to Open", CStr(oAudit.Rows(0)("Description")))
        Assert.Equal(1, CInt(oAudit.Rows(0)("SendMail")))
    End Sub

    <Fact>
    Public Sub DormantTask_IsActivated()
        ' Seeded with ActionStatusID 9, the task must now have 3.
        Assert.Equal(3, CInt(tick.Scalar("SELECT ActionStatusID FROM tbl_Actions WHERE TaskID = @id", New SqlParameter("@id", tick.DormantTaskID))))
        Dim oAudit = tick.Table("SELECT Description FROM tbl_ActionAudit WHERE TaskID = @id AND ActionID = 55", New SqlParameter("@id", tick.DormantTaskID))
        Assert.Equal(1, oAudit.Rows.Count)
        Assert.EndsWith("Status changed from Logged to Open", CStr(oAudit.Rows(0)("Description")))
    End Sub

    <Fact>
    Public Sub DormantTaskWithNotification_IsMailedToItsAssigneeOnce()
        Assert.Equal(3, CInt(tick.Scalar("SELECT ActionStatusID FROM tbl_Actions WHERE TaskID = @id", New SqlParameter("@id", tick.NotifiedTaskID))))
        ' Exactly one audit row with ActionID 74, addressed to the task's assignee and flagged for
        ' sending.
        Dim oAudit = tick.Table("SELECT MailTo, SendMail FROM tbl_ActionAudit WHERE TaskID = @id AND ActionID = 74", New SqlParameter("@id", tick.NotifiedTaskID))
        Assert.Equal(1, oAudit.Rows.Count)
        Assert.Equal("tech@example.com", oAudit.Rows(0)("MailTo"))
        Assert.True(CBool(oAudit.Rows(0)("SendMail")))
        ' NotificationWhenLogged, set to 1 in Seed, has been cleared by the tick.
        Assert.False(CBool(tick.Scalar("SELECT NotificationWhenLogged FROM tbl_Actions WHERE TaskID = @id", New SqlParameter("@id", tick.NotifiedTaskID))))
    End Sub

    <Fact>
    Public Sub DueDate_InAQueueWorkingEveryDay_CountsItsHoursOnTheWeekend()
        ' Queue 1 works 08:00-17:00; with OnlyWeekdays off, two working hours from Saturday 16:00 end on Sunday at 09:00.
        tick.Run("UPDATE tbl_Queues SET OnlyWeekdays = 0 WHERE QueueID = 1")
        ' The fixture's database is shared with every test in the collection, so this row and
        ' OnlyWeekdays are put back in Finally.
        tick.Run("INSERT INTO tbl_QueueDueDates (QueueID, PriorityID, NumMins, AbsoluteMins) VALUES (1, 4, 120, 0)")
        Try
            ' 16:00 on the Saturday leaves 60 minutes until the 17:00 close; the other 60 start at
            ' 08:00 on the Sunday and end at 09:00.
            Assert.Equal(#12/20/2026 9:00:00 AM#, New BelroLorScheduler.Service1().Get_DueDate(1, 4, #12/19/2026 4:00:00 PM#))
        Finally
            tick.Run("DELETE FROM tbl_QueueDueDates WHERE QueueID = 1 AND PriorityID = 4")
            ' Sets 1 back whatever the column held before the test.
            tick.Run("UPDATE tbl_Queues SET OnlyWeekdays = 1 WHERE QueueID = 1")
        End Try
    End Sub

    <Fact>
    Public Sub Tick_WritesTheHeartbeatAndTheLog()
        ' RecID 1's BelroLorScheduler column holds the time of the last tick.
        Dim objStamp = tick.Scalar("SELECT BelroLorScheduler FROM tbl_ServiceState WHERE RecID = 1")
        Assert.False(IsDBNull(objStamp))
        ' Must lie within five minutes of now, either way.
        Assert.True(Math.Abs((CDate(objStamp) - Now).TotalMinutes) < 5)
        ' Read from whichever of the two paths the service used.
        Dim strLog = tick.LogText()
        Assert.Contains("Checking For Dormant Calls", strLog)
        Assert.Contains("Call logged: Ticket #", strLog)
    End Sub
End Class
