' Shows a paged, sortable grid of calls from tbl_Calls, filtered by queue, user, keys, status,
' requestor email or a custom mode, and runs the lock, read-mark and bulk status actions that the
' page posts back through hidden inputs. Page_Load checks access and restores filter and paging
' state, from the query string on the first request or from hidden inputs on postback. It then
' performs any requested action and calls Show_Calls_By_Page, which runs sp_Get_Calls_By_Page,
' binds dgCalls and returns the total row count used to clamp the page number. CheckCall handles
' each bound grid item, turning row columns into icons, due-date text and row colours using the
' strAlerts levels, which Page_Load loads for the queue or CheckCall loads per row when
' blnMyCasesView is set. The paging fields must be final before SetPaging builds the page list,
' and Set_Status fills the status list last, after the final filter state has been written back
' into hidden inputs for the next postback.
Imports AlreRen.belroLor.Library
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Data.DataSet
Imports System.Web.Configuration
Imports System.Collections
Imports System.Collections.ArrayList
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports Microsoft.VisualBasic
Imports System.Drawing.Imaging
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common
Imports System.Web.UI.WebControls

Public Class calls
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shared scratch buffer for SQL text; Lock_Unlock_Call, Lock_Lookup, MarkEmailsAsRead, both
    ''' bulk methods and Set_Status each overwrite it before use, so its value carries no meaning
    ''' from one call to the next.
    ''' </summary>
    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Read once when the page object is built; every SqlDatabase created in this class uses it,
    ''' while the library helpers are given oGlobalSettings.ConnectionString in Page_Load instead.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString()
    ''' <summary>
    ''' Passed to ParseMailText when MarkBulkClose fills the close template.
    ''' </summary>
    Dim intRegion As Integer = 0
    ''' <summary>
    ''' Chooses how CheckCall tests alert thresholds: 0 compares the minutes left until the due
    ''' date, 1 compares the percentage of the entered-to-due span already used.
    ''' </summary>
    Dim intAlertUnits As Integer = 0
    ''' <summary>
    ''' When False, Show_Calls_By_Page hides grid column 17 and CheckCall leaves the dead button
    ''' unconfigured.
    ''' </summary>
    Dim blnEnableDead As Boolean = False
    ''' <summary>
    ''' Any requestor whose username contains this text, ignoring case, is shown bold in strVIPColor
    ''' by CheckCall; a blank tag turns the highlight off.
    ''' </summary>
    Dim strVIPTag As String = String.Empty
    Dim strVIPColor As String = String.Empty
    ''' <summary>
    ''' Page count, recomputed after the query as the ceiling of intTotalRecords over intPageSize
    ''' and read by SetPaging.
    ''' </summary>
    Dim intMaxPages As Integer = 0
    Dim intPageSize As Integer = 0
    ''' <summary>
    ''' One-based page being shown; it becomes 0 only when there are no records.
    ''' </summary>
    Dim intPageNum As Integer = 1
    Dim intTotalRecords As Integer = 0
    ''' <summary>
    ''' Offset posted in txtDir and added to the page picked in lstPageNum, so the client can step
    ''' relative to the current page.
    ''' </summary>
    Dim intDirection As Integer = 0
    ''' <summary>
    ''' When False, grid column 0 is hidden once there are rows to show.
    ''' </summary>
    Dim blnShowCallTools As Boolean = False
    ''' <summary>
    ''' When True, the priority cell shows the priority label after its number.
    ''' </summary>
    Dim blnShowPriorityLabel As Boolean = False
    ''' <summary>
    ''' Copied from the session and passed into every audit entry the bulk methods write.
    ''' </summary>
    Dim strGeoLocation As String = String.Empty
    Public oUtils1 As New AlreRen.belroLor.Library.utils1
    Public oVisualAlerts As New AlreRen.belroLor.Library.VisualAlerts
    ''' <summary>
    ''' Alert levels 1 to 10 (row 0 and column 0 are unused): column 1 holds the threshold as text
    ''' and column 2 the colour; CheckCall only uses a level whose threshold is numeric and whose
    ''' colour is not empty.
    ''' </summary>
    Dim strAlerts(10, 2) As String
    ''' <summary>
    ''' Set when no queue-wide alert levels were loaded; CheckCall then loads, uses and clears the
    ''' levels of each row's own queue.
    ''' </summary>
    Dim blnMyCasesView As Boolean = False
    Dim oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    ''' <summary>
    ''' Built in Page_Load only after access is granted; the bulk methods and CheckCall use it, so
    ''' they must not run before that point.
    ''' </summary>
    Dim oDateFormatTools As DateFormatTools

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Order matters here: access checks and redirects come first, one-shot actions run before the
    ''' query so the grid already shows their effect, and the page number is clamped only after the
    ''' stored procedure has reported the total.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intUserID As Integer = 0
        Dim intUnlockCallID As Integer = 0
        Dim intMarkAsReadStatus As Integer = 0
        Dim intNewCustomMode As Integer = 0
        Dim intNewQueueID As Integer = 0
        Dim intNewGroupID As Integer = 0
        Dim intNewUserID As Integer = 0
        Dim intNewKey1ID As Integer = 0
        Dim intNewKey2ID As Integer = 0
        Dim intNewKey3ID As Integer = 0
        Dim intNewCallStatusID As Integer = 0
        Dim intNewOrderByID As Integer = 0
        Dim strNewReqContactEmail As String = String.Empty

        ' The helpers need their connection strings before RunCheck, IsQueueMember, CheckCall or
        ' GetVisualAlerts is called below.
        oSecurityCheck.ConnectionString() = oGlobalSettings.ConnectionString
        oUtils1.ConnectionString() = oGlobalSettings.ConnectionString
        oVisualAlerts.ConnectionString() = oGlobalSettings.ConnectionString

        ' A failed check becomes -1, so one test covers both a failed check and a non-positive
        ' user id; Response.Redirect with only a URL ends the response, so nothing below runs for
        ' a denied request.
        If oSecurityCheck.RunCheck Then
            intUserID = oSecurityCheck.UserID
        Else
            intUserID = -1
        End If
        If intUserID <= 0 Then
            Response.Redirect("denied.aspx")
        End If

        oDateFormatTools = New DateFormatTools(strConnect)

        intRegion = oGlobalSettings.Region
        intAlertUnits = oGlobalSettings.AlertUnits
        blnEnableDead = oGlobalSettings.EnableDead
        strVIPTag = oGlobalSettings.VIPTag
        strVIPColor = oGlobalSettings.VIPColor

        ' Page size defaults to 10 and a numeric setting is clamped into 1 to 200; for example 0
        ' becomes 10 and 500 becomes 200.
        intPageSize = 10
        If IsNumeric(oGlobalSettings.PageSize) Then
            intPageSize = oGlobalSettings.PageSize
            If intPageSize < 1 Then intPageSize = 10
            If intPageSize > 200 Then intPageSize = 200
        End If
        blnShowCallTools = True
        ' The tools column stays on unless the setting is numeric and compares equal to False,
        ' that is 0.
        If IsNumeric(oGlobalSettings.ShowCallTools) Then
            If oGlobalSettings.ShowCallTools = False Then blnShowCallTools = False
        End If
        blnShowPriorityLabel = False
        ' Only a setting of exactly 1 turns the label on; any other value, numeric or not, leaves
        ' it off.
        If IsNumeric(oGlobalSettings.ShowPriorityLabel) Then
            If oGlobalSettings.ShowPriorityLabel = 1 Then blnShowPriorityLabel = True
        End If

        ' Defaults for a request with no filters: zero means "not set" for every id, and order id
        ' 1 means sort column 1 with SortOrder 0.
        intNewCustomMode = 0
        intNewQueueID = 0
        intNewGroupID = 0
        intNewUserID = 0
        intNewKey1ID = 0
        intNewKey2ID = 0
        intNewKey3ID = 0
        intNewCallStatusID = 0
        intNewOrderByID = 1
        intDirection = 0
        intUnlockCallID = 0
        intMarkAsReadStatus = 0

        If Not IsNothing(Session("HD_GEOLOCATION")) Then strGeoLocation = CType(Session("HD_GEOLOCATION"), String)

        ' First request: each id is taken from the query string only when numeric, otherwise it
        ' keeps its default; a missing reqcontactemail gives Nothing, which VB's string comparison
        ' treats as equal to "", so Show_Calls_By_Page sends DBNull for it.
        If Not Page.IsPostBack Then

            If IsNumeric(Request.QueryString("queueid")) Then intNewQueueID = Request.QueryString("queueid")
            If IsNumeric(Request.QueryString("groupid")) Then intNewGroupID = Request.QueryString("groupid")
            If IsNumeric(Request.QueryString("userid")) Then intNewUserID = Request.QueryString("userid")
            If IsNumeric(Request.QueryString("key1")) Then intNewKey1ID = Request.QueryString("key1")
            If IsNumeric(Request.QueryString("key2")) Then intNewKey2ID = Request.QueryString("key2")
            If IsNumeric(Request.QueryString("key3")) Then intNewKey3ID = Request.QueryString("key3")
            If IsNumeric(Request.QueryString("callstatusid")) Then intNewCallStatusID = Request.QueryString("callstatusid")
            If IsNumeric(Request.QueryString("orderbyid")) Then intNewOrderByID = Request.QueryString("orderbyid")
            If IsNumeric(Request.QueryString("custommode")) Then intNewCustomMode = Request.QueryString("custommode")
            strNewReqContactEmail = Request.QueryString("reqcontactemail")

            ' hdnEnableDead is set only on the first request; afterwards the form posts the same
            ' value back.
            If blnEnableDead Then
                hdnEnableDead.Value = "1"
            Else
                hdnEnableDead.Value = "0"
            End If

        Else
            ' Postback: these hidden inputs hold the values this method wrote at the end of the
            ' previous request, so the filters survive without the query string.
            intNewCustomMode = hdnCustomMode.Value
            strNewReqContactEmail = hdnReqContactEmail.Value

            intNewQueueID = txtQueueID.Value
            intNewGroupID = txtGroupID.Value
            intNewUserID = txtUserID.Value
            intNewKey1ID = txtKey1ID.Value
            intNewKey2ID = txtKey2ID.Value
            intNewKey3ID = txtKey3ID.Value
            intNewCallStatusID = txtCallStatusID.Value
            intNewOrderByID = txtOrderByID.Value
            intMaxPages = txtMaxPages.Value
            ' The new page is the selected page plus the posted direction, floored at 1; for
            ' example page 3 with direction -1 gives 2, and page 1 with -1 gives 1. The upper
            ' bound is applied only after the query.
            If IsNumeric(lstPageNum.Value) Then
                intPageNum = lstPageNum.Value
            Else
                intPageNum = 1
            End If
            If IsNumeric(txtDir.Value) Then intDirection = txtDir.Value
            intPageNum = intPageNum + intDirection
            If intPageNum < 1 Then intPageNum = 1

            ' A posted call id is unlocked only when CallLocked holds the current user's id, so a
            ' user can release only their own lock; the id is then reset to 0 and written back so
            ' the unlock is not repeated.
            If IsNumeric(txtUnlockCallID.Value) Then
                intUnlockCallID = txtUnlockCallID.Value
                If intUnlockCallID <> 0 Then
                    If Lock_Lookup(intUnlockCallID) = intUserID Then
                        Lock_Unlock_Call(intUnlockCallID, 0)
                    End If
                End If
                intUnlockCallID = 0
            End If
        End If

        ' A queue view requires queue membership; it is tested on both first loads and postbacks
        ' because the queue id can arrive either way.
        If intNewQueueID > 0 Then
            If Not oSecurityCheck.IsQueueMember(intNewQueueID) Then Response.Redirect("denied.aspx")
        End If

        ' A request must name a queue, a user or a custom mode; with none of them the page denies
        ' access.
        If intNewQueueID = 0 And intNewUserID = 0 And intNewCustomMode = 0 Then
            Response.Redirect("denied.aspx")
        End If

        ' A user-only view has no queue, so the three key filter lists are hidden.
        If intNewQueueID = 0 And intNewUserID > 0 Then
            lstKey1.Visible = False
            lstKey2.Visible = False
            lstKey3.Visible = False
        End If

        ' txtMarkAsRead carries a call id; its audit rows are marked read only when
        ' oSecurityCheck.CheckCall returns nonzero for that call and user, and the input is reset
        ' to "0" before rendering so the mark is not repeated.
        If IsNumeric(txtMarkAsRead.Value) Then
            intMarkAsReadStatus = txtMarkAsRead.Value
            If intMarkAsReadStatus <> 0 AndAlso oSecurityCheck.CheckCall(intMarkAsReadStatus, intUserID) <> 0 Then MarkEmailsAsRead(intMarkAsReadStatus)
        End If
        ' A numeric hdnBulkDead or hdnBulkClose holds the id of the call that seeds a bulk action;
        ' each method replaces the field with an HTML report or an empty string, which IsNumeric
        ' rejects, so a later postback does not rerun the action.
        If IsNumeric(hdnBulkDead.Value) Then
            MarkBulkDead()
        End If
        If IsNumeric(hdnBulkClose.Value) Then
            MarkBulkClose()
        End If

        ' Writes the final filter state into the hidden inputs so the next postback reads it back.
        hdnCustomMode.Value = intNewCustomMode.ToString
        hdnReqContactEmail.Value = strNewReqContactEmail
        txtQueueID.Value = intNewQueueID.ToString
        txtGroupID.Value = intNewGroupID.ToString
        txtUserID.Value = intNewUserID.ToString
        txtKey1ID.Value = intNewKey1ID.ToString
        txtKey2ID.Value = intNewKey2ID.ToString
        txtKey3ID.Value = intNewKey3ID.ToString
        txtCallStatusID.Value = intNewCallStatusID.ToString
        txtOrderByID.Value = intNewOrderByID.ToString
        txtUnlockCallID.Value = intUnlockCallID.ToString

        ' Queue-wide alert levels are loaded once for the whole grid; when GetVisualAlerts returns
        ' False, blnMyCasesView makes CheckCall look up each row's own queue instead.
        If IsNumeric(intNewQueueID) Then
            oVisualAlerts.QueueID = intNewQueueID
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

        ' Only the listed custom modes are accepted and any other nonzero mode is denied; the
        ' status block stays visible only for mode 1000, whose status list also gets the "All"
        ' entry in Set_Status.
        If intNewCustomMode <> 0 Then
            Dim blnIsValidCustomMode As Boolean = False

            If intNewCustomMode <> 1000 Then
                divStatus.Visible = False
            End If

            Select Case intNewCustomMode
                Case 1
                    blnIsValidCustomMode = True
                Case 2
                    blnIsValidCustomMode = True
                Case 3
                    blnIsValidCustomMode = True
                Case 10
                    blnIsValidCustomMode = True
                Case 50
                    blnIsValidCustomMode = True
                Case 51
                    blnIsValidCustomMode = True
                Case 52
                    blnIsValidCustomMode = True
                Case 53
                    blnIsValidCustomMode = True
                Case 54
                    blnIsValidCustomMode = True
                Case 1000
                    blnIsValidCustomMode = True
            End Select

            If blnIsValidCustomMode = False Then Response.Redirect("denied.aspx")
        End If

        ' Modes 50 and above always list the signed-in user's calls; for example mode 52 with
        ' userid=7 in the query string still queries oSecurityCheck's own user id.
        If intNewCustomMode >= 50 Then
            intNewUserID = oSecurityCheck.UserDetails.UserID
        End If

        ' intTotalRecords is filled through the ByRef last parameter.
        Show_Calls_By_Page(intNewCustomMode, strNewReqContactEmail, intNewQueueID, intNewGroupID, intNewUserID, intNewKey1ID, intNewKey2ID, intNewKey3ID, intNewCallStatusID, intNewOrderByID, intPageNum, intPageSize, intTotalRecords)

        ' For example, 23 records with page size 10 gives 3 pages, so a request for page 5 is
        ' pulled back to 3 and the query runs again for that page; with 0 records the page count
        ' is 0, the second query is skipped and the grid is hidden.
        intMaxPages = Math.Ceiling(intTotalRecords / intPageSize)
        If intPageNum > intMaxPages Then
            intPageNum = intMaxPages
            If intPageNum > 0 Then Show_Calls_By_Page(intNewCustomMode, strNewReqContactEmail, intNewQueueID, intNewGroupID, intNewUserID, intNewKey1ID, intNewKey2ID, intNewKey3ID, intNewCallStatusID, intNewOrderByID, intPageNum, intPageSize, intTotalRecords)
        End If
        If intMaxPages = 0 Then
            intPageNum = 0
            ltSysMsg.Text = "<br />&nbsp;<b>No Records To Display</b>"
            dgCalls.Visible = False
        Else
            ltSysMsg.Text = ""
            If blnShowCallTools = False Then
                dgCalls.Columns(0).Visible = False
            End If
        End If

        ' SetPaging reads the fields intMaxPages and intPageNum, so it must run after both are
        ' final.
        SetPaging()
        lblPageNum.Text = intPageNum.ToString
        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString
        lstPageNum.Value = intPageNum.ToString
        txtMaxPages.Value = intMaxPages.ToString
        ' Resets the one-shot direction and mark-as-read inputs so the next postback does not
        ' repeat them.
        txtDir.Value = "0"
        txtMarkAsRead.Value = "0"

        ' Evaluates the page's data-binding expressions after every field they might read has been
        ' set.
        Page.DataBind()

        ' Runs last and binds lstStatus itself, selecting the current status filter.
        Set_Status(intNewCallStatusID, intNewCustomMode)

    End Sub

    ''' <summary>
    ''' Rebuilds lstPageNum with one item per page, whose text and value are both the page number,
    ''' and selects the current page; for example 3 pages on page 2 gives items 1, 2, 3 with index 1
    ''' selected. With no pages it still offers a single "1", so the list is never empty.
    ''' </summary>
    Sub SetPaging()
        Dim intCount As Integer = 0

        lstPageNum.Items.Clear()
        intCount = 1
        If intMaxPages > 0 Then
            For intCount = 1 To intMaxPages
                lstPageNum.Items.Add(New ListItem(intCount, intCount))
                If intPageNum = intCount Then
                    lstPageNum.Items(intCount - 1).Selected = True
                End If
            Next
        Else
            lstPageNum.Items.Add(New ListItem("1", "1"))
        End If
    End Sub

    ''' <summary>
    ''' Runs sp_Get_Calls_By_Page for one page, binds the rows to dgCalls and writes the sortable
    ''' header links; the total count of matching calls comes back through intTotalRecords. Always
    ''' returns True.
    ''' </summary>
    Function Show_Calls_By_Page(ByVal intCustomMode As Integer, ByVal strReqContactEmail As String, ByVal intQueueID As Integer, ByVal intGroupID As Integer, ByVal intUserID As Integer, ByVal intKey1ID As Integer, ByVal intKey2ID As Integer, ByVal intKey3ID As Integer, ByVal intCallStatusID As Integer, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean
        Dim intSortIDs(10) As Integer
        Dim intCount As Integer = 0
        Dim intReverse As Integer = 0

        '************************************************************
        '*** GET LIST
        Dim dbApp As New SqlDatabase(strConnect)
        Dim rdoMembers As DataSet = New DataSet
        Dim dbCommand As DbCommand = dbApp.GetStoredProcCommand("sp_Get_Calls_By_Page")
        ' An empty or Nothing email is sent as DBNull; otherwise single quotes are doubled first,
        ' so O'Neil is sent as O''Neil.
        If strReqContactEmail = "" Then
            dbApp.AddInParameter(dbCommand, "ReqContactEmail", SqlDbType.NVarChar, DBNull.Value)
        Else
            dbApp.AddInParameter(dbCommand, "ReqContactEmail", SqlDbType.NVarChar, Replace(strReqContactEmail, "'", "''"))
        End If
        dbApp.AddInParameter(dbCommand, "ReqQueueID", SqlDbType.Int, intQueueID)
        dbApp.AddInParameter(dbCommand, "ReqGroupID", SqlDbType.Int, intGroupID)
        dbApp.AddInParameter(dbCommand, "ReqUserID", SqlDbType.Int, intUserID)
        dbApp.AddInParameter(dbCommand, "ReqKey1ID", SqlDbType.Int, intKey1ID)
        dbApp.AddInParameter(dbCommand, "ReqKey2ID", SqlDbType.Int, intKey2ID)
        dbApp.AddInParameter(dbCommand, "ReqKey3ID", SqlDbType.Int, intKey3ID)
        ' Status mapping: -1 (the "All" entry of lstStatus) sends the text "101", 0 (the "Current"
        ' entry) sends "100", and any other id is sent as its own number in text form.
        If intCallStatusID = -1 Then
            dbApp.AddInParameter(dbCommand, "ReqStatusIDs", SqlDbType.VarChar, "101")
        Else
            If intCallStatusID <> 0 Then
                dbApp.AddInParameter(dbCommand, "ReqStatusIDs", SqlDbType.VarChar, intCallStatusID.ToString)
            Else
                dbApp.AddInParameter(dbCommand, "ReqStatusIDs", SqlDbType.VarChar, "100")
            End If
        End If
        dbApp.AddInParameter(dbCommand, "CustomMode", SqlDbType.Int, intCustomMode)
        ' The size of the order id picks the sort column and its sign the direction: 3 sends
        ' SortBy 3 with SortOrder 0, while -3 sends SortBy 3 with SortOrder 1.
        dbApp.AddInParameter(dbCommand, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))
        If intOrderByID > 0 Then
            dbApp.AddInParameter(dbCommand, "SortOrder", SqlDbType.Int, 0)
        Else
            dbApp.AddInParameter(dbCommand, "SortOrder", SqlDbType.Int, 1)
        End If
        dbApp.AddInParameter(dbCommand, "CurrentPage", SqlDbType.Int, intPageNum)
        dbApp.AddInParameter(dbCommand, "PageSize", SqlDbType.Int, intPageSize)
        dbApp.AddOutParameter(dbCommand, "TotalRecords", SqlDbType.Int, 4)
        rdoMembers = dbApp.ExecuteDataSet(dbCommand)
        ' The output parameter can only be read after ExecuteDataSet has run the command.
        intTotalRecords = dbApp.GetParameterValue(dbCommand, "TotalRecords")

        ' Binding raises the grid's per-item events, so per-row formatting happens during this
        ' call.
        dgCalls.DataSource = rdoMembers.Tables(0).DefaultView
        dgCalls.DataBind()
        '************************************************************

        intCount = 1
        While intCount <= 10
            If intCount = Math.Abs(intOrderByID) Then
                intReverse = intOrderByID * -1
            Else
                intReverse = intCount
            End If
            intSortIDs(intCount) = intReverse
            intCount = intCount + 1
        End While

        ' Grid columns 7 to 16 map in order to sort ids 1 to 10; some captions come from
        ' SysLabels, the rest are fixed text.
        dgCalls.Columns(7).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intSortIDs(1).ToString & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel2") & "</a>")
        dgCalls.Columns(8).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intSortIDs(2).ToString & ");' title='Click to sort'>Status</a>")
        dgCalls.Columns(9).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intSortIDs(3).ToString & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel11") & "</a>")
        dgCalls.Columns(10).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intSortIDs(4).ToString & ");' title='Click to sort'>Due Date</a>")
        dgCalls.Columns(11).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intSortIDs(5).ToString & ");' title='Click to sort'>Requestor(s)</a>")
        dgCalls.Columns(12).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intSortIDs(6).ToString & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel3") & "</a>")
        dgCalls.Columns(13).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intSortIDs(7).ToString & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel20") & "</a>")
        dgCalls.Columns(14).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intSortIDs(8).ToString & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel9") & "</a>")
        dgCalls.Columns(15).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intSortIDs(9).ToString & ");' title='Click to sort'>Logged By</a>")
        dgCalls.Columns(16).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intSortIDs(10).ToString & ");' title='Click to sort'>Logged</a>")

        ' The dead column is hidden when the feature is off, or when the list is already filtered
        ' to status 6.
        If blnEnableDead = False Or intCallStatusID = 6 Then
            dgCalls.Columns(17).Visible = False
        End If

        dbCommand.Dispose()
        dbCommand = Nothing
        rdoMembers.Dispose()
        rdoMembers = Nothing
        dbApp = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Writes intStatus straight into CallLocked; Page_Load passes 0 to release a lock. Always
    ''' returns True.
    ''' </summary>
    Function Lock_Unlock_Call(ByVal intCallID As Integer, ByVal intStatus As Integer) As Boolean
        Dim dbApp As New SqlDatabase(strConnect)

        strSQL = "UPDATE tbl_Calls SET CallLocked = " & intStatus.ToString & " WHERE CallID = " & intCallID.ToString
        dbApp.ExecuteNonQuery(CommandType.Text, strSQL)

        Return True
    End Function

    ''' <summary>
    ''' Returns the CallLocked value of the call, which Page_Load compares with a user id; a missing
    ''' row or a NULL value gives 0.
    ''' </summary>
    Function Lock_Lookup(ByVal intCallID As Integer) As Integer
        Dim intUserID As Integer = 0

        Dim dbApp As New SqlDatabase(strConnect)

        strSQL = "SELECT CallLocked FROM tbl_Calls WHERE CallID = " & intCallID.ToString
        Dim rdo As SqlDataReader = dbApp.ExecuteReader(CommandType.Text, strSQL)
        If rdo.Read Then
            If Not IsDBNull(rdo("CallLocked")) Then intUserID = rdo("CallLocked")
        End If
        rdo.Close()
        rdo = Nothing

        Return intUserID
    End Function

    ''' <summary>
    ''' Clears IsUnread on every audit row of the call in one statement.
    ''' </summary>
    Sub MarkEmailsAsRead(ByVal intCallID As Integer)
        Dim dbApp As New SqlDatabase(strConnect)

        strSQL = "UPDATE tbl_CallAudit SET IsUnread = 0 WHERE CallID = " & intCallID.ToString
        dbApp.ExecuteNonQuery(CommandType.Text, strSQL)

    End Sub

    ''' <summary>
    ''' Marks as status 6 every call that resembles the seed call posted in hdnBulkDead: same
    ''' status, same entry day, a subject containing the seed's subject, and matching requestor name
    ''' and email. A seed with a parent (nonzero CallPID) is refused outright. Matches in queues the
    ''' user does not belong to are skipped, and calls that have a parent or are already recorded as
    ''' a parent are listed rather than updated. The hidden field is reused to hand an HTML report
    ''' back to the page.
    ''' </summary>
    Sub MarkBulkDead()
        Dim intBulkDead As Integer = hdnBulkDead.Value
        Dim intCallPID As Integer = 0
        Dim intCallStatusID As Integer = 0
        Dim strCallStatus As String = String.Empty
        Dim strSubject As String = String.Empty
        Dim strDateEntered As String = String.Empty
        Dim strRequestorName As String = String.Empty
        Dim strRequestorEmail As String = String.Empty

        ' 0 means no bulk action was requested.
        If intBulkDead = 0 Then Exit Sub

        strSQL = "SELECT DISTINCT tbl_Calls.CallID, tbl_Calls.CallPID, tbl_Calls.CallStatusID, CallStatusTitle, tbl_Calls.Subject, DateEntered, CONVERT(nvarchar(MAX), FirstName + ' ' + LastName) As PRequestorName, Email As PRequestorEmail "
        strSQL = strSQL & "FROM tbl_Calls with (NOLOCK) "
        strSQL = strSQL & "INNER JOIN tbl_CallStatus ON tbl_CallStatus.CallStatusID = tbl_Calls.CallStatusID "
        strSQL = strSQL & " WHERE tbl_Calls.CallID = " & intBulkDead.ToString
        Dim dbApp As New SqlDatabase(strConnect)
        Dim rdo As SqlDataReader = dbApp.ExecuteReader(CommandType.Text, strSQL)
        ' If the seed row is missing, every value keeps its default, including CallPID 0.
        If rdo.Read Then
            If Not IsDBNull(rdo("CallPID")) Then intCallPID = rdo("CallPID")
            If Not IsDBNull(rdo("CallStatusID")) Then intCallStatusID = rdo("CallStatusID")
            If Not IsDBNull(rdo("CallStatusTitle")) Then strCallStatus = rdo("CallStatusTitle")
            If Not IsDBNull(rdo("Subject")) Then strSubject = rdo("Subject")
            If Not IsDBNull(rdo("DateEntered")) Then strDateEntered = oDateFormatTools.DisplayShortFormat(rdo("DateEntered"), True)
            If Not IsDBNull(rdo("PRequestorName")) Then strRequestorName = rdo("PRequestorName")
            If Not IsDBNull(rdo("PRequestorEmail")) Then strRequestorEmail = rdo("PRequestorEmail")
        End If
        rdo.Close()
        rdo = Nothing

        ' Only a parentless seed starts a bulk run.
        If intCallPID = 0 Then
            Dim objActions As New ActionDetails
            objActions.ConnectionString = strConnect
            Dim strContext As String = String.Empty
            Dim intSysReplication As Object
            Dim intSiteID As Object
            Dim strActionUIDs As String = String.Empty
            Dim strSQL2 As String = String.Empty

            intSysReplication = CInt(2 ^ intSiteID)

            hdnBulkDead.Value = ""
            strSQL = "SELECT tbl_Calls.QueueID, tbl_Calls.CallID, tbl_Calls.CallPID, tbl_Calls.Subject, tbl_Calls.DateEntered"
            strSQL = strSQL & " FROM tbl_Calls with (NOLOCK) "
            strSQL = strSQL & " WHERE tbl_Calls.CallStatusID = " & intCallStatusID.ToString
            ' The entry day is compared as style-111 text; the seed's date was shown with
            ' DisplayShortFormat and is turned back with CorrectFormat before matching.
            strSQL = strSQL & " And CONVERT(nvarchar(10), tbl_Calls.DateEntered, 111) = @DateEntered "
            strSQL = strSQL & " AND tbl_Calls.Subject LIKE '%' + @Subject + '%'"
            strSQL = strSQL & " AND CONVERT(nvarchar(MAX), FirstName + ' ' + LastName) LIKE @RequestorName"
            strSQL = strSQL & " AND Email LIKE @RequestorEmail"
            ' CallPID DESC puts calls with a parent ahead of parentless ones, because SQL Server
            ' sorts NULL lowest, so a parent's id is already in strActionUIDs when its own row is
            ' read; for example child 120 of call 100 is read first and records "120;100;", then
            ' row 100 finds ";100;" and is left alone.
            strSQL = strSQL & " ORDER BY CallPID DESC"
            Dim dbCommand As DbCommand = dbApp.GetSqlStringCommand(strSQL)
            dbApp.AddInParameter(dbCommand, "DateEntered", SqlDbType.NVarChar, oDateFormatTools.CorrectFormat(strDateEntered, True))
            dbApp.AddInParameter(dbCommand, "Subject", SqlDbType.NVarChar, strSubject)
            dbApp.AddInParameter(dbCommand, "RequestorName", SqlDbType.NVarChar, strRequestorName)
            dbApp.AddInParameter(dbCommand, "RequestorEmail", SqlDbType.NVarChar, strRequestorEmail)
            rdo = dbApp.ExecuteReader(dbCommand)
            While rdo.Read
                ' From here on intBulkDead holds the current row's call id, not the seed's.
                intBulkDead = rdo("CallID")
                If Not oSecurityCheck.IsQueueMember(CInt(rdo("QueueID"))) Then Continue While
                If Not IsDBNull(rdo("CallPID")) Then
                    intCallPID = rdo("CallPID")
                Else
                    intCallPID = 0
                End If
                strSubject = rdo("Subject")
                strDateEntered = oDateFormatTools.DisplayFormat(rdo("DateEntered"), True)

                ' Both sides are wrapped in ";" so only whole ids match: in ";12;", searching for
                ' ";2;" finds nothing.
                If intCallPID = 0 And (InStr(";" & strActionUIDs, ";" & intBulkDead.ToString & ";", CompareMethod.Text) = 0) Then
                    strSQL2 = "UPDATE tbl_Calls Set "
                    strSQL2 = strSQL2 & "SysReplication = " & intSysReplication.ToString & ", "
                    strSQL2 = strSQL2 & "CallStatusID = 6, "
                    ' PerformedOn is the server's local time as yyyy/MM/dd HH:mm:ss text.
                    strSQL2 = strSQL2 & "PerformedOn = '" & Format(Now(), "yyyy/MM/dd HH:mm:ss") & "' "
                    strSQL2 = strSQL2 & "WHERE CallID = " & intBulkDead.ToString
                    dbApp.ExecuteNonQuery(CommandType.Text, strSQL2)
                    ' The audit text names the seed's old status title and the status-6 title from
                    ' SysCallStatus.
                    strContext = oGlobalSettings.SysLabels("SysLabel1") & " Status changed from " & strCallStatus & " to " & oGlobalSettings.SysCallStatus(6) & " via Bulk " & oGlobalSettings.SysCallStatus(6) & "."
                    objActions.Update_AuditLog(intBulkDead, 0, intSiteID, 17, oSecurityCheck.UserID, strContext, "", "", "", "", strSubject, "", "", 0, 0, 1, 1, strGeoLocation)
                    ' The subject is HTML-encoded because the report is shown as HTML.
                    hdnBulkDead.Value = hdnBulkDead.Value & oGlobalSettings.SysLabels("SysLabel2") & ": " & intBulkDead.ToString & "<br />"
                    hdnBulkDead.Value = hdnBulkDead.Value & "Status: " & strCallStatus & "<br />"
                    hdnBulkDead.Value = hdnBulkDead.Value & "Subject: " & Server.HtmlEncode(strSubject) & "<br />"
                    hdnBulkDead.Value = hdnBulkDead.Value & "Logged Date: " & strDateEntered & "<br /><br />"
                Else
                    ' A row that is not updated records its own id and its parent id, each only
                    ' once and only when positive.
                    If (InStr(";" & strActionUIDs, ";" & intBulkDead.ToString & ";", CompareMethod.Text) = 0) And intBulkDead > 0 Then strActionUIDs = strActionUIDs & intBulkDead.ToString & ";"
                    If (InStr(";" & strActionUIDs, ";" & intCallPID.ToString & ";", CompareMethod.Text) = 0) And intCallPID > 0 Then strActionUIDs = strActionUIDs & intCallPID.ToString & ";"
                End If
            End While
            rdo.Close()
            rdo = Nothing

            ' The heading is prepended once the loop is done; blocked ids are listed one per line
            ' by turning each ";" into a line break.
            If hdnBulkDead.Value <> "" Or strActionUIDs <> "" Then
                hdnBulkDead.Value = "<b>The " & oGlobalSettings.SysLabels("SysLabel21").ToLower & " below have successfully been updated as " & oGlobalSettings.SysCallStatus(6) & "</b><br /><br />" & hdnBulkDead.Value
                If strActionUIDs <> "" Then
                    hdnBulkDead.Value = hdnBulkDead.Value & "<br /><br />The " & oGlobalSettings.SysLabels("SysLabel2").ToLower & " below cannot be updated, as they have dependency records. You must update them individually."
                    hdnBulkDead.Value = hdnBulkDead.Value & "<br />" & Replace(strActionUIDs, ";", "<br />", 1, -1, CompareMethod.Text) & "<br />"
                End If
            End If

        Else
            ' A seed with a parent updates nothing and reports only its own id.
            hdnBulkDead.Value = oGlobalSettings.SysLabels("SysLabel2") & " " & intBulkDead.ToString & " has dependency records. Can only be updated individually."
        End If

    End Sub

    ''' <summary>
    ''' Uses the same matching, queue check and parent handling as MarkBulkDead, but sets status 3,
    ''' stamps Closed and PerformedOn, and records the current user as ResUserID. The audit subject
    ''' and body are built from the close template of each call's queue. The hidden field is reused
    ''' to return the HTML report.
    ''' </summary>
    Sub MarkBulkClose()
        Dim intBulkClose As Integer = hdnBulkClose.Value
        Dim intCallPID As Integer = 0
        Dim intCallStatusID As Integer = 0
        Dim strCallStatus As String = String.Empty
        Dim strSubject As String = String.Empty
        Dim strDescription As String = String.Empty
        Dim strDateEntered As String = String.Empty
        Dim strRequestorName As String = String.Empty
        Dim strRequestorEmail As String = String.Empty

        Dim intQueueID As Integer = 0
        Dim intCallCloseTemplateID As Integer = 0

        ' 0 means no bulk action was requested.
        If intBulkClose = 0 Then Exit Sub

        strSQL = "SELECT DISTINCT tbl_Calls.CallID, tbl_Calls.CallPID, tbl_Calls.CallStatusID, CallStatusTitle, tbl_Calls.Subject, DateEntered, CONVERT(nvarchar(MAX), FirstName + ' ' + LastName) As PRequestorName, Email As PRequestorEmail "
        strSQL = strSQL & "FROM tbl_Calls with (NOLOCK) "
        strSQL = strSQL & "INNER JOIN tbl_CallStatus ON tbl_CallStatus.CallStatusID = tbl_Calls.CallStatusID "
        strSQL = strSQL & " WHERE tbl_Calls.CallID = " & intBulkClose.ToString
        Dim dbApp As New SqlDatabase(strConnect)
        Dim rdo As SqlDataReader = dbApp.ExecuteReader(CommandType.Text, strSQL)
        If rdo.Read Then
            If Not IsDBNull(rdo("CallPID")) Then intCallPID = rdo("CallPID")
            If Not IsDBNull(rdo("CallStatusID")) Then intCallStatusID = rdo("CallStatusID")
            If Not IsDBNull(rdo("CallStatusTitle")) Then strCallStatus = rdo("CallStatusTitle")
            If Not IsDBNull(rdo("Subject")) Then strSubject = rdo("Subject")
            If Not IsDBNull(rdo("DateEntered")) Then strDateEntered = oDateFormatTools.DisplayShortFormat(rdo("DateEntered"), True)
            If Not IsDBNull(rdo("PRequestorName")) Then strRequestorName = rdo("PRequestorName")
            If Not IsDBNull(rdo("PRequestorEmail")) Then strRequestorEmail = rdo("PRequestorEmail")
        End If
        rdo.Close()
        rdo = Nothing

        ' Only a parentless seed starts a bulk run; otherwise the else branch reports the seed as
        ' needing an individual update.
        If intCallPID = 0 Then
            Dim objActions As New ActionDetails
            objActions.ConnectionString = strConnect
            Dim objMailUtil As New MailUtil
            objMailUtil.ConnectionString = strConnect
            Dim strContext As String = String.Empty
            Dim intSysReplication As Object
            Dim intSiteID As Object
            Dim strActionUIDs As String = String.Empty
            Dim strSQL2 As String = String.Empty

            intSysReplication = CInt(2 ^ intSiteID)

            hdnBulkClose.Value = ""
            strSQL = "SELECT tbl_Calls.QueueID, tbl_Calls.CallID, tbl_Calls.CallPID, tbl_Calls.Subject, tbl_Calls.Description, tbl_Calls.DateEntered"
            strSQL = strSQL & " FROM tbl_Calls with (NOLOCK) "
            strSQL = strSQL & " WHERE tbl_Calls.CallStatusID = " & intCallStatusID.ToString
            strSQL = strSQL & " And CONVERT(nvarchar(10), tbl_Calls.DateEntered, 111) = @DateEntered "
            strSQL = strSQL & " AND tbl_Calls.Subject LIKE '%' + @Subject + '%'"
            strSQL = strSQL & " AND CONVERT(nvarchar(MAX), FirstName + ' ' + LastName) LIKE @RequestorName"
            strSQL = strSQL & " AND Email LIKE @RequestorEmail"
            strSQL = strSQL & " ORDER BY CallPID DESC"
            Dim dbCommand As DbCommand = dbApp.GetSqlStringCommand(strSQL)
            ' The seed's short display date is converted back with CorrectFormat to match the
            ' style-111 text in the query.
            dbApp.AddInParameter(dbCommand, "DateEntered", SqlDbType.NVarChar, oDateFormatTools.CorrectFormat(strDateEntered, True))
            dbApp.AddInParameter(dbCommand, "Subject", SqlDbType.NVarChar, strSubject)
            dbApp.AddInParameter(dbCommand, "RequestorName", SqlDbType.NVarChar, strRequestorName)
            dbApp.AddInParameter(dbCommand, "RequestorEmail", SqlDbType.NVarChar, strRequestorEmail)
            rdo = dbApp.ExecuteReader(dbCommand)
            While rdo.Read
                ' The queue id is kept per row because both the membership check and the close
                ' template depend on it.
                intQueueID = rdo("QueueID")
                intBulkClose = rdo("CallID")
                If Not oSecurityCheck.IsQueueMember(intQueueID) Then Continue While
                If Not IsDBNull(rdo("CallPID")) Then
                    intCallPID = rdo("CallPID")
                Else
                    intCallPID = 0
                End If
                strSubject = rdo("Subject")
                strDescription = rdo("Description")
                strDateEntered = oDateFormatTools.DisplayFormat(rdo("DateEntered"), True)

                ' Whole-id matching against strActionUIDs works as in MarkBulkDead, so parents met
                ' earlier through their children are not closed.
                If intCallPID = 0 And (InStr(";" & strActionUIDs, ";" & intBulkClose.ToString & ";", CompareMethod.Text) = 0) Then
                    strSQL2 = "UPDATE tbl_Calls Set "
                    strSQL2 = strSQL2 & "SysReplication = " & intSysReplication.ToString & ", "
                    strSQL2 = strSQL2 & "CallStatusID = 3, "
                    strSQL2 = strSQL2 & "Closed = '" & Format(Now(), "yyyy/MM/dd HH:mm:ss") & "', "
                    strSQL2 = strSQL2 & "PerformedOn = '" & Format(Now(), "yyyy/MM/dd HH:mm:ss") & "', "
                    strSQL2 = strSQL2 & "ResUserID = " & oSecurityCheck.UserID & "WHERE CallID = " & intBulkClose.ToString
                    dbApp.ExecuteNonQuery(CommandType.Text, strSQL2)

                    ' GetQueueDetails supplies the close template id for this row's queue.
                    Dim objQueueDetails As New QueueDetails
                    objQueueDetails.ConnectionString() = strConnect
                    objQueueDetails.QueueID = intQueueID
                    If objQueueDetails.GetQueueDetails Then
                        intCallCloseTemplateID = objQueueDetails.CallCloseTemplateID
                    End If
                    objQueueDetails = Nothing

                    ' GetCallDetails loads this call so ParseMailText can fill the template from
                    ' it.
                    objMailUtil.GetCallDetails(intBulkClose)
                    Dim objCallUpdateTemplateDetails As New CallUpdateTemplateDetails
                    objCallUpdateTemplateDetails.ConnectionString = strConnect
                    objCallUpdateTemplateDetails.TemplateID = intCallCloseTemplateID
                    If objCallUpdateTemplateDetails.GetCallUpdateTemplateDetails Then
                        ' A template subject replaces the call subject unless it is exactly
                        ' [IGNORE] or empty; the template body replaces the description unless it
                        ' contains [IGNORE] anywhere, ignoring case.
                        If objCallUpdateTemplateDetails.Subject <> "[IGNORE]" And objCallUpdateTemplateDetails.Subject <> "" Then
                            strSubject = objMailUtil.ParseMailText(objCallUpdateTemplateDetails.Subject, intRegion, False)
                        End If
                        If (InStr(objCallUpdateTemplateDetails.Body, "[IGNORE]", CompareMethod.Text) = 0) And objCallUpdateTemplateDetails.Body <> "" Then
                            strDescription = objMailUtil.ParseMailText(objCallUpdateTemplateDetails.Body, intRegion, True)
                        End If
                    End If
                    objCallUpdateTemplateDetails = Nothing

                    strContext = oGlobalSettings.SysLabels("SysLabel1") & " Status changed from " & strCallStatus & " to " & oGlobalSettings.SysCallStatus(3) & " via Bulk " & oGlobalSettings.SysCallStatus(3) & "."
                    ' The audit entry carries the subject and description after any template
                    ' substitution.
                    objActions.Update_AuditLog(intBulkClose, 0, intSiteID, 17, oSecurityCheck.UserID, strContext, "", "", "", "", strSubject, strDescription, "", 0, 0, 1, 1, strGeoLocation)
                    hdnBulkClose.Value = hdnBulkClose.Value & oGlobalSettings.SysLabels("SysLabel2") & ": " & intBulkClose.ToString & "<br />"
                    hdnBulkClose.Value = hdnBulkClose.Value & "Status: " & strCallStatus & "<br />"
                    hdnBulkClose.Value = hdnBulkClose.Value & "Subject: " & Server.HtmlEncode(strSubject) & "<br />"
                    hdnBulkClose.Value = hdnBulkClose.Value & "Logged Date: " & strDateEntered & "<br /><br />"
                Else
                    ' A row that is not closed records its own id and its parent id, each only
                    ' once and only when positive.
                    If (InStr(";" & strActionUIDs, ";" & intBulkClose.ToString & ";", CompareMethod.Text) = 0) And intBulkClose > 0 Then strActionUIDs = strActionUIDs & intBulkClose.ToString & ";"
                    If (InStr(";" & strActionUIDs, ";" & intCallPID.ToString & ";", CompareMethod.Text) = 0) And intCallPID > 0 Then strActionUIDs = strActionUIDs & intCallPID.ToString & ";"
                End If
            End While
            rdo.Close()
            rdo = Nothing

            ' The heading is prepended after the loop, and blocked ids are listed one per line.
            If hdnBulkClose.Value <> "" Or strActionUIDs <> "" Then
                hdnBulkClose.Value = "<b>The " & oGlobalSettings.SysLabels("SysLabel21").ToLower & " below have successfully been '" & oGlobalSettings.SysCallStatus(3) & "'</b><br /><br />" & hdnBulkClose.Value
                If strActionUIDs <> "" Then
                    hdnBulkClose.Value = hdnBulkClose.Value & "<br /><br />The " & oGlobalSettings.SysLabels("SysLabel2").ToLower & " below cannot be '" & oGlobalSettings.SysCallStatus(3) & "', as they have dependency records. You must '" & oGlobalSettings.SysCallStatus(3) & "' them individually."
                    hdnBulkClose.Value = hdnBulkClose.Value & "<br />" & Replace(strActionUIDs, ";", "<br />", 1, -1, CompareMethod.Text) & "<br />"
                End If
            End If

        Else
            ' A seed with a parent closes nothing and reports only its own id.
            hdnBulkClose.Value = oGlobalSettings.SysLabels("SysLabel2") & " " & intBulkClose.ToString & " has dependency records. Can only be '" & oGlobalSettings.SysCallStatus(3) & "' individually."
        End If

    End Sub

    ''' <summary>
    ''' Formats one grid row and ignores header, footer and other item types. It reads the row's
    ''' DataRowView, wires click, double-click and context-menu handlers that pass the CallID, and
    ''' shows each icon only when its count or flag is nonzero, hiding it on zero or NULL. It also
    ''' sets the due-date text and the row's background colour from the alert levels.
    ''' </summary>
    Sub CheckCall(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
        Dim intPriorityID As Integer = 0
        Dim dtmDueDate As New DateTime
        Dim dtmDateEntered As New DateTime
        Dim intCharMark As Integer = 0
        Dim strFirstNames As String = String.Empty
        Dim strSurnames As String = String.Empty
        Dim intQueueID As Integer = 0
        Dim intCallID As Integer = 0
        Dim intCallStatusID As Integer = 0
        Dim intActiveActions As Integer = 0
        Dim intAlertTimeframe As Integer = 0
        Dim intActualTimeframe As Integer = 0
        Dim objLabel As Label
        Dim objImage As Image
        Dim blnHasChildren As Boolean = False
        Dim blnHasLinks As Boolean = False
        Dim intNumChildren As Integer = 0
        Dim intNumLinks As Integer = 0
        Dim strCallStatusTitle As String = String.Empty
        Dim strSubject As String = String.Empty

        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            Dim objDataView As DataRowView = objArgs.Item.DataItem
            Dim strAlert As String = String.Empty
            Dim strCreated As String = String.Empty
            Dim strDesc As String = ""
            Dim intColour As Integer = 0
            Dim intPercentage As Integer = 0
            Dim intSoFar As Integer = 0
            ' Each client handler receives the call id as a quoted string.
            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & objArgs.Item.DataItem("CallID") & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & objArgs.Item.DataItem("CallID") & "');"
            objArgs.Item.Attributes("oncontextmenu") = "goContext(this, '" & objArgs.Item.DataItem("CallID") & "'); return false;"

            strSubject = String.Empty
            strDesc = String.Empty

            objImage = objArgs.Item.FindControl("imgLocked")
            ' The lock icon appears only for a nonzero CallLocked; clicking it calls cmdUnlockCall
            ' for the call, and its tooltip is built from the locker's first and last name when
            ' present.
            If Not IsDBNull(objDataView("CallLocked")) Then
                If CInt(objDataView("CallLocked")) <> 0 Then
                    objImage.ImageUrl = "images/lock1.png"
                    objImage.Attributes.Add("onclick", "cmdUnlockCall('" & objArgs.Item.DataItem("CallID") & "');")
                    If Not IsDBNull(objDataView("LOCKFN")) Then
                        objImage.AlternateText = objDataView("LOCKFN")
                        objImage.Attributes.Add("title", objDataView("LOCKFN"))
                    End If
                    If Not IsDBNull(objDataView("LOCKLN")) Then
                        objImage.AlternateText = objImage.AlternateText & " " & objDataView("LOCKLN")
                        objImage.Attributes.Add("title", objImage.AlternateText)
                    End If
                Else
                    objImage.Visible = False
                End If
            Else
                objImage.Visible = False
            End If

            'EMAIL UPDATE
            objImage = objArgs.Item.FindControl("imgEmailUpdate")
            ' The email icon shows the NumEmails count in its text and tooltip.
            If Not IsDBNull(objDataView("NumEmails")) Then
                If CInt(objDataView("NumEmails")) <> 0 Then
                    objImage.ImageUrl = "images/email1.png"
                    objImage.AlternateText = "Email Update (" & objDataView("NumEmails") & ")"
                    objImage.Attributes.Add("title", "Email Update" & " " & "(" & objDataView("NumEmails") & ")")
                Else
                    objImage.Visible = False

                End If
            Else
                objImage.Visible = False
            End If

            'CHILD CALLS
            objImage = objArgs.Item.FindControl("imgChildCalls")
            blnHasChildren = False
            intNumChildren = 0
            ' The child and link icons show their counts in their text; a zero or NULL count hides
            ' them.
            If Not IsDBNull(objDataView("NumChildCalls")) Then
                If CInt(objDataView("NumChildCalls")) > 0 Then
                    blnHasChildren = True
                    intNumChildren = objDataView("NumChildCalls")
                End If
            End If
            If blnHasChildren Then
                objImage.ImageUrl = "images/pchild.png"
                objImage.AlternateText = "Children (" & intNumChildren.ToString & ")"
                objImage.Attributes.Add("title", "Children" & " " & "(" & intNumChildren.ToString & ")")
            Else
                objImage.Visible = False
            End If

            'LINKED CALLS
            objImage = objArgs.Item.FindControl("imgLinkCalls")
            blnHasLinks = False
            intNumLinks = 0
            If Not IsDBNull(objDataView("NumLinkCalls")) Then
                If CInt(objDataView("NumLinkCalls")) > 0 Then
                    blnHasLinks = True
                    intNumLinks = objDataView("NumLinkCalls")
                End If
            End If
            If blnHasLinks Then
                objImage.ImageUrl = "images/link.png"
                objImage.AlternateText = "Links (" & intNumLinks.ToString & ")"
                objImage.Attributes.Add("title", "Links" & " " & "(" & intNumLinks.ToString & ")")
            Else
                objImage.Visible = False
            End If

            If Not IsDBNull(objDataView("CallPID")) Then
                If CInt(objDataView("CallPID")) <> 0 Then
                    blnHasLinks = True
                End If
            End If

            'Get Queue ID
            If Not IsDBNull(objDataView("QueueID")) Then
                intQueueID = objDataView("QueueID")
            Else
                intQueueID = 0
            End If

            'Get Call Status ID
            If Not IsDBNull(objDataView("CallStatusID")) Then
                intCallStatusID = objDataView("CallStatusID")
            Else
                intCallStatusID = 0
            End If

            'Get Call Status
            If Not IsDBNull(objDataView("CallStatusTitle")) Then
                strCallStatusTitle = objDataView("CallStatusTitle")
            Else
                strCallStatusTitle = ""
            End If

            'Get Call ID
            If Not IsDBNull(objDataView("CallID")) Then
                intCallID = objDataView("CallID")
            Else
                intCallID = 0
            End If

            objLabel = objArgs.Item.FindControl("callid")
            objLabel.Text = intCallID.ToString

            'Get Num Active Actions
            intActiveActions = 0
            If Not IsDBNull(objDataView("ActiveActions")) Then
                intActiveActions = objDataView("ActiveActions")
            End If

            ' The task icon uses one image when the call has no active actions and another when at
            ' least one is active, and the tooltip shows the total NumActions.
            objImage = objArgs.Item.FindControl("imgActions")
            If Not IsDBNull(objDataView("NumActions")) Then
                If CInt(objDataView("NumActions")) <> 0 Then
                    If intActiveActions = 0 Then
                        objImage.ImageUrl = "images/task2.png"
                    Else
                        objImage.ImageUrl = "images/task1.png"
                    End If
                    objImage.AlternateText = "Tasks" & " " & "(" & objDataView("NumActions") & ")"
                    objImage.Attributes.Add("title", "Tasks" & " " & "(" & objDataView("NumActions") & ")")
                Else
                    objImage.Visible = False
                End If
            Else
                objImage.Visible = False
            End If

            objImage = objArgs.Item.FindControl("imgAttachment")
            If Not IsDBNull(objDataView("NumAtt")) Then
                If CInt(objDataView("NumAtt")) <> 0 Then
                    objImage.ImageUrl = "images/attachments.png"
                    objImage.AlternateText = "Attachments" & " " & "(" & objDataView("NumAtt") & ")"
                    objImage.Attributes.Add("title", "Attachments" & " " & "(" & objDataView("NumAtt") & ")")
                Else
                    objImage.Visible = False
                End If
            Else
                objImage.Visible = False
            End If

            Dim strPriorityNum As String = ""
            Dim strPriorityText As String = ""
            ' The priority cell shows the number alone, or the number followed by the label when
            ' blnShowPriorityLabel is on; for example priority 2 with label X gives "2 X" or "2",
            ' and the label becomes the tooltip either way. A NULL priority leaves the cell empty.
            objLabel = objArgs.Item.FindControl("priority")
            If Not IsDBNull(objDataView("PriorityID")) Then
                intPriorityID = objDataView("PriorityID")
                strPriorityNum = intPriorityID.ToString

                If Not IsDBNull(objDataView("PriorityLabel")) Then
                    If CType(objDataView("PriorityLabel"), String).Trim <> "" Then
                        strPriorityText = objDataView("PriorityLabel")
                    End If
                End If
            End If
            If strPriorityText <> "" Then
                If blnShowPriorityLabel Then
                    objLabel.Text = strPriorityNum & " " & strPriorityText
                Else
                    objLabel.Text = strPriorityNum
                End If
                objLabel.ToolTip = strPriorityText
            Else
                objLabel.Text = strPriorityNum
            End If

            objLabel = objArgs.Item.FindControl("callDesc")
            If Not IsDBNull(objDataView("Subject")) Then strSubject = objDataView("Subject")
            intCharMark = 500
            If Len(strDesc) > intCharMark Then
                While Len(strDesc) <= intCharMark AndAlso Mid(strDesc, intCharMark, 1) <> " "
                    intCharMark = intCharMark + 1
                End While
                strDesc = Mid(strDesc, 1, intCharMark) & vbCrLf & vbCrLf & "more..."
            End If
            ' The subject is HTML-encoded before display.
            objLabel.Text = Server.HtmlEncode(strSubject)

            objLabel = objArgs.Item.FindControl("dateEntered")
            If Not IsDBNull(objDataView("DateEntered")) Then
                dtmDateEntered = objDataView("DateEntered")
                ' Only the first space becomes a line break, which puts the date and the time on
                ' separate lines.
                strCreated = Replace(oDateFormatTools.DisplayFormat(dtmDateEntered, True), " ", "<br />", 1, 1, CompareMethod.Text)
                objLabel.Text = strCreated
            End If

            objLabel = objArgs.Item.FindControl("alert")
            If Not IsDBNull(objDataView("DueDate")) Then
                dtmDueDate = objDataView("DueDate")
                strAlert = Replace(oDateFormatTools.DisplayFormat(objDataView("DueDate"), True), " ", "<br />", 1, 1)
                intColour = 0
                ' Calls in status 3, 6 or 8 get no alert colour.
                If intCallStatusID <> 3 And intCallStatusID <> 6 And intCallStatusID <> 8 Then
                    ' In this view the levels are loaded for this row's queue and cleared again
                    ' below, so one row's levels never carry over to the next.
                    If blnMyCasesView Then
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
                    ' Levels are tested from 10 down to 1 and each hit overwrites intColour, so
                    ' the lowest matching level wins; with units 0, a call due in 30 minutes
                    ' against level 1 at 60 and level 2 at 15 matches only level 1.
                    intCharMark = 10
                    While intCharMark >= 1
                        If IsNumeric(strAlerts(intCharMark, 1)) And strAlerts(intCharMark, 2) <> "" Then
                            intAlertTimeframe = strAlerts(intCharMark, 1)
                            Select Case intAlertUnits
                                Case 0
                                    If DateDiff(DateInterval.Minute, Date.Now, dtmDueDate) < intAlertTimeframe Then
                                        intColour = intCharMark
                                    End If
                                Case 1
                                    ' Units 1 measures the share of the entered-to-due span
                                    ' already used: a call entered 100 minutes before its due time
                                    ' and now 80 minutes old is at 80%, which passes a threshold
                                    ' of 75. A zero-length span stays at 0%.
                                    intActualTimeframe = DateDiff(DateInterval.Minute, dtmDateEntered, dtmDueDate)
                                    intSoFar = DateDiff(DateInterval.Minute, dtmDateEntered, System.DateTime.Now)
                                    intPercentage = 0
                                    If intActualTimeframe <> 0 Then intPercentage = Math.Abs((intSoFar / intActualTimeframe) * 100)
                                    If intPercentage > intAlertTimeframe Then intColour = intCharMark
                            End Select

                        End If
                        intCharMark = intCharMark - 1
                    End While
                    ' The colour is appended to any style already on the row.
                    If intColour <> 0 Then objArgs.Item.Attributes("style") = objArgs.Item.Attributes("style") & "background-color: " & strAlerts(intColour, 2) & ";"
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

                ' A past due date adds a red Overdue line unless the status is 3, 5 or 6; status 5
                ' instead strikes the date through and shows the status title in blue.
                If DateDiff(DateInterval.Minute, Date.Now, dtmDueDate) < 0 And intCallStatusID <> 3 And intCallStatusID <> 5 And intCallStatusID <> 6 Then
                    objLabel.Text = strAlert & "<br /><b><font color=""#FF0000"">Overdue</font></b>"
                ElseIf intCallStatusID = 5 Then
                    objLabel.Text = "<s>" & strAlert & "</s><br /><b><font color=""#0000FF"">" & strCallStatusTitle & "</font></b>"
                Else
                    objLabel.Text = strAlert
                End If
            End If

            ' Two lines: the CFN and CLN names, then the RFN and RLN names, each HTML-encoded; a
            ' line is bolded in strVIPColor when its matching username contains the VIP tag,
            ' ignoring case.
            objLabel = objArgs.Item.FindControl("requestors")
            strFirstNames = ""
            strSurnames = ""
            If Not IsDBNull(objDataView("CFN")) Then strFirstNames = strFirstNames & Server.HtmlEncode(CStr(objDataView("CFN")))
            If Not IsDBNull(objDataView("CLN")) Then strFirstNames = strFirstNames & "&nbsp;" & Server.HtmlEncode(CStr(objDataView("CLN")))
            If Not IsDBNull(objDataView("RFN")) Then strSurnames = strSurnames & Server.HtmlEncode(CStr(objDataView("RFN")))
            If Not IsDBNull(objDataView("RLN")) Then strSurnames = strSurnames & "&nbsp;" & Server.HtmlEncode(CStr(objDataView("RLN")))
            If Not IsDBNull(objDataView("CUsername")) Then
                If strVIPTag.Trim <> "" AndAlso InStr(CType(objDataView("CUsername"), String).Trim, strVIPTag.Trim, CompareMethod.Text) > 0 Then strFirstNames = "<FONT COLOR=""" & strVIPColor & """><b>" & strFirstNames & "</b></FONT>"
            End If
            If Not IsDBNull(objDataView("RUsername")) Then
                If strVIPTag.Trim <> "" AndAlso InStr(CType(objDataView("RUsername"), String).Trim, strVIPTag.Trim, CompareMethod.Text) > 0 Then strSurnames = "<FONT COLOR=""" & strVIPColor & """><b>" & strSurnames & "</b></FONT>"
            End If
            objLabel.Text = strFirstNames & "<br />" & strSurnames

            objLabel = objArgs.Item.FindControl("callStatus")
            If intCallStatusID = 1 Then 'Open
                objLabel.Text = "<b>" & strCallStatusTitle & "</b>"
            Else
                objLabel.Text = strCallStatusTitle
            End If

            ' The dead button is labelled with the status-6 title, and its click hands the call id
            ' and '12' to cmdGotoCall.
            If blnEnableDead And intCallStatusID <> 6 Then
                Dim objButton As Button = objArgs.Item.FindControl("btnDead")
                objButton.Text = oGlobalSettings.SysCallStatus(6)
                objButton.Attributes.Add("onclick", "cmdGotoCall('" & objArgs.Item.DataItem("CallID") & "', '12');")
            End If

        End If
    End Sub

    ''' <summary>
    ''' Fills lstStatus from tbl_CallStatus sorted by title, adds "Current" (0) at the top and, for
    ''' mode 1000, "All" (-1) above it, then selects the item whose value is intListValue. These two
    ''' values are the ones Show_Calls_By_Page maps to its status text. If no item matches, the list
    ''' keeps its default selection. Always returns True.
    ''' </summary>
    Function Set_Status(ByVal intListValue As Integer, ByVal intCustomMode As Integer) As Boolean
        Dim intListIndex As Integer = 0

        Dim dbApp As New SqlDatabase(strConnect)

        Dim rdo As DataSet = New DataSet
        strSQL = "SELECT CallStatusID, CallStatusTitle FROM tbl_CallStatus ORDER BY CallStatusTitle"
        rdo = dbApp.ExecuteDataSet(CommandType.Text, strSQL)
        lstStatus.DataSource = rdo.Tables(0).DefaultView
        lstStatus.DataValueField = "CallStatusID"
        lstStatus.DataTextField = "CallStatusTitle"
        lstStatus.DataBind()
        lstStatus.Items.Insert(0, New ListItem("Current", "0"))
        If intCustomMode = 1000 Then
            lstStatus.Items.Insert(0, New ListItem("All", "-1"))
        End If
        intListIndex = lstStatus.Items.IndexOf(lstStatus.Items.FindByValue(intListValue.ToString))
        If intListIndex <> -1 Then
            lstStatus.SelectedIndex = intListIndex
        End If
        rdo.Dispose()
        rdo = Nothing

        Return True
    End Function

End Class
