' Lists change requests in a paged, sortable grid whose extra columns come from
' custom_changerequests.xml and whose rows come from the stored procedure
' sp_Get_Custom_ChangeRequests_By_Page. Page_Load authorises the user, takes filters from the
' query string on first load or from hidden fields on postback, and runs any pending unlock,
' mark-as-read or bulk status action. It then fetches one page, and fetches again once if the page
' number is past the end. Show_ChangeRequests_By_Page appends the XML columns and records each in
' oSortableColumnList at its grid index, which CheckChangeRequest reads to fill each row's cells.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Partial Public Class custom_changerequests
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shared SQL text buffer: each method that uses it assigns it before running it, so it carries
    ''' no state from one method to the next.
    ''' </summary>
    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Read when the page object is built and used for every SqlDatabase created here. The helper
    ''' objects oSecurityCheck, oUtils1 and oVisualAlerts get oGlobalSettings.ConnectionString in
    ''' Page_Load instead.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString

    ''' <summary>
    ''' Copied from oGlobalSettings in Page_Load and read per row by CheckChangeRequest. intRegion
    ''' picks the date layout, intAlertUnits picks minute (0) or percent (1) alert thresholds,
    ''' blnEnableDead adds the row button, and strVIPTag with strVIPColor highlight matching
    ''' requestors.
    ''' </summary>
    Dim intRegion As Integer = 0
    Dim intAlertUnits As Integer = 0
    Dim blnEnableDead As Boolean = False
    Dim strVIPTag As String = String.Empty
    Dim strVIPColor As String = String.Empty
    ''' <summary>
    ''' On postback this holds the page count from the previous render, read from txtMaxPages to
    ''' clamp navigation; after the fetch it is recomputed from the new total, and 0 means no
    ''' records.
    ''' </summary>
    Dim intMaxPages As Integer = 0
    ''' <summary>
    ''' Rows per page. Page_Load takes it from GlobalSettings.PageSize, clamped to 1..200, with 10
    ''' when that setting is not numeric.
    ''' </summary>
    Dim intPageSize As Integer = 0
    ''' <summary>
    ''' One-based page to show. It becomes 0 only when the query returns no records, so the labels
    ''' then read page 0 of 0.
    ''' </summary>
    Dim intPageNum As Integer = 1
    ''' <summary>
    ''' Filled ByRef from the TotalRecords output parameter of the stored procedure on each call to
    ''' Show_ChangeRequests_By_Page.
    ''' </summary>
    Dim intTotalRecords As Integer = 0

    ''' <summary>
    ''' Signed page step posted in txtDir and added to the current page. Page_Load writes 0 back
    ''' after rendering, so a later postback without a new step stays on the same page.
    ''' </summary>
    Dim intDirection As Integer = 0

    ''' <summary>
    ''' While False, Page_Load hides grid column 0 whenever the query returned records.
    ''' </summary>
    Dim blnShowChangeRequestTools As Boolean = False
    ''' <summary>
    ''' Set only when GlobalSettings.ShowPriorityLabel is numeric and equal to 1. The priority cell
    ''' then shows the label text after the number instead of only in the tooltip.
    ''' </summary>
    Dim blnShowPriorityLabel As Boolean = False
    ''' <summary>
    ''' Taken from Session("HD_GEOLOCATION") when present; the bulk dead and bulk close actions pass
    ''' it to each audit-log entry they write.
    ''' </summary>
    Dim strGeoLocation As String = String.Empty

    Public oUtils1 As New utils1
    Public oVisualAlerts As New VisualAlerts

    ''' <summary>
    ''' Parsed form of one Column element of the XML. SortID selects the sort-link number and, in
    ''' CheckChangeRequest, the built-in cell rendering; DataField is a single field name or several
    ''' names joined by +.
    ''' </summary>
    Public Class CustomColumn
        Public SortID As Integer = 0
        Public ColumnHeader As String = String.Empty
        Public ColumnPrefix As String = String.Empty
        Public UseSystemLabel As Boolean = False
        Public DataField As String = String.Empty
    End Class
    ''' <summary>
    ''' Indexed by grid column position. The first XML column lands at 7, so slots 0 to 6 stay
    ''' Nothing and the 51 slots hold at most 44 XML columns. Header building and row formatting
    ''' both skip Nothing slots.
    ''' </summary>
    Dim oSortableColumnList(50) As CustomColumn

    ''' <summary>
    ''' Visual alert table used for rows 1 to 10; row 0 and column 0 stay unused. (N,1) is the
    ''' threshold as text and (N,2) the colour. For a queue it is filled once per request; without a
    ''' queue it is filled per row.
    ''' </summary>
    Dim strAlerts(10, 2) As String
    ''' <summary>
    ''' True when no queue is selected. CheckChangeRequest then loads alerts for each row's own
    ''' queue and clears them after that row.
    ''' </summary>
    Dim blnMyCasesView As Boolean = False

    ''' <summary>
    ''' RunCheck must run before UserID, IsAdministrator or the membership checks are read from this
    ''' object.
    ''' </summary>
    Dim oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New GlobalSettings

    ''' <summary>
    ''' Works in a fixed order: access and licence checks, settings, filter state, pending actions,
    ''' write-back of state to hidden fields, alerts, data fetch, paging controls, and finally the
    ''' status list. Actions run before the fetch so the grid already shows their effect.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim intUserID As Integer = 0
        Dim intUnlockChangeRequestID As Integer = 0
        Dim intMarkAsRead As Integer = 0
        Dim intQueueID As Integer = 0
        Dim intGroupID As Integer = 0
        Dim intUserID_f As Integer = 0
        Dim intKey1ID As Integer = 0
        Dim intKey2ID As Integer = 0
        Dim intKey3ID As Integer = 0
        Dim intChangeRequestStatusID As Integer = 0
        Dim intOrderByID As Integer = 0
        Dim intCustomMode As Integer = 0
        Dim strReqContactEmail As String = String.Empty

        ' Connection strings are set before any helper is used, because RunCheck below already
        ' needs the database.
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString
        oVisualAlerts.ConnectionString = oGlobalSettings.ConnectionString

        divCustomColumn.Visible = False
        ' A failed check redirects to denied.aspx. Response.Redirect with one argument ends the
        ' response, so no code below runs for that request. Only administrators get the
        ' custom-column panel.
        If oSecurityCheck.RunCheck = True Then
            intUserID = oSecurityCheck.UserID
            If oSecurityCheck.IsAdministrator = True Then
                divCustomColumn.Visible = True
            End If
        Else
            intUserID = -1
            Response.Redirect("denied.aspx")
        End If


        ' The page needs a valid licence key and module 13 both enabled. If either check fails,
        ' blnLicensed stays False and the user is sent to LicenseRestriction.aspx with
        ' moduleid=13.
        Dim blnLicensed As Boolean = False
        Dim oApplicationLicense As New AlreRen.belroLor.Library.ApplicationLicense
        oApplicationLicense.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        If oApplicationLicense.CheckLicenseKey("") = True Then
            blnLicensed = oApplicationLicense.CheckModule(13)
        End If
        oApplicationLicense = Nothing

        If blnLicensed = False Then
            Response.Redirect("LicenseRestriction.aspx?moduleid=13")
        End If

        intRegion = oGlobalSettings.Region
        intAlertUnits = oGlobalSettings.AlertUnits
        blnEnableDead = oGlobalSettings.EnableDead
        strVIPTag = oGlobalSettings.VIPTag
        strVIPColor = oGlobalSettings.VIPColor

        ' Worked values: PageSize 500 gives 200, while 0 or -5 gives 10. A non-numeric setting
        ' leaves the starting 10.
        intPageSize = 10
        If IsNumeric(oGlobalSettings.PageSize) = True Then
            intPageSize = oGlobalSettings.PageSize
            If intPageSize < 1 Then
                intPageSize = 10
            End If
            If intPageSize > 200 Then
                intPageSize = 200
            End If
        End If

        ' The tools flag starts off on every request. The priority-label flag turns on only for
        ' the numeric value 1; any other value, numeric or not, leaves it off.
        blnShowChangeRequestTools = False
        blnShowPriorityLabel = False
        If IsNumeric(oGlobalSettings.ShowPriorityLabel) = True Then
            If oGlobalSettings.ShowPriorityLabel = 1 Then
                blnShowPriorityLabel = True
            End If
        End If

        ' Defaults used when neither the query string nor the posted hidden fields supply a value.
        ' The sort default is replaced from the XML just below.
        intCustomMode = 0
        intQueueID = 0
        intGroupID = 0
        intUserID_f = 0
        intKey1ID = 0
        intKey2ID = 0
        intKey3ID = 0
        intChangeRequestStatusID = 0
        intOrderByID = 1
        intDirection = 0
        intUnlockChangeRequestID = 0
        intMarkAsRead = 0

        ' The XML is read on every request. Its first Columns element must carry a numeric
        ' defaultsort attribute, or CType throws. On first load a numeric orderbyid in the query
        ' string replaces this default; on postback txtOrderByID does.
        Dim xmlDoc As New XmlDocument
        xmlDoc.Load(Server.MapPath("custom_changerequests.xml"))
        intOrderByID = CType(xmlDoc.GetElementsByTagName("Columns").Item(0).Attributes("defaultsort").InnerText, Integer)

        If IsNothing(Session("HD_GEOLOCATION")) = False Then
            strGeoLocation = Session("HD_GEOLOCATION")
        End If

        ' First load takes each filter from the query string and ignores non-numeric values, so
        ' the default stays. reqcontactemail is taken as given and may be Nothing when absent.
        If Page.IsPostBack = False Then
            If IsNumeric(Request.QueryString("queueid")) = True Then
                intQueueID = CType(Request.QueryString("queueid"), Integer)
            End If
            If IsNumeric(Request.QueryString("groupid")) = True Then
                intGroupID = CType(Request.QueryString("groupid"), Integer)
            End If
            If IsNumeric(Request.QueryString("userid")) = True Then
                intUserID_f = CType(Request.QueryString("userid"), Integer)
            End If
            If IsNumeric(Request.QueryString("key1")) = True Then
                intKey1ID = CType(Request.QueryString("key1"), Integer)
            End If
            If IsNumeric(Request.QueryString("key2")) = True Then
                intKey2ID = CType(Request.QueryString("key2"), Integer)
            End If
            If IsNumeric(Request.QueryString("key3")) = True Then
                intKey3ID = CType(Request.QueryString("key3"), Integer)
            End If
            If IsNumeric(Request.QueryString("changerequeststatusid")) = True Then
                intChangeRequestStatusID = CType(Request.QueryString("changerequeststatusid"), Integer)
            End If
            If IsNumeric(Request.QueryString("orderbyid")) = True Then
                intOrderByID = CType(Request.QueryString("orderbyid"), Integer)
            End If
            If IsNumeric(Request.QueryString("custommode")) = True Then
                intCustomMode = CType(Request.QueryString("custommode"), Integer)
            End If
            strReqContactEmail = Request.QueryString("reqcontactemail")

            ' hdnEnableDead is written only on first load; later postbacks keep the value the form
            ' posts back.
            If blnEnableDead = True Then
                hdnEnableDead.Value = "1"
            Else
                hdnEnableDead.Value = "0"
            End If
        Else 'postback
            ' Postback reads the state that the previous render wrote near the end of Page_Load.
            ' CType assumes these fields still hold integers, which holds as long as only this
            ' page writes them.
            intCustomMode = CType(hdnCustomMode.Value, Integer)
            strReqContactEmail = hdnReqContactEmail.Value

            intQueueID = CType(txtQueueID.Value, Integer)
            intGroupID = CType(txtGroupID.Value, Integer)
            intUserID_f = CType(txtUserID.Value, Integer)
            intKey1ID = CType(txtKey1ID.Value, Integer)
            intKey2ID = CType(txtKey2ID.Value, Integer)
            intKey3ID = CType(txtKey3ID.Value, Integer)
            intChangeRequestStatusID = CType(txtChangeRequestStatusID.Value, Integer)
            intOrderByID = CType(txtOrderByID.Value, Integer)

            ' Example: the list posts page 3 and txtDir posts -1, giving page 2. From page 1 with
            ' -1 it clamps to 1, and from page 5 of 5 with +1 it clamps to 5. The upper clamp uses
            ' the previous page count and is skipped when that count was 0.
            intMaxPages = CType(txtMaxPages.Value, Integer)
            If IsNumeric(lstPageNum.Value) = True Then
                intPageNum = CType(lstPageNum.Value, Integer)
            Else
                intPageNum = 1
            End If
            If IsNumeric(txtDir.Value) = True Then
                intDirection = CType(txtDir.Value, Integer)
            End If
            intPageNum = intPageNum + intDirection
            If intPageNum < 1 Then
                intPageNum = 1
            End If
            If intMaxPages > 0 And intPageNum > intMaxPages Then
                intPageNum = intMaxPages
            End If

            ' A lock is released only when Lock_Lookup returns the current user's ID, so a lock
            ' held by another user stays. The ID is reset to 0 so the write-back below clears the
            ' field and the unlock does not repeat on the next postback.
            If IsNumeric(txtUnlockChangeRequestID.Value) = True Then
                intUnlockChangeRequestID = CType(txtUnlockChangeRequestID.Value, Integer)
                If intUnlockChangeRequestID <> 0 Then
                    If Lock_Lookup(intUnlockChangeRequestID) = intUserID Then
                        Lock_Unlock_ChangeRequest(intUnlockChangeRequestID, 0)
                    End If
                End If

                intUnlockChangeRequestID = 0
            End If
        End If

        ' Any queue filter needs queue membership; a non-member is redirected before any data is
        ' read or changed.
        If intQueueID > 0 Then
            If oSecurityCheck.IsQueueMember(intQueueID) = False Then
                Response.Redirect("denied.aspx")
            End If
        End If
        ' Without a queue filter, viewing another user's requests is refused unless the mode is 50
        ' or above or the user is an administrator. The check uses the requested user ID; from
        ' mode 50 up that ID is replaced by the signed-in user further down.
        If intQueueID = 0 And intUserID_f <> 0 And intUserID_f <> intUserID And intCustomMode < 50 And oSecurityCheck.IsAdministrator = False Then
            Response.Redirect("denied.aspx")
        End If

        ' Read on every request, not only on postback. Emails are marked read only when the
        ' security object's CheckChangeRequest returns nonzero for this request and user. The
        ' field is reset to 0 after rendering.
        If IsNumeric(txtMarkAsRead.Value) = True Then
            intMarkAsRead = CType(txtMarkAsRead.Value, Integer)
            If intMarkAsRead <> 0 AndAlso oSecurityCheck.CheckChangeRequest(intMarkAsRead, intUserID) <> 0 Then
                MarkEmailsAsRead(intMarkAsRead)
            End If
        End If

        ' Any numeric value starts a bulk action. Each method then replaces the field with HTML
        ' summary text or an empty string, neither numeric, so the action does not repeat on the
        ' next postback. A value of 0 does nothing and leaves the field at 0.
        If IsNumeric(hdnBulkDead.Value) = True Then
            MarkBulkDead()
        End If

        If IsNumeric(hdnBulkClose.Value) = True Then
            MarkBulkClose()
        End If


        ' The effective filters are written back so the next postback branch reads exactly what
        ' this request used.
        hdnCustomMode.Value = intCustomMode.ToString
        hdnReqContactEmail.Value = strReqContactEmail

        txtQueueID.Value = intQueueID.ToString
        txtGroupID.Value = intGroupID.ToString
        txtUserID.Value = intUserID_f.ToString
        txtKey1ID.Value = intKey1ID.ToString
        txtKey2ID.Value = intKey2ID.ToString
        txtKey3ID.Value = intKey3ID.ToString
        txtChangeRequestStatusID.Value = intChangeRequestStatusID.ToString
        txtOrderByID.Value = intOrderByID.ToString
        txtUnlockChangeRequestID.Value = intUnlockChangeRequestID.ToString

        ' With a queue, its alerts are loaded once here and shared by every row. Without one,
        ' CheckChangeRequest loads alerts per row from that row's QueueID.
        If intQueueID <> 0 Then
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
            blnMyCasesView = True
        End If

        ' Modes 0 and 1000 keep the status filter visible; every other mode hides divStatus.
        Select Case intCustomMode
            Case 0

            Case 1000

            Case Else
                divStatus.Visible = False
        End Select

        ' From mode 50 up, the user filter becomes the signed-in user. This comes after the access
        ' check above, which ran on the requested value.
        If intCustomMode >= 50 Then
            intUserID_f = oSecurityCheck.UserDetails.UserID
        End If

        ' Appends the XML columns and the trailing button column, binds the grid, and returns the
        ' total row count ByRef.
        Show_ChangeRequests_By_Page(intCustomMode, strReqContactEmail:=strReqContactEmail, intQueueID:=intQueueID, intGroupID:=intGroupID, intUserID:=intUserID_f, intKey1ID:=intKey1ID, intKey2ID:=intKey2ID, intKey3ID:=intKey3ID, intChangeRequestStatusID:=intChangeRequestStatusID, intOrderByID:=intOrderByID, intPageNum:=intPageNum, intPageSize:=intPageSize, intTotalRecords:=intTotalRecords)

        ' Example: 23 records at 10 per page gives Ceiling(2.3) = 3 pages. If page 4 was
        ' requested, the page drops to 3 and the grid is rebuilt. Columns from index 7 on are
        ' removed first, because the second call appends the XML columns and the button column
        ' again.
        intMaxPages = Math.Ceiling(CType(intTotalRecords, Double) / CType(intPageSize, Double))
        If intMaxPages > 0 And intPageNum > intMaxPages Then
            intPageNum = intMaxPages
            While gvChangeRequests.Columns.Count > 7
                gvChangeRequests.Columns.RemoveAt(7)
            End While
            Show_ChangeRequests_By_Page(intCustomMode, strReqContactEmail:=strReqContactEmail, intQueueID:=intQueueID, intGroupID:=intGroupID, intUserID:=intUserID_f, intKey1ID:=intKey1ID, intKey2ID:=intKey2ID, intKey3ID:=intKey3ID, intChangeRequestStatusID:=intChangeRequestStatusID, intOrderByID:=intOrderByID, intPageNum:=intPageNum, intPageSize:=intPageSize, intTotalRecords:=intTotalRecords)
            intMaxPages = Math.Ceiling(CType(intTotalRecords, Double) / CType(intPageSize, Double))
        End If
        ' With no records, the message is shown, the grid is hidden, and the page becomes 0, so
        ' the labels read page 0 of 0.
        If intMaxPages = 0 Then
            intPageNum = 0
            ltSysMsg.Text = "<br />&nbsp;<b>No Records To Display</b>"
            gvChangeRequests.Visible = False
        Else
            If blnShowChangeRequestTools = False Then
                gvChangeRequests.Columns(0).Visible = False
            End If
        End If

        ' Runs only after intPageNum and intMaxPages have their final values, since SetPaging
        ' builds the list from both.
        SetPaging()

        lblPageNum.Text = intPageNum.ToString
        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString

        ' These values are read back by the postback branch of the next request.
        lstPageNum.Value = intPageNum.ToString
        txtMaxPages.Value = intMaxPages.ToString
        ' The one-shot fields are reset so a later postback neither repeats a page step nor marks
        ' the same emails read again.
        txtDir.Value = "0"
        txtMarkAsRead.Value = "0"

        ' Evaluates the data-binding expressions in the page markup.
        Page.DataBind()

        ' Runs last; Set_Status queries and binds lstStatus itself, then selects the current
        ' status filter.
        Set_Status(intChangeRequestStatusID, intCustomMode)
    End Sub

    ''' <summary>
    ''' Rebuilds the page drop-down as 1..intMaxPages and selects the current page, with item N at
    ''' index N-1. With no pages it holds a single item 1.
    ''' </summary>
    Sub SetPaging()
        lstPageNum.Items.Clear()

        Dim N As Integer = 1
        If intMaxPages > 0 Then
            For N = 1 To intMaxPages
                lstPageNum.Items.Add(New ListItem(N, N))
                If intPageNum = N Then
                    lstPageNum.Items(N - 1).Selected = True
                End If
            Next
        Else
            lstPageNum.Items.Add(New ListItem("1", "1"))
        End If

    End Sub

    ''' <summary>
    ''' Builds the stored-procedure call from the filters, runs it, adds the XML columns and a
    ''' trailing column, binds the first result table, and turns sortable headers into sort links.
    ''' Returns True on every path that completes; the total row count comes back through
    ''' intTotalRecords.
    ''' </summary>
    Function Show_ChangeRequests_By_Page(ByVal intCustomMode As Integer, ByVal strReqContactEmail As String, ByVal intQueueID As Integer, ByVal intGroupID As Integer, ByVal intUserID As Integer, ByVal intKey1ID As Integer, ByVal intKey2ID As Integer, ByVal intKey3ID As Integer, ByVal intChangeRequestStatusID As Integer, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean

        Dim intColumn(34) As Integer
        Dim x As Integer = 0
        Dim y As Integer = 0

        ' A new SqlDatabase per call; the command and data set are disposed at the end of the
        ' method.
        Dim oDatabase As New SqlDatabase(strConnect)
        Dim oDataSet As New DataSet
        Dim oCMD As Common.DbCommand

        oCMD = oDatabase.GetStoredProcCommand("sp_Get_Custom_ChangeRequests_By_Page")

        ' An empty email filter is sent as DBNull rather than as an empty string.
        If strReqContactEmail = "" Then
            oDatabase.AddInParameter(oCMD, "ReqContactEmail", SqlDbType.NVarChar, DBNull.Value)
        Else
            oDatabase.AddInParameter(oCMD, "ReqContactEmail", SqlDbType.NVarChar, Replace(strReqContactEmail, "'", "''"))
        End If

        oDatabase.AddInParameter(oCMD, "ReqQueueID", SqlDbType.Int, intQueueID)
        oDatabase.AddInParameter(oCMD, "ReqGroupID", SqlDbType.Int, intGroupID)
        oDatabase.AddInParameter(oCMD, "ReqUserID", SqlDbType.Int, intUserID)
        oDatabase.AddInParameter(oCMD, "ReqKey1ID", SqlDbType.Int, intKey1ID)
        oDatabase.AddInParameter(oCMD, "ReqKey2ID", SqlDbType.Int, intKey2ID)
        oDatabase.AddInParameter(oCMD, "ReqKey3ID", SqlDbType.Int, intKey3ID)

        ' The status list's 0 (Current) is sent as ReqStatusIDs "100", and -1 (All) as "101". Any
        ' other ID is sent as its own text.
        If intChangeRequestStatusID = -1 Then
            oDatabase.AddInParameter(oCMD, "ReqStatusIDs", SqlDbType.VarChar, "101")
        Else
            If intChangeRequestStatusID <> 0 Then
                oDatabase.AddInParameter(oCMD, "ReqStatusIDs", SqlDbType.VarChar, intChangeRequestStatusID.ToString)
            Else
                oDatabase.AddInParameter(oCMD, "ReqStatusIDs", SqlDbType.VarChar, "100")
            End If
        End If

        oDatabase.AddInParameter(oCMD, "CustomMode", SqlDbType.Int, intCustomMode)

        ' The sign of intOrderByID carries the direction. For example, 5 sends SortBy 5 with
        ' SortOrder 0, and -5 sends SortBy 5 with SortOrder 1. Zero sends SortBy 0 with SortOrder
        ' 1.
        oDatabase.AddInParameter(oCMD, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))
        If intOrderByID > 0 Then
            oDatabase.AddInParameter(oCMD, "SortOrder", SqlDbType.Int, 0)
        Else
            oDatabase.AddInParameter(oCMD, "SortOrder", SqlDbType.Int, 1)
        End If

        ' The page number and page size go to the procedure, which returns only that page's rows.
        oDatabase.AddInParameter(oCMD, "CurrentPage", SqlDbType.Int, intPageNum)
        oDatabase.AddInParameter(oCMD, "PageSize", SqlDbType.Int, intPageSize)
        oDatabase.AddOutParameter(oCMD, "TotalRecords", SqlDbType.Int, 4)

        ' TotalRecords is read only after ExecuteDataSet, because the output parameter gets its
        ' value when the command runs.
        oDataSet = oDatabase.ExecuteDataSet(oCMD)

        intTotalRecords = oDatabase.GetParameterValue(oCMD, "TotalRecords")


        ' Reloaded on each call, so a second call in the same request rebuilds the same column
        ' set.
        Dim xmlDoc As New XmlDocument
        xmlDoc.Load(Server.MapPath("custom_changerequests.xml"))
        Dim xmlNodeList As XmlNodeList = xmlDoc.GetElementsByTagName("Column")

        Dim strDataField As String = String.Empty
        ' Starts at 6 and is increased before each store, so XML column k (counting from 0) lands
        ' at slot 7+k. That matches its index in gvChangeRequests.Columns only while the grid
        ' starts with seven columns, which the trim in Page_Load restores.
        Dim intColumnIndex As Integer = 6

        For Each objNode As XmlNode In xmlNodeList
            Dim objCustomColumn As New CustomColumn


            ' A non-numeric sortid becomes 0, which matches no case, so that column gets neither a
            ' sort link nor built-in cell rendering. The other attributes read here must exist,
            ' and usesystemlabel and visible must convert to Boolean, or the page throws.
            objCustomColumn.SortID = If(IsNumeric(objNode.Attributes("sortid").InnerText) = True, CType(objNode.Attributes("sortid").InnerText, Integer), 0)
            objCustomColumn.ColumnHeader = objNode.InnerText
            objCustomColumn.ColumnPrefix = objNode.Attributes("prefix").InnerText
            objCustomColumn.DataField = objNode.Attributes("datafield").InnerText
            objCustomColumn.UseSystemLabel = CType(objNode.Attributes("usesystemlabel").InnerText, Boolean)

            'if there is a + in the datafield, then use the template method, otherwise use boundfield method
            If UBound(Split(objCustomColumn.DataField, "+")) = 0 Then
                ' A field name without + gives one split part (UBound 0) and is bound directly.
                ' For example, Subject becomes a BoundField whose values are HTML-encoded.
                Dim bCol As New BoundField

                bCol.HeaderText = objCustomColumn.ColumnHeader
                bCol.DataField = objCustomColumn.DataField
                bCol.Visible = CType(objNode.Attributes("visible").InnerText, Boolean)
                bCol.HeaderStyle.CssClass = "datagridHeader"
                bCol.HeaderStyle.Wrap = False
                bCol.HtmlEncode = True

                gvChangeRequests.Columns.Add(bCol)
            Else
                ' Template cells start empty; CheckChangeRequest fills them by joining the +
                ' parts, for example FirstName+' '+LastName.
                Dim tCol As New TemplateField

                tCol.HeaderText = objCustomColumn.ColumnHeader
                tCol.Visible = CType(objNode.Attributes("visible").InnerText, Boolean)
                tCol.HeaderStyle.CssClass = "datagridHeader"
                tCol.HeaderStyle.Wrap = False

                gvChangeRequests.Columns.Add(tCol)
            End If

            ' The slot number is advanced for every XML column, visible or not, so it stays equal
            ' to the column's position in the grid.
            intColumnIndex = intColumnIndex + 1
            oSortableColumnList(intColumnIndex) = objCustomColumn
            objCustomColumn = Nothing
        Next


        ' Added after all XML columns, so it is always the last cell of each row;
        ' CheckChangeRequest puts the row button there.
        Dim auCol5 As New TemplateField
        auCol5.HeaderText = ""
        auCol5.HeaderStyle.CssClass = "datagridHeader"
        auCol5.HeaderStyle.Width = Unit.Pixel(70)
        auCol5.ItemStyle.HorizontalAlign = HorizontalAlign.Center
        gvChangeRequests.Columns.Add(auCol5)

        ' Binding happens after every column exists, so each row has the template cells
        ' CheckChangeRequest fills from oSortableColumnList.
        gvChangeRequests.DataSource = oDataSet.Tables(0).DefaultView
        gvChangeRequests.DataBind()

        ' Builds the sort number each header link sends: intColumn(x) = x, except the current sort
        ' column gets the opposite sign. Example: intOrderByID 3 makes intColumn(3) = -3, so
        ' clicking that header sorts column 3 in the other direction; -3 makes it 3.
        For x = 1 To 34
            If x = Math.Abs(intOrderByID) Then
                y = intOrderByID * -1
            Else
                y = x
            End If
            intColumn(x) = y
        Next

        ' For SortIDs 1 to 34 the header becomes a link calling cmdSort with that SortID's entry
        ' in intColumn. Some cases swap the header text for a system label when UseSystemLabel is
        ' set, while others ignore that flag. The prefix precedes the text in both forms.
        For x = 7 To intColumnIndex
            Dim objCustomColumn As CustomColumn = oSortableColumnList(x)

            If IsNothing(objCustomColumn) Then
                Continue For
            End If

            ' Any other SortID, including 0 from a non-numeric attribute, leaves the plain header
            ' text from the XML.
            Select Case objCustomColumn.SortID
                Case 1
                    gvChangeRequests.Columns(x).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(1).ToString & ");' title='Click to sort'>" & If(objCustomColumn.UseSystemLabel = True, objCustomColumn.ColumnPrefix & oGlobalSettings.SysLabels("SysLabel42"), objCustomColumn.ColumnPrefix & objCustomColumn.ColumnHeader) & "</a>")
                Case 2
                    gvChangeRequests.Columns(x).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(2).ToString & ");' title='Click to sort'>" & objCustomColumn.ColumnPrefix & objCustomColumn.ColumnHeader & "</a>")
                Case 3
                    gvChangeRequests.Columns(x).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(3).ToString & ");' title='Click to sort'>" & If(objCustomColumn.UseSystemLabel = True, objCustomColumn.ColumnPrefix & oGlobalSettings.SysLabels("SysLabel11"), objCustomColumn.ColumnPrefix & objCustomColumn.ColumnHeader) & "</a>")
                Case 4
                    gvChangeRequests.Columns(x).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(4).ToString & ");' title='Click to sort'>" & objCustomColumn.ColumnPrefix & objCustomColumn.ColumnHeader & "</a>")
                Case 5
                    gvChangeRequests.Columns(x).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(5).ToString & ");' title='Click to sort'>" & objCustomColumn.ColumnPrefix & objCustomColumn.ColumnHeader & "</a>")
                Case 6
                    gvChangeRequests.Columns(x).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(6).ToString & ");' title='Click to sort'>" & If(objCustomColumn.UseSystemLabel = True, objCustomColumn.ColumnPrefix & oGlobalSettings.SysLabels("SysLabel41"), objCustomColumn.ColumnPrefix & objCustomColumn.ColumnHeader) & "</a>")
                Case 7
                    gvChangeRequests.Columns(x).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(7).ToString & ");' title='Click to sort'>" & If(objCustomColumn.UseSystemLabel = True, objCustomColumn.ColumnPrefix & oGlobalSettings.SysLabels("SysLabel20"), objCustomColumn.ColumnPrefix & objCustomColumn.ColumnHeader) & "</a>")
                Case 8
                    gvChangeRequests.Columns(x).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(8).ToString & ");' title='Click to sort'>" & If(objCustomColumn.UseSystemLabel = True, objCustomColumn.ColumnPrefix & oGlobalSettings.SysLabels("SysLabel9"), objCustomColumn.ColumnPrefix & objCustomColumn.ColumnHeader) & "</a>")
                Case 9
                    gvChangeRequests.Columns(x).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(9).ToString & ");' title='Click to sort'>" & objCustomColumn.ColumnPrefix & objCustomColumn.ColumnHeader & "</a>")
                Case 10
                    gvChangeRequests.Columns(x).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(10).ToString & ");' title='Click to sort'>" & objCustomColumn.ColumnPrefix & objCustomColumn.ColumnHeader & "</a>")
                Case 11
                    gvChangeRequests.Columns(x).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(11).ToString & ");' title='Click to sort'>" & If(objCustomColumn.UseSystemLabel = True, objCustomColumn.ColumnPrefix & oGlobalSettings.SysLabels("SysLabel8"), objCustomColumn.ColumnPrefix & objCustomColumn.ColumnHeader) & "</a>")
                Case 12
                    gvChangeRequests.Columns(x).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(12).ToString & ");' title='Click to sort'>" & If(objCustomColumn.UseSystemLabel = True, objCustomColumn.ColumnPrefix & oGlobalSettings.SysLabels("SysLabel12"), objCustomColumn.ColumnPrefix & objCustomColumn.ColumnHeader) & "</a>")
                Case 13
                    gvChangeRequests.Columns(x).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(13).ToString & ");' title='Click to sort'>" & If(objCustomColumn.UseSystemLabel = True, objCustomColumn.ColumnPrefix & oGlobalSettings.SysLabels("SysLabel13"), objCustomColumn.ColumnPrefix & objCustomColumn.ColumnHeader) & "</a>")
                Case 14
                    gvChangeRequests.Columns(x).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(14).ToString & ");' title='Click to sort'>" & If(objCustomColumn.UseSystemLabel = True, objCustomColumn.ColumnPrefix & oGlobalSettings.SysLabels("SysLabel14"), objCustomColumn.ColumnPrefix & objCustomColumn.ColumnHeader) & "</a>")
                Case 15
                    gvChangeRequests.Columns(x).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(15).ToString & ");' title='Click to sort'>" & If(objCustomColumn.UseSystemLabel = True, objCustomColumn.ColumnPrefix & oGlobalSettings.SysLabels("SysLabel43"), objCustomColumn.ColumnPrefix & objCustomColumn.ColumnHeader) & "</a>")
                Case 16
                    gvChangeRequests.Columns(x).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(16).ToString & ");' title='Click to sort'>" & objCustomColumn.ColumnPrefix & objCustomColumn.ColumnHeader & "</a>")
                Case 17
                    gvChangeRequests.Columns(x).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(17).ToString & ");' title='Click to sort'>" & objCustomColumn.ColumnPrefix & objCustomColumn.ColumnHeader & "</a>")
                Case 18
                    gvChangeRequests.Columns(x).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(18).ToString & ");' title='Click to sort'>" & objCustomColumn.ColumnPrefix & objCustomColumn.ColumnHeader & "</a>")
                Case 19
                    gvChangeRequests.Columns(x).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(19).ToString & ");' title='Click to sort'>" & If(objCustomColumn.UseSystemLabel = True, objCustomColumn.ColumnPrefix & oGlobalSettings.SysLabels("SysLabel46"), objCustomColumn.ColumnPrefix & objCustomColumn.ColumnHeader) & "</a>")
                Case 20
                    gvChangeRequests.Columns(x).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(20).ToString & ");' title='Click to sort'>" & If(objCustomColumn.UseSystemLabel = True, objCustomColumn.ColumnPrefix & oGlobalSettings.SysLabels("SysLabel47"), objCustomColumn.ColumnPrefix & objCustomColumn.ColumnHeader) & "</a>")
                Case 21
                    gvChangeRequests.Columns(x).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(21).ToString & ");' title='Click to sort'>" & If(objCustomColumn.UseSystemLabel = True, objCustomColumn.ColumnPrefix & oGlobalSettings.SysLabels("SysLabel48"), objCustomColumn.ColumnPrefix & objCustomColumn.ColumnHeader) & "</a>")
                Case 22
                    gvChangeRequests.Columns(x).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(22).ToString & ");' title='Click to sort'>" & If(objCustomColumn.UseSystemLabel = True, objCustomColumn.ColumnPrefix & oGlobalSettings.SysLabels("SysLabel49"), objCustomColumn.ColumnPrefix & objCustomColumn.ColumnHeader) & "</a>")
                Case 23
                    gvChangeRequests.Columns(x).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(23).ToString & ");' title='Click to sort'>" & If(objCustomColumn.UseSystemLabel = True, objCustomColumn.ColumnPrefix & oGlobalSettings.SysLabels("SysLabel50"), objCustomColumn.ColumnPrefix & objCustomColumn.ColumnHeader) & "</a>")
                Case 24
                    gvChangeRequests.Columns(x).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(24).ToString & ");' title='Click to sort'>" & If(objCustomColumn.UseSystemLabel = True, objCustomColumn.ColumnPrefix & oGlobalSettings.SysLabels("SysLabel51"), objCustomColumn.ColumnPrefix & objCustomColumn.ColumnHeader) & "</a>")
                Case 25
                    gvChangeRequests.Columns(x).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(25).ToString & ");' title='Click to sort'>" & If(objCustomColumn.UseSystemLabel = True, objCustomColumn.ColumnPrefix & oGlobalSettings.SysLabels("SysLabel15"), objCustomColumn.ColumnPrefix & objCustomColumn.ColumnHeader) & "</a>")
                Case 26
                    gvChangeRequests.Columns(x).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(26).ToString & ");' title='Click to sort'>" & If(objCustomColumn.UseSystemLabel = True, objCustomColumn.ColumnPrefix & oGlobalSettings.SysLabels("SysLabel16"), objCustomColumn.ColumnPrefix & objCustomColumn.ColumnHeader) & "</a>")
                Case 27
                    gvChangeRequests.Columns(x).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(27).ToString & ");' title='Click to sort'>" & If(objCustomColumn.UseSystemLabel = True, objCustomColumn.ColumnPrefix & oGlobalSettings.SysLabels("SysLabel17"), objCustomColumn.ColumnPrefix & objCustomColumn.ColumnHeader) & "</a>")
                Case 28
                    gvChangeRequests.Columns(x).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(28).ToString & ");' title='Click to sort'>" & If(objCustomColumn.UseSystemLabel = True, objCustomColumn.ColumnPrefix & oGlobalSettings.SysLabels("SysLabel18"), objCustomColumn.ColumnPrefix & objCustomColumn.ColumnHeader) & "</a>")
                Case 29
                    gvChangeRequests.Columns(x).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(29).ToString & ");' title='Click to sort'>" & If(objCustomColumn.UseSystemLabel = True, objCustomColumn.ColumnPrefix & oGlobalSettings.SysLabels("SysLabel19"), objCustomColumn.ColumnPrefix & objCustomColumn.ColumnHeader) & "</a>")
                Case 30
                    gvChangeRequests.Columns(x).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(30).ToString & ");' title='Click to sort'>" & If(objCustomColumn.UseSystemLabel = True, objCustomColumn.ColumnPrefix & oGlobalSettings.SysLabels("SysLabel15"), objCustomColumn.ColumnPrefix & objCustomColumn.ColumnHeader) & "</a>")
                Case 31
                    gvChangeRequests.Columns(x).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(31).ToString & ");' title='Click to sort'>" & If(objCustomColumn.UseSystemLabel = True, objCustomColumn.ColumnPrefix & oGlobalSettings.SysLabels("SysLabel16"), objCustomColumn.ColumnPrefix & objCustomColumn.ColumnHeader) & "</a>")
                Case 32
                    gvChangeRequests.Columns(x).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(32).ToString & ");' title='Click to sort'>" & If(objCustomColumn.UseSystemLabel = True, objCustomColumn.ColumnPrefix & oGlobalSettings.SysLabels("SysLabel17"), objCustomColumn.ColumnPrefix & objCustomColumn.ColumnHeader) & "</a>")
                Case 33
                    gvChangeRequests.Columns(x).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(33).ToString & ");' title='Click to sort'>" & If(objCustomColumn.UseSystemLabel = True, objCustomColumn.ColumnPrefix & oGlobalSettings.SysLabels("SysLabel18"), objCustomColumn.ColumnPrefix & objCustomColumn.ColumnHeader) & "</a>")
                Case 34
                    gvChangeRequests.Columns(x).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(34).ToString & ");' title='Click to sort'>" & If(objCustomColumn.UseSystemLabel = True, objCustomColumn.ColumnPrefix & oGlobalSettings.SysLabels("SysLabel19"), objCustomColumn.ColumnPrefix & objCustomColumn.ColumnHeader) & "</a>")
            End Select
        Next

        ' The data set's table has already been bound to the grid before it is disposed here.
        oCMD.Dispose()
        oCMD = Nothing

        oDataSet.Dispose()
        oDataSet = Nothing

        oDatabase = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Writes intStatus into ChangeRequestLocked; Page_Load passes 0 to clear a lock. Returns True
    ''' whether or not a row matched.
    ''' </summary>
    Function Lock_Unlock_ChangeRequest(ByVal intChangeRequestID As Integer, ByVal intStatus As Integer) As Boolean
        Dim oDatabase As New SqlDatabase(strConnect)

        strSQL = "UPDATE tbl_ChangeRequests SET ChangeRequestLocked = " & intStatus.ToString & " WHERE ChangeRequestID = " & intChangeRequestID.ToString
        oDatabase.ExecuteNonQuery(CommandType.Text, strSQL)

        Return True
    End Function

    ''' <summary>
    ''' Returns the stored ChangeRequestLocked value, which Page_Load compares with the signed-in
    ''' user's ID. A missing row or a NULL value gives 0, which never matches a positive user ID.
    ''' </summary>
    Function Lock_Lookup(ByVal intChangeRequestID As Integer) As Integer
        Dim intStatus As Integer = 0
        Dim oDatabase As New SqlDatabase(strConnect)

        strSQL = "SELECT ChangeRequestLocked FROM tbl_ChangeRequests WHERE ChangeRequestID = " & intChangeRequestID.ToString
        Dim myReader As SqlClient.SqlDataReader = oDatabase.ExecuteReader(CommandType.Text, strSQL)

        If myReader.Read = True Then
            If IsDBNull(myReader("ChangeRequestLocked")) = False Then
                intStatus = CType(myReader("ChangeRequestLocked"), Integer)
            End If
        End If
        myReader.Close()
        myReader = Nothing

        Return intStatus
    End Function

    ''' <summary>
    ''' Clears IsUnread on every audit row of the request in one statement, not only on the newest
    ''' row.
    ''' </summary>
    Sub MarkEmailsAsRead(ByVal intChangeRequestID As Integer)

        strSQL = "UPDATE tbl_ChangeRequestAudit SET IsUnread = 0 WHERE ChangeRequestID = " & intChangeRequestID.ToString
        Dim oDatabase As New SqlDatabase(strConnect)
        oDatabase.ExecuteNonQuery(CommandType.Text, strSQL)

    End Sub

    ''' <summary>
    ''' Uses the request whose ID is in hdnBulkDead as a pattern. It finds requests with the same
    ''' status and logged day, a subject containing the pattern's subject, and matching requestor
    ''' name and email, then sets each to status 6 with an audit entry and a summary block. Requests
    ''' in queues the user does not belong to are skipped, and parent-child requests are only
    ''' listed. The result HTML replaces the hidden field's value.
    ''' </summary>
    Sub MarkBulkDead()
        Dim intReplication As Object
        Dim intSiteID As Object = Nothing

        Dim intChangeRequestID As Integer = CType(hdnBulkDead.Value, Integer)
        Dim intChangeRequestPID As Integer = 0
        Dim intChangeRequestStatusID As Integer = 0
        Dim strChangeRequestStatusTitle As String = String.Empty
        Dim strSubject As String = String.Empty
        Dim strDateEntered As String = String.Empty
        Dim strPRequestorName As String = String.Empty
        Dim strPRequestorEmail As String = String.Empty

        ' 0 means no bulk request; the field then stays 0 and nothing runs.
        If intChangeRequestID <> 0 Then

            ' Reads the pattern request's status, subject, logged date and requestor name and
            ' email, which become the match criteria below.
            strSQL = "SELECT tbl_ChangeRequests.ChangeRequestID, tbl_ChangeRequests.ChangeRequestPID, tbl_ChangeRequests.ChangeRequestStatusID, ChangeRequestStatusTitle, tbl_ChangeRequests.Subject, DateEntered, CONVERT(nvarchar(MAX), FirstName + ' ' + LastName) As PRequestorName, Email As PRequestorEmail FROM tbl_ChangeRequests with (NOLOCK) INNER JOIN tbl_ChangeRequestStatus ON tbl_ChangeRequestStatus.ChangeRequestStatusID = tbl_ChangeRequests.ChangeRequestStatusID " &
                     " WHERE tbl_ChangeRequests.ChangeRequestID = " & intChangeRequestID.ToString

            Dim oDatabase As New SqlDatabase(strConnect)
            Dim myReader As SqlClient.SqlDataReader = oDatabase.ExecuteReader(CommandType.Text, strSQL)

            If myReader.Read = True Then
                If IsDBNull(myReader("ChangeRequestPID")) = False Then
                    intChangeRequestPID = CType(myReader("ChangeRequestPID"), Integer)
                End If

                If IsDBNull(myReader("ChangeRequestStatusID")) = False Then
                    intChangeRequestStatusID = CType(myReader("ChangeRequestStatusID"), Integer)
                End If

                If IsDBNull(myReader("ChangeRequestStatusTitle")) = False Then
                    strChangeRequestStatusTitle = myReader("ChangeRequestStatusTitle")
                End If

                If IsDBNull(myReader("Subject")) = False Then
                    strSubject = myReader("Subject")
                End If

                If IsDBNull(myReader("DateEntered")) = False Then
                    ' Only the day is kept, as yyyy/MM/dd, to compare with CONVERT style 111 in
                    ' the match query, which gives the same yyyy/mm/dd text. Any request logged
                    ' that day therefore qualifies, whatever the time.
                    strDateEntered = Format(CDate(myReader("DateEntered")), "yyyy/MM/dd")
                End If

                If IsDBNull(myReader("PRequestorName")) = False Then
                    strPRequestorName = myReader("PRequestorName")
                End If

                If IsDBNull(myReader("PRequestorEmail")) = False Then
                    strPRequestorEmail = myReader("PRequestorEmail")
                End If
            End If

            myReader.Close()
            myReader = Nothing

            ' Only a pattern request with no parent starts the bulk change. A pattern that is
            ' itself a child gets the dependency message in the Else branch.
            If intChangeRequestPID = 0 Then

                Dim oDateFormatTools As New DateFormatTools(strConnect)
                oDateFormatTools.Region = oGlobalSettings.Region
                Dim oChangeRequestActionDetails As New AlreRen.belroLor.Library.ChangeRequestActionDetails
                oChangeRequestActionDetails.ConnectionString = strConnect

                Dim strSQL_update As String = String.Empty
                Dim strChildChangeRequests As String = String.Empty
                intReplication = CInt(2 ^ intSiteID)
                ' Emptied so the loop can append one summary block per updated request.
                hdnBulkDead.Value = ""

                ' Name and email use LIKE with no added wildcards, so they match the pattern's
                ' values unless those contain wildcard characters. The subject is wrapped in %, so
                ' longer subjects containing it match too. ORDER BY ChangeRequestPID DESC puts
                ' rows that have a parent ahead of those with NULL or 0, so a parent's ID is
                ' already listed when its own row arrives.
                strSQL = "SELECT tbl_ChangeRequests.QueueID, tbl_ChangeRequests.ChangeRequestID, tbl_ChangeRequests.ChangeRequestPID, tbl_ChangeRequests.Subject, tbl_ChangeRequests.DateEntered FROM tbl_ChangeRequests with (NOLOCK) " &
                         " WHERE tbl_ChangeRequests.ChangeRequestStatusID = " & intChangeRequestStatusID.ToString &
                         " AND CONVERT(nvarchar(10), tbl_ChangeRequests.DateEntered, 111) = '" & strDateEntered & "' " &
                         " AND tbl_ChangeRequests.Subject LIKE '%' + @Subject + '%'" &
                         " AND CONVERT(nvarchar(MAX), FirstName + ' ' + LastName) LIKE @PRequestorName" &
                         " AND Email LIKE @PRequestorEmail" &
                         " ORDER BY ChangeRequestPID DESC"
                Dim oCMDSelect As Common.DbCommand = oDatabase.GetSqlStringCommand(strSQL)
                oDatabase.AddInParameter(oCMDSelect, "@Subject", DbType.String, strSubject)
                oDatabase.AddInParameter(oCMDSelect, "@PRequestorName", DbType.String, strPRequestorName)
                oDatabase.AddInParameter(oCMDSelect, "@PRequestorEmail", DbType.String, strPRequestorEmail)
                myReader = oDatabase.ExecuteReader(oCMDSelect)
                While myReader.Read() = True
                    intChangeRequestID = CType(myReader("ChangeRequestID"), Integer)
                    ' Rows outside the user's queues are skipped silently and appear in neither
                    ' the updated list nor the dependency list.
                    If oSecurityCheck.IsQueueMember(CType(myReader("QueueID"), Integer)) = False Then Continue While

                    If IsDBNull(myReader("ChangeRequestPID")) = False Then
                        intChangeRequestPID = CType(myReader("ChangeRequestPID"), Integer)
                    Else
                        intChangeRequestPID = 0
                    End If

                    strSubject = myReader("Subject")
                    strDateEntered = oDateFormatTools.DisplayFormat(CType(myReader("DateEntered"), Date), True)

                    ' Example: rows arrive as child 12 (PID 10), then 10 and 11 with no PID. Row
                    ' 12 builds the list "12;10;". Row 10 is found by searching ";12;10;" for
                    ' ";10;", so it is only listed. Row 11 is updated. Wrapping each ID in ; stops
                    ' ID 1 matching inside 12.
                    If intChangeRequestPID = 0 And InStr(";" & strChildChangeRequests, ";" & intChangeRequestID.ToString & ";", CompareMethod.Text) = 0 Then
                        strSQL_update = "UPDATE tbl_ChangeRequests Set SysReplication = " & intReplication.ToString & ", ChangeRequestStatusID = 6, PerformedOn = '" &
                                        Format(Now, "yyyy/MM/dd HH:mm:ss") & "' " &
                                        "WHERE ChangeRequestID = " & intChangeRequestID.ToString

                        oDatabase.ExecuteNonQuery(CommandType.Text, strSQL_update)
                        ' The audit text names the old status title and the status-6 name.
                        ' strSubject was just replaced by this row's subject, so the audit entry
                        ' carries the row's own subject.
                        Dim strActionDetails As String = oGlobalSettings.SysLabels("SysLabel45") & " Status changed from " & strChangeRequestStatusTitle & " to " & oGlobalSettings.SysChangeRequestStatus(6) & " via Bulk " & oGlobalSettings.SysChangeRequestStatus(6) & "."
                        Dim intAction As Integer = 239
                        oChangeRequestActionDetails.Update_AuditLog(intChangeRequestID, 0, CInt(intSiteID), intAction, oSecurityCheck.UserID, strActionDetails, "", "", "", "", strSubject, "", "", 0, 0, 1, 1, strGeoLocation)

                        ' Every matched row shares the pattern's status ID, so the pattern's
                        ' status title is correct for each block. The subject is HTML-encoded
                        ' before it goes into the summary.
                        hdnBulkDead.Value = hdnBulkDead.Value & oGlobalSettings.SysLabels("SysLabel42") & ": " & intChangeRequestID.ToString & "<br />" & "Status: " & strChangeRequestStatusTitle & "<br />" & "Subject: " & HttpUtility.HtmlEncode(strSubject) & "<br />" & "Logged Date: " & strDateEntered & "<br /><br />"
                    Else
                        If InStr(";" & strChildChangeRequests, ";" & intChangeRequestID.ToString & ";", CompareMethod.Text) = 0 And intChangeRequestID > 0 Then
                            strChildChangeRequests = strChildChangeRequests & intChangeRequestID.ToString & ";"
                        End If
                        If InStr(";" & strChildChangeRequests, ";" & intChangeRequestPID.ToString & ";", CompareMethod.Text) = 0 And intChangeRequestPID > 0 Then
                            strChildChangeRequests = strChildChangeRequests & intChangeRequestPID.ToString & ";"
                        End If
                    End If
                End While
                myReader.Close()
                myReader = Nothing


                ' A heading is added when anything was updated or listed. The dependency IDs
                ' follow, with each ; turned into a line break, so the list ends with one extra
                ' break.
                If hdnBulkDead.Value <> "" Or strChildChangeRequests <> "" Then
                    hdnBulkDead.Value = "<b>The " & CStr(oGlobalSettings.SysLabels("SysLabel44")).ToLower & " below have successfully been updated as " & oGlobalSettings.SysChangeRequestStatus(6) & "</b><br /><br />" & hdnBulkDead.Value
                    If strChildChangeRequests <> "" Then
                        hdnBulkDead.Value = hdnBulkDead.Value & "<br /><br />" & "The " & CStr(oGlobalSettings.SysLabels("SysLabel42")).ToLower & " below cannot be updated, as they have dependency records. You must update them individually." & "<br />" & Replace(strChildChangeRequests, ";", "<br />", 1, -1, CompareMethod.Text) & "<br />"
                        Exit Sub
                    End If
                End If
            Else 'there are children attached to parents
                ' The pattern request has a parent, so nothing is changed and only this message is
                ' stored.
                hdnBulkDead.Value = oGlobalSettings.SysLabels("SysLabel42") & " " & intChangeRequestID.ToString & " has dependency records. Can only be updated individually."
            End If
        End If
    End Sub

    ''' <summary>
    ''' Follows the same matching and dependency rules as MarkBulkDead, but sets each updated
    ''' request to status 3 and fills Closed, PerformedOn and ResUserID. The subject from the
    ''' queue's close template is passed through MailUtil before the audit entry and the summary use
    ''' it.
    ''' </summary>
    Sub MarkBulkClose()
        Dim intReplication As Object
        Dim intSiteID As Object = Nothing

        Dim intChangeRequestID As Integer = CType(hdnBulkClose.Value, Integer)
        Dim intChangeRequestPID As Integer = 0
        Dim intChangeRequestStatusID As Integer = 0
        Dim strChangeRequestStatusTitle As String = String.Empty
        Dim strSubject As String = String.Empty
        Dim strDescription As String = String.Empty
        Dim strDateEntered As String = String.Empty
        Dim strPRequestorName As String = String.Empty
        Dim strPRequestorEmail As String = String.Empty
        Dim intQueueID As Integer = 0
        Dim intCallCloseTemplateID As Integer = 0

        If intChangeRequestID <> 0 Then

            ' Same pattern query as in MarkBulkDead; its values become the match criteria below.
            strSQL = "SELECT tbl_ChangeRequests.ChangeRequestID, tbl_ChangeRequests.ChangeRequestPID, tbl_ChangeRequests.ChangeRequestStatusID, ChangeRequestStatusTitle, tbl_ChangeRequests.Subject, DateEntered, CONVERT(nvarchar(MAX), FirstName + ' ' + LastName) As PRequestorName, Email As PRequestorEmail FROM tbl_ChangeRequests with (NOLOCK) INNER JOIN tbl_ChangeRequestStatus ON tbl_ChangeRequestStatus.ChangeRequestStatusID = tbl_ChangeRequests.ChangeRequestStatusID " &
                     " WHERE tbl_ChangeRequests.ChangeRequestID = " & intChangeRequestID.ToString

            Dim oDatabase As New SqlDatabase(strConnect)
            Dim myReader As SqlClient.SqlDataReader = oDatabase.ExecuteReader(CommandType.Text, strSQL)

            If myReader.Read = True Then
                If IsDBNull(myReader("ChangeRequestID")) = False Then
                    intChangeRequestID = CType(myReader("ChangeRequestID"), Integer)
                End If

                If IsDBNull(myReader("ChangeRequestPID")) = False Then
                    intChangeRequestPID = CType(myReader("ChangeRequestPID"), Integer)
                End If

                If IsDBNull(myReader("ChangeRequestStatusID")) = False Then
                    intChangeRequestStatusID = CType(myReader("ChangeRequestStatusID"), Integer)
                End If

                If IsDBNull(myReader("ChangeRequestStatusTitle")) = False Then
                    strChangeRequestStatusTitle = myReader("ChangeRequestStatusTitle")
                End If

                If IsDBNull(myReader("Subject")) = False Then
                    strSubject = myReader("Subject")
                End If

                If IsDBNull(myReader("DateEntered")) = False Then
                    strDateEntered = Format(CDate(myReader("DateEntered")), "yyyy/MM/dd")
                End If

                If IsDBNull(myReader("PRequestorName")) = False Then
                    strPRequestorName = myReader("PRequestorName")
                End If

                If IsDBNull(myReader("PRequestorEmail")) = False Then
                    strPRequestorEmail = myReader("PRequestorEmail")
                End If
            End If

            myReader.Close()
            myReader = Nothing

            ' Only a pattern request with no parent starts the bulk close; a child pattern gets
            ' the message in the Else branch.
            If intChangeRequestPID = 0 Then

                Dim oDateFormatTools As New DateFormatTools(strConnect)
                oDateFormatTools.Region = oGlobalSettings.Region
                Dim oChangeRequestActionDetails As New AlreRen.belroLor.Library.ChangeRequestActionDetails
                oChangeRequestActionDetails.ConnectionString = strConnect

                Dim oMailUtil As New MailUtil
                oMailUtil.ConnectionString = strConnect

                Dim strSQL_update As String = String.Empty
                Dim strChildChangeRequests As String = String.Empty
                intReplication = CInt(2 ^ intSiteID)
                ' Emptied so the loop can append one summary block per closed request.
                hdnBulkClose.Value = ""


                strSQL = "SELECT tbl_ChangeRequests.QueueID, tbl_ChangeRequests.ChangeRequestID, tbl_ChangeRequests.ChangeRequestPID, tbl_ChangeRequests.Subject, tbl_ChangeRequests.DateEntered FROM tbl_ChangeRequests with (NOLOCK) " &
                         " WHERE tbl_ChangeRequests.ChangeRequestStatusID = " & intChangeRequestStatusID.ToString &
                         " AND CONVERT(nvarchar(10), tbl_ChangeRequests.DateEntered, 111) = '" & strDateEntered & "' " &
                         " AND tbl_ChangeRequests.Subject LIKE '%' + @Subject + '%'" &
                         " AND CONVERT(nvarchar(MAX), FirstName + ' ' + LastName) LIKE @PRequestorName" &
                         " AND Email LIKE @PRequestorEmail" &
                         " ORDER BY ChangeRequestPID DESC"
                Dim oCMDSelect As Common.DbCommand = oDatabase.GetSqlStringCommand(strSQL)
                oDatabase.AddInParameter(oCMDSelect, "@Subject", DbType.String, strSubject)
                oDatabase.AddInParameter(oCMDSelect, "@PRequestorName", DbType.String, strPRequestorName)
                oDatabase.AddInParameter(oCMDSelect, "@PRequestorEmail", DbType.String, strPRequestorEmail)
                myReader = oDatabase.ExecuteReader(oCMDSelect)
                While myReader.Read() = True

                    ' QueueID is read before the membership check because it also picks the close
                    ' template for this row below.
                    intQueueID = myReader("QueueID")

                    intChangeRequestID = CType(myReader("ChangeRequestID"), Integer)
                    If oSecurityCheck.IsQueueMember(intQueueID) = False Then Continue While

                    If IsDBNull(myReader("ChangeRequestPID")) = False Then
                        intChangeRequestPID = CType(myReader("ChangeRequestPID"), Integer)
                    Else
                        intChangeRequestPID = 0
                    End If

                    strSubject = myReader("Subject")
                    strDateEntered = oDateFormatTools.DisplayFormat(CType(myReader("DateEntered"), Date), True)

                    ' Same dependency rule as MarkBulkDead: a row is closed only when it has no
                    ' parent and its ID is not already in the dependency list built from earlier
                    ' rows.
                    If intChangeRequestPID = 0 And InStr(";" & strChildChangeRequests, ";" & intChangeRequestID.ToString & ";", CompareMethod.Text) = 0 Then
                        strSQL_update = "UPDATE tbl_ChangeRequests Set SysReplication = " & intReplication.ToString & ", ChangeRequestStatusID = 3, Closed = '" & Format(Now, "yyyy/MM/dd HH:mm:ss") & "', PerformedOn = '" &
                                        Format(Now, "yyyy/MM/dd HH:mm:ss") & "', ResUserID = " & CStr(oSecurityCheck.UserID) &
                                        "WHERE ChangeRequestID = " & intChangeRequestID.ToString
                        oDatabase.ExecuteNonQuery(CommandType.Text, strSQL_update)


                        ' The template ID comes from the queue's details. If GetQueueDetails
                        ' returns False, intCallCloseTemplateID keeps the value it already had.
                        Dim oQueueDetails As New QueueDetails
                        oQueueDetails.ConnectionString = strConnect
                        oQueueDetails.QueueID = intQueueID
                        If oQueueDetails.GetQueueDetails = True Then
                            intCallCloseTemplateID = oQueueDetails.CallCloseTemplateID
                        End If
                        oQueueDetails = Nothing

                        ' Called for this request before either template text is passed to
                        ' ParseMailText.
                        oMailUtil.GetChangeRequestDetails(intChangeRequestID)

                        Dim oCallUpdateTemplateDetails As New AlreRen.belroLor.Library.CallUpdateTemplateDetails
                        oCallUpdateTemplateDetails.ConnectionString = strConnect
                        oCallUpdateTemplateDetails.TemplateID = intCallCloseTemplateID
                        If oCallUpdateTemplateDetails.GetCallUpdateTemplateDetails Then
                            ' A template subject of [IGNORE] or an empty one keeps the request's
                            ' own subject. Otherwise the parsed template subject replaces
                            ' strSubject for both the audit entry and the summary. The body is
                            ' skipped when it contains [IGNORE] anywhere or is empty.
                            If oCallUpdateTemplateDetails.Subject <> "[IGNORE]" And oCallUpdateTemplateDetails.Subject <> "" Then
                                strSubject = oMailUtil.ParseMailText(oCallUpdateTemplateDetails.Subject, intRegion, False)
                            End If
                            If InStr(oCallUpdateTemplateDetails.Body, "[IGNORE]", CompareMethod.Text) = 0 And oCallUpdateTemplateDetails.Body <> "" Then
                                oMailUtil.ParseMailText(oCallUpdateTemplateDetails.Body, intRegion, True)
                            End If
                        End If
                        oCallUpdateTemplateDetails = Nothing

                        ' The audit text names the pattern's status title and the status-3 name.
                        ' Action 239 and the geolocation are passed as in MarkBulkDead.
                        Dim strActionDetails As String = oGlobalSettings.SysLabels("SysLabel45") & " Status changed from " & strChangeRequestStatusTitle & " to " & oGlobalSettings.SysChangeRequestStatus(3) & " via Bulk " & oGlobalSettings.SysChangeRequestStatus(3) & "."
                        Dim intAction As Integer = 239
                        oChangeRequestActionDetails.Update_AuditLog(intChangeRequestID, 0, CInt(intSiteID), intAction, oSecurityCheck.UserID, strActionDetails, "", "", "", "", strSubject, "", "", 0, 0, 1, 1, strGeoLocation)

                        hdnBulkClose.Value = hdnBulkClose.Value & oGlobalSettings.SysLabels("SysLabel42") & ": " & intChangeRequestID.ToString & "<br />" & "Status: " & strChangeRequestStatusTitle & "<br />" & "Subject: " & HttpUtility.HtmlEncode(strSubject) & "<br />" & "Logged Date: " & strDateEntered & "<br /><br />"
                    Else
                        If InStr(";" & strChildChangeRequests, ";" & intChangeRequestID.ToString & ";", CompareMethod.Text) = 0 And intChangeRequestID > 0 Then
                            strChildChangeRequests = strChildChangeRequests & intChangeRequestID.ToString & ";"
                        End If
                        If InStr(";" & strChildChangeRequests, ";" & intChangeRequestPID.ToString & ";", CompareMethod.Text) = 0 And intChangeRequestPID > 0 Then
                            strChildChangeRequests = strChildChangeRequests & intChangeRequestPID.ToString & ";"
                        End If

                    End If

                End While

                myReader.Close()
                myReader = Nothing

                ' A heading is added when anything was closed or listed, then the dependency IDs
                ' follow, one per line.
                If hdnBulkClose.Value <> "" Or strChildChangeRequests <> "" Then
                    hdnBulkClose.Value = "<b>The " & CStr(oGlobalSettings.SysLabels("SysLabel44")).ToLower & " below have successfully been '" & oGlobalSettings.SysChangeRequestStatus(3) & "'</b><br /><br />" & hdnBulkClose.Value
                    If strChildChangeRequests <> "" Then
                        hdnBulkClose.Value = hdnBulkClose.Value & "<br /><br />" & "The " & CStr(oGlobalSettings.SysLabels("SysLabel42")).ToLower & " below cannot be '" & oGlobalSettings.SysChangeRequestStatus(3) & "', as they have dependency records. You must '" & oGlobalSettings.SysChangeRequestStatus(3) & "' them individually." & "<br />" & Replace(strChildChangeRequests, ";", "<br />", 1, -1, CompareMethod.Text) & "<br />"
                        Exit Sub
                    End If
                End If
            Else 'there are children attached to parents
                ' The pattern request has a parent, so nothing is closed and only this message is
                ' stored.
                hdnBulkClose.Value = oGlobalSettings.SysLabels("SysLabel42") & " " & intChangeRequestID.ToString & " has dependency records. Can only be '" & oGlobalSettings.SysChangeRequestStatus(3) & "' individually."
            End If
        End If
    End Sub

    ''' <summary>
    ''' Formats one data row of the grid: client click handlers, status icons, the XML template
    ''' cells by SortID or by joined + fields, a background colour from visual alerts, and a button
    ''' in the last cell. Header and footer rows are left as they are.
    ''' </summary>
    Sub CheckChangeRequest(ByVal objSender As Object, ByVal objArgs As GridViewRowEventArgs)
        If objArgs.Row.RowType = DataControlRowType.DataRow Then

            Dim objRowView As DataRowView = objArgs.Row.DataItem
            Dim datDueDate As Date
            Dim strDueDate As String = String.Empty
            Dim datDateEntered As Date
            Dim strDateEntered As String = String.Empty
            Dim strPriority As String = String.Empty
            Dim strSubject As String = String.Empty
            Dim strRequestors As String = String.Empty
            Dim intMinAlertID As Integer = 0
            Dim intMinutes As Integer = 0
            Dim intBMinutes As Integer = 0
            Dim intLMinutes As Integer = 0
            Dim intPercent As Integer = 0
            Dim intQueueID As Integer = 0
            Dim intChangeRequestStatusID As Integer = 0
            Dim strChangeRequestStatusTitle As String = String.Empty
            Dim intActiveActions As Integer = 0
            Dim intNumChildChangeRequests As Integer = 0
            Dim intNumLinkChangeRequests As Integer = 0
            Dim oLabel As Label
            Dim oImage As Image
            Dim oButton As Button
            Dim blnShowImage As Boolean = False

            ' Click, double-click and right-click pass the ChangeRequestID to script functions.
            ' The right-click handler returns false so the browser's own menu does not open.
            objArgs.Row.Attributes("onclick") = "cmdRecordClick(this, '" & objRowView("ChangeRequestID") & "');"
            objArgs.Row.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & objRowView("ChangeRequestID") & "');"
            objArgs.Row.Attributes("oncontextmenu") = "goContext(this, '" & objRowView("ChangeRequestID") & "'); return false;"

            '==== Subject
            strSubject = ""

            ' The lock icon shows when ChangeRequestLocked is nonzero, and clicking it calls
            ' cmdUnlockChangeRequest with this ID. Its alt text and title are built from LOCKFN
            ' and LOCKLN.
            oImage = CType(objArgs.Row.FindControl("imgLocked"), Image)
            If IsDBNull(objRowView("ChangeRequestLocked")) = False Then
                If CType(objRowView("ChangeRequestLocked"), Integer) <> 0 Then
                    oImage.ImageUrl = "images/lock1.png"
                    oImage.Attributes.Add("onclick", "cmdUnlockChangeRequest('" & objRowView("ChangeRequestID") & "');")
                    If IsDBNull(objRowView("LOCKFN")) = False Then
                        oImage.AlternateText = objRowView("LOCKFN")
                        oImage.Attributes.Add("title", objRowView("LOCKFN"))
                    End If
                    If IsDBNull(objRowView("LOCKFN")) = False Then
                        oImage.AlternateText = oImage.AlternateText & " " & objRowView("LOCKLN")
                        oImage.Attributes.Add("title", oImage.AlternateText)
                    End If
                Else
                    oImage.Visible = False
                End If
            Else
                oImage.Visible = False
            End If

            ' Each count icon is hidden when its count is NULL or 0; otherwise it shows the count
            ' in its alt text and title. For example, NumEmails 3 gives "Email Update (3)".
            oImage = CType(objArgs.Row.FindControl("imgEmailUpdate"), Image)
            If IsDBNull(objRowView("NumEmails")) = False Then
                If CType(objRowView("NumEmails"), Integer) <> 0 Then
                    oImage.ImageUrl = "images/email1.png"
                    oImage.AlternateText = "Email Update (" & objRowView("NumEmails") & ")"
                    oImage.Attributes.Add("title", "Email Update (" & objRowView("NumEmails") & ")")
                Else
                    oImage.Visible = False
                End If
            Else
                oImage.Visible = False
            End If

            ' Only a positive child count shows the icon; NULL, 0 or a negative count hides it.
            ' The link icon below follows the same rule.
            oImage = CType(objArgs.Row.FindControl("imgChildChangeRequests"), Image)
            blnShowImage = False
            intNumChildChangeRequests = 0
            If IsDBNull(objRowView("NumChildChangeRequests")) = False Then
                If CType(objRowView("NumChildChangeRequests"), Integer) > 0 Then
                    blnShowImage = True
                    intNumChildChangeRequests = CType(objRowView("NumChildChangeRequests"), Integer)
                End If
            End If
            If blnShowImage = True Then
                oImage.ImageUrl = "images/pchild.png"
                oImage.AlternateText = "Children (" & intNumChildChangeRequests.ToString & ")"
                oImage.Attributes.Add("title", "Children (" & intNumChildChangeRequests.ToString & ")")
            Else
                oImage.Visible = False
            End If

            oImage = CType(objArgs.Row.FindControl("imgLinkChangeRequests"), Image)
            blnShowImage = False
            intNumLinkChangeRequests = 0
            If IsDBNull(objRowView("NumLinkChangeRequests")) = False Then
                If CType(objRowView("NumLinkChangeRequests"), Integer) > 0 Then
                    blnShowImage = True
                    intNumLinkChangeRequests = CType(objRowView("NumLinkChangeRequests"), Integer)
                End If
            End If
            If blnShowImage = True Then
                oImage.ImageUrl = "images/link.png"
                oImage.AlternateText = "Links (" & intNumLinkChangeRequests.ToString & ")"
                oImage.Attributes.Add("title", "Links (" & intNumLinkChangeRequests.ToString & ")")
            Else
                oImage.Visible = False
            End If

            ' A NULL QueueID or status becomes 0. The per-row alert loading below uses this
            ' QueueID, and the alert and button rules use this status.
            If IsDBNull(objRowView("QueueID")) = False Then
                intQueueID = CType(objRowView("QueueID"), Integer)
            Else
                intQueueID = 0
            End If

            If IsDBNull(objRowView("ChangeRequestStatusID")) = False Then
                intChangeRequestStatusID = CType(objRowView("ChangeRequestStatusID"), Integer)
            Else
                intChangeRequestStatusID = 0
            End If

            If IsDBNull(objRowView("ChangeRequestStatusTitle")) = False Then
                strChangeRequestStatusTitle = CType(objRowView("ChangeRequestStatusTitle"), String)
            Else
                strChangeRequestStatusTitle = ""
            End If

            ' ActiveActions picks the task icon: task1 when it is nonzero, task2 when it is 0 or
            ' NULL.
            intActiveActions = 0
            If IsDBNull(objRowView("ActiveActions")) = False Then
                intActiveActions = CType(objRowView("ActiveActions"), Integer)
            End If

            oImage = CType(objArgs.Row.FindControl("imgActions"), Image)
            If IsDBNull(objRowView("NumActions")) = False Then
                If CType(objRowView("NumActions"), Integer) <> 0 Then

                    If intActiveActions = 0 Then
                        oImage.ImageUrl = "images/task2.png"
                    Else
                        oImage.ImageUrl = "images/task1.png"
                    End If

                    oImage.AlternateText = "Tasks (" & objRowView("NumActions") & ")"
                    oImage.Attributes.Add("title", "Tasks (" & objRowView("NumActions") & ")")
                Else
                    oImage.Visible = False
                End If
            Else
                oImage.Visible = False
            End If

            oImage = CType(objArgs.Row.FindControl("imgAttachment"), Image)
            If IsDBNull(objRowView("NumAtt")) = False Then
                If CType(objRowView("NumAtt"), Integer) <> 0 Then
                    oImage.ImageUrl = "images/attachments.png"
                    oImage.AlternateText = "Attachments (" & objRowView("NumAtt") & ")"
                    oImage.Attributes.Add("title", "Attachments (" & objRowView("NumAtt") & ")")
                Else
                    oImage.Visible = False
                End If
            Else
                oImage.Visible = False
            End If

            ' Due date and logged date are set only inside their SortID cases, so the alert step
            ' below needs SortID 4 and 10 columns in the XML to have real values.
            Dim objCustomColumn As CustomColumn
            Dim intX As Integer = 0
            ' Walks every slot from 7 up to the array's upper bound and skips empty ones, so it
            ' covers all XML columns, however many there are.
            Dim intColumnCount As Integer = UBound(oSortableColumnList)
            For intX = 7 To intColumnCount
                objCustomColumn = oSortableColumnList(intX)
                If IsNothing(objCustomColumn) Then
                    Continue For
                End If

                Select Case objCustomColumn.SortID
                    ' A status ID of 1 is shown in bold; any other status shows plain text.
                    Case 2 '----Status----------------------------------------------------------------------------------------
                        oLabel = New Label
                        oLabel.ID = "status"
                        If intChangeRequestStatusID = 1 Then
                            oLabel.Text = "<b>" & strChangeRequestStatusTitle & "</b>"
                        Else
                            oLabel.Text = strChangeRequestStatusTitle
                        End If
                        objArgs.Row.Cells.Item(intX).Controls.Add(oLabel)

                    ' datDueDate is set only here, so when there is no SortID 4 column or DueDate
                    ' is NULL it stays Date.MinValue and the alert loop skips. Region -1 and -2
                    ' use 24-hour time, 1 and 2 use 12-hour time; -1 and 1 put the month first,
                    ' and all others put the day first.
                    Case 4 '----Due Date------------------------------------------------------------------------------------------
                        If IsDBNull(objRowView("DueDate")) = False Then
                            oLabel = New Label
                            oLabel.ID = "alert"
                            datDueDate = CType(objRowView("DueDate"), Date)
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

                            ' A due time already passed is shown as Overdue in red, unless the
                            ' status is 3, 5 or 6. Status 5 instead strikes through the date and
                            ' shows the status title in blue.
                            If DateDiff(DateInterval.Minute, Now, datDueDate) < 0 And intChangeRequestStatusID <> 3 And intChangeRequestStatusID <> 5 And intChangeRequestStatusID <> 6 Then
                                oLabel.Text = strDueDate & "<br /><b><font color=""#FF0000"">Overdue</font></b>"
                            Else
                                If intChangeRequestStatusID = 5 Then
                                    oLabel.Text = "<s>" & strDueDate & "</s><br /><b><font color=""#0000FF"">" & strChangeRequestStatusTitle & "</font></b>"
                                Else
                                    oLabel.Text = strDueDate
                                End If
                            End If
                            objArgs.Row.Cells.Item(intX).Controls.Add(oLabel)
                        End If

                    ' datDateEntered is set only here; the percent alert mode measures elapsed
                    ' time from it.
                    Case 10 '----Date Logged-------------------------------------------------------------------------------------------------------------------
                        If IsDBNull(objRowView("DateEntered")) = False Then
                            oLabel = New Label
                            oLabel.ID = "dateentered"
                            datDateEntered = CType(objRowView("DateEntered"), Date)
                            Select Case intRegion
                                Case -1
                                    strDateEntered = Format(datDateEntered, "MM/dd/yyyy") & "<br />" & Format(datDateEntered, "HH:mm:ss")
                                Case -2
                                    strDateEntered = Format(datDateEntered, "dd/MM/yyyy") & "<br />" & Format(datDateEntered, "HH:mm:ss")
                                Case 1
                                    strDateEntered = Format(datDateEntered, "MM/dd/yyyy") & "<br />" & Format(datDateEntered, "h:mm:ss tt")
                                Case 2
                                    strDateEntered = Format(datDateEntered, "dd/MM/yyyy") & "<br />" & Format(datDateEntered, "h:mm:ss tt")
                                Case Else
                                    strDateEntered = Format(datDateEntered, "dd/MM/yyyy") & "<br />" & Format(datDateEntered, "h:mm:ss tt")
                            End Select
                            oLabel.Text = strDateEntered
                            objArgs.Row.Cells.Item(intX).Controls.Add(oLabel)
                        End If

                    ' Example: PriorityID 2 with label High shows "2 High" when
                    ' blnShowPriorityLabel is set, and "2" with tooltip High otherwise. A blank
                    ' label shows only the number, and a NULL PriorityID gives an empty label.
                    Case 3 '----Priority-------------------------------------------------------------------------------------------------------------------------
                        oLabel = New Label
                        oLabel.ID = "priority"
                        Dim strPriorityID As String = ""
                        Dim strPriorityLabel As String = ""
                        If IsDBNull(objRowView("PriorityID")) = False Then
                            Dim intPriorityID As Integer = CType(objRowView("PriorityID"), Integer)
                            strPriorityID = intPriorityID.ToString
                            If IsDBNull(objRowView("PriorityLabel")) = False Then
                                If CType(objRowView("PriorityLabel"), String).Trim() <> "" Then
                                    strPriorityLabel = CType(objRowView("PriorityLabel"), String)
                                End If
                            End If
                        End If
                        If strPriorityLabel <> "" Then
                            If blnShowPriorityLabel = True Then
                                oLabel.Text = strPriorityID & " " & strPriorityLabel
                            Else
                                oLabel.Text = strPriorityID
                            End If
                            oLabel.ToolTip = strPriorityLabel
                        Else
                            oLabel.Text = strPriorityID
                        End If
                        objArgs.Row.Cells.Item(intX).Controls.Add(oLabel)

                    ' The subject is HTML-encoded; a NULL subject gives an empty label.
                    Case 6 '----Subject-------------------------------------------------------------------------------------------------------------------------
                        oLabel = New Label
                        oLabel.ID = "subject"
                        If IsDBNull(objRowView("Subject")) = False Then
                            strSubject = objRowView("Subject")
                        End If
                        oLabel.Text = HttpUtility.HtmlEncode(strSubject)
                        objArgs.Row.Cells.Item(intX).Controls.Add(oLabel)

                    ' Builds two lines, CFN/CLN and then RFN/RLN, each name HTML-encoded and
                    ' joined by a non-breaking space. A line whose username contains strVIPTag,
                    ' compared case-insensitively, is wrapped in bold in strVIPColor; a blank tag
                    ' turns this off.
                    Case 5 '----Requestors-----------------------------------------------------------------------------------------------
                        oLabel = New Label
                        oLabel.ID = "requestors"
                        Dim strCorpRequestor As String = ""
                        Dim strRegRequestor As String = ""
                        If IsDBNull(objRowView("CFN")) = False Then
                            strCorpRequestor = strCorpRequestor & HttpUtility.HtmlEncode(CType(objRowView("CFN"), String))
                        End If
                        If IsDBNull(objRowView("CLN")) = False Then
                            strCorpRequestor = strCorpRequestor & "&nbsp;" & HttpUtility.HtmlEncode(CType(objRowView("CLN"), String))
                        End If
                        If IsDBNull(objRowView("RFN")) = False Then
                            strRegRequestor = strRegRequestor & HttpUtility.HtmlEncode(CType(objRowView("RFN"), String))
                        End If
                        If IsDBNull(objRowView("RLN")) = False Then
                            strRegRequestor = strRegRequestor & "&nbsp;" & HttpUtility.HtmlEncode(CType(objRowView("RLN"), String))
                        End If
                        If IsDBNull(objRowView("CUsername")) = False Then
                            If strVIPTag.Trim() <> "" AndAlso InStr(CType(objRowView("CUsername"), String).Trim(), strVIPTag.Trim(), CompareMethod.Text) > 0 Then
                                strCorpRequestor = "<FONT COLOR=""" & strVIPColor & """><b>" & strCorpRequestor & "</b></FONT>"
                            End If
                        End If
                        If IsDBNull(objRowView("RUsername")) = False Then
                            If strVIPTag.Trim() <> "" AndAlso InStr(CType(objRowView("RUsername"), String).Trim(), strVIPTag.Trim(), CompareMethod.Text) > 0 Then
                                strRegRequestor = "<FONT COLOR=""" & strVIPColor & """><b>" & strRegRequestor & "</b></FONT>"
                            End If
                        End If
                        oLabel.Text = strCorpRequestor & "<br />" & strRegRequestor
                        objArgs.Row.Cells.Item(intX).Controls.Add(oLabel)
                End Select

                ' Runs in addition to any SortID case above. Each part names a row column and is
                ' used untrimmed, so it must match a column name exactly; the literal ' ' part
                ' adds a space. Example: FirstName+' '+LastName with Ann and Lee gives "Ann Lee",
                ' and a NULL part adds nothing.
                If InStr(objCustomColumn.DataField, "+", CompareMethod.Text) > 0 Then
                    Dim strSplit As String() = Split(objCustomColumn.DataField, "+")
                    oLabel = New Label
                    For intY As Integer = 0 To UBound(strSplit)
                        If strSplit(intY) <> "' '" Then
                            If IsDBNull(objRowView(strSplit(intY))) = False Then
                                oLabel.Text = oLabel.Text & HttpUtility.HtmlEncode(CType(objRowView(strSplit(intY)), String))
                            End If
                        Else
                            oLabel.Text = oLabel.Text & " "
                        End If
                    Next
                    objArgs.Row.Cells().Item(intX).Controls.Add(oLabel)
                End If
            Next

            ' Holds the alert row chosen for this data row; 0 means no colour.
            Dim intMinAlert As Integer = 0
            ' Statuses 3, 6 and 8 get no alert colouring.
            If intChangeRequestStatusID <> 3 And intChangeRequestStatusID <> 6 And intChangeRequestStatusID <> 8 Then

                ' In the no-queue view, alerts are loaded for this row's own queue. If loading
                ' fails, the table stays empty from the previous row's clear, so this row gets no
                ' colour.
                If blnMyCasesView = True Then
                    oVisualAlerts.QueueID = intQueueID
                    If oVisualAlerts.GetVisualAlerts() = True Then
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

                ' Runs from 10 down to 1, and each match overwrites intMinAlert, so the lowest
                ' matching N wins. Rows with a blank colour or a non-numeric threshold, and rows
                ' without a due date, never match.
                For N As Integer = 10 To 1 Step -1
                    If IsNumeric(strAlerts(N, 1)) = True And strAlerts(N, 2) <> "" And datDueDate <> Date.MinValue Then
                        intMinAlertID = CType(strAlerts(N, 1), Integer)
                        Select Case intAlertUnits
                            Case 0 'minutes
                                ' Minutes mode matches when the minutes left are fewer than the
                                ' threshold. Example: due in 30 minutes, alert 3 at 60 matches and
                                ' alert 1 at 15 does not, so alert 3's colour is used. An overdue
                                ' row has negative minutes and matches every positive threshold.
                                If DateDiff(DateInterval.Minute, Now, datDueDate) < intMinAlertID Then
                                    intMinAlert = N
                                End If
                            Case 1 'percent
                                ' Percent mode compares elapsed time with the whole span. Example:
                                ' logged at 10:00, due at 14:00 (240 minutes), now 13:00 (180
                                ' minutes) gives 75, which exceeds a threshold of 50. A zero span
                                ' gives 0 and never exceeds a non-negative threshold.
                                intMinutes = DateDiff(DateInterval.Minute, datDateEntered, datDueDate)
                                intBMinutes = DateDiff(DateInterval.Minute, datDateEntered, Now)
                                intLMinutes = 0
                                If intMinutes <> 0 Then
                                    intLMinutes = Math.Round(Math.Abs(intBMinutes / intMinutes * 100))
                                End If
                                'check logging minutes percentage against ticket/alert minutes percentage
                                If intLMinutes > intMinAlertID Then
                                    intMinAlert = N
                                End If
                        End Select
                    End If
                Next

                ' The colour is appended to any style already on the row, not set in its place.
                If intMinAlert <> 0 Then
                    objArgs.Row.Attributes("style") = objArgs.Row.Attributes("style") & "background-color: " & strAlerts(intMinAlert, 2) & ";"
                End If

                ' Cleared so the next row, possibly in another queue, cannot inherit these
                ' thresholds if its own load fails.
                If blnMyCasesView = True Then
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

            ' The button goes into the last cell, the trailing column built by
            ' Show_ChangeRequests_By_Page. Its text comes from SysCallStatus(6), and clicking it
            ' calls cmdGotoChangeRequest with this ID and "12".
            If blnEnableDead = True And intChangeRequestStatusID <> 6 Then
                oButton = New Button
                oButton.ID = "btnDead"
                oButton.Text = oGlobalSettings.SysCallStatus(6)
                oButton.Attributes.Add("onclick", "cmdGotoChangeRequest('" & objRowView("ChangeRequestID") & "', '12');")
                objArgs.Row.Cells(objArgs.Row.Cells.Count - 1).Controls.Add(oButton)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills lstStatus with every status ordered by title, adds the filter entries, and selects
    ''' intListValue when an item has that value. Returns True on every path that completes.
    ''' </summary>
    Function Set_Status(ByVal intListValue As Integer, ByVal intCustomMode As Integer) As Boolean
        Dim intListItem As Integer = 0

        Dim oDatabase As New SqlDatabase(strConnect)
        strSQL = "SELECT ChangeRequestStatusID, ChangeRequestStatusTitle FROM tbl_ChangeRequestStatus ORDER BY ChangeRequestStatusTitle"
        Dim oDataSet As New DataSet

        oDataSet = oDatabase.ExecuteDataSet(CommandType.Text, strSQL)
        lstStatus.DataSource = oDataSet.Tables(0).DefaultView
        lstStatus.DataValueField = "ChangeRequestStatusID"
        lstStatus.DataTextField = "ChangeRequestStatusTitle"
        lstStatus.DataBind()
        ' Current is inserted at index 0, then in mode 1000 All is inserted at 0 above it, so All
        ' comes first and Current second. Show_ChangeRequests_By_Page maps their values, 0 and -1,
        ' to "100" and "101".
        lstStatus.Items.Insert(0, (New ListItem("Current", "0")))

        If intCustomMode = 1000 Then
            lstStatus.Items.Insert(0, (New ListItem("All", "-1")))
        End If

        ' FindByValue returns Nothing when no item has the value, IndexOf then gives -1, and the
        ' list's selection is left unchanged.
        intListItem = lstStatus.Items.IndexOf(lstStatus.Items.FindByValue(intListValue.ToString))
        If intListItem <> -1 Then
            lstStatus.SelectedIndex = intListItem
        End If

        oDataSet.Dispose()
        oDataSet = Nothing

        Return True
    End Function

End Class
