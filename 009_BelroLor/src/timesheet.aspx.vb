' Shows the signed-in user's weekly timesheet as a grid, one row per assigned record or task, with
' seven daily time boxes starting on a Monday. Page_Load checks access and licensing, works out
' which Monday to show, applies any pending row save, then calls Check_Timesheet to seed missing
' rows before Get_TimeSheet queries, merges and binds the grid. Bound_Timesheet runs for each grid
' row: it fills the time boxes, wires the client script and adds each day's minutes into
' aryTimeBoxTotals, which the footer row then prints. The hidden field hdnCDate carries the
' current Monday between requests as yyyy/MM/dd and is read by every data method, so Page_Load
' must set it before calling them.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Public Class timesheet
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Supplies the connection string, the editing window in weeks, the region and the record-type
    ''' labels used across the page.
    ''' </summary>
    Public oGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' Field initializers run in declaration order, so oGlobalSettings already exists when this
    ''' reads its connection string; moving this line above it would fail at construction.
    ''' </summary>
    Dim strConnect As String = oGlobalSettings.ConnectionString
    ''' <summary>
    ''' Set from the security check in Page_Load and joined into every SQL filter, insert and
    ''' update, so each query is scoped to this one user.
    ''' </summary>
    Dim intReqUserID As Integer = 0
    ''' <summary>
    ''' Editing window in days, from weeks times seven; for example, 2 weeks gives 14.
    ''' Bound_Timesheet treats 0 as no limit and locks rows for any Monday further back than this.
    ''' </summary>
    Dim intDaysAvailable As Integer = 0
    ''' <summary>
    ''' Seven slots, indexes 0 to 6, holding minutes for Monday through Sunday of the shown week.
    ''' Get_TimeSheet zeroes them, Bound_Timesheet adds each data row's minutes, and the footer row
    ''' prints them, so they are only complete once the data rows have been bound.
    ''' </summary>
    Dim aryTimeBoxTotals(6) As Integer

    ''' <summary>
    ''' Runs on every request: it authorises the user, resolves the Monday to display into hdnCDate,
    ''' saves a row if one was requested, and then seeds and binds the grid in that order.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim intWeekDay As Integer = 0
        Dim dteDate As Date

        ' A failed check redirects to the denied page; Response.Redirect ends the response there,
        ' so intReqUserID is only used once it has been set from a passing check.
        Dim objSecurityCheck As New SecurityCheck
        objSecurityCheck.ConnectionString = strConnect
        If objSecurityCheck.RunCheck = True Then
            intReqUserID = objSecurityCheck.UserID
        Else
            'Redirect to denied page
            Response.Redirect("../../denied.aspx")
        End If
        objSecurityCheck = Nothing

        Dim bolLicenseTimesheets As Boolean = False
        Dim objApplicationLicense As New AlreRen.belroLor.Library.ApplicationLicense
        objApplicationLicense.ConnectionString = strConnect

        ' The module check runs only when the license key check passes; in every other case
        ' bolLicenseTimesheets stays False and the user is sent to the restriction page.
        If objApplicationLicense.CheckLicenseKey("") = True Then
            bolLicenseTimesheets = objApplicationLicense.CheckModule(16)
        End If
        objApplicationLicense = Nothing

        If Not bolLicenseTimesheets Then
            Response.Redirect("../../LicenseRestriction.aspx?moduleid=16")
        End If

        ' Recomputed on each request, because the field is not kept between postbacks.
        intDaysAvailable = oGlobalSettings.WeeksAvailableInTimesheet * 7


        ' On the first visit the grid opens on the Monday of the current week.
        If Not Page.IsPostBack Then
            'set user screen display to right now
            dteDate = System.DateTime.Today
            ' DayOfWeek runs from Sunday = 0 to Saturday = 6. Sunday is lifted to 7 so that the
            ' week runs Monday = 1 to Sunday = 7, and subtracting 1 then gives the number of days
            ' since Monday. For example, Sunday goes 0 → 7 → 6, so the date moves back six days;
            ' Wednesday goes 3 → 2, so it moves back two.
            intWeekDay = dteDate.DayOfWeek

            'Adjust Weekday
            If intWeekDay < 1 Then
                intWeekDay = intWeekDay + 7
            End If

            'Move back to monday
            intWeekDay = intWeekDay - 1
            dteDate = dteDate.AddDays(0 - intWeekDay)
        Else
            ' A typed goto date replaces the stored Monday. The field is cleared so that the same
            ' jump does not repeat on the next postback.
            If IsDate(txtGotoDate.Value) Then
                hdnCDate.Value = txtGotoDate.Value
                txtGotoDate.Value = ""
            End If

            ' hdnCDate must hold a parseable date here; CDate throws if it does not.
            dteDate = CDate(hdnCDate.Value)

            'Move by the requested number of weeks
            dteDate = dteDate.AddDays(CInt(hdnDir.Value) * 7)

            ' After moving by hdnDir weeks (for example, -1 moves back seven days), the date is
            ' snapped back to Monday, since a goto date can fall on any weekday. The same Sunday =
            ' 7 adjustment as above applies.
            intWeekDay = dteDate.DayOfWeek

            'Adjust Weekday
            If intWeekDay < 1 Then
                intWeekDay = intWeekDay + 7
            End If

            'Move back to monday
            intWeekDay = intWeekDay - 1
            dteDate = dteDate.AddDays(0 - intWeekDay)

            'Check if user requested a save
            If hdnRecordID.Value <> "0" And hdnRecordTypeID.Value <> "0" Then
                ' The save runs before Get_TimeSheet rebinds the grid, so gvTimesheet.Rows still
                ' holds the values the user posted; rebinding first would replace them with the
                ' stored values. Save_Timesheet reads hdnCDate, which still holds the posted value
                ' at this point, to pick the week.
                Save_Timesheet(CInt(hdnRecordID.Value), CInt(hdnRecordTypeID.Value), CInt(hdnTaskID.Value))
                ' The three save markers are reset to "0" so that a later postback does not save
                ' the same row again.
                hdnRecordID.Value = "0"
                hdnRecordTypeID.Value = "0"
                hdnTaskID.Value = "0"
            End If

            ' The direction is reset so that the next postback does not move the week again unless
            ' asked.
            hdnDir.Value = "0"
        End If

        ' yyyy/MM/dd is the form that the SQL string literals and the CONVERT style 111 comparison
        ' in Save_Timesheet expect for MondayDate.
        hdnCDate.Value = Format(dteDate, "yyyy/MM/dd")

        'Set Labels on display
        lblDate.Text = Format(dteDate, "dddd, dd MMMM yyyy")

        ' Binds the page-level data expressions; the grid itself is bound later inside
        ' Get_TimeSheet.
        Page.DataBind()

        ' Seeding has to come before the read so that newly inserted rows show up in this same
        ' response.
        Check_Timesheet()
        Get_TimeSheet()
    End Sub


    ''' <summary>
    ''' Inserts empty tbl_Timesheet rows for the shown Monday for calls (RecordTypeID 1) assigned to
    ''' the user in tbl_TimesheetUsers whose CallStatusID is not 3, 6, 8 or 9. The first half of the
    ''' UNION adds one row per task from tbl_Actions whose TaskID has no timesheet row for this
    ''' user, type and Monday. The second half adds a record-level row, with TaskID 0, when the
    ''' RecordID has none. Problems and change requests are never seeded here.
    ''' </summary>
    Public Sub Check_Timesheet()

        ' Seeding only happens for weeks whose Monday is less than 14 days before now. For
        ' example, a Monday 13 days back gives a DateDiff of -13, which is greater than -14, so it
        ' is seeded; 14 days back is skipped; current and future weeks always qualify.
        If DateDiff(DateInterval.Day, Now(), CDate(hdnCDate.Value)) > -14 Then
            Dim strSQL As String = ""
            Dim strSQLInsert As String = ""
            Dim intLoop As Integer = 0

            'Check if Assigned Tasks should appear on the timesheet.
            strSQL = "SELECT TSU.RecordID, TSU.RecordTypeID, TSU.UserID, Tasks.TaskID As TaskID " + _
                        "FROM tbl_TimesheetUsers TSU INNER JOIN tbl_Actions Tasks ON (Tasks.RecordID = TSU.RecordID AND Tasks.RecordTypeID = TSU.RecordTypeID) " + _
                        "INNER JOIN tbl_Calls Calls ON (Calls.CallID = TSU.RecordID AND TSU.RecordTypeID = 1) " + _
                        "WHERE Calls.CallStatusID NOT IN (3, 6, 8, 9) AND TSU.UserID = " & intReqUserID & " " + _
                        "AND Tasks.TaskID NOT IN (SELECT TaskID FROM tbl_Timesheet WHERE tbl_Timesheet.UserID = TSU.UserID AND tbl_Timesheet.RecordTypeID = TSU.RecordTypeID AND tbl_Timesheet.MondayDate = '" & hdnCDate.Value & "')" + _
                        "UNION SELECT DISTINCT TSU.RecordID, TSU.RecordTypeID, TSU.UserID, 0 As TaskID " + _
                        "FROM tbl_TimesheetUsers TSU INNER JOIN tbl_Calls Calls ON (Calls.CallID = TSU.RecordID AND TSU.RecordTypeID = 1) " + _
                        "WHERE Calls.CallStatusID NOT IN (3, 6, 8, 9) AND TSU.UserID = " & intReqUserID & " " + _
                        "AND TSU.RecordID NOT IN (SELECT RecordID FROM tbl_Timesheet WHERE tbl_Timesheet.UserID = TSU.UserID AND tbl_Timesheet.RecordTypeID = TSU.RecordTypeID AND tbl_Timesheet.MondayDate = '" & hdnCDate.Value & "')"

            Dim objDatabase As SqlDatabase = New SqlDatabase(strConnect)
            ' The whole candidate list is read before any insert is made, so rows inserted in the
            ' loop cannot change what the query returned.
            Dim objDataSet = objDatabase.ExecuteDataSet(CommandType.Text, strSQL)

            ' One INSERT is issued per candidate row; an empty result inserts nothing and leaves
            ' the table unchanged.
            For intLoop = 0 To objDataSet.Tables(0).Rows.Count - 1
                objDatabase = New SqlDatabase(strConnect)
                ' Each value is passed through CInt before being joined into the statement, and
                ' TaskID is 0 for record-level rows from the second half of the UNION.
                strSQLInsert = "INSERT INTO tbl_Timesheet (RecordID, RecordTypeID, TaskID, UserID, MondayDate) " + _
                        "Values (" & CInt(objDataSet.Tables(0).Rows(intLoop).Item("RecordID")).ToString & ", " & _
                        CInt(objDataSet.Tables(0).Rows(intLoop).Item("RecordTypeID")).ToString & ", " & _
                        CInt(objDataSet.Tables(0).Rows(intLoop).Item("TaskID")).ToString & ", " & _
                        CInt(objDataSet.Tables(0).Rows(intLoop).Item("UserID")).ToString & ", '" & hdnCDate.Value & "')"

                objDatabase.ExecuteNonQuery(CommandType.Text, strSQLInsert)
            Next
            objDataSet.Dispose()
            objDataSet = Nothing
            objDatabase = Nothing

        End If


    End Sub

    ''' <summary>
    ''' Builds the grid source from two queries: the user's stored rows for this Monday, and the
    ''' user's assignments to open records. Stored rows missing from the assignment list are
    ''' appended, and the merged table is bound to gvTimesheet, which triggers Bound_Timesheet for
    ''' each row.
    ''' </summary>
    Public Sub Get_TimeSheet()
        Dim strSQL As String = ""
        Dim intLoop As Integer = 0
        Dim intCount As Integer = 0

        'Reset time box totals
        For intLoop = 0 To 6
            ' Zeroed so that the footer shows only what the RowDataBound handler adds during this
            ' binding, even if this method runs more than once in a request.
            aryTimeBoxTotals(intLoop) = 0
        Next

        'Call Timesheet Data Reader ****************************************************************
        strSQL = "SELECT (CASE WHEN tbl_Timesheet.RecordTypeID = 1 THEN tbl_Calls.Subject WHEN tbl_Timesheet.RecordTypeID = 4 THEN tbl_Problems.Subject " + _
                    "WHEN tbl_Timesheet.RecordTypeID = 8 THEN tbl_ChangeRequests.Subject END) As Subject, " + _
                    "(CASE WHEN tbl_Timesheet.TaskID <> 0 THEN tbl_Actions.ActionTitle ELSE NULL END) As TaskName, tbl_Timesheet.RecordID, " + _
                    "tbl_Timesheet.RecordTypeID, tbl_Timesheet.TaskID, MondayDate, NumMinutes1, NumMinutes2, NumMinutes3, NumMinutes4, " + _
                    "NumMinutes5, NumMinutes6, NumMinutes7, tbl_Timesheet.Notes, CAST(1 As Bit) As Readonly FROM tbl_Timesheet " + _
                    "LEFT OUTER JOIN tbl_Actions ON (tbl_Actions.RecordID = tbl_Timesheet.RecordID AND tbl_Actions.RecordTypeID = tbl_Timesheet.RecordTypeID AND tbl_Actions.TaskID = tbl_Timesheet.TaskID) " + _
                    "LEFT OUTER JOIN tbl_Calls ON (tbl_Calls.CallID = tbl_Timesheet.RecordID AND tbl_Timesheet.RecordTypeID = 1) " + _
                    "LEFT OUTER JOIN tbl_Problems ON (tbl_Problems.ProblemID = tbl_Timesheet.RecordID AND tbl_Timesheet.RecordTypeID = 4) " + _
                    "LEFT OUTER JOIN tbl_ChangeRequests ON (tbl_ChangeRequests.ChangeRequestID = tbl_Timesheet.RecordID AND tbl_Timesheet.RecordTypeID = 8) " + _
                    "WHERE (tbl_Timesheet.UserID = " & intReqUserID.ToString & ") " + _
                    "AND (tbl_Timesheet.MondayDate = '" & hdnCDate.Value & "') " + _
                    "AND ((tbl_Calls.CallStatusID IN (1, 2, 4, 5, 7)) OR (tbl_Problems.ProblemStatusID IN (1, 2, 4, 5, 7)) " + _
                    "OR (tbl_ChangeRequests.ChangeRequestStatusID IN (1, 2, 4, 5, 7))) " + _
                    "ORDER BY Subject, TaskName"

        ' The first query returns stored rows for this user and Monday whose call, problem or
        ' change request has status 1, 2, 4, 5 or 7. Subject is taken from the table that matches
        ' RecordTypeID (1, 4 or 8), and every row is marked Readonly = 1.
        Dim dbhApp As SqlDatabase = New SqlDatabase(strConnect)
        Dim drcTimesheet = dbhApp.ExecuteDataSet(CommandType.Text, strSQL)

        'Reader Assigned Tasks Data Reader ***********************************************************
        Dim dsReader As DataSet

        ' The second query lists every assignment with an open call, problem or change request,
        ' left-joined to this week's timesheet row, with Readonly = 0. When no stored row matches,
        ' TaskID, MondayDate, the minutes and Notes come back NULL. DISTINCT removes the
        ' duplicates that the join to several actions can produce.
        strSQL = "SELECT DISTINCT (CASE WHEN tbl_TimesheetUsers.RecordTypeID = 1 THEN tbl_Calls.Subject WHEN tbl_TimesheetUsers.RecordTypeID = 4 THEN tbl_Problems.Subject " + _
                        "WHEN tbl_TimesheetUsers.RecordTypeID = 8 THEN tbl_ChangeRequests.Subject END) As Subject, " + _
                        "(CASE WHEN TS.TaskID <> 0 THEN tbl_Actions.ActionTitle ELSE NULL END) As TaskName, tbl_TimesheetUsers.RecordID, " + _
                        "tbl_TimesheetUsers.RecordTypeID, TS.TaskID, MondayDate, NumMinutes1, NumMinutes2, NumMinutes3, NumMinutes4, " + _
                        "NumMinutes5, NumMinutes6, NumMinutes7, TS.Notes, CAST(0 As Bit) As Readonly FROM tbl_TimesheetUsers " + _
                        "LEFT OUTER JOIN tbl_Actions ON (tbl_Actions.RecordID = tbl_TimesheetUsers.RecordID AND tbl_Actions.RecordTypeID = tbl_TimesheetUsers.RecordTypeID AND tbl_Actions.ActionStatusID IN (1,2,3,4,5,6)) " + _
                        "LEFT OUTER JOIN tbl_Calls ON (tbl_Calls.CallID = tbl_TimesheetUsers.RecordID AND tbl_TimesheetUsers.RecordTypeID = 1 AND tbl_Calls.CallStatusID IN (1, 2, 4, 5, 7)) " + _
                        "LEFT OUTER JOIN tbl_Problems ON (tbl_Problems.ProblemID = tbl_TimesheetUsers.RecordID AND tbl_TimesheetUsers.RecordTypeID = 4 AND tbl_Problems.ProblemStatusID IN (1, 2, 4, 5, 7)) " + _
                        "LEFT OUTER JOIN tbl_ChangeRequests ON (tbl_ChangeRequests.ChangeRequestID = tbl_TimesheetUsers.RecordID AND tbl_TimesheetUsers.RecordTypeID = 8 AND tbl_ChangeRequests.ChangeRequestStatusID IN (1, 2, 4, 5, 7)) " + _
                        "LEFT OUTER JOIN tbl_Timesheet TS ON (TS.RecordID = tbl_TimesheetUsers.RecordID AND TS.RecordTypeID = tbl_TimesheetUsers.RecordTypeID and TS.UserID = tbl_TimesheetUsers.UserID AND (TS.TaskID = tbl_Actions.TaskID OR TS.TaskID = 0) AND TS.MondayDate = '" & hdnCDate.Value & "') " + _
                        "WHERE (tbl_TimesheetUsers.UserID = " & intReqUserID.ToString & ") AND (TS.MondayDate IS NULL OR TS.MondayDate = '" & hdnCDate.Value & "') " + _
                        "AND ((tbl_Calls.Subject IS NOT NULL OR tbl_Problems.Subject IS NOT NULL OR tbl_ChangeRequests.Subject IS NOT NULL)) ORDER BY Subject, TaskName"

        dbhApp = New SqlDatabase(strConnect)
        ' Both queries select the same 15 columns in the same order, from Subject through
        ' Readonly. The merge below relies on that when it copies rows by column index.
        dsReader = dbhApp.ExecuteDataSet(CommandType.Text, strSQL)

        Dim intRown As Integer = 0

        ' For each stored row, the loop scans the assignment rows for one with the same RecordID,
        ' RecordTypeID and TaskID. If none is found, the stored row is added with its Readonly = 1
        ' flag, so work recorded against a record that is no longer assigned still appears but
        ' locked.
        For intLoop = 0 To drcTimesheet.Tables(0).Rows.Count - 1
            Dim intRecordID As Integer = CInt(drcTimesheet.Tables(0).Rows(intLoop).Item("RecordID"))
            Dim intRecordTypeID As Integer = CInt(drcTimesheet.Tables(0).Rows(intLoop).Item("RecordTypeID"))
            Dim intTaskID As Integer = CInt(drcTimesheet.Tables(0).Rows(intLoop).Item("TaskID"))
            Dim bolFound As Boolean = False

            For intRown = 0 To dsReader.Tables(0).Rows.Count - 1
                Dim intRID As Integer = CInt(dsReader.Tables(0).Rows(intRown).Item("RecordID"))
                Dim intRTypeID As Integer = CInt(dsReader.Tables(0).Rows(intRown).Item("RecordTypeID"))
                Dim intTask As Integer = 0
                ' A NULL TaskID means the assignment has no stored row this week; it is compared
                ' as 0, which matches a record-level stored row.
                If Not IsDBNull(dsReader.Tables(0).Rows(intRown).Item("TaskID")) Then
                    intTask = CInt(dsReader.Tables(0).Rows(intRown).Item("TaskID"))
                End If

                If intRID = intRecordID And intRTypeID = intRecordTypeID And intTask = intTaskID Then
                    bolFound = True
                    Exit For
                End If
            Next

            If bolFound = False Then
                ' Appended rows go after the query's ORDER BY results, so they appear at the end
                ' of the grid rather than sorted in with the rest.
                Dim newRow As DataRow = dsReader.Tables(0).NewRow()
                For intCount = 0 To drcTimesheet.Tables(0).Columns.Count - 1
                    newRow(intCount) = drcTimesheet.Tables(0).Rows(intLoop).Item(intCount)
                Next
                dsReader.Tables(0).Rows.Add(newRow)
            End If
        Next

        'bind data to grid
        gvTimesheet.DataSource = dsReader.Tables(0).DefaultView
        ' Binding raises Bound_Timesheet for each data row and then for the footer, which fills
        ' and then prints aryTimeBoxTotals.
        gvTimesheet.DataBind()

        ' The count includes appended rows, so the message appears only when both queries, after
        ' the merge, leave nothing.
        If dsReader.Tables(0).Rows.Count = 0 Then
            lblSysMsg.Visible = True
            lblSysMsg.Text = "There are no assigned timesheet available for you."
        Else
            lblSysMsg.Visible = False
            lblSysMsg.Text = ""
        End If
        '***********************************************************************************************
        drcTimesheet.Dispose()
        ' The locals are released only after DataBind, because the grid reads the view while
        ' binding.
        drcTimesheet = Nothing
        dsReader.Dispose()
        dsReader = Nothing
    End Sub

    ''' <summary>
    ''' Saves a single grid row: it finds the row whose hidden RecordID, RecordTypeID and TaskID
    ''' match the arguments and writes its seven day values and notes to the matching tbl_Timesheet
    ''' row for this user and Monday. If no grid row matches, nothing is written.
    ''' </summary>
    Public Sub Save_Timesheet(ByVal RecordID As Integer, ByVal RecordTypeID As Integer, ByVal TaskID As Integer)
        Dim strSQL As String = ""

        For Each objItem As GridViewRow In gvTimesheet.Rows
            Dim hdnRecID As HtmlInputHidden = CType(objItem.FindControl("hdnRecID"), HtmlInputHidden)
            Dim hdnRecTypeID As HtmlInputHidden = CType(objItem.FindControl("hdnRecTypeID"), HtmlInputHidden)
            Dim hdnSubRecID As HtmlInputHidden = CType(objItem.FindControl("hdnSubRecID"), HtmlInputHidden)

            ' The hidden fields are filled by Bound_Timesheet, so after a postback they hold the
            ' IDs each row was rendered with; CInt throws if one is not numeric.
            If CInt(hdnRecID.Value) = RecordID And CInt(hdnRecTypeID.Value) = RecordTypeID And CInt(hdnSubRecID.Value) = TaskID Then
                Dim vTime1 As TimeBoxes = CType(objItem.FindControl("vTime1"), TimeBoxes)
                Dim vTime2 As TimeBoxes = CType(objItem.FindControl("vTime2"), TimeBoxes)
                Dim vTime3 As TimeBoxes = CType(objItem.FindControl("vTime3"), TimeBoxes)
                Dim vTime4 As TimeBoxes = CType(objItem.FindControl("vTime4"), TimeBoxes)
                Dim vTime5 As TimeBoxes = CType(objItem.FindControl("vTime5"), TimeBoxes)
                Dim vTime6 As TimeBoxes = CType(objItem.FindControl("vTime6"), TimeBoxes)
                Dim vTime7 As TimeBoxes = CType(objItem.FindControl("vTime7"), TimeBoxes)
                Dim hdnNotes As HtmlInputHidden = CType(objItem.FindControl("hdnNotes"), HtmlInputHidden)

                ' Each TimeBoxes value is a DateTime, and TimeOfDay.TotalMinutes drops its date
                ' part, so 02:30 is stored as 150. Quotes in the notes are doubled before the text
                ' is embedded. MondayDate is converted with style 111 (yyyy/mm/dd) so it can be
                ' compared with hdnCDate's yyyy/MM/dd text.
                strSQL = "UPDATE tbl_Timesheet SET " + _
                                "NumMinutes1 = " & vTime1.Time.TimeOfDay.TotalMinutes & ", " + _
                                "NumMinutes2 = " & vTime2.Time.TimeOfDay.TotalMinutes & ", " + _
                                "NumMinutes3 = " & vTime3.Time.TimeOfDay.TotalMinutes & ", " + _
                                "NumMinutes4 = " & vTime4.Time.TimeOfDay.TotalMinutes & ", " + _
                                "NumMinutes5 = " & vTime5.Time.TimeOfDay.TotalMinutes & ", " + _
                                "NumMinutes6 = " & vTime6.Time.TimeOfDay.TotalMinutes & ", " + _
                                "NumMinutes7 = " & vTime7.Time.TimeOfDay.TotalMinutes & ", " + _
                                "Notes = N'" & Replace(hdnNotes.Value, "'", "''") & "' " + _
                                "WHERE RecordID = " & RecordID.ToString & " AND " + _
                                "RecordTypeID = " & RecordTypeID.ToString & " AND " + _
                                "UserID = " & intReqUserID.ToString & " AND " + _
                                "TaskID = " & TaskID.ToString & " AND " + _
                                "CONVERT(nvarchar(10), MondayDate, 111) = '" & hdnCDate.Value & "'"

                Dim dbhApp As SqlDatabase = New SqlDatabase(strConnect)
                dbhApp.ExecuteNonQuery(CommandType.Text, strSQL)

                ' Only the first matching row is saved; any later duplicate with the same three
                ' IDs is left alone.
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' RowDataBound handler. Data rows get their IDs, title, notes, seven time boxes, row total,
    ''' lock state and client script; the footer row gets the per-day totals gathered from the data
    ''' rows before it.
    ''' </summary>
    Public Sub Bound_Timesheet(ByVal objSender As Object, ByVal objArgs As GridViewRowEventArgs) Handles gvTimesheet.RowDataBound

        If objArgs.Row.RowType = DataControlRowType.DataRow Then
            ' DataItem is a row of the merged table's DefaultView built in Get_TimeSheet.
            Dim drvTimesheet As DataRowView = CType(objArgs.Row.DataItem, DataRowView)
            Dim vTime1 As TimeBoxes = CType(objArgs.Row.FindControl("vTime1"), TimeBoxes)
            Dim vTime2 As TimeBoxes = CType(objArgs.Row.FindControl("vTime2"), TimeBoxes)
            Dim vTime3 As TimeBoxes = CType(objArgs.Row.FindControl("vTime3"), TimeBoxes)
            Dim vTime4 As TimeBoxes = CType(objArgs.Row.FindControl("vTime4"), TimeBoxes)
            Dim vTime5 As TimeBoxes = CType(objArgs.Row.FindControl("vTime5"), TimeBoxes)
            Dim vTime6 As TimeBoxes = CType(objArgs.Row.FindControl("vTime6"), TimeBoxes)
            Dim vTime7 As TimeBoxes = CType(objArgs.Row.FindControl("vTime7"), TimeBoxes)
            Dim lblRecordID As Label = CType(objArgs.Row.FindControl("lblRecordID"), Label)
            Dim lblRecordTitle As Label = CType(objArgs.Row.FindControl("lblRecordTitle"), Label)
            Dim hdnRecID As HtmlInputHidden = CType(objArgs.Row.FindControl("hdnRecID"), HtmlInputHidden)
            Dim hdnRecTypeID As HtmlInputHidden = CType(objArgs.Row.FindControl("hdnRecTypeID"), HtmlInputHidden)
            Dim hdnSubRecID As HtmlInputHidden = CType(objArgs.Row.FindControl("hdnSubRecID"), HtmlInputHidden)
            Dim hdnNotes As HtmlInputHidden = CType(objArgs.Row.FindControl("hdnNotes"), HtmlInputHidden)
            Dim lblRowTotal As Label = CType(objArgs.Row.FindControl("lblRowTotal"), Label)
            Dim imgTime1 As Image = CType(objArgs.Row.FindControl("imgTime1"), Image)
            Dim imgTime2 As Image = CType(objArgs.Row.FindControl("imgTime2"), Image)
            Dim imgTime3 As Image = CType(objArgs.Row.FindControl("imgTime3"), Image)
            Dim imgTime4 As Image = CType(objArgs.Row.FindControl("imgTime4"), Image)
            Dim imgTime5 As Image = CType(objArgs.Row.FindControl("imgTime5"), Image)
            Dim imgTime6 As Image = CType(objArgs.Row.FindControl("imgTime6"), Image)
            Dim imgTime7 As Image = CType(objArgs.Row.FindControl("imgTime7"), Image)
            Dim imgSave As Image = CType(objArgs.Row.FindControl("imgSave"), Image)

            Dim intRecordID As Integer = CInt(drvTimesheet("RecordID"))
            Dim intRecordTypeID As Integer = CInt(drvTimesheet("RecordTypeID"))
            ' Rows from the first query carry Readonly = 1 and assignment rows carry 0; the flag
            ' can be overridden further down by the editing window.
            Dim bolReadonly As Boolean = CBool(drvTimesheet("Readonly"))
            'Check if submitted for tasks
            Dim intTaskID As Integer = 0
            ' Assignment rows with no stored row this week have a NULL TaskID; it becomes 0, so a
            ' save for that row targets the record-level timesheet row.
            If Not IsDBNull(drvTimesheet.Item("TaskID")) Then
                intTaskID = CInt(drvTimesheet.Item("TaskID"))
            End If

            'Call Highlighter
            objArgs.Row.Attributes("onclick") = "CmdRecordClick(this);"

            ' These hidden values come back on postback, where Save_Timesheet matches them against
            ' its arguments to find the row to save.
            hdnRecID.Value = intRecordID.ToString
            hdnRecTypeID.Value = intRecordTypeID.ToString
            hdnSubRecID.Value = intTaskID.ToString

            'Assign record type image
            Select Case intRecordTypeID
                ' Only RecordTypeID 1, 4 and 8 get a goto image, each with its own icon and system
                ' label; any other type leaves imgGotoRecord as the markup set it.
                Case 1
                    Dim imgGotoRecord As Image = CType(objArgs.Row.FindControl("imgGotoRecord"), Image)

                    imgGotoRecord.ImageUrl = "../../images/gotocall.png"
                    imgGotoRecord.AlternateText = "Goto " & oGlobalSettings.SysLabels("SysLabel1")
                    imgGotoRecord.ToolTip = "Goto " & oGlobalSettings.SysLabels("SysLabel1")
                    imgGotoRecord.Attributes("onclick") = "cmdGotoRecord('" & intRecordID.ToString & "', '" & intRecordTypeID.ToString & "');"
                Case 4
                    Dim imgGotoRecord As Image = CType(objArgs.Row.FindControl("imgGotoRecord"), Image)

                    imgGotoRecord.ImageUrl = "../../images/gotoproblem.png"
                    imgGotoRecord.AlternateText = "Goto " & oGlobalSettings.SysLabels("SysLabel33")
                    imgGotoRecord.ToolTip = "Goto " & oGlobalSettings.SysLabels("SysLabel33")
                    imgGotoRecord.Attributes("onclick") = "cmdGotoRecord('" & intRecordID.ToString & "', '" & intRecordTypeID.ToString & "');"
                Case 8
                    Dim imgGotoRecord As Image = CType(objArgs.Row.FindControl("imgGotoRecord"), Image)

                    imgGotoRecord.ImageUrl = "../../images/gotoRFC.png"
                    imgGotoRecord.AlternateText = "Goto " & oGlobalSettings.SysLabels("SysLabel41")
                    imgGotoRecord.ToolTip = "Goto " & oGlobalSettings.SysLabels("SysLabel41")
                    imgGotoRecord.Attributes("onclick") = "cmdGotoRecord('" & intRecordID.ToString & "', '" & intRecordTypeID.ToString & "');"
            End Select

            'Add notes popup
            Dim imgNotes As Image = CType(objArgs.Row.FindControl("imgNotes"), Image)
            imgNotes.ImageUrl = "../../images/notes.png"
            imgNotes.AlternateText = "Open Notes"
            imgNotes.ToolTip = "Open Notes"
            ' The client id of the notes hidden field is passed so the script can edit that field;
            ' whatever it holds on postback is what Save_Timesheet writes to Notes.
            imgNotes.Attributes("onclick") = "cmdOpenNotes(this, '" & hdnNotes.ClientID & "');"

            lblRecordID.Text = intRecordID.ToString
            If Not IsDBNull(drvTimesheet.Item("Subject")) Then
                ' The subject is HTML-encoded because it is free text placed into a label; a NULL
                ' subject leaves the label unchanged.
                lblRecordTitle.Text = Server.HtmlEncode(CStr(drvTimesheet.Item("Subject")))
            End If

            ' Record-level rows (TaskID 0) are shown in bold to set them apart from their task
            ' rows.
            If intTaskID = 0 Then
                lblRecordID.Font.Bold = True
                lblRecordTitle.Font.Bold = True
            End If


            Dim intRowTotal As Integer = 0
            Dim timSpan As TimeSpan = Nothing
            Dim strFormatted As String = String.Empty

            'Fill in notes hidden fields
            If Not IsDBNull(drvTimesheet.Item("Notes")) Then
                ' A NULL note leaves the hidden field as the markup set it.
                hdnNotes.Value = CStr(drvTimesheet.Item("Notes"))
            End If

            'Fill in time slot 1
            If Not IsDBNull(drvTimesheet.Item("NumMinutes1")) And Not IsDBNull(drvTimesheet.Item("MondayDate")) Then
                ' A day counts only when both its minutes and MondayDate are present and
                ' MondayDate equals the shown Monday; otherwise the box shows 00:00 and nothing is
                ' added. For example, 150 minutes becomes a TimeSpan of 2:30, formatted as "02:30"
                ' and set as 1900/01/01 02:30, and 150 is added to slot 0 and to the row total.
                If CDate(drvTimesheet.Item("MondayDate")) = CDate(hdnCDate.Value) Then
                    aryTimeBoxTotals(0) = aryTimeBoxTotals(0) + CInt(drvTimesheet.Item("NumMinutes1"))
                    intRowTotal = intRowTotal + CInt(drvTimesheet.Item("NumMinutes1"))
                    timSpan = New TimeSpan(0, CInt(drvTimesheet.Item("NumMinutes1")), 0)
                    strFormatted = timSpan.ToString("hh\:mm")
                    vTime1.SetFormTime(CDate("1900/01/01 " & strFormatted))
                Else
                    vTime1.SetFormTime(CDate("1900/01/01 00:00"))
                End If
            Else
                vTime1.SetFormTime(CDate("1900/01/01 00:00"))
            End If

            ' Same as the first box, for the second day: minutes go to slot 1 and to the row
            ' total.
            If Not IsDBNull(drvTimesheet.Item("NumMinutes2")) And Not IsDBNull(drvTimesheet.Item("MondayDate")) Then
                If CDate(drvTimesheet.Item("MondayDate")) = CDate(hdnCDate.Value) Then
                    aryTimeBoxTotals(1) = aryTimeBoxTotals(1) + CInt(drvTimesheet.Item("NumMinutes2"))
                    intRowTotal = intRowTotal + CInt(drvTimesheet.Item("NumMinutes2"))
                    timSpan = New TimeSpan(0, CInt(drvTimesheet.Item("NumMinutes2")), 0)
                    strFormatted = timSpan.ToString("hh\:mm")
                    vTime2.SetFormTime(CDate("1900/01/01 " & strFormatted))
                Else
                    vTime2.SetFormTime(CDate("1900/01/01 00:00"))
                End If
            Else
                vTime2.SetFormTime(CDate("1900/01/01 00:00"))
            End If

            ' Same pattern for the third day, using slot 2.
            If Not IsDBNull(drvTimesheet.Item("NumMinutes3")) And Not IsDBNull(drvTimesheet.Item("MondayDate")) Then
                If CDate(drvTimesheet.Item("MondayDate")) = CDate(hdnCDate.Value) Then
                    aryTimeBoxTotals(2) = aryTimeBoxTotals(2) + CInt(drvTimesheet.Item("NumMinutes3"))
                    intRowTotal = intRowTotal + CInt(drvTimesheet.Item("NumMinutes3"))
                    timSpan = New TimeSpan(0, CInt(drvTimesheet.Item("NumMinutes3")), 0)
                    strFormatted = timSpan.ToString("hh\:mm")
                    vTime3.SetFormTime(CDate("1900/01/01 " & strFormatted))
                Else
                    vTime3.SetFormTime(CDate("1900/01/01 00:00"))
                End If
            Else
                vTime3.SetFormTime(CDate("1900/01/01 00:00"))
            End If

            ' Same pattern for the fourth day, using slot 3.
            If Not IsDBNull(drvTimesheet.Item("NumMinutes4")) And Not IsDBNull(drvTimesheet.Item("MondayDate")) Then
                If CDate(drvTimesheet.Item("MondayDate")) = CDate(hdnCDate.Value) Then
                    aryTimeBoxTotals(3) = aryTimeBoxTotals(3) + CInt(drvTimesheet.Item("NumMinutes4"))
                    intRowTotal = intRowTotal + CInt(drvTimesheet.Item("NumMinutes4"))
                    timSpan = New TimeSpan(0, CInt(drvTimesheet.Item("NumMinutes4")), 0)
                    strFormatted = timSpan.ToString("hh\:mm")
                    vTime4.SetFormTime(CDate("1900/01/01 " & strFormatted))
                Else
                    vTime4.SetFormTime(CDate("1900/01/01 00:00"))
                End If
            Else
                vTime4.SetFormTime(CDate("1900/01/01 00:00"))
            End If

            ' Same pattern for the fifth day, using slot 4.
            If Not IsDBNull(drvTimesheet.Item("NumMinutes5")) And Not IsDBNull(drvTimesheet.Item("MondayDate")) Then
                If CDate(drvTimesheet.Item("MondayDate")) = CDate(hdnCDate.Value) Then
                    aryTimeBoxTotals(4) = aryTimeBoxTotals(4) + CInt(drvTimesheet.Item("NumMinutes5"))
                    intRowTotal = intRowTotal + CInt(drvTimesheet.Item("NumMinutes5"))
                    timSpan = New TimeSpan(0, CInt(drvTimesheet.Item("NumMinutes5")), 0)
                    strFormatted = timSpan.ToString("hh\:mm")
                    vTime5.SetFormTime(CDate("1900/01/01 " & strFormatted))
                Else
                    vTime5.SetFormTime(CDate("1900/01/01 00:00"))
                End If
            Else
                vTime5.SetFormTime(CDate("1900/01/01 00:00"))
            End If

            ' Same pattern for the sixth day, using slot 5.
            If Not IsDBNull(drvTimesheet.Item("NumMinutes6")) And Not IsDBNull(drvTimesheet.Item("MondayDate")) Then
                If CDate(drvTimesheet.Item("MondayDate")) = CDate(hdnCDate.Value) Then
                    aryTimeBoxTotals(5) = aryTimeBoxTotals(5) + CInt(drvTimesheet.Item("NumMinutes6"))
                    intRowTotal = intRowTotal + CInt(drvTimesheet.Item("NumMinutes6"))
                    timSpan = New TimeSpan(0, CInt(drvTimesheet.Item("NumMinutes6")), 0)
                    strFormatted = timSpan.ToString("hh\:mm")
                    vTime6.SetFormTime(CDate("1900/01/01 " & strFormatted))
                Else
                    vTime6.SetFormTime(CDate("1900/01/01 00:00"))
                End If
            Else
                vTime6.SetFormTime(CDate("1900/01/01 00:00"))
            End If

            ' Same pattern for the seventh day, using slot 6 and the last box.
            If Not IsDBNull(drvTimesheet.Item("NumMinutes7")) And Not IsDBNull(drvTimesheet.Item("MondayDate")) Then
                If CDate(drvTimesheet.Item("MondayDate")) = CDate(hdnCDate.Value) Then
                    aryTimeBoxTotals(6) = aryTimeBoxTotals(6) + CInt(drvTimesheet.Item("NumMinutes7"))
                    intRowTotal = intRowTotal + CInt(drvTimesheet.Item("NumMinutes7"))
                    timSpan = New TimeSpan(0, CInt(drvTimesheet.Item("NumMinutes7")), 0)
                    strFormatted = timSpan.ToString("hh\:mm")
                    vTime7.SetFormTime(CDate("1900/01/01 " & strFormatted))
                Else
                    vTime7.SetFormTime(CDate("1900/01/01 00:00"))
                End If
            Else
                vTime7.SetFormTime(CDate("1900/01/01 00:00"))
            End If

            ' Integer division and Mod split minutes into hours and minutes; for example, 510
            ' minutes gives 8 and 30, shown as "08:30".
            lblRowTotal.Text = Format(intRowTotal \ 60, "00") & ":" & Format(intRowTotal Mod 60, "00")

            ' A zero window leaves every row editable, including rows with Readonly set.
            ' Otherwise, read-only rows lose their time boxes, audit buttons and save button. So
            ' do rows whose Monday is more than intDaysAvailable days before today.
            If intDaysAvailable = 0 Then
                bolReadonly = False
            ElseIf bolReadonly Or DateDiff(DateInterval.Day, Now(), CDate(hdnCDate.Value)) < -intDaysAvailable Then
                ' For example, with 2 weeks available (14 days), a Monday 15 days back gives a
                ' DateDiff of -15, which is below -14, so the row is locked.
                bolReadonly = True
                vTime1.Enabled = False
                vTime2.Enabled = False
                vTime3.Enabled = False
                vTime4.Enabled = False
                vTime5.Enabled = False
                vTime6.Enabled = False
                vTime7.Enabled = False
                imgTime1.Visible = False
                imgTime2.Visible = False
                imgTime3.Visible = False
                imgTime4.Visible = False
                imgTime5.Visible = False
                imgTime6.Visible = False
                imgTime7.Visible = False
                imgSave.Visible = False
            End If

            ' Only editable rows get tooltips, audit handlers, increment handlers and a save
            ' handler; locked rows keep none of these.
            If Not (bolReadonly) Then
                'Get Global Date Format
                Dim objDateFormatTools As New DateFormatTools(strConnect)
                ' The region decides how DisplayShortFormat writes the dates in the audit
                ' tooltips.
                objDateFormatTools.Region = oGlobalSettings.Region

                ' Box n stands for the shown Monday plus n-1 days, so the seven boxes cover Monday
                ' to Sunday. Controls(2) and Controls(3) of a TimeBoxes are its hours and minutes
                ' text boxes, and their client ids are passed along with the record, task, type
                ' and the day as yyyy-MM-dd.
                imgTime1.ToolTip = "Get Audit Cumulative for '" + objDateFormatTools.DisplayShortFormat(CDate(hdnCDate.Value), True) + "'"
                imgTime1.Attributes("onclick") = "CmdGetAuditTime('" & vTime1.Controls(2).ClientID & "', '" & vTime1.Controls(3).ClientID & "', " & intRecordID.ToString & ", " & intTaskID.ToString & ", " & intRecordTypeID.ToString & ", '" + Format(CDate(hdnCDate.Value), "yyyy-MM-dd") + "');"
                imgTime2.ToolTip = "Get Audit Cumulative for '" + objDateFormatTools.DisplayShortFormat(DateAdd(DateInterval.Day, 1, CDate(hdnCDate.Value)), True) + "'"
                imgTime2.Attributes("onclick") = "CmdGetAuditTime('" & vTime2.Controls(2).ClientID & "', '" & vTime2.Controls(3).ClientID & "', " & intRecordID.ToString & ", " & intTaskID.ToString & ", " & intRecordTypeID.ToString & ", '" + Format(DateAdd(DateInterval.Day, 1, CDate(hdnCDate.Value)), "yyyy-MM-dd") + "');"
                imgTime3.ToolTip = "Get Audit Cumulative for '" + objDateFormatTools.DisplayShortFormat(DateAdd(DateInterval.Day, 2, CDate(hdnCDate.Value)), True) + "'"
                imgTime3.Attributes("onclick") = "CmdGetAuditTime('" & vTime3.Controls(2).ClientID & "', '" & vTime3.Controls(3).ClientID & "', " & intRecordID.ToString & ", " & intTaskID.ToString & ", " & intRecordTypeID.ToString & ", '" + Format(DateAdd(DateInterval.Day, 2, CDate(hdnCDate.Value)), "yyyy-MM-dd") + "');"
                imgTime4.ToolTip = "Get Audit Cumulative for '" + objDateFormatTools.DisplayShortFormat(DateAdd(DateInterval.Day, 3, CDate(hdnCDate.Value)), True) + "'"
                imgTime4.Attributes("onclick") = "CmdGetAuditTime('" & vTime4.Controls(2).ClientID & "', '" & vTime4.Controls(3).ClientID & "', " & intRecordID.ToString & ", " & intTaskID.ToString & ", " & intRecordTypeID.ToString & ", '" + Format(DateAdd(DateInterval.Day, 3, CDate(hdnCDate.Value)), "yyyy-MM-dd") + "');"
                imgTime5.ToolTip = "Get Audit Cumulative for '" + objDateFormatTools.DisplayShortFormat(DateAdd(DateInterval.Day, 4, CDate(hdnCDate.Value)), True) + "'"
                imgTime5.Attributes("onclick") = "CmdGetAuditTime('" & vTime5.Controls(2).ClientID & "', '" & vTime5.Controls(3).ClientID & "', " & intRecordID.ToString & ", " & intTaskID.ToString & ", " & intRecordTypeID.ToString & ", '" + Format(DateAdd(DateInterval.Day, 4, CDate(hdnCDate.Value)), "yyyy-MM-dd") + "');"
                imgTime6.ToolTip = "Get Audit Cumulative for '" + objDateFormatTools.DisplayShortFormat(DateAdd(DateInterval.Day, 5, CDate(hdnCDate.Value)), True) + "'"
                imgTime6.Attributes("onclick") = "CmdGetAuditTime('" & vTime6.Controls(2).ClientID & "', '" & vTime6.Controls(3).ClientID & "', " & intRecordID.ToString & ", " & intTaskID.ToString & ", " & intRecordTypeID.ToString & ", '" + Format(DateAdd(DateInterval.Day, 5, CDate(hdnCDate.Value)), "yyyy-MM-dd") + "');"
                imgTime7.ToolTip = "Get Audit Cumulative for '" + objDateFormatTools.DisplayShortFormat(DateAdd(DateInterval.Day, 6, CDate(hdnCDate.Value)), True) + "'"
                imgTime7.Attributes("onclick") = "CmdGetAuditTime('" & vTime7.Controls(2).ClientID & "', '" & vTime7.Controls(3).ClientID & "', " & intRecordID.ToString & ", " & intTaskID.ToString & ", " & intRecordTypeID.ToString & ", '" + Format(DateAdd(DateInterval.Day, 6, CDate(hdnCDate.Value)), "yyyy-MM-dd") + "');"


                ' For each box, the first argument of CmdClickIncrement is 1 for the hours box and
                ' 2 for the minutes box. The last argument, and the second argument of
                ' onTimeChange, is the day number, 1 to 7.
                Dim txtHours As TextBox = CType(vTime1.Controls(2), TextBox)
                Dim txtMinutes As TextBox = CType(vTime1.Controls(3), TextBox)
                txtHours.Attributes("ondblclick") = "CmdClickIncrement(1, '" & txtHours.ClientID & "', '" & txtMinutes.ClientID & "', 1);"
                txtMinutes.Attributes("ondblclick") = "CmdClickIncrement(2, '" & txtHours.ClientID & "', '" & txtMinutes.ClientID & "', 1);"
                txtHours.Attributes("onchange") = "onTimeChange(this, 1);"
                txtMinutes.Attributes("onchange") = "onTimeChange(this, 1);"

                txtHours = CType(vTime2.Controls(2), TextBox)
                txtMinutes = CType(vTime2.Controls(3), TextBox)
                txtHours.Attributes("ondblclick") = "CmdClickIncrement(1, '" & txtHours.ClientID & "', '" & txtMinutes.ClientID & "', 2);"
                txtMinutes.Attributes("ondblclick") = "CmdClickIncrement(2, '" & txtHours.ClientID & "', '" & txtMinutes.ClientID & "', 2);"
                txtHours.Attributes("onchange") = "onTimeChange(this, 2);"
                txtMinutes.Attributes("onchange") = "onTimeChange(this, 2);"

                txtHours = CType(vTime3.Controls(2), TextBox)
                txtMinutes = CType(vTime3.Controls(3), TextBox)
                txtHours.Attributes("ondblclick") = "CmdClickIncrement(1, '" & txtHours.ClientID & "', '" & txtMinutes.ClientID & "', 3);"
                txtMinutes.Attributes("ondblclick") = "CmdClickIncrement(2, '" & txtHours.ClientID & "', '" & txtMinutes.ClientID & "', 3);"
                txtHours.Attributes("onchange") = "onTimeChange(this, 3);"
                txtMinutes.Attributes("onchange") = "onTimeChange(this, 3);"

                txtHours = CType(vTime4.Controls(2), TextBox)
                txtMinutes = CType(vTime4.Controls(3), TextBox)
                txtHours.Attributes("ondblclick") = "CmdClickIncrement(1, '" & txtHours.ClientID & "', '" & txtMinutes.ClientID & "', 4);"
                txtMinutes.Attributes("ondblclick") = "CmdClickIncrement(2, '" & txtHours.ClientID & "', '" & txtMinutes.ClientID & "', 4);"
                txtHours.Attributes("onchange") = "onTimeChange(this, 4);"
                txtMinutes.Attributes("onchange") = "onTimeChange(this, 4);"

                txtHours = CType(vTime5.Controls(2), TextBox)
                txtMinutes = CType(vTime5.Controls(3), TextBox)
                txtHours.Attributes("ondblclick") = "CmdClickIncrement(1, '" & txtHours.ClientID & "', '" & txtMinutes.ClientID & "', 5);"
                txtMinutes.Attributes("ondblclick") = "CmdClickIncrement(2, '" & txtHours.ClientID & "', '" & txtMinutes.ClientID & "', 5);"
                txtHours.Attributes("onchange") = "onTimeChange(this, 5);"
                txtMinutes.Attributes("onchange") = "onTimeChange(this, 5);"

                txtHours = CType(vTime6.Controls(2), TextBox)
                txtMinutes = CType(vTime6.Controls(3), TextBox)
                txtHours.Attributes("ondblclick") = "CmdClickIncrement(1, '" & txtHours.ClientID & "', '" & txtMinutes.ClientID & "', 6);"
                txtMinutes.Attributes("ondblclick") = "CmdClickIncrement(2, '" & txtHours.ClientID & "', '" & txtMinutes.ClientID & "', 6);"
                txtHours.Attributes("onchange") = "onTimeChange(this, 6);"
                txtMinutes.Attributes("onchange") = "onTimeChange(this, 6);"

                txtHours = CType(vTime7.Controls(2), TextBox)
                txtMinutes = CType(vTime7.Controls(3), TextBox)
                txtHours.Attributes("ondblclick") = "CmdClickIncrement(1, '" & txtHours.ClientID & "', '" & txtMinutes.ClientID & "', 7);"
                txtMinutes.Attributes("ondblclick") = "CmdClickIncrement(2, '" & txtHours.ClientID & "', '" & txtMinutes.ClientID & "', 7);"
                txtHours.Attributes("onchange") = "onTimeChange(this, 7);"
                txtMinutes.Attributes("onchange") = "onTimeChange(this, 7);"

                imgSave.ToolTip = "Save Record #" + intRecordID.ToString
                ' The save button passes the same three IDs that Save_Timesheet compares against
                ' the row's hidden fields.
                imgSave.Attributes("onclick") = "CmdSave(" & intRecordID.ToString & ", " & intRecordTypeID.ToString & ", " & intTaskID.ToString & ");"

                objDateFormatTools = Nothing
            End If

        ElseIf objArgs.Row.RowType = DataControlRowType.Footer Then
            ' The footer builds its labels in code. Each day total gets a fixed ID,
            ' lblColumnTotal1 to 7; the "Total" caption and the blank trailing label do not.
            Dim lblTotalColumn As New Label
            Dim lblTotalColumn2 As New Label
            Dim lblColumnTotal1 As New Label
            Dim lblColumnTotal2 As New Label
            Dim lblColumnTotal3 As New Label
            Dim lblColumnTotal4 As New Label
            Dim lblColumnTotal5 As New Label
            Dim lblColumnTotal6 As New Label
            Dim lblColumnTotal7 As New Label


            lblTotalColumn.CssClass = "bold1"
            lblTotalColumn.Text = "Total"

            lblColumnTotal1.ID = "lblColumnTotal1"
            lblColumnTotal1.CssClass = "bold1"
            ' Slot 0 holds the full Monday sum by the time the footer binds; for example, 90 + 45
            ' = 135 minutes shows as "02:15".
            lblColumnTotal1.Text = Format(aryTimeBoxTotals(0) \ 60, "00") & ":" & Format(aryTimeBoxTotals(0) Mod 60, "00")

            lblColumnTotal2.ID = "lblColumnTotal2"
            lblColumnTotal2.CssClass = "bold1"
            lblColumnTotal2.Text = Format(aryTimeBoxTotals(1) \ 60, "00") & ":" & Format(aryTimeBoxTotals(1) Mod 60, "00")

            lblColumnTotal3.ID = "lblColumnTotal3"
            lblColumnTotal3.CssClass = "bold1"
            lblColumnTotal3.Text = Format(aryTimeBoxTotals(2) \ 60, "00") & ":" & Format(aryTimeBoxTotals(2) Mod 60, "00")

            lblColumnTotal4.ID = "lblColumnTotal4"
            lblColumnTotal4.CssClass = "bold1"
            lblColumnTotal4.Text = Format(aryTimeBoxTotals(3) \ 60, "00") & ":" & Format(aryTimeBoxTotals(3) Mod 60, "00")


            lblColumnTotal5.ID = "lblColumnTotal5"
            lblColumnTotal5.CssClass = "bold1"
            lblColumnTotal5.Text = Format(aryTimeBoxTotals(4) \ 60, "00") & ":" & Format(aryTimeBoxTotals(4) Mod 60, "00")

            lblColumnTotal6.ID = "lblColumnTotal6"
            lblColumnTotal6.CssClass = "bold1"
            lblColumnTotal6.Text = Format(aryTimeBoxTotals(5) \ 60, "00") & ":" & Format(aryTimeBoxTotals(5) Mod 60, "00")

            lblColumnTotal7.ID = "lblColumnTotal7"
            lblColumnTotal7.CssClass = "bold1"
            lblColumnTotal7.Text = Format(aryTimeBoxTotals(6) \ 60, "00") & ":" & Format(aryTimeBoxTotals(6) Mod 60, "00")

            ' The caption cell spans five columns, so it covers the columns to the left of the
            ' first day total.
            objArgs.Row.Cells(0).ColumnSpan = 5
            objArgs.Row.Cells(0).HorizontalAlign = HorizontalAlign.Right
            objArgs.Row.Cells(0).Controls.Add(lblTotalColumn)

            objArgs.Row.Cells(1).HorizontalAlign = HorizontalAlign.Right
            objArgs.Row.Cells(1).Controls.Add(lblColumnTotal1)

            objArgs.Row.Cells(2).HorizontalAlign = HorizontalAlign.Right
            objArgs.Row.Cells(2).Controls.Add(lblColumnTotal2)

            objArgs.Row.Cells(3).HorizontalAlign = HorizontalAlign.Right
            objArgs.Row.Cells(3).Controls.Add(lblColumnTotal3)

            objArgs.Row.Cells(4).HorizontalAlign = HorizontalAlign.Right
            objArgs.Row.Cells(4).Controls.Add(lblColumnTotal4)

            objArgs.Row.Cells(5).HorizontalAlign = HorizontalAlign.Right
            objArgs.Row.Cells(5).Controls.Add(lblColumnTotal5)

            objArgs.Row.Cells(6).HorizontalAlign = HorizontalAlign.Right
            objArgs.Row.Cells(6).Controls.Add(lblColumnTotal6)

            objArgs.Row.Cells(7).HorizontalAlign = HorizontalAlign.Right
            objArgs.Row.Cells(7).Controls.Add(lblColumnTotal7)

            objArgs.Row.Cells(8).HorizontalAlign = HorizontalAlign.Right
            objArgs.Row.Cells(8).Controls.Add(lblTotalColumn2)

            ' With the caption cell spanning five columns, four cells are removed from the end to
            ' keep the footer the same width. For a 13-cell footer, nine cells remain, and cell
            ' 0's span of five brings the width back to 13.
            objArgs.Row.Cells.RemoveAt(objArgs.Row.Cells.Count - 1)
            objArgs.Row.Cells.RemoveAt(objArgs.Row.Cells.Count - 1)
            objArgs.Row.Cells.RemoveAt(objArgs.Row.Cells.Count - 1)
            objArgs.Row.Cells.RemoveAt(objArgs.Row.Cells.Count - 1)
        End If

    End Sub

    ''' <summary>
    ''' Splits a count of seconds into hours, minutes and seconds and joins them as
    ''' hours:minutes.seconds. For example, 3725 gives Int(1.03) = 1 hour, Int(62.08) - 60 = 2
    ''' minutes and 3725 Mod 60 = 5 seconds.
    ''' </summary>
    Public Function TimeString(ByVal Seconds As Integer) As String
        Dim strTemp As String
        Dim lngHours As Long
        Dim lngMinutes As Long
        Dim lngSeconds As Long

        lngSeconds = Seconds
        lngHours = Int(lngSeconds / 3600)
        lngMinutes = Int(lngSeconds / 60) - lngHours * 60
        lngSeconds = Int(lngSeconds Mod 60)

        If lngSeconds = 60 Then
            lngMinutes = lngMinutes + 1
            lngSeconds = 0
        End If
        ' This carry turns a 60-minute part into an extra hour.
        If lngMinutes = 60 Then
            lngMinutes = 0
            lngHours = lngHours + 1
        End If

        strTemp = Format(CStr(lngHours), "00") + ":" + Format(CStr(lngMinutes), "00") + "." + _
                    Format(CStr(lngSeconds), "00")

        TimeString = strTemp
    End Function

End Class
