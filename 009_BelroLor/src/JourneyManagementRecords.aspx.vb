' Shows journey management records in a paged, sortable grid and colours rows by traffic-light
' alert thresholds. Page_Load checks the login and queue membership and reads the settings. It
' then takes the status filter, sort and page from the query string on the first request, or from
' hidden fields on a postback. It loads the alert thresholds into strAlerts and calls
' Show_Records_By_Page to query and bind the grid, then writes the paging state back to the hidden
' fields and fills the status list through Set_Status. CheckRecord formats each grid row using
' intRegion, intAlertUnits and strAlerts, so Page_Load must set these before any binding happens.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.SqlClient

Public Class JourneyManagementRecords : Inherits System.Web.UI.Page

#Region "Fields"

    ''' <summary>
    ''' Shared query text, set and used by Set_Status.
    ''' </summary>
    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Read once when the page object is built. The two query methods here use it, while the helper
    ''' objects get oGlobalSettings.ConnectionString instead.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString

    ''' <summary>
    ''' Region code that picks the date and time layout in CheckRecord.
    ''' </summary>
    Private intRegion As Integer = 0
    ''' <summary>
    ''' Alert unit mode read by CheckRecord: 0 compares minutes left until the due date, 1 compares
    ''' the percentage of the logged-to-due span that has elapsed.
    ''' </summary>
    Private intAlertUnits As Integer = 0
    Private blnEnableDead As Boolean = False

    ''' <summary>
    ''' Paging state. intMaxPages and intPageNum come back from hidden fields on a postback, and
    ''' intPageNum is 1-based, except that it is 0 when there are no records.
    ''' </summary>
    Private intMaxPages As Integer = 0
    Private intPageSize As Integer = 0
    Private intPageNum As Integer = 1
    Private intTotalRecords As Integer = 0
    Private intDirection As Integer = 0

    Public oUtils1 As New AlreRen.belroLor.Library.utils1
    Public oVisualAlerts As New AlreRen.belroLor.Library.VisualAlerts

    ''' <summary>
    ''' Only rows 1 to 10 are filled. Column 1 holds the threshold as text and column 2 holds the
    ''' row colour for that alert level.
    ''' </summary>
    Dim strAlerts(10, 2) As String

    Dim oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

#End Region

    ''' <summary>
    ''' The order of steps matters: security and settings first, then paging state, alert
    ''' thresholds, the record query, page counts, and finally the status list.
    ''' </summary>
    Protected Sub Page_Load(Sender As Object, E As EventArgs) Handles Me.Load

        Dim intRecordStatusID As Integer
        Dim intOrderByID As Integer

        Dim intUserID As Integer = 0
        Dim intQueueID As Integer = 0

        intRecordStatusID = 0
        intOrderByID = 0

        '//Connection String
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString
        oVisualAlerts.ConnectionString = oGlobalSettings.ConnectionString

        '//Make Sure User Is Logged In
        If oSecurityCheck.RunCheck = True Then

            intUserID = oSecurityCheck.UserID

        Else

            intUserID = -1

            Response.Redirect("denied.aspx")

        End If

        '//Get Queue Membership
        Dim oJourneyManagementSettings As New ST_JourneyManagementSettings

        ' The queue ID from these settings controls the membership check and the visual alert
        ' lookup.
        Call oJourneyManagementSettings.LoadSettings()

        intQueueID = oJourneyManagementSettings.QueueID

        oJourneyManagementSettings = Nothing

        intRegion = oGlobalSettings.Region
        intAlertUnits = oGlobalSettings.AlertUnits
        blnEnableDead = oGlobalSettings.EnableDead

        ' Page size defaults to 10 and is clamped to between 1 and 200. For example, a setting of
        ' 0 becomes 10 and a setting of 500 becomes 200.
        intPageSize = 10
        If Not IsNumeric(oGlobalSettings.PageSize) = False Then
            intPageSize = oGlobalSettings.PageSize
            If intPageSize < 1 Then intPageSize = 10
            If intPageSize > 200 Then intPageSize = 200
        End If

        ' Defaults are all statuses (0), sort by column 1 ascending (positive 1), and no page
        ' movement.
        intRecordStatusID = 0
        intOrderByID = 1
        intDirection = 0

        ' On the first request the filter and sort can come from the query string. On a postback
        ' they come from the hidden fields written at the end of the previous load.
        If Not Page.IsPostBack Then

            If IsNumeric(Request.QueryString("recordstatusid")) Then
                intRecordStatusID = Request.QueryString("recordstatusid")
            End If

            If IsNumeric(Request.QueryString("orderbyid")) Then
                intOrderByID = Request.QueryString("orderbyid")
            End If

        Else

            ' Implicit conversion from the hidden field text. These fields always hold numbers
            ' written by this page.
            intRecordStatusID = txtRecordStatusID.Value
            intOrderByID = txtOrderByID.Value

            intMaxPages = CInt(txtMaxPages.Value)

            If IsNumeric(txtPageNum.Value) Then
                intPageNum = CInt(txtPageNum.Value)
            Else
                intPageNum = 1
            End If

            If IsNumeric(txtDir.Value) Then
                intDirection = CInt(txtDir.Value)
            End If

            ' The direction is -1, 0 or +1 from the pager buttons. The result is clamped to the
            ' last known page count. When that count is 0, the page ends as 1.
            intPageNum = intPageNum + intDirection

            ' Example: page 3 of 3 with direction +1 gives 4, which is clamped back to 3.
            If intPageNum > intMaxPages Then intPageNum = intMaxPages
            If intPageNum < 1 Then intPageNum = 1

        End If

        ' The membership check is made only when the settings give a positive queue ID.
        If intQueueID > 0 Then

            If Not oSecurityCheck.IsQueueMember(intQueueID) Then
                '//Not A Member Of This Queue
                Response.Redirect("../../denied.aspx")
            End If

        End If

        ' Persisted so that the next postback restores the same filter and sort.
        txtRecordStatusID.Value = intRecordStatusID.ToString
        txtOrderByID.Value = intOrderByID.ToString

        If IsNumeric(intQueueID) Then

            '//Get Visual Alerts
            oVisualAlerts.QueueID = intQueueID
            ' Fetches all ten thresholds and colours for the queue, which CheckRecord then reads
            ' from strAlerts for every row.
            oVisualAlerts.GetVisualAlerts()

            strAlerts(1, 1) = oVisualAlerts.Alert1.ToString
            strAlerts(1, 2) = oVisualAlerts.Alert1Colour
            strAlerts(2, 1) = oVisualAlerts.Alert2.ToString
            strAlerts(2, 2) = oVisualAlerts.Alert2Colour
            strAlerts(3, 1) = oVisualAlerts.Alert3.ToString
            strAlerts(3, 2) = oVisualAlerts.Alert3Colour
            strAlerts(4, 1) = oVisualAlerts.Alert4.ToString
            strAlerts(4, 2) = oVisualAlerts.Alert4Colour
            strAlerts(5, 1) = oVisualAlerts.Alert5.ToString
            strAlerts(5, 2) = oVisualAlerts.Alert5Colour
            strAlerts(6, 1) = oVisualAlerts.Alert6.ToString
            strAlerts(6, 2) = oVisualAlerts.Alert6Colour
            strAlerts(7, 1) = oVisualAlerts.Alert7.ToString
            strAlerts(7, 2) = oVisualAlerts.Alert7Colour
            strAlerts(8, 1) = oVisualAlerts.Alert8.ToString
            strAlerts(8, 2) = oVisualAlerts.Alert8Colour
            strAlerts(9, 1) = oVisualAlerts.Alert9.ToString
            strAlerts(9, 2) = oVisualAlerts.Alert9Colour
            strAlerts(10, 1) = oVisualAlerts.Alert10.ToString
            strAlerts(10, 2) = oVisualAlerts.Alert10Colour

        End If


        '//Load Record Details
        Show_Records_By_Page(intRecordStatusID, intOrderByID, intPageNum, intPageSize, intTotalRecords)

        ' The division is floating point, so the ceiling rounds partial pages up: 25 records at 10
        ' per page gives 2.5, which becomes 3 pages. Zero records gives 0 pages, and the page
        ' number is then shown as 0.
        intMaxPages = Math.Ceiling(intTotalRecords / intPageSize)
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

        ' Written back so the next postback can apply the pager direction and clamp against this
        ' page count.
        txtPageNum.Value = intPageNum.ToString
        txtMaxPages.Value = intMaxPages.ToString

        ' Reset so that a postback not caused by the pager does not move the page again.
        txtDir.Value = "0"

        '//Databind
        Page.DataBind()

        ' Runs after Page.DataBind so the status list binding and its selection are set last and
        ' match the current filter.
        Call Set_Status(intRecordStatusID)

    End Sub


    ''' <summary>
    ''' Runs the paging stored procedure with the filter, sort, page and page size, binds the result
    ''' to dgRecords, and returns the total row count through intTotalRecords. It also rebuilds the
    ''' sortable column headers. It returns True whenever it completes.
    ''' </summary>
    Public Function Show_Records_By_Page(intRecordStatusID As Integer, intOrderByID As Integer, intPageNum As Integer, intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean

        Dim i As Integer = 0
        Dim intCnt As Integer = 0

        Dim intColNum(10) As Integer

        Dim oDatabase As SqlDatabase
        Dim oCommand As System.Data.Common.DbCommand

        '//Open Connection
        oDatabase = New SqlDatabase(strConnect)

        Dim oDataSet As New DataSet

        oCommand = oDatabase.GetStoredProcCommand("sp_ST_Get_JMR_By_Page")

        ' Maps the filter to the procedure's status parameter: -1 sends 101, 0 sends 100, and any
        ' other value is passed through unchanged.
        If intRecordStatusID = -1 Then
            oDatabase.AddInParameter(oCommand, "ReqStatusID", SqlDbType.Int, 101)
        Else
            If Not intRecordStatusID = 0 Then
                oDatabase.AddInParameter(oCommand, "ReqStatusID", SqlDbType.Int, intRecordStatusID)
            Else
                oDatabase.AddInParameter(oCommand, "ReqStatusID", SqlDbType.Int, 100)
            End If
        End If


        ' The sort code carries the column in its magnitude and the direction in its sign. For
        ' example, -3 sends SortBy 3 with SortOrder 1 (descending).
        oDatabase.AddInParameter(oCommand, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))

        If intOrderByID > 0 Then
            '//ASC
            oDatabase.AddInParameter(oCommand, "SortOrder", SqlDbType.Int, 0)
        Else
            '//DESC
            oDatabase.AddInParameter(oCommand, "SortOrder", SqlDbType.Int, 1)
        End If

        oDatabase.AddInParameter(oCommand, "CurrentPage", SqlDbType.Int, intPageNum)
        oDatabase.AddInParameter(oCommand, "PageSize", SqlDbType.Int, intPageSize)

        oDatabase.AddOutParameter(oCommand, "TotalRecords", SqlDbType.Int, 4)

        oDataSet = oDatabase.ExecuteDataSet(oCommand)

        ' The output total is read after the data set has been fully filled by ExecuteDataSet.
        intTotalRecords = CInt(oDatabase.GetParameterValue(oCommand, "TotalRecords"))

        dgRecords.DataSource = oDataSet.Tables(0).DefaultView
        dgRecords.DataBind()

        ' Builds the code each header link sends. The column currently sorted gets its code
        ' negated, so clicking it reverses the order; every other column gets its positive index.
        ' For example, with intOrderByID 3, column 3 sends -3; with -3, it sends 3.
        For i = 1 To 10

            If i = Math.Abs(intOrderByID) Then

                '//Invert Column Sort
                intCnt = (intOrderByID * -1)

            Else

                '//Keep Current Column Sort
                intCnt = i

            End If

            intColNum(i) = intCnt

        Next

        ' Headers are set after DataBind. Each one calls the client function cmdSort with that
        ' column's code, which the next request receives as the order-by value.
        dgRecords.Columns(1).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColNum(1).ToString & ");' title='Click to sort'>Journey ID</a>")
        dgRecords.Columns(2).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColNum(2).ToString & ");' title='Click to sort'>Company</a>")
        dgRecords.Columns(3).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColNum(3).ToString & ");' title='Click to sort'>Contact</a>")
        dgRecords.Columns(4).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColNum(4).ToString & ");' title='Click to sort'>State</a>")
        dgRecords.Columns(5).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColNum(5).ToString & ");' title='Click to sort'>Vehicle Rego</a>")
        dgRecords.Columns(6).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColNum(6).ToString & ");' title='Click to sort'>Unit Number</a>")
        dgRecords.Columns(7).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColNum(7).ToString & ");' title='Click to sort'>Status</a>")
        dgRecords.Columns(8).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColNum(8).ToString & ");' title='Click to sort'>Due Date</a>")
        dgRecords.Columns(9).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColNum(9).ToString & ");' title='Click to sort'>Logged</a>")

        '//Tidy Up
        oCommand.Dispose()
        oCommand = Nothing

        oDataSet.Dispose()
        oDataSet = Nothing

        oDatabase = Nothing

        Return True

    End Function


    ''' <summary>
    ''' Formats each data row: click handlers, logged and due dates, the alert background colour,
    ''' the overdue text, the task icon and the cancel button. Header, footer and other item types
    ''' are skipped.
    ''' </summary>
    Sub CheckRecord(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)

        Dim dtLogged As DateTime
        Dim dtDueDate As DateTime

        Dim oCmdCancel As System.Web.UI.WebControls.Button
        Dim oImage As Image
        Dim oLabel As Label

        If objArgs.Item.ItemType = ListItemType.Item Or _
            objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            Dim DataItem As DataRowView = CType(objArgs.Item.DataItem, DataRowView)
            Dim i As Integer
            Dim intStatusID As Integer = 0
            Dim intWarning As Integer = 0
            Dim intThreshold As Integer = 0
            Dim intTimeSpan As Integer = 0
            Dim intTimeSinceLogged As Integer = 0
            Dim intProgress As Integer = 0
            Dim intStatus As Integer = 0
            Dim strDueDate As String = String.Empty
            Dim strLogged As String = String.Empty
            Dim strStatus As String = String.Empty

            Dim blnAppendAlert As Boolean = False

            ' Passes the row's RecordID to client-side click and double-click handlers.
            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & objArgs.Item.DataItem("RecordID") & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & objArgs.Item.DataItem("RecordID") & "');"

            ' A null status is treated as 0, which allows alert checks and shows the cancel
            ' button.
            If Not IsDBNull(DataItem.Item("CallStatusID")) Then
                intStatusID = DataItem.Item("CallStatusID")
            Else
                intStatusID = 0
            End If

            oLabel = objArgs.Item.FindControl("LoggedDate")
            If Not IsDBNull(DataItem.Item("DateEntered")) Then

                dtLogged = DataItem.Item("DateEntered")

                ' A negative region gives a 24-hour time and a positive one gives 12-hour time
                ' with AM/PM. Regions 1 and -1 put the month first. Every other value, including
                ' Case Else, puts the day first.
                Select Case intRegion
                    Case -1 '//usa
                        strLogged = Format(dtLogged, "MM/dd/yyyy") & "<br />" & Format(dtLogged, "HH:mm:ss")
                    Case -2 '//asia pacific
                        strLogged = Format(dtLogged, "dd/MM/yyyy") & "<br />" & Format(dtLogged, "HH:mm:ss")
                    Case 1 '//usa
                        strLogged = Format(dtLogged, "MM/dd/yyyy") & "<br />" & Format(dtLogged, "h:mm:ss tt")
                    Case 2 '//asia pacific
                        strLogged = Format(dtLogged, "dd/MM/yyyy") & "<br />" & Format(dtLogged, "h:mm:ss tt")
                    Case Else
                        strLogged = Format(dtLogged, "dd/MM/yyyy") & "<br />" & Format(dtLogged, "h:mm:ss tt")
                End Select

                oLabel.Text = strLogged
            End If

            ' oLabel now points to the DueDate label, which the overdue text further down
            ' overwrites.
            oLabel = objArgs.Item.FindControl("DueDate")
            If Not IsDBNull(DataItem.Item("DueDate")) Then

                dtDueDate = DataItem.Item("DueDate")

                Select Case intRegion
                    Case -1 '//usa
                        strDueDate = Format(dtDueDate, "MM/dd/yyyy") & "<br />" & Format(dtDueDate, "HH:mm:ss")
                    Case -2 '//asia pacific
                        strDueDate = Format(dtDueDate, "dd/MM/yyyy") & "<br />" & Format(dtDueDate, "HH:mm:ss")
                    Case 1 '//usa
                        strDueDate = Format(dtDueDate, "MM/dd/yyyy") & "<br />" & Format(dtDueDate, "h:mm:ss tt")
                    Case 2 '//asia pacific
                        strDueDate = Format(dtDueDate, "dd/MM/yyyy") & "<br />" & Format(dtDueDate, "h:mm:ss tt")
                    Case Else
                        strDueDate = Format(dtDueDate, "dd/MM/yyyy") & "<br />" & Format(dtDueDate, "h:mm:ss tt")
                End Select

                oLabel.Text = strDueDate

            End If

            intStatus = 0

            '//Check For No Alerts
            If intStatusID = 3 Or intStatusID = 6 Or intStatusID = 8 Or intStatusID = 9 Then
                '//Do Not Do Alerts Checks
            Else

                ' Counts down from 10 and overwrites intStatus at each threshold reached, so the
                ' lowest-numbered reached alert wins. For example, if alerts 2 and 5 are both
                ' reached, the row uses alert 2.
                For i = 10 To 1 Step -1

                    ' An alert level is skipped unless it has a numeric threshold and a non-empty
                    ' colour.
                    If IsNumeric(strAlerts(i, 1)) And Not strAlerts(i, 2) = "" Then

                        intThreshold = CInt(strAlerts(i, 1))

                        Select Case intAlertUnits
                            Case 0 '//Minutes

                                ' Reached when fewer minutes than the threshold remain until the
                                ' due date. For example, with a threshold of 30, a due time 20
                                ' minutes away is reached, and so is a due time already past. A
                                ' null due date never reaches it.
                                If IsDBNull(DataItem.Item("DueDate")) OrElse DateDiff(DateInterval.Minute, DateTime.Now, dtDueDate) >= intThreshold Then

                                    '//No Action - Alert Threshold Has Not Been Reached

                                Else

                                    '//Alert Threshold Has Been Reached
                                    intStatus = i

                                End If

                            Case 1 '//Percentage

                                '//Calculate Timespan
                                intTimeSpan = DateDiff(DateInterval.Minute, dtLogged, dtDueDate)

                                '//Calculate Time That Has Elapsed
                                intTimeSinceLogged = DateDiff(DateInterval.Minute, dtLogged, DateTime.Now)

                                '//Set ProgressBar As Percentage
                                intProgress = 0
                                If Not intTimeSpan = 0 Then
                                    ' Example: logged at 10:00, due at 12:00 (120 minutes), and
                                    ' now 11:30 (90 minutes elapsed) gives 75%. A threshold of 70
                                    ' is reached, because the test is strictly greater than. A
                                    ' zero span leaves the progress at 0.
                                    intProgress = CInt(Math.Abs((intTimeSinceLogged / intTimeSpan) * 100))
                                End If

                                If intProgress > intThreshold Then

                                    '//Append Alert To Status Text
                                    intStatus = i

                                End If

                        End Select

                    End If

                Next

                '//No Alert If Logged Date Is In The Future
                If DateDiff(DateInterval.Minute, dtLogged, DateTime.Now) < 0 Then
                    ' A logged date in the future cancels any alert colour for the row.
                    intStatus = 0
                End If

                '//Change Row Colour Based On Traffic Light Settings If No Task Routine
                If Not intStatus = 0 Then
                    ' Appends to any existing inline style rather than replacing it.
                    objArgs.Item.Attributes("style") = objArgs.Item.Attributes("style") & ";background-color: " & strAlerts(intStatus, 2) & ";"
                End If

            End If

            '//Add Overdue Prefix To Text If Overdue
            If Not IsDBNull(DataItem.Item("DueDate")) AndAlso DateDiff(DateInterval.Minute, DateTime.Now, dtDueDate) < 0 And Not intStatusID = 3 And Not intStatusID = 5 And Not intStatusID = 6 Then
                oLabel.Text = strDueDate & "<br /><b><font color=""#FF0000"">Overdue</font></b>"
            Else

                ' Status 5 shows the due date struck through instead of the overdue text.
                If intStatusID = 5 Then
                    oLabel.Text = "<s>" & strDueDate & "</s><br /><b><font color=""#0000FF"">" & strStatus & "</font></b>"
                Else
                    oLabel.Text = strDueDate
                End If

            End If

            oImage = objArgs.Item.FindControl("imgActions")
            ' The task icon is shown only when NumActions is present and non-zero, and its
            ' alternate text carries the count.
            If Not IsDBNull(DataItem.Item("NumActions")) Then
                If Not CInt(DataItem.Item("NumActions")) = 0 Then
                    oImage.ImageUrl = "../../images/task1.gif"
                    oImage.AlternateText = "Tasks (" & CStr(DataItem.Item("NumActions")) & ")"
                Else
                    oImage.Visible = False
                End If
            Else
                oImage.Visible = False
            End If

            oCmdCancel = objArgs.Item.FindControl("btnCancel")
            ' The cancel button's client handler gets the RecordID, and the button is shown only
            ' for statuses outside 3, 6, 8 and 9.
            If Not intStatusID = 3 And Not intStatusID = 6 And Not intStatusID = 8 And Not intStatusID = 9 Then
                oCmdCancel.Visible = True
                oCmdCancel.Attributes.Add("onclick", "cmdCancelJourney('" & objArgs.Item.DataItem("RecordID") & "');")
            Else
                oCmdCancel.Visible = False
            End If

        End If


    End Sub


    ''' <summary>
    ''' Fills lstStatus from tbl_CallStatus, sorted by title, puts a Current entry first, and
    ''' selects the entry whose value matches intListValue. When no entry matches, for example -1,
    ''' the selection is left unchanged. It returns True whenever it completes.
    ''' </summary>
    Public Function Set_Status(intListValue As Integer) As Boolean

        Dim i As Integer = 0

        Dim oDatabase As SqlDatabase

        '//Open Connection
        oDatabase = New SqlDatabase(strConnect)

        strSQL = "SELECT CallStatusID, CallStatusTitle FROM tbl_CallStatus ORDER BY CallStatusTitle"

        Dim oDataSet As New DataSet

        oDataSet = oDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        lstStatus.DataSource = oDataSet.Tables(0).DefaultView

        lstStatus.DataValueField = "CallStatusID"
        lstStatus.DataTextField = "CallStatusTitle"
        lstStatus.DataBind()

        ' Value 0 matches the default filter, which Show_Records_By_Page sends to the procedure as
        ' 100.
        lstStatus.Items.Insert(0, New ListItem("Current", "0"))

        i = lstStatus.Items.IndexOf(lstStatus.Items.FindByValue(intListValue.ToString))

        If Not i = -1 Then
            lstStatus.SelectedIndex = i
        End If

        '//Tidy Up
        oDataSet.Dispose()
        oDataSet = Nothing

        oDatabase = Nothing

        Return True

    End Function

End Class
