' Lists the logged-in user's calls in a paged, sortable grid, with a status list above it.
' Page_Load checks the session user and reads configuration. On the first request it takes status,
' sort and filters from the query string; on a postback it takes them, plus the page number, from
' hidden fields. It then calls Show_Calls_By_Page, which runs one of two stored procedures and
' rewrites the sortable column headers. CheckCall formats each data row from its bound
' DataRowView, and Set_Status rebuilds the status list last. Hidden fields carry status, sort,
' filters, page number and page count from one postback to the next.
Imports System.Web
Imports System.Web.HttpContext
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports AlreRen.belroLor.Library

Imports System.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Imports System.Configuration

Public Class calls
    Inherits System.Web.UI.Page

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents txtEmailClient As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtEmailClientTo As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtEmailClientSubject As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' txtCallStatusID and txtOrderByID are rewritten on every request and read back with CType on
    ''' postback, so they must hold integer text or the conversion throws.
    ''' </summary>
    Protected WithEvents txtCallStatusID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtOrderByID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtUnlockCallID As System.Web.UI.HtmlControls.HtmlInputHidden
	''' <summary>
	''' Page count from the previous render; on postback it caps the requested page before the new
	''' count is known.
	''' </summary>
	Protected WithEvents txtMaxPages As System.Web.UI.HtmlControls.HtmlInputHidden
	''' <summary>
	''' Step added to the current page number on postback; it is reset to 0 after each render, so a
	''' postback without a step stays on the same page.
	''' </summary>
	Protected WithEvents txtDir As System.Web.UI.HtmlControls.HtmlInputHidden
	''' <summary>
	''' The five filter fields keep the query-string filters across postbacks; they stay empty
	''' unless CustomFilter is 1.
	''' </summary>
	Protected WithEvents hdnFilter1 As System.Web.UI.HtmlControls.HtmlInputHidden
	Protected WithEvents hdnFilter2 As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnFilter3 As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnFilter4 As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnFilter5 As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents tblHeader As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents divStatus As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lstStatus As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents btnPrev As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents txtPageNum As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnNext As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents lblPageNum As System.Web.UI.WebControls.Label
    Protected WithEvents lblNumPages As System.Web.UI.WebControls.Label
    Protected WithEvents lblNumRecords As System.Web.UI.WebControls.Label
    Protected WithEvents dgCalls As System.Web.UI.WebControls.DataGrid
    Protected WithEvents ltSysMsg As System.Web.UI.WebControls.Literal

    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' These settings are read when the page object is created, before Page_Load, so a non-numeric
    ''' Region, AlertUnits or AllowSecondaryRequestor value fails the request at construction.
    ''' </summary>
    Dim strConnect As String = ConfigurationManager.ConnectionStrings("DSN").ConnectionString
    ''' <summary>
    ''' Selects one of the date formats in CheckCall; a value matching no enumRegion case gets the
    ''' day-first 12-hour format.
    ''' </summary>
    Dim intRegion As Integer = ConfigurationSettings.AppSettings("Region")
    ''' <summary>
    ''' 0 compares the minutes left before the due date with each alert threshold, and 1 compares
    ''' the percentage of the created-to-due span already used; any other value leaves rows
    ''' uncoloured.
    ''' </summary>
    Dim intAlertUnits As Int32 = ConfigurationSettings.AppSettings("AlertUnits")
    ''' <summary>
    ''' Only 1 sends AllowSecondaryRequestor = 1 to the standard procedure; every other value sends
    ''' 0.
    ''' </summary>
    Dim intAllowSecondaryRequestor As Int32 = ConfigurationSettings.AppSettings("AllowSecondaryRequestor")
    ''' <summary>
    ''' Passed to both procedures as AllowedQueues, and as NULL when empty.
    ''' </summary>
    Dim strAllowedQueues As String = ConfigurationSettings.AppSettings("AllowedQueues")
    Dim intMaxPages As Integer = 0
	''' <summary>
	''' Set from PageSize in Page_Load before Show_Calls_By_Page runs; intPageNum starts at 1 and is
	''' replaced on postback.
	''' </summary>
	Dim intPageSize As Integer = 0
	Dim intPageNum As Integer = 1
    ''' <summary>
    ''' Filled through the ByRef argument of Show_Calls_By_Page from the procedure's TotalRecords
    ''' output.
    ''' </summary>
    Dim intTotalRecords As Int32 = 0
    Dim intDirection As Integer = 0

    Public oUtils1 As New utils1
    Public oVisualAlerts As New VisualAlerts
    ''' <summary>
    ''' Rows 1 to 5 are the alert levels, column 1 the threshold text and column 2 the colour; index
    ''' 0 of each dimension is never used. It is refilled or cleared for each row that is checked
    ''' for alerts.
    ''' </summary>
    Dim strAlerts(5, 2) As String
    ''' <summary>
    ''' Set in Page_Load before Show_Calls_By_Page reads it to pick the stored procedure.
    ''' </summary>
    Dim blnCustomFilter As Boolean = False

    Dim oClientSecurityCheck As New ClientSecurityCheck
    Dim oClientDetails As New ClientDetails
    Public oGlobalSettings As New GlobalSettings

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
    ''' Runs on every request. The order matters: the session check comes first, then configuration,
    ''' then request state, then the grid query. The page count and labels depend on the record
    ''' total from that query, and the status list is bound last.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim strUserAliasEmail As String = String.Empty
        Dim strUserEmail As String = String.Empty

        Dim intCallStatusID As Integer = 0

        Dim intOrderByID As Integer = 0
        Dim intClientEmailClient As Integer = 0
        Dim strClientEmailClientTo As String = String.Empty
        Dim strClientEmailClientSubject As String = String.Empty

        Dim strFilter1 As String = ""
        Dim strFilter2 As String = ""
        Dim strFilter3 As String = ""
        Dim strFilter4 As String = ""
        Dim strFilter5 As String = ""

        'initialize class level vars for database connecstions 
        oClientDetails.ConnectionString = strConnect
        oUtils1.ConnectionString = strConnect
        oVisualAlerts.ConnectionString = strConnect

        'populate the common fields 
        If Me.oClientSecurityCheck.RunCheck Then
            'set a control to the logged in user 
            strUserEmail = CType(Me.Session("SYSTEM_USER"), AlreRen.belroLor.Library.ClientDetails).Email
            strUserAliasEmail = CType(Me.Session("SYSTEM_USER"), AlreRen.belroLor.Library.ClientDetails).AliasEmail

            ' Server.Transfer ends the current request, so a user with no email address, or one
            ' who fails the check, never reaches the grid.
            If strUserEmail = "" Then
                Me.Server.Transfer("logon1.aspx")
            End If
        Else
            Me.Server.Transfer("logon1.aspx")
        End If

        blnCustomFilter = False
        ' CustomFilter switches both the query-string filters and the stored procedure; only the
        ' numeric value 1 turns it on.
        If IsNumeric(ConfigurationManager.AppSettings("CustomFilter")) Then
            If ConfigurationManager.AppSettings("CustomFilter") = 1 Then
                blnCustomFilter = True
            End If
        End If

        ' Page size defaults to 10, and a numeric PageSize is clamped with values below 1 falling
        ' back to 10 rather than 1; e.g. 0 gives 10 and 500 gives 200.
        intPageSize = 10
		If IsNumeric(ConfigurationManager.AppSettings("PageSize")) Then
			intPageSize = ConfigurationManager.AppSettings("PageSize")
			If intPageSize < 1 Then
				intPageSize = 10
			End If
			If intPageSize > 200 Then
				intPageSize = 200
			End If
		End If
        
        'get some properties 
        If IsNumeric(ConfigurationManager.AppSettings("DesktopEmailClient")) Then
            ' Only a numeric 1 fills the client email fields; any other value leaves the address
            ' and subject empty and the flag 0.
            If ConfigurationManager.AppSettings("DesktopEmailClient") = 1 Then

                'set a value to enable client-side email function 
                intClientEmailClient = 1

                'set a valid email address to send to 
                strClientEmailClientTo = ConfigurationManager.AppSettings("MailTo")
                strClientEmailClientSubject = ConfigurationManager.AppSettings("MailSubject")
            Else
                intClientEmailClient = 0
            End If
        End If

        'set the default value 
        intCallStatusID = 0

        ' Sort ID 1 ascending is the default; a negative sort ID means descending, as
        ' Show_Calls_By_Page reads it.
        intOrderByID = 1
        intDirection = 0

        'try to get a valid call ID from the querystring 
        If Not Page.IsPostBack Then
            ' Non-numeric status or sort values in the query string keep the defaults of 0 and 1.
            If IsNumeric(Request.QueryString("callstatusid")) Then
                intCallStatusID = Request.QueryString("callstatusid")
            End If

            If IsNumeric(Request.QueryString("orderbyid")) Then
                intOrderByID = Request.QueryString("orderbyid")
            End If

            If blnCustomFilter Then
                strFilter1 = Request.QueryString("filter1")
                strFilter2 = Request.QueryString("filter2")
                strFilter3 = Request.QueryString("filter3")
                strFilter4 = Request.QueryString("filter4")
                strFilter5 = Request.QueryString("filter5")
            End If

        Else

            ' These hidden fields were written by the previous render of this page.
            intCallStatusID = CType(Me.txtCallStatusID.Value, Integer)
            intOrderByID = CType(Me.txtOrderByID.Value, Integer)
            intMaxPages = CType(Me.txtMaxPages.Value, Integer)

            strFilter1 = Me.hdnFilter1.Value
            strFilter2 = Me.hdnFilter2.Value
            strFilter3 = Me.hdnFilter3.Value
            strFilter4 = Me.hdnFilter4.Value
            strFilter5 = Me.hdnFilter5.Value

            If IsNumeric(Me.txtPageNum.Value) Then
                intPageNum = CType(Me.txtPageNum.Value, Integer)
            Else
                intPageNum = 1
            End If

            If IsNumeric(Me.txtDir.Value) Then
                intDirection = CType(Me.txtDir.Value, Integer)
            End If

            ' Apply the step, then clamp to 1 and to the old page count; e.g. page 3 with step 1
            ' and 3 pages gives 4, capped to 3.
            intPageNum = intPageNum + intDirection

            If intPageNum < 1 Then
                intPageNum = 1
            End If

            ' The page count of an empty list (0) does not hold the next list, e.g. after the status changes.
            If intMaxPages > 0 And intPageNum > intMaxPages Then
                intPageNum = intMaxPages
            End If

        End If

        'set hidden value 
        Me.txtCallStatusID.Value = intCallStatusID.ToString
        Me.txtOrderByID.Value = intOrderByID.ToString

        ' Filters are stored before the query, so the next postback reuses them even when the
        ' current list is empty.
        Me.hdnFilter1.Value = strFilter1
        Me.hdnFilter2.Value = strFilter2
        Me.hdnFilter3.Value = strFilter3
        Me.hdnFilter4.Value = strFilter4
        Me.hdnFilter5.Value = strFilter5

        'load calls 
        Me.Show_Calls_By_Page(strUserEmail, strUserAliasEmail, intCallStatusID, intOrderbyID, intPageNum, intPageSize, intTotalRecords, strFilter1, strFilter2, strFilter3, strFilter4, strFilter5)

        'set the max pages 
		intMaxPages = CType(Math.Ceiling(intTotalRecords / intPageSize), Integer)

		' intMaxPages above is computed with VB's / operator, which yields a Double, so Ceiling
		' rounds a partial page up: 23 records at 10 per page gives 2.3, so 3 pages, and 0 records
		' gives 0.
		Me.txtPageNum.Value = intPageNum.ToString
		Me.txtMaxPages.Value = intMaxPages.ToString
        Me.txtDir.Value = "0"

        'set a message 
        If intMaxPages = 0 Then
            ' An empty result shows page 0 of 0; the second write of txtPageNum below then stores
            ' 0, which the next postback clamps to 1.
            intPageNum = 0
            Me.ltSysMsg.Text = "<br>&nbsp;<b>No Records To Display</b>"
            Me.dgCalls.Visible = False
        Else
            ' The message and the hidden grid of an empty list are kept in view state: undo them.
            Me.ltSysMsg.Text = ""
            Me.dgCalls.Visible = True
        End If

        Me.txtEmailClient.Value = intClientEmailClient.ToString
        Me.txtEmailClientTo.Value = strClientEmailClientTo
        Me.txtEmailClientSubject.Value = strClientEmailClientSubject

        Me.lblPageNum.Text = intPageNum.ToString
        Me.lblNumPages.Text = intMaxPages.ToString
        Me.lblNumRecords.Text = intTotalRecords.ToString
        ' Written again after the empty-list branch so the hidden page number matches the label,
        ' which is 0 when there are no records.
        Me.txtPageNum.Value = intPageNum.ToString
        Me.txtMaxPages.Value = intMaxPages.ToString
        Me.txtDir.Value = "0"

        'bind grid to datasource or whatever 
        Page.DataBind()

        ' Set_Status runs after Page.DataBind; binding the list earlier would let the page-wide
        ' bind rebuild its items from the data source and drop the inserted Current entry and the
        ' selection.
        Me.Set_Status(intCallStatusID)

    End Sub

#Region "methods"

    ''' <summary>
    ''' Builds the parameters for one of two paged stored procedures and binds the first result
    ''' table to dgCalls. It returns the full match count through intTotalRecords, then rewrites the
    ''' header links so the current sort column toggles direction.
    ''' </summary>
    Function Show_Calls_By_Page(ByVal strPrimaryEmail As String, ByVal strAliasEmail As String, ByVal intCallStatusID As Integer, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer, ByVal strFilter1 As String, ByVal strFilter2 As String, ByVal strFilter3 As String, ByVal strFilter4 As String, ByVal strFilter5 As String) As Boolean

        Dim adoCommand As System.Data.Common.DbCommand
        Dim adoDatabase As Sql.SqlDatabase
        Dim ds As DataSet

        Dim intCtr As Integer = 0
        Dim intCurrentCol As Integer = 0
        Dim intHeaderIDs(15) As Integer

        'initialize 
        adoDatabase = New SqlDatabase(strConnect)
        ds = New DataSet

        ' The standard procedure filters by the user's primary and alias email and the
        ' secondary-requestor setting; the custom-filter procedure takes the five filters instead
        ' and no email.
        If Not blnCustomFilter Then
            'build command object 
            adoCommand = adoDatabase.GetStoredProcCommand("sp_Get_Client_Calls_By_Page")

            adoDatabase.AddInParameter(adoCommand, "PrimaryEmail", SqlDbType.NVarChar, Replace(strPrimaryEmail, Chr(39), Chr(39) + Chr(39)))

            ' An empty alias is sent as NULL rather than as an empty string.
            If strAliasEmail = "" Then
                adoDatabase.AddInParameter(adoCommand, "AliasEmail", SqlDbType.NVarChar, System.DBNull.Value)
            Else
                adoDatabase.AddInParameter(adoCommand, "AliasEmail", SqlDbType.NVarChar, Replace(strAliasEmail, Chr(39), Chr(39) + Chr(39)))
            End If

            If intAllowSecondaryRequestor = 1 Then
                adoDatabase.AddInParameter(adoCommand, "AllowSecondaryRequestor", SqlDbType.Int, 1)
            Else
                adoDatabase.AddInParameter(adoCommand, "AllowSecondaryRequestor", SqlDbType.Int, 0)
            End If

            If strAllowedQueues = "" Then
                adoDatabase.AddInParameter(adoCommand, "AllowedQueues", SqlDbType.NVarChar, System.DBNull.Value)
            Else
                adoDatabase.AddInParameter(adoCommand, "AllowedQueues", SqlDbType.NVarChar, strAllowedQueues)
            End If

            ' Status 0, the Current entry of the status list, is sent as 100.
            If intCallStatusID <> 0 Then
                adoDatabase.AddInParameter(adoCommand, "ReqStatusID", SqlDbType.Int, intCallStatusID)
            Else
                adoDatabase.AddInParameter(adoCommand, "ReqStatusID", SqlDbType.Int, 100)
            End If

            ' The sign of intOrderByID carries the direction: -3 sends SortBy 3 with SortOrder 1,
            ' 3 sends SortOrder 0, and 0 gives SortBy 0 with SortOrder 1.
            adoDatabase.AddInParameter(adoCommand, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))

            If intOrderByID > 0 Then
                adoDatabase.AddInParameter(adoCommand, "SortOrder", SqlDbType.Int, 0)
            Else
                adoDatabase.AddInParameter(adoCommand, "SortOrder", SqlDbType.Int, 1)
            End If

            adoDatabase.AddInParameter(adoCommand, "CurrentPage", SqlDbType.Int, intPageNum)
            adoDatabase.AddInParameter(adoCommand, "PageSize", SqlDbType.Int, intPageSize)
            ' TotalRecords is an output parameter holding the full match count, not just the rows
            ' of this page.
            adoDatabase.AddOutParameter(adoCommand, "TotalRecords", SqlDbType.Int, 4)

        Else
            'build command object 
            adoCommand = adoDatabase.GetStoredProcCommand("sp_Get_Client_Calls_Custom_Filter_By_Page")

            ' Each empty filter is sent as NULL; a non-empty one is passed as given.
            If strFilter1 = "" Then
                adoDatabase.AddInParameter(adoCommand, "Filter1", SqlDbType.NVarChar, System.DBNull.Value)
            Else
                adoDatabase.AddInParameter(adoCommand, "Filter1", SqlDbType.NVarChar, strFilter1)
            End If

            If strFilter2 = "" Then
                adoDatabase.AddInParameter(adoCommand, "Filter2", SqlDbType.NVarChar, System.DBNull.Value)
            Else
                adoDatabase.AddInParameter(adoCommand, "Filter2", SqlDbType.NVarChar, strFilter2)
            End If

            If strFilter3 = "" Then
                adoDatabase.AddInParameter(adoCommand, "Filter3", SqlDbType.NVarChar, System.DBNull.Value)
            Else
                adoDatabase.AddInParameter(adoCommand, "Filter3", SqlDbType.NVarChar, strFilter3)
            End If

            If strFilter4 = "" Then
                adoDatabase.AddInParameter(adoCommand, "Filter4", SqlDbType.NVarChar, System.DBNull.Value)
            Else
                adoDatabase.AddInParameter(adoCommand, "Filter4", SqlDbType.NVarChar, strFilter4)
            End If

            If strFilter5 = "" Then
                adoDatabase.AddInParameter(adoCommand, "Filter5", SqlDbType.NVarChar, System.DBNull.Value)
            Else
                adoDatabase.AddInParameter(adoCommand, "Filter5", SqlDbType.NVarChar, strFilter5)
            End If

            If strAllowedQueues = "" Then
                adoDatabase.AddInParameter(adoCommand, "AllowedQueues", SqlDbType.NVarChar, System.DBNull.Value)
            Else
                adoDatabase.AddInParameter(adoCommand, "AllowedQueues", SqlDbType.NVarChar, strAllowedQueues)
            End If

            If intCallStatusID <> 0 Then
                adoDatabase.AddInParameter(adoCommand, "ReqStatusID", SqlDbType.Int, intCallStatusID)
            Else
                adoDatabase.AddInParameter(adoCommand, "ReqStatusID", SqlDbType.Int, 100)
            End If

            adoDatabase.AddInParameter(adoCommand, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))

            If intOrderByID > 0 Then
                adoDatabase.AddInParameter(adoCommand, "SortOrder", SqlDbType.Int, 0)
            Else
                adoDatabase.AddInParameter(adoCommand, "SortOrder", SqlDbType.Int, 1)
            End If

            adoDatabase.AddInParameter(adoCommand, "CurrentPage", SqlDbType.Int, intPageNum)
            adoDatabase.AddInParameter(adoCommand, "PageSize", SqlDbType.Int, intPageSize)
            adoDatabase.AddOutParameter(adoCommand, "TotalRecords", SqlDbType.Int, 4)
        End If


        'pass back a populated dataset 
        ds = adoDatabase.ExecuteDataSet(adoCommand)

        ' Read after ExecuteDataSet has filled the set, since SQL Server returns output parameter
        ' values only once the results have been consumed.
        intTotalRecords = adoDatabase.GetParameterValue(adoCommand, "TotalRecords")

        ' Only the first result table is shown.
        Me.dgCalls.DataSource = ds.Tables(0).DefaultView
        Me.dgCalls.DataBind()

        'populate header linkages 
        For intCtr = 1 To 15
            ' The header of the current sort column gets the negated sort ID, so clicking it
            ' reverses the order: sorted by 3, header 3 links -3; sorted by -3, it links 3. Every
            ' other header links its own positive ID.
            If intCtr = Math.Abs(intOrderByID) Then
                'current sort order 
                intHeaderIDs(intCtr) = intOrderByID * -1
            Else
                intHeaderIDs(intCtr) = intCtr
            End If
        Next

        'now write out the column headers 
        Me.dgCalls.Columns(2).HeaderText = Me.oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intHeaderIDs(1).ToString & ");' title='Click to sort'>" & Me.oGlobalSettings.SysLabels("SysLabel2") & "</a>")
        Me.dgCalls.Columns(3).HeaderText = Me.oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intHeaderIDs(2).ToString + ");' title='Click to sort'>Status</a>")
        Me.dgCalls.Columns(4).HeaderText = Me.oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intHeaderIDs(3).ToString & ");' title='Click to sort'>" & Me.oGlobalSettings.SysLabels("SysLabel11") & "</a>")
        Me.dgCalls.Columns(5).HeaderText = Me.oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intHeaderIDs(4).ToString + ");' title='Click to sort'>Due Date</a>")
		Me.dgCalls.Columns(6).HeaderText = Me.oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intHeaderIDs(5).ToString + ");' title='Click to sort'>Requestor(s)</a>")
        Me.dgCalls.Columns(7).HeaderText = Me.oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intHeaderIDs(6).ToString & ");' title='Click to sort'>" & Me.oGlobalSettings.SysLabels("SysLabel3") & "</a>")
        Me.dgCalls.Columns(8).HeaderText = Me.oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intHeaderIDs(7).ToString & ");' title='Click to sort'>" & Me.oGlobalSettings.SysLabels("SysLabel20") & "</a>")
        Me.dgCalls.Columns(9).HeaderText = Me.oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intHeaderIDs(8).ToString & ");' title='Click to sort'>" & Me.oGlobalSettings.SysLabels("SysLabel9") & "</a>")
        Me.dgCalls.Columns(10).HeaderText = Me.oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intHeaderIDs(11).ToString & ");' title='Click to sort'>" & Me.oGlobalSettings.SysLabels("SysLabel12") & "</a>")
        Me.dgCalls.Columns(11).HeaderText = Me.oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intHeaderIDs(12).ToString & ");' title='Click to sort'>" & Me.oGlobalSettings.SysLabels("SysLabel13") & "</a>")
        Me.dgCalls.Columns(12).HeaderText = Me.oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intHeaderIDs(13).ToString & ");' title='Click to sort'>" & Me.oGlobalSettings.SysLabels("SysLabel14") & "</a>")
        Me.dgCalls.Columns(13).HeaderText = Me.oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intHeaderIDs(9).ToString + ");' title='Click to sort'>Logged By</a>")
		Me.dgCalls.Columns(14).HeaderText = Me.oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" + intHeaderIDs(10).ToString + ");' title='Click to sort'>Logged</a>")

        'reset 
        adoCommand.Dispose()
        adoCommand = Nothing

        ds.Dispose()
        ds = Nothing

        adoDatabase = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Handles one grid item, acting only on data rows (Item and AlternatingItem) so header, footer
    ''' and pager rows are left alone. It wires the click handlers, shows or hides the attachment
    ''' icon, formats the dates, colours the row by alert level and marks overdue or status-5 due
    ''' dates.
    ''' </summary>
    Sub CheckCall(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)

        'if we are dealing with a table row 
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            Dim dtrSource As System.Data.DataRowView
            Dim dtmDueDate As DateTime
            Dim dtmDateCreated As DateTime

            Dim strDueDate As String = String.Empty
            Dim strLogDate As String = String.Empty
            Dim strAuditLog As String = String.Empty
            Dim strCustomerSubjectNotFriendly As String
            Dim strDescription As String = String.Empty
            Dim intLen As Integer
            Dim intSevDateDiff As Integer
            Dim intNowDateDiff As Integer
            Dim intAlertDateDiff As Integer
            Dim intCtr As Integer
            Dim intCrossVal As Integer
            Dim intCallStatusID As Integer
            Dim intGetAlert As Integer

            Dim strCallStatusTitle As String
            Dim objTD As HtmlControls.HtmlAnchor
            Dim objImage As WebControls.Image
            Dim objLabel As WebControls.Label

            'assign a handy pointer 
            dtrSource = CType(objArgs.Item.DataItem, DataRowView)

            'reset some local vars 
            intLen = 0
            intCrossVal = 0
            intGetAlert = 0
            intSevDateDiff = 0
            intNowDateDiff = 0
            intAlertDateDiff = 0
            intCallStatusID = 0
            intCtr = 0

            strCallStatusTitle = String.Empty
            strCustomerSubjectNotFriendly = String.Empty

            'populate some standard attributes 
            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & CType(dtrSource("CallID"), Integer).ToString & "');"
            ' Both handlers receive the row element and the CallID as a quoted string.
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & CType(dtrSource("CallID"), Integer).ToString & "');"

            'set vars 
            strDescription = ""
			strAuditLog = ""
			
            'get a reference to the attachment image 
            objImage = CType(objArgs.Item.FindControl("imgAttachment"), WebControls.Image)

            'decide what to do with the image 
            If Not IsDBNull(dtrSource("NumAtt")) Then
                ' The attachment icon shows only for a non-null, non-zero count; otherwise it is
                ' hidden.
                If CType(dtrSource("NumAtt"), Integer) <> 0 Then
                    objImage.ImageUrl = "images/attachments.gif"
                    objImage.AlternateText = "Attachments"
                Else
                    objImage.Visible = False
                End If
            Else
                objImage.Visible = False
            End If

            'decide the call status 
            If Not IsDBNull(dtrSource("CallStatusID")) Then
                ' A null status becomes 0, which matches none of the special status values 1, 3, 5
                ' or 6 used below.
                intCallStatusID = CType(dtrSource("CallStatusID"), Integer)
            Else
                intCallStatusID = 0
            End If

            'decide the call status 
            If Not IsDBNull(dtrSource("CallStatusTitle")) Then
                strCallStatusTitle = CType(dtrSource("CallStatusTitle"), String)
            Else
                strCallStatusTitle = ""
            End If

            'get a reference to the label 
            objLabel = CType(objArgs.Item.FindControl("callDesc"), WebControls.Label)

            'set vars 
            strCustomerSubjectNotFriendly = ""

            'decide what to do with the text 
            If Not IsDBNull(dtrSource("Subject")) Then
                ' The subject is encoded twice: HTML-encoded for the label, and script-escaped for
                ' the cmdUpdateCall link, where it sits inside a single-quoted string in the href.
                strDescription = CType(dtrSource("Subject"), String)
                strCustomerSubjectNotFriendly = strDescription
                strCustomerSubjectNotFriendly = HrefJSFriendlyString(strCustomerSubjectNotFriendly)
            End If

            'rework the anchor 
            objTD = CType(objArgs.Item.FindControl("aLogCall"), HtmlControls.HtmlAnchor)
            objTD.HRef = "javascript:cmdUpdateCall('" & CType(dtrSource("CallID"), Integer).ToString & "', '" & strCustomerSubjectNotFriendly & "');"

            'truncate the audit log 
            intLen = 500

            If Len(strAuditLog) > intLen Then
                Do While (True)
                    If Len(strAuditLog) > intLen Then
                        Exit Do
                    End If

                    If Mid(strAuditLog, intLen, 1) = " " Then
                        Exit Do
                    End If

                    intLen = intLen + 1

                Loop

                strAuditLog = Mid(strAuditLog, 1, intLen) + vbCrLf + vbCrLf + "more..."
            End If

            'assign the description 
            objLabel.Text = HttpUtility.HtmlEncode(strDescription)

            'get a reference to the label 
            objLabel = CType(objArgs.Item.FindControl("dateEntered"), WebControls.Label)

            'decide what to do with the text 
            If Not IsDBNull(dtrSource("DateEntered")) Then
                ' If DateEntered is null, dtmDateCreated keeps its default DateTime value, which
                ' the percentage alert below still uses.
                dtmDateCreated = CType(dtrSource("DateEntered"), DateTime)

                ' US puts the month first and UK the day first; the _12 cases use a 12-hour clock
                ' with AM/PM, and any other region falls back to the UK 12-hour format.
                Select Case intRegion
                    Case enumRegion.US
                        'US Standard 
                        strLogDate = Format(dtmDateCreated, "MM/dd/yyyy") + "<br />" + Format(dtmDateCreated, "HH:mm:ss")
                    Case enumRegion.UK
                        'UK Standard 
                        strLogDate = Format(dtmDateCreated, "dd/MM/yyyy") + "<br />" + Format(dtmDateCreated, "HH:mm:ss")
                    Case enumRegion.US_12
                        'US Standard 
                        strLogDate = Format(dtmDateCreated, "MM/dd/yyyy") + "<br>" + Format(dtmDateCreated, "h:mm:ss tt")
                    Case enumRegion.UK_12
                        'UK Standard 
                        strLogDate = Format(dtmDateCreated, "dd/MM/yyyy") + "<br>" + Format(dtmDateCreated, "h:mm:ss tt")
                    Case Else
                        'UK Standard 
                        strLogDate = Format(dtmDateCreated, "dd/MM/yyyy") + "<br>" + Format(dtmDateCreated, "h:mm:ss tt")
                End Select

                objLabel.Text = strLogDate
            End If

            'set a reference to the table cell 
            objLabel = CType(objArgs.Item.FindControl("alert"), WebControls.Label)

            'decide what to do with the text 
            If Not IsDBNull(dtrSource("DueDate")) Then
                dtmDueDate = CType(dtrSource("DueDate"), DateTime)

                ' Same choice of formats as the log date above.
                Select Case intRegion
                    Case enumRegion.US
                        'US Standard 
                        strDueDate = Format(dtmDueDate, "MM/dd/yyyy") + "<br />" + Format(dtmDueDate, "HH:mm:ss")
                    Case enumRegion.UK
                        'UK Standard 
                        strDueDate = Format(dtmDueDate, "dd/MM/yyyy") + "<br />" + Format(dtmDueDate, "HH:mm:ss")
                    Case enumRegion.US_12
                        'US Standard 
                        strDueDate = Format(dtmDueDate, "MM/dd/yyyy") + "<br>" + Format(dtmDueDate, "h:mm:ss tt")
                    Case enumRegion.UK_12
                        'UK Standard 
                        strDueDate = Format(dtmDueDate, "dd/MM/yyyy") + "<br>" + Format(dtmDueDate, "h:mm:ss tt")
                    Case Else
                        'UK Standard 
                        strDueDate = Format(dtmDueDate, "dd/MM/yyyy") + "<br>" + Format(dtmDueDate, "h:mm:ss tt")
                End Select

                ' Alerts are worked out only for rows with a due date and a status other than 3 or
                ' 6.
                intGetAlert = 0

                'now run the logic that will decide what to display in the table 
                If intCallStatusID <> 3 And intCallStatusID <> 6 Then
                    'the alert levels and colours of the call's queue
                    Me.oVisualAlerts.QueueID = 0
                    ' QueueID 0 is used when the row has no queue.
                    If Not IsDBNull(dtrSource("QueueID")) Then
                        Me.oVisualAlerts.QueueID = CType(dtrSource("QueueID"), Integer)
                    End If
                    ' Alert levels are loaded per row for the row's queue; if the load fails, the
                    ' whole array is cleared so levels from an earlier row are not reused.
                    If Me.oVisualAlerts.GetVisualAlerts Then
                        strAlerts(1, 1) = Me.oVisualAlerts.Alert1.ToString
                        strAlerts(1, 2) = Me.oVisualAlerts.Alert1Colour
                        strAlerts(2, 1) = Me.oVisualAlerts.Alert2.ToString
                        strAlerts(2, 2) = Me.oVisualAlerts.Alert2Colour
                        strAlerts(3, 1) = Me.oVisualAlerts.Alert3.ToString
                        strAlerts(3, 2) = Me.oVisualAlerts.Alert3Colour
                        strAlerts(4, 1) = Me.oVisualAlerts.Alert4.ToString
                        strAlerts(4, 2) = Me.oVisualAlerts.Alert4Colour
                        strAlerts(5, 1) = Me.oVisualAlerts.Alert5.ToString
                        strAlerts(5, 2) = Me.oVisualAlerts.Alert5Colour
                    Else
                        Array.Clear(strAlerts, 0, strAlerts.Length)
                    End If

                    ' Levels run from 5 down to 1, and each matching level overwrites intGetAlert,
                    ' so the lowest-numbered matching level wins. Levels without a numeric
                    ' threshold or a colour are skipped; e.g. if levels 4 and 2 both match, the
                    ' row gets level 2's colour.
                    For intCtr = 5 To 1 Step -1
                        If IsNumeric(strAlerts(intCtr, 1)) And strAlerts(intCtr, 2) <> "" Then
                            intCrossVal = CType(strAlerts(intCtr, 1), Integer)
                            Select Case intAlertUnits
                                Case 0
                                    'warning alerts 
                                    If DateDiff(DateInterval.Minute, System.DateTime.Now, dtmDueDate) >= intCrossVal Then
                                        Continue For
                                    End If
                                    ' Reached when fewer minutes remain than the threshold,
                                    ' including past-due rows, where the difference is negative.
                                    intGetAlert = intCtr

                                Case 1

                                    'percentage alerts 
                                    intSevDateDiff = CType(DateDiff(DateInterval.Minute, dtmDateCreated, dtmDueDate), Integer)
                                    ' The percentage is elapsed minutes since creation over the
                                    ' created-to-due span in minutes.
                                    intNowDateDiff = CType(DateDiff(DateInterval.Minute, dtmDateCreated, System.DateTime.Now), Integer)
                                    intAlertDateDiff = 0

                                    If intSevDateDiff <> 0 Then
                                        ' The / operator yields a Double, stored as a rounded
                                        ' Integer: with 240 minutes from creation to due and 180
                                        ' elapsed, this gives 75, which crosses a threshold of 70.
                                        ' A zero span leaves the value at 0.
                                        intAlertDateDiff = (intNowDateDiff / intSevDateDiff) * 100
                                    End If

                                    'the alert is calculated as a percentage 
                                    If intAlertDateDiff > intCrossVal Then
                                        ' The comparison is strictly greater, so 75 does not cross
                                        ' a threshold of 75.
                                        intGetAlert = intCtr
                                    End If

                                Case Else
                                    ' Unknown alert units give no alert.
                                    Continue For
                            End Select
                        End If
                    Next intCtr

                    'if we got an alert 
                    If intGetAlert <> 0 Then
                        ' Appended to any existing style so earlier row styling is kept; the
                        ' colour comes from the chosen level.
                        objArgs.Item.Attributes("style") = objArgs.Item.Attributes("style") + ";background-color: " + strAlerts(intGetAlert, 2) + ";"
                    End If
                End If

                ' Overdue means the due minute has passed and the status is not 3, 5 or 6; status
                ' 5 instead gets a struck-through date with its title in blue.
                If DateDiff(DateInterval.Minute, System.DateTime.Now, dtmDueDate) < 0 And intCallStatusID <> 3 And intCallStatusID <> 5 And intCallStatusID <> 6 Then
                    objLabel.Text = strDueDate + "<br /><b><font color=""#FF0000"">Overdue</font></b>"
                ElseIf intCallStatusID = 5 Then
                    objLabel.Text = "<s>" + strDueDate + "</s>" + "<br /><b><font color=""#0000FF"">" + strCallStatusTitle + "</font></b>"
                Else
                    objLabel.Text = strDueDate
                End If

            End If

            'populate call status 
            objLabel = CType(objArgs.Item.FindControl("callStatus"), WebControls.Label)
            ' Status 1 is shown in bold; every other status is plain text, and an empty title for
            ' a null status.
            If intCallStatusID = 1 Then
                objLabel.Text = "<b>" + strCallStatusTitle + "</b>"
            Else
                objLabel.Text = strCallStatusTitle
            End If

        End If

    End Sub

    ''' <summary>
    ''' Backslashes are doubled before quotes are escaped, so the backslash added before each
    ''' apostrophe is not doubled again. For example, a'b\c becomes a\'b\\c. Double quotes become
    ''' &amp;quot; so they cannot end the double-quoted href attribute.
    ''' </summary>
    Function HrefJSFriendlyString(ByVal strSourceString As String) As String

        strSourceString = Replace(strSourceString, "\", "\\", 1, -1, CompareMethod.Text)
        strSourceString = Replace(strSourceString, "'", "\'", 1, -1, CompareMethod.Text)
        strSourceString = Replace(strSourceString, """", "&quot;", 1, -1, CompareMethod.Text)

        Return strSourceString
    End Function

    ''' <summary>
    ''' Fills lstStatus from tbl_CallStatus sorted by title, puts a Current entry with value 0 on
    ''' top, and selects intListValue when it is found. With 0, or a value not in the list, nothing
    ''' is selected here, which leaves Current first.
    ''' </summary>
    Function Set_Status(ByVal intListValue As Integer) As Boolean

        Dim intCtr As Integer = 0

        'initialize 
        Dim adoDatabase As New Sql.SqlDatabase(strConnect)
        Dim ds As New DataSet

        'get the data 
        strSQL = "SELECT CallStatusID, CallStatusTitle FROM tbl_CallStatus ORDER BY CallStatusTitle"
        ' The query text is fixed and takes no request input.
        ds = adoDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        Me.lstStatus.DataSource = ds.Tables(0).DefaultView
        Me.lstStatus.DataValueField = "CallStatusID"
        Me.lstStatus.DataTextField = "CallStatusTitle"
        Me.lstStatus.DataBind()

        ' Value 0 matches the status ID Page_Load uses for the default list, which
        ' Show_Calls_By_Page sends as 100.
        Me.lstStatus.Items.Insert(0, New ListItem("Current", "0"))

        If intListValue <> 0 Then
            ' FindByValue returns Nothing for an unknown value, and IndexOf then gives -1, so the
            ' selection is left unchanged.
            intCtr = Me.lstStatus.Items.IndexOf(Me.lstStatus.Items.FindByValue(intListValue.ToString))
            If intCtr <> -1 Then
                Me.lstStatus.SelectedIndex = intCtr
            End If
        End If

        'reset 
        ds.Dispose()
        ds = Nothing

        adoDatabase = Nothing

        Return True

    End Function

#End Region

End Class
