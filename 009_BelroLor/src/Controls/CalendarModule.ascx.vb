Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

''' <summary>
''' Event calendar user control: a month calendar that lists in each day the titles of the events
''' (tbl_Events) running on it; with UserRecords (CalendarPage), the signed-in user's calls and tasks instead.
''' </summary>
Public Class CalendarModule
    Inherits System.Web.UI.UserControl

    Protected WithEvents calEvents As New System.Web.UI.WebControls.Calendar
    Dim dtEvents As DataTable

    ''' <summary>
    ''' True (CalendarPage's VersaCalendar): the signed-in user's calls and tasks on their due dates, each opening
    ''' its summary (CalendarSummary.aspx), instead of the events.
    ''' </summary>
    Public Property UserRecords As Boolean

    Public Sub New()
        calEvents.ID = "calEvents"
        calEvents.CssClass = "eventcalendar"
        Controls.Add(calEvents)
    End Sub

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Load_Events()
    End Sub

    Private Sub calEvents_VisibleMonthChanged(ByVal sender As Object, ByVal e As MonthChangedEventArgs) Handles calEvents.VisibleMonthChanged
        Load_Events()
    End Sub

    ' Events of the six weeks the calendar shows around the visible month.
    Private Sub Load_Events()
        Dim dtMonth As Date = calEvents.VisibleDate
        If dtMonth = Date.MinValue Then dtMonth = Today
        Dim dtFrom As Date = New Date(dtMonth.Year, dtMonth.Month, 1).AddDays(-7)
        Dim dtTo As Date = dtFrom.AddDays(49)

        Dim oDB As New SqlDatabase(AppConfiguration.ConnectionStringSettings.ConnectionString)
        Dim oCmd As Common.DbCommand
        If UserRecords Then
            ' Calls assigned to the user (UserID) and the user's tasks (HDUserID); 1 = call, 2 = task (CalendarSummary's types).
            oCmd = oDB.GetSqlStringCommand("SELECT Subject As EventTitle, DueDate As EventStartDate, DueDate As EventEndDate, CallID As RecordID, 1 As RecordTypeID FROM tbl_Calls WHERE UserID = @UserID AND DueDate >= @FromDate AND DueDate < @ToDate " &
                "UNION ALL SELECT ActionTitle, DueDate, DueDate, TaskID, 2 FROM tbl_Actions WHERE HDUserID = @UserID AND DueDate >= @FromDate AND DueDate < @ToDate ORDER BY EventStartDate")
            oDB.AddInParameter(oCmd, "@UserID", DbType.Int32, CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID)
        Else
            oCmd = oDB.GetSqlStringCommand("SELECT EventTitle, EventStartDate, EventEndDate FROM tbl_Events WHERE EventStartDate < @ToDate AND ISNULL(EventEndDate, EventStartDate) >= @FromDate ORDER BY EventStartDate")
        End If
        oDB.AddInParameter(oCmd, "@FromDate", DbType.DateTime, dtFrom)
        oDB.AddInParameter(oCmd, "@ToDate", DbType.DateTime, dtTo)
        dtEvents = oDB.ExecuteDataSet(oCmd).Tables(0)
    End Sub

    Private Sub calEvents_DayRender(ByVal sender As Object, ByVal e As DayRenderEventArgs) Handles calEvents.DayRender
        If dtEvents Is Nothing Then Exit Sub
        For Each drEvent As DataRow In dtEvents.Rows
            Dim dtStart As Date = CDate(drEvent("EventStartDate")).Date
            Dim dtEnd As Date = dtStart
            If Not IsDBNull(drEvent("EventEndDate")) Then dtEnd = CDate(drEvent("EventEndDate")).Date
            If e.Day.Date >= dtStart And e.Day.Date <= dtEnd Then
                If UserRecords Then
                    e.Cell.Controls.Add(New LiteralControl("<br /><a class=""calendarevent"" href=""CalendarSummary.aspx?recordid=" & CInt(drEvent("RecordID")) & "&amp;recordtypeid=" & CInt(drEvent("RecordTypeID")) & """ target=""_blank"">" & HttpUtility.HtmlEncode(CStr(drEvent("EventTitle"))) & "</a>"))
                Else
                    e.Cell.Controls.Add(New LiteralControl("<br /><span class=""calendarevent"">" & HttpUtility.HtmlEncode(CStr(drEvent("EventTitle"))) & "</span>"))
                End If
            End If
        Next
    End Sub

End Class
