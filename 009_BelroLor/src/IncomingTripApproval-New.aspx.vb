' Lists journey-management trips one page at a time from a stored procedure, with a status filter,
' sortable column headers and forward/back paging. Page_Load checks access and loads queue, alert
' and paging settings. It reads filter, sort and page state from the query string on the first
' request, or from hidden fields on postback, then calls Show_Records_By_Page, which binds the
' grid and returns the total record count. CheckRecord formats each bound row and relies on
' intRegion, intAlertUnits and strAlerts, so Page_Load must fill those before binding. Page_Load
' then writes the page count and page number back into hidden fields for the next postback, and
' Set_Status fills the status list last.
#Region " Imports "
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports BelroLor.Shared
Imports AlreRen.belroLor.Library
Imports System.Math
Imports System.Configuration
Imports System.Web.Configuration
#End Region

Partial Class JourneyManagementTrips
    Inherits System.Web.UI.Page

    '================================================================================
    ' Page-level variables (in alphabetical order).
    '================================================================================
    Private strSQL As String = String.Empty
    ''' <summary>
    ''' Read once when the page object is created; Show_Records_By_Page and Set_Status build their
    ''' SqlDatabase objects from it, while the helper objects get oGlobalSettings.ConnectionString
    ''' in Page_Load.
    ''' </summary>
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString

    ''' <summary>
    ''' Picks the date layout in CheckRecord: -1 and 1 put the month first, while -2, 2 and any
    ''' other value put the day first; negative values use a 24-hour clock, and the others use a
    ''' 12-hour clock with AM/PM.
    ''' </summary>
    Private intRegion As Integer = 0
    ''' <summary>
    ''' 0 makes CheckRecord treat alert thresholds as minutes left before the due date, and 1 as the
    ''' percentage of allowed time already used; any other value leaves every row uncoloured.
    ''' </summary>
    Private intAlertUnits As Integer = 0
    Private blnEnableDead As Boolean = False
    ''' <summary>
    ''' On postback this holds the page count from the previous request, read from txtMaxPages, and
    ''' is used to clamp the requested page; it is recomputed after the query.
    ''' </summary>
    Private intMaxPages As Integer = 0
    Private intPageSize As Integer = 0
    ''' <summary>
    ''' One-based page number; it is set to 0 only when the query returns no records.
    ''' </summary>
    Private intPageNum As Integer = 1
    ''' <summary>
    ''' Filled ByRef by Show_Records_By_Page from the stored procedure's TotalRecords output
    ''' parameter.
    ''' </summary>
    Private intTotalRecords As Integer = 0
    ''' <summary>
    ''' Page offset posted in txtDir, such as +1 or -1, added to the current page; it is reset to
    ''' "0" after each render, so a postback without navigation stays on the same page.
    ''' </summary>
    Private intDirection As Integer = 0
    Public oUtils1 As New Utils1
    Public oVisualAlerts As New VisualAlerts
    ''' <summary>
    ''' Bounds are inclusive, so indexes run 0 to 10; only rows 1 to 10 and columns 1 to 2 are used,
    ''' with column 1 holding the alert threshold as text and column 2 the colour.
    ''' </summary>
    Private strAlerts(10, 2) As String
    Private oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New GlobalSettings

    '================================================================================
    ' Page-level default routines.
    '================================================================================
#Region "Page Load"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        '================================================================================
        ' Declare function-level variables.
        '================================================================================
        Dim intQueueID As Integer = 0
        Dim intUserID As Integer = 0

        Dim intRecordStatusID As Integer = 0
        Dim intOrderByID As Integer = 0


        '================================================================================
        ' SECURITY CHECK:
        '================================================================================
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        ' These objects are given their connection strings before RunCheck and GetVisualAlerts
        ' run, because both calls use the database.
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString
        oVisualAlerts.ConnectionString = oGlobalSettings.ConnectionString

        ' A failed check sends the user to denied.aspx; Response.Redirect with one argument ends
        ' the response, so the rest of the load does not run.
        If oSecurityCheck.RunCheck Then
            intUserID = oSecurityCheck.UserID
        Else
            intUserID = -1
            Response.Redirect("denied.aspx")
        End If

        ' Get the workflow's QueueID from the DB.
        Dim oSettings As New ST_JourneyManagementSettings
        oSettings.LoadSettings()
        ' A QueueID of 0 or less skips the queue-membership test further down.
        intQueueID = oSettings.QueueID
        oSettings = Nothing

        intRegion = oGlobalSettings.Region
        intAlertUnits = oGlobalSettings.AlertUnits
        blnEnableDead = oGlobalSettings.EnableDead
        ' The default of 10 applies when PageSize is not numeric; numeric values are clamped to
        ' 1..200, so 0 becomes 10 and 500 becomes 200.
        intPageSize = 10

        ' Get the pagesize from the DB.
        If IsNumeric(oGlobalSettings.PageSize) Then
            intPageSize = oGlobalSettings.PageSize
            If intPageSize < 1 Then intPageSize = 10
            If intPageSize > 200 Then intPageSize = 200
        End If

        ' Status 0 matches the "Current" item that Set_Status inserts, and is sent to the
        ' procedure as 100; an order value of 1 means column 1 with SortOrder 0.
        intRecordStatusID = 0
        intOrderByID = 1
        intDirection = 0

        'Get the RecordStatusID & OrderByID. Determine if the page is being
        ' requested for the first time, or has been posted back.
        If Not Page.IsPostBack Then

            'Get the RecordstatusID if it exists.
            If IsNumeric(Request.QueryString("recordstatusid")) Then
                ' Used only on the first request; non-numeric query values are ignored and the
                ' defaults above are kept.
                intRecordStatusID = CInt(Request.QueryString("recordstatusid"))
            End If

            'Get the OrderByID if it exists.
            If IsNumeric(Request.QueryString("orderbyid")) Then
                intOrderByID = CInt(Request.QueryString("orderbyid"))
            End If

        Else

            'Get the Request Status ID hidden value.
            intRecordStatusID = txtRecordStatusID.Value

            'Get the OrderBy hidden vlaue.
            intOrderByID = txtOrderByID.Value

            'Get the intMaxPages hidden vlaue.
            intMaxPages = txtMaxPages.Value

            'Get the current Page Number.
            If IsNumeric(txtPageNum.Value) Then
                ' A non-numeric hidden page number falls back to page 1.
                intPageNum = CInt(txtPageNum.Value)
            Else
                intPageNum = 1
            End If

            'Get the current direction value.
            If IsNumeric(txtDir.Value) Then
                ' The new page is the old page plus this offset, clamped first to intMaxPages and
                ' then to at least 1. For example, page 3 of 3 plus 1 gives 4, which is clamped to
                ' 3, and page 1 minus 1 gives 0, which becomes 1. Because the lower clamp runs
                ' last, a previous page count of 0 still yields page 1.
                intDirection = CInt(txtDir.Value)
            End If

            'Determine the required pagenum.
            intPageNum = intPageNum + intDirection

            'Don't let the new pagenum go higher than the total number of pages.
            If intPageNum > intMaxPages Then intPageNum = intMaxPages

            'Don't let the new pagenum go below 1.
            If intPageNum < 1 Then intPageNum = 1

        End If

        'if declared a works queue, test if the loggedin user has access to this queue.
        If intQueueID > 0 AndAlso oSecurityCheck.IsQueueMember(intQueueID) = False Then
            ' Runs after the state is read and before any data is loaded, so a user outside the
            ' queue never reaches the query; this path is relative to the page's own folder.
            Response.Redirect("../../denied.aspx")
        End If

        'Store status info in the hidden controls, so that their values can be  
        'retrieved on postback.
        txtRecordStatusID.Value = intRecordStatusID.ToString()
        ' Filter and sort are stored now so paging postbacks keep them; the page number and page
        ' count are stored later, after the query has counted the records.
        txtOrderByID.Value = intOrderByID.ToString()

        'This page displays trips:
        'Get active Visual Alerts from tbl_VisualAlerts where QueueID = this.frdQueueID.
        'NOTE: Can be multiple rows if we display trips from different queues.
        If IsNumeric(intQueueID) Then

            ' intQueueID is an Integer, so the IsNumeric test always passes and alerts are loaded
            ' for whatever queue ID was read, including 0.
            oVisualAlerts.QueueID = intQueueID
            oVisualAlerts.GetVisualAlerts()
            ' Thresholds are stored as text so CheckRecord can test them with IsNumeric, and a
            ' slot with an empty colour is skipped there.
            strAlerts(1, 1) = oVisualAlerts.Alert1.ToString()
            strAlerts(1, 2) = oVisualAlerts.Alert1Colour
            strAlerts(2, 1) = oVisualAlerts.Alert2.ToString()
            strAlerts(2, 2) = oVisualAlerts.Alert2Colour
            strAlerts(3, 1) = oVisualAlerts.Alert3.ToString()
            strAlerts(3, 2) = oVisualAlerts.Alert3Colour
            strAlerts(4, 1) = oVisualAlerts.Alert4.ToString()
            strAlerts(4, 2) = oVisualAlerts.Alert4Colour
            strAlerts(5, 1) = oVisualAlerts.Alert5.ToString()
            strAlerts(5, 2) = oVisualAlerts.Alert5Colour
            strAlerts(6, 1) = oVisualAlerts.Alert6.ToString()
            strAlerts(6, 2) = oVisualAlerts.Alert6Colour
            strAlerts(7, 1) = oVisualAlerts.Alert7.ToString()
            strAlerts(7, 2) = oVisualAlerts.Alert7Colour
            strAlerts(8, 1) = oVisualAlerts.Alert8.ToString()
            strAlerts(8, 2) = oVisualAlerts.Alert8Colour
            strAlerts(9, 1) = oVisualAlerts.Alert9.ToString()
            strAlerts(9, 2) = oVisualAlerts.Alert9Colour
            strAlerts(10, 1) = oVisualAlerts.Alert10.ToString()
            strAlerts(10, 2) = oVisualAlerts.Alert10Colour

        End If
        '================================================================================


        '================================================================================
        ' Show all records in DB table.
        '================================================================================
        Show_Records_By_Page(intRecordStatusID, intOrderByID, intPageNum, intPageSize, intTotalRecords)

        ' Calculate the total number of pages required.
        intMaxPages = Ceiling(intTotalRecords / intPageSize)

        ' The "/" operator divides as a Double, so 23 records at 10 per page gives 2.3, which
        ' Ceiling raises to 3 pages. With 0 records the result is 0 pages, so the page number
        ' shows 0 and the grid is hidden behind a message.
        If intMaxPages = 0 Then
            intPageNum = 0
            ltSysMsg.Text = "<br />&nbsp;<b>No Records To Display</b>"
            dgRecords.Visible = False
        Else
            ltSysMsg.Text = String.Empty
            dgRecords.Visible = True
        End If

        lblPageNum.Text = intPageNum.ToString
        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString
        ' These hidden fields, together with txtDir, carry the paging state into the next
        ' postback's Page_Load.
        txtPageNum.Value = intPageNum.ToString
        txtMaxPages.Value = intMaxPages.ToString
        ' Client script is expected to set txtDir before posting a page move; clearing it here
        ' stops a later postback from moving the page again.
        txtDir.Value = "0"

        ' Page.DataBind evaluates data-binding expressions on the page and all its child controls,
        ' including the grid.
        Me.Page.DataBind()
        '================================================================================


        '================================================================================
        ' Fill the lstStatus object with values selected from
        ' tbl_ActionStatus, highlighting the value passed in the intListValue parameter.
        '================================================================================
        Set_Status(intRecordStatusID)
        '================================================================================


    End Sub
#End Region


    '================================================================================
    ' Page-level function routines (in alphabetical order).
    '================================================================================
#Region "Page-level Functions"

    '-------------------------------------------------------------------------------
    ' Show All Records In Execution Order.
    '-------------------------------------------------------------------------------
    Public Function Show_Records_By_Page(ByVal intRecordStatusID As Integer, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean

        '--------------------------------------------------
        ' Declare and set function-level variables.
        '--------------------------------------------------
        Dim strSortableColumn(11) As Integer
        ' Slot 0 of strSortableColumn is never used; slots 1 to 11 hold the value each column's
        ' header link passes to cmdSort.
        Dim dbCmd As DbCommand
        Dim dbApp As New SqlDatabase(strConnect)
        Dim dsApp As New DataSet
        Dim intLoop As Integer = 0
        Dim intNewDirection As Integer = 0
        '--------------------------------------------------

        dbCmd = dbApp.GetStoredProcCommand("sp_ST_Get_JMT_By_Page")
        ' The UI status value is mapped to the procedure's ReqStatusID: -1 is sent as 101, 0 as
        ' 100, and any other value unchanged; which rows 100 and 101 select is decided inside the
        ' procedure.
        If intRecordStatusID = -1 Then
            dbApp.AddInParameter(dbCmd, "ReqStatusID", SqlDbType.Int, 101)
        ElseIf intRecordStatusID <> 0 Then
            dbApp.AddInParameter(dbCmd, "ReqStatusID", SqlDbType.Int, intRecordStatusID)
        Else
            dbApp.AddInParameter(dbCmd, "ReqStatusID", SqlDbType.Int, 100)
        End If
        ' The absolute value of intOrderByID is the sort column and its sign is the direction: 4
        ' sends SortBy 4 with SortOrder 0, and -4 sends SortBy 4 with SortOrder 1; 0 sends SortBy
        ' 0 with SortOrder 1.
        dbApp.AddInParameter(dbCmd, "SortBy", SqlDbType.Int, Abs(intOrderByID))
        If intOrderByID > 0 Then
            dbApp.AddInParameter(dbCmd, "SortOrder", SqlDbType.Int, 0)
        Else
            dbApp.AddInParameter(dbCmd, "SortOrder", SqlDbType.Int, 1)
        End If
        ' The procedure returns only the requested page of rows and reports the count of all
        ' matching rows through the TotalRecords output parameter.
        dbApp.AddInParameter(dbCmd, "CurrentPage", SqlDbType.Int, intPageNum)
        dbApp.AddInParameter(dbCmd, "PageSize", SqlDbType.Int, intPageSize)
        dbApp.AddOutParameter(dbCmd, "TotalRecords", SqlDbType.Int, 4)
        dsApp = dbApp.ExecuteDataSet(dbCmd)

        ' The output value is read only after ExecuteDataSet has run the command, and is handed
        ' back to the caller through the ByRef argument.
        intTotalRecords = dbApp.GetParameterValue(dbCmd, "TotalRecords")

        ' Binding here creates one grid item per returned row, and CheckRecord formats each data
        ' row.
        dgRecords.DataSource = dsApp.Tables(0).DefaultView
        dgRecords.DataBind()

        'Determine the Header Order By link NewDirection value.
        'This value simply considers the OrderBy value from the DB request,
        ' and switches it if necessary.
        For intLoop = 1 To 11
            ' The current sort column gets its order value negated so a second click reverses the
            ' sort, and every other column gets its own positive number. With intOrderByID = 3,
            ' column 3 passes -3 and column 5 passes 5; with -3, column 3 passes 3.
            If intLoop = Abs(intOrderByID) Then
                intNewDirection = intOrderByID * -1
            Else
                intNewDirection = intLoop
            End If
            strSortableColumn(intLoop) = intNewDirection
        Next

        ' Header i links to cmdSort with slot i, so the grid's column positions 1 to 11 must stay
        ' in line with the procedure's SortBy numbers; column 0 gets no sort link.
        dgRecords.Columns(1).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & (strSortableColumn(1).ToString) & ");' title='Click to sort'>" & "Trip ID" & "</a>")
        dgRecords.Columns(2).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & (strSortableColumn(2).ToString) & ");' title='Click to sort'>" & "Company" & "</a>")
        dgRecords.Columns(3).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & (strSortableColumn(3).ToString) & ");' title='Click to sort'>" & "Contact" & "</a>")
        dgRecords.Columns(4).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & (strSortableColumn(4).ToString) & ");' title='Click to sort'>" & "State" & "</a>")
        dgRecords.Columns(5).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & (strSortableColumn(5).ToString) & ");' title='Click to sort'>" & "Vehicle Rego" & "</a>")
        dgRecords.Columns(6).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & (strSortableColumn(6).ToString) & ");' title='Click to sort'>" & "Unit Number" & "</a>")
        dgRecords.Columns(7).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & (strSortableColumn(7).ToString) & ");' title='Click to sort'>" & "Status" & "</a>")
        dgRecords.Columns(8).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & (strSortableColumn(8).ToString) & ");' title='Click to sort'>" & "Departure Location / Time" & "</a>")
        dgRecords.Columns(9).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & (strSortableColumn(9).ToString) & ");' title='Click to sort'>" & "Destination Location / Time" & "</a>")
        dgRecords.Columns(10).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & (strSortableColumn(10).ToString) & ");' title='Click to sort'>" & "Due Date" & "</a>")
        dgRecords.Columns(11).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & (strSortableColumn(11).ToString) & ");' title='Click to sort'>" & "Logged" & "</a>")

        ' The command and DataSet are disposed once the grid and headers no longer need them.
        dbCmd.Dispose()
        dbCmd = Nothing
        dsApp.Dispose()
        dsApp = Nothing
        dbApp = Nothing

        Return True

    End Function
#End Region


    '-------------------------------------------------------------------------------
    ' Item DataBound:
    '-------------------------------------------------------------------------------
    Public Sub CheckRecord(ByVal objSender As System.Object, ByVal objArgs As System.Web.UI.WebControls.DataGridItemEventArgs)

        '--------------------------------------------------
        ' Declare and set button-level variables.
        '--------------------------------------------------
        Dim intRowColourLoop, intRowColour, intActionStatusID, intDate1, intDate2, intDiff1, intDiff2 As Integer
        Dim datTemp, datCreatedDate, datDueDate As Date
        ' Only Item and AlternatingItem rows carry a data row, so drvRecord is read only inside
        ' the item-type test below.
        Dim drvRecord As DataRowView = objArgs.Item.DataItem
        Dim strDate, strCreatedDate, strDueDate As String
        Dim oButton As Button
        '--------------------------------------------------

        Dim lblLabel As WebControls.Label

        ' Header, footer and separator items fail this test and are left untouched.
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            strCreatedDate = String.Empty
            strDueDate = String.Empty
            intRowColour = 0
            intDate1 = 0
            intDate2 = 0
            intDiff1 = 0
            intDiff2 = 0
            intActionStatusID = 0

            'Set "Double Click For Details" functionality.
            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & objArgs.Item.DataItem("RecordID") & "', '" & objArgs.Item.DataItem("TripID") & "');"
            ' The record ID and trip ID go into single-quoted JavaScript arguments for the client
            ' click handlers.
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & objArgs.Item.DataItem("RecordID") & "', '" & objArgs.Item.DataItem("TripID") & "');"

            'Get status of the record.
            If Not IsDBNull(drvRecord("ActionStatusID")) Then intActionStatusID = drvRecord("ActionStatusID") Else intActionStatusID = 0

            ' The label is filled only when DepartureTime is not null; the location is
            ' HTML-encoded and shown above the formatted date, and with no location only the date
            ' is shown.
            lblLabel = objArgs.Item.FindControl("lblDeparture")
            If Not IsDBNull(drvRecord("DepartureTime")) Then
                datTemp = drvRecord("DepartureTime")
                Select Case intRegion
                    Case -1
                        strDate = Format(datTemp, "MM/dd/yyyy") & " " & Format(datTemp, "HH:mm:ss")
                    Case -2
                        strDate = Format(datTemp, "dd/MM/yyyy") & " " & Format(datTemp, "HH:mm:ss")
                    Case 1
                        strDate = Format(datTemp, "MM/dd/yyyy") & " " & Format(datTemp, "h:mm:ss tt")
                    Case 2
                        strDate = Format(datTemp, "dd/MM/yyyy") & " " & Format(datTemp, "h:mm:ss tt")
                    Case Else
                        strDate = Format(datTemp, "dd/MM/yyyy") & " " & Format(datTemp, "h:mm:ss tt")
                End Select
                If Not IsDBNull(drvRecord("DepartureLocation")) Then
                    lblLabel.Text = Server.HtmlEncode(CStr(drvRecord("DepartureLocation"))) & "<br />" & strDate
                Else
                    lblLabel.Text = strDate
                End If
            End If

            ' Destination follows the same rules as departure, including the region-based date
            ' layout.
            lblLabel = objArgs.Item.FindControl("lblDestination")
            If Not IsDBNull(drvRecord("DestinationTime")) Then
                datTemp = drvRecord("DestinationTime")
                Select Case intRegion
                    Case -1
                        strDate = Format(datTemp, "MM/dd/yyyy") & " " & Format(datTemp, "HH:mm:ss")
                    Case -2
                        strDate = Format(datTemp, "dd/MM/yyyy") & " " & Format(datTemp, "HH:mm:ss")
                    Case 1
                        strDate = Format(datTemp, "MM/dd/yyyy") & " " & Format(datTemp, "h:mm:ss tt")
                    Case 2
                        strDate = Format(datTemp, "dd/MM/yyyy") & " " & Format(datTemp, "h:mm:ss tt")
                    Case Else
                        strDate = Format(datTemp, "dd/MM/yyyy") & " " & Format(datTemp, "h:mm:ss tt")
                End Select
                If Not IsDBNull(drvRecord("DestinationLocation")) Then
                    lblLabel.Text = Server.HtmlEncode(CStr(drvRecord("DestinationLocation"))) & "<br />" & strDate
                Else
                    lblLabel.Text = strDate
                End If
            End If

            ' If DateEntered is null, datCreatedDate keeps the default Date value, which the
            ' percentage test and the future-date check below still use.
            lblLabel = objArgs.Item.FindControl("LoggedDate")
            If Not IsDBNull(drvRecord("DateEntered")) Then
                datCreatedDate = drvRecord("DateEntered")
                Select Case intRegion
                    Case -1
                        strCreatedDate = Format(datCreatedDate, "MM/dd/yyyy") & "<br />" & Format(datCreatedDate, "HH:mm:ss")
                    Case -2
                        strCreatedDate = Format(datCreatedDate, "dd/MM/yyyy") & "<br />" & Format(datCreatedDate, "HH:mm:ss")
                    Case 1
                        strCreatedDate = Format(datCreatedDate, "MM/dd/yyyy") & "<br />" & Format(datCreatedDate, "h:mm:ss tt")
                    Case 2
                        strCreatedDate = Format(datCreatedDate, "dd/MM/yyyy") & "<br />" & Format(datCreatedDate, "h:mm:ss tt")
                    Case Else
                        strCreatedDate = Format(datCreatedDate, "dd/MM/yyyy") & "<br />" & Format(datCreatedDate, "h:mm:ss tt")
                End Select
                lblLabel.Text = strCreatedDate
            End If

            ' lblLabel keeps pointing at the DueDate label after this lookup, and the Overdue step
            ' below relies on that.
            lblLabel = objArgs.Item.FindControl("DueDate")
            If Not IsDBNull(drvRecord("DueDate")) Then
                ' If DueDate is null, datDueDate keeps the default, earliest Date. The minutes
                ' test and the overdue test then skip the row.
                datDueDate = drvRecord("DueDate")
                Select Case intRegion
                    Case -1
                        strDueDate = Format(datDueDate, "MM/dd/yyyy") & "<br />" & Format(datDueDate, "HH:mm:ss")
                    Case -2
                        strDueDate = Format(datDueDate, "dd/MM/yyyy") & "<br />" & Format(datDueDate, "HH:mm:ss")
                    Case 1
                        strDueDate = Format(datDueDate, "MM/dd/yyyy") & "<br />" & Format(datDueDate, "h:mm:ss tt")
                    Case 2
                        strDueDate = Format(datDueDate, "dd/MM/yyyy") & "<br />" & Format(datDueDate, "h:mm:ss tt")
                    Case Else
                        strDueDate = Format(datDueDate, "dd/MM/yyyy") & "<br />" & Format(datDueDate, "h:mm:ss tt")
                End Select
                lblLabel.Text = strDueDate
            End If

            ' Statuses 1, 6, 7, 8 and 9 are treated as finished: they get no alert colour, no
            ' Overdue mark and no Completed or Duress buttons.
            intRowColour = 0
            'If it is still outstanding, see how close the current date is to the due date.
            If intActionStatusID <> 1 And intActionStatusID <> 6 And intActionStatusID <> 7 And intActionStatusID <> 8 And intActionStatusID <> 9 Then

                'Get the date that we'll test the elapsed time against.
                'This is simply the current system date.

                'Now work downwards until we get a condition match:
                For intRowColourLoop = 10 To 1 Step -1

                    ' The loop runs from slot 10 down to 1 and never exits early, so the
                    ' lowest-numbered matching slot wins. For example, with 30 minutes left and
                    ' slot 2 at 60 and slot 5 at 120, slot 5 matches first and slot 2 then
                    ' overwrites it. Slots with a non-numeric threshold or an empty colour are
                    ' skipped.
                    If IsNumeric(strAlerts(intRowColourLoop, 1)) And strAlerts(intRowColourLoop, 2) <> "" Then

                        intDiff2 = CInt(strAlerts(intRowColourLoop, 1))

                        Select Case intAlertUnits
                            Case 0 ' Minutes

                                ' If the time left before the due date is less than the alert time,
                                ' set the Row Colour.
                                If Not IsDBNull(drvRecord("DueDate")) AndAlso DateDiff(DateInterval.Minute, Date.Now(), datDueDate) < intDiff2 Then
                                    ' The minute difference from now to the due date turns
                                    ' negative once the trip is overdue, so an overdue trip
                                    ' matches every threshold greater than that negative value.
                                    intRowColour = intRowColourLoop
                                End If

                            Case 1 ' Percentage

                                ' Get the percentage of the allowed time that has elapsed.

                                ' Calculate the total time allowed.
                                ' For this we get the total time difference in minutes between
                                ' the two dates (datCreatedDate, datDueDate).
                                intDate1 = DateDiff(DateInterval.Minute, datCreatedDate, datDueDate)

                                ' Calculate the time elapsed, in minutes, as the difference between
                                ' the datCreatedDate and today's date.
                                intDate2 = DateDiff(DateInterval.Minute, datCreatedDate, Date.Now())

                                intDiff1 = 0

                                ' If the logged time and due time fall in the same minute the
                                ' allowed span is 0, and this guard keeps the percentage at 0
                                ' instead of dividing by zero; Abs turns negative spans positive.
                                If intDate1 <> 0 Then
                                    intDiff1 = Abs(((intDate2 / intDate1) * 100))
                                End If

                                'If the (NEW) percentage is greater than the alert percentage, set the Row Colour.
                                If intDiff1 > intDiff2 Then
                                    intRowColour = intRowColourLoop
                                End If

                        End Select

                    End If

                Next

                ' A logged date later than now clears any colour chosen above.
                If DateDiff(DateInterval.Minute, datCreatedDate, Date.Now()) < 0 Then
                    intRowColour = 0
                End If

                ' Only a matched slot writes a background colour, using the colour text from
                ' column 2 of strAlerts.
                If intRowColour <> 0 Then
                    'The start of the style string will be empty if no colour applied, so
                    ' an extra semicolon in this case will break the style attribute (semicolon separated attribute list).
                    If objArgs.Item.Attributes("style") = "" Then
                        objArgs.Item.Attributes("style") = objArgs.Item.Attributes("style") & "background-color: " & strAlerts(intRowColour, 2) & ";"
                    Else
                        objArgs.Item.Attributes("style") = objArgs.Item.Attributes("style") & ";background-color: " & strAlerts(intRowColour, 2) & ";"
                    End If
                End If
            End If

            'Set mandatory workflow features:
            If Not IsDBNull(drvRecord("DueDate")) AndAlso DateDiff(DateInterval.Minute, Date.Now(), datDueDate) < 0 And intActionStatusID <> 1 And intActionStatusID <> 6 And intActionStatusID <> 7 And intActionStatusID <> 8 And intActionStatusID <> 9 Then
                ' This overwrites the DueDate label set earlier: an open trip whose due time has
                ' passed gets a red Overdue line under the date, and otherwise the plain date text
                ' is written back, which is empty when DueDate is null.
                lblLabel.Text = strDueDate & "<br /><b><font color=""#FF0000"">Overdue</font></b>"
            Else
                lblLabel.Text = strDueDate
            End If

            ' In VB, comparison binds tighter than Not, so each "Not intActionStatusID = n" reads
            ' as "intActionStatusID <> n"; the button is shown only for open statuses and calls
            ' the client script with the record and trip IDs.
            oButton = objArgs.Item.FindControl("btnCompleted")
            If Not intActionStatusID = 1 And Not intActionStatusID = 6 And Not intActionStatusID = 7 And Not intActionStatusID = 8 And Not intActionStatusID = 9 Then
                oButton.Visible = True
                oButton.Attributes.Add("onclick", "cmdMarkAsCompleted('" & objArgs.Item.DataItem("RecordID") & "', '" & objArgs.Item.DataItem("TripID") & "');")
            Else
                oButton.Visible = False
            End If

            ' The Duress button follows the same open-status rule and argument pattern as the
            ' Completed button.
            oButton = objArgs.Item.FindControl("btnDuress")
            If Not intActionStatusID = 1 And Not intActionStatusID = 6 And Not intActionStatusID = 7 And Not intActionStatusID = 8 And Not intActionStatusID = 9 Then
                oButton.Visible = True
                oButton.Attributes.Add("onclick", "cmdMarkAsDuress('" & objArgs.Item.DataItem("RecordID") & "', '" & objArgs.Item.DataItem("TripID") & "');")
            Else
                oButton.Visible = False
            End If

        End If

    End Sub

    '-------------------------------------------------------------------------------
    ' Set Status.
    '-------------------------------------------------------------------------------
    Public Function Set_Status(ByVal intListValue As Integer) As Boolean

        '--------------------------------------------------
        ' Declare and set function-level variables.
        '--------------------------------------------------
        Dim intSelectedOptionID As Integer = 0
        ' The status list is rebuilt from tbl_ActionStatus on every request, sorted by status
        ' name.
        Dim dbApp As New SqlDatabase(strConnect)
        '--------------------------------------------------

        strSQL = "SELECT ActionStatusID, ActionStatus FROM tbl_ActionStatus ORDER BY ActionStatus"

        Dim dsApp As DataSet
        dsApp = New DataSet

        dsApp = dbApp.ExecuteDataSet(CommandType.Text, strSQL)

        lstStatus.DataSource = dsApp.Tables(0).DefaultView
        lstStatus.DataValueField = "ActionStatusID"
        lstStatus.DataTextField = "ActionStatus"
        lstStatus.DataBind()

        ' "Current" with value 0 is inserted at the top, matching the default status 0 that the
        ' stored procedure call maps to 100.
        lstStatus.Items.Insert(0, New ListItem("Current", "0"))

        ' FindByValue returns Nothing when no item has the value, and IndexOf(Nothing) returns -1,
        ' so an unmatched value such as -1 leaves the selection unchanged.
        intSelectedOptionID = lstStatus.Items.IndexOf(lstStatus.Items.FindByValue(intListValue.ToString))

        If intSelectedOptionID <> -1 Then
            lstStatus.SelectedIndex = intSelectedOptionID
        End If

        ' The DataSet is disposed once the list has been bound.
        dsApp.Dispose()
        dsApp = Nothing
        dbApp = Nothing
        Return True

    End Function

End Class
