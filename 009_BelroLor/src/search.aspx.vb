' Runs the record search page. On first load it fills the search form's lists (record type,
' searchable field, queue, status, date field, match mode and the date pickers) from settings, the
' query string and the database, and leaves the results grid hidden. On postback it reads the
' criteria from whichever of two parallel forms was submitted: the unprefixed controls when
' hdnSearchMethod is "0", the FT-prefixed controls when it is "1". It then calls one of six paged
' search methods, which fill dgSearchResults and hand the total back to Page_Load for the pager.
' Page_Load must fill the strSearchAreas field table on every request before any search method
' reads it. Hidden inputs carry the sort ID, page count, page step and the record to unlock
' between round trips, and CheckRecord formats each data row of the grid.
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Public Class search
    Inherits System.Web.UI.Page

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents hdnPrint As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnSearchMethod As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnTabID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents divHeader As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divSearch As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lstRecordType As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents txtKeywords As System.Web.UI.WebControls.TextBox
    Protected WithEvents lstSearchUsing As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lstDateField As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lstSearchWithin As System.Web.UI.WebControls.DropDownList
    Protected WithEvents startDate As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents field2 As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents field3 As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents field4 As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents lstQueue As System.Web.UI.WebControls.DropDownList
    Protected WithEvents endDate As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents field5 As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents field6 As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents field7 As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents lstStatus As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lstFTRecordType As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents txtFTKeywords As System.Web.UI.WebControls.TextBox
    Protected WithEvents lstFTSearchUsing As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lstFTDateField As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lstFTQueue As System.Web.UI.WebControls.DropDownList
    Protected WithEvents FTstartDate As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents FTfield2 As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents FTfield3 As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents FTfield4 As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents lstFTStatus As System.Web.UI.WebControls.DropDownList
    Protected WithEvents FTendDate As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents FTfield5 As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents FTfield6 As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents FTfield7 As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents lblTemp As System.Web.UI.WebControls.Label
    Protected WithEvents txtUnlockRecordID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtOrderByID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtMaxPages As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtDir As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents tblPager As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lblPageNum As System.Web.UI.WebControls.Label
    Protected WithEvents lblNumPages As System.Web.UI.WebControls.Label
    Protected WithEvents lblNumRecords As System.Web.UI.WebControls.Label
    Protected WithEvents btnPrev As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents lstPageNum As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents btnNext As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents dgSearchResults As System.Web.UI.WebControls.DataGrid
    Protected WithEvents ltSysMsg As System.Web.UI.WebControls.Literal

    'Declare Variables
    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Main connection string, read when the page object is constructed. The list, lock and queue
    ''' lookups all open SqlDatabase objects on it, and the search methods fall back to it when
    ''' strSearchConnect is empty.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Connection used by the paged search procedures. Page_Load fills it on each request; if
    ''' reading the search setting throws, it stays empty and the search methods replace it with
    ''' strConnect before opening the database.
    ''' </summary>
    Dim strSearchConnect As String = String.Empty
    ''' <summary>
    ''' Region code copied from settings. CheckRecord uses it to format due and entered dates: -1
    ''' and 1 put the month first, while -2, 2 and every other value put the day first. The negative
    ''' codes use a 24-hour clock and the rest use h:mm:ss with AM/PM.
    ''' </summary>
    Dim intRegion As Integer = 0
    ''' <summary>
    ''' Current user's ID from the security check, or -1 when the check fails just before the
    ''' redirect. Set_Queues and Get_UserQueues query queue membership with it, so it must be set
    ''' before the first-load list filling and before any search method runs.
    ''' </summary>
    Dim intReqUserID As Integer = 0
    ''' <summary>
    ''' Page count. On postback it first holds the value carried in txtMaxPages, which clamps the
    ''' requested page. It is then recomputed from the new total and read by SetPaging.
    ''' </summary>
    Dim intMaxPages As Integer = 0
    ''' <summary>
    ''' Rows per page handed to the search procedures: 10 by default, otherwise the setting clamped
    ''' to 1..200, and forced to 500 for the spreadsheet export.
    ''' </summary>
    Dim intPageSize As Integer = 0
    Dim intPageNum As Integer = 1
    ''' <summary>
    ''' Filled ByRef by the search methods from the procedures' TotalRecords output. Page_Load sets
    ''' it to -1 when a search throws and maps that back to 0 after choosing what to display.
    ''' </summary>
    Dim intTotalRecords As Integer = 0
    ''' <summary>
    ''' Page step posted in txtDir, for example -1 or 1. It is added to the posted page number, and
    ''' txtDir is written back as 0 after each search.
    ''' </summary>
    Dim intDirection As Integer = 0
    Dim blnShowPriorityLabel As Boolean = False
    ''' <summary>
    ''' Record type the lock helpers act on (1, 4 or 8). Page_Load copies intRequestTypeID into it
    ''' just before Lock_Lookup and Lock_Unlock_Record, which choose their table by this value.
    ''' </summary>
    Dim intRecordTypeID As Integer = 0
    Public oUtils1 As New utils1
    ''' <summary>
    ''' Searchable-field table indexed 1..31 in the first dimension. Column 1 holds the label shown
    ''' in lstSearchWithin and column 2 the SQL column expression matched with Like; index 0 in
    ''' either dimension is never written. The row number is the value posted back from
    ''' lstSearchWithin, so a row must mean the same kind of field for every record type.
    ''' </summary>
    Dim strSearchAreas(31, 2) As String
    ''' <summary>
    ''' Access checker. Page_Load gives it the connection string before RunCheck, and the search
    ''' methods use it for IsQueueMember and SetUserAccessAudit.
    ''' </summary>
    Dim oSecurityCheck As New SecurityCheck

    Public oGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' Title of the active search tab. It is set from the record type on first load and before each
    ''' search, ahead of the Page.DataBind calls.
    ''' </summary>
    Public strTabName As String = String.Empty

    ''' <summary>
    ''' Runs on every request. Shared setup comes first: connection strings, page size, the default
    ''' date window and the priority flag. Next the record type is decided (query string on first
    ''' load, the posted record-type list on postback), the field table is filled for that type and
    ''' access is checked. First load then fills the form with defaults and hides the grid. Postback
    ''' reads the criteria from the active form, unlocks the last opened record if asked, runs one
    ''' search method, updates the pager and may stream the grid as a spreadsheet.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim blnPrint As Boolean = False
        Dim intMonth As Integer = 0
        Dim intDay As Integer = 0
        Dim intYear As Integer = 0
        Dim intPreMonth As Integer = 0
        Dim intPostMonth As Integer = 0
        Dim intTemp As Integer = 0
        Dim strKeywords As String = String.Empty
        Dim strStartDate As String = String.Empty
        Dim strEndDate As String = String.Empty
        Dim intSearchUsing As Integer = 0
        Dim intSearchWithin As Integer = 0
        Dim intQueueID As Integer = 0
        Dim intStatusID As Integer = 0
        Dim intLockedRecordID As Integer = 0
        Dim intRequestTypeID As Integer = 0

        'Ensure Anonymous Searches Work
        Try
            ' Reading the separate search connection may throw. The catch leaves it empty, which
            ' the search methods treat as "use strConnect".
            strSearchConnect = AppConfiguration.SearchConnectionStringSettings.ConnectionString
        Catch ex As Exception
            strSearchConnect = String.Empty
        End Try


        ' Both helpers need their connection string before RunCheck, IsQueueMember,
        ' SetUserAccessAudit or ConvertQuotes is called further on.
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString

        intRegion = oGlobalSettings.Region

        ' Examples: a PageSize setting of 0 gives 10, 500 gives 200 and 25 stays 25. A non-numeric
        ' value keeps the default 10.
        intPageSize = 10
        If IsNumeric(oGlobalSettings.PageSize) Then
            intPageSize = oGlobalSettings.PageSize
            If intPageSize < 1 Then intPageSize = 10
            If intPageSize > 200 Then intPageSize = 200
        End If

        ' Months before today for the default start date. A negative setting is made positive (-3
        ' becomes 3), so the window never starts after today; a non-numeric setting gives 1.
        If IsNumeric(oGlobalSettings.SearchPreMonth) Then
            intPreMonth = oGlobalSettings.SearchPreMonth
            If intPreMonth < 0 Then
                intPreMonth = intPreMonth * -1
            End If
        Else
            intPreMonth = 1
        End If

        ' Months after today for the default end date, handled like the pre-month value: -2
        ' becomes 2, and a non-numeric setting gives 1.
        If IsNumeric(oGlobalSettings.SearchPostMonth) Then
            intPostMonth = oGlobalSettings.SearchPostMonth
            If intPostMonth < 0 Then
                intPostMonth = intPostMonth * -1
            End If
        Else
            intPostMonth = 1
        End If

        ' CheckRecord shows the priority label next to the priority number only when this setting
        ' is numeric and equals 1.
        blnShowPriorityLabel = False
        If IsNumeric(oGlobalSettings.ShowPriorityLabel) Then
            If oGlobalSettings.ShowPriorityLabel = 1 Then
                blnShowPriorityLabel = True
            End If
        End If

        If Not Page.IsPostBack Then 'First Time Load
            ' Clearing the hidden method value has a knock-on effect until the client posts "0" or
            ' "1" in hdnSearchMethod. Until then a postback reads no record type and
            ' intRequestTypeID stays 0. Column 2 of the field table stays empty and no search
            ' method is called.
            hdnPrint.Value = ""
            hdnSearchMethod.Value = ""

            'Find out if the caller is asking for a specific Search Method Form
            If IsNumeric(Request.QueryString("recordtypeid")) Then
                ' recordtypeid picks the starting form; 1, 4 and 8 are the values handled below.
                ' tabid is copied only when recordtypeid is numeric.
                intRequestTypeID = CType(Request.QueryString("recordtypeid"), Integer)
                If IsNumeric(Request.QueryString("tabid")) Then
                    hdnTabID.Value = CType(Request.QueryString("tabid"), Integer)
                End If
            Else
                ' Without a numeric recordtypeid the form starts on type 1, unless a keyword
                ' prefix below changes it.
                intRequestTypeID = 1
            End If

            ' A type prefix in the address keywords ("problem: disk") picks the record type.
            Dim aryPrefix() As String = Split(Trim(Request.QueryString("keywords")), ":")
            ' More than one element means the keywords contain a colon. The text before the first
            ' colon is trimmed, lower-cased and compared with fixed words and with the lower-cased
            ' system labels; for example "problem: disk" gives "problem" and type 4. A prefix that
            ' matches nothing keeps the type chosen from recordtypeid.
            If aryPrefix.Length > 1 Then
                Dim strSearchIn As String = Trim(aryPrefix(0)).ToLower
                If strSearchIn = "call" OrElse strSearchIn = oGlobalSettings.SysLabels("SysLabel1").ToLower Then
                    intRequestTypeID = 1
                ElseIf strSearchIn = "problem" OrElse strSearchIn = oGlobalSettings.SysLabels("SysLabel33").ToLower Then
                    intRequestTypeID = 4
                ElseIf strSearchIn = "RFC" OrElse strSearchIn = "changerequest" OrElse strSearchIn = oGlobalSettings.SysLabels("SysLabel41").ToLower Then
                    intRequestTypeID = 8
                End If
            End If

            ' Any type other than 1, 4 or 8 leaves strTabName empty.
            Select Case intRequestTypeID
                Case 1
                    strTabName = oGlobalSettings.SysLabels("SysLabel1") & " Search"
                Case 4
                    strTabName = oGlobalSettings.SysLabels("SysLabel33") & " Search"
                Case 8
                    strTabName = oGlobalSettings.SysLabels("SysLabel41") & " Search"
            End Select

            ' The page is bound before Set_SearchType adds the record-type items and binds the
            ' status lists, so the record-type lists are filled after this bind.
            Page.DataBind()
            Set_SearchType(intRequestTypeID)

        Else 'Post Back
            ' On postback the record type comes from whichever form was submitted: "0" reads
            ' lstRecordType and "1" reads lstFTRecordType. Any other value leaves it 0.
            If hdnSearchMethod.Value = "0" Then
                intRequestTypeID = CType(lstRecordType.Value, Integer)
            ElseIf hdnSearchMethod.Value = "1" Then
                intRequestTypeID = CType(lstFTRecordType.Value, Integer)
            End If
        End If

        ' Rows 1 and 3 carry type-specific labels. For a type other than 1, 4 or 8 these two rows
        ' stay empty, and Set_SearchWithin then skips them.
        Select Case intRequestTypeID
            Case 1
                strSearchAreas(1, 1) = oGlobalSettings.SysLabels("SysLabel3")
                strSearchAreas(3, 1) = oGlobalSettings.SysLabels("SysLabel7")
            Case 4
                strSearchAreas(1, 1) = oGlobalSettings.SysLabels("SysLabel33")
                strSearchAreas(3, 1) = oGlobalSettings.SysLabels("SysLabel7")
            Case 8
                strSearchAreas(1, 1) = oGlobalSettings.SysLabels("SysLabel41")
                strSearchAreas(3, 1) = "Post Implementation Review"
        End Select

        ' Rows 2 and 4-31 get the same labels for every type. Only column 2 below changes with the
        ' type, so a posted row number selects the same kind of field whichever type is active.
        strSearchAreas(2, 1) = oGlobalSettings.SysLabels("SysLabel5")
        strSearchAreas(4, 1) = "Logged By First Name"
        strSearchAreas(5, 1) = "Logged By Last Name"
        strSearchAreas(6, 1) = "1st Requestor Company"
        strSearchAreas(7, 1) = "1st Requestor " & oGlobalSettings.SysLabels("SysLabel19")
        strSearchAreas(8, 1) = "1st Requestor First Name"
        strSearchAreas(9, 1) = "1st Requestor Last Name"
        strSearchAreas(10, 1) = "1st Requestor Email"
        strSearchAreas(11, 1) = "1st Requestor Phone"
        strSearchAreas(12, 1) = "1st Requestor " & oGlobalSettings.SysLabels("SysLabel15")
        strSearchAreas(13, 1) = "1st Requestor " & oGlobalSettings.SysLabels("SysLabel16")
        strSearchAreas(14, 1) = "1st Requestor " & oGlobalSettings.SysLabels("SysLabel17")
        strSearchAreas(15, 1) = "1st Requestor " & oGlobalSettings.SysLabels("SysLabel18")
        strSearchAreas(16, 1) = "2nd Requestor Company Name"
        strSearchAreas(17, 1) = "2nd Requestor " & oGlobalSettings.SysLabels("SysLabel19")
        strSearchAreas(18, 1) = "2nd Requestor First Name"
        strSearchAreas(19, 1) = "2nd Requestor Last Name"
        strSearchAreas(20, 1) = "2nd Requestor Email"
        strSearchAreas(21, 1) = "2nd Requestor Phone"
        strSearchAreas(22, 1) = "2nd Requestor " & oGlobalSettings.SysLabels("SysLabel15")
        strSearchAreas(23, 1) = "2nd Requestor " & oGlobalSettings.SysLabels("SysLabel16")
        strSearchAreas(24, 1) = "2nd Requestor " & oGlobalSettings.SysLabels("SysLabel17")
        strSearchAreas(25, 1) = "2nd Requestor " & oGlobalSettings.SysLabels("SysLabel18")
        strSearchAreas(26, 1) = oGlobalSettings.SysLabels("SysLabel20")
        strSearchAreas(27, 1) = "Audit Log Subject"
        strSearchAreas(28, 1) = "Audit Log Body"
        strSearchAreas(29, 1) = "Audit Log To"
        strSearchAreas(30, 1) = "Audit Log Cc"
        strSearchAreas(31, 1) = "Audit Log Bcc"

        ' Column 2 is the SQL expression each row searches, and each type uses its own view name.
        ' Rows 4-5 (tbl_Users) and row 26 (DUMYTABLE full name) name joined tables instead, so
        ' they only resolve inside a query that joins those names, as the query in
        ' Fast_Call_Search_By_Page does. Row 3 is Solution for types 1 and 4 but
        ' PostImplementationReview for type 8.
        Select Case intRequestTypeID
            Case 1
                strSearchAreas(1, 2) = "vew_CallAndAuditDetails.Subject"
                strSearchAreas(2, 2) = "vew_CallAndAuditDetails.Description"
                strSearchAreas(3, 2) = "vew_CallAndAuditDetails.Solution"
                strSearchAreas(4, 2) = "tbl_Users.FirstName"
                strSearchAreas(5, 2) = "tbl_Users.LastName"
                strSearchAreas(6, 2) = "vew_CallAndAuditDetails.CompanyName"
                strSearchAreas(7, 2) = "vew_CallAndAuditDetails.Username"
                strSearchAreas(8, 2) = "vew_CallAndAuditDetails.FirstName"
                strSearchAreas(9, 2) = "vew_CallAndAuditDetails.LastName"
                strSearchAreas(10, 2) = "vew_CallAndAuditDetails.Email"
                strSearchAreas(11, 2) = "vew_CallAndAuditDetails.Phone"
                strSearchAreas(12, 2) = "vew_CallAndAuditDetails.Division"
                strSearchAreas(13, 2) = "vew_CallAndAuditDetails.Department"
                strSearchAreas(14, 2) = "vew_CallAndAuditDetails.Location"
                strSearchAreas(15, 2) = "vew_CallAndAuditDetails.Computer"
                strSearchAreas(16, 2) = "vew_CallAndAuditDetails.ReqCompanyName"
                strSearchAreas(17, 2) = "vew_CallAndAuditDetails.ReqUsername"
                strSearchAreas(18, 2) = "vew_CallAndAuditDetails.ReqFirstName"
                strSearchAreas(19, 2) = "vew_CallAndAuditDetails.ReqLastName"
                strSearchAreas(20, 2) = "vew_CallAndAuditDetails.ReqEmail"
                strSearchAreas(21, 2) = "vew_CallAndAuditDetails.ReqPhone"
                strSearchAreas(22, 2) = "vew_CallAndAuditDetails.ReqDivision"
                strSearchAreas(23, 2) = "vew_CallAndAuditDetails.ReqDepartment"
                strSearchAreas(24, 2) = "vew_CallAndAuditDetails.ReqLocation"
                strSearchAreas(25, 2) = "vew_CallAndAuditDetails.ReqComputer"
                strSearchAreas(26, 2) = "(DUMYTABLE.FirstName + ' ' + DUMYTABLE.LastName)"
                strSearchAreas(27, 2) = "vew_CallAndAuditDetails.ActionSubject"
                strSearchAreas(28, 2) = "vew_CallAndAuditDetails.Notes"
                strSearchAreas(29, 2) = "vew_CallAndAuditDetails.MailTo"
                strSearchAreas(30, 2) = "vew_CallAndAuditDetails.MailCc"
                strSearchAreas(31, 2) = "vew_CallAndAuditDetails.MailBcc"
            Case 4
                strSearchAreas(1, 2) = "vew_ProblemAndAuditDetails.Subject"
                strSearchAreas(2, 2) = "vew_ProblemAndAuditDetails.Description"
                strSearchAreas(3, 2) = "vew_ProblemAndAuditDetails.Solution"
                strSearchAreas(4, 2) = "tbl_Users.FirstName"
                strSearchAreas(5, 2) = "tbl_Users.LastName"
                strSearchAreas(6, 2) = "vew_ProblemAndAuditDetails.CompanyName"
                strSearchAreas(7, 2) = "vew_ProblemAndAuditDetails.Username"
                strSearchAreas(8, 2) = "vew_ProblemAndAuditDetails.FirstName"
                strSearchAreas(9, 2) = "vew_ProblemAndAuditDetails.LastName"
                strSearchAreas(10, 2) = "vew_ProblemAndAuditDetails.Email"
                strSearchAreas(11, 2) = "vew_ProblemAndAuditDetails.Phone"
                strSearchAreas(12, 2) = "vew_ProblemAndAuditDetails.Division"
                strSearchAreas(13, 2) = "vew_ProblemAndAuditDetails.Department"
                strSearchAreas(14, 2) = "vew_ProblemAndAuditDetails.Location"
                strSearchAreas(15, 2) = "vew_ProblemAndAuditDetails.Computer"
                strSearchAreas(16, 2) = "vew_ProblemAndAuditDetails.ReqCompanyName"
                strSearchAreas(17, 2) = "vew_ProblemAndAuditDetails.ReqUsername"
                strSearchAreas(18, 2) = "vew_ProblemAndAuditDetails.ReqFirstName"
                strSearchAreas(19, 2) = "vew_ProblemAndAuditDetails.ReqLastName"
                strSearchAreas(20, 2) = "vew_ProblemAndAuditDetails.ReqEmail"
                strSearchAreas(21, 2) = "vew_ProblemAndAuditDetails.ReqPhone"
                strSearchAreas(22, 2) = "vew_ProblemAndAuditDetails.ReqDivision"
                strSearchAreas(23, 2) = "vew_ProblemAndAuditDetails.ReqDepartment"
                strSearchAreas(24, 2) = "vew_ProblemAndAuditDetails.ReqLocation"
                strSearchAreas(25, 2) = "vew_ProblemAndAuditDetails.ReqComputer"
                strSearchAreas(26, 2) = "(DUMYTABLE.FirstName + ' ' + DUMYTABLE.LastName)"
                strSearchAreas(27, 2) = "vew_ProblemAndAuditDetails.ActionSubject"
                strSearchAreas(28, 2) = "vew_ProblemAndAuditDetails.Notes"
                strSearchAreas(29, 2) = "vew_ProblemAndAuditDetails.MailTo"
                strSearchAreas(30, 2) = "vew_ProblemAndAuditDetails.MailCc"
                strSearchAreas(31, 2) = "vew_ProblemAndAuditDetails.MailBcc"
            Case 8
                strSearchAreas(1, 2) = "vew_ChangeRequestAndAuditDetails.Subject"
                strSearchAreas(2, 2) = "vew_ChangeRequestAndAuditDetails.Description"
                strSearchAreas(3, 2) = "vew_ChangeRequestAndAuditDetails.PostImplementationReview"
                strSearchAreas(4, 2) = "tbl_Users.FirstName"
                strSearchAreas(5, 2) = "tbl_Users.LastName"
                strSearchAreas(6, 2) = "vew_ChangeRequestAndAuditDetails.CompanyName"
                strSearchAreas(7, 2) = "vew_ChangeRequestAndAuditDetails.Username"
                strSearchAreas(8, 2) = "vew_ChangeRequestAndAuditDetails.FirstName"
                strSearchAreas(9, 2) = "vew_ChangeRequestAndAuditDetails.LastName"
                strSearchAreas(10, 2) = "vew_ChangeRequestAndAuditDetails.Email"
                strSearchAreas(11, 2) = "vew_ChangeRequestAndAuditDetails.Phone"
                strSearchAreas(12, 2) = "vew_ChangeRequestAndAuditDetails.Division"
                strSearchAreas(13, 2) = "vew_ChangeRequestAndAuditDetails.Department"
                strSearchAreas(14, 2) = "vew_ChangeRequestAndAuditDetails.Location"
                strSearchAreas(15, 2) = "vew_ChangeRequestAndAuditDetails.Computer"
                strSearchAreas(16, 2) = "vew_ChangeRequestAndAuditDetails.ReqCompanyName"
                strSearchAreas(17, 2) = "vew_ChangeRequestAndAuditDetails.ReqUsername"
                strSearchAreas(18, 2) = "vew_ChangeRequestAndAuditDetails.ReqFirstName"
                strSearchAreas(19, 2) = "vew_ChangeRequestAndAuditDetails.ReqLastName"
                strSearchAreas(20, 2) = "vew_ChangeRequestAndAuditDetails.ReqEmail"
                strSearchAreas(21, 2) = "vew_ChangeRequestAndAuditDetails.ReqPhone"
                strSearchAreas(22, 2) = "vew_ChangeRequestAndAuditDetails.ReqDivision"
                strSearchAreas(23, 2) = "vew_ChangeRequestAndAuditDetails.ReqDepartment"
                strSearchAreas(24, 2) = "vew_ChangeRequestAndAuditDetails.ReqLocation"
                strSearchAreas(25, 2) = "vew_ChangeRequestAndAuditDetails.ReqComputer"
                strSearchAreas(26, 2) = "(DUMYTABLE.FirstName + ' ' + DUMYTABLE.LastName)"
                strSearchAreas(27, 2) = "vew_ChangeRequestAndAuditDetails.ActionSubject"
                strSearchAreas(28, 2) = "vew_ChangeRequestAndAuditDetails.Notes"
                strSearchAreas(29, 2) = "vew_ChangeRequestAndAuditDetails.MailTo"
                strSearchAreas(30, 2) = "vew_ChangeRequestAndAuditDetails.MailCc"
                strSearchAreas(31, 2) = "vew_ChangeRequestAndAuditDetails.MailBcc"
        End Select

        'Check to ensure they have access to this page
        If oSecurityCheck.RunCheck() Then
            ' On failure the ID becomes -1 and Response.Redirect ends the request, so the list
            ' filling and searches below do not run for that user.
            intReqUserID = oSecurityCheck.UserID
        Else
            intReqUserID = -1
            Response.Redirect("denied.aspx")
        End If


        ' On first load the address keywords pre-fill both keyword boxes. After a prefix, only the
        ' part between the first and second colon is used: "problem: disk" gives "disk" and
        ' "a:b:c" gives "b". Without a colon the whole trimmed text is used as is.
        If Not Page.IsPostBack Then
            strKeywords = Trim(Request.QueryString("keywords"))
            Dim aryKeywords() As String
            aryKeywords = Split(strKeywords, ":")

            If aryKeywords.Length > 1 Then
                strKeywords = Trim(aryKeywords(1))

                ' After a prefix, a value wrapped in double quotes is unwrapped and marks an
                ' exact-phrase request. For example '"disk full"' becomes 'disk full' and intTemp
                ' becomes 2, which Set_SearchUsing selects below. Len > 1 stops a lone quote from
                ' being read as a pair, and two quotes alone give an empty keyword.
                If Len(strKeywords) > 1 And Left(strKeywords, 1) = """" And Right(strKeywords, 1) = """" Then
                    strKeywords = Mid(strKeywords, 2, Len(strKeywords) - 2)
                    txtKeywords.Text = strKeywords
                    txtFTKeywords.Text = strKeywords

                    intTemp = 2
                Else
                    txtKeywords.Text = strKeywords
                    txtFTKeywords.Text = strKeywords
                End If
            Else
                txtKeywords.Text = strKeywords
                txtFTKeywords.Text = strKeywords
            End If

            ' Order matters here: Set_SearchWithin reads the field table filled above, and
            ' Set_Queues needs intReqUserID from the security check. Passing 0 leaves each list's
            ' first item selected. intTemp is 0 unless a quoted phrase was found.
            Set_SearchWithin(1)
            Set_Queues(intReqUserID, 0)
            Set_SearchUsing(intTemp)
            Set_DateFields(0)

            ' Start of the default date window: today minus intPreMonth months. DateAdd keeps the
            ' day where it can and otherwise falls back to the month's last day, so 31 March minus
            ' one month gives 28 or 29 February. The parts feed the start pickers through Set_Date
            ' mode 1 and form an unpadded year/month/day string.
            intYear = DateAdd(DateInterval.Month, -1 * intPreMonth, Now()).Year
            intMonth = DateAdd(DateInterval.Month, -1 * intPreMonth, Now()).Month
            intDay = DateAdd(DateInterval.Month, -1 * intPreMonth, Now()).Day

            Set_Date(1, intDay, intMonth, intYear)
            strStartDate = intYear & "/" & intMonth & "/" & intDay

            ' End of the default window: today plus intPostMonth months, written to the end
            ' pickers through Set_Date mode 2.
            intYear = DateAdd(DateInterval.Month, intPostMonth, Now()).Year
            intMonth = DateAdd(DateInterval.Month, intPostMonth, Now()).Month
            intDay = DateAdd(DateInterval.Month, intPostMonth, Now()).Day

            Set_Date(2, intDay, intMonth, intYear)
            strEndDate = intYear & "/" & intMonth & "/" & intDay

            ' Resets the round-trip state: sort 0 (no column flagged), page 1 and one page. The
            ' pager and grid stay hidden until a search runs.
            intTemp = 0
            txtOrderByID.Value = intTemp.ToString()
            lstPageNum.Value = "1"
            txtMaxPages.Value = "1"
            tblPager.Visible = False
            dgSearchResults.Visible = False
        Else
            ' A hidden print value of 1 turns this search into a spreadsheet export further down.
            If IsNumeric(hdnPrint.Value) Then
                If CType(hdnPrint.Value, Integer) = 1 Then
                    blnPrint = True

                End If
            End If

            ' txtOrderByID carries the signed sort ID last posted, and it must be numeric here or
            ' CType throws. The sign picks the direction and the absolute value picks the column.
            intTemp = CType(txtOrderByID.Value, Integer)
            ' Status, queue and field come from the submitted form. The second form has no field
            ' list, so intSearchWithin stays 0 for it. A method value other than "0" or "1" leaves
            ' all three at 0.
            If hdnSearchMethod.Value = "0" Then
                intStatusID = CType(lstStatus.SelectedItem.Value, Integer)
                intQueueID = CType(lstQueue.SelectedItem.Value, Integer)
                intSearchWithin = CType(lstSearchWithin.SelectedItem.Value, Integer)
            ElseIf hdnSearchMethod.Value = "1" Then
                intStatusID = CType(lstFTStatus.SelectedItem.Value, Integer)
                intQueueID = CType(lstFTQueue.SelectedItem.Value, Integer)
            End If

            'PAGING
            intMaxPages = CType(txtMaxPages.Value, Integer)

            ' Paging examples: page 3 with direction 1 becomes 4. Page 1 with direction -1 becomes
            ' 0 and is raised to 1, and page 6 with 5 pages is lowered to 5. The upper clamp runs
            ' last, so it decides when both apply.
            If IsNumeric(lstPageNum.Value) Then
                intPageNum = CType(lstPageNum.Value, Integer)
            Else
                intPageNum = 1
            End If

            ' A non-numeric direction leaves intDirection at 0, so the posted page is kept.
            If IsNumeric(txtDir.Value) Then
                intDirection = CType(txtDir.Value, Integer)
            End If

            intPageNum = intPageNum + intDirection

            If intPageNum < 1 Then
                intPageNum = 1
            End If

            If intPageNum > intMaxPages Then
                intPageNum = intMaxPages
            End If

            ' Keywords and the date range come from the same form as the other criteria. Start and
            ' end are read from hidden inputs, not from the picker lists. hdnTabID records which
            ' form was used (1 or 2).
            If hdnSearchMethod.Value = "0" Then
                strKeywords = txtKeywords.Text
                txtKeywords.Text = strKeywords
                strStartDate = startDate.Value
                strEndDate = endDate.Value
                hdnTabID.Value = "1"
            ElseIf hdnSearchMethod.Value = "1" Then
                strKeywords = txtFTKeywords.Text
                txtFTKeywords.Text = strKeywords
                strStartDate = FTstartDate.Value
                strEndDate = FTendDate.Value
                hdnTabID.Value = "2"
            End If

            'CHECK IF LAST ACCESSED RECORD NEEDS UNLOCKING
            If IsNumeric(txtUnlockRecordID.Value) Then
                ' The lock helpers pick their table from intRecordTypeID, so it is set first. The
                ' record is unlocked (lock value 0) only when its stored lock value equals this
                ' user's ID. Lock_Lookup returns 0 for a missing row or a null value.
                intRecordTypeID = intRequestTypeID
                intLockedRecordID = CInt(txtUnlockRecordID.Value)

                If Me.Lock_Lookup(intLockedRecordID) = intReqUserID Then
                    Me.Lock_Unlock_Record(intLockedRecordID, 0)
                End If

                intLockedRecordID = 0
            End If

            'REFORMAT THE RECORDS
            Try
                ' The export asks for page 1 with up to 500 rows, so it holds at most the first
                ' 500 matches in the chosen order.
                If blnPrint Then
                    intPageNum = 1
                    intPageSize = 500
                End If

                ' Dispatches on record type and form: three types times two forms select one of
                ' six search methods, each filling dgSearchResults and intTotalRecords. intTemp
                ' holds the signed sort ID read above. The first-form methods build a Like filter
                ' from intSearchWithin; the FT methods receive it but do not read it.
                Select Case intRequestTypeID
                    Case 1
                        strTabName = oGlobalSettings.SysLabels("SysLabel1") & " Search"
                        If hdnSearchMethod.Value = "0" Then
                            Me.Call_Search_By_Page(strKeywords, intSearchWithin, intQueueID, intStatusID, strStartDate, strEndDate, intTemp, intPageNum, intPageSize, intTotalRecords)
                        ElseIf hdnSearchMethod.Value = "1" Then
                            Me.FTCall_Search_By_Page(strKeywords, intSearchWithin, intQueueID, intStatusID, strStartDate, strEndDate, intTemp, intPageNum, intPageSize, intTotalRecords)
                        End If
                    Case 4
                        strTabName = oGlobalSettings.SysLabels("SysLabel33") & " Search"
                        If hdnSearchMethod.Value = "0" Then
                            Me.Problem_Search_By_Page(strKeywords, intSearchWithin, intQueueID, intStatusID, strStartDate, strEndDate, intTemp, intPageNum, intPageSize, intTotalRecords)
                        ElseIf hdnSearchMethod.Value = "1" Then
                            Me.FTProblem_Search_By_Page(strKeywords, intSearchWithin, intQueueID, intStatusID, strStartDate, strEndDate, intTemp, intPageNum, intPageSize, intTotalRecords)
                        End If
                    Case 8
                        strTabName = oGlobalSettings.SysLabels("SysLabel41") & " Search"
                        If hdnSearchMethod.Value = "0" Then
                            Me.ChangeRequest_Search_By_Page(strKeywords, intSearchWithin, intQueueID, intStatusID, strStartDate, strEndDate, intTemp, intPageNum, intPageSize, intTotalRecords)
                        ElseIf hdnSearchMethod.Value = "1" Then
                            Me.FTChangeRequest_Search_By_Page(strKeywords, intSearchWithin, intQueueID, intStatusID, strStartDate, strEndDate, intTemp, intPageNum, intPageSize, intTotalRecords)
                        End If
                End Select
            Catch errSQL As SqlException
                ' For any SqlException, the full source, message and stack trace go into
                ' Session("HD_ERROR") as an HTML table. The page then shows a fixed message about
                ' search run time with a link to SystemError.aspx.
                Session("HD_ERROR") = "<table border=""0"" cellpadding=""6"" cellspacing=""0"" border=""0"" class=""style1""><tr><td align=""left"" valign=""top"" colspan=""3""><b>Source: </b></td></tr><tr><td align=""left"" valign=""top"" width=""20"" nowrap=""nowrap"">&nbsp;</td><td align=""left"" valign=""top"" colspan=""2"">" & errSQL.Source & "</td></tr><tr><td align=""left"" valign=""top"" colspan=""3""><b>Message: </b></td></tr><tr><td align=""left"" valign=""top"" width=""20"" nowrap=""nowrap"">&nbsp;</td><td align=""left"" valign=""top"" colspan=""2"">" & errSQL.Message & "</td></tr><tr><td align=""left"" valign=""top"" colspan=""3""><b>Stack Trace: </b></td></tr><tr><td align=""left"" valign=""top"" width=""20"" nowrap=""nowrap"">&nbsp;</td><td align=""left"" valign=""top"" colspan=""2"">" & errSQL.StackTrace & "</td></tr><tr><td align=""left"" valign=""top"" width=""20"" nowrap=""nowrap"">&nbsp;</td><td align=""left"" valign=""top"" width=""60"" nowrap=""nowrap"">&nbsp;</td><td align=""left"" valign=""top"" width=""100%"">&nbsp;</td></tr></table><br />"

                ' -1 marks a failed search, so the block below hides the grid without writing the
                ' no-records text over the error message.
                intTotalRecords = -1
                ltSysMsg.Text = "<br />&nbsp;&nbsp;<b>Search Error</b><br />&nbsp;&nbsp;Message:<br />&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;Search took too long to perform. Try to narrow your search criteria.<br />&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;<a href=""SystemError.aspx"" target=""_blank"">Click here</a> to view the actual error."
            Catch Err As Exception
                ' Other exceptions show their source and message inline. The stack trace is
                ' appended only when AppConfiguration.Debug is set.
                intTotalRecords = -1

                Me.ltSysMsg.Text = "<br />&nbsp;&nbsp;<b>Search Error</b><br />&nbsp;&nbsp;Source:<br />&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" & Err.Source _
                    & "&nbsp;&nbsp;Message:<br />&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" & Err.Message
                If AppConfiguration.Debug Then
                    ltSysMsg.Text &= "&nbsp;&nbsp;Message:<br />&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" & Err.StackTrace
                End If
            End Try

            ' There are three outcomes. A total of 0 shows the no-records text and hides the grid.
            ' -1 keeps the error text, hides the grid and resets the count to 0, so the page
            ' arithmetic below gives 0 pages. Any other total clears the message and shows the
            ' pager and grid.
            If intTotalRecords = 0 Then
                ltSysMsg.Text = "<br>&nbsp;&nbsp;<b>No Records To Display</b>"
                txtMaxPages.Value = "1"
                tblPager.Visible = False
                dgSearchResults.Visible = False
            ElseIf intTotalRecords = -1 Then
                intTotalRecords = 0
                txtMaxPages.Value = "1"
                tblPager.Visible = False
                dgSearchResults.Visible = False
            Else
                ltSysMsg.Text = ""
                tblPager.Visible = True
                dgSearchResults.Visible = True
            End If

            lblPageNum.Text = intPageNum.ToString()
            ' The page count is the total divided by the page size, rounded up. For example, 23
            ' records at 10 per page gives 2.3 and so 3 pages, while 0 records gives 0 pages. In
            ' export mode the size is 500, so 23 records gives 1 page.
            intMaxPages = CInt(Math.Ceiling(intTotalRecords / intPageSize))
            lblNumPages.Text = intMaxPages.ToString()
            lblNumRecords.Text = intTotalRecords.ToString()

            ' SetPaging reads intMaxPages and intPageNum, so it must follow the calculation above.
            SetPaging()

            ' Writes the state back for the next postback. txtDir returns to 0, so a later
            ' postback that sets no direction stays on this page.
            lstPageNum.Value = intPageNum.ToString()
            txtMaxPages.Value = intMaxPages.ToString()
            txtDir.Value = "0"
            ' Rebinds the page after the search has set strTabName and the pager values.
            Page.DataBind()

            ' Export path: the header and search areas are hidden, the response is labelled as an
            ' Excel file named Report.xls, and only the grid's HTML is written. Response.End stops
            ' the request there, so the rest of the page is not rendered after the grid.
            If blnPrint Then
                divHeader.Visible = False
                divSearch.Visible = False

                Response.ContentType = "application/vnd.ms-excel"
                Response.AddHeader("Content-Disposition", "filename=Report.xls")
                Response.Charset = ""
                ' Column 0 is dropped from the export, and view state is switched off before the
                ' grid is rendered on its own.
                dgSearchResults.Columns(0).Visible = False
                EnableViewState = False

                Dim oStringWriter As New System.IO.StringWriter()

                Dim oHtmlTextWriter As New HtmlTextWriter(oStringWriter)
                dgSearchResults.RenderControl(oHtmlTextWriter)
                Response.Write(oStringWriter.ToString())
                Response.End()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the page selector from 1 to intMaxPages and selects the current page. For example,
    ''' with 3 pages on page 2 it holds 1, 2 and 3 with item index 1 selected. Because the list is
    ''' cleared first, item index i - 1 is page i. With 0 pages it holds a single "1".
    ''' </summary>
    Sub SetPaging()
        lstPageNum.Items.Clear()

        Dim i As Integer = 1

        If intMaxPages > 0 Then
            For i = 1 To intMaxPages
                lstPageNum.Items.Add(New ListItem(i, i))
                If intPageNum = i Then
                    lstPageNum.Items(i - 1).Selected = True
                End If
            Next
        Else
            lstPageNum.Items.Add(New ListItem("1", "1"))
        End If
    End Sub

    ''' <summary>
    ''' Fills one set of day, month and year pickers in both forms and selects the given date. Mode
    ''' 1 fills the start pickers (field2-4 and FTfield2-4), mode 2 the end pickers (field5-7 and
    ''' FTfield5-7), and any other mode does nothing. Items are appended, not cleared, so each call
    ''' adds a further set. Returns True in every case.
    ''' </summary>
    Public Function Set_Date(ByVal intMode As Integer, ByVal intTheDay As Integer, ByVal intTheMonth As Integer, ByVal intTheYear As Integer) As Boolean
        Dim i As Integer = 0
        Dim strList As String = String.Empty
        Dim intMaximumDays As Integer = 0
        ' Days per month indexed 1..12. Index 0 is unused, and February's entry is replaced by the
        ' leap test below.
        Dim intDaysPerMonthArray(12) As Integer

        intDaysPerMonthArray(1) = 31
        intDaysPerMonthArray(2) = 28
        intDaysPerMonthArray(3) = 31
        intDaysPerMonthArray(4) = 30
        intDaysPerMonthArray(5) = 31
        intDaysPerMonthArray(6) = 30
        intDaysPerMonthArray(7) = 31
        intDaysPerMonthArray(8) = 31
        intDaysPerMonthArray(9) = 30
        intDaysPerMonthArray(10) = 31
        intDaysPerMonthArray(11) = 30
        intDaysPerMonthArray(12) = 31

        Select Case intMode
            Case 1
                If intTheMonth = 2 Then
                    ' February has 29 days when the year divides evenly by 4, detected by
                    ' comparing the quotient with its Int; otherwise it has 28. Other months read
                    ' the table. The day list then holds 01 up to 28, 29, 30 or 31, with values
                    ' 1..n.
                    If intTheYear / 4 = Int(intTheYear / 4) Then
                        intMaximumDays = 29
                    Else
                        intMaximumDays = 28
                    End If
                Else
                    intMaximumDays = intDaysPerMonthArray(intTheMonth)
                End If

                For i = 1 To intMaximumDays
                    strList = i.ToString("00")
                    field2.Items.Add(New ListItem(strList, i))
                    FTfield2.Items.Add(New ListItem(strList, i))
                Next

                field2.DataBind()
                FTfield2.DataBind()

                ' FindByValue returns Nothing when the day is missing, and IndexOf(Nothing) gives
                ' -1. The selection is therefore set only when the value exists; the same guard
                ' follows each picker.
                i = field2.Items.IndexOf(field2.Items.FindByValue(intTheDay.ToString()))
                If i <> -1 Then field2.SelectedIndex = i

                i = FTfield2.Items.IndexOf(FTfield2.Items.FindByValue(intTheDay.ToString()))
                If i <> -1 Then FTfield2.SelectedIndex = i

                For i = 1 To 12
                    strList = i.ToString("00")
                    field3.Items.Add(New ListItem(strList, i))
                    FTfield3.Items.Add(New ListItem(strList, i))
                Next

                field3.DataBind()
                FTfield3.DataBind()

                i = field3.Items.IndexOf(field3.Items.FindByValue(intTheMonth.ToString()))
                If i <> -1 Then field3.SelectedIndex = i

                i = FTfield3.Items.IndexOf(FTfield3.Items.FindByValue(intTheMonth.ToString()))
                If i <> -1 Then FTfield3.SelectedIndex = i

                ' The year list is fixed to 2000-2020, so a year outside that range finds no item
                ' and leaves the year picker unselected. FindByValue below receives the Integer
                ' year and relies on implicit conversion to String.
                For i = 2000 To 2020
                    strList = i.ToString()
                    field4.Items.Add(New ListItem(strList, strList))
                    FTfield4.Items.Add(New ListItem(strList, strList))
                Next

                field4.DataBind()
                FTfield4.DataBind()

                i = field4.Items.IndexOf(field4.Items.FindByValue(intTheYear))
                If i <> -1 Then field4.SelectedIndex = i

                i = FTfield4.Items.IndexOf(FTfield4.Items.FindByValue(intTheYear))
                If i <> -1 Then FTfield4.SelectedIndex = i
            ' Mode 2 repeats mode 1 for the end-date pickers, with the same day-count and year
            ' rules.
            Case 2
                If intTheMonth = 2 Then
                    If intTheYear / 4 = Int(intTheYear / 4) Then
                        intMaximumDays = 29
                    Else
                        intMaximumDays = 28
                    End If
                Else
                    intMaximumDays = intDaysPerMonthArray(intTheMonth)
                End If

                For i = 1 To intMaximumDays
                    strList = i.ToString("00")
                    field5.Items.Add(New ListItem(strList, i))
                    FTfield5.Items.Add(New ListItem(strList, i))
                Next

                field5.DataBind()
                FTfield5.DataBind()

                i = field5.Items.IndexOf(field5.Items.FindByValue(intTheDay.ToString()))
                If i <> -1 Then field5.SelectedIndex = i

                i = FTfield5.Items.IndexOf(FTfield5.Items.FindByValue(intTheDay.ToString()))
                If i <> -1 Then FTfield5.SelectedIndex = i

                For i = 1 To 12
                    strList = i.ToString("00")
                    field6.Items.Add(New ListItem(strList, i))
                    FTfield6.Items.Add(New ListItem(strList, i))
                Next

                field6.DataBind()
                FTfield6.DataBind()

                i = field6.Items.IndexOf(field6.Items.FindByValue(intTheMonth.ToString()))
                If i <> -1 Then field6.SelectedIndex = i

                i = FTfield6.Items.IndexOf(FTfield6.Items.FindByValue(intTheMonth.ToString()))
                If i <> -1 Then FTfield6.SelectedIndex = i

                For i = 2000 To 2020
                    strList = i.ToString()
                    field7.Items.Add(New ListItem(strList, strList))
                    FTfield7.Items.Add(New ListItem(strList, strList))
                Next

                field7.DataBind()
                FTfield7.DataBind()

                i = field7.Items.IndexOf(field7.Items.FindByValue(intTheYear))
                If i <> -1 Then field7.SelectedIndex = i

                i = FTfield7.Items.IndexOf(FTfield7.Items.FindByValue(intTheYear))
                If i <> -1 Then FTfield7.SelectedIndex = i

        End Select

        Return True
    End Function

    ''' <summary>
    ''' Fills both record-type lists from the licence, then loads the status lists for the requested
    ''' type. With a valid licence key type 1 is added, type 4 only when module 12 is licensed and
    ''' type 8 only when module 13 is licensed. These item values (1, 4, 8) are what Page_Load reads
    ''' back on postback. Without a valid key both lists stay empty, but the status lists are still
    ''' loaded.
    ''' </summary>
    Public Sub Set_SearchType(ByVal RecordTypeID As Integer)
        Dim oLicense As New ApplicationLicense

        oLicense.ConnectionString = strConnect

        If oLicense.CheckLicenseKey("") Then
            lstRecordType.Items.Add(New ListItem(oGlobalSettings.SysLabels("SysLabel21"), 1))
            lstFTRecordType.Items.Add(New ListItem(oGlobalSettings.SysLabels("SysLabel21"), 1))

            If oLicense.CheckModule(12) Then
                lstRecordType.Items.Add(New ListItem(oGlobalSettings.SysLabels("SysLabel36"), 4))
                lstFTRecordType.Items.Add(New ListItem(oGlobalSettings.SysLabels("SysLabel36"), 4))
            End If

            If oLicense.CheckModule(13) Then
                lstRecordType.Items.Add(New ListItem(oGlobalSettings.SysLabels("SysLabel44"), 8))
                lstFTRecordType.Items.Add(New ListItem(oGlobalSettings.SysLabels("SysLabel44"), 8))
            End If

            ' Selects the requested type by value in both forms.
            lstRecordType.Value = RecordTypeID
            lstFTRecordType.Value = RecordTypeID
        End If

        ' Only the requested type's statuses are loaded, into the lists shared by both forms. A
        ' type other than 1, 4 or 8 loads none.
        Select Case RecordTypeID
            Case 1 'calls
                Set_CallStatus(0)
            Case 4 'Problems
                Set_ProblemStatus(0)
            Case 8 'ChangeRequests
                Set_ChangeRequestStatus(0)
        End Select


        oLicense = Nothing
    End Sub

    ''' <summary>
    ''' Fills both queue lists with the active queues (QueueStatus = 1) the user belongs to, sorted
    ''' by name with QID as the value. A "Doesn't Matter" item with value -1 goes on top, and the
    ''' search methods turn -1 into all of the user's queues. intListValue 0 leaves that first item
    ''' selected; otherwise the matching queue is selected if present. Returns True.
    ''' </summary>
    Public Function Set_Queues(ByVal intUserID As Integer, ByVal intListValue As Integer) As Boolean
        Dim i As Integer = 0
        Dim oDatabase As New SqlDatabase(strConnect)
        Dim dsList As New DataSet

        ' Same membership join as Get_UserQueues, with ORDER BY QueueName added for display.
        strSQL = "SELECT tbl_QueueUsers.UserID, tbl_QueueUsers.QueueID AS QID, tbl_Queues.QueueName, tbl_Queues.QueueStatus FROM tbl_QueueUsers INNER JOIN tbl_Queues ON tbl_QueueUsers.QueueID = tbl_Queues.QueueID WHERE UserID = " & intUserID.ToString() & " AND QueueStatus = 1 ORDER BY QueueName"
        dsList = oDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        lstQueue.DataSource = dsList.Tables(0).DefaultView
        lstQueue.DataValueField = "QID"
        lstQueue.DataTextField = "QueueName"
        lstQueue.DataBind()

        lstQueue.Items.Insert(0, New ListItem("Doesn't Matter", "-1"))

        If intListValue <> 0 Then
            i = lstQueue.Items.IndexOf(lstQueue.Items.FindByValue(intListValue.ToString()))
            If i <> -1 Then lstQueue.SelectedIndex = i
        End If

        ' The second form's list is bound to the same DefaultView, so both lists hold identical
        ' items.
        lstFTQueue.DataSource = dsList.Tables(0).DefaultView
        lstFTQueue.DataValueField = "QID"
        lstFTQueue.DataTextField = "QueueName"
        lstFTQueue.DataBind()

        lstFTQueue.Items.Insert(0, New ListItem("Doesn't Matter", "-1"))

        If intListValue <> 0 Then
            i = lstFTQueue.Items.IndexOf(lstFTQueue.Items.FindByValue(intListValue.ToString()))
            If i <> -1 Then lstFTQueue.SelectedIndex = i
        End If


        dsList.Dispose()
        dsList = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Loads call statuses into both status lists in ID order, then inserts two fixed items ahead
    ''' of them: "Doesn't Matter" (101) at index 0 and "Current" (100) at index 1. The inserts run
    ''' after DataBind because binding replaces a list's items. With intListValue 0 the first item,
    ''' 101, stays selected. The search methods pass the selected number as ReqStatusID and replace
    ''' 0 with 100.
    ''' </summary>
    Public Function Set_CallStatus(ByVal intListValue As Integer) As Boolean
        Dim i As Integer = 0
        Dim oDatabase As New SqlDatabase(strConnect)
        Dim dsList As New DataSet

        lstStatus.Items.Clear()
        strSQL = "Select CallStatusID, CallStatusTitle From tbl_CallStatus Order By CallStatusID"

        dsList = oDatabase.ExecuteDataSet(CommandType.Text, strSQL)
        lstStatus.DataSource = dsList.Tables(0).DefaultView
        lstStatus.DataValueField = "CallStatusID"
        lstStatus.DataTextField = "CallStatusTitle"
        lstStatus.DataBind()

        lstStatus.Items.Insert(0, New ListItem("Doesn't Matter", "101"))
        lstStatus.Items.Insert(1, New ListItem("Current", "100"))


        If intListValue <> 0 Then
            i = lstStatus.Items.IndexOf(lstStatus.Items.FindByValue(intListValue.ToString()))
            If i <> -1 Then lstStatus.SelectedIndex = i
        End If

        lstFTStatus.DataSource = dsList.Tables(0).DefaultView
        lstFTStatus.DataValueField = "CallStatusID"
        lstFTStatus.DataTextField = "CallStatusTitle"
        lstFTStatus.DataBind()

        lstFTStatus.Items.Insert(0, New ListItem("Doesn't Matter", "101"))
        lstFTStatus.Items.Insert(1, New ListItem("Current", "100"))


        If intListValue <> 0 Then
            i = lstFTStatus.Items.IndexOf(lstFTStatus.Items.FindByValue(intListValue.ToString()))
            If i <> -1 Then lstFTStatus.SelectedIndex = i
        End If

        dsList.Dispose()
        dsList = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Same pattern as Set_CallStatus using tbl_ProblemStatus. Both lists get the problem statuses,
    ''' with the 101 and 100 items on top.
    ''' </summary>
    Public Function Set_ProblemStatus(ByVal intListValue As Integer) As Boolean
        Dim i As Integer = 0
        Dim oDatabase As New SqlDatabase(strConnect)
        Dim dsList As New DataSet

        lstStatus.Items.Clear()
        strSQL = "Select ProblemStatusID, ProblemStatusTitle From tbl_ProblemStatus Order By ProblemStatusID"

        dsList = oDatabase.ExecuteDataSet(CommandType.Text, strSQL)
        lstStatus.DataSource = dsList.Tables(0).DefaultView
        lstStatus.DataValueField = "ProblemStatusID"
        lstStatus.DataTextField = "ProblemStatusTitle"
        lstStatus.DataBind()

        lstStatus.Items.Insert(0, New ListItem("Doesn't Matter", "101"))
        lstStatus.Items.Insert(1, New ListItem("Current", "100"))


        If intListValue <> 0 Then
            i = lstStatus.Items.IndexOf(lstStatus.Items.FindByValue(intListValue.ToString()))
            If i <> -1 Then lstStatus.SelectedIndex = i
        End If

        lstFTStatus.DataSource = dsList.Tables(0).DefaultView
        lstFTStatus.DataValueField = "ProblemStatusID"
        lstFTStatus.DataTextField = "ProblemStatusTitle"
        lstFTStatus.DataBind()

        lstFTStatus.Items.Insert(0, New ListItem("Doesn't Matter", "101"))
        lstFTStatus.Items.Insert(1, New ListItem("Current", "100"))


        If intListValue <> 0 Then
            i = lstFTStatus.Items.IndexOf(lstFTStatus.Items.FindByValue(intListValue.ToString()))
            If i <> -1 Then lstFTStatus.SelectedIndex = i
        End If

        dsList.Dispose()
        dsList = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Same pattern again using tbl_ChangeRequestStatus, with the 101 and 100 items on top.
    ''' </summary>
    Public Function Set_ChangeRequestStatus(ByVal intListValue As Integer) As Boolean
        Dim i As Integer = 0
        Dim oDatabase As New SqlDatabase(strConnect)
        Dim dsList As New DataSet

        lstStatus.Items.Clear()
        strSQL = "Select ChangeRequestStatusID, ChangeRequestStatusTitle From tbl_ChangeRequestStatus Order By ChangeRequestStatusID"

        dsList = oDatabase.ExecuteDataSet(CommandType.Text, strSQL)
        lstStatus.DataSource = dsList.Tables(0).DefaultView
        lstStatus.DataValueField = "ChangeRequestStatusID"
        lstStatus.DataTextField = "ChangeRequestStatusTitle"
        lstStatus.DataBind()

        lstStatus.Items.Insert(0, New ListItem("Doesn't Matter", "101"))
        lstStatus.Items.Insert(1, New ListItem("Current", "100"))


        If intListValue <> 0 Then
            i = lstStatus.Items.IndexOf(lstStatus.Items.FindByValue(intListValue.ToString()))
            If i <> -1 Then lstStatus.SelectedIndex = i
        End If

        lstFTStatus.DataSource = dsList.Tables(0).DefaultView
        lstFTStatus.DataValueField = "ChangeRequestStatusID"
        lstFTStatus.DataTextField = "ChangeRequestStatusTitle"
        lstFTStatus.DataBind()

        lstFTStatus.Items.Insert(0, New ListItem("Doesn't Matter", "101"))
        lstFTStatus.Items.Insert(1, New ListItem("Current", "100"))


        If intListValue <> 0 Then
            i = lstFTStatus.Items.IndexOf(lstFTStatus.Items.FindByValue(intListValue.ToString()))
            If i <> -1 Then lstFTStatus.SelectedIndex = i
        End If

        dsList.Dispose()
        dsList = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Lists every field row whose label is non-empty, using the row number as the value, then puts
    ''' "All Fields" (0) on top. The search methods use that value directly: 0 searches all rows,
    ''' and any other number indexes column 2 of strSearchAreas. Only the first form has this list.
    ''' </summary>
    Public Function Set_SearchWithin(ByVal intListValue As Integer) As Boolean
        Dim i As Integer = 0

        ' UBound without a dimension argument gives the first dimension's upper bound, 31, so rows
        ' 1-31 are visited.
        For i = 1 To UBound(strSearchAreas)
            If strSearchAreas(i, 1) <> "" Then
                lstSearchWithin.Items.Add(New ListItem(strSearchAreas(i, 1), i.ToString))
            End If
        Next

        lstSearchWithin.DataBind()
        lstSearchWithin.Items.Insert(0, New ListItem("All Fields", "0"))

        If intListValue <> 0 Then
            i = lstSearchWithin.Items.IndexOf(lstSearchWithin.Items.FindByValue(intListValue.ToString()))
            If i <> -1 Then lstSearchWithin.SelectedIndex = i
        End If

        Return True
    End Function

    ''' <summary>
    ''' Adds the four date fields (values 1-4) to both date-field lists. The search methods send the
    ''' selected value as DateMode. Each call appends, so it runs once on first load.
    ''' </summary>
    Public Function Set_DateFields(ByVal intListValue As Integer) As Boolean
        Dim i As Integer = 0

        lstDateField.Items.Add(New ListItem("Logged Date", "1"))
        lstDateField.Items.Add(New ListItem("Due Date", "2"))
        lstDateField.Items.Add(New ListItem("Est Solution Date", "3"))
        lstDateField.Items.Add(New ListItem("Closed Date", "4"))
        lstDateField.DataBind()

        If intListValue <> 0 Then
            i = lstDateField.Items.IndexOf(lstDateField.Items.FindByValue(intListValue.ToString()))
            If i <> -1 Then lstDateField.SelectedIndex = i
        End If

        lstFTDateField.Items.Add(New ListItem("Logged Date", "1"))
        lstFTDateField.Items.Add(New ListItem("Due Date", "2"))
        lstFTDateField.Items.Add(New ListItem("Est Solution Date", "3"))
        lstFTDateField.Items.Add(New ListItem("Closed Date", "4"))
        lstFTDateField.DataBind()


        If intListValue <> 0 Then
            i = lstFTDateField.Items.IndexOf(lstFTDateField.Items.FindByValue(intListValue.ToString()))
            If i <> -1 Then lstFTDateField.SelectedIndex = i
        End If

        Return True
    End Function

    ''' <summary>
    ''' Adds the two match modes to both lists. The first-form search methods treat 1 ("Any Words")
    ''' as split-into-words and 2 ("Exact Phrase") as one whole string; the FT methods pass 1 or 2
    ''' on as SearchUsing. Page_Load passes 2 when the address keywords were quoted.
    ''' </summary>
    Public Function Set_SearchUsing(ByVal intListValue As Integer) As Boolean
        Dim i As Integer = 0

        lstSearchUsing.Items.Add(New ListItem("Any Words", "1"))
        lstSearchUsing.Items.Add(New ListItem("Exact Phrase", "2"))
        lstSearchUsing.DataBind()

        If intListValue <> 0 Then
            i = lstSearchUsing.Items.IndexOf(lstSearchUsing.Items.FindByValue(intListValue.ToString()))
            If i <> -1 Then lstSearchUsing.SelectedIndex = i
        End If

        lstFTSearchUsing.Items.Add(New ListItem("Any Words", "1"))
        lstFTSearchUsing.Items.Add(New ListItem("Exact Phrase", "2"))
        lstFTSearchUsing.DataBind()

        If intListValue <> 0 Then
            i = lstFTSearchUsing.Items.IndexOf(lstFTSearchUsing.Items.FindByValue(intListValue.ToString()))
            If i <> -1 Then lstFTSearchUsing.SelectedIndex = i
        End If

        Return True
    End Function


    ' UNLOCK THE RECORD
    Public Function Lock_Unlock_Record(ByVal intRecordID As Integer, ByVal intStatus As Integer) As Boolean
        ' Writes intStatus into the lock column of the table chosen by intRecordTypeID (tbl_Calls,
        ' tbl_Problems or tbl_ChangeRequests), and Page_Load passes 0 to clear a lock. The lock
        ' column holds a user ID, as Lock_Lookup's comparison in Page_Load and the lock-holder
        ' join in Fast_Call_Search_By_Page show. Returns True once the statement has run.
        Dim oDatabase As New SqlDatabase(strConnect)

        Select Case intRecordTypeID
            Case 1
                strSQL = "UPDATE tbl_Calls SET CallLocked = " & intStatus.ToString & " WHERE CallID = " & intRecordID.ToString
            Case 4
                strSQL = "UPDATE tbl_Problems SET ProblemLocked = " & intStatus.ToString & " WHERE ProblemID = " & intRecordID.ToString
            Case 8
                strSQL = "UPDATE tbl_ChangeRequests SET ChangeRequestLocked = " & intStatus.ToString & " WHERE ChangeRequestID = " & intRecordID.ToString
        End Select

        oDatabase.ExecuteNonQuery(CommandType.Text, strSQL)

        oDatabase = Nothing

        Return True
    End Function

    'LOOKUP LOCKED BY
    Public Function Lock_Lookup(ByVal intRecordID As Integer) As Integer
        ' Returns the lock value of a record from the table picked by intRecordTypeID, read under
        ' the alias RecordLocked. No row, or a null lock, gives 0. Page_Load compares the result
        ' with the current user's ID.
        Dim oDatabase As New SqlDatabase(strConnect)
        Dim drList As SqlDataReader
        Dim intTemp As Integer = 0

        Select Case intRecordTypeID
            Case 1
                strSQL = "SELECT CallLocked As RecordLocked FROM tbl_Calls WHERE CallID = " & intRecordID.ToString
            Case 4
                strSQL = "SELECT ProblemLocked As RecordLocked FROM tbl_Problems WHERE ProblemID = " & intRecordID.ToString
            Case 8
                strSQL = "SELECT ChangeRequestLocked As RecordLocked FROM tbl_ChangeRequests WHERE ChangeRequestID = " & intRecordID.ToString
        End Select

        drList = oDatabase.ExecuteReader(CommandType.Text, strSQL)

        If drList.Read() Then
            If Not IsDBNull(drList("RecordLocked")) Then
                intTemp = CType(drList("RecordLocked"), Integer)
            End If
        End If

        drList.Close()
        drList = Nothing
        oDatabase = Nothing

        Return intTemp
    End Function

    '***************************
    '**CHECK OUT DB-SEARCH
    'DB SEARCH BY PAGE
    Public Function Call_Search_By_Page(ByVal strKeywords As String, ByVal intSearchWithin As Integer, ByVal intQueueID As Integer, ByVal intCallStatusID As Integer, ByVal strStartDate As String, ByVal strEndDate As String, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean
        ' Builds a Like filter over the call view and runs sp_Call_Search_By_Page for one page. It
        ' picks word-by-word or whole-string matching, ORs together one Like per word per searched
        ' field, ANDs the result with a queue condition and optionally audits. It then passes
        ' filter, status, sort, paging, date mode and date strings to the procedure, binds the
        ' returned table and reads TotalRecords. Finally it rewrites the ten sortable header
        ' links.
        Dim alColOrdIDs(10) As Integer
        Dim i As Integer = 0
        Dim intTemp As Integer = 0
        Dim intTemp2 As Integer = 0
        Dim intColOrd As Integer = 0
        Dim strQueueList As String = String.Empty
        Dim strFilter As String = String.Empty
        Dim strSearchArea As String = String.Empty
        Dim strStoredProc As String = String.Empty
        Dim aryKeywords() As String
        Dim blnExact As Boolean = False
        Dim intUB As Integer = 0
        Dim intSearch As Integer = 0

        'INITIALISE CERTAIN VARIABLES
        strKeywords = Replace(strKeywords, "'", "''")

        ' Single quotes were doubled just above (O'Brien becomes O''Brien), so each word stays
        ' inside its quoted Like pattern. The match mode comes from the first form's list: 2 keeps
        ' the whole string, while 1 and any other value split it into words.
        intTemp = CType(lstSearchUsing.SelectedItem.Value, Integer)
        Select Case intTemp
            Case 1
                blnExact = True
            Case 2
                blnExact = False
            Case Else
                blnExact = True
        End Select

        If blnExact Then
            ' Splitting on single spaces leaves empty entries for repeated spaces, and FindAll
            ' drops them, so "disk  full" gives {"disk", "full"} and intUB 1. Empty or all-space
            ' input leaves nothing, so the array becomes {""}, which produces Like '%%' and
            ' matches every non-null value.
            aryKeywords = Array.FindAll(Split(strKeywords, " "), Function(strWord As String) strWord <> "")
            If aryKeywords.Length = 0 Then
                aryKeywords = New String() {""}
            End If
            intUB = UBound(aryKeywords)
        Else
            intUB = 0
            ReDim aryKeywords(intUB)
            aryKeywords(0) = strKeywords
        End If

        strFilter = ""

        ' 0 ("All Fields") loops over all 31 rows. Any other value makes a single pass that uses
        ' intSearchWithin as the row.
        If intSearchWithin = 0 Then
            intSearch = UBound(strSearchAreas)
        Else
            intSearch = 1
        End If

        For intTemp = 1 To intSearch
            If intSearch = 1 Then
                intTemp2 = intSearchWithin
            Else
                intTemp2 = intTemp
            End If

            ' Example for field 1 with the words disk and full: "vew_CallAndAuditDetails.Subject
            ' Like '%disk%' Or vew_CallAndAuditDetails.Subject Like '%full%'". With All Fields,
            ' each row's terms are joined to the next row's by another " Or ". The result is 31
            ' times the word count of terms in one flat OR chain.
            For i = 0 To intUB
                strFilter = strFilter & strSearchAreas(intTemp2, 2) & " Like '%" & aryKeywords(i) & "%'"

                If i <> intUB And intUB <> 0 Then
                    strFilter = strFilter & " Or "
                End If
            Next

            ' The row separator is added after every row except the last, and only when searching
            ' all fields, so the chain does not end with a trailing Or.
            If intTemp <> intSearch And intSearch <> 1 Then
                strFilter = strFilter & " Or "
            End If
        Next

        'BUILD WHERE-CLAUSE I.E. ONLY SHOW ITEMS IN THE SELECTED QUEUE
        If intQueueID = -1 Then 'If They Want to Load Any Department
            ' -1 means any of the user's queues: their active queue IDs go into an IN list, or
            ' QueueID = 0 when they have none. The Like chain is wrapped in parentheses first, so
            ' the AND applies to the whole OR chain.
            strQueueList = Get_UserQueues(intReqUserID)

            If strQueueList <> "" Then
                strFilter = "(" & strFilter & ") AND (vew_CallAndAuditDetails.QueueID IN (" & strQueueList & ")) "
            Else
                strFilter = "(" & strFilter & ") AND (vew_CallAndAuditDetails.QueueID = 0) "
            End If
        Else
            ' A specific queue is kept only if the user is a member. Otherwise it becomes 0 and
            ' the filter asks for QueueID = 0.
            If oSecurityCheck.IsQueueMember(intQueueID) = False Then
                intQueueID = 0
            End If

            strFilter = "(" & strFilter & ") AND (vew_CallAndAuditDetails.QueueID = " & intQueueID.ToString & ") "
        End If

        'BUILD FILTER_STATUS
        Dim intDateMode As Integer = 0
        ' DateMode is read from the first form's date-field list, which holds the values 1-4 from
        ' Set_DateFields.
        intDateMode = CType(lstDateField.SelectedItem.Value, Integer)

        ' When access auditing is on, the procedure name, full filter, status, date mode and date
        ' strings go through SetUserAccessAudit for the user taken from Session("HD_USER"). The
        ' remaining numeric arguments are fixed values.
        If oGlobalSettings.UserAccessAudit Then
            Dim strAuditDetails As String = String.Empty
            strAuditDetails = "Sproc: sp_Call_Search_By_Page" & vbCrLf & _
                              "Filter: " & strFilter & vbCrLf & _
                              "ReqStatusID: " & intCallStatusID.ToString() & vbCrLf & _
                              "DateMode: " & intDateMode.ToString() & vbCrLf & _
                              "StartDate: " & strStartDate & vbCrLf & _
                              "EndDate: " & strEndDate & vbCrLf
            oSecurityCheck.SetUserAccessAudit(CType(Session("HD_USER"), UserDetails).UserID, 0, 7, 0, 0, strAuditDetails)
        End If

        'Build the Actual Query To Display those Records

        If strSearchConnect = "" Then strSearchConnect = strConnect
        ' The search runs on the search connection, or on strConnect when that is empty. The
        ' fallback is stored in the field, so later calls in the same request find it set.
        Dim oDatabase As New SqlDatabase(strSearchConnect)
        Dim dsSearchResults As New DataSet
        Dim oCommand As DbCommand
        oCommand = oDatabase.GetStoredProcCommand("sp_Call_Search_By_Page")
        ' The timeout comes from settings, and a SqlException raised here is caught in Page_Load.
        oCommand.CommandTimeout = oGlobalSettings.SQLCommandTimeout
        oDatabase.AddInParameter(oCommand, "Filter", SqlDbType.NVarChar, strFilter)


        ' Status 0 is sent as 100. Every other value, including 101 and 100 from the fixed list
        ' items, passes through unchanged.
        If intCallStatusID <> 0 Then
            oDatabase.AddInParameter(oCommand, "ReqStatusID", SqlDbType.Int, intCallStatusID)
        Else
            oDatabase.AddInParameter(oCommand, "ReqStatusID", SqlDbType.Int, 100)
        End If

        ' Sort ID encoding: the absolute value is the column and the sign the direction. 3 sends
        ' SortBy 3 with SortOrder 0, -3 sends SortBy 3 with SortOrder 1, and 0 sends SortBy 0 with
        ' SortOrder 1.
        oDatabase.AddInParameter(oCommand, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))

        If intOrderByID > 0 Then
            oDatabase.AddInParameter(oCommand, "SortOrder", SqlDbType.Int, 0)
        Else
            oDatabase.AddInParameter(oCommand, "SortOrder", SqlDbType.Int, 1)
        End If
        oDatabase.AddInParameter(oCommand, "CurrentPage", SqlDbType.Int, intPageNum)
        oDatabase.AddInParameter(oCommand, "PageSize", SqlDbType.Int, intPageSize)

        oDatabase.AddInParameter(oCommand, "DateMode", SqlDbType.Int, intDateMode)

        oDatabase.AddInParameter(oCommand, "StartDate", SqlDbType.VarChar, strStartDate)
        oDatabase.AddInParameter(oCommand, "EndDate", SqlDbType.VarChar, strEndDate)

        ' TotalRecords is an Int output parameter of size 4. Its value is read only after
        ' ExecuteDataSet has run the command.
        oDatabase.AddOutParameter(oCommand, "TotalRecords", SqlDbType.Int, 4)

        dsSearchResults = oDatabase.ExecuteDataSet(oCommand)

        intTotalRecords = oDatabase.GetParameterValue(oCommand, "TotalRecords")

        ' The grid shows the first table the procedure returns. Page_Load decides from
        ' intTotalRecords whether the grid is visible.
        dgSearchResults.DataSource = dsSearchResults.Tables(0).DefaultView
        dgSearchResults.DataBind()

        oCommand.Dispose()
        oCommand = Nothing

        dsSearchResults.Dispose()
        dsSearchResults = Nothing

        oDatabase = Nothing

        ' Header sort IDs toggle. The column matching the current sort gets the current ID
        ' negated, and every other column gets its own positive number. Sorted by 3, header 3
        ' links to -3; sorted by -3, it links back to 3. With 0 no header matches, so all link to
        ' their positive numbers.
        For intTemp = 1 To 10
            If intTemp = Math.Abs(intOrderByID) Then
                intColOrd = intOrderByID * -1
            Else
                intColOrd = intTemp
            End If

            alColOrdIDs(intTemp) = intColOrd
        Next

        ' Grid columns 2-11 carry sort IDs 1-10, so the grid needs at least 12 columns; columns 0
        ' and 1 keep their existing headers. Each header's HTML passes through ConvertQuotes
        ' before assignment.
        dgSearchResults.Columns.Item(2).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(1).ToString() & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel2") & "</a>")
        dgSearchResults.Columns.Item(3).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(2).ToString() & ");' title='Click to sort'>Status</a>")
        dgSearchResults.Columns.Item(4).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(3).ToString() & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel11") & "</a>")
        dgSearchResults.Columns.Item(5).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(4).ToString() & ");' title='Click to sort'>Due Date</a>")
        dgSearchResults.Columns.Item(6).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(5).ToString() & ");' title='Click to sort'>Requestor(s)</a>")
        dgSearchResults.Columns.Item(7).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(6).ToString() & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel3") & "</a>")
        dgSearchResults.Columns.Item(8).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(7).ToString() & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel20") & "</a>")
        dgSearchResults.Columns.Item(9).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(8).ToString() & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel9") & "</a>")
        dgSearchResults.Columns.Item(10).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(9).ToString() & ");' title='Click to sort'>Logged By</a>")
        dgSearchResults.Columns.Item(11).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(10).ToString() & ");' title='Click to sort'>Logged</a>")
        Return True
    End Function
    ''' <summary>
    ''' Same steps as Call_Search_By_Page against vew_ProblemAndAuditDetails and
    ''' sp_Problem_Search_By_Page. Only the view in the queue condition, the audited procedure name
    ''' and the labels of header columns 2 and 7 differ. The Like terms come from strSearchAreas,
    ''' which Page_Load filled with problem-view columns for type 4.
    ''' </summary>
    Public Function Problem_Search_By_Page(ByVal strKeywords As String, ByVal intSearchWithin As Integer, ByVal intQueueID As Integer, ByVal intProblemStatusID As Integer, ByVal strStartDate As String, ByVal strEndDate As String, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean
        Dim alColOrdIDs(10) As Integer
        Dim i As Integer = 0
        Dim intTemp As Integer = 0
        Dim intTemp2 As Integer = 0
        Dim intColOrd As Integer = 0
        Dim strQueueList As String = String.Empty
        Dim strFilter As String = String.Empty
        Dim strSearchArea As String = String.Empty
        Dim strStoredProc As String = String.Empty
        Dim aryKeywords() As String
        Dim blnExact As Boolean = False
        Dim intUB As Integer = 0
        Dim intSearch As Integer = 0

        'INITIALISE CERTAIN VARIABLES
        strKeywords = Replace(strKeywords, "'", "''")

        intTemp = CType(lstSearchUsing.SelectedItem.Value, Integer)
        Select Case intTemp
            Case 1
                blnExact = True
            Case 2
                blnExact = False
            Case Else
                blnExact = True
        End Select

        If blnExact Then
            aryKeywords = Array.FindAll(Split(strKeywords, " "), Function(strWord As String) strWord <> "")
            If aryKeywords.Length = 0 Then
                aryKeywords = New String() {""}
            End If
            intUB = UBound(aryKeywords)
        Else
            intUB = 0
            ReDim aryKeywords(intUB)
            aryKeywords(0) = strKeywords
        End If

        strFilter = ""

        If intSearchWithin = 0 Then
            intSearch = UBound(strSearchAreas)
        Else
            intSearch = 1
        End If

        For intTemp = 1 To intSearch
            If intSearch = 1 Then
                intTemp2 = intSearchWithin
            Else
                intTemp2 = intTemp
            End If

            For i = 0 To intUB
                strFilter = strFilter & strSearchAreas(intTemp2, 2) & " Like '%" & aryKeywords(i) & "%'"

                If i <> intUB And intUB <> 0 Then
                    strFilter = strFilter & " Or "
                End If
            Next

            If intTemp <> intSearch And intSearch <> 1 Then
                strFilter = strFilter & " Or "
            End If
        Next

        'BUILD WHERE-CLAUSE I.E. ONLY SHOW ITEMS IN THE SELECTED QUEUE
        If intQueueID = -1 Then 'If They Want to Load Any Department
            ' Same queue rules as the call version, applied to the problem view's QueueID.
            strQueueList = Get_UserQueues(intReqUserID)

            If strQueueList <> "" Then
                strFilter = "(" & strFilter & ") AND (vew_ProblemAndAuditDetails.QueueID IN (" & strQueueList & ")) "
            Else
                strFilter = "(" & strFilter & ") AND (vew_ProblemAndAuditDetails.QueueID = 0) "
            End If
        Else
            If oSecurityCheck.IsQueueMember(intQueueID) = False Then
                intQueueID = 0
            End If

            strFilter = "(" & strFilter & ") AND (vew_ProblemAndAuditDetails.QueueID = " & intQueueID.ToString & ") "
        End If

        'BUILD FILTER_STATUS
        Dim intDateMode As Integer = 0
        intDateMode = CType(lstDateField.SelectedItem.Value, Integer)

        If oGlobalSettings.UserAccessAudit Then
            Dim strAuditDetails As String = String.Empty
            strAuditDetails = "Sproc: sp_Problem_Search_By_Page" & vbCrLf & _
                              "Filter: " & strFilter & vbCrLf & _
                              "ReqStatusID: " & intProblemStatusID.ToString() & vbCrLf & _
                              "DateMode: " & intDateMode.ToString() & vbCrLf & _
                              "StartDate: " & strStartDate & vbCrLf & _
                              "EndDate: " & strEndDate & vbCrLf
            oSecurityCheck.SetUserAccessAudit(CType(Session("HD_USER"), UserDetails).UserID, 0, 7, 0, 0, strAuditDetails)
        End If

        'Build the Actual Query To Display those Records
        If strSearchConnect = "" Then strSearchConnect = strConnect
        Dim oDatabase As New SqlDatabase(strSearchConnect)
        Dim dsSearchResults As New DataSet
        Dim oCommand As DbCommand
        oCommand = oDatabase.GetStoredProcCommand("sp_Problem_Search_By_Page")
        oCommand.CommandTimeout = oGlobalSettings.SQLCommandTimeout
        oDatabase.AddInParameter(oCommand, "Filter", SqlDbType.NVarChar, strFilter)


        If intProblemStatusID <> 0 Then
            oDatabase.AddInParameter(oCommand, "ReqStatusID", SqlDbType.Int, intProblemStatusID)
        Else
            oDatabase.AddInParameter(oCommand, "ReqStatusID", SqlDbType.Int, 100)
        End If

        oDatabase.AddInParameter(oCommand, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))

        If intOrderByID > 0 Then
            oDatabase.AddInParameter(oCommand, "SortOrder", SqlDbType.Int, 0)
        Else
            oDatabase.AddInParameter(oCommand, "SortOrder", SqlDbType.Int, 1)
        End If

        oDatabase.AddInParameter(oCommand, "CurrentPage", SqlDbType.Int, intPageNum)
        oDatabase.AddInParameter(oCommand, "PageSize", SqlDbType.Int, intPageSize)

        oDatabase.AddInParameter(oCommand, "DateMode", SqlDbType.Int, intDateMode)

        oDatabase.AddInParameter(oCommand, "StartDate", SqlDbType.VarChar, strStartDate)
        oDatabase.AddInParameter(oCommand, "EndDate", SqlDbType.VarChar, strEndDate)

        oDatabase.AddOutParameter(oCommand, "TotalRecords", SqlDbType.Int, 4)

        dsSearchResults = oDatabase.ExecuteDataSet(oCommand)

        intTotalRecords = oDatabase.GetParameterValue(oCommand, "TotalRecords")

        dgSearchResults.DataSource = dsSearchResults.Tables(0).DefaultView
        dgSearchResults.DataBind()

        oCommand.Dispose()
        oCommand = Nothing

        dsSearchResults.Dispose()
        dsSearchResults = Nothing

        oDatabase = Nothing

        For intTemp = 1 To 10
            If intTemp = Math.Abs(intOrderByID) Then
                intColOrd = intOrderByID * -1
            Else
                intColOrd = intTemp
            End If

            alColOrdIDs(intTemp) = intColOrd
        Next

        ' Header columns 2 and 7 use the problem-specific system labels, and the sort toggle is
        ' unchanged.
        dgSearchResults.Columns.Item(2).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(1).ToString() & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel34") & "</a>")
        dgSearchResults.Columns.Item(3).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(2).ToString() & ");' title='Click to sort'>Status</a>")
        dgSearchResults.Columns.Item(4).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(3).ToString() & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel11") & "</a>")
        dgSearchResults.Columns.Item(5).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(4).ToString() & ");' title='Click to sort'>Due Date</a>")
        dgSearchResults.Columns.Item(6).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(5).ToString() & ");' title='Click to sort'>Requestor(s)</a>")
        dgSearchResults.Columns.Item(7).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(6).ToString() & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel33") & "</a>")
        dgSearchResults.Columns.Item(8).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(7).ToString() & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel20") & "</a>")
        dgSearchResults.Columns.Item(9).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(8).ToString() & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel9") & "</a>")
        dgSearchResults.Columns.Item(10).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(9).ToString() & ");' title='Click to sort'>Logged By</a>")
        dgSearchResults.Columns.Item(11).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(10).ToString() & ");' title='Click to sort'>Logged</a>")
        Return True
    End Function
    ''' <summary>
    ''' Same steps as Call_Search_By_Page against vew_ChangeRequestAndAuditDetails and
    ''' sp_ChangeRequest_Search_By_Page. Row 3 of the field table searches PostImplementationReview
    ''' here instead of Solution.
    ''' </summary>
    Public Function ChangeRequest_Search_By_Page(ByVal strKeywords As String, ByVal intSearchWithin As Integer, ByVal intQueueID As Integer, ByVal intChangeRequestStatusID As Integer, ByVal strStartDate As String, ByVal strEndDate As String, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean
        Dim alColOrdIDs(10) As Integer
        Dim i As Integer = 0
        Dim intTemp As Integer = 0
        Dim intTemp2 As Integer = 0
        Dim intColOrd As Integer = 0
        Dim strQueueList As String = String.Empty
        Dim strFilter As String = String.Empty
        Dim strSearchArea As String = String.Empty
        Dim strStoredProc As String = String.Empty
        Dim aryKeywords() As String
        Dim blnExact As Boolean = False
        Dim intUB As Integer = 0
        Dim intSearch As Integer = 0

        'INITIALISE CERTAIN VARIABLES
        strKeywords = Replace(strKeywords, "'", "''")

        intTemp = CType(lstSearchUsing.SelectedItem.Value, Integer)
        Select Case intTemp
            Case 1
                blnExact = True
            Case 2
                blnExact = False
            Case Else
                blnExact = True
        End Select

        If blnExact Then
            aryKeywords = Array.FindAll(Split(strKeywords, " "), Function(strWord As String) strWord <> "")
            If aryKeywords.Length = 0 Then
                aryKeywords = New String() {""}
            End If
            intUB = UBound(aryKeywords)
        Else
            intUB = 0
            ReDim aryKeywords(intUB)
            aryKeywords(0) = strKeywords
        End If

        strFilter = ""

        If intSearchWithin = 0 Then
            intSearch = UBound(strSearchAreas)
        Else
            intSearch = 1
        End If

        For intTemp = 1 To intSearch
            If intSearch = 1 Then
                intTemp2 = intSearchWithin
            Else
                intTemp2 = intTemp
            End If

            For i = 0 To intUB
                strFilter = strFilter & strSearchAreas(intTemp2, 2) & " Like '%" & aryKeywords(i) & "%'"

                If i <> intUB And intUB <> 0 Then
                    strFilter = strFilter & " Or "
                End If
            Next

            If intTemp <> intSearch And intSearch <> 1 Then
                strFilter = strFilter & " Or "
            End If
        Next

        'BUILD WHERE-CLAUSE I.E. ONLY SHOW ITEMS IN THE SELECTED QUEUE
        If intQueueID = -1 Then 'If They Want to Load Any Department
            strQueueList = Get_UserQueues(intReqUserID)

            If strQueueList <> "" Then
                strFilter = "(" & strFilter & ") AND (vew_ChangeRequestAndAuditDetails.QueueID IN (" & strQueueList & ")) "
            Else
                strFilter = "(" & strFilter & ") AND (vew_ChangeRequestAndAuditDetails.QueueID = 0) "
            End If
        Else
            If oSecurityCheck.IsQueueMember(intQueueID) = False Then
                intQueueID = 0
            End If

            strFilter = "(" & strFilter & ") AND (vew_ChangeRequestAndAuditDetails.QueueID = " & intQueueID.ToString & ") "
        End If

        'BUILD FILTER_STATUS
        Dim intDateMode As Integer = 0
        intDateMode = CType(lstDateField.SelectedItem.Value, Integer)

        If oGlobalSettings.UserAccessAudit Then
            Dim strAuditDetails As String = String.Empty
            strAuditDetails = "Sproc: sp_ChangeRequest_Search_By_Page" & vbCrLf & _
                              "Filter: " & strFilter & vbCrLf & _
                              "ReqStatusID: " & intChangeRequestStatusID.ToString() & vbCrLf & _
                              "DateMode: " & intDateMode.ToString() & vbCrLf & _
                              "StartDate: " & strStartDate & vbCrLf & _
                              "EndDate: " & strEndDate & vbCrLf
            oSecurityCheck.SetUserAccessAudit(CType(Session("HD_USER"), UserDetails).UserID, 0, 7, 0, 0, strAuditDetails)
        End If

        If strSearchConnect = "" Then strSearchConnect = strConnect
        'Build the Actual Query To Display those Records
        Dim oDatabase As New SqlDatabase(strSearchConnect)
        Dim dsSearchResults As New DataSet
        Dim oCommand As DbCommand
        oCommand = oDatabase.GetStoredProcCommand("sp_ChangeRequest_Search_By_Page")
        oCommand.CommandTimeout = oGlobalSettings.SQLCommandTimeout
        oDatabase.AddInParameter(oCommand, "Filter", SqlDbType.NVarChar, strFilter)


        If intChangeRequestStatusID <> 0 Then
            oDatabase.AddInParameter(oCommand, "ReqStatusID", SqlDbType.Int, intChangeRequestStatusID)
        Else
            oDatabase.AddInParameter(oCommand, "ReqStatusID", SqlDbType.Int, 100)
        End If

        oDatabase.AddInParameter(oCommand, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))

        If intOrderByID > 0 Then
            oDatabase.AddInParameter(oCommand, "SortOrder", SqlDbType.Int, 0)
        Else
            oDatabase.AddInParameter(oCommand, "SortOrder", SqlDbType.Int, 1)
        End If

        oDatabase.AddInParameter(oCommand, "CurrentPage", SqlDbType.Int, intPageNum)
        oDatabase.AddInParameter(oCommand, "PageSize", SqlDbType.Int, intPageSize)

        oDatabase.AddInParameter(oCommand, "DateMode", SqlDbType.Int, intDateMode)

        oDatabase.AddInParameter(oCommand, "StartDate", SqlDbType.VarChar, strStartDate)
        oDatabase.AddInParameter(oCommand, "EndDate", SqlDbType.VarChar, strEndDate)

        oDatabase.AddOutParameter(oCommand, "TotalRecords", SqlDbType.Int, 4)

        dsSearchResults = oDatabase.ExecuteDataSet(oCommand)

        intTotalRecords = oDatabase.GetParameterValue(oCommand, "TotalRecords")

        dgSearchResults.DataSource = dsSearchResults.Tables(0).DefaultView
        dgSearchResults.DataBind()

        oCommand.Dispose()
        oCommand = Nothing

        dsSearchResults.Dispose()
        dsSearchResults = Nothing

        oDatabase = Nothing

        For intTemp = 1 To 10
            If intTemp = Math.Abs(intOrderByID) Then
                intColOrd = intOrderByID * -1
            Else
                intColOrd = intTemp
            End If

            alColOrdIDs(intTemp) = intColOrd
        Next

        ' Change-request labels on header columns 2 and 7, with sort IDs as in the call version.
        dgSearchResults.Columns.Item(2).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(1).ToString() & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel42") & "</a>")
        dgSearchResults.Columns.Item(3).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(2).ToString() & ");' title='Click to sort'>Status</a>")
        dgSearchResults.Columns.Item(4).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(3).ToString() & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel11") & "</a>")
        dgSearchResults.Columns.Item(5).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(4).ToString() & ");' title='Click to sort'>Due Date</a>")
        dgSearchResults.Columns.Item(6).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(5).ToString() & ");' title='Click to sort'>Requestor(s)</a>")
        dgSearchResults.Columns.Item(7).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(6).ToString() & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel41") & "</a>")
        dgSearchResults.Columns.Item(8).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(7).ToString() & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel20") & "</a>")
        dgSearchResults.Columns.Item(9).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(8).ToString() & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel9") & "</a>")
        dgSearchResults.Columns.Item(10).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(9).ToString() & ");' title='Click to sort'>Logged By</a>")
        dgSearchResults.Columns.Item(11).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(10).ToString() & ");' title='Click to sort'>Logged</a>")
        Return True
    End Function


    ''' <summary>
    ''' Call search done in two queries. It builds the same Like chain and queue condition as
    ''' Call_Search_By_Page and calls sp_Fast_Call_Search_By_Page for one page. It then collects the
    ''' CallIDs of that page and runs a second text query that loads display columns for those IDs,
    ''' and that second result is what the grid shows. TotalRecords still comes from the procedure.
    ''' </summary>
    Public Function Fast_Call_Search_By_Page(ByVal strKeywords As String, ByVal intSearchWithin As Integer, ByVal intQueueID As Integer, ByVal intCallStatusID As Integer, ByVal strStartDate As String, ByVal strEndDate As String, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean
        Dim alColOrdIDs(10) As Integer
        Dim i As Integer = 0
        Dim intTemp As Integer = 0
        Dim intTemp2 As Integer = 0
        Dim intColOrd As Integer = 0
        Dim strQueueList As String = String.Empty
        Dim strFilter As String = String.Empty
        Dim strSearchArea As String = String.Empty
        Dim strStoredProc As String = String.Empty
        Dim aryKeywords() As String
        Dim blnExact As Boolean = False
        Dim intUB As Integer = 0
        Dim intSearch As Integer = 0

        'INITIALISE CERTAIN VARIABLES
        strKeywords = Replace(strKeywords, "'", "''")

        intTemp = CType(lstSearchUsing.SelectedItem.Value, Integer)
        Select Case intTemp
            Case 1
                blnExact = True
            Case 2
                blnExact = False
            Case Else
                blnExact = True
        End Select

        If blnExact Then
            aryKeywords = Array.FindAll(Split(strKeywords, " "), Function(strWord As String) strWord <> "")
            If aryKeywords.Length = 0 Then
                aryKeywords = New String() {""}
            End If
            intUB = UBound(aryKeywords)
        Else
            intUB = 0
            ReDim aryKeywords(intUB)
            aryKeywords(0) = strKeywords
        End If

        strFilter = ""

        If intSearchWithin = 0 Then
            intSearch = UBound(strSearchAreas)
        Else
            intSearch = 1
        End If

        For intTemp = 1 To intSearch
            If intSearch = 1 Then
                intTemp2 = intSearchWithin
            Else
                intTemp2 = intTemp
            End If

            For i = 0 To intUB
                strFilter = strFilter & strSearchAreas(intTemp2, 2) & " Like '%" & aryKeywords(i) & "%'"

                If i <> intUB And intUB <> 0 Then
                    strFilter = strFilter & " Or "
                End If
            Next

            If intTemp <> intSearch And intSearch <> 1 Then
                strFilter = strFilter & " Or "
            End If
        Next

        'BUILD WHERE-CLAUSE I.E. ONLY SHOW ITEMS IN THE SELECTED QUEUE
        If intQueueID = -1 Then 'If They Want to Load Any Department
            ' Queue rules: -1 gives the user's queue list, or QueueID = 0 when they have none. A
            ' queue the user is not a member of becomes 0.
            strQueueList = Get_UserQueues(intReqUserID)

            If strQueueList <> "" Then
                strFilter = strFilter & " AND (vew_CallAndAuditDetails.QueueID IN (" & strQueueList & ")) "
            Else
                strFilter = strFilter & " AND (vew_CallAndAuditDetails.QueueID = 0) "
            End If
        Else
            If oSecurityCheck.IsQueueMember(intQueueID) = False Then
                intQueueID = 0
            End If

            strFilter = strFilter & " AND (vew_CallAndAuditDetails.QueueID = " & intQueueID.ToString & ") "
        End If


        'BUILD FILTER_STATUS
        Dim intDateMode As Integer = 0
        intDateMode = CType(lstDateField.SelectedItem.Value, Integer)

        ' Unlike the other search methods this one opens strConnect, so strSearchConnect has no
        ' effect here, and it writes no access audit.
        Dim oDatabase As New SqlDatabase(strConnect)
        Dim dsSearchResults As New DataSet
        Dim oCommand As DbCommand
        oCommand = oDatabase.GetStoredProcCommand("sp_Fast_Call_Search_By_Page")
        oCommand.CommandTimeout = oGlobalSettings.SQLCommandTimeout
        oDatabase.AddInParameter(oCommand, "Filter", SqlDbType.NVarChar, strFilter)


        If intCallStatusID <> 0 Then
            oDatabase.AddInParameter(oCommand, "ReqStatusID", SqlDbType.Int, intCallStatusID)
        Else
            oDatabase.AddInParameter(oCommand, "ReqStatusID", SqlDbType.Int, 100)
        End If

        oDatabase.AddInParameter(oCommand, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))

        If intOrderByID > 0 Then
            oDatabase.AddInParameter(oCommand, "SortOrder", SqlDbType.Int, 0)
        Else
            oDatabase.AddInParameter(oCommand, "SortOrder", SqlDbType.Int, 1)
        End If
        oDatabase.AddInParameter(oCommand, "CurrentPage", SqlDbType.Int, intPageNum)
        oDatabase.AddInParameter(oCommand, "PageSize", SqlDbType.Int, intPageSize)

        oDatabase.AddInParameter(oCommand, "DateMode", SqlDbType.Int, intDateMode)

        oDatabase.AddInParameter(oCommand, "StartDate", SqlDbType.VarChar, strStartDate)
        oDatabase.AddInParameter(oCommand, "EndDate", SqlDbType.VarChar, strEndDate)

        oDatabase.AddOutParameter(oCommand, "TotalRecords", SqlDbType.Int, 4)

        dsSearchResults = oDatabase.ExecuteDataSet(oCommand)

        ' The total comes from the procedure's output, even though the grid rows come from the
        ' second query.
        intTotalRecords = oDatabase.GetParameterValue(oCommand, "TotalRecords")

        Dim strIDList As String = ""
        Dim intPos As Integer = 0

        ' Collects the page's non-null CallID values into a comma-and-space list: rows with CallID
        ' 5, null and 9 give "5, 9". An empty page leaves the list empty, so the second query is
        ' skipped and the grid is not rebound in this call.
        For intPos = 0 To dsSearchResults.Tables(0).Rows.Count - 1
            If Not IsDBNull(dsSearchResults.Tables(0).Rows(intPos).Item("CallID")) Then
                If strIDList = "" Then
                    strIDList = dsSearchResults.Tables(0).Rows(intPos).Item("CallID")
                Else
                    strIDList = strIDList & ", " & dsSearchResults.Tables(0).Rows(intPos).Item("CallID")
                End If
            End If
        Next

        If strIDList <> "" Then

            ' Second query: DISTINCT rows from the call view for the listed IDs. It adds logged-by
            ' names from tbl_Users (LFN/LLN), owner names from DUMYTABLE (OFN/OLN) and lock-holder
            ' names from DUMYTABLE2 joined on CallLocked (LOCKFN/LOCKLN). It also brings the
            ' status title, the group name and NumAtt, a count of attachment rows for the call.
            strSQL = _
                    "SELECT DISTINCT vew_CallAndAuditDetails.CallID, vew_CallAndAuditDetails.DateEntered, " & _
                    "vew_CallAndAuditDetails.CallStatusID, vew_CallAndAuditDetails.HDUserID, " & _
                    "vew_CallAndAuditDetails.FirstName As CFN, vew_CallAndAuditDetails.LastName As CLN, " & _
                    "vew_CallAndAuditDetails.ReqFirstName As RFN, vew_CallAndAuditDetails.ReqLastName As RLN, " & _
                    "vew_CallAndAuditDetails.Subject, vew_CallAndAuditDetails.GroupID, " & _
                    "vew_CallAndAuditDetails.UserID, vew_CallAndAuditDetails.PriorityID, " & _
                    "vew_CallAndAuditDetails.DueDate, vew_CallAndAuditDetails.EstSolDate, " & _
                    "vew_CallAndAuditDetails.CallLocked, tbl_CallStatus.CallStatusTitle, " & _
                    "tbl_Users.FirstName As LFN, tbl_Users.LastName As LLN, tbl_Groups.GroupName, " & _
                    "DUMYTABLE.FirstName AS OFN, DUMYTABLE.LastName AS OLN, " & _
                    "DUMYTABLE2.FirstName AS LOCKFN, DUMYTABLE2.LastName AS LOCKLN, " & _
                    "(select count(CallID) from tbl_CallAuditAttach Where CallID= vew_CallAndAuditDetails.CallID) As NumAtt FROM vew_CallAndAuditDetails " & _
                    "LEFT OUTER JOIN tbl_Users DUMYTABLE ON vew_CallAndAuditDetails.UserID = DUMYTABLE.UserID " & _
                    "LEFT OUTER JOIN tbl_Users DUMYTABLE2 ON vew_CallAndAuditDetails.CallLocked = DUMYTABLE2.UserID " & _
                    "Left Outer Join tbl_CallStatus On vew_CallAndAuditDetails.CallStatusID = tbl_CallStatus.CallStatusID " & _
                    "Left Outer Join tbl_Users On vew_CallAndAuditDetails.HDUserID = tbl_Users.UserID " & _
                    "Left Outer Join tbl_Groups On vew_CallAndAuditDetails.GroupID = tbl_Groups.GroupID " & _
                    "WHERE vew_CallAndAuditDetails.CallID IN (" & strIDList & ")"

            Try
                ' Any failure in the second query is swallowed by the empty Catch, leaving the
                ' grid with whatever it was last bound to. The header links below are still
                ' rewritten.
                dsSearchResults.Clear()
                dsSearchResults = oDatabase.ExecuteDataSet(CommandType.Text, strSQL)

                dgSearchResults.DataSource = dsSearchResults.Tables(0).DefaultView
                dgSearchResults.DataBind()
            Catch

            End Try

        End If

        dsSearchResults.Dispose()
        dsSearchResults = Nothing

        oDatabase = Nothing

        ' Sort toggle and header labels are the same as in Call_Search_By_Page.
        For intTemp = 1 To 10
            If intTemp = Math.Abs(intOrderByID) Then
                intColOrd = intOrderByID * -1
            Else
                intColOrd = intTemp
            End If

            alColOrdIDs(intTemp) = intColOrd
        Next

        dgSearchResults.Columns.Item(2).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(1).ToString() & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel2") & "</a>")
        dgSearchResults.Columns.Item(3).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(2).ToString() & ");' title='Click to sort'>Status</a>")
        dgSearchResults.Columns.Item(4).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(3).ToString() & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel11") & "</a>")
        dgSearchResults.Columns.Item(5).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(4).ToString() & ");' title='Click to sort'>Due Date</a>")
        dgSearchResults.Columns.Item(6).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(5).ToString() & ");' title='Click to sort'>Requestor(s)</a>")
        dgSearchResults.Columns.Item(7).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(6).ToString() & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel3") & "</a>")
        dgSearchResults.Columns.Item(8).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(7).ToString() & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel20") & "</a>")
        dgSearchResults.Columns.Item(9).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(8).ToString() & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel9") & "</a>")
        dgSearchResults.Columns.Item(10).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(9).ToString() & ");' title='Click to sort'>Logged By</a>")
        dgSearchResults.Columns.Item(11).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(10).ToString() & ");' title='Click to sort'>Logged</a>")
        Return True
    End Function


    'NEW FULL TEXT SEARCH

    Public Function FTCall_Search_By_Page(ByVal strKeywords As String, ByVal intSearchWithin As Integer, ByVal intQueueID As Integer, ByVal intCallStatusID As Integer, ByVal strStartDate As String, ByVal strEndDate As String, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean
        ' Runs sp_Full_Text_Call_Search_By_Page for one page without building a Like filter. The
        ' keyword string and match mode go to the procedure as parameters, the queue restriction
        ' goes as a text list, and intSearchWithin is not read. Status, sort, paging, date mode
        ' and date strings are passed as in Call_Search_By_Page. The first result table is bound
        ' to the grid and the same header links are rebuilt.
        Dim alColOrdIDs(10) As Integer
        Dim i As Integer = 0
        Dim intTemp As Integer = 0
        Dim intTemp2 As Integer = 0
        Dim intColOrd As Integer = 0
        Dim strQueueList As String = String.Empty
        Dim strFilter As String = String.Empty
        Dim strSearchArea As String = String.Empty
        Dim strStoredProc As String = String.Empty
        Dim intSearchUsing As Integer = 0
        Dim dsSearchResults As New DataSet

        'INITIALISE CERTAIN VARIABLES
        strKeywords = Replace(strKeywords, "'", "''")

        ' The match mode comes from the second form's list: 1 stays 1, and 2 or anything else
        ' becomes 2. Keywords had single quotes doubled above, so the Keywords parameter and the
        ' audit text carry the doubled form.
        Select Case CType(lstFTSearchUsing.SelectedItem.Value, Integer)
            Case 1
                intSearchUsing = 1
            Case 2
                intSearchUsing = 2
            Case Else
                intSearchUsing = 2
        End Select


        'BUILD WHERE-CLAUSE I.E. ONLY SHOW ITEMS IN THE SELECTED QUEUE
        If intQueueID = -1 Then 'If They Want to Load Any Department
            ' Queue list for the procedure: -1 gives the user's active queue IDs, such as "3,7".
            ' When the user belongs to no queue it sends "-1" itself.
            strQueueList = Get_UserQueues(intReqUserID)

            If strQueueList = "" Then
                strQueueList = intQueueID.ToString
            End If
        Else
            ' A specific queue is sent as its number if the user is a member, and as "0"
            ' otherwise.
            If oSecurityCheck.IsQueueMember(intQueueID) = False Then
                intQueueID = 0
            End If

            strQueueList = intQueueID.ToString
        End If

        'BUILD FILTER_STATUS
        Dim intDateMode As Integer = 0
        ' DateMode comes from the second form's date-field list, not from lstDateField.
        intDateMode = CType(lstFTDateField.SelectedItem.Value, Integer)

        If strSearchConnect = "" Then strSearchConnect = strConnect

        ' The audit text records the keywords, match mode and queue list in place of a filter.
        If oGlobalSettings.UserAccessAudit Then
            Dim strAuditDetails As String = String.Empty
            strAuditDetails = "Sproc: sp_Full_Text_Call_Search_By_Page" & vbCrLf & _
                              "Keywords: " & strKeywords & vbCrLf & _
                              "SearchUsing: " & intSearchUsing.ToString() & vbCrLf & _
                              "ReqStatusID: " & intCallStatusID.ToString() & vbCrLf & _
                              "QueueList: " & strQueueList & vbCrLf & _
                              "DateMode: " & intDateMode.ToString() & vbCrLf & _
                              "StartDate: " & strStartDate & vbCrLf & _
                              "EndDate: " & strEndDate & vbCrLf
            oSecurityCheck.SetUserAccessAudit(CType(Session("HD_USER"), UserDetails).UserID, 0, 7, 0, 0, strAuditDetails)
        End If
        Dim oDatabase As New SqlDatabase(strSearchConnect)
        Dim oCommand As DbCommand
        oCommand = oDatabase.GetStoredProcCommand("sp_Full_Text_Call_Search_By_Page")
        oCommand.CommandTimeout = oGlobalSettings.SQLCommandTimeout

        oDatabase.AddInParameter(oCommand, "Keywords", SqlDbType.NVarChar, strKeywords)
        oDatabase.AddInParameter(oCommand, "SearchUsing", SqlDbType.Int, intSearchUsing)

        If intCallStatusID <> 0 Then
            oDatabase.AddInParameter(oCommand, "ReqStatusID", SqlDbType.Int, intCallStatusID)
        Else
            oDatabase.AddInParameter(oCommand, "ReqStatusID", SqlDbType.Int, 100)
        End If

        oDatabase.AddInParameter(oCommand, "QueueList", SqlDbType.VarChar, strQueueList)


        oDatabase.AddInParameter(oCommand, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))

        If intOrderByID > 0 Then
            oDatabase.AddInParameter(oCommand, "SortOrder", SqlDbType.Int, 0)
        Else
            oDatabase.AddInParameter(oCommand, "SortOrder", SqlDbType.Int, 1)
        End If

        oDatabase.AddInParameter(oCommand, "CurrentPage", SqlDbType.Int, intPageNum)
        oDatabase.AddInParameter(oCommand, "PageSize", SqlDbType.Int, intPageSize)

        oDatabase.AddInParameter(oCommand, "DateMode", SqlDbType.Int, intDateMode)

        oDatabase.AddInParameter(oCommand, "StartDate", SqlDbType.VarChar, strStartDate)
        oDatabase.AddInParameter(oCommand, "EndDate", SqlDbType.VarChar, strEndDate)

        oDatabase.AddOutParameter(oCommand, "TotalRecords", SqlDbType.Int, 4)

        dsSearchResults = oDatabase.ExecuteDataSet(oCommand)

        ' TotalRecords is read after execution, then the first result table is bound.
        intTotalRecords = oDatabase.GetParameterValue(oCommand, "TotalRecords")

        dgSearchResults.DataSource = dsSearchResults.Tables(0).DefaultView
        dgSearchResults.DataBind()


        ' Same header toggle as the other methods. Here the links are rebuilt before the command
        ' and data set are disposed.
        For intTemp = 1 To 10
            If intTemp = Math.Abs(intOrderByID) Then
                intColOrd = intOrderByID * -1
            Else
                intColOrd = intTemp
            End If

            alColOrdIDs(intTemp) = intColOrd
        Next

        dgSearchResults.Columns.Item(2).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(1).ToString() & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel2") & "</a>")
        dgSearchResults.Columns.Item(3).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(2).ToString() & ");' title='Click to sort'>Status</a>")
        dgSearchResults.Columns.Item(4).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(3).ToString() & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel11") & "</a>")
        dgSearchResults.Columns.Item(5).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(4).ToString() & ");' title='Click to sort'>Due Date</a>")
        dgSearchResults.Columns.Item(6).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(5).ToString() & ");' title='Click to sort'>Requestor(s)</a>")
        dgSearchResults.Columns.Item(7).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(6).ToString() & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel3") & "</a>")
        dgSearchResults.Columns.Item(8).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(7).ToString() & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel20") & "</a>")
        dgSearchResults.Columns.Item(9).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(8).ToString() & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel9") & "</a>")
        dgSearchResults.Columns.Item(10).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(9).ToString() & ");' title='Click to sort'>Logged By</a>")
        dgSearchResults.Columns.Item(11).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(10).ToString() & ");' title='Click to sort'>Logged</a>")

        oCommand.Dispose()
        oCommand = Nothing

        dsSearchResults.Dispose()
        dsSearchResults = Nothing

        oDatabase = Nothing


        Return True
    End Function
    ''' <summary>
    ''' Problem version of FTCall_Search_By_Page. It uses the same parameters and queue-list rules,
    ''' calls sp_Full_Text_Problem_Search_By_Page, and puts the problem labels on header columns 2
    ''' and 7.
    ''' </summary>
    Public Function FTProblem_Search_By_Page(ByVal strKeywords As String, ByVal intSearchWithin As Integer, ByVal intQueueID As Integer, ByVal intProblemStatusID As Integer, ByVal strStartDate As String, ByVal strEndDate As String, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean
        Dim alColOrdIDs(10) As Integer
        Dim i As Integer = 0
        Dim intTemp As Integer = 0
        Dim intTemp2 As Integer = 0
        Dim intColOrd As Integer = 0
        Dim strQueueList As String = String.Empty
        Dim strFilter As String = String.Empty
        Dim strSearchArea As String = String.Empty
        Dim strStoredProc As String = String.Empty
        Dim intSearchUsing As Integer = 0
        Dim dsSearchResults As New DataSet

        'INITIALISE CERTAIN VARIABLES
        strKeywords = Replace(strKeywords, "'", "''")

        Select Case CType(lstFTSearchUsing.SelectedItem.Value, Integer)
            Case 1
                intSearchUsing = 1
            Case 2
                intSearchUsing = 2
            Case Else
                intSearchUsing = 2
        End Select


        'BUILD WHERE-CLAUSE I.E. ONLY SHOW ITEMS IN THE SELECTED QUEUE
        If intQueueID = -1 Then 'If They Want to Load Any Department
            strQueueList = Get_UserQueues(intReqUserID)

            If strQueueList = "" Then
                strQueueList = intQueueID.ToString
            End If
        Else
            If oSecurityCheck.IsQueueMember(intQueueID) = False Then
                intQueueID = 0
            End If

            strQueueList = intQueueID.ToString
        End If

        'BUILD FILTER_STATUS
        Dim intDateMode As Integer = 0
        intDateMode = CType(lstFTDateField.SelectedItem.Value, Integer)
        If strSearchConnect = "" Then
            strSearchConnect = strConnect
        End If
        If oGlobalSettings.UserAccessAudit Then
            Dim strAuditDetails As String = String.Empty
            strAuditDetails = "Sproc: sp_Full_Text_Problem_Search_By_Page" & vbCrLf & _
                              "Keywords: " & strKeywords & vbCrLf & _
                              "SearchUsing: " & intSearchUsing.ToString() & vbCrLf & _
                              "ReqStatusID: " & intProblemStatusID.ToString() & vbCrLf & _
                              "QueueList: " & strQueueList & vbCrLf & _
                              "DateMode: " & intDateMode.ToString() & vbCrLf & _
                              "StartDate: " & strStartDate & vbCrLf & _
                              "EndDate: " & strEndDate & vbCrLf
            oSecurityCheck.SetUserAccessAudit(CType(Session("HD_USER"), UserDetails).UserID, 0, 7, 0, 0, strAuditDetails)
        End If
        Dim oDatabase As New SqlDatabase(strSearchConnect)
        Dim oCommand As DbCommand
        oCommand = oDatabase.GetStoredProcCommand("sp_Full_Text_Problem_Search_By_Page")
        oCommand.CommandTimeout = oGlobalSettings.SQLCommandTimeout

        oDatabase.AddInParameter(oCommand, "Keywords", SqlDbType.NVarChar, strKeywords)
        oDatabase.AddInParameter(oCommand, "SearchUsing", SqlDbType.Int, intSearchUsing)

        If intProblemStatusID <> 0 Then
            oDatabase.AddInParameter(oCommand, "ReqStatusID", SqlDbType.Int, intProblemStatusID)
        Else
            oDatabase.AddInParameter(oCommand, "ReqStatusID", SqlDbType.Int, 100)
        End If

        oDatabase.AddInParameter(oCommand, "QueueList", SqlDbType.VarChar, strQueueList)


        oDatabase.AddInParameter(oCommand, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))

        If intOrderByID > 0 Then
            oDatabase.AddInParameter(oCommand, "SortOrder", SqlDbType.Int, 0)
        Else
            oDatabase.AddInParameter(oCommand, "SortOrder", SqlDbType.Int, 1)
        End If

        oDatabase.AddInParameter(oCommand, "CurrentPage", SqlDbType.Int, intPageNum)
        oDatabase.AddInParameter(oCommand, "PageSize", SqlDbType.Int, intPageSize)

        oDatabase.AddInParameter(oCommand, "DateMode", SqlDbType.Int, intDateMode)

        oDatabase.AddInParameter(oCommand, "StartDate", SqlDbType.VarChar, strStartDate)
        oDatabase.AddInParameter(oCommand, "EndDate", SqlDbType.VarChar, strEndDate)

        oDatabase.AddOutParameter(oCommand, "TotalRecords", SqlDbType.Int, 4)

        dsSearchResults = oDatabase.ExecuteDataSet(oCommand)

        intTotalRecords = oDatabase.GetParameterValue(oCommand, "TotalRecords")

        dgSearchResults.DataSource = dsSearchResults.Tables(0).DefaultView
        dgSearchResults.DataBind()


        For intTemp = 1 To 10
            If intTemp = Math.Abs(intOrderByID) Then
                intColOrd = intOrderByID * -1
            Else
                intColOrd = intTemp
            End If

            alColOrdIDs(intTemp) = intColOrd
        Next

        dgSearchResults.Columns.Item(2).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(1).ToString() & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel34") & "</a>")
        dgSearchResults.Columns.Item(3).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(2).ToString() & ");' title='Click to sort'>Status</a>")
        dgSearchResults.Columns.Item(4).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(3).ToString() & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel11") & "</a>")
        dgSearchResults.Columns.Item(5).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(4).ToString() & ");' title='Click to sort'>Due Date</a>")
        dgSearchResults.Columns.Item(6).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(5).ToString() & ");' title='Click to sort'>Requestor(s)</a>")
        dgSearchResults.Columns.Item(7).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(6).ToString() & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel33") & "</a>")
        dgSearchResults.Columns.Item(8).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(7).ToString() & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel20") & "</a>")
        dgSearchResults.Columns.Item(9).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(8).ToString() & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel9") & "</a>")
        dgSearchResults.Columns.Item(10).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(9).ToString() & ");' title='Click to sort'>Logged By</a>")
        dgSearchResults.Columns.Item(11).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(10).ToString() & ");' title='Click to sort'>Logged</a>")

        oCommand.Dispose()
        oCommand = Nothing

        dsSearchResults.Dispose()
        dsSearchResults = Nothing

        oDatabase = Nothing


        Return True
    End Function
    ''' <summary>
    ''' Change-request version of FTCall_Search_By_Page. It calls
    ''' sp_Full_Text_ChangeRequest_Search_By_Page, with the change-request labels on header columns
    ''' 2 and 7.
    ''' </summary>
    Public Function FTChangeRequest_Search_By_Page(ByVal strKeywords As String, ByVal intSearchWithin As Integer, ByVal intQueueID As Integer, ByVal intChangeRequestStatusID As Integer, ByVal strStartDate As String, ByVal strEndDate As String, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean
        Dim alColOrdIDs(10) As Integer
        Dim i As Integer = 0
        Dim intTemp As Integer = 0
        Dim intTemp2 As Integer = 0
        Dim intColOrd As Integer = 0
        Dim strQueueList As String = String.Empty
        Dim strFilter As String = String.Empty
        Dim strSearchArea As String = String.Empty
        Dim strStoredProc As String = String.Empty
        Dim intSearchUsing As Integer = 0
        Dim dsSearchResults As New DataSet

        'INITIALISE CERTAIN VARIABLES
        strKeywords = Replace(strKeywords, "'", "''")

        Select Case CType(lstFTSearchUsing.SelectedItem.Value, Integer)
            Case 1
                intSearchUsing = 1
            Case 2
                intSearchUsing = 2
            Case Else
                intSearchUsing = 2
        End Select


        'BUILD WHERE-CLAUSE I.E. ONLY SHOW ITEMS IN THE SELECTED QUEUE
        If intQueueID = -1 Then 'If They Want to Load Any Department
            strQueueList = Get_UserQueues(intReqUserID)

            If strQueueList = "" Then
                strQueueList = intQueueID.ToString
            End If
        Else
            If oSecurityCheck.IsQueueMember(intQueueID) = False Then
                intQueueID = 0
            End If

            strQueueList = intQueueID.ToString
        End If

        'BUILD FILTER_STATUS
        Dim intDateMode As Integer = 0
        intDateMode = CType(lstFTDateField.SelectedItem.Value, Integer)
        If strSearchConnect = "" Then
            strSearchConnect = strConnect
        End If
        If oGlobalSettings.UserAccessAudit Then
            Dim strAuditDetails As String = String.Empty
            strAuditDetails = "Sproc: sp_Full_Text_ChangeRequest_Search_By_Page" & vbCrLf & _
                              "Keywords: " & strKeywords & vbCrLf & _
                              "SearchUsing: " & intSearchUsing.ToString() & vbCrLf & _
                              "ReqStatusID: " & intChangeRequestStatusID.ToString() & vbCrLf & _
                              "QueueList: " & strQueueList & vbCrLf & _
                              "DateMode: " & intDateMode.ToString() & vbCrLf & _
                              "StartDate: " & strStartDate & vbCrLf & _
                              "EndDate: " & strEndDate & vbCrLf
            oSecurityCheck.SetUserAccessAudit(CType(Session("HD_USER"), UserDetails).UserID, 0, 7, 0, 0, strAuditDetails)
        End If
        Dim oDatabase As New SqlDatabase(strSearchConnect)
        Dim oCommand As DbCommand
        oCommand = oDatabase.GetStoredProcCommand("sp_Full_Text_ChangeRequest_Search_By_Page")
        oCommand.CommandTimeout = oGlobalSettings.SQLCommandTimeout

        oDatabase.AddInParameter(oCommand, "Keywords", SqlDbType.NVarChar, strKeywords)
        oDatabase.AddInParameter(oCommand, "SearchUsing", SqlDbType.Int, intSearchUsing)

        If intChangeRequestStatusID <> 0 Then
            oDatabase.AddInParameter(oCommand, "ReqStatusID", SqlDbType.Int, intChangeRequestStatusID)
        Else
            oDatabase.AddInParameter(oCommand, "ReqStatusID", SqlDbType.Int, 100)
        End If

        oDatabase.AddInParameter(oCommand, "QueueList", SqlDbType.VarChar, strQueueList)


        oDatabase.AddInParameter(oCommand, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))

        If intOrderByID > 0 Then
            oDatabase.AddInParameter(oCommand, "SortOrder", SqlDbType.Int, 0)
        Else
            oDatabase.AddInParameter(oCommand, "SortOrder", SqlDbType.Int, 1)
        End If

        oDatabase.AddInParameter(oCommand, "CurrentPage", SqlDbType.Int, intPageNum)
        oDatabase.AddInParameter(oCommand, "PageSize", SqlDbType.Int, intPageSize)

        oDatabase.AddInParameter(oCommand, "DateMode", SqlDbType.Int, intDateMode)

        oDatabase.AddInParameter(oCommand, "StartDate", SqlDbType.VarChar, strStartDate)
        oDatabase.AddInParameter(oCommand, "EndDate", SqlDbType.VarChar, strEndDate)

        oDatabase.AddOutParameter(oCommand, "TotalRecords", SqlDbType.Int, 4)

        dsSearchResults = oDatabase.ExecuteDataSet(oCommand)

        intTotalRecords = oDatabase.GetParameterValue(oCommand, "TotalRecords")

        dgSearchResults.DataSource = dsSearchResults.Tables(0).DefaultView
        dgSearchResults.DataBind()


        For intTemp = 1 To 10
            If intTemp = Math.Abs(intOrderByID) Then
                intColOrd = intOrderByID * -1
            Else
                intColOrd = intTemp
            End If

            alColOrdIDs(intTemp) = intColOrd
        Next

        dgSearchResults.Columns.Item(2).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(1).ToString() & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel42") & "</a>")
        dgSearchResults.Columns.Item(3).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(2).ToString() & ");' title='Click to sort'>Status</a>")
        dgSearchResults.Columns.Item(4).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(3).ToString() & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel11") & "</a>")
        dgSearchResults.Columns.Item(5).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(4).ToString() & ");' title='Click to sort'>Due Date</a>")
        dgSearchResults.Columns.Item(6).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(5).ToString() & ");' title='Click to sort'>Requestor(s)</a>")
        dgSearchResults.Columns.Item(7).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(6).ToString() & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel41") & "</a>")
        dgSearchResults.Columns.Item(8).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(7).ToString() & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel20") & "</a>")
        dgSearchResults.Columns.Item(9).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(8).ToString() & ");' title='Click to sort'>" & oGlobalSettings.SysLabels("SysLabel9") & "</a>")
        dgSearchResults.Columns.Item(10).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(9).ToString() & ");' title='Click to sort'>Logged By</a>")
        dgSearchResults.Columns.Item(11).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & alColOrdIDs(10).ToString() & ");' title='Click to sort'>Logged</a>")

        oCommand.Dispose()
        oCommand = Nothing

        dsSearchResults.Dispose()
        dsSearchResults = Nothing

        oDatabase = Nothing

        Return True
    End Function

    '**CHECK BACK DB-SEARCH
    '***************************

    'BIND LIST
    Public Sub CheckRecord(ByVal objSender As System.Object, ByVal objArgs As DataGridItemEventArgs)
        ' Per-row formatter with the signature of a DataGrid item handler. It acts only on Item
        ' and AlternatingItem rows, leaving header, footer and other rows alone. It reads the
        ' row's DataRowView by column name: RecordID, RecordLocked, LOCKFN, LOCKLN, NumAtt,
        ' RecordStatusID, RecordStatusTitle, PriorityID, PriorityLabel, Subject, DueDate and
        ' DateEntered. It fills the images and labels found by ID in the row.
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            'This is where we check the record
            Dim drv As DataRowView
            Dim oImage As Image
            Dim oLabel As Label

            drv = objArgs.Item.DataItem
            Dim strTempDueDate As String = String.Empty
            Dim dteTempDueDate As Date
            Dim strTempDateEntered As String = String.Empty
            Dim dteTempDateEntered As Date
            Dim strRecordDesc As String = String.Empty
            Dim intRecordStatusID As Integer = 0
            Dim strRecordStatusTitle As String = String.Empty
            Dim strLabelTitle As String = String.Empty
            Dim strPriorityMark As String = String.Empty
            Dim intCutOffIndex As Integer = 0

            ' RecordID is written into the row's script handlers. A click passes the row element
            ' and the ID, and a double click passes the ID and 1.
            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & objArgs.Item.DataItem("RecordID") & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick('" & objArgs.Item.DataItem("RecordID") & "', 1);"
            strLabelTitle = ""
            strRecordDesc = ""
            oImage = objArgs.Item.FindControl("imgLocked")
            If Not IsDBNull(drv.Item("RecordLocked")) Then
                ' A non-zero lock value counts as locked, because the Integer is used as a
                ' Boolean. The lock icon then gets an unlock click handler and a tooltip built
                ' from the lock holder's first and last names where present. A zero or null value
                ' hides the icon.
                If CType(drv.Item("RecordLocked"), Integer) Then
                    oImage.ImageUrl = "images/lock1.png"
                    oImage.Attributes.Add("hspace", "2")
                    oImage.Attributes.Add("onclick", "cmdUnlockRecord('" & objArgs.Item.DataItem("RecordID") & "');")

                    If Not IsDBNull(drv.Item("LOCKFN")) Then
                        oImage.AlternateText = drv.Item("LOCKFN")
                        oImage.ToolTip = oImage.AlternateText
                    End If

                    If Not IsDBNull(drv.Item("LOCKLN")) Then
                        oImage.AlternateText = oImage.AlternateText & " " & drv.Item("LOCKLN")
                        oImage.ToolTip = oImage.AlternateText
                    End If
                Else
                    oImage.Visible = False
                End If
            Else
                oImage.Visible = False
            End If


            'Edit Record Call Detail
            oImage = objArgs.Item.FindControl("imgEdit")
            ' The edit icon opens the record through the same script call as a row double click,
            ' with argument 1.
            oImage.AlternateText = "Click to view record details"
            oImage.ToolTip = "Click to view record details"
            oImage.ImageUrl = "images/edit1.png"
            oImage.Attributes.Add("hspace", "2")
            oImage.Attributes.Add("onclick", "cmdRecordDblClick('" & objArgs.Item.DataItem("RecordID") & "', 1);")


            'Printer Friendly Call Detail Printout
            oImage = objArgs.Item.FindControl("imgPrint")
            ' The printer icon uses the same script call with argument 4 instead of 1.
            oImage.AlternateText = "Click to view printer friendly call details"
            oImage.ToolTip = "Click to view printer friendly call details"
            oImage.ImageUrl = "images/pfriendly.png"
            oImage.Attributes.Add("hspace", "2")
            oImage.Attributes.Add("onclick", "cmdRecordDblClick('" & objArgs.Item.DataItem("RecordID") & "', 4);")

            'Work out if the Call/Problem/ChangeRequest 
            'has an attachment for the first audit or 
            'request part

            oImage = objArgs.Item.FindControl("imgAttachment")
            ' The attachment icon shows only when NumAtt is non-null and non-zero.
            If Not IsDBNull(drv.Item("NumAtt")) Then
                If CType(drv.Item("NumAtt"), Integer) Then
                    oImage.ImageUrl = "images/attachments.png"
                    oImage.Attributes.Add("hspace", "2")
                    oImage.ToolTip = "Attachments"
                    oImage.AlternateText = "Attachments"
                Else
                    oImage.Visible = False
                End If
            Else
                oImage.Visible = False
            End If

            ' Status ID and title default to 0 and an empty string. The ID drives the overdue
            ' rules below, and the title supplies the blue status text.
            If Not IsDBNull(drv.Item("RecordStatusID")) Then
                intRecordStatusID = CType(drv.Item("RecordStatusID"), Integer)
            Else
                intRecordStatusID = 0
            End If

            If Not IsDBNull(drv.Item("RecordStatusTitle")) Then
                strRecordStatusTitle = CType(drv.Item("RecordStatusTitle"), String)
            Else
                strRecordStatusTitle = ""
            End If

            Dim intPriority As Integer
            Dim strPriorityLabel As String
            ' Priority cell example: PriorityID 2 with label "High" shows "2 High" when
            ' blnShowPriorityLabel is set and "2" otherwise, with "High" as the tooltip either
            ' way. A blank or null label shows just the number. If reading fails, for example when
            ' the result has no PriorityLabel column, the Catch sets the number alone.
            Try
                strPriorityLabel = ""
                oLabel = objArgs.Item.FindControl("priority")

                If Not IsDBNull(drv.Item("PriorityID")) Then
                    intPriority = CType(drv.Item("PriorityID"), Integer)
                    strPriorityMark = intPriority.ToString

                    If Not IsDBNull(drv.Item("PriorityLabel")) Then
                        If CType(drv.Item("PriorityLabel"), String).Trim <> "" Then
                            strPriorityLabel = CType(drv.Item("PriorityLabel"), String)
                        End If
                    End If
                End If

                If strPriorityLabel <> "" Then
                    If blnShowPriorityLabel Then
                        oLabel.Text = strPriorityMark & " " & strPriorityLabel
                    Else
                        oLabel.Text = strPriorityMark
                    End If

                    oLabel.ToolTip = strPriorityLabel
                Else
                    oLabel.Text = strPriorityMark
                End If

            Catch

                oLabel = objArgs.Item.FindControl("priority")

                If Not IsDBNull(drv.Item("PriorityID")) Then
                    intPriority = CType(drv.Item("PriorityID"), Integer)
                    strPriorityMark = intPriority.ToString
                    oLabel.Text = strPriorityMark
                End If
            End Try

            'RECORD DESCRIPTION AND SUBJECT-LINE
            oLabel = objArgs.Item.FindControl("recordDesc")

            ' The description label shows the Subject column, or an empty string when it is null.
            If Not IsDBNull(drv.Item("Subject")) Then
                strRecordDesc = drv.Item("Subject")
            End If

            'FORMAT RECORD DESCRIPTION
            intCutOffIndex = 500 'MAX CHARACTERS PER-CHUNK

            If Len(strLabelTitle) > intCutOffIndex Then
                Do While Mid(strLabelTitle, intCutOffIndex, 1) <> " " And Not (Len(strLabelTitle) > intCutOffIndex)
                    intCutOffIndex += 1
                Loop

                strLabelTitle = Mid(strLabelTitle, 1, intCutOffIndex) & vbCrLf & vbCrLf & "more..."
            End If

            oLabel.Text = strRecordDesc

            'RECORD STATUS
            oLabel = objArgs.Item.FindControl("recordStatus")

            ' The status text is shown in bold when it equals NEW in any letter case.
            If Not IsDBNull(drv.Item("RecordStatusTitle")) Then
                If UCase(CType(drv.Item("RecordStatusTitle"), String)) = "NEW" Then
                    oLabel.Text = "<b>" & drv.Item("RecordStatusTitle") & "</b>"
                Else
                    oLabel.Text = drv.Item("RecordStatusTitle")
                End If
            End If

            'DUEDATE-ALERT
            oLabel = objArgs.Item.FindControl("alert")

            If Not IsDBNull(drv.Item("DueDate")) Then
                ' The due date is formatted by region, then the alert is chosen. A due time before
                ' now (negative minute difference) adds a red Overdue line for any status except
                ' 3, 5 and 6. Status 5 shows the date struck through with the status title in
                ' blue, whether or not it is past due. Every other case shows the plain date; for
                ' example, due 10 minutes ago gives Overdue with status 1 but the plain date with
                ' status 3.
                dteTempDueDate = drv.Item("DueDate")

                ' Region formats: -1 gives month/day/year with 24-hour time, and -2 gives
                ' day/month/year with 24-hour time. 1 gives month/day/year with h:mm:ss AM/PM, and
                ' 2 or any other code gives day/month/year with AM/PM. A <br> separates date and
                ' time so each sits on its own line in the cell.
                Select Case intRegion
                    Case -1
                        strTempDueDate = _
                            Format(dteTempDueDate, "MM/dd/yyyy") & "<br>" & _
                            Format(dteTempDueDate, "HH:mm:ss")
                    Case -2
                        strTempDueDate = _
                            Format(dteTempDueDate, "dd/MM/yyyy") & "<br>" & _
                            Format(dteTempDueDate, "HH:mm:ss")
                    Case 1
                        strTempDueDate = _
                            Format(dteTempDueDate, "MM/dd/yyyy") & "<br>" & _
                            Format(dteTempDueDate, "h:mm:ss tt")
                    Case 2
                        strTempDueDate = _
                            Format(dteTempDueDate, "dd/MM/yyyy") & "<br>" & _
                            Format(dteTempDueDate, "h:mm:ss tt")
                    Case Else
                        strTempDueDate = _
                            Format(dteTempDueDate, "dd/MM/yyyy") & "<br>" & _
                            Format(dteTempDueDate, "h:mm:ss tt")
                End Select
                'BE WARY OF STATUS CLOSED / SOLVED / WAITING
                If DateDiff(DateInterval.Minute, Date.Now(), dteTempDueDate) < 0 And Not intRecordStatusID = 3 And Not intRecordStatusID = 5 And Not intRecordStatusID = 6 Then
                    oLabel.Text = strTempDueDate & "<br><b><font color=""#FF0000"">Overdue</font></b>"
                ElseIf intRecordStatusID = 5 Then
                    oLabel.Text = "<s>" & strTempDueDate & "</s><br /><b><font color=""#0000FF"">" & strRecordStatusTitle & "</font></b>"
                Else
                    oLabel.Text = strTempDueDate
                End If
            End If

            'DateEntered
            oLabel = objArgs.Item.FindControl("dateEntered")

            If Not IsDBNull(drv.Item("DateEntered")) Then
                ' The entered date uses the same region formats as the due date, with no alert.
                dteTempDateEntered = drv.Item("DateEntered")

                Select Case intRegion
                    Case -1
                        strTempDateEntered = _
                            Format(dteTempDateEntered, "MM/dd/yyyy") & "<br>" & _
                            Format(dteTempDateEntered, "HH:mm:ss")
                    Case -2
                        strTempDateEntered = _
                            Format(dteTempDateEntered, "dd/MM/yyyy") & "<br>" & _
                            Format(dteTempDateEntered, "HH:mm:ss")
                    Case 1
                        strTempDateEntered = _
                            Format(dteTempDateEntered, "MM/dd/yyyy") & "<br>" & _
                            Format(dteTempDateEntered, "h:mm:ss tt")
                    Case 2
                        strTempDateEntered = _
                            Format(dteTempDateEntered, "dd/MM/yyyy") & "<br>" & _
                            Format(dteTempDateEntered, "h:mm:ss tt")
                    Case Else
                        strTempDateEntered = _
                            Format(dteTempDateEntered, "dd/MM/yyyy") & "<br>" & _
                            Format(dteTempDateEntered, "h:mm:ss tt")
                End Select
                oLabel.Text = strTempDateEntered
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the user's active queue IDs (QueueStatus = 1) as a comma-separated string without
    ''' spaces, such as "3,7,12", or an empty string when there are none. The Like-filter searches
    ''' put it inside QueueID IN (...) and the FT searches send it as QueueList. Each caller checks
    ''' for the empty string before using it.
    ''' </summary>
    Public Function Get_UserQueues(ByVal intUserID As Integer) As String
        Dim strList As String = String.Empty
        Dim oDatabase As New SqlDatabase(strConnect)
        Dim drList As SqlDataReader

        ' Same membership join as Set_Queues, without ordering.
        strSQL = "SELECT tbl_QueueUsers.UserID, tbl_QueueUsers.QueueID AS QID, tbl_Queues.QueueName, tbl_Queues.QueueStatus FROM tbl_QueueUsers INNER JOIN tbl_Queues ON tbl_QueueUsers.QueueID = tbl_Queues.QueueID WHERE UserID = " & intUserID.ToString() & " AND QueueStatus = 1"
        drList = oDatabase.ExecuteReader(CommandType.Text, strSQL)

        ' Null QIDs are skipped. The first ID starts the list, and each later one is preceded by a
        ' comma.
        While drList.Read()
            If Not IsDBNull(drList("QID")) Then
                If strList = "" Then
                    strList = strList & drList("QID")
                Else
                    strList = strList & "," & drList("QID")
                End If
            End If
        End While

        drList.Close()
        drList = Nothing
        oDatabase = Nothing

        Return strList
    End Function

End Class
