' Creates the tests' database (scripts/db-up.sh, scripts/db-create.sh), puts in the schedules, templates, dormant
' call and dormant task below, then runs one tick of BelroLorScheduler (its timer handler) against it.
Imports System.Diagnostics
Imports System.IO
Imports System.Net.Sockets
Imports System.Reflection

''' <summary>
''' Used as an xUnit collection fixture, so the constructor runs once for every class in the
''' "SchedulerTick" collection, and all of the work, from database setup to the tick itself, happens
''' there.
''' </summary>
Public Class SchedulerTick
    ''' <summary>
    ''' Passed to db-create.sh as BELROLOR_DB_NAME and used as the Initial Catalog below.
    ''' </summary>
    Public Const DatabaseName As String = "SchedulerTests"
    ''' <summary>
    ''' Every helper here and every data class in Seed connects with this string.
    ''' </summary>
    Public ReadOnly ConnectionString As String = "Data Source=127.0.0.1,1433;Initial Catalog=" & DatabaseName & ";User ID=sa;Password=StandIn#1433;"
    ''' <summary>
    ''' Recreated empty by the constructor, so LogText reads only this tick's log.
    ''' </summary>
    Public ReadOnly LogFolder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schedulerlog")

    ' What was put in before the tick.
    Public ReadOnly Due As Date = Date.Today.AddHours(Date.Now.Hour).AddMinutes(Date.Now.Minute).AddMinutes(-10)
    ''' <summary>
    ''' Set by Seed before AddSchedule uses it, so the call template has to be made before the
    ''' schedules.
    ''' </summary>
    Public TemplateID As Integer
    Public DailyID, WeeklyID, MonthlyID, LastRepeatID, FutureID As Integer
    Public DormantCallID, DormantTaskID, NotifiedTaskID As Integer
    ''' <summary>
    ''' Counted after seeding and before the tick.
    ''' </summary>
    Public CallsBefore As Integer

    Public Sub New()
        Dim root = AppDomain.CurrentDomain.BaseDirectory
        ' BaseDirectory ends in a separator, and GetDirectoryName of such a path returns the same
        ' folder, so the separator is trimmed first or the loop would never climb; past the
        ' filesystem root, root becomes Nothing and the loop stops.
        While root IsNot Nothing AndAlso Not File.Exists(Path.Combine(root, "scripts", "db-create.sh"))
            root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
        End While
        ' The server is started only when nothing answers on 1433, while db-create.sh runs on
        ' every construction.
        If Not PortOpen() Then RunScript(root, "db-up.sh")
        RunScript(root, "db-create.sh", DatabaseName)

        ' The folder is deleted with its contents, then made again.
        If Directory.Exists(LogFolder) Then Directory.Delete(LogFolder, True)
        Directory.CreateDirectory(LogFolder)
        ' The service adds a backslash to the folder; with one already there it uses the folder as it is.
        Run("UPDATE tbl_ApplicationSettings SET Value1 = @v WHERE Name = 'TempFolder'", New SqlParameter("@v", LogFolder & "\"))

        ' Seeding has to come after db-create.sh and before the tick, which is meant to find what
        ' Seed put in.
        Seed()
        CallsBefore = CInt(Scalar("SELECT COUNT(*) FROM tbl_Calls"))

        Dim oService As New BelroLorScheduler.Service1
        ' Timer1_Elapsed is non-public, so it is found and invoked through reflection with Nothing
        ' as both sender and arguments; it runs synchronously on this thread, and any exception
        ' from it arrives wrapped in TargetInvocationException and fails the fixture.
        GetType(BelroLorScheduler.Service1).GetMethod("Timer1_Elapsed", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oService, New Object() {Nothing, Nothing})
    End Sub

    Private Sub Seed()
        ' The call template the schedules log, with one task: logged with the call, due an hour later.
        Dim oTemplate As New CallTemplateDetails With {.ConnectionString = ConnectionString}
        ' SchedulerTests looks up the calls by this Problem text as their Subject and checks this
        ' Description.
        oTemplate.TemplateName = "Backup check"
        oTemplate.Problem = "Check last night's backup"
        oTemplate.Description = "Restore one file and compare it."
        oTemplate.QueueID = 1
        oTemplate.CallStatusID = 1
        oTemplate.PriorityID = 2
        oTemplate.UserID = 1
        oTemplate.HDUserID = 1
        TemplateID = oTemplate.SetCallTemplateDetails()

        Dim oTaskTemplate As New ActionTemplateDetails With {.ConnectionString = ConnectionString}
        oTaskTemplate.TemplateName = "Verify restore"
        oTaskTemplate.ActionTitle = "Verify the restored file"
        oTaskTemplate.ActionStatusID = "3"
        oTaskTemplate.AssignedToEmail = "tech@example.com"
        Dim intTaskTemplateID = oTaskTemplate.SetActionTemplateDetails()
        ' Links the task template to the call template; a RelativeToValue of 3600 is the gap in
        ' seconds that SchedulerTests expects between the call's DateEntered and the task's
        ' DueDate.
        Run("INSERT INTO tbl_RecordTemplatesActions (TemplateID, ActionTemplateID, InstanceID, RecordTypeID, LoggedRelativeToID, LoggedRelativeToValue, RelativeToID, RelativeToValue, NotificationWhenLogged) " &
            "VALUES (@t, @a, 1, 1, 1, 0, 1, 3600, 0)", New SqlParameter("@t", TemplateID), New SqlParameter("@a", intTaskTemplateID))

        Dim weekdays(7) As Integer
        ' Weekday with Sunday first returns 1 to 7, the indexes AddSchedule sends as Sun to Sat;
        ' only Due's weekday is set to 1, and index 0 stays unused.
        weekdays(Weekday(Due, FirstDayOfWeek.Sunday)) = 1
        ' Due is the current time cut to whole minutes less ten minutes, so every schedule set to
        ' Due is already due when the tick runs.
        DailyID = AddSchedule("Daily", 1, 1, Due, 1, 0, 0, weekdays, 0)
        WeeklyID = AddSchedule("Weekly", 2, 2, Due, 1, 0, 0, weekdays, 0)
        MonthlyID = AddSchedule("Monthly", 3, 1, Due, 1, 0, 0, weekdays, 28)
        ' Repeat 3 with RepeatCount 2 and EndDateStatus 2, so this tick makes the third and last
        ' run.
        LastRepeatID = AddSchedule("Last of three", 1, 1, Due, 2, 3, 2, weekdays, 0)
        ' Three days ahead, so the tick must leave it alone.
        FutureID = AddSchedule("Not yet", 1, 1, Due.AddDays(3), 1, 0, 0, weekdays, 0)

        ' A call and a task held until a time that has come.
        Dim oSystemTools As New SystemTools With {.ConnectionString = ConnectionString}
        ' Get_NewCall supplies the ID, and SetCallDetails then writes the fields set on the
        ' object.
        DormantCallID = oSystemTools.Get_NewCall(False)
        Dim oCall As New CallDetails With {.ConnectionString = ConnectionString, .CallID = DormantCallID}
        ' Status 8 with a DateEntered five minutes before Due, already past; the tests expect
        ' status 1 after the tick.
        oCall.CallStatusID = 8
        oCall.QueueID = 1
        oCall.Problem = "Renew the certificate"
        oCall.DateEntered = Due.AddMinutes(-5)
        oCall.SetCallDetails()

        DormantTaskID = oSystemTools.Get_NewTask(False)
        Dim oTask As New TaskDetails With {.ConnectionString = ConnectionString, .TaskID = DormantTaskID}
        ' Attached to the dormant call through RecordID and RecordTypeID 1; status 9 here, 3
        ' expected after the tick.
        oTask.RecordID = DormantCallID
        oTask.RecordTypeID = 1
        oTask.ActionTitle = "Order the certificate"
        oTask.ActionStatusID = 9
        oTask.DateEntered = Due.AddMinutes(-5)
        oTask.SetTaskDetails()

        ' One that asks for a notification to its assignee when it becomes active.
        NotifiedTaskID = oSystemTools.Get_NewTask(False)
        Dim oNotified As New TaskDetails With {.ConnectionString = ConnectionString, .TaskID = NotifiedTaskID}
        oNotified.RecordID = DormantCallID
        oNotified.RecordTypeID = 1
        oNotified.ActionTitle = "Install the certificate"
        oNotified.ActionStatusID = 9
        oNotified.AssignedToEmail = "tech@example.com"
        oNotified.DateEntered = Due.AddMinutes(-5)
        oNotified.SetTaskDetails()
        ' Set by direct SQL after SetTaskDetails has written the row.
        Run("UPDATE tbl_Actions SET NotificationWhenLogged = 1 WHERE TaskID = @id", New SqlParameter("@id", NotifiedTaskID))
    End Sub

    Private Function AddSchedule(name As String, frequency As Integer, every As Integer, nextDate As Date, endDateStatus As Integer, repeat As Integer, repeatCount As Integer, weekdays() As Integer, dayNum As Integer) As Integer
        ' The insert and SCOPE_IDENTITY run in one batch, so ExecuteScalar returns the new
        ' ScheduleID; StartDate and DateEntered get the same Now, and Weekdays, WeekOfMonth and
        ' DayOfWeek are 0 for every schedule.
        Return CInt(Scalar("INSERT INTO tbl_CallSchedules (ScheduleName, TemplateID, DateEntered, ScheduleStatus, StartDate, EndDateStatus, NextDate, Repeat, RepeatCount, Frequency, Every, Weekdays, " &
                           "Sun, Mon, Tue, Wed, Thu, Fri, Sat, DayNum, WeekOfMonth, DayOfWeek) VALUES (@name, @template, @now, 1, @now, @end, @next, @repeat, @count, @freq, @every, 0, " &
                           "@d1, @d2, @d3, @d4, @d5, @d6, @d7, @daynum, 0, 0); SELECT CAST(SCOPE_IDENTITY() AS int)",
                           New SqlParameter("@name", name), New SqlParameter("@template", TemplateID), New SqlParameter("@now", Now), New SqlParameter("@end", endDateStatus),
                           New SqlParameter("@next", nextDate), New SqlParameter("@repeat", repeat), New SqlParameter("@count", repeatCount), New SqlParameter("@freq", frequency),
                           New SqlParameter("@every", every), New SqlParameter("@d1", weekdays(1)), New SqlParameter("@d2", weekdays(2)), New SqlParameter("@d3", weekdays(3)),
                           New SqlParameter("@d4", weekdays(4)), New SqlParameter("@d5", weekdays(5)), New SqlParameter("@d6", weekdays(6)), New SqlParameter("@d7", weekdays(7)),
                           New SqlParameter("@daynum", dayNum)))
    End Function

    Private Shared Sub RunScript(root As String, script As String, Optional database As String = Nothing)
        ' The path is quoted so a folder with spaces stays one argument; UseShellExecute has to be
        ' False for EnvironmentVariables to apply.
        Dim info As New ProcessStartInfo("bash", """" & Path.Combine(root, "scripts", script) & """") With {.UseShellExecute = False}
        If database IsNot Nothing Then info.EnvironmentVariables("BELROLOR_DB_NAME") = database
        Using p = Process.Start(info)
            p.WaitForExit()
            ' A non-zero exit fails the fixture with the script's name and exit code.
            If p.ExitCode <> 0 Then Throw New InvalidOperationException(script & " failed with exit code " & p.ExitCode)
        End Using
    End Sub

    Private Shared Function PortOpen() As Boolean
        Try
            ' A completed TCP connect means something listens on the port; only SocketException
            ' counts as closed, and any other exception propagates.
            Using t As New TcpClient("127.0.0.1", 1433)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    Public Function Scalar(sql As String, ParamArray parameters() As SqlParameter) As Object
        Using c As New SqlConnection(ConnectionString)
            c.Open()
            Using cmd As New SqlCommand(sql, c)
                cmd.Parameters.AddRange(parameters)
                Dim v = cmd.ExecuteScalar()
                ' Clearing detaches the SqlParameter objects, since a parameter can belong to only
                ' one command's collection at a time.
                cmd.Parameters.Clear()
                Return v
            End Using
        End Using
    End Function

    Public Function Table(sql As String, ParamArray parameters() As SqlParameter) As DataTable
        Dim t As New DataTable
        Using c As New SqlConnection(ConnectionString)
            Using cmd As New SqlCommand(sql, c)
                cmd.Parameters.AddRange(parameters)
                Using a As New SqlDataAdapter(cmd)
                    ' Fill opens and closes the connection itself, so this method has no Open.
                    a.Fill(t)
                End Using
                cmd.Parameters.Clear()
            End Using
        End Using
        Return t
    End Function

    Public Function Run(sql As String, ParamArray parameters() As SqlParameter) As Integer
        Using c As New SqlConnection(ConnectionString)
            c.Open()
            Using cmd As New SqlCommand(sql, c)
                cmd.Parameters.AddRange(parameters)
                ' Returns the number of rows affected.
                Dim n = cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()
                Return n
            End Using
        End Using
    End Function

    Public Function Schedule(id As Integer) As DataRow
        ' Rows(0) throws when no schedule has that ID.
        Return Table("SELECT * FROM tbl_CallSchedules WHERE ScheduleID = @id", New SqlParameter("@id", id)).Rows(0)
    End Function

    ''' <summary>The service's log, wherever the backslash it joins the folder with put it.</summary>
    Public Function LogText() As String
        ' Returns the first file found, or "" when neither exists.
        For Each candidate In {Path.Combine(LogFolder, "belroLorSchedulerLog.txt"), LogFolder & "\belroLorSchedulerLog.txt"}
            If File.Exists(candidate) Then Return File.ReadAllText(candidate)
        Next
        Return ""
    End Function
End Class

''' <summary>
''' The name ties this definition to the Collection attribute on SchedulerTests; xUnit makes one
''' SchedulerTick for the collection and passes it to each class in it.
''' </summary>
<CollectionDefinition("SchedulerTick")>
Public Class SchedulerTickCollection
    Implements ICollectionFixture(Of SchedulerTick)
End Class
