' Renders a paged, sortable grid of problems, either for one queue or for the signed-in user's own
' cases, and carries out the row and bulk actions posted back from that grid. Page_Load checks
' access and the licence. It reads the filters from the query string on a first request, or from
' hidden inputs on a postback, and applies any pending unlock, mark-as-read, bulk dead or bulk
' close action. It then calls Show_Problems_By_Page, which runs a stored procedure and binds
' dgProblems. CheckProblem decorates each bound row using the settings fields and the strAlerts
' thresholds that Page_Load fills. Filter, sort and paging state is written back into hidden
' inputs before rendering, so the client script and the next postback start from the same values,
' and Set_Status fills the status filter last.
Imports Microsoft.VisualBasic
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls

Imports AlreRen.belroLor.Library

Public Class Problems
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Scratch SQL text shared by Lock_Unlock_Problem, Lock_Lookup, MarkEmailsAsRead, both bulk
    ''' routines and Set_Status; each of them overwrites it before use, so it carries nothing from
    ''' one call to the next.
    ''' </summary>
    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Read once when the page object is built and used for every SqlDatabase this page creates,
    ''' while the helper objects are given oGlobalSettings.ConnectionString in Page_Load instead.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString

    ''' <summary>
    ''' Chooses the date layout in CheckProblem: -1 and 1 give month first, -2, 2 and any other
    ''' value give day first, and negative values use a 24-hour clock while the others use h:mm:ss
    ''' tt.
    ''' </summary>
    Dim intRegion As Integer = 0
    ''' <summary>
    ''' Alert threshold units for CheckProblem: 0 compares minutes left until the due date, 1
    ''' compares the percentage of the entered-to-due window already used, and any other value never
    ''' flags a row.
    ''' </summary>
    Dim intAlertUnits As Integer = 0

    'Dead Settings
    Dim blnEnableDead As Boolean = False

    ''' <summary>
    ''' Text searched for, case-insensitively, inside requestor and responder usernames; a blank tag
    ''' turns VIP highlighting off, and strVIPColor is written as-is into the font colour attribute.
    ''' </summary>
    Dim strVIPTag As String = String.Empty
    Dim strVIPColor As String = String.Empty

    'Paging Variables
    Dim intMaxPages As Integer = 0
    ''' <summary>
    ''' Rows per page, taken from settings and clamped to 1..200 in Page_Load, with 10 used when the
    ''' setting is not numeric or is below 1.
    ''' </summary>
    Dim intPageSize As Integer = 0
    ''' <summary>
    ''' One-based page to show; it becomes 0 only when the query returns no records, so that the
    ''' labels read page 0 of 0.
    ''' </summary>
    Dim intPageNum As Integer = 1

    ''' <summary>
    ''' Filled through the ByRef argument of Show_Problems_By_Page from the stored procedure's
    ''' TotalRecords output parameter, and used to derive intMaxPages.
    ''' </summary>
    Dim intTotalRecords As Integer = 0
    ''' <summary>
    ''' Page step posted in txtDir and added to the page selected in lstPageNum; Page_Load writes
    ''' "0" back to txtDir so that a later postback does not repeat the move.
    ''' </summary>
    Dim intDirection As Integer = 0

    Dim blnShowProblemTools As Boolean = False
    Dim blnShowPriorityLabel As Boolean = False

    ''' <summary>
    ''' Session value passed through to every audit log entry written by the bulk routines.
    ''' </summary>
    Dim strGeoLocation As String = String.Empty

    Public oUtils1 As New utils1
    Public oVisualAlerts As New VisualAlerts
    ''' <summary>
    ''' Alert table indexed 1..10 by alert level, with column 1 the threshold and column 2 the
    ''' colour; index 0 in both dimensions is never used. It is filled once per request for a queue
    ''' view, or per row in the My Cases view.
    ''' </summary>
    Dim strAlerts(10, 2) As String
    ''' <summary>
    ''' Set when no queue is requested (queue id 0), which makes CheckProblem load and clear the
    ''' alert table for each row's own queue.
    ''' </summary>
    Dim blnMyCasesView As Boolean = False

    Dim oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New GlobalSettings

    ''' <summary>
    ''' Phases run in a fixed order: access and licence checks, settings, filter state, pending
    ''' actions, state write-back, data query, paging and binding. The actions come before the query
    ''' so the grid already reflects an unlock, a read mark or a bulk update made in the same
    ''' postback.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim intUserID, intUnlockProblemID, intMarkAsRead, intQueueID, intGroupID, intReqUserID, intKey1ID, intKey2ID, intKey3ID, intProblemStatusID, intOrderByID, intCustomMode As Integer
        Dim strReqContactEmail As String = String.Empty

        'Perform Security Checks
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString
        oVisualAlerts.ConnectionString = oGlobalSettings.ConnectionString

        ' Response.Redirect(url) ends the response, so a user who fails the check never reaches
        ' the code below; the -1 is only a placeholder value.
        If oSecurityCheck.RunCheck = True Then
            intUserID = oSecurityCheck.UserID
        Else
            intUserID = -1
            Response.Redirect("denied.aspx")
        End If

        'Check to make sure the user is allowed to access this page
        Dim blnLicensed As Boolean = False
        Dim oApplicationLicense As New ApplicationLicense
        oApplicationLicense.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        ' The page needs module 12 to be licensed, and CheckModule is only consulted after the key
        ' itself validates; otherwise blnLicensed stays False and the user is redirected with
        ' moduleid=12.
        If oApplicationLicense.CheckLicenseKey("") = True Then
            blnLicensed = oApplicationLicense.CheckModule(12)
        End If
        oApplicationLicense = Nothing

        If blnLicensed = False Then
            Response.Redirect("LicenseRestriction.aspx?moduleid=12")
        End If

        'Get System Settings
        intRegion = oGlobalSettings.Region
        intAlertUnits = oGlobalSettings.AlertUnits
        blnEnableDead = oGlobalSettings.EnableDead

        strVIPTag = oGlobalSettings.VIPTag
        strVIPColor = oGlobalSettings.VIPColor

        'Set Defaults
        intPageSize = 10

        ' Example: a configured size of 0 becomes 10, 500 becomes 200 and 25 stays 25; a
        ' non-numeric setting leaves the default of 10.
        If IsNumeric(oGlobalSettings.PageSize) Then
            intPageSize = oGlobalSettings.PageSize
            If intPageSize < 1 Then intPageSize = 10
            If intPageSize > 200 Then intPageSize = 200
        End If

        blnShowProblemTools = True
        ' The tools column stays visible unless the setting is numeric and converts to False, such
        ' as "0"; a missing or non-numeric setting leaves it shown.
        If IsNumeric(oGlobalSettings.ShowProblemTools) Then
            If oGlobalSettings.ShowProblemTools = False Then
                blnShowProblemTools = False
            End If
        End If

        blnShowPriorityLabel = False
        ' The label is shown only when the setting is numeric and equals 1; any other value keeps
        ' just the priority number in the grid.
        If IsNumeric(oGlobalSettings.ShowPriorityLabel) Then
            If oGlobalSettings.ShowPriorityLabel = 1 Then
                blnShowPriorityLabel = True
            End If
        End If

        'Set Default Variables
        intCustomMode = 0
        intQueueID = 0
        intGroupID = 0
        intReqUserID = 0
        intKey1ID = 0
        intKey2ID = 0
        intKey3ID = 0
        intProblemStatusID = 0
        ' Sort key 1 by default; a positive key sorts ascending (SortOrder 0) and a negative one
        ' descending, as Show_Problems_By_Page works out.
        intOrderByID = 1
        intDirection = 0
        intUnlockProblemID = 0
        intMarkAsRead = 0

        ' Captured once per request and used only when the bulk routines write audit entries.
        If Not IsNothing(Session("HD_GEOLOCATION")) Then strGeoLocation = Session("HD_GEOLOCATION")

        ' On a first request the filters come from the query string; a missing or non-numeric
        ' value leaves the default set above, so, for example, queueid=abc behaves like queue 0
        ' (My Cases).
        If Not Page.IsPostBack Then

            'Only get url querystring values for fresh requests
            'Get Request Variables
            If IsNumeric(Request.QueryString("queueid")) = True Then intQueueID = CType(Request.QueryString("queueid"), Integer)
            If IsNumeric(Request.QueryString("groupid")) = True Then intGroupID = CType(Request.QueryString("groupid"), Integer)
            If IsNumeric(Request.QueryString("userid")) = True Then intReqUserID = CType(Request.QueryString("userid"), Integer)
            If IsNumeric(Request.QueryString("key1")) = True Then intKey1ID = CType(Request.QueryString("key1"), Integer)
            If IsNumeric(Request.QueryString("key2")) = True Then intKey2ID = CType(Request.QueryString("key2"), Integer)
            If IsNumeric(Request.QueryString("key3")) = True Then intKey3ID = CType(Request.QueryString("key3"), Integer)
            If IsNumeric(Request.QueryString("problemstatusid")) = True Then intProblemStatusID = CType(Request.QueryString("problemstatusid"), Integer)
            If IsNumeric(Request.QueryString("orderbyid")) = True Then intOrderByID = CType(Request.QueryString("orderbyid"), Integer)
            If IsNumeric(Request.QueryString("custommode")) = True Then intCustomMode = CType(Request.QueryString("custommode"), Integer)
            ' Taken without checks; when the key is absent the value is Nothing, which VB's =
            ' treats as equal to "", so Show_Problems_By_Page then sends DBNull for it.
            strReqContactEmail = Request.QueryString("reqcontactemail")

            ' Exposes the dead setting to the page as "1" or "0" in a hidden input; it is set only
            ' on the first request and carried by view state after that.
            If blnEnableDead = True Then
                hdnEnableDead.Value = "1"
            Else
                hdnEnableDead.Value = "0"
            End If
        Else
            'Retrieve stored variables for a postback
            intCustomMode = CType(hdnCustomMode.Value, Integer)
            strReqContactEmail = hdnReqContactEmail.Value
            intQueueID = CType(txtQueueID.Value, Integer)
            intGroupID = CType(txtGroupID.Value, Integer)
            intReqUserID = CType(txtUserID.Value, Integer)
            intKey1ID = CType(txtKey1ID.Value, Integer)
            intKey2ID = CType(txtKey2ID.Value, Integer)
            intKey3ID = CType(txtKey3ID.Value, Integer)
            intProblemStatusID = CType(txtProblemStatusID.Value, Integer)
            intOrderByID = CType(txtOrderByID.Value, Integer)
            intMaxPages = CType(txtMaxPages.Value, Integer)

            ' Example: page 3 selected with txtDir = 1 gives page 4. With 5 pages and page 5
            ' selected, txtDir = 1 gives 6, which the clamp below pulls back to 5.
            If IsNumeric(lstPageNum.Value) = True Then
                intPageNum = CType(lstPageNum.Value, Integer)
            Else
                intPageNum = 1
            End If

            If IsNumeric(txtDir.Value) = True Then intDirection = CType(txtDir.Value, Integer)

            intPageNum = intPageNum + intDirection
            If intPageNum < 1 Then intPageNum = 1
            ' This runs after the lower clamp, so when the previous render had zero pages the
            ' result is 0, and the query below is then asked for page 0.
            If intPageNum > intMaxPages Then intPageNum = intMaxPages

            ' An unlock is honoured only when ProblemLocked for that problem equals the current
            ' user's ID, so a user can clear their own locks here but not someone else's.
            If IsNumeric(txtUnlockProblemID.Value) = True Then
                intUnlockProblemID = CType(txtUnlockProblemID.Value, Integer)
                If intUnlockProblemID <> 0 Then
                    If Lock_Lookup(intUnlockProblemID) = intUserID Then Lock_Unlock_Problem(intUnlockProblemID, 0)
                End If
                ' Reset so that the value written back to txtUnlockProblemID is 0 and the same
                ' unlock is not replayed on the next postback.
                intUnlockProblemID = 0
            End If
        End If

        'Check that user has permission to view queue (0 = My Cases)
        If intQueueID > 0 Then
            If oSecurityCheck.IsQueueMember(intQueueID) = False Then
                Response.Redirect("denied.aspx")
            End If
        End If

        'Mark As Read
        If IsNumeric(txtMarkAsRead.Value) = True Then
            intMarkAsRead = CType(txtMarkAsRead.Value, Integer)
            If intMarkAsRead <> 0 AndAlso oSecurityCheck.CheckProblem(intMarkAsRead, intUserID) <> 0 Then MarkEmailsAsRead(intMarkAsRead)
        End If

        ' Mark Bulk Dead
        If IsNumeric(hdnBulkDead.Value) = True Then
            MarkBulkDead()
        End If

        ' Mark Bulk Close
        If IsNumeric(hdnBulkClose.Value) = True Then
            MarkBulkClose()
        End If

        ' The filter state is written back before the My Cases override below changes
        ' intReqUserID, so txtUserID keeps the user id that was requested, not the forced one.
        hdnCustomMode.Value = intCustomMode.ToString
        hdnReqContactEmail.Value = strReqContactEmail
        txtQueueID.Value = intQueueID.ToString
        txtGroupID.Value = intGroupID.ToString
        txtUserID.Value = intReqUserID.ToString
        txtKey1ID.Value = intKey1ID.ToString
        txtKey2ID.Value = intKey2ID.ToString
        txtKey3ID.Value = intKey3ID.ToString
        txtProblemStatusID.Value = intProblemStatusID.ToString
        txtOrderByID.Value = intOrderByID.ToString
        txtUnlockProblemID.Value = intUnlockProblemID.ToString

        'Get Visual Alerts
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

        ' Custom modes 0 and 1000 keep the status filter panel; every other mode hides it.
        Select Case intCustomMode
            Case 0
            Case 1000
            Case Else
                divStatus.Visible = False
        End Select

        'Filter My Cases
        If intCustomMode >= 50 Then
            intReqUserID = oSecurityCheck.UserDetails.UserID
        End If

        'Get problems list
        Show_Problems_By_Page(intCustomMode, strReqContactEmail, intQueueID, intGroupID, intReqUserID, intKey1ID, intKey2ID, intKey3ID, intProblemStatusID, intOrderByID, intPageNum, intPageSize, intTotalRecords)

        'Setup Paging Variables
        intMaxPages = Math.Ceiling(intTotalRecords / intPageSize)
        ' If the requested page is now past the end (for example because a bulk action shrank the
        ' list), the query runs again for the last page, unless there are no pages at all.
        If intPageNum > intMaxPages Then
            intPageNum = intMaxPages
            If intPageNum > 0 Then Show_Problems_By_Page(intCustomMode, strReqContactEmail, intQueueID, intGroupID, intReqUserID, intKey1ID, intKey2ID, intKey3ID, intProblemStatusID, intOrderByID, intPageNum, intPageSize, intTotalRecords)
        End If

        ' With no records the grid is hidden and a message is shown instead; the tools column is
        ' hidden only when there are rows to show.
        If intMaxPages = 0 Then
            intPageNum = 0
            ltSysMsg.Text = "<br />&nbsp;<b>No Records To Display</b>"
            dgProblems.Visible = False
        Else
            If blnShowProblemTools = False Then
                dgProblems.Columns(0).Visible = False
            End If
        End If

        ' Must run after intMaxPages and intPageNum are final, because it rebuilds the page list
        ' from them and selects the current page.
        SetPaging()

        lblPageNum.Text = intPageNum.ToString
        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString
        lstPageNum.Value = intPageNum.ToString
        ' The page count is stored so the next postback can clamp its page number before it
        ' queries again.
        txtMaxPages.Value = intMaxPages.ToString

        txtDir.Value = "0"

        txtMarkAsRead.Value = "0"

        ' Set_Status binds lstStatus after this page-wide DataBind. Running it earlier would let
        ' this call rebind the list from its data source, and a list control rebinding that way
        ' (without AppendDataBoundItems) drops the Current and All items inserted by hand.
        Page.DataBind()
        Set_Status(intProblemStatusID, intCustomMode)
    End Sub

    ''' <summary>
    ''' Rebuilds the page drop-down as 1..intMaxPages and selects intPageNum; with no pages it shows
    ''' a single "1" so the list is never empty.
    ''' </summary>
    Sub SetPaging()
        lstPageNum.Items.Clear()
        Dim pageNum As Integer = 1

        If intMaxPages > 0 Then
            For pageNum = 1 To intMaxPages
                lstPageNum.Items.Add(New ListItem(pageNum, pageNum))
                ' Items are added from page 1 onwards, so page n sits at index n - 1.
                If intPageNum = pageNum Then lstPageNum.Items(pageNum - 1).Selected = True
            Next
        Else
            lstPageNum.Items.Add(New ListItem("1", "1"))
        End If
    End Sub

    ''' <summary>
    ''' Runs the paging stored procedure with the filters, binds the result to dgProblems, returns
    ''' the total row count through intTotalRecords, and rebuilds the sortable header links so that
    ''' the active sort column reverses when clicked. It always returns True.
    ''' </summary>
    Function Show_Problems_By_Page(ByVal intCustomMode As Integer, ByVal strReqContactEmail As String, ByVal intQueueID As Integer, ByVal intGroupID As Integer, ByVal intUserID As Integer, ByVal intKey1ID As Integer, ByVal intKey2ID As Integer, ByVal intKey3ID As Integer, ByVal intProblemStatusID As Integer, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean
        Dim intHeaderArray(10) As Integer
        Dim intCount1 As Integer = 0, intHeader As Integer = 0

        Dim oDatabase As New SqlDatabase(strConnect)
        Dim dsProblems As New DataSet
        Dim oCommand As DbCommand = oDatabase.GetStoredProcCommand("sp_Get_Problems_By_Page")

        'Add Parameters
        If strReqContactEmail = "" Then
            oDatabase.AddInParameter(oCommand, "ReqContactEmail", SqlDbType.NVarChar, DBNull.Value)
        Else
            oDatabase.AddInParameter(oCommand, "ReqContactEmail", SqlDbType.NVarChar, Replace(strReqContactEmail, "'", "''"))
        End If

        oDatabase.AddInParameter(oCommand, "ReqQueueID", SqlDbType.Int, intQueueID)
        oDatabase.AddInParameter(oCommand, "ReqGroupID", SqlDbType.Int, intGroupID)
        oDatabase.AddInParameter(oCommand, "ReqUserID", SqlDbType.Int, intUserID)
        oDatabase.AddInParameter(oCommand, "ReqKey1ID", SqlDbType.Int, intKey1ID)
        oDatabase.AddInParameter(oCommand, "ReqKey2ID", SqlDbType.Int, intKey2ID)
        oDatabase.AddInParameter(oCommand, "ReqKey3ID", SqlDbType.Int, intKey3ID)

        ' The list's All entry (-1) is sent as "101" and its Current entry (0) as "100"; any other
        ' status id is sent as its own text. What these values select is up to the stored
        ' procedure.
        If intProblemStatusID = -1 Then
            oDatabase.AddInParameter(oCommand, "ReqStatusIDs", SqlDbType.VarChar, "101")
        ElseIf intProblemStatusID <> 0 Then
            oDatabase.AddInParameter(oCommand, "ReqStatusIDs", SqlDbType.VarChar, intProblemStatusID.ToString)
        Else
            oDatabase.AddInParameter(oCommand, "ReqStatusIDs", SqlDbType.VarChar, "100")
        End If

        oDatabase.AddInParameter(oCommand, "CustomMode", SqlDbType.Int, intCustomMode)
        ' The sign of the sort id carries the direction: 4 sends SortBy 4 with SortOrder 0, while
        ' -4 sends SortBy 4 with SortOrder 1.
        oDatabase.AddInParameter(oCommand, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))

        If intOrderByID > 0 Then
            oDatabase.AddInParameter(oCommand, "SortOrder", SqlDbType.Int, 0)
        Else
            oDatabase.AddInParameter(oCommand, "SortOrder", SqlDbType.Int, 1)
        End If

        oDatabase.AddInParameter(oCommand, "CurrentPage", SqlDbType.Int, intPageNum)
        oDatabase.AddInParameter(oCommand, "PageSize", SqlDbType.Int, intPageSize)

        ' Output parameter that the stored procedure fills with the total number of matching rows,
        ' read back after execution.
        oDatabase.AddOutParameter(oCommand, "TotalRecords", SqlDbType.Int, 4)

        dsProblems = oDatabase.ExecuteDataSet(oCommand)
        ' Read after ExecuteDataSet, once the procedure has finished and its output value is
        ' available.
        intTotalRecords = oDatabase.GetParameterValue(oCommand, "TotalRecords")

        dgProblems.DataSource = dsProblems.Tables(0).DefaultView
        dgProblems.DataBind()

        'Set Sort Direction
        For intCount1 = 1 To 10
            If intCount1 = Math.Abs(intOrderByID) Then
                intHeader = intOrderByID * -1
            Else
                intHeader = intCount1
            End If
            intHeaderArray(intCount1) = intHeader
        Next

        ' Grid columns 7 to 16 map in order to sort keys 1 to 10, and clicking a header calls the
        ' client cmdSort with the value held in intHeaderArray. Some titles are fixed text, while
        ' others come from the SysLabels settings.
        dgProblems.Columns(7).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intHeaderArray(1).ToString + ");' title='Click to sort'>" + CStr(oGlobalSettings.SysLabels("SysLabel34")) + "</a>")
        dgProblems.Columns(8).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intHeaderArray(2).ToString + ");' title='Click to sort'>Status</a>")
        dgProblems.Columns(9).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intHeaderArray(3).ToString + ");' title='Click to sort'>" + CStr(oGlobalSettings.SysLabels("SysLabel11")) + "</a>")
        dgProblems.Columns(10).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intHeaderArray(4).ToString + ");' title='Click to sort'>Due Date</a>")
        dgProblems.Columns(11).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intHeaderArray(5).ToString + ");' title='Click to sort'>Requestor(s)</a>")
        dgProblems.Columns(12).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intHeaderArray(6).ToString + ");' title='Click to sort'>" + CStr(oGlobalSettings.SysLabels("SysLabel33")) + "</a>")
        dgProblems.Columns(13).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intHeaderArray(7).ToString + ");' title='Click to sort'>" + CStr(oGlobalSettings.SysLabels("SysLabel20")) + "</a>")
        dgProblems.Columns(14).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intHeaderArray(8).ToString + ");' title='Click to sort'>" + CStr(oGlobalSettings.SysLabels("SysLabel9")) + "</a>")
        dgProblems.Columns(15).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intHeaderArray(9).ToString + ");' title='Click to sort'>Logged By</a>")
        dgProblems.Columns(16).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intHeaderArray(10).ToString + ");' title='Click to sort'>Logged</a>")

        ' Column 17 holds the dead button; it is hidden when the dead feature is off, or when the
        ' list is already filtered to status 6.
        If blnEnableDead = False Or intProblemStatusID = 6 Then
            dgProblems.Columns(17).Visible = False
        End If

        oCommand.Dispose()
        oCommand = Nothing

        dsProblems.Dispose()
        dsProblems = Nothing

        oDatabase = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Writes intStatus into ProblemLocked for one problem; Page_Load passes 0 to clear a lock. It
    ''' always returns True.
    ''' </summary>
    Function Lock_Unlock_Problem(ByVal intProblemID As Integer, ByVal intStatus As Integer) As Boolean
        Dim oDatabase As New SqlDatabase(strConnect)
        strSQL = "UPDATE tbl_Problems SET ProblemLocked = " + intStatus.ToString + " WHERE ProblemID = " + intProblemID.ToString
        oDatabase.ExecuteNonQuery(CommandType.Text, strSQL)
        Return True
    End Function

    ''' <summary>
    ''' Returns the ProblemLocked value for a problem, which Page_Load compares with the current
    ''' user's ID; it returns 0 when the row is missing or the column is null.
    ''' </summary>
    Function Lock_Lookup(ByVal intProblemID As Integer) As Integer
        Dim oDatabase As New SqlDatabase(strConnect)
        Dim dr As SqlDataReader
        Dim intReturnValue As Integer = 0

        strSQL = "SELECT ProblemLocked FROM tbl_Problems WHERE ProblemID = " + intProblemID.ToString
        dr = oDatabase.ExecuteReader(CommandType.Text, strSQL)

        If dr.Read Then
            If Not IsDBNull(dr("ProblemLocked")) Then
                intReturnValue = dr("ProblemLocked")
            End If
        End If

        dr.Close()
        dr = Nothing

        Return intReturnValue
    End Function

    ''' <summary>
    ''' Clears the unread flag on every audit row of the problem, not only on email rows, because
    ''' the UPDATE filters on ProblemID alone.
    ''' </summary>
    Sub MarkEmailsAsRead(ByVal intProblemID As Integer)
        Dim oDatabase As New SqlDatabase(strConnect)

        strSQL = "UPDATE tbl_ProblemAudit SET IsUnread = 0 WHERE ProblemID = " + intProblemID.ToString
        oDatabase.ExecuteNonQuery(CommandType.Text, strSQL)
    End Sub

    ''' <summary>
    ''' Bulk dead action. It loads the problem whose ID is posted in hdnBulkDead, finds every
    ''' problem matching its status, entry date, subject, requestor name and email, and sets the
    ''' matches the user can access to status 6. It skips any problem that is a child or has
    ''' children, and leaves HTML describing the outcome in hdnBulkDead for the page to show.
    ''' </summary>
    Sub MarkBulkDead()
        Dim oDatabase As New SqlDatabase(strConnect)
        Dim dr As SqlDataReader
        Dim intProblemID As Integer = CInt(hdnBulkDead.Value)
        Dim intProblemPID As Integer = 0
        Dim intProblemStatusID As Integer = 0
        Dim strProblemStatusTitle As String = String.Empty
        Dim strSubject As String = String.Empty
        Dim strDateEntered As String = String.Empty
        Dim strPRequestorName As String = String.Empty
        Dim strPRequestorEmail As String = String.Empty

        Dim strPerformedOn As Object
        Dim intSysReplication As Object
        Dim intSiteID As Object

        If intProblemID <> 0 Then
            ' First reads the chosen problem to get the values that define which other problems
            ' count as the same batch.
            strSQL = "SELECT tbl_Problems.ProblemID, tbl_Problems.ProblemPID, tbl_Problems.ProblemStatusID, ProblemStatusTitle, tbl_Problems.Subject, DateEntered, CONVERT(nvarchar(MAX), FirstName + ' ' + LastName) As PRequestorName, Email As PRequestorEmail FROM tbl_Problems with (NOLOCK) INNER JOIN tbl_ProblemStatus ON tbl_ProblemStatus.ProblemStatusID = tbl_Problems.ProblemStatusID  WHERE tbl_Problems.ProblemID = " + intProblemID.ToString
            dr = oDatabase.ExecuteReader(CommandType.Text, strSQL)

            If dr.Read Then
                If Not IsDBNull(dr("ProblemPID")) Then intProblemPID = CInt(dr("ProblemPID"))
                If Not IsDBNull(dr("ProblemStatusID")) Then intProblemStatusID = CInt(dr("ProblemStatusID"))
                If Not IsDBNull(dr("ProblemStatusTitle")) Then strProblemStatusTitle = CStr(dr("ProblemStatusTitle"))
                If Not IsDBNull(dr("Subject")) Then strSubject = CStr(dr("Subject"))
                ' Formatted as yyyy/MM/dd so that it matches SQL Server's CONVERT style 111, which
                ' the search query below applies to each row's DateEntered.
                If Not IsDBNull(dr("DateEntered")) Then strDateEntered = Format(CDate(dr("DateEntered")), "yyyy/MM/dd")
                If Not IsDBNull(dr("PRequestorName")) Then strPRequestorName = CStr(dr("PRequestorName"))
                If Not IsDBNull(dr("PRequestorEmail")) Then strPRequestorEmail = CStr(dr("PRequestorEmail"))
            End If

            dr.Close()
            dr = Nothing

            'Only Close Parent Problems
            If intProblemPID = 0 Then
                Dim odtf As New DateFormatTools(strConnect)
                odtf.Region = oGlobalSettings.Region
                Dim oProblemActionDetails As New ProblemActionDetails
                oProblemActionDetails.ConnectionString = strConnect

                'Get Dead System Replication
                Dim strReplicateSQL As String = String.Empty
                Dim strLinkTable As String = String.Empty

                intSysReplication = CInt(2 ^ intSiteID)
                ' One timestamp is taken for the whole batch, so every row updated below gets the
                ' same PerformedOn value.
                strPerformedOn = Format(Now(), "yyyy/MM/dd HH:mm:ss")
                ' Cleared so that it gathers only the lines for updated problems, and so it is no
                ' longer numeric when the page posts back.
                hdnBulkDead.Value = ""

                ' Matches rows with the same status and entry date whose subject contains the
                ' chosen subject. Name and email use LIKE, so a % or _ in them acts as a wildcard.
                ' Sorting by ProblemPID descending puts rows that have a parent first, so their
                ' parent IDs are recorded in strLinkTable before the parents themselves are
                ' reached.
                strSQL = "SELECT tbl_Problems.QueueID, tbl_Problems.ProblemID, tbl_Problems.ProblemPID, tbl_Problems.Subject, tbl_Problems.DateEntered " & _
                    "FROM tbl_Problems with (NOLOCK)  WHERE tbl_Problems.ProblemStatusID = " + intProblemStatusID.ToString + " And CONVERT(nvarchar(10), tbl_Problems.DateEntered, 111) = @DateEntered  AND tbl_Problems.Subject LIKE '%' + @Subject + '%' AND CONVERT(nvarchar(MAX), FirstName + ' ' + LastName) LIKE @PRequestorName AND Email LIKE @PRequestorEmail ORDER BY ProblemPID DESC"

                Dim oSearchCommand As DbCommand = oDatabase.GetSqlStringCommand(strSQL)
                oDatabase.AddInParameter(oSearchCommand, "DateEntered", SqlDbType.NVarChar, strDateEntered)
                oDatabase.AddInParameter(oSearchCommand, "Subject", SqlDbType.NVarChar, strSubject)
                oDatabase.AddInParameter(oSearchCommand, "PRequestorName", SqlDbType.NVarChar, strPRequestorName)
                oDatabase.AddInParameter(oSearchCommand, "PRequestorEmail", SqlDbType.NVarChar, strPRequestorEmail)

                dr = oDatabase.ExecuteReader(oSearchCommand)

                ' intProblemID and strSubject are reused for each row in turn; strDateEntered
                ' switches here from the query format to the region display format.
                Do While dr.Read
                    intProblemID = CInt(dr("ProblemID"))
                    ' Rows in queues the user is not a member of are skipped silently, with no
                    ' update, audit entry or message.
                    If oSecurityCheck.IsQueueMember(CInt(dr("QueueID"))) = False Then Continue Do

                    If Not IsDBNull(dr("ProblemPID")) Then
                        intProblemPID = CInt(dr("ProblemPID"))
                    Else
                        intProblemPID = 0
                    End If
                    strSubject = CStr(dr("Subject"))
                    strDateEntered = odtf.DisplayFormat(CDate(dr("DateEntered")), True)

                    ' A row is updated only if it has no parent and is not already listed in
                    ' strLinkTable. Example: child 57 with parent 40 comes first and adds
                    ' "57;40;"; when parent 40 arrives, InStr finds ";40;" in ";57;40;", so 40 is
                    ' left alone.
                    If intProblemPID = 0 And InStr(";" + strLinkTable, ";" + intProblemID.ToString + ";", CompareMethod.Text) = 0 Then
                        strReplicateSQL = "UPDATE tbl_Problems Set SysReplication = " + intSysReplication.ToString + ", ProblemStatusID = 6, PerformedOn = '" & strPerformedOn & "' "

                        strReplicateSQL += "WHERE ProblemID = " + intProblemID.ToString
                        oDatabase.ExecuteNonQuery(CommandType.Text, strReplicateSQL)

                        ' Event type 130, with a text naming the old status title and the
                        ' configured name for status 6.
                        Dim strActivity As String = CStr(oGlobalSettings.SysLabels("SysLabel33")) + " Status changed from " + strProblemStatusTitle + " to " + CStr(oGlobalSettings.SysProblemStatus(6)) + " via bulk " + CStr(oGlobalSettings.SysProblemStatus(6)) + "."
                        Dim intEventType As Integer = 130

                        oProblemActionDetails.Update_AuditLog(intProblemID, 0, CInt(intSiteID), intEventType, oSecurityCheck.UserID, strActivity, "", "", "", "", strSubject, "", "", 0, 0, 1, 1, strGeoLocation)

                        ' The subject is HTML-encoded because the accumulated message is later
                        ' shown as markup.
                        hdnBulkDead.Value = hdnBulkDead.Value + CStr(oGlobalSettings.SysLabels("SysLabel34")) + ": " + intProblemID.ToString + "<br />Status: " + strProblemStatusTitle + "<br />Subject: " + Server.HtmlEncode(strSubject) + "<br />Logged Date: " + strDateEntered + "<br /><br />"
                    Else
                        ' Both the row's ID and its parent's ID are recorded, each only once and
                        ' only if greater than 0. The leading ";" added before the search lets the
                        ' first entry match as well.
                        If InStr(";" + strLinkTable, ";" + intProblemID.ToString + ";", CompareMethod.Text) = 0 And intProblemID > 0 Then strLinkTable = strLinkTable + intProblemID.ToString + ";"
                        If InStr(";" + strLinkTable, ";" + intProblemPID.ToString + ";", CompareMethod.Text) = 0 And intProblemPID > 0 Then strLinkTable = strLinkTable + intProblemPID.ToString + ";"
                    End If
                Loop

                dr.Close()
                dr = Nothing

                ' Puts a heading before the list of updated problems and appends the IDs that were
                ' held back, turning the ";" separators into line breaks, so "57;40;" shows as 57
                ' and 40 on separate lines.
                If hdnBulkDead.Value <> "" Or strLinkTable <> "" Then
                    hdnBulkDead.Value = "<b>The " + CStr(oGlobalSettings.SysLabels("SysLabel33")).ToLower + " below have successfully been updated as " + CStr(oGlobalSettings.SysCallStatus(6)) + "</b><br /><br />" + hdnBulkDead.Value
                    If strLinkTable <> "" Then
                        hdnBulkDead.Value = hdnBulkDead.Value + "<br /><br />" + "The " + CStr(oGlobalSettings.SysLabels("SysLabel34")).ToLower + " below cannot be updated, as they have dependency records. You must update them individually.<br />" + Replace(strLinkTable, ";", "<br />", 1, -1, CompareMethod.Text) + "<br />"
                    End If
                End If
            Else
                ' The chosen problem is itself a child, so nothing is updated and the page gets
                ' only this message.
                hdnBulkDead.Value = CStr(oGlobalSettings.SysLabels("SysLabel34")) + " " + intProblemID.ToString + " has dependency records. Can only be updated individually."
            End If
        End If
    End Sub

    ''' <summary>
    ''' Bulk close action, the same matching, queue filtering and parent/child rules as MarkBulkDead
    ''' but for status 3. For each problem updated it also records the closing user and close time,
    ''' looks up its queue's close template and, if set, uses the template's parsed subject in the
    ''' audit entry and the result message.
    ''' </summary>
    Sub MarkBulkClose()
        Dim oDatabase As New SqlDatabase(strConnect)
        Dim dr As SqlDataReader
        Dim intProblemID As Integer = CInt(hdnBulkClose.Value)
        Dim intProblemPID As Integer = 0
        Dim intProblemStatusID As Integer = 0
        Dim strProblemStatusTitle As String = String.Empty
        Dim strSubject As String = String.Empty
        Dim strDateEntered As String = String.Empty
        Dim strPRequestorName As String = String.Empty
        Dim strPRequestorEmail As String = String.Empty

        Dim intSysReplication As Object
        Dim intSiteID As Object

        Dim intCallTemplateID As Integer = 0
        Dim intQueueID As Integer = 0

        If intProblemID <> 0 Then
            strSQL = "SELECT tbl_Problems.ProblemID, tbl_Problems.ProblemPID, tbl_Problems.ProblemStatusID, ProblemStatusTitle, tbl_Problems.Subject, DateEntered, CONVERT(nvarchar(MAX), FirstName + ' ' + LastName) As PRequestorName, Email As PRequestorEmail FROM tbl_Problems with (NOLOCK) INNER JOIN tbl_ProblemStatus ON tbl_ProblemStatus.ProblemStatusID = tbl_Problems.ProblemStatusID  WHERE tbl_Problems.ProblemID = " + intProblemID.ToString
            dr = oDatabase.ExecuteReader(CommandType.Text, strSQL)

            If dr.Read Then
                If Not IsDBNull(dr("ProblemPID")) Then intProblemPID = CInt(dr("ProblemPID"))
                If Not IsDBNull(dr("ProblemStatusID")) Then intProblemStatusID = CInt(dr("ProblemStatusID"))
                If Not IsDBNull(dr("ProblemStatusTitle")) Then strProblemStatusTitle = CStr(dr("ProblemStatusTitle"))
                If Not IsDBNull(dr("Subject")) Then strSubject = CStr(dr("Subject"))
                If Not IsDBNull(dr("DateEntered")) Then strDateEntered = Format(CDate(dr("DateEntered")), "yyyy/MM/dd")
                If Not IsDBNull(dr("PRequestorName")) Then strPRequestorName = CStr(dr("PRequestorName"))
                If Not IsDBNull(dr("PRequestorEmail")) Then strPRequestorEmail = CStr(dr("PRequestorEmail"))
            End If

            dr.Close()
            dr = Nothing

            'Only Close Parent Problems
            If intProblemPID = 0 Then
                Dim odtf As New DateFormatTools(strConnect)
                odtf.Region = oGlobalSettings.Region
                Dim oProblemActionDetails As New ProblemActionDetails
                oProblemActionDetails.ConnectionString = strConnect
                Dim oMailUtil As New MailUtil
                oMailUtil.ConnectionString = strConnect

                'Get Closed System Replication
                Dim strReplicateSQL As String = String.Empty
                Dim strLinkTable As String = String.Empty

                intSysReplication = CInt(2 ^ intSiteID)
                ' Cleared for the same reasons as in MarkBulkDead: it gathers only lines for
                ' updated rows and stops being a numeric trigger.
                hdnBulkClose.Value = ""

                strSQL = "SELECT tbl_Problems.QueueID, tbl_Problems.ProblemID, tbl_Problems.ProblemPID, tbl_Problems.Subject, tbl_Problems.DateEntered " & _
                    "FROM tbl_Problems with (NOLOCK)  WHERE tbl_Problems.ProblemStatusID = " + intProblemStatusID.ToString + " And CONVERT(nvarchar(10), tbl_Problems.DateEntered, 111) = @DateEntered  AND tbl_Problems.Subject LIKE '%' + @Subject + '%' AND CONVERT(nvarchar(MAX), FirstName + ' ' + LastName) LIKE @PRequestorName AND Email LIKE @PRequestorEmail ORDER BY ProblemPID DESC"

                Dim oSearchCommand As DbCommand = oDatabase.GetSqlStringCommand(strSQL)
                oDatabase.AddInParameter(oSearchCommand, "DateEntered", SqlDbType.NVarChar, strDateEntered)
                oDatabase.AddInParameter(oSearchCommand, "Subject", SqlDbType.NVarChar, strSubject)
                oDatabase.AddInParameter(oSearchCommand, "PRequestorName", SqlDbType.NVarChar, strPRequestorName)
                oDatabase.AddInParameter(oSearchCommand, "PRequestorEmail", SqlDbType.NVarChar, strPRequestorEmail)

                dr = oDatabase.ExecuteReader(oSearchCommand)

                Do While dr.Read
                    ' The queue id is kept per row because it is needed both for the membership
                    ' check and for looking up that queue's close template.
                    intQueueID = CInt(dr("QueueID"))
                    intProblemID = CInt(dr("ProblemID"))
                    If oSecurityCheck.IsQueueMember(intQueueID) = False Then Continue Do

                    If Not IsDBNull(dr("ProblemPID")) Then
                        intProblemPID = CInt(dr("ProblemPID"))
                    Else
                        intProblemPID = 0
                    End If
                    strSubject = CStr(dr("Subject"))
                    strDateEntered = odtf.DisplayFormat(CDate(dr("DateEntered")), True)

                    If intProblemPID = 0 And InStr(";" + strLinkTable, ";" + intProblemID.ToString + ";", CompareMethod.Text) = 0 Then
                        ' Moves the row to status 3, stamps Closed and PerformedOn with the
                        ' current time and records the current user as ResUserID.
                        strReplicateSQL = "UPDATE tbl_Problems Set SysReplication = " + intSysReplication.ToString + ", ProblemStatusID = 3, Closed = '" + Format(Now(), "yyyy/MM/dd HH:mm:ss") + "', PerformedOn = '" + Format(Now(), "yyyy/MM/dd HH:mm:ss") + "', ResUserID = " + CStr(oSecurityCheck.UserID) + "WHERE ProblemID = " + intProblemID.ToString
                        oDatabase.ExecuteNonQuery(CommandType.Text, strReplicateSQL)

                        'Retrieve Close Template
                        Dim oQueueDetails As New QueueDetails
                        oQueueDetails.ConnectionString = strConnect
                        oQueueDetails.QueueID = intQueueID

                        If oQueueDetails.GetQueueDetails = True Then
                            intCallTemplateID = oQueueDetails.CallCloseTemplateID
                        End If

                        oQueueDetails = Nothing

                        'Parse Call Template Subject and Body
                        oMailUtil.GetProblemDetails(intProblemID)

                        Dim oCallUpdateTemplateDetails As New CallUpdateTemplateDetails
                        oCallUpdateTemplateDetails.ConnectionString = strConnect
                        oCallUpdateTemplateDetails.TemplateID = intCallTemplateID

                        If oCallUpdateTemplateDetails.GetCallUpdateTemplateDetails() = True Then
                            'Parse the Subject
                            If oCallUpdateTemplateDetails.Subject <> "[IGNORE]" And oCallUpdateTemplateDetails.Subject <> "" Then
                                strSubject = oMailUtil.ParseMailText(oCallUpdateTemplateDetails.Subject, intRegion, False)
                            End If

                            'Parse Body
                            If InStr(oCallUpdateTemplateDetails.Body, "[IGNORE]", CompareMethod.Text) = 0 And oCallUpdateTemplateDetails.Body <> "" Then
                                oMailUtil.ParseMailText(oCallUpdateTemplateDetails.Body, intRegion, True)
                            End If
                        End If

                        oCallUpdateTemplateDetails = Nothing

                        ' Same event type 130 as the dead action, with the configured name for
                        ' status 3.
                        Dim strActivity As String = CStr(oGlobalSettings.SysLabels("SysLabel33")) + " Status changed from " + strProblemStatusTitle + " to " + CStr(oGlobalSettings.SysProblemStatus(3)) + " via Bulk " + CStr(oGlobalSettings.SysProblemStatus(3)) + "."
                        Dim intEventType As Integer = 130

                        oProblemActionDetails.Update_AuditLog(intProblemID, 0, CInt(intSiteID), intEventType, oSecurityCheck.UserID, strActivity, "", "", "", "", strSubject, "", "", 0, 0, 1, 1, strGeoLocation)

                        hdnBulkClose.Value = hdnBulkClose.Value + CStr(oGlobalSettings.SysLabels("SysLabel34")) + ": " + intProblemID.ToString + "<br />Status: " + strProblemStatusTitle + "<br />Subject: " + Server.HtmlEncode(strSubject) + "<br />Logged Date: " + strDateEntered + "<br /><br />"
                    Else
                        If InStr(";" + strLinkTable, ";" + intProblemID.ToString + ";", CompareMethod.Text) = 0 And intProblemID > 0 Then strLinkTable = strLinkTable + intProblemID.ToString + ";"
                        If InStr(";" + strLinkTable, ";" + intProblemPID.ToString + ";", CompareMethod.Text) = 0 And intProblemPID > 0 Then strLinkTable = strLinkTable + intProblemPID.ToString + ";"
                    End If
                Loop

                dr.Close()
                dr = Nothing

                If hdnBulkClose.Value <> "" Or strLinkTable <> "" Then
                    ' Same result layout as MarkBulkDead: a heading, the lines for updated
                    ' problems, then the held-back IDs one per line.
                    hdnBulkClose.Value = "<b>The " + CStr(oGlobalSettings.SysLabels("SysLabel33")).ToLower + " below have successfully been '" + CStr(oGlobalSettings.SysCallStatus(3)) + "'</b><br /><br />" + hdnBulkClose.Value
                    If strLinkTable <> "" Then
                        hdnBulkClose.Value = hdnBulkClose.Value + "<br /><br />" + "The " + CStr(oGlobalSettings.SysLabels("SysLabel34")).ToLower + " below cannot be '" + CStr(oGlobalSettings.SysProblemStatus(3)) + "', as they have dependency records. You must '" + CStr(oGlobalSettings.SysProblemStatus(3)) + "' them individually.<br />" + Replace(strLinkTable, ";", "<br />", 1, -1, CompareMethod.Text) + "<br />"
                    End If
                End If
            Else
                ' The chosen problem is a child, so nothing is closed and only this message is
                ' set.
                hdnBulkClose.Value = CStr(oGlobalSettings.SysLabels("SysLabel34")) + " " + intProblemID.ToString + " has dependency records. Can only be '" + CStr(oGlobalSettings.SysProblemStatus(3)) + "' individually."
            End If
        End If
    End Sub

    ''' <summary>
    ''' Row handler for dgProblems items. For each data row it wires the client click handlers,
    ''' shows or hides the status icons, formats priority, dates and names, and colours the row
    ''' using the alert table. Header, footer and other non-data items are left untouched.
    ''' </summary>
    Sub CheckProblem(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
        Dim drv As DataRowView
        Dim dtDueDate As Date = Nothing, strDueDate As String = String.Empty
        Dim dtDateEntered As Date = Nothing, strDateEntered As String = String.Empty
        Dim strSubject As String = String.Empty
        Dim strSubjectVisible As String = String.Empty
        Dim strProblemStatusTitle As String = String.Empty
        Dim intAlertCounter As Integer = 0
        Dim intQueueID As Integer = 0
        Dim intProblemStatusID As Integer = 0
        Dim intAlertFlag As Integer = 0
        Dim intAlertValue As Integer = 0
        Dim strRequestors As String = String.Empty
        Dim strResponders As String = String.Empty
        Dim intActiveActions As Integer = 0

        Dim lblRow As Label
        Dim imgIcon As Image

        Dim blnIsChild As Boolean = False
        Dim intNumChildren As Integer = 0

        Dim blnIsLinked As Boolean = False
        Dim intNumLinks As Integer = 0

        ' Only Item and AlternatingItem rows carry a DataRowView; the header and footer have no
        ' data item.
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            drv = CType(objArgs.Item.DataItem, DataRowView)

            ' Click, double-click and context menu all pass the row's ProblemID to the client
            ' script; the context handler returns false so the browser's own menu does not open.
            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & objArgs.Item.DataItem("ProblemID") & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & objArgs.Item.DataItem("ProblemID") & "');"
            objArgs.Item.Attributes("oncontextmenu") = "goContext(this, '" & objArgs.Item.DataItem("ProblemID") & "'); return false;"

            strSubject = ""

            strSubjectVisible = ""

            imgIcon = CType(objArgs.Item.FindControl("imgLocked"), Image)
            ' The lock icon appears only for a non-null, non-zero ProblemLocked; clicking it calls
            ' cmdUnlockProblem, which feeds the unlock path in Page_Load.
            If Not IsDBNull(drv("ProblemLocked")) Then
                If CType(drv("ProblemLocked"), Integer) <> 0 Then
                    imgIcon.ImageUrl = "images/lock1.png"
                    imgIcon.Attributes.Add("onclick", "cmdUnlockProblem('" & objArgs.Item.DataItem("ProblemID") & "');")
                    If Not IsDBNull(drv("LOCKFN")) Then
                        imgIcon.AlternateText = CType(drv("LOCKFN"), String)
                        imgIcon.Attributes.Add("title", CType(drv("LOCKFN"), String))
                    End If
                    If Not IsDBNull(drv("LOCKLN")) Then
                        ' The tooltip is first name plus last name; if only the last name is
                        ' present the text starts with a space.
                        imgIcon.AlternateText = imgIcon.AlternateText + " " + CType(drv("LOCKLN"), String)
                        imgIcon.Attributes.Add("title", imgIcon.AlternateText)
                    End If
                Else
                    imgIcon.Visible = False
                End If
            Else
                imgIcon.Visible = False
            End If

            imgIcon = CType(objArgs.Item.FindControl("imgEmailUpdate"), Image)
            ' Each count icon below follows one rule: a null or zero count hides the image, and
            ' otherwise the count is shown in its tooltip, for example "Email Update (3)".
            If Not IsDBNull(drv("NumEmails")) Then
                If CType(drv("NumEmails"), Integer) <> 0 Then
                    imgIcon.ImageUrl = "images/email1.png"
                    imgIcon.AlternateText = "Email Update (" + CType(drv("NumEmails"), String) + ")"
                    imgIcon.Attributes.Add("title", imgIcon.AlternateText)
                Else
                    imgIcon.Visible = False
                End If
            Else
                imgIcon.Visible = False
            End If

            imgIcon = CType(objArgs.Item.FindControl("imgChildProblems"), Image)
            blnIsChild = False
            intNumChildren = 0

            ' Despite its name, blnIsChild is set when the row has child problems
            ' (NumChildProblems above 0).
            If Not IsDBNull(drv("NumChildProblems")) Then
                If CInt(drv("NumChildProblems")) > 0 Then
                    blnIsChild = True
                    intNumChildren = CInt(drv("NumChildProblems"))
                End If
            End If

            If blnIsChild = True Then
                imgIcon.ImageUrl = "images/pchild.png"
                imgIcon.AlternateText = "Children (" + intNumChildren.ToString + ")"
                imgIcon.Attributes.Add("title", imgIcon.AlternateText)
            Else
                imgIcon.Visible = False
            End If

            imgIcon = CType(objArgs.Item.FindControl("imgLinkProblems"), Image)
            blnIsLinked = False
            intNumLinks = 0

            If Not IsDBNull(drv("NumLinkProblems")) Then
                If CType(drv("NumLinkProblems"), Integer) > 0 Then
                    blnIsLinked = True
                    intNumLinks = CType(drv("NumLinkProblems"), Integer)
                End If
            End If

            If blnIsLinked = True Then
                imgIcon.ImageUrl = "images/link.png"
                imgIcon.AlternateText = "Links (" + intNumLinks.ToString + ")"
                imgIcon.Attributes.Add("title", imgIcon.AlternateText)
            Else
                imgIcon.Visible = False
            End If

            ' Nulls fall back to 0 or an empty string, so a row without a status behaves as one
            ' with no special status in the checks below.
            If Not IsDBNull(drv("QueueID")) Then
                intQueueID = CInt(drv("QueueID"))
            Else
                intQueueID = 0
            End If

            If Not IsDBNull(drv("ProblemStatusID")) Then
                intProblemStatusID = CInt(drv("ProblemStatusID"))
            Else
                intProblemStatusID = 0
            End If

            If Not IsDBNull(drv("ProblemStatusTitle")) Then
                strProblemStatusTitle = CStr(drv("ProblemStatusTitle"))
            Else
                strProblemStatusTitle = ""
            End If

            intActiveActions = 0
            If Not IsDBNull(drv("ActiveActions")) Then
                intActiveActions = CInt(drv("ActiveActions"))
            End If

            imgIcon = CType(objArgs.Item.FindControl("imgActions"), Image)
            ' The task icon is task2 when none of the row's tasks are active and task1 when at
            ' least one is, and it is hidden when there are no tasks.
            If Not IsDBNull(drv("NumActions")) Then
                If CType(drv("NumActions"), Integer) <> 0 Then
                    If intActiveActions = 0 Then
                        imgIcon.ImageUrl = "images/task2.png"
                    Else
                        imgIcon.ImageUrl = "images/task1.png"
                    End If
                    imgIcon.AlternateText = "Tasks (" + CType(drv("NumActions"), String) + ")"
                    imgIcon.Attributes.Add("title", "Tasks (" + CType(drv("NumActions"), String) + ")")
                Else
                    imgIcon.Visible = False
                End If
            Else
                imgIcon.Visible = False
            End If

            imgIcon = CType(objArgs.Item.FindControl("imgAttachment"), Image)
            If Not IsDBNull(drv("NumAtt")) Then
                If CType(drv("NumAtt"), Integer) <> 0 Then
                    imgIcon.ImageUrl = "images/attachments.png"
                    imgIcon.AlternateText = "Attachments (" + CType(drv("NumAtt"), String) + ")"
                    imgIcon.Attributes.Add("title", "Attachments (" + CType(drv("NumAtt"), String) + ")")
                Else
                    imgIcon.Visible = False
                End If
            Else
                imgIcon.Visible = False
            End If

            ' Example: priority 2 labelled "High" shows "2 High" when labels are enabled and "2"
            ' otherwise, with "High" as the tooltip in both cases; a blank label shows just "2"
            ' with no tooltip.
            Dim strPriorityID As String = ""
            Dim strPriorityName As String = ""
            lblRow = CType(objArgs.Item.FindControl("priority"), Label)
            If Not IsDBNull(drv("PriorityID")) Then
                strPriorityID = CType(drv("PriorityID"), Integer).ToString
                If Not IsDBNull(drv("PriorityLabel")) Then
                    If CType(drv("PriorityLabel"), String).Trim <> "" Then strPriorityName = CType(drv("PriorityLabel"), String)
                End If
            End If
            If strPriorityName <> "" Then
                If blnShowPriorityLabel = True Then
                    lblRow.Text = strPriorityID + " " + strPriorityName
                Else
                    lblRow.Text = strPriorityID
                End If

                lblRow.ToolTip = strPriorityName
            Else
                lblRow.Text = strPriorityID
            End If

            lblRow = CType(objArgs.Item.FindControl("problemDesc"), Label)
            If Not IsDBNull(drv("Subject")) Then strSubject = CStr(drv("Subject"))
            Dim intNumMaxChars = 500

            If Len(strSubjectVisible) > intNumMaxChars Then
                Do While Not Len(strSubjectVisible) > intNumMaxChars
                    If Mid(strSubjectVisible, intNumMaxChars, 1) = " " Then
                        Exit Do
                    Else
                        intNumMaxChars = intNumMaxChars + 1
                    End If
                Loop
                strSubjectVisible = Mid(strSubjectVisible, 1, intNumMaxChars) + vbNewLine + vbNewLine + "more..."
            End If
            ' The full subject is HTML-encoded, so any markup in a subject is shown as text.
            lblRow.Text = Server.HtmlEncode(strSubject)

            lblRow = CType(objArgs.Item.FindControl("dateEntered"), Label)

            ' Example: 5 March 2024 at 14:07:09 shows as 03/05/2024 with 14:07:09 for region -1,
            ' and as 05/03/2024 with 2:07:09 PM for region 2; the two parts sit on separate lines.
            If Not IsDBNull(drv("DateEntered")) Then
                dtDateEntered = CType(drv("DateEntered"), Date)

                Select Case intRegion
                    Case -1
                        strDateEntered = Format(dtDateEntered, "MM/dd/yyyy") + "<br />" + Format(dtDateEntered, "HH:mm:ss")
                    Case -2
                        strDateEntered = Format(dtDateEntered, "dd/MM/yyyy") + "<br />" + Format(dtDateEntered, "HH:mm:ss")
                    Case 1
                        strDateEntered = Format(dtDateEntered, "MM/dd/yyyy") + "<br />" + Format(dtDateEntered, "h:mm:ss tt")
                    Case 2
                        strDateEntered = Format(dtDateEntered, "dd/MM/yyyy") + "<br />" + Format(dtDateEntered, "h:mm:ss tt")
                    Case Else
                        strDateEntered = Format(dtDateEntered, "dd/MM/yyyy") + "<br />" + Format(dtDateEntered, "h:mm:ss tt")
                End Select

                lblRow.Text = strDateEntered
            End If

            lblRow = CType(objArgs.Item.FindControl("alert"), Label)

            ' With no due date the alert cell stays empty and the row is never colour-flagged.
            If Not IsDBNull(drv("DueDate")) Then
                dtDueDate = CType(drv("DueDate"), Date)

                Select Case intRegion
                    Case -1
                        strDueDate = Format(dtDueDate, "MM/dd/yyyy") + "<br />" + Format(dtDueDate, "HH:mm:ss")
                    Case -2
                        strDueDate = Format(dtDueDate, "dd/MM/yyyy") + "<br />" + Format(dtDueDate, "HH:mm:ss")
                    Case 1
                        strDueDate = Format(dtDueDate, "MM/dd/yyyy") + "<br />" + Format(dtDueDate, "h:mm:ss tt")
                    Case 2
                        strDueDate = Format(dtDueDate, "dd/MM/yyyy") + "<br />" + Format(dtDueDate, "h:mm:ss tt")
                    Case Else
                        strDueDate = Format(dtDueDate, "dd/MM/yyyy") + "<br />" + Format(dtDueDate, "h:mm:ss tt")
                End Select

                'Check VRule
                intAlertFlag = 0
                ' Statuses 3, 6 and 8 are never colour-flagged.
                If intProblemStatusID <> 3 And intProblemStatusID <> 6 And intProblemStatusID <> 8 Then
                    'Check for "My Cases" First and get Alert Colours
                    If blnMyCasesView = True Then
                        oVisualAlerts.QueueID = intQueueID
                        If oVisualAlerts.GetVisualAlerts() Then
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

                    'Check for Highest Alert
                    intAlertCounter = 10
                    Do
                        ' A level counts only when its threshold is numeric and it has a colour;
                        ' unset levels are skipped.
                        If IsNumeric(strAlerts(intAlertCounter, 1)) And strAlerts(intAlertCounter, 2) <> "" Then
                            intAlertValue = CType(strAlerts(intAlertCounter, 1), Integer)

                            Select Case intAlertUnits
                                'Minutes
                                Case 0
                                    ' Minutes mode: flagged when fewer than the threshold minutes
                                    ' remain. Example: due in 30 minutes with a threshold of 60 is
                                    ' flagged, and an overdue row gives a negative difference, so
                                    ' any positive threshold flags it.
                                    If DateDiff(DateInterval.Minute, System.DateTime.Now, dtDueDate) < intAlertValue Then intAlertFlag = intAlertCounter
                                    'Percent
                                Case 1
                                    Dim intDueDateMinutes, intRemainingMinutes, intPercentRemaining As Integer

                                    'Calculate Due Date
                                    intDueDateMinutes = DateDiff(DateInterval.Minute, dtDateEntered, dtDueDate)
                                    intRemainingMinutes = DateDiff(DateInterval.Minute, dtDateEntered, System.DateTime.Now)
                                    intPercentRemaining = 0

                                    ' A zero-length window leaves the percentage at 0, so the
                                    ' division never runs on zero; Math.Abs keeps the value
                                    ' positive when the due date is before the entry date.
                                    If intDueDateMinutes <> 0 Then intPercentRemaining = Math.Abs((intRemainingMinutes / intDueDateMinutes) * 100)

                                    If intPercentRemaining > intAlertValue Then intAlertFlag = intAlertCounter
                            End Select
                        End If
                        intAlertCounter = intAlertCounter - 1
                    Loop While intAlertCounter >= 1

                    If intAlertFlag <> 0 Then
                        ' The colour is appended to any existing style, so earlier inline styles
                        ' on the row remain and are overridden only where they conflict.
                        objArgs.Item.Attributes("style") = objArgs.Item.Attributes("style") + ";background-color: " + strAlerts(intAlertFlag, 2) + ";"
                    End If

                    ' Cleared so that the next row, whose queue may return no alerts, does not
                    ' reuse this row's thresholds.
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

                'Determine Display format
                If DateDiff(DateInterval.Minute, System.DateTime.Now, dtDueDate) < 0 And intProblemStatusID <> 3 And intProblemStatusID <> 5 And intProblemStatusID <> 6 Then
                    lblRow.Text = strDueDate + "<br /><b><font color=""#FF0000"">Overdue</font></b>"
                Else
                    ' Status 5 strikes through the due date and shows the status title in blue
                    ' under it.
                    If intProblemStatusID = 5 Then
                        lblRow.Text = "<s>" + strDueDate + "</s><br /><b><font color=""#0000FF"">" + strProblemStatusTitle + "</font></b>"
                    Else
                        lblRow.Text = strDueDate
                    End If
                End If
            End If

            lblRow = CType(objArgs.Item.FindControl("requestors"), Label)
            strRequestors = String.Empty
            strResponders = String.Empty

            ' Names are HTML-encoded before markup is added; first and last names are joined with
            ' a non-breaking space, and a missing first name leaves the line starting with that
            ' space.
            If Not IsDBNull(drv("CFN")) Then strRequestors += Server.HtmlEncode(CType(drv("CFN"), String))
            If Not IsDBNull(drv("CLN")) Then strRequestors = strRequestors + "&nbsp;" + Server.HtmlEncode(CType(drv("CLN"), String))

            If Not IsDBNull(drv("RFN")) Then strResponders += Server.HtmlEncode(CType(drv("RFN"), String))
            If Not IsDBNull(drv("RLN")) Then strResponders = strResponders + "&nbsp;" + Server.HtmlEncode(CType(drv("RLN"), String))

            If Not IsDBNull(drv("CUsername")) Then
                ' A username containing the VIP tag, compared without regard to case, wraps that
                ' person's name in bold text in the VIP colour; requestor and responder are
                ' checked separately.
                If strVIPTag.Trim <> "" AndAlso InStr(CType(drv("CUsername"), String).Trim, strVIPTag.Trim, CompareMethod.Text) > 0 Then
                    strRequestors = "<FONT COLOR=""" + strVIPColor + """><b>" + strRequestors + "</b></FONT>"
                End If
            End If

            If Not IsDBNull(drv("RUsername")) Then
                If strVIPTag.Trim <> "" AndAlso InStr(CType(drv("RUsername"), String).Trim, strVIPTag.Trim, CompareMethod.Text) > 0 Then
                    strResponders = "<FONT COLOR=""" + strVIPColor + """><b>" + strResponders + "</b></FONT>"
                End If
            End If

            ' Requestor on the first line and responder on the second; either may be empty.
            lblRow.Text = strRequestors + "<br />" + strResponders

            lblRow = CType(objArgs.Item.FindControl("problemStatus"), Label)

            ' Status 1 is shown in bold; the other statuses show their plain title.
            If intProblemStatusID = 1 Then
                lblRow.Text = "<b>" + strProblemStatusTitle + "</b>"
            Else
                lblRow.Text = strProblemStatusTitle
            End If
            ' The dead button gets the configured name for status 6 and calls cmdGotoProblem with
            ' the problem id and '12'; rows already at status 6, or any row when the feature is
            ' off, keep the button as declared in the grid.
            If blnEnableDead = True And intProblemStatusID <> 6 Then
                Dim objButton As Button

                'Set Dead
                objButton = CType(objArgs.Item.FindControl("btnDead"), Button)
                objButton.Text = CStr(oGlobalSettings.SysProblemStatus(6))
                objButton.Attributes.Add("onclick", "cmdGotoProblem('" & objArgs.Item.DataItem("ProblemID") & "', '12');")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the status drop-down from tbl_ProblemStatus in title order, adds the Current entry,
    ''' plus All in custom mode 1000, and selects intListValue when it is present. It always returns
    ''' True.
    ''' </summary>
    Function Set_Status(ByVal intListValue As Integer, ByVal intCustomMode As Integer) As Boolean
        Dim oDatabase As New SqlDatabase(strConnect)
        Dim intIndex As Integer = 0

        strSQL = "SELECT ProblemStatusID, ProblemStatusTitle FROM tbl_ProblemStatus ORDER BY ProblemStatusTitle"
        Dim dsStatus As New DataSet
        dsStatus = oDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        lstStatus.DataSource = dsStatus.Tables(0).DefaultView
        lstStatus.DataValueField = "ProblemStatusID"
        lstStatus.DataTextField = "ProblemStatusTitle"
        lstStatus.DataBind()

        ' Current (0) goes first, and All (-1) is then inserted above it, so mode 1000 shows All,
        ' Current, then the statuses alphabetically.
        lstStatus.Items.Insert(0, New ListItem("Current", "0"))

        If intCustomMode = 1000 Then
            lstStatus.Items.Insert(0, New ListItem("All", "-1"))
        End If

        ' FindByValue returns Nothing for an unknown value and IndexOf then gives -1, so an
        ' unmatched status leaves the list's default selection.
        intIndex = lstStatus.Items.IndexOf(lstStatus.Items.FindByValue(intListValue.ToString))

        If intIndex <> -1 Then
            lstStatus.SelectedIndex = intIndex
        End If

        dsStatus.Dispose()
        dsStatus = Nothing

        Return True

    End Function


End Class
