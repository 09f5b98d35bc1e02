' Lists calls in a paged, sortable grid whose extra columns come from custom_calls.xml. Page_Load
' checks access, then takes filters from the query string on the first request or from hidden
' fields on postback. It also runs any unlock, mark-as-read, bulk dead or bulk close request
' posted through those fields, whitelists the custom mode, and calls Show_Calls_By_Page.
' Show_Calls_By_Page runs the paging stored procedure, appends one grid column per XML Column
' element and records each in oSortableColumnList before binding. CheckCall then reads that list
' and the strAlerts table as each row binds, so the column list must be filled before
' gvCalls.DataBind runs.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Xml
Imports AlreRen.belroLor.Library

Public Class custom_calls
    Inherits System.Web.UI.Page

    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    ''' <summary>
    ''' These hidden inputs carry the filter state between postbacks. Page_Load writes every one of
    ''' them back near its end and reads them with CInt on the next postback, so each must hold an
    ''' integer when the form is posted.
    ''' </summary>
    Protected WithEvents txtQueueID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtGroupID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtUserID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtKey1ID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtKey2ID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtKey3ID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtCallStatusID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtOrderByID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Holds the validated custom mode. Only 1, 2, 3, 10, 50 to 54 and 1000 get past the whitelist
    ''' in Page_Load; any other non-zero value is redirected to denied.aspx.
    ''' </summary>
    Protected WithEvents hdnCustomMode As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' When a posted value is a non-zero call ID, Page_Load clears that call's lock, but only when
    ''' the lock belongs to the logged-in user. The field is then written back as 0.
    ''' </summary>
    Protected WithEvents txtUnlockCallID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' A posted non-zero call ID clears the unread flags of that call's audit rows, provided the
    ''' security check accepts the call. The field is reset to "0" after every render.
    ''' </summary>
    Protected WithEvents txtMarkAsRead As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Carries two kinds of value. On input it holds the call ID that seeds a bulk dead update.
    ''' MarkBulkDead then replaces it with an HTML result summary, which is no longer numeric, so
    ''' the update is not repeated on the next postback.
    ''' </summary>
    Protected WithEvents hdnBulkDead As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Works like hdnBulkDead, but for the bulk close performed by MarkBulkClose.
    ''' </summary>
    Protected WithEvents hdnBulkClose As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnReqContactEmail As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' The page count from the last render. Page_Load reads it back on postback, but it is
    ''' recomputed from the new record total before it is used.
    ''' </summary>
    Protected WithEvents txtMaxPages As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' A page offset added to the selected page number on postback. It is reset to "0" after each
    ''' render, so a later postback does not move the page again.
    ''' </summary>
    Protected WithEvents txtDir As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnEnableDead As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents lstKey1 As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents lstKey2 As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents lstKey3 As Global.System.Web.UI.HtmlControls.HtmlSelect
    ''' <summary>
    ''' Page_Load hides it for every non-zero custom mode except 1000.
    ''' </summary>
    Protected WithEvents divStatus As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lstStatus As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents btnPrev As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents lstPageNum As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents btnNext As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents lblPageNum As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblNumPages As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblNumRecords As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Hidden by default; shown only when the security check reports an administrator.
    ''' </summary>
    Protected WithEvents divCustomColumn As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Markup supplies columns 0 to 6. Each call of Show_Calls_By_Page appends the XML columns from
    ''' index 7 onward, plus one trailing template column for the dead button.
    ''' </summary>
    Protected WithEvents gvCalls As Global.System.Web.UI.WebControls.GridView
    Protected WithEvents ltSysMsg As Global.System.Web.UI.WebControls.Literal

    ''' <summary>
    ''' Shared scratch SQL string that Lock_Lookup, Lock_Unlock_Call, the bulk handlers and
    ''' Set_Status each overwrite before use.
    ''' </summary>
    Dim strSQL As String = String.Empty
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString

    ''' <summary>
    ''' Copied from oGlobalSettings in Page_Load. intAlertUnits selects how CheckCall compares alert
    ''' thresholds: 0 compares minutes left until due, 1 compares the percentage of time elapsed.
    ''' </summary>
    Dim intRegion As Integer = 0
    Dim intAlertUnits As Integer = 0
    Dim blnEnableDead As Boolean = False

    ''' <summary>
    ''' VIP highlighting for requestor names in CheckCall. It applies only when the trimmed tag is
    ''' not empty.
    ''' </summary>
    Dim strVIPTag As String = String.Empty
    Dim strVIPColor As String = String.Empty

    ''' <summary>
    ''' Paging state. intPageNum starts at 1 and is clamped to the range 1 to intMaxPages, or set to
    ''' 0 when there are no records.
    ''' </summary>
    Dim intMaxPages As Integer = 0
    Dim intPageSize As Integer = 0
    Dim intPageNum As Integer = 1
    Dim intTotalRecords As Integer = 0
    Dim intDirection As Integer = 0

    ''' <summary>
    ''' Set in Page_Load. The first hides grid column 0 when it is False; the second decides whether
    ''' priority labels appear beside priority IDs.
    ''' </summary>
    Dim blnShowCallTools As Boolean = False
    Dim blnShowPriorityLabel As Boolean = False
    Dim strGeoLocation As String = String.Empty

    Public oUtils1 As New AlreRen.belroLor.Library.utils1
    Public oVisualAlerts As New AlreRen.belroLor.Library.VisualAlerts
    ''' <summary>
    ''' Indexed by grid column position, so slots 0 to 6 stay empty and XML columns fill slots 7
    ''' onward. With 51 slots, at most 44 XML Column elements fit.
    ''' </summary>
    Dim oSortableColumnList(50) As CustomColumn
    ''' <summary>
    ''' Rows 1 to 10 hold one alert each: column 1 is the numeric threshold and column 2 the colour.
    ''' Row and column 0 are unused.
    ''' </summary>
    Dim strAlerts(10, 2) As String
    ''' <summary>
    ''' True when there is no queue filter or the queue's alerts could not be loaded. In that case
    ''' CheckCall loads alerts per row from that row's own queue and clears them afterwards.
    ''' </summary>
    Dim blnMyCasesView As Boolean = False

    Dim oSecurityCheck As New SecurityCheck


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Part of the standard page initialisation; InitializeComponent has an empty body.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    ''' <summary>
    ''' Created in Page_Load before the bulk handlers run. MarkBulkDead, MarkBulkClose and CheckCall
    ''' all format dates through it.
    ''' </summary>
    Dim oDateFormatTools As DateFormatTools
    ''' <summary>
    ''' Sets up security and settings and resolves the filters. It then applies any posted actions,
    ''' persists the state into hidden fields, queries the current page (re-querying when the page
    ''' number is past the end), and fills the pager and the status list. The order matters: the
    ''' bulk handlers need oDateFormatTools and the security check, and Set_Status runs after
    ''' Page.DataBind.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intLoggedInUserID As Integer = 0
        Dim intUnlockCallID As Integer = 0
        Dim intSysUpdateID As Integer = 0
        Dim intCustomMode As Integer = 0
        Dim intQueueID As Integer = 0
        Dim intGroupID As Integer = 0
        Dim intUserID As Integer = 0
        Dim intKey1ID As Integer = 0
        Dim intKey2ID As Integer = 0
        Dim intKey3ID As Integer = 0
        Dim intCallStatusID As Integer = 0
        Dim intOrderByID As Integer = 0
        Dim strReqContactEmail As String = String.Empty

        ' The helpers get their connection string before RunCheck and any queue lookup use them.
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString
        oVisualAlerts.ConnectionString = oGlobalSettings.ConnectionString

        divCustomColumn.Visible = False

        ' A failed check leaves -1, so the redirect below catches both failure and a non-positive
        ' user ID. Response.Redirect with one argument ends the request, so nothing further runs
        ' for a denied user.
        If oSecurityCheck.RunCheck Then
            intLoggedInUserID = oSecurityCheck.UserID

            If oSecurityCheck.IsAdministrator Then
                divCustomColumn.Visible = True
            End If
        Else
            intLoggedInUserID = -1
        End If
        If intLoggedInUserID <= 0 Then
            Response.Redirect("denied.aspx")
        End If

        ' Built here rather than as a field initialiser, because strConnect is only read when the
        ' page instance is created.
        oDateFormatTools = New DateFormatTools(strConnect)
        intRegion = oGlobalSettings.Region
        intAlertUnits = oGlobalSettings.AlertUnits
        blnEnableDead = oGlobalSettings.EnableDead
        strVIPTag = oGlobalSettings.VIPTag
        strVIPColor = oGlobalSettings.VIPColor

        ' Clamps the configured page size to 1 to 200, defaulting to 10. For example, 500 becomes
        ' 200, 0 becomes 10 and a non-numeric setting leaves 10.
        intPageSize = 10
        If IsNumeric(oGlobalSettings.PageSize) = True Then
            intPageSize = oGlobalSettings.PageSize
            If intPageSize < 1 Then intPageSize = 10
            If intPageSize > 200 Then intPageSize = 200
        End If

        ' Call tools stay on unless the setting passes IsNumeric and compares equal to False, as a
        ' 0 would.
        blnShowCallTools = True
        If IsNumeric(oGlobalSettings.ShowCallTools) = True Then
            If oGlobalSettings.ShowCallTools = False Then
                blnShowCallTools = False
            End If
        End If

        ' Priority labels are shown only when the setting is numeric and equals 1.
        blnShowPriorityLabel = False
        If IsNumeric(oGlobalSettings.ShowPriorityLabel) = True Then
            If oGlobalSettings.ShowPriorityLabel = 1 Then
                blnShowPriorityLabel = True
            End If
        End If

        ' Resets the filters to their defaults. The intOrderByID of 1 is replaced at once by the
        ' XML default sort below.
        intCustomMode = 0
        intQueueID = 0
        intGroupID = 0
        intUserID = 0
        intKey1ID = 0
        intKey2ID = 0
        intKey3ID = 0
        intCallStatusID = 0
        intOrderByID = 1
        intDirection = 0
        intUnlockCallID = 0
        intSysUpdateID = 0

        Dim SortXML As New XmlDocument

        ' The XML's Columns element supplies the default sort code. A positive code sorts
        ' ascending and a negative one descending. The query string can override it on the first
        ' request, and txtOrderByID overrides it on postback.
        SortXML.Load(Server.MapPath("custom_calls.xml"))
        intOrderByID = CInt(SortXML.GetElementsByTagName("Columns").Item(0).Attributes("defaultsort").InnerText)

        ' The geolocation string from session is passed into every audit-log entry written by the
        ' bulk handlers.
        If IsNothing(Session("HD_GEOLOCATION")) = False Then
            strGeoLocation = CStr(Session("HD_GEOLOCATION"))
        End If

        ' On the first request every filter comes from the query string. A missing or non-numeric
        ' parameter leaves the default of 0.
        If Page.IsPostBack = False Then


            If IsNumeric(Request.QueryString("queueid")) Then
                intQueueID = CInt(Request.QueryString("queueid"))
            End If
            If IsNumeric(Request.QueryString("groupid")) Then
                intGroupID = CInt(Request.QueryString("groupid"))
            End If
            If IsNumeric(Request.QueryString("userid")) Then
                intUserID = CInt(Request.QueryString("userid"))
            End If
            If IsNumeric(Request.QueryString("key1")) Then
                intKey1ID = CInt(Request.QueryString("key1"))
            End If
            If IsNumeric(Request.QueryString("key2")) Then
                intKey2ID = CInt(Request.QueryString("key2"))
            End If
            If IsNumeric(Request.QueryString("key3")) Then
                intKey3ID = CInt(Request.QueryString("key3"))
            End If
            If IsNumeric(Request.QueryString("callstatusid")) Then
                intCallStatusID = CInt(Request.QueryString("callstatusid"))
            End If
            If IsNumeric(Request.QueryString("orderbyid")) Then
                intOrderByID = CInt(Request.QueryString("orderbyid"))
            End If
            If IsNumeric(Request.QueryString("custommode")) Then
                intCustomMode = CInt(Request.QueryString("custommode"))
            End If
            ' A missing parameter yields Nothing. VB's = treats Nothing as equal to "" in
            ' Show_Calls_By_Page, so the email filter is then sent as DBNull.
            strReqContactEmail = Request.QueryString("reqcontactemail")

            ' Written only on the first request; afterwards the posted hidden value keeps it.
            If blnEnableDead = True Then
                hdnEnableDead.Value = "1"
            Else
                hdnEnableDead.Value = "0"
            End If
        Else

            ' No IsNumeric guard here, because these fields were all written as integers at the
            ' end of the previous render.
            intCustomMode = CInt(hdnCustomMode.Value)
            strReqContactEmail = hdnReqContactEmail.Value
            intQueueID = CInt(txtQueueID.Value)
            intGroupID = CInt(txtGroupID.Value)
            intUserID = CInt(txtUserID.Value)
            intKey1ID = CInt(txtKey1ID.Value)
            intKey2ID = CInt(txtKey2ID.Value)
            intKey3ID = CInt(txtKey3ID.Value)
            intCallStatusID = CInt(txtCallStatusID.Value)
            intOrderByID = CInt(txtOrderByID.Value)
            intMaxPages = CInt(txtMaxPages.Value)

            ' The new page is the selected page plus the posted direction. For example, page 3
            ' with direction -1 gives 2, and page 1 with -1 gives 0, clamped to 1. The upper bound
            ' is enforced after the record count is known.
            If IsNumeric(lstPageNum.Value) Then
                intPageNum = CInt(lstPageNum.Value)
            Else
                intPageNum = 1
            End If

            If IsNumeric(txtDir.Value) Then intDirection = CInt(txtDir.Value)
            intPageNum = intPageNum + intDirection
            If intPageNum < 1 Then intPageNum = 1

            ' CallLocked stores the locking user's ID, so the lock is cleared only when it belongs
            ' to the current user. Another user's lock, or a value of 0, is left untouched.
            If IsNumeric(txtUnlockCallID.Value) Then

                intUnlockCallID = CInt(txtUnlockCallID.Value)

                If intUnlockCallID <> 0 Then
                    If Lock_Lookup(intUnlockCallID) = intLoggedInUserID Then
                        Lock_Unlock_Call(intUnlockCallID, 0)
                    End If
                End If

                intUnlockCallID = 0

            End If

        End If

        ' A queue filter requires queue membership.
        If intQueueID > 0 Then
            If oSecurityCheck.IsQueueMember(intQueueID) = False Then
                Response.Redirect("denied.aspx")
            End If
        End If
        ' Every request needs at least a queue, a user or a custom mode to scope the list.
        If intQueueID = 0 And intUserID = 0 And intCustomMode = 0 Then Response.Redirect("denied.aspx")
        ' Without a queue, viewing another user's calls needs administrator rights in modes below
        ' 50. From mode 50 up, the user ID is replaced with the logged-in user's own ID further
        ' down anyway.
        If intQueueID = 0 And intUserID <> 0 And intUserID <> intLoggedInUserID And intCustomMode < 50 And oSecurityCheck.IsAdministrator = False Then Response.Redirect("denied.aspx")

        ' Runs only after the access checks above. SecurityCheck.CheckCall must return a non-zero
        ' result for this user before the call's emails are marked read.
        If IsNumeric(txtMarkAsRead.Value) = True Then
            intSysUpdateID = CInt(txtMarkAsRead.Value)
            If intSysUpdateID <> 0 AndAlso oSecurityCheck.CheckCall(intSysUpdateID, intLoggedInUserID) <> 0 Then MarkEmailsAsRead(intSysUpdateID)
        End If

        ' The bulk handlers fire only while the hidden field holds a number. Each handler
        ' overwrites its field with result HTML, or with an empty string when nothing matched, so
        ' the next postback skips it.
        If IsNumeric(hdnBulkDead.Value) = True Then MarkBulkDead()
        If IsNumeric(hdnBulkClose.Value) = True Then MarkBulkClose()

        ' Persists the resolved filters for the next postback. txtUserID is written before the
        ' mode-50 override below, so the posted user ID keeps its original value.
        hdnCustomMode.Value = intCustomMode.ToString
        hdnReqContactEmail.Value = strReqContactEmail
        txtQueueID.Value = intQueueID.ToString
        txtGroupID.Value = intGroupID.ToString
        txtUserID.Value = intUserID.ToString
        txtKey1ID.Value = intKey1ID.ToString
        txtKey2ID.Value = intKey2ID.ToString
        txtKey3ID.Value = intKey3ID.ToString
        txtCallStatusID.Value = intCallStatusID.ToString
        txtOrderByID.Value = intOrderByID.ToString
        txtUnlockCallID.Value = intUnlockCallID.ToString

        ' With a queue filter, the queue's alerts are loaded once for the whole page. Otherwise,
        ' or when loading fails, blnMyCasesView makes CheckCall load alerts per row.
        If intQueueID <> 0 Then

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
            Else
                blnMyCasesView = True
            End If
        Else
            blnMyCasesView = True
        End If


        ' Whitelists the custom mode; any unlisted non-zero mode is denied. Only mode 1000 keeps
        ' the status filter visible, and only mode 1000 gets the "All" entry in Set_Status.
        If intCustomMode <> 0 Then
            Dim isValid As Boolean = False
            If intCustomMode <> 1000 Then
                divStatus.Visible = False
            End If
            Select Case intCustomMode
                Case 1
                    isValid = True
                Case 2
                    isValid = True
                Case 3
                    isValid = True
                Case 10
                    isValid = True
                Case 50
                    isValid = True
                Case 51
                    isValid = True
                Case 52
                    isValid = True
                Case 53
                    isValid = True
                Case 54
                    isValid = True
                Case 1000
                    isValid = True
            End Select

            If isValid = False Then
                Response.Redirect("denied.aspx")
            End If
        End If

        ' From mode 50 upward the list always belongs to the logged-in user, whatever user ID was
        ' requested.
        If intCustomMode >= 50 Then
            intUserID = oSecurityCheck.UserDetails.UserID
        End If

        ' The first query returns the true record total through its ByRef argument. That total may
        ' show the requested page to be past the end.
        Show_Calls_By_Page(intCustomMode, strReqContactEmail, intQueueID, intGroupID, intUserID, intKey1ID, _
                           intKey2ID, intKey3ID, intCallStatusID, intOrderByID, intPageNum, intPageSize, _
                           intTotalRecords)
        ' For example, 45 records at 10 per page gives Ceiling(4.5) = 5 pages. A request for page
        ' 7 then falls back to page 5 and is queried again.
        intMaxPages = CInt(Math.Ceiling(intTotalRecords / intPageSize))
        If intMaxPages > 0 And intPageNum > intMaxPages Then
            intPageNum = intMaxPages
            ' Show_Calls_By_Page appends its XML and trailing columns on every call. Removing
            ' everything after the seven markup columns stops the second call from duplicating
            ' them.
            While gvCalls.Columns.Count > 7
                gvCalls.Columns.RemoveAt(7)
            End While
            Show_Calls_By_Page(intCustomMode, strReqContactEmail, intQueueID, intGroupID, intUserID, intKey1ID, _
                               intKey2ID, intKey3ID, intCallStatusID, intOrderByID, intPageNum, intPageSize, _
                               intTotalRecords)
            intMaxPages = CInt(Math.Ceiling(intTotalRecords / intPageSize))
        End If
        ' Keeps the page within the count from the latest query, for example if the total shrank
        ' between the two queries.
        If intPageNum > intMaxPages Then intPageNum = intMaxPages

        ' With no records, the page number shows as 0, the grid is hidden and a message is shown
        ' instead.
        If intMaxPages = 0 Then
            intPageNum = 0
            ltSysMsg.Text = "<br />&nbsp;<b>No Records To Display</b>"
            gvCalls.Visible = False
        Else
            ltSysMsg.Text = ""
            If blnShowCallTools = False Then
                gvCalls.Columns(0).Visible = False
            End If
        End If
        ' Runs after intMaxPages and intPageNum are final, because SetPaging reads both fields.
        SetPaging()
        lblPageNum.Text = intPageNum.ToString
        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString
        lstPageNum.Value = intPageNum.ToString
        txtMaxPages.Value = intMaxPages.ToString
        ' Resetting these means a later postback neither moves the page again nor repeats the
        ' mark-as-read.
        txtDir.Value = "0"
        txtMarkAsRead.Value = "0"
        Page.DataBind()
        ' Called after Page.DataBind. The status list is bound here, the "Current" and "All"
        ' entries are inserted, and the current filter is selected.
        Set_Status(intCallStatusID, intCustomMode)

    End Sub

    ''' <summary>
    ''' Rebuilds the page drop-down with entries 1 to intMaxPages and selects the current page. For
    ''' example, 3 pages on page 2 gives entries 1, 2 and 3 with index 1 selected. With no pages, a
    ''' single "1" entry is added and nothing is selected.
    ''' </summary>
    Sub SetPaging()
        lstPageNum.Items.Clear()
        Dim I As Integer = 1
        If intMaxPages > 0 Then
            For I = 1 To intMaxPages
                lstPageNum.Items.Add(New ListItem(CStr(I), CStr(I)))
                If intPageNum = I Then lstPageNum.Items(I - 1).Selected = True
            Next
        Else
            lstPageNum.Items.Add(New ListItem("1", "1"))
        End If
    End Sub

    ''' <summary>
    ''' Runs sp_Get_Custom_Calls_By_Page for one page and returns the total row count through
    ''' intTotalRecords. It then appends one grid column per XML Column element, fills
    ''' oSortableColumnList at matching indices, binds the grid and turns sortable headers into
    ''' cmdSort links. It always returns True.
    ''' </summary>
    Function Show_Calls_By_Page(ByVal intCustomMode As Integer, ByVal strReqContactEmail As String, ByVal intQueueID As Integer, ByVal intGroupID As Integer, ByVal intUserID As Integer, ByVal intKey1ID As Integer, ByVal intKey2ID As Integer, ByVal intKey3ID As Integer, ByVal intCallStatusID As Integer, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean
        ' Slots 1 to 34 hold the sort code each header link sends. Slot 0 is unused.
        Dim intColumn(34) As Integer
        Dim I As Integer = 0
        Dim K As Integer = 0

        Dim db As New SqlDatabase(strConnect)
        Dim objDataSet As New DataSet
        Dim command As DbCommand

        command = db.GetStoredProcCommand("sp_Get_Custom_Calls_By_Page")

        ' An empty email filter is sent as DBNull. Otherwise single quotes are doubled before the
        ' value is passed.
        If strReqContactEmail = "" Then
            db.AddInParameter(command, "ReqContactEmail", SqlDbType.NVarChar, System.DBNull.Value)
        Else
            db.AddInParameter(command, "ReqContactEmail", SqlDbType.NVarChar, Replace(strReqContactEmail, "'", "''"))
        End If
        db.AddInParameter(command, "ReqQueueID", SqlDbType.Int, intQueueID)
        db.AddInParameter(command, "ReqGroupID", SqlDbType.Int, intGroupID)
        db.AddInParameter(command, "ReqUserID", SqlDbType.Int, intUserID)
        db.AddInParameter(command, "ReqKey1ID", SqlDbType.Int, intKey1ID)
        db.AddInParameter(command, "ReqKey2ID", SqlDbType.Int, intKey2ID)
        db.AddInParameter(command, "ReqKey3ID", SqlDbType.Int, intKey3ID)
        ' The status list's "All" entry posts -1 and its "Current" entry posts 0. These are sent
        ' to the procedure as the codes "101" and "100"; any other status ID is sent as its own
        ' text.
        If intCallStatusID = -1 Then
            db.AddInParameter(command, "ReqStatusIDs", SqlDbType.VarChar, "101")
        Else
            If intCallStatusID <> 0 Then
                db.AddInParameter(command, "ReqStatusIDs", SqlDbType.VarChar, intCallStatusID.ToString)
            Else
                db.AddInParameter(command, "ReqStatusIDs", SqlDbType.VarChar, "100")
            End If
        End If
        db.AddInParameter(command, "CustomMode", SqlDbType.Int, intCustomMode)
        ' The sign of the order code picks the direction and its magnitude picks the column. For
        ' example, -3 sends SortBy 3 with SortOrder 1, while 3 sends SortOrder 0. A code of 0 also
        ' sends SortOrder 1.
        db.AddInParameter(command, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))

        If intOrderByID > 0 Then
            db.AddInParameter(command, "SortOrder", SqlDbType.Int, 0)
        Else
            db.AddInParameter(command, "SortOrder", SqlDbType.Int, 1)
        End If

        db.AddInParameter(command, "CurrentPage", SqlDbType.Int, intPageNum)
        db.AddInParameter(command, "PageSize", SqlDbType.Int, intPageSize)
        db.AddOutParameter(command, "TotalRecords", SqlDbType.Int, 4)

        objDataSet = db.ExecuteDataSet(command)
        ' The output parameter is read only after ExecuteDataSet has run the command.
        intTotalRecords = CInt(db.GetParameterValue(command, "TotalRecords"))

        ' Each Column element must carry sortid, prefix, datafield, usesystemlabel and visible
        ' attributes. A missing attribute makes the attribute lookup below fail. The element's
        ' inner text becomes the header.
        Dim SortXML As New XmlDocument
        SortXML.Load(Server.MapPath("custom_calls.xml"))
        Dim oColumnList As XmlNodeList = SortXML.GetElementsByTagName("Column")
        Dim strDataField As String = String.Empty
        Dim oColumn As XmlNode
        Dim bc As BoundField
        Dim tc As TemplateField
        ' Starts at 6 and is incremented before each store, so the first XML column lands at grid
        ' index 7 and list slot 7. After the loop it holds the last XML column's index.
        Dim intColumnID As Integer = 6
        Dim oSortableColumn As CustomColumn
        For Each oColumn In oColumnList
            oSortableColumn = New CustomColumn

            ' A non-numeric sortid leaves 0, which gives neither a sort link nor custom cell
            ' rendering.
            oSortableColumn.SortID = 0
            If IsNumeric(oColumn.Attributes("sortid").InnerText) = True Then
                oSortableColumn.SortID = CInt(oColumn.Attributes("sortid").InnerText)
            End If
            oSortableColumn.ColumnHeader = oColumn.InnerText
            oSortableColumn.ColumnPrefix = oColumn.Attributes("prefix").InnerText
            oSortableColumn.DataField = oColumn.Attributes("datafield").InnerText
            oSortableColumn.UseSystemLabel = CBool(oColumn.Attributes("usesystemlabel").InnerText)

            ' A datafield without "+" becomes an HTML-encoded BoundField. With "+", for example
            ' "FirstName+' '+LastName" splitting into three parts, it becomes an empty
            ' TemplateField that CheckCall fills by joining the parts.
            If UBound(Split(oSortableColumn.DataField, "+")) = 0 Then
                bc = New BoundField

                bc.HeaderText = oSortableColumn.ColumnHeader
                bc.DataField = oSortableColumn.DataField
                bc.Visible = CBool(oColumn.Attributes("visible").InnerText)

                bc.HeaderStyle.CssClass = "datagridHeader"
                bc.HeaderStyle.Wrap = False
                bc.HtmlEncode = True

                gvCalls.Columns.Add(bc)
            Else
                tc = New TemplateField

                tc.HeaderText = oSortableColumn.ColumnHeader
                tc.Visible = CBool(oColumn.Attributes("visible").InnerText)

                tc.HeaderStyle.CssClass = "datagridHeader"
                tc.HeaderStyle.Wrap = False

                gvCalls.Columns.Add(tc)

            End If

            intColumnID = intColumnID + 1
            oSortableColumnList(intColumnID) = oSortableColumn

            oSortableColumn = Nothing

        Next

        ' A trailing column with no header, 70 pixels wide. CheckCall puts the dead button in each
        ' row's last cell, which is this column.
        tc = New TemplateField
        tc.HeaderText = ""
        tc.HeaderStyle.CssClass = "datagridHeader"
        tc.HeaderStyle.Width = System.Web.UI.WebControls.Unit.Pixel(70)
        tc.ItemStyle.HorizontalAlign = HorizontalAlign.Center
        gvCalls.Columns.Add(tc)

        ' Binding raises the row handling at this point, so oSortableColumnList has to be complete
        ' before this line.
        gvCalls.DataSource = objDataSet.Tables(0).DefaultView
        gvCalls.DataBind()

        ' Each slot gets its own number, except the current sort column, which gets the negated
        ' order code so clicking it again flips direction. For example, with an order code of 3,
        ' slot 3 becomes -3; with -3, slot 3 becomes 3.
        I = 1
        Do
            If I = Math.Abs(intOrderByID) Then
                K = (intOrderByID * -1)
            Else
                K = I
            End If
            intColumn(I) = K
            I = I + 1
        Loop While I <= 34

        ' SortID chooses which slot of intColumn the header link sends. With UseSystemLabel it
        ' also chooses which SysLabels entry replaces the XML header text; the prefix is kept
        ' either way. SortIDs 2, 4, 5, 9, 10, 16, 17 and 18 always use the XML header. A SortID
        ' outside 1 to 34 keeps a plain header. Several SortIDs share the same label key.
        For I = 7 To intColumnID
            oSortableColumn = oSortableColumnList(I)
            If IsNothing(oSortableColumn) = False Then
                Select Case oSortableColumn.SortID
                    Case 1
                        gvCalls.Columns(I).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColumn(1).ToString + ");' title='Click to sort'>" + If(oSortableColumn.UseSystemLabel = True, oSortableColumn.ColumnPrefix + CStr(oGlobalSettings.SysLabels("SysLabel2")), oSortableColumn.ColumnPrefix + oSortableColumn.ColumnHeader) + "</a>")
                    Case 2
                        gvCalls.Columns(I).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColumn(2).ToString + ");' title='Click to sort'>" + oSortableColumn.ColumnPrefix + oSortableColumn.ColumnHeader + "</a>")
                    Case 3
                        gvCalls.Columns(I).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColumn(3).ToString + ");' title='Click to sort'>" + If(oSortableColumn.UseSystemLabel = True, oSortableColumn.ColumnPrefix + CStr(oGlobalSettings.SysLabels("SysLabel11")), oSortableColumn.ColumnPrefix + oSortableColumn.ColumnHeader) + "</a>")
                    Case 4
                        gvCalls.Columns(I).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColumn(4).ToString + ");' title='Click to sort'>" + oSortableColumn.ColumnPrefix + oSortableColumn.ColumnHeader + "</a>")
                    Case 5
                        gvCalls.Columns(I).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColumn(5).ToString + ");' title='Click to sort'>" + oSortableColumn.ColumnPrefix + oSortableColumn.ColumnHeader + "</a>")
                    Case 6
                        gvCalls.Columns(I).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColumn(6).ToString + ");' title='Click to sort'>" + If(oSortableColumn.UseSystemLabel = True, oSortableColumn.ColumnPrefix + CStr(oGlobalSettings.SysLabels("SysLabel3")), oSortableColumn.ColumnPrefix + oSortableColumn.ColumnHeader) + "</a>")
                    Case 7
                        gvCalls.Columns(I).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColumn(7).ToString + ");' title='Click to sort'>" + If(oSortableColumn.UseSystemLabel = True, oSortableColumn.ColumnPrefix + CStr(oGlobalSettings.SysLabels("SysLabel20")), oSortableColumn.ColumnPrefix + oSortableColumn.ColumnHeader) + "</a>")
                    Case 8
                        gvCalls.Columns(I).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColumn(8).ToString + ");' title='Click to sort'>" + If(oSortableColumn.UseSystemLabel = True, oSortableColumn.ColumnPrefix + CStr(oGlobalSettings.SysLabels("SysLabel9")), oSortableColumn.ColumnPrefix + oSortableColumn.ColumnHeader) + "</a>")
                    Case 9
                        gvCalls.Columns(I).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColumn(9).ToString + ");' title='Click to sort'>" + oSortableColumn.ColumnPrefix + oSortableColumn.ColumnHeader + "</a>")
                    Case 10
                        gvCalls.Columns(I).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColumn(10).ToString + ");' title='Click to sort'>" + oSortableColumn.ColumnPrefix + oSortableColumn.ColumnHeader + "</a>")
                    Case 11
                        gvCalls.Columns(I).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColumn(11).ToString + ");' title='Click to sort'>" + If(oSortableColumn.UseSystemLabel = True, oSortableColumn.ColumnPrefix + CStr(oGlobalSettings.SysLabels("SysLabel8")), oSortableColumn.ColumnPrefix + oSortableColumn.ColumnHeader) + "</a>")
                    Case 12
                        gvCalls.Columns(I).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColumn(12).ToString + ");' title='Click to sort'>" + If(oSortableColumn.UseSystemLabel = True, oSortableColumn.ColumnPrefix + CStr(oGlobalSettings.SysLabels("SysLabel12")), oSortableColumn.ColumnPrefix + oSortableColumn.ColumnHeader) + "</a>")
                    Case 13
                        gvCalls.Columns(I).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColumn(13).ToString + ");' title='Click to sort'>" + If(oSortableColumn.UseSystemLabel = True, oSortableColumn.ColumnPrefix + CStr(oGlobalSettings.SysLabels("SysLabel13")), oSortableColumn.ColumnPrefix + oSortableColumn.ColumnHeader) + "</a>")
                    Case 14
                        gvCalls.Columns(I).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColumn(14).ToString + ");' title='Click to sort'>" + If(oSortableColumn.UseSystemLabel = True, oSortableColumn.ColumnPrefix + CStr(oGlobalSettings.SysLabels("SysLabel14")), oSortableColumn.ColumnPrefix + oSortableColumn.ColumnHeader) + "</a>")
                    Case 15
                        gvCalls.Columns(I).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColumn(15).ToString + ");' title='Click to sort'>" + If(oSortableColumn.UseSystemLabel = True, oSortableColumn.ColumnPrefix + CStr(oGlobalSettings.SysLabels("SysLabel4")), oSortableColumn.ColumnPrefix + oSortableColumn.ColumnHeader) + "</a>")
                    Case 16
                        gvCalls.Columns(I).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColumn(16).ToString + ");' title='Click to sort'>" + oSortableColumn.ColumnPrefix + oSortableColumn.ColumnHeader + "</a>")
                    Case 17
                        gvCalls.Columns(I).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColumn(17).ToString + ");' title='Click to sort'>" + oSortableColumn.ColumnPrefix + oSortableColumn.ColumnHeader + "</a>")
                    Case 18
                        gvCalls.Columns(I).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColumn(18).ToString + ");' title='Click to sort'>" + oSortableColumn.ColumnPrefix + oSortableColumn.ColumnHeader + "</a>")
                    Case 19
                        gvCalls.Columns(I).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColumn(19).ToString + ");' title='Click to sort'>" + If(oSortableColumn.UseSystemLabel = True, oSortableColumn.ColumnPrefix + CStr(oGlobalSettings.SysLabels("SysLabel46")), oSortableColumn.ColumnPrefix + oSortableColumn.ColumnHeader) + "</a>")
                    Case 20
                        gvCalls.Columns(I).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColumn(20).ToString + ");' title='Click to sort'>" + If(oSortableColumn.UseSystemLabel = True, oSortableColumn.ColumnPrefix + CStr(oGlobalSettings.SysLabels("SysLabel47")), oSortableColumn.ColumnPrefix + oSortableColumn.ColumnHeader) + "</a>")
                    Case 21
                        gvCalls.Columns(I).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColumn(21).ToString + ");' title='Click to sort'>" + If(oSortableColumn.UseSystemLabel = True, oSortableColumn.ColumnPrefix + CStr(oGlobalSettings.SysLabels("SysLabel48")), oSortableColumn.ColumnPrefix + oSortableColumn.ColumnHeader) + "</a>")
                    Case 22
                        gvCalls.Columns(I).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColumn(22).ToString + ");' title='Click to sort'>" + If(oSortableColumn.UseSystemLabel = True, oSortableColumn.ColumnPrefix + CStr(oGlobalSettings.SysLabels("SysLabel49")), oSortableColumn.ColumnPrefix + oSortableColumn.ColumnHeader) + "</a>")
                    Case 23
                        gvCalls.Columns(I).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColumn(23).ToString + ");' title='Click to sort'>" + If(oSortableColumn.UseSystemLabel = True, oSortableColumn.ColumnPrefix + CStr(oGlobalSettings.SysLabels("SysLabel50")), oSortableColumn.ColumnPrefix + oSortableColumn.ColumnHeader) + "</a>")
                    Case 24
                        gvCalls.Columns(I).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColumn(24).ToString + ");' title='Click to sort'>" + If(oSortableColumn.UseSystemLabel = True, oSortableColumn.ColumnPrefix + CStr(oGlobalSettings.SysLabels("SysLabel51")), oSortableColumn.ColumnPrefix + oSortableColumn.ColumnHeader) + "</a>")
                    Case 25
                        gvCalls.Columns(I).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColumn(25).ToString + ");' title='Click to sort'>" + If(oSortableColumn.UseSystemLabel = True, oSortableColumn.ColumnPrefix + CStr(oGlobalSettings.SysLabels("SysLabel15")), oSortableColumn.ColumnPrefix + oSortableColumn.ColumnHeader) + "</a>")
                    Case 26
                        gvCalls.Columns(I).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColumn(26).ToString + ");' title='Click to sort'>" + If(oSortableColumn.UseSystemLabel = True, oSortableColumn.ColumnPrefix + CStr(oGlobalSettings.SysLabels("SysLabel16")), oSortableColumn.ColumnPrefix + oSortableColumn.ColumnHeader) + "</a>")
                    Case 27
                        gvCalls.Columns(I).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColumn(27).ToString + ");' title='Click to sort'>" + If(oSortableColumn.UseSystemLabel = True, oSortableColumn.ColumnPrefix + CStr(oGlobalSettings.SysLabels("SysLabel17")), oSortableColumn.ColumnPrefix + oSortableColumn.ColumnHeader) + "</a>")
                    Case 28
                        gvCalls.Columns(I).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColumn(28).ToString + ");' title='Click to sort'>" + If(oSortableColumn.UseSystemLabel = True, oSortableColumn.ColumnPrefix + CStr(oGlobalSettings.SysLabels("SysLabel18")), oSortableColumn.ColumnPrefix + oSortableColumn.ColumnHeader) + "</a>")
                    Case 29
                        gvCalls.Columns(I).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColumn(29).ToString + ");' title='Click to sort'>" + If(oSortableColumn.UseSystemLabel = True, oSortableColumn.ColumnPrefix + CStr(oGlobalSettings.SysLabels("SysLabel19")), oSortableColumn.ColumnPrefix + oSortableColumn.ColumnHeader) + "</a>")
                    Case 30
                        gvCalls.Columns(I).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColumn(30).ToString + ");' title='Click to sort'>" + If(oSortableColumn.UseSystemLabel = True, oSortableColumn.ColumnPrefix + CStr(oGlobalSettings.SysLabels("SysLabel15")), oSortableColumn.ColumnPrefix + oSortableColumn.ColumnHeader) + "</a>")
                    Case 31
                        gvCalls.Columns(I).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColumn(31).ToString + ");' title='Click to sort'>" + If(oSortableColumn.UseSystemLabel = True, oSortableColumn.ColumnPrefix + CStr(oGlobalSettings.SysLabels("SysLabel16")), oSortableColumn.ColumnPrefix + oSortableColumn.ColumnHeader) + "</a>")
                    Case 32
                        gvCalls.Columns(I).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColumn(32).ToString + ");' title='Click to sort'>" + If(oSortableColumn.UseSystemLabel = True, oSortableColumn.ColumnPrefix + CStr(oGlobalSettings.SysLabels("SysLabel17")), oSortableColumn.ColumnPrefix + oSortableColumn.ColumnHeader) + "</a>")
                    Case 33
                        gvCalls.Columns(I).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColumn(33).ToString + ");' title='Click to sort'>" + If(oSortableColumn.UseSystemLabel = True, oSortableColumn.ColumnPrefix + CStr(oGlobalSettings.SysLabels("SysLabel18")), oSortableColumn.ColumnPrefix + oSortableColumn.ColumnHeader) + "</a>")
                    Case 34
                        gvCalls.Columns(I).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColumn(34).ToString + ");' title='Click to sort'>" + If(oSortableColumn.UseSystemLabel = True, oSortableColumn.ColumnPrefix + CStr(oGlobalSettings.SysLabels("SysLabel19")), oSortableColumn.ColumnPrefix + oSortableColumn.ColumnHeader) + "</a>")
                End Select
            End If
        Next

        ' Hides the trailing dead-button column when the dead status is disabled or the list is
        ' already filtered to status 6. For example, five XML columns put intColumnID at 11 and
        ' the trailing column at 12.
        If blnEnableDead = False Or intCallStatusID = 6 Then
            gvCalls.Columns(intColumnID + 1).Visible = False
        End If

        command.Dispose()
        command = Nothing
        objDataSet.Dispose()
        objDataSet = Nothing
        db = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Writes intStatus into the call's CallLocked column. Page_Load passes 0 to release a lock. It
    ''' always returns True.
    ''' </summary>
    Function Lock_Unlock_Call(ByVal intCallID As Integer, ByVal intStatus As Integer) As Boolean
        Dim db As New SqlDatabase(strConnect)

        strSQL = "UPDATE tbl_Calls SET CallLocked = " + intStatus.ToString + " WHERE CallID = " + intCallID.ToString

        db.ExecuteNonQuery(CommandType.Text, strSQL)

        Return True

    End Function

    ''' <summary>
    ''' Returns the call's CallLocked value, which Page_Load compares with the logged-in user's ID.
    ''' A missing row or a null value gives 0.
    ''' </summary>
    Function Lock_Lookup(ByVal intCallID As Integer) As Integer
        Dim intLocked As Integer = 0
        Dim db As New SqlDatabase(strConnect)
        Dim reader As SqlDataReader

        strSQL = "SELECT CallLocked FROM tbl_Calls WHERE CallID = " + intCallID.ToString
        reader = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
        If reader.Read Then
            If IsDBNull(reader("CallLocked")) = False Then
                intLocked = CInt(reader("CallLocked"))
            End If
        End If
        reader.Close()
        reader = Nothing

        Return intLocked

    End Function

    ''' <summary>
    ''' Clears the unread flag on every audit row belonging to the call.
    ''' </summary>
    Sub MarkEmailsAsRead(ByVal intCallID As Integer)

        strSQL = "UPDATE tbl_CallAudit SET IsUnread = 0 WHERE CallID = " + intCallID.ToString

        Dim db As New SqlDatabase(strConnect)
        db.ExecuteNonQuery(CommandType.Text, strSQL)

    End Sub

    ''' <summary>
    ''' Takes the seed call ID from hdnBulkDead and reads that call's status, subject, entry date
    ''' and requestor. If the seed has no parent, it sets status 6 on every other call in the user's
    ''' queues that shares the status and the entry day, contains the subject and matches the
    ''' requestor name and email. Calls that are children, or parents of children seen in the result
    ''' set, are listed as failures instead. hdnBulkDead ends up holding the HTML summary.
    ''' </summary>
    Sub MarkBulkDead()

        Dim intSysReplication As Object
        Dim intSiteID As Object
        Dim intCallID As Integer = CInt(hdnBulkDead.Value)
        Dim intParentCallID As Integer = 0
        Dim intCallStatusID As Integer = 0
        Dim strStatusTitle As String = String.Empty
        Dim strSubject As String = String.Empty
        Dim strDateEntered As String = String.Empty
        Dim strPRequestorName As String = String.Empty
        Dim strPRequestorEmail As String = String.Empty
        Dim db As SqlDatabase
        Dim reader As SqlDataReader
        Dim objActionDetails As ActionDetails

        If intCallID <> 0 Then

            ' Joins the status table so the seed's status title can appear in the log text and the
            ' summary. That title is reused for every matched row, which is valid because all
            ' matched rows share the same status ID.
            strSQL = "SELECT DISTINCT tbl_Calls.CallID, tbl_Calls.CallPID, tbl_Calls.CallStatusID, CallStatusTitle, tbl_Calls.Subject, DateEntered, CONVERT(nvarchar(MAX), FirstName + ' ' + LastName) As PRequestorName, Email As PRequestorEmail FROM tbl_Calls with (NOLOCK) INNER JOIN tbl_CallStatus ON tbl_CallStatus.CallStatusID = tbl_Calls.CallStatusID " _
            & " WHERE tbl_Calls.CallID = " + intCallID.ToString

            db = New SqlDatabase(strConnect)

            reader = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

            If reader.Read Then
                If IsDBNull(reader("CallPID")) = False Then
                    intParentCallID = CInt(reader("CallPID"))
                End If
                If IsDBNull(reader("CallStatusID")) = False Then
                    intCallStatusID = CInt(reader("CallStatusID"))
                End If
                If IsDBNull(reader("CallStatusTitle")) = False Then
                    strStatusTitle = CStr(reader("CallStatusTitle"))
                End If
                If IsDBNull(reader("Subject")) = False Then
                    strSubject = CStr(reader("Subject"))
                End If
                If IsDBNull(reader("DateEntered")) = False Then
                    ' The seed's date is shortened for display here and converted back by
                    ' CorrectFormat below, so it can be compared with the CONVERT style 111 text
                    ' of each call's entry date.
                    strDateEntered = oDateFormatTools.DisplayShortFormat(CDate(reader("DateEntered")), True)
                End If
                If IsDBNull(reader("PRequestorName")) = False Then
                    strPRequestorName = CStr(reader("PRequestorName"))
                End If
                If IsDBNull(reader("PRequestorEmail")) = False Then
                    strPRequestorEmail = CStr(reader("PRequestorEmail"))
                End If
            End If

            reader.Close()
            reader = Nothing

            ' A seed that has a parent is not processed at all; a single message is written
            ' instead.
            If intParentCallID = 0 Then

                objActionDetails = New ActionDetails
                objActionDetails.ConnectionString = strConnect

                Dim strQuery As String = String.Empty
                Dim failedCallIDs As String = String.Empty

                intSysReplication = CInt(2 ^ intSiteID)
                ' Cleared so the loop can append one HTML block per updated call. An empty result
                ' also stops the handler running again on the next postback.
                hdnBulkDead.Value = ""


                ' The subject matches by containment, because it is wrapped in %. The name and
                ' email are LIKE patterns without added wildcards. ORDER BY CallPID DESC brings
                ' children before parent-less rows, because SQL Server sorts NULLs lowest, so a
                ' parent's ID is already in failedCallIDs by the time the parent row is reached.
                strSQL = "SELECT tbl_Calls.QueueID, tbl_Calls.CallID, tbl_Calls.CallPID, tbl_Calls.Subject, tbl_Calls.DateEntered FROM tbl_Calls with (NOLOCK) " _
                    & " WHERE tbl_Calls.CallStatusID = " + intCallStatusID.ToString + " And CONVERT(nvarchar(10), tbl_Calls.DateEntered, 111) = @DateEntered " _
                    & " AND tbl_Calls.Subject LIKE '%' + @Subject + '%' AND CONVERT(nvarchar(MAX), FirstName + ' ' + LastName) LIKE @PRequestorName AND Email LIKE @PRequestorEmail ORDER BY CallPID DESC"

                Dim selectCommand As DbCommand = db.GetSqlStringCommand(strSQL)
                db.AddInParameter(selectCommand, "DateEntered", SqlDbType.NVarChar, oDateFormatTools.CorrectFormat(strDateEntered, True))
                db.AddInParameter(selectCommand, "Subject", SqlDbType.NVarChar, strSubject)
                db.AddInParameter(selectCommand, "PRequestorName", SqlDbType.NVarChar, strPRequestorName)
                db.AddInParameter(selectCommand, "PRequestorEmail", SqlDbType.NVarChar, strPRequestorEmail)

                reader = CType(db.ExecuteReader(selectCommand), SqlDataReader)

                While reader.Read

                    intCallID = CInt(reader("CallID"))
                    ' Rows in queues the user does not belong to are skipped silently and appear
                    ' in neither list.
                    If oSecurityCheck.IsQueueMember(CInt(reader("QueueID"))) = False Then Continue While

                    If IsDBNull(reader("CallPID")) = False Then
                        intParentCallID = CInt(reader("CallPID"))
                    Else
                        intParentCallID = 0
                    End If

                    ' Reassigning strSubject here does not change the query, whose parameters were
                    ' bound before execution. It only feeds this row's log entry and summary.
                    strSubject = CStr(reader("Subject"))
                    strDateEntered = oDateFormatTools.DisplayFormat(CDate(reader("DateEntered")), True)

                    ' A row is updated only if it has no parent and its ID was not already
                    ' recorded as a failure.
                    If intParentCallID = 0 And InStr(failedCallIDs, intCallID.ToString, CompareMethod.Text) = 0 Then

                        strQuery = "UPDATE tbl_Calls Set SysReplication = " + intSysReplication.ToString + ", CallStatusID = 6, PerformedOn = '" + Format(Now, "yyyy/MM/dd HH:mm:ss") + "' WHERE CallID = " + intCallID.ToString
                        db.ExecuteNonQuery(CommandType.Text, strQuery)

                        Dim strLogEntry As String
                        Dim intActionTypeID As Integer
                        ' The audit text reads from the seed's status title to the label of status
                        ' 6, and is logged as action type 17 by the current user.
                        strLogEntry = CStr(oGlobalSettings.SysLabels("SysLabel1")) + " Status changed from " + strStatusTitle + " to " + CStr(oGlobalSettings.SysCallStatus(6)) + " via Bulk " + CStr(oGlobalSettings.SysCallStatus(6)) + "."
                        intActionTypeID = 17

                        objActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intActionTypeID, oSecurityCheck.UserID, strLogEntry, "", "", "", "", strSubject, "", "", 0, 0, 1, 1, strGeoLocation)

                        ' Subjects are HTML-encoded here because the summary text is inserted as
                        ' markup.
                        hdnBulkDead.Value += CStr(oGlobalSettings.SysLabels("SysLabel2")) + ": " + intCallID.ToString + "<br />" _
                                + "Status: " + strStatusTitle + "<br />" _
                                + "Subject: " + HttpUtility.HtmlEncode(strSubject) + "<br />" _
                                + "Logged Date: " + strDateEntered + "<br /><br />"

                    Else

                        ' A child and its parent are both recorded, separated by ";", so the
                        ' parent row is refused when it comes up later in the ordered results.
                        If InStr(failedCallIDs, intCallID.ToString, CompareMethod.Text) = 0 And intCallID > 0 Then
                            failedCallIDs += intCallID.ToString + ";"
                        End If

                        If InStr(failedCallIDs, intParentCallID.ToString, CompareMethod.Text) = 0 And intParentCallID > 0 Then
                            failedCallIDs += intParentCallID.ToString + ";"
                        End If

                    End If

                End While
                reader.Close()
                reader = Nothing

                ' Prepends a header to the successes and appends the failures one per line, with
                ' each ";" turned into a <br />.
                If hdnBulkDead.Value <> "" Or failedCallIDs <> "" Then

                    hdnBulkDead.Value = "<b>The " + CStr(oGlobalSettings.SysLabels("SysLabel21")).ToLower + " below have successfully been updated as " + CStr(oGlobalSettings.SysCallStatus(6)) + "</b><br /><br />" + hdnBulkDead.Value

                    If failedCallIDs <> "" Then
                        hdnBulkDead.Value += "<br /><br />The " + CStr(oGlobalSettings.SysLabels("SysLabel2")).ToLower + " below cannot be updated, as they have dependency records. You must update them individually.<br />" _
                        + Replace(failedCallIDs, ";", "<br />", , , CompareMethod.Text) + "<br />"
                    End If

                End If

            Else
                hdnBulkDead.Value = CStr(oGlobalSettings.SysLabels("SysLabel2")) + " " + intCallID.ToString + " has dependency records. Can only be updated individually."
            End If

        End If

    End Sub

    ''' <summary>
    ''' Works like MarkBulkDead, but sets status 3, the Closed time and the resolving user. For each
    ''' closed call it loads the queue's close template through QueueDetails and renders the
    ''' template subject and body with MailUtil, and the audit log entry carries that subject and
    ''' description. The seed call ID comes from hdnBulkClose, which ends up holding the HTML
    ''' summary.
    ''' </summary>
    Sub MarkBulkClose()

        Dim intSysReplication As Object
        Dim intSiteID As Object
        Dim intCallID As Integer = CInt(hdnBulkClose.Value)
        Dim intParentCallID As Integer = 0
        Dim intCallStatusID As Integer = 0
        Dim strStatusTitle As String = String.Empty
        Dim strSubject As String = String.Empty
        Dim strDescription As String = String.Empty
        Dim strDateEntered As String = String.Empty
        Dim strPRequestorName As String = String.Empty
        Dim strPRequestorEmail As String = String.Empty
        Dim intQueueID As Integer = 0
        Dim intCallCloseTemplateID As Integer = 0
        Dim db As SqlDatabase
        Dim reader As SqlDataReader
        Dim objActionDetails As ActionDetails

        Dim objMailUtil As MailUtil
        Dim objCallUpdateTemplateDetails As CallUpdateTemplateDetails

        If intCallID <> 0 Then

            strSQL = "SELECT DISTINCT tbl_Calls.CallID, tbl_Calls.CallPID, tbl_Calls.CallStatusID, CallStatusTitle, tbl_Calls.Subject, DateEntered, CONVERT(nvarchar(MAX), FirstName + ' ' + LastName) As PRequestorName, Email As PRequestorEmail FROM tbl_Calls with (NOLOCK) INNER JOIN tbl_CallStatus ON tbl_CallStatus.CallStatusID = tbl_Calls.CallStatusID " _
            & " WHERE tbl_Calls.CallID = " + intCallID.ToString

            db = New SqlDatabase(strConnect)

            reader = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

            If reader.Read Then
                If IsDBNull(reader("CallPID")) = False Then
                    intParentCallID = CInt(reader("CallPID"))
                End If
                If IsDBNull(reader("CallStatusID")) = False Then
                    intCallStatusID = CInt(reader("CallStatusID"))
                End If
                If IsDBNull(reader("CallStatusTitle")) = False Then
                    strStatusTitle = CStr(reader("CallStatusTitle"))
                End If
                If IsDBNull(reader("Subject")) = False Then
                    strSubject = CStr(reader("Subject"))
                End If
                If IsDBNull(reader("DateEntered")) = False Then
                    strDateEntered = oDateFormatTools.DisplayShortFormat(CDate(reader("DateEntered")), True)
                End If
                If IsDBNull(reader("PRequestorName")) = False Then
                    strPRequestorName = CStr(reader("PRequestorName"))
                End If
                If IsDBNull(reader("PRequestorEmail")) = False Then
                    strPRequestorEmail = CStr(reader("PRequestorEmail"))
                End If
            End If

            reader.Close()
            reader = Nothing

            ' As in MarkBulkDead, a seed that has a parent only gets a message.
            If intParentCallID = 0 Then

                objActionDetails = New ActionDetails
                objActionDetails.ConnectionString = strConnect

                objMailUtil = New MailUtil
                objMailUtil.ConnectionString = strConnect

                Dim strQuery As String = String.Empty
                Dim failedCallIDs As String = String.Empty

                intSysReplication = CInt(2 ^ intSiteID)
                hdnBulkClose.Value = ""


                ' Uses the same matching rules and CallPID ordering as the bulk dead query, and
                ' also reads each call's description for the audit log.
                strSQL = "SELECT tbl_Calls.QueueID, tbl_Calls.CallID, tbl_Calls.CallPID, tbl_Calls.Subject, tbl_Calls.Description, tbl_Calls.DateEntered FROM tbl_Calls with (NOLOCK)  " _
                    & "WHERE tbl_Calls.CallStatusID = " + intCallStatusID.ToString + " And CONVERT(nvarchar(10), tbl_Calls.DateEntered, 111) = @DateEntered " _
                    & " AND tbl_Calls.Subject LIKE '%' + @Subject + '%' AND CONVERT(nvarchar(MAX), FirstName + ' ' + LastName) LIKE @PRequestorName AND Email LIKE @PRequestorEmail ORDER BY CallPID DESC"

                Dim selectCommand As DbCommand = db.GetSqlStringCommand(strSQL)
                db.AddInParameter(selectCommand, "DateEntered", SqlDbType.NVarChar, oDateFormatTools.CorrectFormat(strDateEntered, True))
                db.AddInParameter(selectCommand, "Subject", SqlDbType.NVarChar, strSubject)
                db.AddInParameter(selectCommand, "PRequestorName", SqlDbType.NVarChar, strPRequestorName)
                db.AddInParameter(selectCommand, "PRequestorEmail", SqlDbType.NVarChar, strPRequestorEmail)

                reader = CType(db.ExecuteReader(selectCommand), SqlDataReader)

                While reader.Read

                    ' The queue ID is kept per row because it selects the close template for that
                    ' call.
                    intQueueID = CInt(reader("QueueID"))
                    intCallID = CInt(reader("CallID"))
                    If oSecurityCheck.IsQueueMember(intQueueID) = False Then Continue While

                    If IsDBNull(reader("CallPID")) = False Then
                        intParentCallID = CInt(reader("CallPID"))
                    Else
                        intParentCallID = 0
                    End If

                    strSubject = CStr(reader("Subject"))
                    strDescription = CStr(reader("Description"))
                    strDateEntered = oDateFormatTools.DisplayFormat(CDate(reader("DateEntered")), True)

                    If intParentCallID = 0 And InStr(failedCallIDs, intCallID.ToString, CompareMethod.Text) = 0 Then

                        ' Closed and PerformedOn both take the current server time, and ResUserID
                        ' takes the current user.
                        strQuery = "UPDATE tbl_Calls Set SysReplication = " + intSysReplication.ToString + ", CallStatusID = 3, Closed = '" + Format(Now, "yyyy/MM/dd HH:mm:ss") + "', PerformedOn = '" + Format(Now, "yyyy/MM/dd HH:mm:ss") + "', ResUserID = " + CStr(oSecurityCheck.UserID) + "WHERE CallID = " + intCallID.ToString
                        db.ExecuteNonQuery(CommandType.Text, strQuery)

                        Dim objQueue As New AlreRen.belroLor.Library.QueueDetails
                        objQueue.ConnectionString = strConnect
                        objQueue.QueueID = intQueueID

                        ' intCallCloseTemplateID is not reset per row, so when this lookup fails
                        ' the template ID from an earlier row, or 0, is used.
                        If objQueue.GetQueueDetails() Then
                            intCallCloseTemplateID = objQueue.CallCloseTemplateID
                        End If
                        objQueue = Nothing

                        ' Loads this call's details into objMailUtil before the same object parses
                        ' the template text below.
                        objMailUtil.GetCallDetails(intCallID)

                        objCallUpdateTemplateDetails = New CallUpdateTemplateDetails
                        objCallUpdateTemplateDetails.ConnectionString = strConnect
                        objCallUpdateTemplateDetails.TemplateID = intCallCloseTemplateID

                        If objCallUpdateTemplateDetails.GetCallUpdateTemplateDetails Then
                            ' The subject is replaced only when the template subject is not empty
                            ' and not exactly "[IGNORE]". The body is replaced only when it is not
                            ' empty and does not contain "[IGNORE]" in any letter case. Otherwise
                            ' the call's own subject or description is kept.
                            If objCallUpdateTemplateDetails.Subject <> "[IGNORE]" And objCallUpdateTemplateDetails.Subject <> "" Then
                                strSubject = objMailUtil.ParseMailText(objCallUpdateTemplateDetails.Subject, intRegion, False)
                            End If
                            If InStr(objCallUpdateTemplateDetails.Body, "[IGNORE]", CompareMethod.Text) = 0 And objCallUpdateTemplateDetails.Body <> "" Then
                                strDescription = objMailUtil.ParseMailText(objCallUpdateTemplateDetails.Body, intRegion, True)
                            End If
                        End If
                        objCallUpdateTemplateDetails = Nothing

                        Dim strLogEntry As String
                        Dim intActionTypeID As Integer
                        strLogEntry = CStr(oGlobalSettings.SysLabels("SysLabel1")) + " Status changed from " + strStatusTitle + " to " + CStr(oGlobalSettings.SysCallStatus(3)) + " via Bulk " + CStr(oGlobalSettings.SysCallStatus(3)) + "."
                        intActionTypeID = 17

                        objActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intActionTypeID, oSecurityCheck.UserID, strLogEntry, "", "", "", "", strSubject, strDescription, "", 0, 0, 1, 1, strGeoLocation)

                        hdnBulkClose.Value += CStr(oGlobalSettings.SysLabels("SysLabel2")) + ": " + intCallID.ToString + "<br />" _
                                + "Status: " + strStatusTitle + "<br />" _
                                + "Subject: " + HttpUtility.HtmlEncode(strSubject) + "<br />" _
                                + "Logged Date: " + strDateEntered + "<br /><br />"

                    Else

                        If InStr(failedCallIDs, intCallID.ToString, CompareMethod.Text) = 0 And intCallID > 0 Then
                            failedCallIDs += intCallID.ToString + ";"
                        End If

                        If InStr(failedCallIDs, intParentCallID.ToString, CompareMethod.Text) = 0 And intParentCallID > 0 Then
                            failedCallIDs += intParentCallID.ToString + ";"
                        End If

                    End If

                End While
                reader.Close()
                reader = Nothing

                If hdnBulkClose.Value <> "" Or failedCallIDs <> "" Then

                    ' Wraps the label of status 3 in quotes in both the success header and the
                    ' failure note.
                    hdnBulkClose.Value = "<b>The " + CStr(oGlobalSettings.SysLabels("SysLabel21")).ToLower + " below have successfully been '" + CStr(oGlobalSettings.SysCallStatus(3)) + "'</b><br /><br />" + hdnBulkClose.Value

                    If failedCallIDs <> "" Then
                        hdnBulkClose.Value += "<br /><br />The " + CStr(oGlobalSettings.SysLabels("SysLabel2")).ToLower + " below cannot be '" + CStr(oGlobalSettings.SysCallStatus(3)) + "', as they have dependency records. You must '" + CStr(oGlobalSettings.SysCallStatus(3)) + "' them individually.<br />" _
                        + Replace(failedCallIDs, ";", "<br />", , , CompareMethod.Text) + "<br />"
                    End If

                End If

            Else
                hdnBulkClose.Value = CStr(oGlobalSettings.SysLabels("SysLabel2")) + " " + intCallID.ToString + " has dependency records. Can only be '" + CStr(oGlobalSettings.SysCallStatus(3)) + "' individually."
            End If

        End If

    End Sub

    ''' <summary>
    ''' Renders one data row. It attaches the click, double-click and context-menu scripts and sets
    ''' the lock, email, child, link, task and attachment icons. For each XML column with a known
    ''' SortID it adds a formatted label, then colours the row from the alert thresholds and adds
    ''' the dead button. Header and footer rows are ignored.
    ''' </summary>
    Sub CheckCall(ByVal objSender As Object, ByVal objArgs As System.Web.UI.WebControls.GridViewRowEventArgs)
        ' Declared outside the row test, so both keep Date.MinValue unless a SortID 4 or SortID 10
        ' column sets them. Without a due-date column, no alert colouring applies.
        Dim DueDate As System.DateTime
        Dim DateEntered As Date
        If objArgs.Row.RowType = DataControlRowType.DataRow Then

            Dim drv As System.Data.DataRowView = CType(objArgs.Row.DataItem, System.Data.DataRowView)
            Dim strDateFormat As String = String.Empty
            Dim strSubject As String = String.Empty
            Dim strStatus As String = String.Empty
            Dim strCallStatusTitle As String = String.Empty
            Dim intI As Integer = 0
            Dim intCallID As Integer = 0
            Dim intAlertID As Integer = 0
            Dim intQueueID As Integer = 0
            Dim intCallStatusID As Integer = 0
            Dim intActiveActions As Integer = 0
            Dim lblCol As Label
            Dim objImage As Image
            Dim objButton As Button

            Dim intChildCalls As Integer = 0
            Dim intLinkCalls As Integer = 0

            Dim blnChildCallsFound As Boolean = False
            Dim blnLinkCallsFound As Boolean = False

            ' Every row passes its CallID to the client-side handlers, and the context-menu
            ' handler returns false.
            objArgs.Row.Attributes("onclick") = "cmdRecordClick(this, '" & objArgs.Row.DataItem("CallID") & "');"
            objArgs.Row.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & objArgs.Row.DataItem("CallID") & "');"
            objArgs.Row.Attributes("oncontextmenu") = "goContext(this, '" & objArgs.Row.DataItem("CallID") & "'); return false;"

            strDateFormat = ""
            strSubject = String.Empty
            strStatus = String.Empty

            ' TICKET LOCKING IMAGES - START
            objImage = DirectCast(objArgs.Row.FindControl("imgLocked"), Image)
            ' The lock icon appears only for a non-zero CallLocked. Clicking it calls
            ' cmdUnlockCall, and its tooltip is the locker's first name followed by the last name,
            ' when present.
            If IsDBNull(drv.Item("CallLocked")) = False Then
                If CInt(drv.Item("CallLocked")) <> 0 Then
                    objImage.ImageUrl = "images/lock1.png"
                    objImage.Attributes.Add("onclick", "cmdUnlockCall('" & objArgs.Row.DataItem("CallID") & "');")
                    If IsDBNull(drv.Item("LOCKFN")) = False Then
                        objImage.AlternateText = CStr(drv.Item("LOCKFN"))
                        objImage.Attributes.Add("title", CStr(drv.Item("LOCKFN")))
                    End If
                    If IsDBNull(drv.Item("LOCKLN")) = False Then
                        objImage.AlternateText = objImage.AlternateText + " " + CStr(drv.Item("LOCKLN"))
                        objImage.Attributes.Add("title", objImage.AlternateText)
                    End If
                Else
                    objImage.Visible = False
                End If
            Else
                objImage.Visible = False
            End If
            ' TICKET LOCKING IMAGES - END

            ' EMAIL UPDATE IMAGES - START
            objImage = DirectCast(objArgs.Row.FindControl("imgEmailUpdate"), Image)
            ' Shows the email icon with the count in its text; a null or zero count hides it.
            If IsDBNull(drv.Item("NumEmails")) = False Then
                If CInt(drv.Item("NumEmails")) <> 0 Then
                    objImage.ImageUrl = "images/email1.png"
                    objImage.AlternateText = "Email Update (" + CStr(drv.Item("NumEmails")) + ")"
                    objImage.Attributes.Add("title", "Email Update (" + CStr(drv.Item("NumEmails")) + ")")
                Else
                    objImage.Visible = False
                End If
            Else
                objImage.Visible = False
            End If
            ' EMAIL UPDATE IMAGES - END

            ' CHILD CALL IMAGES - START
            objImage = DirectCast(objArgs.Row.FindControl("imgChildCalls"), Image)
            blnChildCallsFound = False
            intChildCalls = 0
            ' The child and link icons appear only for a positive count, and each tooltip includes
            ' its count.
            If IsDBNull(drv.Item("NumChildCalls")) = False Then
                If CInt(drv.Item("NumChildCalls")) > 0 Then
                    blnChildCallsFound = True
                    intChildCalls = CInt(drv.Item("NumChildCalls"))
                End If
            End If
            If blnChildCallsFound = True Then
                objImage.ImageUrl = "images/pchild.png"
                objImage.AlternateText = "Children (" + intChildCalls.ToString + ")"
                objImage.Attributes.Add("title", "Children (" + intChildCalls.ToString + ")")
            Else
                objImage.Visible = False
            End If
            ' CHILD CALL IMAGES - END

            ' LINK CALL IMAGES - START
            objImage = DirectCast(objArgs.Row.FindControl("imgLinkCalls"), Image)
            blnLinkCallsFound = False
            intLinkCalls = 0
            If IsDBNull(drv.Item("NumLinkCalls")) = False Then
                If CInt(drv.Item("NumLinkCalls")) > 0 Then
                    blnLinkCallsFound = True
                    intLinkCalls = CInt(drv.Item("NumLinkCalls"))
                End If
            End If
            If blnLinkCallsFound = True Then
                objImage.ImageUrl = "images/link.png"
                objImage.AlternateText = "Links (" + intLinkCalls.ToString + ")"
                objImage.Attributes.Add("title", "Links (" + intLinkCalls.ToString + ")")
            Else
                objImage.Visible = False
            End If
            ' LINK CALL IMAGES - END

            ' PARENT CALL IMAGES - START

            If IsDBNull(drv.Item("CallPID")) = False Then
                If CInt(drv.Item("CallPID")) <> 0 Then
                    blnLinkCallsFound = True
                End If
            End If
            ' PARENT CALL IMAGES - END

            ' SET QUEUE ID - START
            If IsDBNull(drv.Item("QueueID")) = False Then intQueueID = CInt(drv.Item("QueueID")) Else intQueueID = 0
            ' SET QUEUE ID - END

            ' SET CALL STATUS AND ID - START
            If IsDBNull(drv.Item("CallStatusID")) = False Then intCallStatusID = CInt(drv.Item("CallStatusID")) Else intCallStatusID = 0
            If IsDBNull(drv.Item("CallStatusTitle")) = False Then strCallStatusTitle = CStr(drv.Item("CallStatusTitle")) Else strCallStatusTitle = ""
            ' SET CALL STATUS AND ID - END

            ' SET CALL ID - START
            intCallID = 0
            If IsDBNull(drv.Item("CallID")) = False Then intCallID = CInt(drv.Item("CallID"))
            ' SET CALL ID - END

            ' SET ACTIVE ACTIONS - START
            intActiveActions = 0
            If IsDBNull(drv.Item("ActiveActions")) = False Then intActiveActions = CInt(drv.Item("ActiveActions"))
            ' SET ACTIVE ACTIONS - END

            ' TASK IMAGES - START
            objImage = DirectCast(objArgs.Row.FindControl("imgActions"), Image)
            ' With tasks present, task2.png is used when none are active and task1.png otherwise.
            ' A null or zero count hides the icon.
            If IsDBNull(drv.Item("NumActions")) = False Then
                If CInt(drv.Item("NumActions")) <> 0 Then
                    If intActiveActions = 0 Then
                        objImage.ImageUrl = "images/task2.png"
                    Else
                        objImage.ImageUrl = "images/task1.png"
                    End If
                    objImage.AlternateText = "Tasks (" + CStr(drv.Item("NumActions")) + ")"
                    objImage.Attributes.Add("title", "Tasks (" + CStr(drv.Item("NumActions")) + ")")
                Else
                    objImage.Visible = False
                End If
            Else
                objImage.Visible = False
            End If
            ' TASK IMAGES - END

            ' ATTACHMENT IMAGES - START
            objImage = DirectCast(objArgs.Row.FindControl("imgAttachment"), Image)
            If IsDBNull(drv.Item("NumAtt")) = False Then
                If CInt(drv.Item("NumAtt")) <> 0 Then
                    objImage.ImageUrl = "images/attachments.png"
                    objImage.AlternateText = "Attachments (" + CStr(drv.Item("NumAtt")) + ")"
                    objImage.Attributes.Add("title", "Attachments (" + CStr(drv.Item("NumAtt")) + ")")
                Else
                    objImage.Visible = False
                End If
            Else
                objImage.Visible = False
            End If
            ' ATTACHMENT IMAGES - END

            Dim oSortableColumn As CustomColumn
            Dim intColIndex As Integer = 0
            ' Walks every slot up to the end of the list; empty slots are skipped. The slot index
            ' is also the grid cell index, because Show_Calls_By_Page stored each column at its
            ' grid position.
            For intColIndex = 7 To UBound(oSortableColumnList)
                oSortableColumn = oSortableColumnList(intColIndex)
                If IsNothing(oSortableColumn) = False Then
                    Select Case oSortableColumn.SortID
                        ' The status title is bold only for status 1.
                        Case 2
                            lblCol = New Label

                            lblCol.ID = "status"
                            If intCallStatusID = 1 Then
                                lblCol.Text = "<b>" + strCallStatusTitle + "</b>"
                            Else
                                lblCol.Text = strCallStatusTitle
                            End If

                            objArgs.Row.Cells(intColIndex).Controls.Add(lblCol)

                        ' The first space in the formatted due date becomes a line break,
                        ' splitting the date part from the time part. A past due date is marked
                        ' Overdue in red unless the status is 3, 5 or 6. Status 5 strikes the date
                        ' through and shows the status title in blue instead.
                        Case 4
                            If IsDBNull(drv.Item("DueDate")) = False Then
                                lblCol = New Label

                                lblCol.ID = "alert"

                                DueDate = CDate(drv.Item("DueDate"))
                                strDateFormat = oDateFormatTools.DisplayFormat(DueDate, True)
                                strDateFormat = Replace(strDateFormat, " ", "<br />", 1, 1, CompareMethod.Text)

                                If DateDiff(DateInterval.Minute, Date.Now, DueDate) < 0 And intCallStatusID <> 3 And intCallStatusID <> 5 And intCallStatusID <> 6 Then
                                    lblCol.Text = strDateFormat + "<br /><b><font color=""#FF0000"">Overdue</font></b>"
                                Else
                                    If intCallStatusID = 5 Then
                                        lblCol.Text = "<s>" + strDateFormat + "</s><br /><b><font color=""#0000FF"">" + strCallStatusTitle + "</font></b>"
                                    Else
                                        lblCol.Text = strDateFormat
                                    End If
                                End If

                                objArgs.Row.Cells(intColIndex).Controls.Add(lblCol)

                            End If

                        ' The entry date is split over two lines the same way, and also feeds the
                        ' percentage-based alerts below.
                        Case 10

                            If IsDBNull(drv.Item("DateEntered")) = False Then
                                lblCol = New Label

                                lblCol.ID = "dateentered"
                                DateEntered = CDate(drv.Item("DateEntered"))
                                strDateFormat = oDateFormatTools.DisplayFormat(DateEntered, True)
                                strDateFormat = Replace(strDateFormat, " ", "<br />", 1, 1, CompareMethod.Text)

                                lblCol.Text = strDateFormat

                                objArgs.Row.Cells(intColIndex).Controls.Add(lblCol)

                            End If

                        ' A label is used only when it is non-blank. It always becomes the
                        ' tooltip, but it appears after the ID only when blnShowPriorityLabel is
                        ' set. A null PriorityID leaves the cell empty.
                        Case 3
                            lblCol = New Label

                            lblCol.ID = "priority"

                            Dim strPriorityID As String = ""
                            Dim strPriorityLabel As String = ""

                            If IsDBNull(drv.Item("PriorityID")) = False Then
                                strPriorityID = CInt(drv.Item("PriorityID")).ToString
                                If IsDBNull(drv.Item("PriorityLabel")) = False Then
                                    If CStr(drv.Item("PriorityLabel")).Trim <> "" Then
                                        strPriorityLabel = CStr(drv.Item("PriorityLabel"))
                                    End If
                                End If
                            End If

                            If strPriorityLabel <> "" Then
                                If blnShowPriorityLabel Then
                                    lblCol.Text = strPriorityID + " " + strPriorityLabel
                                Else
                                    lblCol.Text = strPriorityID
                                End If
                                lblCol.ToolTip = strPriorityLabel
                            Else
                                lblCol.Text = strPriorityID
                            End If

                            objArgs.Row.Cells(intColIndex).Controls.Add(lblCol)

                        Case 6
                            lblCol = New Label
                            lblCol.ID = "subject"
                            If IsDBNull(drv.Item("Subject")) = False Then
                                strSubject = CStr(drv.Item("Subject"))
                            End If
                            lblCol.Text = HttpUtility.HtmlEncode(strSubject)
                            objArgs.Row.Cells(intColIndex).Controls.Add(lblCol)
                        ' The first line holds the C name fields and the second the R name fields,
                        ' each part HTML-encoded and joined with a non-breaking space. A line
                        ' turns bold and takes the VIP colour when its username contains the VIP
                        ' tag, compared without regard to case.
                        Case 5
                            lblCol = New Label
                            lblCol.ID = "requestors"

                            Dim strRequestor1 As String = ""
                            Dim strRequestor2 As String = ""

                            If IsDBNull(drv.Item("CFN")) = False Then
                                strRequestor1 += HttpUtility.HtmlEncode(CStr(drv.Item("CFN")))
                            End If

                            If IsDBNull(drv.Item("CLN")) = False Then
                                strRequestor1 += "&nbsp;" + HttpUtility.HtmlEncode(CStr(drv.Item("CLN")))
                            End If

                            If IsDBNull(drv.Item("RFN")) = False Then
                                strRequestor2 += HttpUtility.HtmlEncode(CStr(drv.Item("RFN")))
                            End If

                            If IsDBNull(drv.Item("RLN")) = False Then
                                strRequestor2 += "&nbsp;" + HttpUtility.HtmlEncode(CStr(drv.Item("RLN")))
                            End If

                            If IsDBNull(drv.Item("CUsername")) = False Then
                                If strVIPTag.Trim <> "" AndAlso InStr(CStr(drv.Item("CUsername")).Trim, strVIPTag.Trim, CompareMethod.Text) > 0 Then
                                    strRequestor1 = "<FONT COLOR=""" + strVIPColor + """><b>" + strRequestor1 + "</b></FONT>"
                                End If
                            End If

                            If IsDBNull(drv.Item("RUsername")) = False Then
                                If strVIPTag.Trim <> "" AndAlso InStr(CStr(drv.Item("RUsername")).Trim, strVIPTag.Trim, CompareMethod.Text) > 0 Then
                                    strRequestor2 = "<FONT COLOR=""" + strVIPColor + """><b>" + strRequestor2 + "</b></FONT>"
                                End If
                            End If

                            lblCol.Text = strRequestor1 + "<br />" + strRequestor2
                            objArgs.Row.Cells(intColIndex).Controls.Add(lblCol)
                    End Select

                    ' Builds composite fields. The literal part "' '" adds a space; every other
                    ' part is looked up as a row column, HTML-encoded and appended, and null parts
                    ' are skipped. For example, "FirstName+' '+LastName" gives the first value, a
                    ' space, then the last value.
                    If InStr(oSortableColumn.DataField, "+", CompareMethod.Text) > 0 Then
                        Dim strColumns() As String = Split(oSortableColumn.DataField, "+")
                        lblCol = New Label
                        For intI = 0 To UBound(strColumns)
                            If strColumns(intI) <> "' '" Then
                                If IsDBNull(drv.Item(strColumns(intI))) = False Then
                                    lblCol.Text += HttpUtility.HtmlEncode(CStr(drv.Item(strColumns(intI))))
                                End If
                            Else
                                lblCol.Text += " "
                            End If
                        Next
                        objArgs.Row.Cells(intColIndex).Controls.Add(lblCol)
                    End If
                End If
            Next

            ' Rows with status 3, 6 or 8 get no alert colouring.
            If intCallStatusID <> 3 And intCallStatusID <> 6 And intCallStatusID <> 8 Then
                Dim intTimeDue As Integer = 0
                ' In the per-row mode the alert table is loaded from this row's queue and emptied
                ' again after use, so a row whose queue has no alerts does not inherit the
                ' previous row's colours.
                If blnMyCasesView = True Then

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

                ' The loop runs from alert 10 down to 1, so the lowest-numbered alert that matches
                ' decides the colour. For example, with alert 1 at 60 and alert 2 at 30 minutes
                ' and a call due in 20 minutes, both match and alert 1 wins.
                For intI = 10 To 1 Step -1
                    If IsNumeric(strAlerts(intI, 1)) = True And strAlerts(intI, 2) <> "" And DueDate <> Date.MinValue Then
                        intAlertID = CInt(strAlerts(intI, 1))
                        Select Case intAlertUnits
                            Case 0
                                If DateDiff(DateInterval.Minute, Date.Now, DueDate) < intAlertID Then
                                    intTimeDue = intI
                                End If
                            ' The percentage of time elapsed between entry and due. For example,
                            ' 100 of 200 minutes gives 50, which exceeds any threshold below 50. A
                            ' zero span leaves 0.
                            Case 1
                                Dim intTotalMinutes As Integer = CInt(DateDiff(DateInterval.Minute, DateEntered, DueDate))
                                Dim intMinutesPassed As Integer = CInt(DateDiff(DateInterval.Minute, DateEntered, Date.Now))
                                Dim intTimeProgress As Integer = 0
                                If intTotalMinutes <> 0 Then
                                    intTimeProgress = CInt(Math.Abs((intMinutesPassed / intTotalMinutes) * 100))
                                End If
                                If intTimeProgress > intAlertID Then
                                    intTimeDue = intI
                                End If
                        End Select
                    End If
                Next intI

                ' Appends the background colour to any style already on the row.
                If intTimeDue <> 0 Then objArgs.Row.Attributes("style") += "background-color: " + strAlerts(intTimeDue, 2) + ";"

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

            ' Adds a button labelled with the name of status 6 to the last cell whenever the dead
            ' status is enabled and the call is not already in status 6. It calls cmdGotoCall with
            ' the call ID and '12'.
            If blnEnableDead = True And intCallStatusID <> 6 Then
                objButton = New Button
                objButton.ID = "btnDead"
                objButton.Text = CStr(oGlobalSettings.SysCallStatus(6))
                objButton.Attributes.Add("onclick", "cmdGotoCall('" & objArgs.Row.DataItem("CallID") & "', '12');")
                objArgs.Row.Cells(objArgs.Row.Cells.Count - 1).Controls.Add(objButton)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Fills the status drop-down with every status, ordered by title. It inserts "Current" (0) at
    ''' the top and, in mode 1000 only, "All" (-1) above that, then selects intListValue when it is
    ''' present. For example, mode 1000 with -1 selects index 0; an unknown value leaves the default
    ''' selection. It always returns True.
    ''' </summary>
    Function Set_Status(ByVal intListValue As Integer, ByVal intCustomMode As Integer) As Boolean
        Dim intIndex As Integer = 0
        Dim db As New SqlDatabase(strConnect)
        strSQL = "SELECT CallStatusID, CallStatusTitle FROM tbl_CallStatus ORDER BY CallStatusTitle"
        Dim objDataSet As New DataSet
        objDataSet = db.ExecuteDataSet(CommandType.Text, strSQL)

        lstStatus.DataSource = objDataSet.Tables(0).DefaultView
        lstStatus.DataValueField = "CallStatusID"
        lstStatus.DataTextField = "CallStatusTitle"
        lstStatus.DataBind()
        lstStatus.Items.Insert(0, New ListItem("Current", "0"))
        If intCustomMode = 1000 Then
            lstStatus.Items.Insert(0, New ListItem("All", "-1"))
        End If

        intIndex = lstStatus.Items.IndexOf(lstStatus.Items.FindByValue(intListValue.ToString))
        If intIndex <> -1 Then
            lstStatus.SelectedIndex = intIndex
        End If

        objDataSet.Dispose()
        objDataSet = Nothing

        Return True
    End Function

#Region "custom methods"

    ''' <summary>
    ''' Holds one XML Column's settings. SortID drives both the header link in Show_Calls_By_Page
    ''' and the cell rendering in CheckCall, and a DataField containing "+" marks a composite
    ''' template column.
    ''' </summary>
    Public Class CustomColumn

        Public SortID As Integer = 0
        Public ColumnHeader As String = String.Empty
        Public ColumnPrefix As String = String.Empty
        Public UseSystemLabel As Boolean = False
        Public DataField As String = String.Empty

    End Class

#End Region

End Class
