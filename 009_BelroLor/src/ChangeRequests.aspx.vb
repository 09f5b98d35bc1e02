' Builds a paged, sortable list of change requests and handles list-level actions: unlocking a
' row, marking its audit emails as read, and bulk moving matching requests to the dead or closed
' status. Page_Load checks access and licensing, then restores the filter state. On first load
' that state comes from the query string; on postback it comes from hidden fields. It then runs
' any pending actions, queries one page through a stored procedure and writes the state back into
' the hidden fields for the next round trip. CheckChangeRequest formats each bound grid row and
' colours it against the shared strAlerts thresholds. The bulk methods report what they did by
' overwriting their own trigger field with an HTML summary.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common
Imports System.Net.Mail

Imports AlreRen.belroLor.Library

Partial Class ChangeRequests
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Shared scratch buffer for ad-hoc SQL text. Each data method overwrites it before use, so no
    ''' method can rely on a value left by another.
    ''' </summary>
    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Connection string for every SqlDatabase created in this page. The helper objects are given
    ''' oGlobalSettings.ConnectionString in Page_Load instead.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString 
    Dim intRegion As Integer = 0
    ''' <summary>
    ''' Chooses how CheckChangeRequest reads each alert threshold. 0 compares the threshold with the
    ''' minutes left until the due date. 1 compares it with the percentage of the entered-to-due
    ''' span that has already passed.
    ''' </summary>
    Dim intAlertUnits As Integer = 0
    Dim blnEnableDead As Boolean = False
    Dim strVIPTag As String = String.Empty
    Dim strVIPColor As String = String.Empty
    ''' <summary>
    ''' On postback this holds the page count from the previous response and is used to clamp the
    ''' requested page. It is then recomputed from the new total after the query runs.
    ''' </summary>
    Dim intMaxPages As Integer = 0
    Dim intPageSize As Integer = 0
    ''' <summary>
    ''' One-based page number sent to the stored procedure. It is set to 0 only when the result has
    ''' no pages.
    ''' </summary>
    Dim intPageNum As Integer = 1
    Dim intTotalRecords As Integer = 0
    ''' <summary>
    ''' Page step posted from the browser in txtDir and added to the selected page. Page_Load resets
    ''' txtDir to "0" so the step is applied only once.
    ''' </summary>
    Dim intDirection As Integer = 0
    ''' <summary>
    ''' Only ever set to False in this file, so column 0 of the grid is hidden whenever rows are
    ''' shown.
    ''' </summary>
    Dim blnShowChangeRequestTools As Boolean = False
    Dim blnShowPriorityLabel As Boolean = False
    Dim strGeoLocation As String = String.Empty
    Public oUtils1 As New utils1
    Public oVisualAlerts As New VisualAlerts
    ''' <summary>
    ''' Alert table indexed 1 to 10, with index 0 unused. Column 1 holds a numeric threshold as text
    ''' and column 2 holds a CSS colour. A level counts only when both are filled.
    ''' </summary>
    Dim strAlerts(10, 2) As String
    ''' <summary>
    ''' True when no queue is selected. In that case alerts are loaded per row from each row's own
    ''' queue rather than once for the page.
    ''' </summary>
    Dim blnMyCasesView As Boolean = False
    Dim oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New GlobalSettings

    ''' <summary>
    ''' Order matters here: security and licence redirects come first, then filter state, then
    ''' pending actions, then the data query, and paging last. Running the actions before the query
    ''' means the grid already shows their changed statuses.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim intLoggedInUserID As Integer = 0
        Dim intUserID As Integer = 0
        Dim intQueueID As Integer = 0
        Dim intUnlockChangeRequestID As Integer = 0
        Dim intMarkAsRead As Integer = 0
        Dim intGroupID As Integer = 0
        Dim intCustomMode As Integer = 0
        Dim intKey1ID As Integer = 0
        Dim intKey2ID As Integer = 0
        Dim intKey3ID As Integer = 0
        Dim intChangeRequestStatusID As Integer = 0
        Dim intOrderByID As Integer = 0
        Dim strReqContactEmail As String = String.Empty

        'Security Check
        oSecurityCheck.ConnectionString =
            oGlobalSettings.ConnectionString

        ' Each helper gets its connection string before any of its calls below. RunCheck and
        ' GetVisualAlerts depend on it.
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString
        oVisualAlerts.ConnectionString = oGlobalSettings.ConnectionString
        ' Response.Redirect(url) ends the response by default, so nothing below runs for a user
        ' who fails the check.
        If oSecurityCheck.RunCheck Then
            intLoggedInUserID = oSecurityCheck.UserID
        Else
            intLoggedInUserID = -1
            Response.Redirect("denied.aspx")
        End If

        Dim blnLicensedFeature As Boolean = False
        Dim oApplicationLicense As New ApplicationLicense
        oApplicationLicense.ConnectionString =
            AppConfiguration.ConnectionStringSettings.ConnectionString 
        ' The licence must validate before the module check runs. If it fails, blnLicensedFeature
        ' stays False and the user is sent to the restriction page, which is given the same module
        ' number.
        If oApplicationLicense.CheckLicenseKey("") Then
            blnLicensedFeature = oApplicationLicense.CheckModule(13)
        End If
        oApplicationLicense = Nothing
        If blnLicensedFeature = False Then
            Response.Redirect("LicenseRestriction.aspx?moduleid=13")
        End If

        intRegion = oGlobalSettings.Region
        intAlertUnits = oGlobalSettings.AlertUnits

        blnEnableDead = oGlobalSettings.EnableDead

        strVIPTag = oGlobalSettings.VIPTag
        strVIPColor = oGlobalSettings.VIPColor

        ' The configured page size is kept within 1 to 200. For example, 0 becomes 10, 500 becomes
        ' 200, and a non-numeric setting leaves the default of 10.
        intPageSize = 10
        If IsNumeric(oGlobalSettings.PageSize) Then
            intPageSize = oGlobalSettings.PageSize
            If intPageSize < 1 Then intPageSize = 10
            If intPageSize > 200 Then intPageSize = 200
        End If


        blnShowChangeRequestTools = False
        blnShowPriorityLabel = False
        ' The priority text is shown next to the priority ID only when the setting is exactly 1.
        ' Any other value shows only the ID, with the text as a tooltip.
        If IsNumeric(oGlobalSettings.ShowPriorityLabel) Then
            If oGlobalSettings.ShowPriorityLabel = 1 Then blnShowPriorityLabel = True
        End If

        'Set defaults
        intCustomMode = 0
        intQueueID = 0
        intGroupID = 0
        intUserID = 0
        intKey1ID = 0
        intKey2ID = 0
        intKey3ID = 0
        intChangeRequestStatusID = 0
        intOrderByID = 1
        intDirection = 0
        intUnlockChangeRequestID = 0
        intMarkAsRead = 0
        ' The geolocation string from the session is passed unchanged into each audit entry
        ' written by the bulk methods.
        If Not IsNothing(Session("HD_GEOLOCATION")) Then
            strGeoLocation = CType(Session("HD_GEOLOCATION"), String)
        End If
        ' On first load the filters come from the query string. Non-numeric values leave the
        ' defaults set above, for example orderbyid 1 and status 0.
        If Not Page.IsPostBack Then
            'Get querystring variables
            If IsNumeric(Request.QueryString("queueid")) Then intQueueID = CInt(Request.QueryString("queueid"))
            If IsNumeric(Request.QueryString("groupid")) Then intGroupID = CInt(Request.QueryString("groupid"))
            If IsNumeric(Request.QueryString("userid")) Then intUserID = CInt(Request.QueryString("userid"))
            If IsNumeric(Request.QueryString("key1")) Then intKey1ID = CInt(Request.QueryString("key1"))
            If IsNumeric(Request.QueryString("key2")) Then intKey2ID = CInt(Request.QueryString("key2"))
            If IsNumeric(Request.QueryString("key3")) Then intKey3ID = CInt(Request.QueryString("key3"))
            If IsNumeric(Request.QueryString("changerequeststatusid")) Then intChangeRequestStatusID = CInt(Request.QueryString("changerequeststatusid"))
            If IsNumeric(Request.QueryString("orderbyid")) Then intOrderByID = CInt(Request.QueryString("orderbyid"))


            If IsNumeric(Request.QueryString("custommode")) Then intCustomMode = CInt(Request.QueryString("custommode"))
            ' May be Nothing when the parameter is absent. Show_ChangeRequests_By_Page treats that
            ' the same as an empty string and sends DBNull.
            strReqContactEmail = Request.QueryString("reqcontactemail")
            If blnEnableDead Then
                hdnEnableDead.Value = "1"
            Else
                hdnEnableDead.Value = "0"
            End If

        Else

            ' On postback the filters are read back from the hidden fields that were written at
            ' the end of the previous load. That is how the query string survives paging and
            ' sorting.
            intCustomMode = CInt(hdnCustomMode.Value)
            strReqContactEmail = hdnReqContactEmail.Value
            intQueueID = CInt(txtQueueID.Value)
            intGroupID = CInt(txtGroupID.Value)
            intUserID = CInt(txtUserID.Value)
            intKey1ID = CInt(txtKey1ID.Value)
            intKey2ID = CInt(txtKey2ID.Value)
            intKey3ID = CInt(txtKey3ID.Value)
            intChangeRequestStatusID = CInt(txtChangeRequestStatusID.Value)
            intOrderByID = CInt(txtOrderByID.Value)
            intMaxPages = CInt(txtMaxPages.Value)

            ' lstPageNum is rebuilt by SetPaging each time, so its value is the page that was
            ' current or chosen in the browser.
            If IsNumeric(lstPageNum.Value) Then
                intPageNum = CInt(lstPageNum.Value)
            Else
                intPageNum = 1
            End If

            If IsNumeric(txtDir.Value) Then intDirection = CInt(txtDir.Value)
            ' The direction is added first and the result is then clamped against the previous
            ' page count. For example, page 3 of 3 with step +1 gives 4, which is clamped back to
            ' 3. When the previous count was 0, the second clamp turns 1 into 0.
            intPageNum = intPageNum + intDirection
            If intPageNum < 1 Then intPageNum = 1
            If intPageNum > intMaxPages Then intPageNum = intMaxPages

            'Unlock active case
            If IsNumeric(txtUnlockChangeRequestID.Value) Then
                intUnlockChangeRequestID = CInt(txtUnlockChangeRequestID.Value)
                If intUnlockChangeRequestID <> 0 Then
                    ' The lock column holds the ID of the user who locked the request. Only that
                    ' user can clear it from here, and clearing writes 0.
                    If Lock_Lookup(intUnlockChangeRequestID) = intLoggedInUserID Then
                        Lock_Unlock_ChangeRequest(intUnlockChangeRequestID,
                            0)
                    End If
                End If
                ' The unlock request is cleared so that the value written back to the hidden field
                ' stops a later postback from repeating it.
                intUnlockChangeRequestID = 0
            End If

        End If

        ' Membership is checked only for a positive queue ID. Queue 0 means the per-user view,
        ' which does no queue check here.
        If intQueueID > 0 Then
            If Not oSecurityCheck.IsQueueMember(intQueueID) Then
                Response.Redirect("denied.aspx")
            End If
        End If

        'Mark items as read
        If IsNumeric(txtMarkAsRead.Value) Then
            intMarkAsRead = CInt(txtMarkAsRead.Value)
            ' The request is marked read only if CheckChangeRequest returns non-zero for this
            ' user. txtMarkAsRead is reset to "0" further down so the action does not repeat.
            If intMarkAsRead <> 0 AndAlso oSecurityCheck.CheckChangeRequest(intMarkAsRead, intLoggedInUserID) <> 0 Then
                MarkEmailsAsRead(intMarkAsRead)
            End If
        End If

        'Mark items as dead
        If IsNumeric(hdnBulkDead.Value) Then
            ' Both bulk methods replace their hidden trigger value with a non-numeric HTML
            ' summary. This stops a later postback from running the action again, unless the value
            ' was 0.
            MarkBulkDead()
        End If

        'Mark items as closed
        If IsNumeric(hdnBulkClose.Value) Then
            MarkBulkClose()
        End If

        ' The effective filters are written back before the custom-mode override of intUserID
        ' below. The hidden user field therefore keeps the requested ID, not the logged-in one.
        hdnCustomMode.Value = intCustomMode.ToString
        hdnReqContactEmail.Value = strReqContactEmail
        txtQueueID.Value = intQueueID.ToString
        txtGroupID.Value = intGroupID.ToString
        txtUserID.Value = intUserID.ToString
        txtKey1ID.Value = intKey1ID.ToString
        txtKey2ID.Value = intKey2ID.ToString
        txtKey3ID.Value = intKey3ID.ToString
        txtChangeRequestStatusID.Value = intChangeRequestStatusID.ToString
        txtOrderByID.Value = intOrderByID.ToString
        txtUnlockChangeRequestID.Value = intUnlockChangeRequestID.ToString

        ' With a queue selected, its alert thresholds are loaded once into strAlerts and used by
        ' every row in CheckChangeRequest.
        If intQueueID <> 0 Then
            'Load visual alerts
            oVisualAlerts.QueueID = intQueueID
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
        Else
            ' With no queue, CheckChangeRequest loads each row's queue alerts just before
            ' colouring that row and clears them afterwards.
            blnMyCasesView = True
        End If

        ' Only modes 0 and 1000 keep the status filter area visible.
        Select Case intCustomMode
            Case 0 'Manual Queries
            Case 1000
            Case Else
                divStatus.Visible = False
        End Select

        ' From mode 50 upward the list is always limited to the logged-in user, whatever user ID
        ' was requested.
        If intCustomMode >= 50 Then
            intUserID =
                oSecurityCheck.UserDetails.UserID
        End If
        ' intTotalRecords is passed ByRef and receives the stored procedure's total count, which
        ' the page count below is computed from.
        Show_ChangeRequests_By_Page(intCustomMode, strReqContactEmail, intQueueID, intGroupID,  intUserID, intKey1ID, intKey2ID, intKey3ID, intChangeRequestStatusID, intOrderByID, intPageNum, intPageSize, intTotalRecords)
        'Set the number of pages to display
        'Note the usage of Math.Ceiling here is because we need to get the next full integer if a fraction of a page is remaining.
        intMaxPages = Math.Ceiling(intTotalRecords / intPageSize)

        ' The page count rounds up. For example, 23 records at 10 per page gives 2.3, so 3 pages.
        ' No records gives 0 pages: page 0 is shown, the grid is hidden and a message is
        ' displayed.
        If intMaxPages = 0 Then
            intPageNum = 0
            ltSysMsg.Text = "<br />&nbsp;<b>No Records To Display</b>"
            dgChangeRequests.Visible = False
        Else
            If blnShowChangeRequestTools = False Then
                dgChangeRequests.Columns(0).Visible = False
            End If

        End If

        'Set the paging variables
        SetPaging()
        ' These labels and the hidden page count are what the next postback reads to clamp paging.
        lblPageNum.Text = intPageNum.ToString
        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString
        lstPageNum.Value = intPageNum.ToString
        txtMaxPages.Value = intMaxPages.ToString
        ' The step is reset so a repeated postback does not move the page again.
        txtDir.Value = "0"

        'Mark items as read
        txtMarkAsRead.Value = "0"

        ' Binds the whole page's data-binding expressions after all state above has been set.
        Page.DataBind()

        ' The status list is rebuilt on every request and reselected to the active filter, so its
        ' choice follows the hidden status field.
        Set_Status(intChangeRequestStatusID, intCustomMode)
    End Sub

    ''' <summary>
    ''' Fills the page picker with 1 to intMaxPages and selects the current page. Item x sits at
    ''' index x - 1 because items are added in order from 1.
    ''' </summary>
    Sub SetPaging()
        Dim x As Integer = 0

        lstPageNum.Items.Clear()

        x = 1
        ' With no pages the picker still gets a single "1" entry, so lstPageNum always has a value
        ' to post back.
        If intMaxPages > 0 Then
            For x = 1 To intMaxPages
                lstPageNum.Items.Add(New ListItem(x, x))
                If intPageNum = x Then
                    lstPageNum.Items(x - 1).Selected = True
                End If
            Next
        Else
            ' This entry is a placeholder. Page_Load has already set the page number to 0 for this
            ' case.
            lstPageNum.Items.Add(New ListItem("1", "1"))

        End If

    End Sub

    ''' <summary>
    ''' Runs the paging stored procedure, binds the resulting table to the grid and rebuilds the
    ''' sortable header links. It always returns True. Errors from the database calls are not caught
    ''' here.
    ''' </summary>
    Public Function Show_ChangeRequests_By_Page(ByVal intCustomMode As Integer, ByVal strReqContactEmail As String, ByVal intQueueID As Integer, ByVal intGroupID As Integer, ByVal intUserID As Integer, ByVal intKey1ID As Integer, ByVal intKey2ID As Integer, ByVal intKey3ID As Integer, ByVal intChangeRequestStatusID As Integer, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean
        'Show list of change requests by Queue
        Dim arrOrderBy(10) As Integer
        Dim intLoop As Integer = 0
        Dim intSort As Integer = 0
        Dim oDB As New SqlDatabase(strConnect)
        Dim oDataSet As New DataSet
        Dim oICommand As DbCommand = oDB.GetStoredProcCommand("sp_Get_ChangeRequests_By_Page")

        ' An empty or missing email is sent as DBNull. Otherwise quotes are doubled before the
        ' value is passed as a parameter.
        If strReqContactEmail = "" Then
            oDB.AddInParameter(oICommand, "ReqContactEmail", SqlDbType.NVarChar, DBNull.Value)
        Else
            oDB.AddInParameter(oICommand, "ReqContactEmail", SqlDbType.NVarChar, Replace(strReqContactEmail, "'", "''"))
        End If

        oDB.AddInParameter(oICommand, "ReqQueueID", SqlDbType.Int, intQueueID)
        oDB.AddInParameter(oICommand, "ReqGroupID", SqlDbType.Int, intGroupID)
        oDB.AddInParameter(oICommand, "ReqUserID", SqlDbType.Int, intUserID)
        oDB.AddInParameter(oICommand, "ReqKey1ID", SqlDbType.Int, intKey1ID)
        oDB.AddInParameter(oICommand, "ReqKey2ID", SqlDbType.Int, intKey2ID)
        oDB.AddInParameter(oICommand, "ReqKey3ID", SqlDbType.Int, intKey3ID)


        ' The status filter is sent as text. -1 and 0 map to the fixed codes shown, and any other
        ' value is sent as its own number.
        If intChangeRequestStatusID = -1 Then
            'all
            oDB.AddInParameter(oICommand, "ReqStatusIDs", SqlDbType.VarChar, "101")
        ElseIf intChangeRequestStatusID <> 0 Then
            'selected
            oDB.AddInParameter(oICommand, "ReqStatusIDs", SqlDbType.VarChar, intChangeRequestStatusID.ToString)
        Else
            'current
            oDB.AddInParameter(oICommand, "ReqStatusIDs", SqlDbType.VarChar, "100")
        End If

        oDB.AddInParameter(oICommand, "CustomMode", SqlDbType.Int, intCustomMode)

        ' The sign of the order ID carries the direction. For example, 3 sends SortBy 3 with
        ' SortOrder 0, and -3 sends SortBy 3 with SortOrder 1.
        oDB.AddInParameter(oICommand, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))
        If intOrderByID > 0 Then
            oDB.AddInParameter(oICommand, "SortOrder", SqlDbType.Int, 0)
        Else
            oDB.AddInParameter(oICommand, "SortOrder", SqlDbType.Int, 1)
        End If
        oDB.AddInParameter(oICommand, "CurrentPage", SqlDbType.Int, intPageNum)
        oDB.AddInParameter(oICommand, "PageSize", SqlDbType.Int, intPageSize)
        oDB.AddOutParameter(oICommand, "TotalRecords", SqlDbType.Int, 4)


        ' The output parameter can be read only after the command has executed, which is why the
        ' total is fetched after ExecuteDataSet.
        oDataSet = oDB.ExecuteDataSet(oICommand)

        ' The output value is converted with CInt, so a NULL total would raise an error here.
        intTotalRecords = CInt(oDB.GetParameterValue(oICommand, "TotalRecords"))
        dgChangeRequests.DataSource = oDataSet.Tables(0).DefaultView
        dgChangeRequests.DataBind()

        'Column indexes start at 0
        '0=tools, 1=selector, 2=imagelinks, 3=prioritylabel, 4=subject, 5=enteredby, 6=entereddate 
        '7=changerequestid, 8=status, 9=lastupdate, 10=duedate, 11=requestor, 12=queue, 13=callowner, 14=callassignedto, 15=loggedby, 16=logged, 17=dead, 18=spamfilter

        For intLoop = 1 To 10
            ' Each header link carries its own sort key, except the column currently sorted, whose
            ' key is negated so the next click reverses it. For example, with order ID 4,
            ' arrOrderBy(4) is -4 and the others equal their index. With order ID -4, it becomes 4
            ' again.
            If intLoop = Math.Abs(intOrderByID) Then
                intSort = (intOrderByID * -1)
            Else
                intSort = intLoop
            End If

            arrOrderBy(intLoop) = intSort
        Next

        ' Sort keys 1 to 10 map to grid columns 7 to 16, so column index equals key plus 6. Some
        ' headers take their text from configurable system labels.
        dgChangeRequests.Columns(7).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + arrOrderBy(1).ToString + ");' title='Click to sort'>" + CStr(oGlobalSettings.SysLabels("SysLabel42")) + "</a>")
        dgChangeRequests.Columns(8).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + arrOrderBy(2).ToString + ");' title='Click to sort'>Status</a>")
        dgChangeRequests.Columns(9).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + arrOrderBy(3).ToString + ");' title='Click to sort'>" + CStr(oGlobalSettings.SysLabels("SysLabel11")) + "</a>")
        dgChangeRequests.Columns(10).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + arrOrderBy(4).ToString + ");' title='Click to sort'>Due Date</a>")
        dgChangeRequests.Columns(11).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + arrOrderBy(5).ToString + ");' title='Click to sort'>Requestor(s)</a>")
        dgChangeRequests.Columns(12).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + arrOrderBy(6).ToString + ");' title='Click to sort'>" + CStr(oGlobalSettings.SysLabels("SysLabel41")) + "</a>")
        dgChangeRequests.Columns(13).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + arrOrderBy(7).ToString + ");' title='Click to sort'>" + CStr(oGlobalSettings.SysLabels("SysLabel20")) + "</a>")
        dgChangeRequests.Columns(14).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + arrOrderBy(8).ToString + ");' title='Click to sort'>" + CStr(oGlobalSettings.SysLabels("SysLabel9")) + "</a>")
        dgChangeRequests.Columns(15).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + arrOrderBy(9).ToString + ");' title='Click to sort'>Logged By</a>")
        dgChangeRequests.Columns(16).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + arrOrderBy(10).ToString + ");' title='Click to sort'>Logged</a>")

        ' The dead-action column is hidden when the feature is off, or when the list is already
        ' filtered to status 6, the status the bulk-dead path writes.
        If blnEnableDead = False Or intChangeRequestStatusID = 6 Then
            dgChangeRequests.Columns(17).Visible = False
        End If

        ' The command and data set are released. The grid already holds the view it was bound to.
        oICommand.Dispose()
        oICommand = Nothing
        oDataSet.Dispose()
        oDataSet = Nothing
        oDB = Nothing
        Show_ChangeRequests_By_Page = True
    End Function

    ''' <summary>
    ''' Writes intStatus straight into the lock column. Page_Load uses it only with 0, to clear a
    ''' lock that the current user holds.
    ''' </summary>
    Public Function Lock_Unlock_ChangeRequest(
            ByVal intChangeRequestID As Integer,
            ByVal intStatus As Integer) As Boolean

        Dim oDB As New SqlDatabase(strConnect)

        strSQL = "UPDATE tbl_ChangeRequests " +
            "SET ChangeRequestLocked = " +
            intStatus.ToString +
            " WHERE ChangeRequestID = " +
            intChangeRequestID.ToString
        oDB.ExecuteNonQuery(CommandType.Text, 
            strSQL)

        Lock_Unlock_ChangeRequest = True
    End Function

    ''' <summary>
    ''' Returns the stored lock value for the request. This is 0 when the request does not exist or
    ''' the column is NULL, which never matches a real user ID in Page_Load's unlock check.
    ''' </summary>
    Public Function Lock_Lookup(ByVal intChangeRequestID As Integer) As Integer
        Dim intLockedBy As Integer = 0
        Dim oDR As SqlClient.SqlDataReader
        Dim oDB As New SqlDatabase(strConnect)

        strSQL = "SELECT ChangeRequestLocked FROM tbl_ChangeRequests WHERE ChangeRequestID = " + intChangeRequestID.ToString
        oDR = oDB.ExecuteReader(CommandType.Text, strSQL)
        ' At most one row is expected, so only the first is read.
        If oDR.Read Then
            If Not IsDBNull(oDR("ChangeRequestLocked")) Then
                intLockedBy = CInt(oDR("ChangeRequestLocked"))
            End If
        End If
        oDR.Close()
        oDR = Nothing
        Lock_Lookup = intLockedBy
    End Function

    ''' <summary>
    ''' Clears the unread flag on every audit row of the given request. There is no check here;
    ''' Page_Load calls it only after CheckChangeRequest passes.
    ''' </summary>
    Public Sub MarkEmailsAsRead(ByVal intChangeRequestID As Integer)
        Dim oDB As New SqlDatabase(strConnect)
        strSQL = "UPDATE tbl_ChangeRequestAudit " + _
            "SET IsUnread = 0 " + _
            "WHERE ChangeRequestID = " + intChangeRequestID.ToString
        oDB.ExecuteNonQuery(CommandType.Text, strSQL)
        oDB = Nothing
    End Sub

    ''' <summary>
    ''' Takes the request ID posted in hdnBulkDead and finds all requests that share its status,
    ''' entered date, requestor name and email, and whose subject contains its subject. Those
    ''' without a parent are set to status 6 and audited. Requests tied to a parent or child are
    ''' listed instead. The result replaces hdnBulkDead as an HTML summary.
    ''' </summary>
    Public Sub MarkBulkDead()
        Dim intChangeRequestID As Integer = 0
        Dim intPChangeRequestID As Integer = 0
        Dim intChangeRequestStatusID As Integer = 0
        Dim strChangeRequestStatus As String = String.Empty
        Dim strSubject As String = String.Empty
        Dim strDateEntered As String = String.Empty
        Dim strPRequestorName As String = String.Empty
        Dim strPRequestorEmail As String = String.Empty
        Dim strChangeRequestDead As String = String.Empty
        Dim strChangeRequestDeadIDs As String = String.Empty
        Dim intSysReplication As Integer = 0
        Dim intSiteID As Object = Nothing
        Dim oDB As New SqlDatabase(strConnect)
        Dim oDR As SqlClient.SqlDataReader
        Dim oSelectCommand As DbCommand

        Dim oDateFormatTools As DateFormatTools
        Dim oChangeRequestActionDetails As ChangeRequestActionDetails

        ' The caller has already checked that the value is numeric. An ID of 0 skips everything
        ' and leaves the field at "0".
        intChangeRequestID =
            CInt(hdnBulkDead.Value)

        'Lookup changerequest details
        If intChangeRequestID <> 0 Then
            ' Loads the chosen request's matching criteria. If no row is found, every criterion
            ' stays empty or 0, so the search below matches nothing and the summary ends empty.
            strSQL = "SELECT " +
                "tbl_ChangeRequests.ChangeRequestID, " +
                "tbl_ChangeRequests.ChangeRequestPID, " +
                "tbl_ChangeRequests.ChangeRequestStatusID, " +
                "ChangeRequestStatusTitle, " +
                "tbl_ChangeRequests.Subject, " +
                "DateEntered, " +
                "CONVERT(nvarchar(MAX), FirstName + ' ' + LastName) As PRequestorName, " +
                "Email As PRequestorEmail " +
                "FROM tbl_ChangeRequests with (NOLOCK) INNER JOIN " +
                "tbl_ChangeRequestStatus ON tbl_ChangeRequestStatus.ChangeRequestStatusID = tbl_ChangeRequests.ChangeRequestStatusID  " +
                "WHERE tbl_ChangeRequests.ChangeRequestID = " + intChangeRequestID.ToString

            oDR = oDB.ExecuteReader(CommandType.Text, strSQL)
            If oDR.Read Then
                If Not IsDBNull(oDR("ChangeRequestPID")) Then
                    intPChangeRequestID = CInt(oDR("ChangeRequestPID"))
                End If
                If Not IsDBNull(oDR("ChangeRequestStatusID")) Then
                    intChangeRequestStatusID = CInt(oDR("ChangeRequestStatusID"))
                End If
                If Not IsDBNull(oDR("ChangeRequestStatusTitle")) Then
                    strChangeRequestStatus = CStr(oDR("ChangeRequestStatusTitle"))
                End If
                If Not IsDBNull(oDR("Subject")) Then
                    strSubject = CStr(oDR("Subject"))
                End If
                If Not IsDBNull(oDR("DateEntered")) Then
                    strDateEntered =
                        Format(CDate(oDR("DateEntered")), "yyyy/MM/dd")

                End If
                If Not IsDBNull(oDR("PRequestorName")) Then
                    strPRequestorName = CStr(oDR("PRequestorName"))
                End If
                If Not IsDBNull(oDR("PRequestorEmail")) Then
                    strPRequestorEmail = CStr(oDR("PRequestorEmail"))
                End If
            End If
            oDR.Close()
            oDR = Nothing

            ' A request that has a parent is refused outright. Bulk matching starts only from a
            ' request without a parent.
            If intPChangeRequestID = 0 Then
                'Initialize Date Format Funciton
                oDateFormatTools = New DateFormatTools(strConnect)
                oDateFormatTools.Region = oGlobalSettings.Region

                oChangeRequestActionDetails = New ChangeRequestActionDetails
                oChangeRequestActionDetails.ConnectionString =
                    strConnect

                intSysReplication = CInt((2) ^ intSiteID)
                ' Cleared before the loop so the summary can be built by appending one block per
                ' updated request.
                hdnBulkDead.Value = ""
                ' The date is compared as yyyy/MM/dd text, the same form used when it was read
                ' above. Name and email use LIKE without added wildcards. ChangeRequestPID DESC
                ' puts rows with a parent before those without one, so parent IDs are collected
                ' before the parents themselves are reached.
                strSQL = "SELECT " +
                    "tbl_ChangeRequests.QueueID, " +
                    "tbl_ChangeRequests.ChangeRequestID, " +
                    "tbl_ChangeRequests.ChangeRequestPID, " +
                    "tbl_ChangeRequests.Subject, " +
                    "tbl_ChangeRequests.DateEntered " +
                    "FROM tbl_ChangeRequests with (NOLOCK)  " +
                    "WHERE tbl_ChangeRequests.ChangeRequestStatusID = " + intChangeRequestStatusID.ToString + " " +
                    "AND CONVERT(nvarchar(10), tbl_ChangeRequests.DateEntered, 111) = @DateEntered  " +
                    "AND tbl_ChangeRequests.Subject LIKE @Subject " +
                    "AND CONVERT(nvarchar(MAX), FirstName + ' ' + LastName) LIKE @PRequestorName " +
                    "AND Email LIKE @PRequestorEmail " +
                    "ORDER BY ChangeRequestPID DESC"
                oSelectCommand = oDB.GetSqlStringCommand(strSQL)
                ' Only the subject is wrapped in % wildcards. For example, the subject "Printer"
                ' also matches "Printer offline".
                oDB.AddInParameter(oSelectCommand, "@DateEntered", SqlDbType.NVarChar, strDateEntered)
                oDB.AddInParameter(oSelectCommand, "@Subject", SqlDbType.NVarChar, "%" + strSubject + "%")
                oDB.AddInParameter(oSelectCommand, "@PRequestorName", SqlDbType.NVarChar, strPRequestorName)
                oDB.AddInParameter(oSelectCommand, "@PRequestorEmail", SqlDbType.NVarChar, strPRequestorEmail)
                oDR = oDB.ExecuteReader(oSelectCommand)
                ' The loop reuses intChangeRequestID, intPChangeRequestID, strSubject and
                ' strDateEntered per row. After this point they no longer describe the originally
                ' chosen request.
                Do While oDR.Read
                    intChangeRequestID =
                        CInt(oDR("ChangeRequestID"))
                    ' Rows in queues the user does not belong to are skipped silently. They appear
                    ' in neither the updated list nor the skipped list.
                    If oSecurityCheck.IsQueueMember(CInt(oDR("QueueID"))) = False Then Continue Do

                    If Not IsDBNull(oDR("ChangeRequestPID")) Then
                        intPChangeRequestID = CInt(oDR("ChangeRequestPID"))
                    Else
                        intPChangeRequestID = 0
                    End If

                    strSubject = CStr(oDR("Subject"))
                    strDateEntered = oDateFormatTools.DisplayFormat(CDate(oDR("DateEntered")), True)
                    ' The ID list is delimited with ";" and searched with a leading ";" so whole
                    ' IDs match. For example, ";17;" is found in ";17;" but ";7;" is not. A parent
                    ' already collected from a child row is therefore skipped even though its own
                    ' parent ID is 0.
                    If intPChangeRequestID = 0 And InStr(";" + strChangeRequestDeadIDs, ";" + intChangeRequestID.ToString + ";", CompareMethod.Text) = 0 Then
                        'Dead
                        strChangeRequestDead = "UPDATE tbl_ChangeRequests " +
                            "Set SysReplication = " +
                            intSysReplication.ToString + ", " +
                            "ChangeRequestStatusID = 6, " +
                            "PerformedOn = '" + Format(Now, "yyyy/MM/dd HH:mm:ss") + "' " +
                            "WHERE ChangeRequestID = " +
                            intChangeRequestID.ToString
                        oDB.ExecuteNonQuery(CommandType.Text, 
                            strChangeRequestDead)

                        ' The "from" status title is the chosen request's title, which holds for
                        ' every row because the search filters on that same status ID.
                        Dim strMessage As String = CStr(oGlobalSettings.SysLabels("SysLabel45")) + " Status changed from " + strChangeRequestStatus + " to " + CStr(oGlobalSettings.SysChangeRequestStatus(6)) + " via Bulk " + CStr(oGlobalSettings.SysChangeRequestStatus(6)) + "."
                        Dim lngCRActionTypeID As Integer = 239

                        ' Writes an audit entry for each updated request, with the current user,
                        ' the status-change message, the subject and the session geolocation.
                        oChangeRequestActionDetails.Update_AuditLog(intChangeRequestID, 0, _
                            intSiteID, lngCRActionTypeID, oSecurityCheck.UserID, _
                            strMessage, "", _
                            "", "", "", _
                            strSubject, "", "", _
                            0, 0, 1, 1, strGeoLocation)

                        ' The subject is HTML-encoded because the summary is later written as
                        ' markup.
                        hdnBulkDead.Value = hdnBulkDead.Value + CStr(oGlobalSettings.SysLabels("SysLabel42")) + ": " + intChangeRequestID.ToString + "<br />Status: " + strChangeRequestStatus + "<br />Subject: " + Server.HtmlEncode(strSubject) + "<br />Logged Date: " + strDateEntered + "<br /><br />"


                    Else
                        ' Both the row and its parent are added once each to the skip list. IDs of
                        ' 0 or below are never added.
                        If InStr(";" + strChangeRequestDeadIDs, ";" + intChangeRequestID.ToString + ";", CompareMethod.Text) = 0 And _
                            intChangeRequestID > 0 Then

                            strChangeRequestDeadIDs = strChangeRequestDeadIDs +
                                intChangeRequestID.ToString + ";"
                        End If
                        If InStr(";" + strChangeRequestDeadIDs, ";" + intPChangeRequestID.ToString + ";", CompareMethod.Text) = 0 And
                            intPChangeRequestID > 0 Then

                            strChangeRequestDeadIDs = strChangeRequestDeadIDs +
                                intPChangeRequestID.ToString + ";"
                        End If
                    End If
                Loop
                oDR.Close()
                oDR = Nothing

                ' The header is added only when something was updated or skipped. Each skipped ID
                ' is then put on its own line by turning ";" into "<br />".
                If hdnBulkDead.Value <> "" Or strChangeRequestDeadIDs <> "" Then
                    hdnBulkDead.Value = "<b>The " + CStr(oGlobalSettings.SysLabels("SysLabel44")).ToLower + " below have successfully been updated as " + CStr(oGlobalSettings.SysChangeRequestStatus(6)) + "</b><br /><br />" + hdnBulkDead.Value
                    If strChangeRequestDeadIDs <> "" Then
                        hdnBulkDead.Value = hdnBulkDead.Value + "<br /><br />" + _
                            "The " + CStr(oGlobalSettings.SysLabels("SysLabel42")).ToLower + " below cannot be updated, as they have dependency records. You must update them individually.<br />" + _
                            Replace(strChangeRequestDeadIDs, ";", "<br />", 1, -1, CompareMethod.Text) + "<br />"
                    End If
                End If
            Else

                ' The chosen request has a parent, so the summary explains that it must be handled
                ' individually, and nothing is updated.
                hdnBulkDead.Value = CStr(oGlobalSettings.SysLabels("SysLabel42")) + " " + intChangeRequestID.ToString + " has dependency records. Can only be updated individually."

            End If

        End If
    End Sub

    ''' <summary>
    ''' Follows the same matching and parent or child rules as MarkBulkDead, but sets status 3. It
    ''' also stamps the closed time and resolving user, and applies each queue's close template
    ''' subject before auditing. The summary replaces hdnBulkClose.
    ''' </summary>
    Public Sub MarkBulkClose()
        Dim intChangeRequestID As Integer = 0
        Dim intPChangeRequestID As Integer = 0
        Dim intChangeRequestStatusID As Integer = 0
        Dim strChangeRequestStatus As String = String.Empty
        Dim strSubject As String = String.Empty
        Dim strDateEntered As String = String.Empty
        Dim strPRequestorName As String = String.Empty
        Dim strPRequestorEmail As String = String.Empty
        Dim intSysReplication As Integer = 0
        Dim intSiteID As Object = Nothing
        Dim oDB As New SqlDatabase(strConnect)
        Dim oDR As SqlClient.SqlDataReader
        Dim oSelectCommand As DbCommand

        Dim oDateFormatTools As DateFormatTools
        Dim oChangeRequestActionDetails As ChangeRequestActionDetails
        Dim oMailUtil As MailUtil
        Dim intQueueID As Integer = 0
        Dim intCloseTemplateID As Integer = 0
        Dim strChangeRequestUpdateBulkQuery As String = String.Empty
        Dim strChangeRequestCloseIDs As String = String.Empty

        ' As in MarkBulkDead, an ID of 0 does nothing and leaves the field at "0".
        intChangeRequestID =
            CInt(hdnBulkClose.Value)

        'Lookup changerequest details
        If intChangeRequestID <> 0 Then
            strSQL = "SELECT " +
                "tbl_ChangeRequests.ChangeRequestID, " +
                "tbl_ChangeRequests.ChangeRequestPID, " +
                "tbl_ChangeRequests.ChangeRequestStatusID, " +
                "ChangeRequestStatusTitle, " +
                "tbl_ChangeRequests.Subject, " +
                "DateEntered, " +
                "CONVERT(nvarchar(MAX), FirstName + ' ' + LastName) As PRequestorName, " +
                "Email As PRequestorEmail " +
                "FROM tbl_ChangeRequests with (NOLOCK) INNER JOIN " +
                "tbl_ChangeRequestStatus ON tbl_ChangeRequestStatus.ChangeRequestStatusID = tbl_ChangeRequests.ChangeRequestStatusID  " +
                "WHERE tbl_ChangeRequests.ChangeRequestID = " + intChangeRequestID.ToString

            oDR = oDB.ExecuteReader(CommandType.Text, strSQL)
            If oDR.Read Then
                ' The ID is re-read from the row. When no row exists it keeps the posted value,
                ' which the refusal message below may then show.
                If Not IsDBNull(oDR("ChangeRequestID")) Then
                    intChangeRequestID = CInt(oDR("ChangeRequestID"))
                End If
                If Not IsDBNull(oDR("ChangeRequestPID")) Then
                    intPChangeRequestID = CInt(oDR("ChangeRequestPID"))
                End If
                If Not IsDBNull(oDR("ChangeRequestStatusID")) Then
                    intChangeRequestStatusID = CInt(oDR("ChangeRequestStatusID"))
                End If
                If Not IsDBNull(oDR("ChangeRequestStatusTitle")) Then
                    strChangeRequestStatus = CStr(oDR("ChangeRequestStatusTitle"))
                End If
                If Not IsDBNull(oDR("Subject")) Then
                    strSubject = CStr(oDR("Subject"))
                End If
                If Not IsDBNull(oDR("DateEntered")) Then
                    strDateEntered =
                        Format(CDate(oDR("DateEntered")), "yyyy/MM/dd")

                End If
                If Not IsDBNull(oDR("PRequestorName")) Then
                    strPRequestorName = CStr(oDR("PRequestorName"))
                End If
                If Not IsDBNull(oDR("PRequestorEmail")) Then
                    strPRequestorEmail = CStr(oDR("PRequestorEmail"))
                End If
            End If
            oDR.Close()
            oDR = Nothing

            ' A request with a parent is refused and only the message is set.
            If intPChangeRequestID = 0 Then
                'Initialize Date Format Funciton
                oDateFormatTools = New DateFormatTools(strConnect)
                oDateFormatTools.Region = oGlobalSettings.Region

                oChangeRequestActionDetails = New ChangeRequestActionDetails
                oChangeRequestActionDetails.ConnectionString =
                    strConnect
                ' MailUtil is created once and reused. GetChangeRequestDetails reloads it for each
                ' closed request before its template text is parsed.
                oMailUtil = New MailUtil
                oMailUtil.ConnectionString =
                    strConnect

                intSysReplication = CInt((2) ^ intSiteID)
                hdnBulkClose.Value = ""
                strSQL = "SELECT " +
                    "tbl_ChangeRequests.QueueID, " +
                    "tbl_ChangeRequests.ChangeRequestID, " +
                    "tbl_ChangeRequests.ChangeRequestPID, " +
                    "tbl_ChangeRequests.Subject, " +
                    "tbl_ChangeRequests.DateEntered " +
                    "FROM tbl_ChangeRequests with (NOLOCK)  " +
                    "WHERE tbl_ChangeRequests.ChangeRequestStatusID = " + intChangeRequestStatusID.ToString + " " +
                    "AND CONVERT(nvarchar(10), tbl_ChangeRequests.DateEntered, 111) = @DateEntered  " +
                    "AND tbl_ChangeRequests.Subject LIKE @Subject " +
                    "AND CONVERT(nvarchar(MAX), FirstName + ' ' + LastName) LIKE @PRequestorName " +
                    "AND Email LIKE @PRequestorEmail " +
                    "ORDER BY ChangeRequestPID DESC"
                oSelectCommand = oDB.GetSqlStringCommand(strSQL)
                oDB.AddInParameter(oSelectCommand, "@DateEntered", SqlDbType.NVarChar, strDateEntered)
                oDB.AddInParameter(oSelectCommand, "@Subject", SqlDbType.NVarChar, "%" + strSubject + "%")
                oDB.AddInParameter(oSelectCommand, "@PRequestorName", SqlDbType.NVarChar, strPRequestorName)
                oDB.AddInParameter(oSelectCommand, "@PRequestorEmail", SqlDbType.NVarChar, strPRequestorEmail)
                oDR = oDB.ExecuteReader(oSelectCommand)
                Do While oDR.Read
                    intQueueID = CInt(oDR("QueueID"))
                    intChangeRequestID =
                        CInt(oDR("ChangeRequestID"))
                    ' The queue ID is read before the membership check because the close template
                    ' is looked up per queue below.
                    If oSecurityCheck.IsQueueMember(intQueueID) = False Then Continue Do

                    If Not IsDBNull(oDR("ChangeRequestPID")) Then
                        intPChangeRequestID = CInt(oDR("ChangeRequestPID"))
                    Else
                        intPChangeRequestID = 0
                    End If

                    strSubject = CStr(oDR("Subject"))
                    strDateEntered = oDateFormatTools.DisplayFormat(CDate(oDR("DateEntered")), True)
                    ' The same delimited-list test as the dead path keeps parents of already
                    ' collected children from being closed.
                    If intPChangeRequestID = 0 And InStr(";" + strChangeRequestCloseIDs, ";" + intChangeRequestID.ToString + ";", CompareMethod.Text) = 0 Then
                        ' Both timestamps use the server's current time formatted as text, and the
                        ' resolving user is the logged-in user.
                        strChangeRequestUpdateBulkQuery = "UPDATE tbl_ChangeRequests " +
                            "Set SysReplication = " +
                            intSysReplication.ToString + ", " +
                            "ChangeRequestStatusID = 3, " +
                            "Closed = '" + Format(Now, "yyyy/MM/dd HH:mm:ss") + "', " +
                            "PerformedOn = '" + Format(Now, "yyyy/MM/dd HH:mm:ss") + "', " +
                            "ResUserID = " + CStr(oSecurityCheck.UserID) +
                            "WHERE ChangeRequestID = " +
                            intChangeRequestID.ToString

                        oDB.ExecuteNonQuery(CommandType.Text, 
                            strChangeRequestUpdateBulkQuery)

                        'New - Retrieve ChangeRequest Details for Closing Actions
                        Dim oQueueDetails As New QueueDetails
                        oQueueDetails.ConnectionString =
                            strConnect
                        ' The close template is looked up from the row's queue. intCloseTemplateID
                        ' is not reset per row, so if the lookup fails it keeps the previous row's
                        ' value, or 0 on the first row.
                        oQueueDetails.QueueID = intQueueID
                        If oQueueDetails.GetQueueDetails Then
                            intCloseTemplateID =
                                CInt(oQueueDetails.CallCloseTemplateID)
                        End If
                        oQueueDetails = Nothing

                        ' Loads the request just closed into MailUtil so the template placeholders
                        ' parse against that request.
                        oMailUtil.GetChangeRequestDetails(intChangeRequestID)

                        'Close Mail Templates
                        Dim oCallUpdateTemplateDetails As New CallUpdateTemplateDetails
                        oCallUpdateTemplateDetails.ConnectionString =
                            strConnect
                        oCallUpdateTemplateDetails.TemplateID = intCloseTemplateID

                        ' A subject of "[IGNORE]" or empty leaves the stored subject in place.
                        ' Otherwise the parsed subject replaces strSubject for the audit entry and
                        ' the summary.
                        If oCallUpdateTemplateDetails.GetCallUpdateTemplateDetails Then
                            If oCallUpdateTemplateDetails.Subject <> "[IGNORE]" And oCallUpdateTemplateDetails.Subject <> "" Then
                                strSubject = oMailUtil.ParseMailText(oCallUpdateTemplateDetails.Subject, intRegion, False)
                            End If

                            ' The body is skipped when it contains "[IGNORE]" anywhere,
                            ' case-insensitively, or is empty. The subject is skipped only on an
                            ' exact match.
                            If InStr(oCallUpdateTemplateDetails.Body, "[IGNORE]", CompareMethod.Text) = 0 And _
                                oCallUpdateTemplateDetails.Body <> "" Then

                                oMailUtil.ParseMailText(oCallUpdateTemplateDetails.Body, intRegion, True)
                            End If
                        End If
                        oCallUpdateTemplateDetails = Nothing

                        ' The "from" title is the chosen request's status, which every closed row
                        ' shares because of the status filter.
                        Dim strMessage As String = CStr(oGlobalSettings.SysLabels("SysLabel45")) + " Status changed from " + strChangeRequestStatus + " to " + CStr(oGlobalSettings.SysChangeRequestStatus(3)) + " via Bulk " + CStr(oGlobalSettings.SysChangeRequestStatus(3)) + "."
                        Dim lngCRActionTypeID As Integer = 239
                        oChangeRequestActionDetails.Update_AuditLog(intChangeRequestID, 0, _
                            intSiteID, lngCRActionTypeID, oSecurityCheck.UserID, _
                            strMessage, "", _
                            "", "", "", _
                            strSubject, "", "", _
                            0, 0, 1, 1, strGeoLocation)

                        ' The summary shows the template-parsed subject when one was applied,
                        ' HTML-encoded.
                        hdnBulkClose.Value = hdnBulkClose.Value + CStr(oGlobalSettings.SysLabels("SysLabel42")) + ": " + intChangeRequestID.ToString + "<br />Status: " + strChangeRequestStatus + "<br />" + "Subject: " + Server.HtmlEncode(strSubject) + "<br />" + "Logged Date: " + strDateEntered + "<br /><br />"

                    Else
                        If InStr(";" + strChangeRequestCloseIDs, ";" + intChangeRequestID.ToString + ";", CompareMethod.Text) = 0 And _
                            intChangeRequestID > 0 Then

                            strChangeRequestCloseIDs = strChangeRequestCloseIDs +
                                intChangeRequestID.ToString + ";"
                        End If
                        If InStr(";" + strChangeRequestCloseIDs, ";" + intPChangeRequestID.ToString + ";", CompareMethod.Text) = 0 And
                            intPChangeRequestID > 0 Then

                            strChangeRequestCloseIDs = strChangeRequestCloseIDs +
                                intPChangeRequestID.ToString + ";"
                        End If
                    End If
                Loop
                oDR.Close()
                oDR = Nothing

                ' The header and skipped list are built the same way as in MarkBulkDead.
                If hdnBulkClose.Value <> "" Or strChangeRequestCloseIDs <> "" Then
                    hdnBulkClose.Value = "<b>The " + CStr(oGlobalSettings.SysLabels("SysLabel44")).ToLower + " below have successfully been '" + CStr(oGlobalSettings.SysChangeRequestStatus(3)) + "'</b><br /><br />" + hdnBulkClose.Value
                    If strChangeRequestCloseIDs <> "" Then
                        hdnBulkClose.Value = hdnBulkClose.Value + "<br /><br />" + _
                            "The " + CStr(oGlobalSettings.SysLabels("SysLabel42")).ToLower + " below cannot be '" + CStr(oGlobalSettings.SysChangeRequestStatus(3)) + "', as they have dependency records. You must '" + CStr(oGlobalSettings.SysChangeRequestStatus(3)) + "' them individually.<br />" + _
                            Replace(strChangeRequestCloseIDs, ";", "<br />", 1, -1, CompareMethod.Text) + "<br />"
                    End If
                End If
            Else

                ' The chosen request has a parent, so nothing is closed and only this message is
                ' set.
                hdnBulkClose.Value = CStr(oGlobalSettings.SysLabels("SysLabel42")) + " " + intChangeRequestID.ToString + " has dependency records. Can only be '" + CStr(oGlobalSettings.SysChangeRequestStatus(3)) + "' individually."

            End If

        End If
    End Sub

    ''' <summary>
    ''' Runs as each grid item is bound. Only data rows are handled, so header and footer items are
    ''' left as they are. It sets the click handlers, status icons, priority, trimmed subject,
    ''' formatted dates, alert colour, overdue mark, requestor names, status title and the dead
    ''' button from the row's columns.
    ''' </summary>
    Sub CheckChangeRequest(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            Dim oDataRowView As DataRowView = CType(objArgs.Item.DataItem, DataRowView)
            Dim dtmDueDate As Date = Date.MinValue
            Dim strdtmDueDate As String = String.Empty
            Dim dtmDateEntered As Date = Date.MinValue
            Dim strdtmDateEntered As String = String.Empty
            Dim strChangeRequestTitle As String = String.Empty
            Dim strChangeRequestStatusTitle As String = String.Empty
            Dim intCharCount As Integer = 0
            Dim intLoopPos As Integer = 0
            Dim intLoopCount As Integer = 0
            Dim intAlert As Integer = 0
            Dim intAlertTimePassed As Integer = 0
            Dim intCaseDuration As Integer = 0
            Dim intDeadlineTimeRemaining As Integer = 0
            Dim intQueueID As Integer = 0
            Dim intChangeRequestStatusID As Integer = 0
            Dim intActiveActions As Integer = 0
            Dim objImage As Web.UI.WebControls.Image
            Dim blnHasChildChangeRequests As Boolean = False
            Dim intNumChildChangeRequestCount As Integer = 0
            Dim blnHasLinkChangeRequests As Boolean = False
            Dim intNumLinkChangeRequestCount As Integer = 0

            'Attach a hyperlink event to the user's row
            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & objArgs.Item.DataItem("ChangeRequestID") & "');"
            ' Each row passes its ID to the client-side click, double-click and context-menu
            ' handlers. The context handler returns false so the browser menu does not open.
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & objArgs.Item.DataItem("ChangeRequestID") & "');"
            objArgs.Item.Attributes("oncontextmenu") = "goContext(this, '" & objArgs.Item.DataItem("ChangeRequestID") & "'); return false;"
            strChangeRequestTitle = ""

            ' The lock icon shows only for a non-zero lock value, and clicking it asks to unlock.
            ' The tooltip is built from the first name, then " " plus the last name.
            objImage = objArgs.Item.FindControl("imgLocked")
            If Not IsDBNull(oDataRowView("ChangeRequestLocked")) Then
                If CInt(oDataRowView("ChangeRequestLocked")) <> 0 Then
                    objImage.ImageUrl = "images/lock1.png"
                    objImage.Attributes.Add("onclick", "cmdUnlockChangeRequest('" & objArgs.Item.DataItem("ChangeRequestID") & "');")
                    If Not IsDBNull(oDataRowView("LOCKFN")) Then
                        objImage.AlternateText = CStr(oDataRowView("LOCKFN"))
                        objImage.Attributes.Add("title", CStr(oDataRowView("LOCKFN")))
                    End If
                    If Not IsDBNull(oDataRowView("LOCKLN")) Then
                        objImage.AlternateText = objImage.AlternateText + " " + CStr(oDataRowView("LOCKLN"))
                        objImage.Attributes.Add("title", objImage.AlternateText)
                    End If
                Else
                    objImage.Visible = False
                End If
            Else
                objImage.Visible = False
            End If

            objImage = objArgs.Item.FindControl("imgEmailUpdate")
            If Not IsDBNull(oDataRowView("NumEmails")) Then
                If CInt(oDataRowView("NumEmails")) <> 0 Then
                    objImage.ImageUrl = "images/email1.png"
                    objImage.AlternateText = "Email Update (" + CStr(oDataRowView("NumEmails")) + ")"
                    objImage.Attributes.Add("title", "Email Update (" + CStr(oDataRowView("NumEmails")) + ")")
                Else
                    objImage.Visible = False
                End If
            Else
                objImage.Visible = False
            End If

            'Show the Children
            objImage = objArgs.Item.FindControl("imgChildChangeRequests")
            ' Reset for each row so an earlier row's count cannot carry over. The icon shows only
            ' for a count above 0.
            blnHasChildChangeRequests = False
            intNumChildChangeRequestCount = 0

            If Not IsDBNull(oDataRowView("NumChildChangeRequests")) Then
                If CInt(oDataRowView("NumChildChangeRequests")) > 0 Then
                    blnHasChildChangeRequests = True
                    intNumChildChangeRequestCount = CInt(oDataRowView("NumChildChangeRequests"))
                End If
            End If

            If blnHasChildChangeRequests Then
                objImage.ImageUrl = "images/pchild.png"
                objImage.AlternateText = "Children (" + intNumChildChangeRequestCount.ToString + ")"
                objImage.Attributes.Add("title", "Children (" + intNumChildChangeRequestCount.ToString + ")")
            Else
                objImage.Visible = False
            End If


            'Show the Links
            objImage = objArgs.Item.FindControl("imgLinkChangeRequests")
            ' Follows the same pattern as children: the icon and count show only for a positive
            ' link count.
            blnHasLinkChangeRequests = False
            intNumLinkChangeRequestCount = 0

            If Not IsDBNull(oDataRowView("NumLinkChangeRequests")) Then
                If CInt(oDataRowView("NumLinkChangeRequests")) > 0 Then
                    blnHasLinkChangeRequests = True
                    intNumLinkChangeRequestCount = CInt(oDataRowView("NumLinkChangeRequests"))
                End If
            End If

            If blnHasLinkChangeRequests Then
                objImage.ImageUrl = "images/link.png"
                objImage.AlternateText = "Links (" + intNumLinkChangeRequestCount.ToString + ")"
                objImage.Attributes.Add("title", "Links (" + intNumLinkChangeRequestCount.ToString + ")")
            Else
                objImage.Visible = False
            End If

            ' The queue ID is needed later to load that queue's alerts in the per-user view.
            If Not IsDBNull(oDataRowView("QueueID")) Then
                intQueueID = CInt(oDataRowView("QueueID"))
            Else
                intQueueID = 0
            End If


            If Not IsDBNull(oDataRowView("ChangeRequestStatusID")) Then
                intChangeRequestStatusID = CInt(oDataRowView("ChangeRequestStatusID"))
            Else
                intChangeRequestStatusID = 0
            End If

            If Not IsDBNull(oDataRowView("ChangeRequestStatusTitle")) Then
                strChangeRequestStatusTitle = CStr(oDataRowView("ChangeRequestStatusTitle"))
            Else
                strChangeRequestStatusTitle = ""
            End If

            intActiveActions = 0
            If Not IsDBNull(oDataRowView("ActiveActions")) Then
                intActiveActions = CInt(oDataRowView("ActiveActions"))
            End If


            'Show the actions
            objImage = objArgs.Item.FindControl("imgActions")
            If Not IsDBNull(oDataRowView("NumActions")) Then
                If CInt(oDataRowView("NumActions")) <> 0 Then
                    ' The task icon has two images: one when no actions are active and the other
                    ' when at least one is active.
                    If intActiveActions = 0 Then
                        objImage.ImageUrl = "images/task2.png"
                    Else
                        objImage.ImageUrl = "images/task1.png"
                    End If
                    objImage.AlternateText = "Tasks (" + CStr(oDataRowView("NumActions")) + ")"
                    objImage.Attributes.Add("title", "Tasks (" + CStr(oDataRowView("NumActions")) + ")")
                Else
                    objImage.Visible = False
                End If
            Else
                objImage.Visible = False
            End If

            objImage = objArgs.Item.FindControl("imgAttachment")
            If Not IsDBNull(oDataRowView("NumAtt")) Then
                If CInt(oDataRowView("NumAtt")) <> 0 Then
                    objImage.ImageUrl = "images/attachments.png"
                    objImage.AlternateText = "Attachments (" + CStr(oDataRowView("NumAtt")) + ")"
                    objImage.Attributes.Add("title", "Attachments (" + CStr(oDataRowView("NumAtt")) + ")")
                Else
                    objImage.Visible = False
                End If
            Else
                objImage.Visible = False
            End If

            Dim strPriorityID As String = ""
            Dim strPriorityLabel As String = ""
            Dim lblControl As Web.UI.WebControls.Label
            lblControl = objArgs.Item.FindControl("priority")

            ' The priority label is used only when a priority ID exists and the label is not
            ' blank. A NULL priority leaves the cell empty.
            If Not IsDBNull(oDataRowView("PriorityID")) Then
                strPriorityID = CInt(oDataRowView("PriorityID")).ToString
                If Not IsDBNull(oDataRowView("PriorityLabel")) Then
                    If CStr(oDataRowView("PriorityLabel")).Trim <> "" Then
                        strPriorityLabel = CStr(oDataRowView("PriorityLabel"))
                    End If
                End If
            End If

            ' With a label, the ID is always shown and the label text is added only when that
            ' setting is on. The label is always the tooltip.
            If strPriorityLabel <> "" Then
                If blnShowPriorityLabel Then
                    lblControl.Text = strPriorityID + " " + strPriorityLabel
                Else
                    lblControl.Text = strPriorityID
                End If
                lblControl.ToolTip = strPriorityLabel
            Else
                lblControl.Text = strPriorityID
            End If

            lblControl = objArgs.Item.FindControl("changerequestDesc")
            If Not IsDBNull(oDataRowView("Subject")) Then
                strChangeRequestTitle = CStr(oDataRowView("Subject"))
            End If
            ' Long subjects are cut at the first space at or after character 500. For example, 520
            ' characters with a space at 503 keep 503 and add "more...". With no space after 500,
            ' the loop runs to the end, so the whole subject is kept and "more..." is still added.
            intCharCount = 500
            If Len(strChangeRequestTitle) > intCharCount Then
                Do While Len(strChangeRequestTitle) > intCharCount AndAlso Not Mid(strChangeRequestTitle, intCharCount, 1) = " "
                    intCharCount += 1
                Loop
                strChangeRequestTitle = Mid(strChangeRequestTitle, 1, intCharCount) + vbCrLf + vbCrLf + "more..."
            End If
            lblControl.Text = Server.HtmlEncode(strChangeRequestTitle)

            'Date Entered
            lblControl = objArgs.Item.FindControl("dateEntered")
            If Not IsDBNull(oDataRowView("DateEntered")) Then
                dtmDateEntered = CDate(oDataRowView("DateEntered"))
                ' Negative region values use a 24-hour clock. Positive values and the default use
                ' a 12-hour clock with AM/PM. Values -1 and 1 put the month first, and all others
                ' put the day first.
                Select Case intRegion
                    Case -1 'United States
                        strdtmDateEntered = Format(dtmDateEntered, "MM/dd/yyyy") & "<br />" & Format(dtmDateEntered, "HH:mm:ss")
                    Case -2 'Europe
                        strdtmDateEntered = Format(dtmDateEntered, "dd/MM/yyyy") & "<br />" & Format(dtmDateEntered, "HH:mm:ss")
                    Case 1 'United States
                        strdtmDateEntered = Format(dtmDateEntered, "MM/dd/yyyy") & "<br />" & Format(dtmDateEntered, "h:mm:ss tt")
                    Case 2 'Europe
                        strdtmDateEntered = Format(dtmDateEntered, "dd/MM/yyyy") & "<br />" & Format(dtmDateEntered, "h:mm:ss tt")
                    Case Else
                        strdtmDateEntered = Format(dtmDateEntered, "dd/MM/yyyy") & "<br />" & Format(dtmDateEntered, "h:mm:ss tt")
                End Select
                lblControl.Text = strdtmDateEntered
            End If

            'Overdue Date
            lblControl = objArgs.Item.FindControl("alert")
            If Not IsDBNull(oDataRowView("DueDate")) Then
                dtmDueDate = CDate(oDataRowView("DueDate"))
                Select Case intRegion
                    Case -1 'United States
                        strdtmDueDate = Format(dtmDueDate, "MM/dd/yyyy") & "<br />" & Format(dtmDueDate, "HH:mm:ss")
                    Case -2 'Europe
                        strdtmDueDate = Format(dtmDueDate, "dd/MM/yyyy") & "<br />" & Format(dtmDueDate, "HH:mm:ss")
                    Case 1 'United States
                        strdtmDueDate = Format(dtmDueDate, "MM/dd/yyyy") & "<br />" & Format(dtmDueDate, "h:mm:ss tt")
                    Case 2 'Europe
                        strdtmDueDate = Format(dtmDueDate, "dd/MM/yyyy") & "<br />" & Format(dtmDueDate, "h:mm:ss tt")
                    Case Else
                        strdtmDueDate = Format(dtmDueDate, "dd/MM/yyyy") & "<br />" & Format(dtmDueDate, "h:mm:ss tt")
                End Select
                ' Rows with status 3, 6 or 8 are never coloured. The due date is still formatted
                ' and may still be marked overdue below.
                intAlert = 0
                If intChangeRequestStatusID <> 3 And intChangeRequestStatusID <> 6 And intChangeRequestStatusID <> 8 Then
                    ' In the per-user view the row's queue alerts are loaded here. If loading
                    ' fails, the table stays blank from the previous clear and the row gets no
                    ' colour.
                    If blnMyCasesView Then
                        'Fill up the alerts
                        oVisualAlerts.QueueID = intQueueID
                        If oVisualAlerts.GetVisualAlerts Then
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
                    End If
                    ' The levels are scanned from 10 down to 1, and each level that passes
                    ' overwrites intAlert, so the lowest passing level wins. For example, in
                    ' minute mode with level 3 at 60 and level 1 at 30, a request due in 45
                    ' minutes gets level 3.
                    intLoopCount = 10
                    Do While intLoopCount >= 1
                        If IsNumeric(strAlerts(intLoopCount, 1)) And strAlerts(intLoopCount, 2) <> "" Then
                            intDeadlineTimeRemaining = CInt(strAlerts(intLoopCount, 1))
                            Select Case intAlertUnits
                                Case 0 '"Minutes"
                                    ' Passes when the minutes left until the due date are fewer
                                    ' than the threshold. A past due date gives a negative number,
                                    ' which passes every threshold.
                                    If DateDiff(DateInterval.Minute, System.DateTime.Now, dtmDueDate) < intDeadlineTimeRemaining Then
                                        intAlert = intLoopCount
                                    End If
                                Case 1
                                    ' Percentage mode: entered 10:00 and due 14:00 gives 240
                                    ' minutes. At 13:00, 180 minutes have passed, which is 75, so
                                    ' a threshold of 50 passes. A zero span leaves the position at
                                    ' 0.
                                    intCaseDuration = DateDiff(DateInterval.Minute, dtmDateEntered, dtmDueDate)
                                    intAlertTimePassed = DateDiff(DateInterval.Minute, dtmDateEntered, System.DateTime.Now)
                                    intLoopPos = 0
                                    If intCaseDuration <> 0 Then
                                        intLoopPos = Math.Abs((intAlertTimePassed / intCaseDuration) * 100)
                                    End If
                                    If intLoopPos > intDeadlineTimeRemaining Then
                                        intAlert = intLoopCount
                                    End If
                            End Select
                        End If
                        intLoopCount = intLoopCount - 1
                    Loop

                    ' The level's colour is appended to any existing inline style, so the row
                    ' background follows that alert.
                    If intAlert <> 0 Then
                        objArgs.Item.Attributes("style") = objArgs.Item.Attributes("style") + ";" + "background-color: " + strAlerts(intAlert, 2) + ";"
                    End If

                    ' The table is cleared after each row in the per-user view so the next row,
                    ' possibly from another queue, does not reuse these thresholds.
                    If blnMyCasesView Then
                        strAlerts(1, 1) = ""
                        strAlerts(1, 2) = ""
                        strAlerts(2, 1) = ""
                        strAlerts(2, 2) = ""
                        strAlerts(3, 1) = ""
                        strAlerts(3, 2) = ""
                        strAlerts(4, 1) = ""
                        strAlerts(4, 2) = ""
                        strAlerts(5, 1) = ""
                        strAlerts(5, 2) = ""
                        strAlerts(6, 1) = ""
                        strAlerts(6, 2) = ""
                        strAlerts(7, 1) = ""
                        strAlerts(7, 2) = ""
                        strAlerts(8, 1) = ""
                        strAlerts(8, 2) = ""
                        strAlerts(9, 1) = ""
                        strAlerts(9, 2) = ""
                        strAlerts(10, 1) = ""
                        strAlerts(10, 2) = ""
                    End If

                End If

                ' Overdue applies when the due time has passed and the status is not 3, 5 or 6.
                ' Status 5 instead shows the date struck through with its status title.
                If DateDiff(DateInterval.Minute, System.DateTime.Now, dtmDueDate) < 0 And intChangeRequestStatusID <> 3 And intChangeRequestStatusID <> 5 And intChangeRequestStatusID <> 6 Then
                    lblControl.Text = strdtmDueDate + "<br /><b><font color=" + Chr(34) + "#FF0000" + Chr(34) + ">Overdue</font></b>"
                Else
                    If intChangeRequestStatusID = 5 Then
                        lblControl.Text = "<s>" + strdtmDueDate + "</s>" + "<br /><b><font color=" + Chr(34) + "#0000FF" + Chr(34) + ">" + strChangeRequestStatusTitle + "</font></b>"
                    Else
                        lblControl.Text = strdtmDueDate
                    End If
                End If

            End If

            'CFN, CLN, CUsername, RFN, RLN, RUsername, 
            lblControl = objArgs.Item.FindControl("requestors")
            ' Two lines are built: the C names first, then the R names after a break. Each name
            ' part is HTML-encoded.
            Dim strC As String = String.Empty
            Dim strR As String = String.Empty

            If Not IsDBNull(oDataRowView("CFN")) Then
                strC = strC + Server.HtmlEncode(CStr(oDataRowView("CFN")))
            End If
            If Not IsDBNull(oDataRowView("CLN")) Then
                strC = strC +
                    "&nbsp;" + Server.HtmlEncode(CStr(oDataRowView("CLN")))
            End If

            If Not IsDBNull(oDataRowView("RFN")) Then
                strR = strR + Server.HtmlEncode(CStr(oDataRowView("RFN")))
            End If
            If Not IsDBNull(oDataRowView("RLN")) Then
                strR = strR +
                    "&nbsp;" + Server.HtmlEncode(CStr(oDataRowView("RLN")))
            End If

            ' A user counts as VIP when the username contains the configured tag,
            ' case-insensitively. A blank tag turns the check off. The colour text is inserted
            ' into the markup unencoded.
            If Not IsDBNull(oDataRowView("CUsername")) Then
                If strVIPTag.Trim <> "" AndAlso InStr(CStr(oDataRowView("CUsername")).Trim, strVIPTag.Trim, CompareMethod.Text) > 0 Then
                    strC = "<FONT COLOR=" + Chr(34) + strVIPColor + Chr(34) + "><b>" + strC + "</b></FONT>"
                End If
            End If
            If Not IsDBNull(oDataRowView("RUsername")) Then
                If strVIPTag.Trim <> "" AndAlso InStr(CStr(oDataRowView("RUsername")).Trim, strVIPTag.Trim, CompareMethod.Text) > 0 Then
                    strR = "<FONT COLOR=" + Chr(34) + strVIPColor + Chr(34) + "><b>" + strR + "</b></FONT>"
                End If
            End If

            lblControl.Text = strC + "<br />" + strR

            'ChangeRequestStatusTitle
            lblControl = objArgs.Item.FindControl("changerequestStatus")
            ' Status 1 is shown in bold and all other statuses as plain text.
            If intChangeRequestStatusID = 1 Then
                lblControl.Text = "<b>" + strChangeRequestStatusTitle + "</b>"
            Else
                lblControl.Text = strChangeRequestStatusTitle
            End If

            ' The dead button is set up only when the feature is on and the row is not already
            ' status 6. Its text is that status's configured name.
            If blnEnableDead And intChangeRequestStatusID <> 6 Then
                Dim btnControl As Web.UI.WebControls.Button
                btnControl = CType(objArgs.Item.FindControl("btnDead"), Web.UI.WebControls.Button)
                btnControl.Text = CStr(oGlobalSettings.SysChangeRequestStatus(6))
                btnControl.Attributes.Add("onclick", "cmdGotoChangeRequest('" & objArgs.Item.DataItem("ChangeRequestID") & "', '12');")
            End If

        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the status dropdown from the status table sorted by title, and adds the 0 and -1
    ''' entries that Show_ChangeRequests_By_Page maps to fixed codes. It then selects the active
    ''' filter value. It always returns True.
    ''' </summary>
    Public Function Set_Status(ByVal intListValue As Integer, ByVal intCustomMode As Integer) As Boolean
        Dim intListIndex As Integer = 0
        Dim oDB As New SqlDatabase(strConnect)
        Dim oDataSet As New DataSet

        'Fill the Status
        strSQL = "SELECT ChangeRequestStatusID, ChangeRequestStatusTitle FROM tbl_ChangeRequestStatus " +
            "ORDER BY ChangeRequestStatusTitle"
        oDataSet = oDB.ExecuteDataSet(CommandType.Text, strSQL)

        lstStatus.DataSource = oDataSet.Tables(0).DefaultView
        lstStatus.DataValueField = "ChangeRequestStatusID"
        lstStatus.DataTextField = "ChangeRequestStatusTitle"
        lstStatus.DataBind()
        ' "Current" (0) goes first, and in mode 1000 "All" (-1) is inserted above it, giving All,
        ' Current, then the table rows.
        lstStatus.Items.Insert(0, New ListItem("Current", "0"))
        If intCustomMode = 1000 Then
            lstStatus.Items.Insert(0, New ListItem("All", "-1"))
        End If

        ' FindByValue returns Nothing for an unknown value, so IndexOf gives -1 and the default
        ' first item stays selected. This happens, for example, with -1 outside mode 1000.
        intListIndex = lstStatus.Items.IndexOf(lstStatus.Items.FindByValue(intListValue.ToString))
        If intListIndex <> -1 Then
            lstStatus.SelectedIndex = intListIndex
        End If
        oDataSet.Dispose()
        oDataSet = Nothing
        Set_Status = True
    End Function

End Class
