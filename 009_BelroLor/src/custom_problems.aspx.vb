' Renders a paged, sortable grid of problem records drawn from the sp_Get_Custom_Problems_By_Page
' stored procedure, with its extra columns defined in custom_problems.xml. Page_Load checks
' security and licensing, and restores filters from the query string on first load or from hidden
' fields on postback. It then applies pending unlock, mark-as-read, bulk dead and bulk close
' requests, and calls Show_Problems_By_Page to add the XML columns, bind rows and build sort
' links. CheckProblem decorates each bound row using oSortableColumnList, which must be filled
' before binding, and strAlerts, which is loaded once per queue or once per row. Filter and paging
' state is written back to hidden fields on every request so the next postback can rebuild the
' same view.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Web.UI.WebControls
Imports System.Configuration
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports System.Web.UI
Imports AlreRen.belroLor.Library

Partial Class custom_problems
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Scratch buffer for SQL text. Every data method overwrites it before use, so it carries
    ''' nothing from one call to the next.
    ''' </summary>
    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Read once when the page object is built. Direct SqlDatabase calls in this page use it, while
    ''' helper objects get oGlobalSettings.ConnectionString in Page_Load.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Public oUtils1 As New AlreRen.belroLor.Library.utils1
    Public oVisualAlerts As New AlreRen.belroLor.Library.VisualAlerts
    ''' <summary>
    ''' Indexed by grid column position. Show_Problems_By_Page fills slots 7 upward, one per XML
    ''' Column element, and leaves lower slots as Nothing. The array holds slots 0 to 50, so at most
    ''' 44 XML columns fit. CheckProblem walks the whole array and uses each slot index as the cell
    ''' index.
    ''' </summary>
    Private oSortableColumnList(50) As CustomColumn
    Dim intRegion As Integer = 0
    Dim intAlertUnits As Integer = 0
    Dim blnEnableDead As Boolean = False
    Dim strVIPTag As String = String.Empty
    Dim strVIPColor As String = String.Empty
    ''' <summary>
    ''' Rows 1 to 10 are alert levels and row 0 is unused. Column 1 holds the threshold as text and
    ''' column 2 the background colour. Page_Load fills it once when a queue is selected; otherwise
    ''' CheckProblem fills and clears it for each row.
    ''' </summary>
    Dim strAlerts(10, 2) As String
    ''' <summary>
    ''' Page count from the previous render, posted back in txtMaxPages and used to clamp the
    ''' requested page before the query runs.
    ''' </summary>
    Dim intMaxPages As Integer = 0
    Dim intPageSize As Integer = 0
    Dim intPageNum As Integer = 1
    Dim intTotalRecords As Integer = 0
    ''' <summary>
    ''' Page step posted back in txtDir and added to the selected page number. Page_Load resets the
    ''' field to "0" so a later postback does not step again.
    ''' </summary>
    Dim intDirection As Integer = 0
    Dim blnShowProblemTools As Boolean = False
    Dim blnShowPriorityLabel As Boolean = False
    Dim strGeoLocation As String = String.Empty
    ''' <summary>
    ''' True when no queue filter is set. Alerts then cannot be loaded once for the whole page and
    ''' are fetched per row from each row's own queue.
    ''' </summary>
    Dim blnMyCasesView As Boolean = False
    Dim oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New GlobalSettings

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Dim intSecurityUserID As Integer = 0
        Dim intCustomMode As Integer = 0
        Dim intQueueID As Integer = 0
        Dim intGroupID As Integer = 0
        Dim intUserID As Integer = 0
        Dim intKey1ID As Integer = 0
        Dim intKey2ID As Integer = 0
        Dim intKey3ID As Integer = 0
        Dim intProblemStatusID As Integer = 0
        Dim intOrderByID As Integer = 1
        Dim strReqContactEmail As String = String.Empty
        Dim blnLicensed As Boolean = False
        ' The three helpers share the global connection string and must get it before any of their
        ' checks or lookups run.
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString
        oVisualAlerts.ConnectionString = oGlobalSettings.ConnectionString
        divCustomColumn.Visible = False
        ' Response.Redirect(url) ends the response, so a failed check stops the rest of Page_Load
        ' from running. intSecurityUserID is set to -1 only as a value that no lock holder can
        ' match.
        If oSecurityCheck.RunCheck = True Then
            intSecurityUserID = oSecurityCheck.UserID
            ' The custom column panel was hidden just above and is shown only to administrators.
            If oSecurityCheck.IsAdministrator = True Then divCustomColumn.Visible = True
        Else
            intSecurityUserID = -1
            Response.Redirect("denied.aspx")
        End If
        'Check to see if module is licensed
        blnLicensed = False
        ' The module check runs only when the licence key check passes; otherwise blnLicensed
        ' stays False and the request is sent to the licence restriction page for module 12.
        Dim oTRule As New ApplicationLicense
        oTRule.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        If oTRule.CheckLicenseKey("") = True Then
            blnLicensed = oTRule.CheckModule(12)
        End If
        oTRule = Nothing
        If blnLicensed = False Then
            Response.Redirect("LicenseRestriction.aspx?moduleid=12")
        End If
        intRegion = oGlobalSettings.Region
        intAlertUnits = oGlobalSettings.AlertUnits
        blnEnableDead = oGlobalSettings.EnableDead
        strVIPTag = oGlobalSettings.VIPTag
        strVIPColor = oGlobalSettings.VIPColor
        ' Page size defaults to 10 and is clamped when the setting is numeric. For example, 0
        ' becomes 10 rather than 1, and 500 becomes 200.
        intPageSize = 10
        If IsNumeric(oGlobalSettings.PageSize) Then
            intPageSize = oGlobalSettings.PageSize
            If intPageSize < 1 Then intPageSize = 10
            If intPageSize > 200 Then intPageSize = 200
        End If
        blnShowProblemTools = True
        ' Problem tools stay on unless the setting is numeric and exactly 0; a missing or
        ' non-numeric setting leaves them on.
        If IsNumeric(oGlobalSettings.ShowProblemTools) Then
            If CInt(oGlobalSettings.ShowProblemTools) = 0 Then blnShowProblemTools = False
        End If
        blnShowPriorityLabel = False
        ' The priority label is opt-in: only a numeric value of 1 turns it on, and any other value
        ' leaves it off.
        If IsNumeric(oGlobalSettings.ShowPriorityLabel) Then
            If oGlobalSettings.ShowPriorityLabel = 1 Then blnShowPriorityLabel = True
        End If
        Dim intUnlockProblemID As Integer = 0
        Dim intMarkAsReadID As Integer = 0
        intDirection = 0
        intUnlockProblemID = 0
        intMarkAsReadID = 0
        ' The default sort comes from the defaultsort attribute of the first Columns element. Its
        ' sign chooses the sort order and its absolute value is the sort id passed to the
        ' procedure. A query string or posted value below replaces it.
        Dim xmlCOLDoc As New System.Xml.XmlDocument
        xmlCOLDoc.Load(Server.MapPath("custom_problems.xml"))
        intOrderByID = xmlCOLDoc.GetElementsByTagName("Columns").Item(0).Attributes("defaultsort").InnerText
        ' The session geolocation is only passed on to audit log entries written by the bulk dead
        ' and bulk close paths.
        If IsNothing(Session("HD_GEOLOCATION")) = False Then strGeoLocation = Session("HD_GEOLOCATION")
        ' On first load, filters come from the query string. Any value that is not numeric is
        ' ignored and the filter stays 0, which the procedure receives as-is.
        If Page.IsPostBack = False Then
            If IsNumeric(Request.QueryString("queueid")) = True Then intQueueID = Request.QueryString("queueid")
            If IsNumeric(Request.QueryString("groupid")) = True Then intGroupID = Request.QueryString("groupid")
            If IsNumeric(Request.QueryString("userid")) = True Then intUserID = Request.QueryString("userid")
            If IsNumeric(Request.QueryString("key1")) = True Then intKey1ID = Request.QueryString("key1")
            If IsNumeric(Request.QueryString("key2")) = True Then intKey2ID = Request.QueryString("key2")
            If IsNumeric(Request.QueryString("key3")) = True Then intKey3ID = Request.QueryString("key3")
            If IsNumeric(Request.QueryString("problemstatusid")) = True Then intProblemStatusID = Request.QueryString("problemstatusid")
            If IsNumeric(Request.QueryString("orderbyid")) = True Then intOrderByID = Request.QueryString("orderbyid")
            If IsNumeric(Request.QueryString("custommode")) = True Then intCustomMode = Request.QueryString("custommode")
            ' Taken as-is. When the parameter is absent this is Nothing, and VB treats Nothing as
            ' equal to "", so Show_Problems_By_Page sends DBNull for it.
            strReqContactEmail = Request.QueryString("reqcontactemail")
            If blnEnableDead = True Then
                hdnEnableDead.Value = "1"
            Else
                hdnEnableDead.Value = "0"
            End If
        Else
            ' On postback, every filter is read back from the hidden fields written at the end of
            ' the previous request. The strings are converted implicitly to Integer.
            intCustomMode = hdnCustomMode.Value
            strReqContactEmail = hdnReqContactEmail.Value
            intQueueID = txtQueueID.Value
            intGroupID = txtGroupID.Value
            intUserID = txtUserID.Value
            intKey1ID = txtKey1ID.Value
            intKey2ID = txtKey2ID.Value
            intKey3ID = txtKey3ID.Value
            intProblemStatusID = txtProblemStatusID.Value
            intOrderByID = txtOrderByID.Value
            intMaxPages = txtMaxPages.Value
            ' Computes the target page from the dropdown plus the direction step, clamped to 1
            ' and, when a count is known, to the previous page count. For example, page 3 of 3
            ' with txtDir = 1 gives 4, which is clamped back to 3.
            If IsNumeric(lstPageNum.Value) = True Then
                intPageNum = CInt(lstPageNum.Value)
            Else
                intPageNum = 1
            End If
            If IsNumeric(txtDir.Value) = True Then intDirection = CInt(txtDir.Value)
            intPageNum += intDirection
            If intPageNum < 1 Then intPageNum = 1
            If intMaxPages > 0 And intPageNum > intMaxPages Then intPageNum = intMaxPages
            ' A lock is released only when the stored ProblemLocked value equals the current
            ' user's ID, so one user cannot clear another's lock. The ID is reset to 0 so the
            ' field is posted back empty of work.
            If IsNumeric(txtUnlockProblemID.Value) = True Then
                intUnlockProblemID = CInt(txtUnlockProblemID.Value)
                If intUnlockProblemID <> 0 Then
                    If Lock_Lookup(intUnlockProblemID) = intSecurityUserID Then
                        Lock_Unlock_Problem(intUnlockProblemID, 0)
                    End If
                End If
                intUnlockProblemID = 0
            End If
        End If
        ' A queue filter requires queue membership; a non-member is redirected before any data is
        ' read.
        If intQueueID > 0 Then
            If oSecurityCheck.IsQueueMember(intQueueID) = False Then
                Response.Redirect("denied.aspx")
            End If
        End If
        If intQueueID = 0 And intUserID <> 0 And intUserID <> intSecurityUserID And intCustomMode < 50 And oSecurityCheck.IsAdministrator = False Then Response.Redirect("denied.aspx")
        ' Runs on every request, first load included, whenever the field holds a non-zero number.
        ' It acts only if CheckProblem on the security object returns non-zero for this user and
        ' problem.
        If IsNumeric(txtMarkAsRead.Value) = True Then
            intMarkAsReadID = CInt(txtMarkAsRead.Value)
            If intMarkAsReadID <> 0 AndAlso oSecurityCheck.CheckProblem(intMarkAsReadID, intSecurityUserID) <> 0 Then
                MarkEmailsAsRead(intMarkAsReadID)
            End If
        End If
        'Bulk Dead
        If IsNumeric(hdnBulkDead.Value) = True Then
            ' Runs whenever the field is numeric. MarkBulkDead replaces the number with an HTML
            ' result message, so the same request is not repeated on the next postback.
            MarkBulkDead()
        End If
        'Bulk Close
        If IsNumeric(hdnBulkClose.Value) = True Then
            ' Same pattern as bulk dead: MarkBulkClose overwrites hdnBulkClose with its summary or
            ' a dependency message.
            MarkBulkClose()
        End If
        ' Writing the effective filters back to hidden fields lets the next postback take the else
        ' branch above and rebuild the same view.
        hdnCustomMode.Value = intCustomMode.ToString
        hdnReqContactEmail.Value = strReqContactEmail
        txtQueueID.Value = intQueueID.ToString
        txtGroupID.Value = intGroupID.ToString
        txtUserID.Value = intUserID.ToString
        txtKey1ID.Value = intKey1ID.ToString
        txtKey2ID.Value = intKey2ID.ToString
        txtKey3ID.Value = intKey3ID.ToString
        txtProblemStatusID.Value = intProblemStatusID.ToString
        txtOrderByID.Value = intOrderByID.ToString
        txtUnlockProblemID.Value = intUnlockProblemID.ToString
        ' With a queue selected, that queue's ten alert thresholds and colours are loaded once and
        ' shared by every row. Without a queue, rows may come from many queues, so CheckProblem
        ' loads alerts per row.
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
        ' The status filter panel stays visible only for custom modes 0 and 1000; every other mode
        ' hides it.
        Select Case intCustomMode
            Case 0
            Case 1000
            Case Else
                divStatus.Visible = False
        End Select
        ' Custom modes of 50 and up always show the signed-in user's own items, whatever user ID
        ' was requested.
        If intCustomMode >= 50 Then
            intUserID = oSecurityCheck.UserDetails.UserID
        End If
        ' intTotalRecords is passed ByRef and receives the procedure's TotalRecords output, which
        ' the page count below depends on.
        Show_Problems_By_Page(intCustomMode, strReqContactEmail, intQueueID, intGroupID, intUserID, intKey1ID, intKey2ID, intKey3ID, intProblemStatusID, intOrderByID, intPageNum, intPageSize, intTotalRecords)
        ' Rounds the page count up. For example, 25 records at 10 per page gives Ceiling(2.5) = 3
        ' pages.
        intMaxPages = CInt(System.Math.Ceiling(intTotalRecords / intPageSize))
        ' Handles a requested page that no longer exists, such as after records were closed
        ' elsewhere. The first call has already appended the XML columns and the tool column at
        ' index 7 upward. Those must be removed before re-querying the last page, or the second
        ' call would add them twice.
        If intMaxPages > 0 And intPageNum > intMaxPages Then
            intPageNum = intMaxPages
            While gvProblems.Columns.Count > 7
                gvProblems.Columns.RemoveAt(7)
            End While
            Show_Problems_By_Page(intCustomMode, strReqContactEmail, intQueueID, intGroupID, intUserID, intKey1ID, intKey2ID, intKey3ID, intProblemStatusID, intOrderByID, intPageNum, intPageSize, intTotalRecords)
            intMaxPages = CInt(System.Math.Ceiling(intTotalRecords / intPageSize))
        End If
        ' With no records, the page number shows 0, a message replaces the grid, and the grid is
        ' hidden.
        If intMaxPages = 0 Then
            intPageNum = 0
            ltSysMsg.Text = "<br />&nbsp;<b>No Records To Display</b>"
            gvProblems.Visible = False
        Else
            If blnShowProblemTools = False Then
                ' Column 0 is hidden only when rows exist and problem tools are off.
                gvProblems.Columns(0).Visible = False
            End If
        End If
        ' SetPaging reads the page fields settled above, so it must run after the final query.
        SetPaging()
        lblPageNum.Text = intPageNum.ToString
        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString
        lstPageNum.Value = intPageNum.ToString
        txtMaxPages.Value = intMaxPages.ToString
        ' Both fields are reset so a plain refresh or an unrelated postback does not page again or
        ' repeat mark-as-read.
        txtDir.Value = "0"
        Me.txtMarkAsRead.Value = "0"
        Page.DataBind()
        ' Fills the status dropdown and selects the current status filter. -1 and 0 map to the All
        ' and Current items it inserts.
        Set_Status(intProblemStatusID, intCustomMode)
    End Sub
    ''' <summary>
    ''' Rebuilds the page dropdown with one item per page, 1 to intMaxPages, and selects the current
    ''' page. With no pages it holds a single "1" item, and nothing is selected because intPageNum
    ''' was set to 0.
    ''' </summary>
    Sub SetPaging()
        lstPageNum.Items.Clear()
        Dim intCount As Integer = 1
        If intMaxPages > 0 Then
            For intCount = 1 To intMaxPages
                lstPageNum.Items.Add(New ListItem(intCount, intCount))
                If intPageNum = intCount Then
                    ' Items are zero-based while page numbers start at 1, hence the minus one.
                    lstPageNum.Items(intCount - 1).Selected = True
                End If
            Next
        Else
            lstPageNum.Items.Add(New ListItem("1", "1"))
        End If
    End Sub
    ''' <summary>
    ''' Runs the paging procedure, adds one grid column per XML Column element plus a trailing tool
    ''' column, binds the rows and turns sortable headers into cmdSort links. It returns True
    ''' whenever it completes. Callers must clear columns from index 7 before calling it a second
    ''' time on the same grid.
    ''' </summary>
    Function Show_Problems_By_Page(ByVal intCustomMode As Integer, ByVal strReqContactEmail As String, ByVal intQueueID As Integer, ByVal intGroupID As Integer, ByVal intUserID As Integer, ByVal intKey1ID As Integer, ByVal intKey2ID As Integer, ByVal intKey3ID As Integer, ByVal intProblemStatusID As Integer, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean
        ' Index 1 to 34 holds the value each sort id's header link passes to cmdSort; index 0 is
        ' unused.
        Dim intColumn(34) As Integer
        Dim intCount As Integer = 0
        Dim intDir As Integer = 0
        Dim oDS As New DataSet
        'Get connection string
        Dim oDB As New SqlDatabase(strConnect)
        Dim myCommand As System.Data.Common.DbCommand = oDB.GetStoredProcCommand("sp_Get_Custom_Problems_By_Page")
        ' An empty or missing email sends DBNull. Otherwise the text is sent with each single
        ' quote doubled.
        If strReqContactEmail = "" Then
            oDB.AddInParameter(myCommand, "ReqContactEmail", SqlDbType.NVarChar, DBNull.Value)
        Else
            oDB.AddInParameter(myCommand, "ReqContactEmail", SqlDbType.NVarChar, Replace(strReqContactEmail, "'", "''"))
        End If
        oDB.AddInParameter(myCommand, "ReqQueueID", SqlDbType.Int, intQueueID)
        oDB.AddInParameter(myCommand, "ReqGroupID", SqlDbType.Int, intGroupID)
        oDB.AddInParameter(myCommand, "ReqUserID", SqlDbType.Int, intUserID)
        oDB.AddInParameter(myCommand, "ReqKey1ID", SqlDbType.Int, intKey1ID)
        oDB.AddInParameter(myCommand, "ReqKey2ID", SqlDbType.Int, intKey2ID)
        oDB.AddInParameter(myCommand, "ReqKey3ID", SqlDbType.Int, intKey3ID)
        ' -1 (the All item in Set_Status) sends "101", 0 (the Current item) sends "100", and any
        ' other status ID is sent as its own number in text form.
        If intProblemStatusID = -1 Then
            oDB.AddInParameter(myCommand, "ReqStatusIDs", SqlDbType.VarChar, "101")
        ElseIf intProblemStatusID <> 0 Then
            oDB.AddInParameter(myCommand, "ReqStatusIDs", SqlDbType.VarChar, intProblemStatusID.ToString)
        Else
            oDB.AddInParameter(myCommand, "ReqStatusIDs", SqlDbType.VarChar, "100")
        End If
        oDB.AddInParameter(myCommand, "CustomMode", SqlDbType.Int, intCustomMode)
        ' The absolute value is the sort id. A positive orderby sends SortOrder 0 and a negative
        ' one sends 1; for example, -5 sorts on id 5 with order 1.
        oDB.AddInParameter(myCommand, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))
        If intOrderByID > 0 Then
            oDB.AddInParameter(myCommand, "SortOrder", SqlDbType.Int, 0)
        Else
            oDB.AddInParameter(myCommand, "SortOrder", SqlDbType.Int, 1)
        End If
        oDB.AddInParameter(myCommand, "CurrentPage", SqlDbType.Int, intPageNum)
        oDB.AddInParameter(myCommand, "PageSize", SqlDbType.Int, intPageSize)
        oDB.AddOutParameter(myCommand, "TotalRecords", SqlDbType.Int, 4)
        'Get ticket records
        oDS = oDB.ExecuteDataSet(myCommand)
        ' The output parameter is read only after the command has executed.
        intTotalRecords = oDB.GetParameterValue(myCommand, "TotalRecords")
        Dim xmlCOLDoc As New System.Xml.XmlDocument
        ' The column layout is reloaded from the same XML file that Page_Load read the default
        ' sort from.
        xmlCOLDoc.Load(Server.MapPath("custom_problems.xml"))

        Dim nodeList As System.Xml.XmlNodeList = xmlCOLDoc.GetElementsByTagName("Column")
        Dim nodeHeader As System.Xml.XmlNode
        Dim bndColumn As BoundField
        Dim bndTemplateColumn As TemplateField
        ' Starts at 6 and is incremented before each store, so the first XML column lands at index
        ' 7, right after the seven columns already in the grid.
        Dim intColumnCount As Integer = 6
        For Each nodeHeader In nodeList
            Dim objCustomColumn As New CustomColumn
            ' A non-numeric sortid becomes 0, which matches no case below, so that column's header
            ' stays plain text with no sort link.
            objCustomColumn.SortID = If(IsNumeric(nodeHeader.Attributes("sortid").InnerText), CInt(nodeHeader.Attributes("sortid").InnerText), 0)
            objCustomColumn.ColumnHeader = nodeHeader.InnerText
            objCustomColumn.ColumnPrefix = nodeHeader.Attributes("prefix").InnerText
            objCustomColumn.DataField = nodeHeader.Attributes("datafield").InnerText
            ' The attribute text is converted to Boolean by VB. "True" or "False" in any case, or
            ' a numeric string, is accepted; other text raises an InvalidCastException.
            objCustomColumn.UseSystemLabel = nodeHeader.Attributes("usesystemlabel").InnerText
            ' A datafield with no "+" binds directly. One containing "+", for example A+' '+B,
            ' becomes a TemplateField whose text CheckProblem builds by joining the parts.
            If UBound(Split(objCustomColumn.DataField, "+")) = 0 Then
                bndColumn = New BoundField
                bndColumn.HeaderText = objCustomColumn.ColumnHeader
                bndColumn.DataField = objCustomColumn.DataField
                ' Like usesystemlabel, the visible attribute text is converted to Boolean.
                bndColumn.Visible = nodeHeader.Attributes("visible").InnerText
                bndColumn.HeaderStyle.CssClass = "datagridHeader"
                bndColumn.HeaderStyle.Wrap = False
                ' Bound values are HTML-encoded on output, matching the manual encoding
                ' CheckProblem applies to template columns.
                bndColumn.HtmlEncode = True
                gvProblems.Columns.Add(bndColumn)
            Else
                bndTemplateColumn = New TemplateField
                bndTemplateColumn.HeaderText = objCustomColumn.ColumnHeader
                bndTemplateColumn.Visible = nodeHeader.Attributes("visible").InnerText
                bndTemplateColumn.HeaderStyle.CssClass = "datagridHeader"
                bndTemplateColumn.HeaderStyle.Wrap = False
                gvProblems.Columns.Add(bndTemplateColumn)
            End If
            intColumnCount += 1
            ' The slot index equals the grid column index just added. CheckProblem relies on this
            ' to write into the right cell.
            oSortableColumnList(intColumnCount) = objCustomColumn
            objCustomColumn = Nothing
        Next
        'Add Tool column at end
        bndTemplateColumn = New TemplateField
        bndTemplateColumn.HeaderText = ""
        bndTemplateColumn.HeaderStyle.CssClass = "datagridHeader"
        bndTemplateColumn.HeaderStyle.Width = Unit.Pixel(70)
        bndTemplateColumn.ItemStyle.HorizontalAlign = HorizontalAlign.Center
        gvProblems.Columns.Add(bndTemplateColumn)
        gvProblems.DataSource = oDS.Tables(0).DefaultView
        ' Binding raises the row events handled by CheckProblem, so oSortableColumnList must
        ' already be filled at this point.
        gvProblems.DataBind()
        ' The column currently sorted gets the negated orderby, so clicking it reverses the order;
        ' every other column gets its own positive id. For example, orderby 5 gives intColumn(5) =
        ' -5 and intColumn(5) = 5 when orderby is -5.
        For intCount = 1 To 34
            If intCount = Math.Abs(intOrderByID) Then
                intDir = intOrderByID * -1
            Else
                intDir = intCount
            End If
            intColumn(intCount) = intDir
        Next intCount
        Dim oSortableColumn As CustomColumn = Nothing
        ' Only the XML-defined columns, from index 7 to the last one added, get sort links. Where
        ' UseSystemLabel is set on a supported case, a system label replaces the XML header text,
        ' with the prefix still applied. Sort ids 30 to 34 reuse the same labels as 25 to 29.
        For intCount = 7 To intColumnCount
            oSortableColumn = oSortableColumnList(intCount)
            If IsNothing(oSortableColumn) = False Then
                Select Case oSortableColumn.SortID
                    Case 1 'Ticket Number
                        gvProblems.Columns(intCount).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(1).ToString & ");' title='Click to sort'>" & If(oSortableColumn.UseSystemLabel, oSortableColumn.ColumnPrefix & oGlobalSettings.SysLabels.Item("SysLabel34"), oSortableColumn.ColumnPrefix & oSortableColumn.ColumnHeader) & "</a>")
                    Case 2 'Call Status
                        gvProblems.Columns(intCount).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(2).ToString & ");' title='Click to sort'>" & oSortableColumn.ColumnPrefix & oSortableColumn.ColumnHeader & "</a>")
                    Case 3 'Call Priority
                        gvProblems.Columns(intCount).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(3).ToString & ");' title='Click to sort'>" & If(oSortableColumn.UseSystemLabel, oSortableColumn.ColumnPrefix & oGlobalSettings.SysLabels.Item("SysLabel11"), oSortableColumn.ColumnPrefix & oSortableColumn.ColumnHeader) & "</a>")
                    Case 4 'Follow-up date
                        gvProblems.Columns(intCount).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(4).ToString & ");' title='Click to sort'>" & oSortableColumn.ColumnPrefix & oSortableColumn.ColumnHeader & "</a>")
                    Case 5 'Requestor
                        gvProblems.Columns(intCount).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(5).ToString & ");' title='Click to sort'>" & oSortableColumn.ColumnPrefix & oSortableColumn.ColumnHeader & "</a>")
                    Case 6 'Subject
                        gvProblems.Columns(intCount).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(6).ToString & ");' title='Click to sort'>" & If(oSortableColumn.UseSystemLabel, oSortableColumn.ColumnPrefix & oGlobalSettings.SysLabels.Item("SysLabel33"), oSortableColumn.ColumnPrefix & oSortableColumn.ColumnHeader) & "</a>")
                    Case 7 'Group
                        gvProblems.Columns(intCount).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(7).ToString & ");' title='Click to sort'>" & If(oSortableColumn.UseSystemLabel, oSortableColumn.ColumnPrefix & oGlobalSettings.SysLabels.Item("SysLabel20"), oSortableColumn.ColumnPrefix & oSortableColumn.ColumnHeader) & "</a>")
                    Case 8 'Queue
                        gvProblems.Columns(intCount).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(8).ToString & ");' title='Click to sort'>" & If(oSortableColumn.UseSystemLabel, oSortableColumn.ColumnPrefix & oGlobalSettings.SysLabels.Item("SysLabel9"), oSortableColumn.ColumnPrefix & oSortableColumn.ColumnHeader) & "</a>")
                    Case 9 'User
                        gvProblems.Columns(intCount).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(9).ToString & ");' title='Click to sort'>" & oSortableColumn.ColumnPrefix & oSortableColumn.ColumnHeader & "</a>")
                    Case 10 'User 2
                        gvProblems.Columns(intCount).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(10).ToString & ");' title='Click to sort'>" & oSortableColumn.ColumnPrefix & oSortableColumn.ColumnHeader & "</a>")
                    Case 11 'Date Entered
                        gvProblems.Columns(intCount).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(11).ToString & ");' title='Click to sort'>" & If(oSortableColumn.UseSystemLabel, oSortableColumn.ColumnPrefix & oGlobalSettings.SysLabels.Item("SysLabel8"), oSortableColumn.ColumnPrefix & oSortableColumn.ColumnHeader) & "</a>")
                    Case 12 'Date Assigned
                        gvProblems.Columns(intCount).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(12).ToString & ");' title='Click to sort'>" & If(oSortableColumn.UseSystemLabel, oSortableColumn.ColumnPrefix & oGlobalSettings.SysLabels.Item("SysLabel12"), oSortableColumn.ColumnPrefix & oSortableColumn.ColumnHeader) & "</a>")
                    Case 13 'Date Closed
                        gvProblems.Columns(intCount).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(13).ToString & ");' title='Click to sort'>" & If(oSortableColumn.UseSystemLabel, oSortableColumn.ColumnPrefix & oGlobalSettings.SysLabels.Item("SysLabel13"), oSortableColumn.ColumnPrefix & oSortableColumn.ColumnHeader) & "</a>")
                    Case 14 'Date Resolved
                        gvProblems.Columns(intCount).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(14).ToString & ");' title='Click to sort'>" & If(oSortableColumn.UseSystemLabel, oSortableColumn.ColumnPrefix & oGlobalSettings.SysLabels.Item("SysLabel14"), oSortableColumn.ColumnPrefix & oSortableColumn.ColumnHeader) & "</a>")
                    Case 15 'Action
                        gvProblems.Columns(intCount).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(15).ToString & ");' title='Click to sort'>" & If(oSortableColumn.UseSystemLabel, oSortableColumn.ColumnPrefix & oGlobalSettings.SysLabels.Item("SysLabel35"), oSortableColumn.ColumnPrefix & oSortableColumn.ColumnHeader) & "</a>")
                    Case 16 'Action Group
                        gvProblems.Columns(intCount).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(16).ToString & ");' title='Click to sort'>" & oSortableColumn.ColumnPrefix & oSortableColumn.ColumnHeader & "</a>")
                    Case 17 'Action User
                        gvProblems.Columns(intCount).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(17).ToString & ");' title='Click to sort'>" & oSortableColumn.ColumnPrefix & oSortableColumn.ColumnHeader & "</a>")
                    Case 18 'Inbox Status
                        gvProblems.Columns(intCount).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(18).ToString & ");' title='Click to sort'>" & oSortableColumn.ColumnPrefix & oSortableColumn.ColumnHeader & "</a>")
                    Case 19 'Current Group
                        gvProblems.Columns(intCount).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(19).ToString & ");' title='Click to sort'>" & If(oSortableColumn.UseSystemLabel, oSortableColumn.ColumnPrefix & oGlobalSettings.SysLabels.Item("SysLabel46"), oSortableColumn.ColumnPrefix & oSortableColumn.ColumnHeader) & "</a>")
                    Case 20 'Current Queue
                        gvProblems.Columns(intCount).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(20).ToString & ");' title='Click to sort'>" & If(oSortableColumn.UseSystemLabel, oSortableColumn.ColumnPrefix & oGlobalSettings.SysLabels.Item("SysLabel47"), oSortableColumn.ColumnPrefix & oSortableColumn.ColumnHeader) & "</a>")
                    Case 21 'Current User
                        gvProblems.Columns(intCount).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(21).ToString & ");' title='Click to sort'>" & If(oSortableColumn.UseSystemLabel, oSortableColumn.ColumnPrefix & oGlobalSettings.SysLabels.Item("SysLabel48"), oSortableColumn.ColumnPrefix & oSortableColumn.ColumnHeader) & "</a>")
                    Case 22 'Current User 2
                        gvProblems.Columns(intCount).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(22).ToString & ");' title='Click to sort'>" & If(oSortableColumn.UseSystemLabel, oSortableColumn.ColumnPrefix & oGlobalSettings.SysLabels.Item("SysLabel49"), oSortableColumn.ColumnPrefix & oSortableColumn.ColumnHeader) & "</a>")
                    Case 23 'Requestor Location
                        gvProblems.Columns(intCount).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(23).ToString & ");' title='Click to sort'>" & If(oSortableColumn.UseSystemLabel, oSortableColumn.ColumnPrefix & oGlobalSettings.SysLabels.Item("SysLabel50"), oSortableColumn.ColumnPrefix & oSortableColumn.ColumnHeader) & "</a>")
                    Case 24 'Current Requestor Location
                        gvProblems.Columns(intCount).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(24).ToString & ");' title='Click to sort'>" & If(oSortableColumn.UseSystemLabel, oSortableColumn.ColumnPrefix & oGlobalSettings.SysLabels.Item("SysLabel51"), oSortableColumn.ColumnPrefix & oSortableColumn.ColumnHeader) & "</a>")
                    Case 25 'Call Key1
                        gvProblems.Columns(intCount).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(25).ToString & ");' title='Click to sort'>" & If(oSortableColumn.UseSystemLabel, oSortableColumn.ColumnPrefix & oGlobalSettings.SysLabels.Item("SysLabel15"), oSortableColumn.ColumnPrefix & oSortableColumn.ColumnHeader) & "</a>")
                    Case 26 'Call Key2
                        gvProblems.Columns(intCount).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(26).ToString & ");' title='Click to sort'>" & If(oSortableColumn.UseSystemLabel, oSortableColumn.ColumnPrefix & oGlobalSettings.SysLabels.Item("SysLabel16"), oSortableColumn.ColumnPrefix & oSortableColumn.ColumnHeader) & "</a>")
                    Case 27 'Call Key3
                        gvProblems.Columns(intCount).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(27).ToString & ");' title='Click to sort'>" & If(oSortableColumn.UseSystemLabel, oSortableColumn.ColumnPrefix & oGlobalSettings.SysLabels.Item("SysLabel17"), oSortableColumn.ColumnPrefix & oSortableColumn.ColumnHeader) & "</a>")
                    Case 28 'Call Key4
                        gvProblems.Columns(intCount).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(28).ToString & ");' title='Click to sort'>" & If(oSortableColumn.UseSystemLabel, oSortableColumn.ColumnPrefix & oGlobalSettings.SysLabels.Item("SysLabel18"), oSortableColumn.ColumnPrefix & oSortableColumn.ColumnHeader) & "</a>")
                    Case 29 'Call Key5
                        gvProblems.Columns(intCount).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(29).ToString & ");' title='Click to sort'>" & If(oSortableColumn.UseSystemLabel, oSortableColumn.ColumnPrefix & oGlobalSettings.SysLabels.Item("SysLabel19"), oSortableColumn.ColumnPrefix & oSortableColumn.ColumnHeader) & "</a>")
                    Case 30 'P Call Key1
                        gvProblems.Columns(intCount).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(30).ToString & ");' title='Click to sort'>" & If(oSortableColumn.UseSystemLabel, oSortableColumn.ColumnPrefix & oGlobalSettings.SysLabels.Item("SysLabel15"), oSortableColumn.ColumnPrefix & oSortableColumn.ColumnHeader) & "</a>")
                    Case 31 'P Call Key2
                        gvProblems.Columns(intCount).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(31).ToString & ");' title='Click to sort'>" & If(oSortableColumn.UseSystemLabel, oSortableColumn.ColumnPrefix & oGlobalSettings.SysLabels.Item("SysLabel16"), oSortableColumn.ColumnPrefix & oSortableColumn.ColumnHeader) & "</a>")
                    Case 32 'P Call Key3
                        gvProblems.Columns(intCount).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(32).ToString & ");' title='Click to sort'>" & If(oSortableColumn.UseSystemLabel, oSortableColumn.ColumnPrefix & oGlobalSettings.SysLabels.Item("SysLabel17"), oSortableColumn.ColumnPrefix & oSortableColumn.ColumnHeader) & "</a>")
                    Case 33 'P Call Key4
                        gvProblems.Columns(intCount).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(33).ToString & ");' title='Click to sort'>" & If(oSortableColumn.UseSystemLabel, oSortableColumn.ColumnPrefix & oGlobalSettings.SysLabels.Item("SysLabel18"), oSortableColumn.ColumnPrefix & oSortableColumn.ColumnHeader) & "</a>")
                    Case 34 'P Call Key5
                        gvProblems.Columns(intCount).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColumn(34).ToString & ");' title='Click to sort'>" & If(oSortableColumn.UseSystemLabel, oSortableColumn.ColumnPrefix & oGlobalSettings.SysLabels.Item("SysLabel19"), oSortableColumn.ColumnPrefix & oSortableColumn.ColumnHeader) & "</a>")
                    Case Else
                End Select
            End If
        Next

        ' The command and DataSet are disposed after binding, because the grid has already copied
        ' what it renders.
        myCommand.Dispose()
        myCommand = Nothing
        oDS.Dispose()
        oDS = Nothing
        oDB = Nothing
        Return True
    End Function
    ''' <summary>
    ''' Writes intStatus straight into ProblemLocked for one problem; Page_Load passes 0 to clear a
    ''' lock. It returns True whenever the update completes.
    ''' </summary>
    Function Lock_Unlock_Problem(ByVal intProblemID As Integer, ByVal intStatus As Integer) As Boolean
        'Get connection string
        Dim oDB As New SqlDatabase(strConnect)
        strSQL = "UPDATE tbl_Problems SET ProblemLocked = " & intStatus.ToString & " WHERE ProblemID = " & intProblemID.ToString
        oDB.ExecuteNonQuery(CommandType.Text, strSQL)
        Return True
    End Function
    ''' <summary>
    ''' Returns the stored ProblemLocked value, which Page_Load compares with the current user's ID.
    ''' Both a missing row and a NULL value give 0.
    ''' </summary>
    Public Function Lock_Lookup(ByVal intProblemID As Integer) As Integer
        Dim intLockedUserID As Integer = 0
        'Get connection string
        Dim oDB As New SqlDatabase(strConnect)
        Dim reader As SqlDataReader
        strSQL = "SELECT ProblemLocked FROM tbl_Problems WHERE ProblemID = " & intProblemID.ToString
        reader = oDB.ExecuteReader(CommandType.Text, strSQL)
        If reader.Read Then
            If IsDBNull(reader.Item("ProblemLocked")) = False Then intLockedUserID = reader.Item("ProblemLocked")
        End If
        reader.Close()
        reader = Nothing

        Lock_Lookup = intLockedUserID
    End Function
    ''' <summary>
    ''' Clears the unread flag on every audit row of the problem in one statement. Page_Load calls
    ''' it only after the security check on that problem passes.
    ''' </summary>
    Public Sub MarkEmailsAsRead(ByVal intProblemID As Integer)
        strSQL = "UPDATE tbl_ProblemAudit SET IsUnread = 0 WHERE ProblemID = " & intProblemID.ToString
        Dim oDB As New SqlDatabase(strConnect)
        oDB.ExecuteNonQuery(CommandType.Text, strSQL)
    End Sub
    ''' <summary>
    ''' Uses the problem in hdnBulkDead as a pattern and moves every matching problem to status 6,
    ''' writing an audit entry for each. The field is then reused to return an HTML summary.
    ''' Problems that have a parent, or are the parent of a matched problem, are listed instead of
    ''' updated.
    ''' </summary>
    Sub MarkBulkDead()
        Dim strName As Object
        Dim strEmail As Object
        Dim strPerformedOn As Object
        ' Page_Load calls this only when the field is numeric, so CInt does not fail here.
        Dim intBulkDead As Integer = CInt(hdnBulkDead.Value)
        Dim intPID As Integer = 0
        Dim intStatusID As Integer = 0
        Dim intSiteID As Integer
        Dim intSysReplication As Integer
        Dim strStatus As String = String.Empty
        Dim strSubject As String = String.Empty
        Dim strDate As String = String.Empty
        Dim strCheckRIDs As String = String.Empty
        ' A value of 0 means no request, and the field is left unchanged.
        If intBulkDead = 0 Then Exit Sub

        ' Reads the pattern problem. If no row matches, every match value stays at its default and
        ' the search below runs with those.
        strSQL = "SELECT tbl_Problems.ProblemID, tbl_Problems.ProblemPID, tbl_Problems.ProblemStatusID, ProblemStatusTitle, tbl_Problems.Subject, DateEntered, CONVERT(nvarchar(MAX), FirstName + ' ' + LastName) As PRequestorName, Email As PRequestorEmail FROM tbl_Problems with (NOLOCK) INNER JOIN tbl_ProblemStatus ON tbl_ProblemStatus.ProblemStatusID = tbl_Problems.ProblemStatusID "
        Dim oDB As New SqlDatabase(strConnect)
        strSQL = strSQL & " WHERE tbl_Problems.ProblemID = " & intBulkDead.ToString
        Dim reader As SqlDataReader
        reader = oDB.ExecuteReader(CommandType.Text, strSQL)
        If reader.Read = True Then
            If IsDBNull(reader.Item("ProblemPID")) = False Then intPID = reader.Item("ProblemPID")
            If IsDBNull(reader.Item("ProblemStatusID")) = False Then intStatusID = reader.Item("ProblemStatusID")
            If IsDBNull(reader.Item("ProblemStatusTitle")) = False Then strStatus = reader.Item("ProblemStatusTitle")
            If IsDBNull(reader.Item("Subject")) = False Then strSubject = reader.Item("Subject")
            ' The date is kept as yyyy/MM/dd so it compares equal to SQL Server CONVERT style 111
            ' in the search query.
            If IsDBNull(reader.Item("DateEntered")) = False Then strDate = Format(CDate(reader.Item("DateEntered")), "yyyy/MM/dd")
            If IsDBNull(reader.Item("PRequestorName")) = False Then strName = reader.Item("PRequestorName")
            If IsDBNull(reader.Item("PRequestorEmail")) = False Then strEmail = reader.Item("PRequestorEmail")
        End If
        reader.Close()
        reader = Nothing
        ' A pattern problem that has a parent stops the whole operation with a message instead of
        ' a summary.
        If intPID <> 0 Then
            hdnBulkDead.Value = "" & oGlobalSettings.SysLabels.Item("SysLabel34") & " " & intBulkDead.ToString & " has dependency records. Can only be updated individually."
            Exit Sub
        End If
        Dim oDateFormatTools As New DateFormatTools(strConnect)
        oDateFormatTools.Region = oGlobalSettings.Region
        Dim oProblemActionDetails As New AlreRen.belroLor.Library.ProblemActionDetails
        oProblemActionDetails.ConnectionString = strConnect
        Dim strUpdate As String = String.Empty

        intSysReplication = 2 ^ intSiteID
        ' Taken once, so every problem updated in this run gets the same PerformedOn value.
        strPerformedOn = Format(Now, "yyyy/MM/dd HH:mm:ss")
        ' Cleared so the field can collect one HTML block per updated problem.
        hdnBulkDead.Value = ""

        ' Matches problems with the same status and entry day, a subject containing the pattern's
        ' subject, and the same requestor name and email via LIKE. The pattern problem itself
        ' matches. In SQL Server, NULLs sort lowest, so DESC puts rows that have a parent first.
        ' Their own IDs and their parents' IDs reach strCheckRIDs before any parent row is read,
        ' so those parents are skipped.
        strSQL = "SELECT tbl_Problems.QueueID, tbl_Problems.ProblemID, tbl_Problems.ProblemPID, tbl_Problems.Subject, tbl_Problems.DateEntered FROM tbl_Problems with (NOLOCK) " & _
        " WHERE tbl_Problems.ProblemStatusID = " & intStatusID.ToString & _
        " And CONVERT(nvarchar(10), tbl_Problems.DateEntered, 111) = @EnteredDate " & _
        " AND tbl_Problems.Subject LIKE '%' + @Subject + '%' " & _
        " AND CONVERT(nvarchar(MAX), FirstName + ' ' + LastName) LIKE @RequestorName" & _
        " AND Email LIKE @RequestorEmail" & _
        " ORDER BY ProblemPID DESC"
        Dim oFindCommand As System.Data.Common.DbCommand = oDB.GetSqlStringCommand(strSQL)
        oDB.AddInParameter(oFindCommand, "EnteredDate", SqlDbType.NVarChar, strDate)
        oDB.AddInParameter(oFindCommand, "Subject", SqlDbType.NVarChar, strSubject)
        ' strName and strEmail are Objects left as Nothing when the pattern row is missing or
        ' NULL; prefixing "" turns Nothing into an empty string for the parameter.
        oDB.AddInParameter(oFindCommand, "RequestorName", SqlDbType.NVarChar, "" & strName)
        oDB.AddInParameter(oFindCommand, "RequestorEmail", SqlDbType.NVarChar, "" & strEmail)
        reader = oDB.ExecuteReader(oFindCommand)
        While reader.Read = True
            intBulkDead = reader.Item("ProblemID")
            ' Problems in queues the user does not belong to are skipped silently and appear in
            ' neither list.
            If oSecurityCheck.IsQueueMember(CInt(reader.Item("QueueID"))) = False Then Continue While
            If IsDBNull(reader.Item("ProblemPID")) = False Then
                intPID = reader.Item("ProblemPID")
            Else
                intPID = 0
            End If
            strSubject = reader.Item("Subject")
            strDate = oDateFormatTools.DisplayFormat(CDate(reader.Item("DateEntered")), True)
            ' Updates only rows without a parent whose ID is not yet in strCheckRIDs. That list is
            ' ';'-joined text and the check is a substring search.
            If intPID = 0 And InStr(strCheckRIDs, intBulkDead.ToString, CompareMethod.Text) = 0 Then
                'Perform Bulk Dead
                strUpdate = "UPDATE tbl_Problems Set SysReplication = " & intSysReplication.ToString & ", ProblemStatusID = 6, PerformedOn = '" & strPerformedOn & "' " & _
                "WHERE ProblemID = " & intBulkDead.ToString
                oDB.ExecuteNonQuery(CommandType.Text, strUpdate)
                'Audit Entry
                Dim strAuditText As String = oGlobalSettings.SysLabels.Item("SysLabel33") & " Status changed from " & strStatus & " to " & oGlobalSettings.SysProblemStatus.Item(6) & " via bulk " & oGlobalSettings.SysProblemStatus.Item(6) & "."
                'Write action to database
                Dim intActivity As Integer = 130 'By Status
                ' Activity 130 is logged against the current user, with the problem's subject and
                ' the session geolocation.
                oProblemActionDetails.Update_AuditLog(intBulkDead, 0, intSiteID, intActivity, oSecurityCheck.UserID, strAuditText, "", "", "", "", strSubject, "", "", 0, 0, 1, 1, strGeoLocation)
                ' The subject is HTML-encoded because the summary is sent back as markup.
                hdnBulkDead.Value &= "" & oGlobalSettings.SysLabels.Item("SysLabel34") & ": " & intBulkDead.ToString & "<br />" & "Status: " & strStatus & "<br />" & "Subject: " & HttpUtility.HtmlEncode(strSubject) & "<br />" & "Logged Date: " & strDate & "<br /><br />"
            Else
                ' A skipped row records both its own ID and its parent's ID, so a parent row met
                ' later in the loop is skipped too.
                If InStr(strCheckRIDs, intBulkDead.ToString, CompareMethod.Text) = 0 And intBulkDead > 0 Then strCheckRIDs &= intBulkDead.ToString & ";"
                If InStr(strCheckRIDs, intPID.ToString, CompareMethod.Text) = 0 And intPID > 0 Then strCheckRIDs &= intPID.ToString & ";"
            End If
        End While
        reader.Close()
        ' The header is added when anything was updated or skipped. When nothing matched, the
        ' field stays empty.
        If hdnBulkDead.Value <> "" Or strCheckRIDs <> "" Then
            hdnBulkDead.Value = "<b>The " & oGlobalSettings.SysLabels.Item("SysLabel33").ToLower & " below have successfully been updated as " & oGlobalSettings.SysCallStatus.Item(6) & "</b><br /><br />" & hdnBulkDead.Value
            If strCheckRIDs <> "" Then
                ' The skipped IDs are shown one per line by turning each ';' separator into a line
                ' break.
                hdnBulkDead.Value &= "<br /><br />The " & oGlobalSettings.SysLabels.Item("SysLabel34").ToLower & " below cannot be updated, as they have dependency records. You must update them individually.<br />" & Replace(strCheckRIDs, ";", "<br />", Compare:=CompareMethod.Text) & "<br />"
            End If
        End If
    End Sub
    ''' <summary>
    ''' Works like MarkBulkDead but moves matching problems to status 3. It also stamps Closed and
    ''' PerformedOn, records the current user as ResUserID, and applies the queue's close template
    ''' to the subject used in the audit entry and summary.
    ''' </summary>
    Sub MarkBulkClose()
        Dim intSysReplication As Object
        Dim intBulkClose As Integer = CInt(hdnBulkClose.Value)
        Dim intPID As Integer = 0
        Dim intStatusID As Integer = 0
        Dim intSiteID As Object
        Dim objStatus As Object
        Dim strStatus As String = String.Empty
        Dim strSubject As String = String.Empty
        Dim strDescription As String = String.Empty
        Dim strDate As String = String.Empty
        Dim strCheckRIDs As String = String.Empty
        Dim strUserName As String = String.Empty
        Dim strUserEmail As String = String.Empty
        Dim intQueueID As Integer = 0
        Dim intArchiveCallMessage As Integer = 0

        ' A value of 0 means no request, and the field is left unchanged.
        If intBulkClose = 0 Then Exit Sub
        strSQL = "SELECT tbl_Problems.ProblemID, tbl_Problems.ProblemPID, tbl_Problems.ProblemStatusID, ProblemStatusTitle, tbl_Problems.Subject, DateEntered, CONVERT(nvarchar(MAX), FirstName + ' ' + LastName) As PRequestorName, Email As PRequestorEmail FROM tbl_Problems with (NOLOCK) INNER JOIN tbl_ProblemStatus ON tbl_ProblemStatus.ProblemStatusID = tbl_Problems.ProblemStatusID "
        Dim oDB As New SqlDatabase(strConnect)
        strSQL = strSQL & " WHERE tbl_Problems.ProblemID = " & intBulkClose.ToString
        Dim reader As SqlDataReader
        reader = oDB.ExecuteReader(CommandType.Text, strSQL)
        If reader.Read = True Then
            If IsDBNull(reader.Item("ProblemPID")) = False Then intPID = reader.Item("ProblemPID")
            If IsDBNull(reader.Item("ProblemStatusID")) = False Then intStatusID = reader.Item("ProblemStatusID")
            If IsDBNull(reader.Item("ProblemStatusTitle")) = False Then strStatus = reader.Item("ProblemStatusTitle")
            If IsDBNull(reader.Item("Subject")) = False Then strSubject = reader.Item("Subject")
            ' Kept as yyyy/MM/dd to match the style 111 conversion in the search query below.
            If IsDBNull(reader.Item("DateEntered")) = False Then strDate = Format(CDate(reader.Item("DateEntered")), "yyyy/MM/dd")
            If IsDBNull(reader.Item("PRequestorName")) = False Then strUserName = reader.Item("PRequestorName")
            If IsDBNull(reader.Item("PRequestorEmail")) = False Then strUserEmail = reader.Item("PRequestorEmail")
        End If
        reader.Close()
        reader = Nothing
        ' A pattern problem that has a parent stops the run; the message names the status 3 label.
        If intPID <> 0 Then
            hdnBulkClose.Value = "" & oGlobalSettings.SysLabels.Item("SysLabel34") & " " & intBulkClose.ToString & " has dependency records. Can only be '" & oGlobalSettings.SysProblemStatus.Item(3) & "' individually."
            Exit Sub
        End If
        Dim oDateFormatTools As New DateFormatTools(strConnect)
        oDateFormatTools.Region = oGlobalSettings.Region
        Dim oProblemActionDetails As New AlreRen.belroLor.Library.ProblemActionDetails
        oProblemActionDetails.ConnectionString = strConnect
        Dim oMailUtil As New AlreRen.belroLor.Library.MailUtil
        oMailUtil.ConnectionString = strConnect
        Dim strUpdate As String = String.Empty

        intSysReplication = 2 ^ intSiteID
        ' Cleared so it can collect the per-problem HTML summary.
        hdnBulkClose.Value = ""

        ' Same matching rules and ordering as the bulk dead search, with the description added to
        ' the selected columns.
        strSQL = "SELECT tbl_Problems.QueueID, tbl_Problems.ProblemID, tbl_Problems.ProblemPID, tbl_Problems.Subject, tbl_Problems.Description, tbl_Problems.DateEntered " & "FROM tbl_Problems with (NOLOCK) " & _
" WHERE tbl_Problems.ProblemStatusID = " & intStatusID.ToString & _
" And CONVERT(nvarchar(10), tbl_Problems.DateEntered, 111) = @EnteredDate " & _
" AND tbl_Problems.Subject LIKE '%' + @Subject + '%' " & _
" AND CONVERT(nvarchar(MAX), FirstName + ' ' + LastName) LIKE @RequestorName" & _
" AND Email LIKE @RequestorEmail" & _
" ORDER BY ProblemPID DESC"
        Dim oFindCommand As System.Data.Common.DbCommand = oDB.GetSqlStringCommand(strSQL)
        oDB.AddInParameter(oFindCommand, "EnteredDate", SqlDbType.NVarChar, strDate)
        oDB.AddInParameter(oFindCommand, "Subject", SqlDbType.NVarChar, strSubject)
        oDB.AddInParameter(oFindCommand, "RequestorName", SqlDbType.NVarChar, strUserName)
        oDB.AddInParameter(oFindCommand, "RequestorEmail", SqlDbType.NVarChar, strUserEmail)
        reader = oDB.ExecuteReader(oFindCommand)
        While reader.Read = True
            intQueueID = reader.Item("QueueID")
            intBulkClose = reader.Item("ProblemID")
            ' Problems in queues the user does not belong to are skipped and listed nowhere.
            If oSecurityCheck.IsQueueMember(intQueueID) = False Then Continue While
            If IsDBNull(reader.Item("ProblemPID")) = False Then
                intPID = reader.Item("ProblemPID")
            Else
                intPID = 0
            End If
            strSubject = reader.Item("Subject")
            strDescription = reader.Item("Description")
            strDate = oDateFormatTools.DisplayFormat(CDate(reader.Item("DateEntered")), True)
            ' Only parentless problems not already in strCheckRIDs are closed; this is the same
            ' substring test on the ';'-joined list as in bulk dead.
            If intPID = 0 And InStr(strCheckRIDs, intBulkClose.ToString, CompareMethod.Text) = 0 Then
                'Perform Bulk Closure
                strUpdate = "UPDATE tbl_Problems Set SysReplication = " & intSysReplication.ToString & ", ProblemStatusID = 3, Closed = '" & Format(Now, "yyyy/MM/dd HH:mm:ss") & "', PerformedOn = '" & Format(Now, "yyyy/MM/dd HH:mm:ss") & "', ResUserID = " & oSecurityCheck.UserID & "" & _
                "WHERE ProblemID = " & intBulkClose.ToString
                oDB.ExecuteNonQuery(CommandType.Text, strUpdate)
                Dim oQueueDetails As New AlreRen.belroLor.Library.QueueDetails
                oQueueDetails.ConnectionString = strConnect
                oQueueDetails.QueueID = intQueueID
                ' The queue's close template ID is taken only when the queue details load.
                If oQueueDetails.GetQueueDetails Then intArchiveCallMessage = oQueueDetails.CallCloseTemplateID
                oQueueDetails = Nothing
                ' Loads the problem into oMailUtil so ParseMailText below can fill the template
                ' fields from it.
                oMailUtil.GetProblemDetails(intBulkClose)
                Dim oCallUpdateTemplateDetails As New AlreRen.belroLor.Library.CallUpdateTemplateDetails
                oCallUpdateTemplateDetails.ConnectionString = strConnect
                oCallUpdateTemplateDetails.TemplateID = intArchiveCallMessage
                ' When the template loads, its subject replaces strSubject unless it is empty or
                ' exactly "[IGNORE]". The body is parsed unless it is empty or contains "[IGNORE]"
                ' anywhere, compared without regard to case.
                If oCallUpdateTemplateDetails.GetCallUpdateTemplateDetails Then
                    'Set override subject
                    If oCallUpdateTemplateDetails.Subject <> "[IGNORE]" And oCallUpdateTemplateDetails.Subject <> "" Then
                        strSubject = oMailUtil.ParseMailText(oCallUpdateTemplateDetails.Subject, intRegion, False)
                    End If
                    'Set override body
                    If InStr(oCallUpdateTemplateDetails.Body, "[IGNORE]", CompareMethod.Text) = 0 And oCallUpdateTemplateDetails.Body <> "" Then
                        oMailUtil.ParseMailText(oCallUpdateTemplateDetails.Body, intRegion, True)
                    End If
                End If
                oCallUpdateTemplateDetails = Nothing
                'Audit Entry
                Dim strAuditText As String = oGlobalSettings.SysLabels.Item("SysLabel33") & " Status changed from " & strStatus & " to " & oGlobalSettings.SysProblemStatus.Item(3) & " via Bulk " & oGlobalSettings.SysProblemStatus.Item(3) & "."
                'Write action to database
                Dim intActivity As Integer = 130 'By Status
                ' Activity 130 is logged, with the subject possibly replaced by the template.
                oProblemActionDetails.Update_AuditLog(intBulkClose, 0, intSiteID, intActivity, oSecurityCheck.UserID, strAuditText, "", "", "", "", strSubject, "", "", 0, 0, 1, 1, strGeoLocation)
                hdnBulkClose.Value &= "" & oGlobalSettings.SysLabels.Item("SysLabel34") & ": " & intBulkClose.ToString & "<br />" & "Status: " & objStatus & "<br />" & "Subject: " & HttpUtility.HtmlEncode(strSubject) & "<br />" & "Logged Date: " & strDate & "<br /><br />"

            Else

                ' As in bulk dead, the skipped row's ID and its parent's ID are both recorded, so
                ' the parent is skipped when it comes up later.
                If InStr(strCheckRIDs, intBulkClose.ToString, CompareMethod.Text) = 0 And intBulkClose > 0 Then strCheckRIDs &= intBulkClose.ToString & ";"
                If InStr(strCheckRIDs, intPID.ToString, CompareMethod.Text) = 0 And intPID > 0 Then strCheckRIDs &= intPID.ToString & ";"
            End If
        End While
        reader.Close()
        If hdnBulkClose.Value <> "" Or strCheckRIDs <> "" Then
            ' The header is added only when something was closed or skipped.
            hdnBulkClose.Value = "<b>The " & oGlobalSettings.SysLabels.Item("SysLabel33").ToLower & " below have successfully been '" & oGlobalSettings.SysCallStatus.Item(3) & "'</b><br /><br />" & hdnBulkClose.Value
            If strCheckRIDs <> "" Then
                hdnBulkClose.Value &= "<br /><br />The " & oGlobalSettings.SysLabels.Item("SysLabel34").ToLower & " below cannot be '" & oGlobalSettings.SysProblemStatus.Item(3) & "', as they have dependency records. You must '" & oGlobalSettings.SysProblemStatus.Item(3) & "' them individually.<br />" & Replace(strCheckRIDs, ";", "<br />", Compare:=CompareMethod.Text) & "<br />"
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs for each grid row and acts only on data rows. It wires the row's client click handlers,
    ''' sets status icons, renders cells for sortable and composite columns, colours the row by
    ''' alert threshold, and adds the dead button. Cell positions come from oSortableColumnList
    ''' indexes, so it depends on Show_Problems_By_Page having filled the list before binding.
    ''' </summary>
    Sub CheckProblem(objSender As Object, objArgs As GridViewRowEventArgs)
        If objArgs.Row.RowType = DataControlRowType.DataRow Then
            Dim objRowView As DataRowView = objArgs.Row.DataItem
            Dim dtmAlertDate As Date = Nothing
            Dim strAlertDate As String = String.Empty
            Dim dtmEnteredDate As Date = Nothing
            Dim strEnteredDate As String = String.Empty
            Dim strSubject As String = String.Empty
            Dim strStatus As String = String.Empty
            Dim intAlert As Integer = 0
            Dim intCount As Integer = 0
            Dim intMinute As DateInterval = Microsoft.VisualBasic.DateInterval.Minute
            Dim intQueueID As Integer = 0
            Dim intActiveActions As Integer = 0
            ' Each handler gets the problem ID as a quoted string. The context menu handler
            ' returns false to stop the browser's own menu.
            objArgs.Row.Attributes("onclick") = "cmdRecordClick(this, '" & objArgs.Row.DataItem("ProblemID") & "');"
            objArgs.Row.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & objArgs.Row.DataItem("ProblemID") & "');"
            objArgs.Row.Attributes("oncontextmenu") = "goContext(this, '" & objArgs.Row.DataItem("ProblemID") & "'); return false;"
            Dim bndImage As Image
            Dim bndLabel As Label
            Dim bndButton As Button
            Dim blnHasChildren As Boolean = False
            Dim blnHasLinks As Boolean = False
            Dim intNumChildProblems As Integer = 0
            Dim intNumLinkProblems As Integer = 0
            Dim intQueueID2 As Integer = 0
            Dim intStatusID2 As Integer = 0
            Dim strStatus2 As String = String.Empty
            Dim intDueHourSpan As Integer = 0
            Dim intCurrentHourSpan As Integer = 0
            Dim intPercentage As Integer = 0
            strStatus = ""
            'Get lock icon
            bndImage = objArgs.Row.FindControl("imgLocked")
            If IsDBNull(objRowView.Item("ProblemLocked")) = False Then
                If objRowView.Item("ProblemLocked") <> 0 Then
                    bndImage.ImageUrl = "images/lock1.png"
                    bndImage.Attributes.Add("onclick", "cmdUnlockProblem('" & objArgs.Row.DataItem("ProblemID") & "');")
                    If IsDBNull(objRowView.Item("LOCKFN")) = False Then
                        ' The alternate text is built from the first name, then " " plus the last
                        ' name; the title is refreshed after each part is added.
                        bndImage.AlternateText = objRowView.Item("LOCKFN")
                        bndImage.Attributes.Add("title", objRowView.Item("LOCKFN"))
                    End If
                    If IsDBNull(objRowView.Item("LOCKLN")) = False Then
                        bndImage.AlternateText &= " " & objRowView.Item("LOCKLN")
                        bndImage.Attributes.Add("title", bndImage.AlternateText)
                    End If
                Else
                    bndImage.Visible = False
                End If
            Else
                bndImage.Visible = False
            End If
            'Get email icon
            bndImage = objArgs.Row.FindControl("imgEmailUpdate")
            ' Shown only for a non-zero, non-NULL count, which also appears in the tooltip.
            If IsDBNull(objRowView.Item("NumEmails")) = False Then
                If objRowView.Item("NumEmails") <> 0 Then
                    bndImage.ImageUrl = "images/email1.png"
                    bndImage.AlternateText = "Email Update (" & objRowView.Item("NumEmails") & ")"
                    bndImage.Attributes.Add("title", "Email Update (" & objRowView.Item("NumEmails") & ")")
                Else
                    bndImage.Visible = False
                End If
            Else
                bndImage.Visible = False
            End If
            'Has child calls
            bndImage = objArgs.Row.FindControl("imgChildProblems")
            blnHasChildren = False
            intNumChildProblems = 0
            ' Only a positive count counts as having children. Zero, negative and NULL hide the
            ' icon.
            If IsDBNull(objRowView.Item("NumChildProblems")) = False Then
                If objRowView.Item("NumChildProblems") > 0 Then
                    blnHasChildren = True
                    intNumChildProblems = objRowView.Item("NumChildProblems")
                End If
            End If
            If blnHasChildren = True Then
                bndImage.ImageUrl = "images/pchild.png"
                bndImage.AlternateText = "Children (" & intNumChildProblems.ToString & ")"
                bndImage.Attributes.Add("title", "Children (" & intNumChildProblems.ToString & ")")
            Else
                bndImage.Visible = False
            End If
            'Has linked calls
            bndImage = objArgs.Row.FindControl("imgLinkProblems")
            blnHasLinks = False
            intNumLinkProblems = 0
            ' Same rule as children: the icon appears only for a positive link count.
            If IsDBNull(objRowView.Item("NumLinkProblems")) = False Then
                If objRowView.Item("NumLinkProblems") > 0 Then
                    blnHasLinks = True
                    intNumLinkProblems = objRowView.Item("NumLinkProblems")
                End If
            End If
            If blnHasLinks = True Then
                bndImage.ImageUrl = "images/link.png"
                bndImage.AlternateText = "Links (" & intNumLinkProblems.ToString & ")"
                bndImage.Attributes.Add("title", "Links (" & intNumLinkProblems.ToString & ")")
            Else
                bndImage.Visible = False
            End If
            ' These values are read once and used by the status column, the overdue check, the
            ' alert colouring and the dead button below.
            If IsDBNull(objRowView.Item("QueueID")) = False Then
                intQueueID2 = objRowView.Item("QueueID")
            Else
                intQueueID2 = 0
            End If
            If IsDBNull(objRowView.Item("ProblemStatusID")) = False Then
                intStatusID2 = objRowView.Item("ProblemStatusID")
            Else
                intStatusID2 = 0
            End If
            If IsDBNull(objRowView.Item("ProblemStatusTitle")) = False Then
                strStatus2 = objRowView.Item("ProblemStatusTitle")
            Else
                strStatus2 = ""
            End If
            intActiveActions = 0
            If IsDBNull(objRowView.Item("ActiveActions")) = False Then
                intActiveActions = objRowView.Item("ActiveActions")
            End If
            'Get action icon
            bndImage = objArgs.Row.FindControl("imgActions")
            ' task1 marks problems with active actions and task2 those whose actions are all
            ' inactive; a zero or NULL count hides the icon.
            If IsDBNull(objRowView.Item("NumActions")) = False Then
                If objRowView.Item("NumActions") <> 0 Then
                    If intActiveActions = 0 Then
                        bndImage.ImageUrl = "images/task2.png"
                    Else
                        bndImage.ImageUrl = "images/task1.png"
                    End If
                    bndImage.AlternateText = "Tasks (" & objRowView.Item("NumActions") & ")"
                    bndImage.Attributes.Add("title", "Tasks (" & objRowView.Item("NumActions") & ")")
                Else
                    bndImage.Visible = False
                End If
            Else
                bndImage.Visible = False
            End If
            'Get attachment icon
            bndImage = objArgs.Row.FindControl("imgAttachment")
            ' Shown only for a non-zero attachment count.
            If IsDBNull(objRowView.Item("NumAtt")) = False Then
                If objRowView.Item("NumAtt") <> 0 Then
                    bndImage.ImageUrl = "images/attachments.png"
                    bndImage.AlternateText = "Attachments (" & objRowView.Item("NumAtt") & ")"
                    bndImage.Attributes.Add("title", "Attachments (" & objRowView.Item("NumAtt") & ")")
                Else
                    bndImage.Visible = False
                End If
            Else
                bndImage.Visible = False
            End If
            Dim oSortableColumn As CustomColumn = Nothing
            ' Walks every slot and skips the empty ones, so only XML columns are touched. Each
            ' slot index is also the cell index.
            For intCount = 7 To UBound(oSortableColumnList)
                oSortableColumn = oSortableColumnList(intCount)
                If IsNothing(oSortableColumn) = False Then
                    Select Case oSortableColumn.SortID
                        Case 2 'Call Status
                            bndLabel = New Label
                            bndLabel.ID = "status"
                            ' Status 1 is shown in bold; every other status is plain text.
                            If intStatusID2 = 1 Then
                                bndLabel.Text = "<b>" & strStatus2 & "</b>"
                            Else
                                bndLabel.Text = strStatus2
                            End If
                            objArgs.Row.Cells(intCount).Controls.Add(bndLabel)
                        Case 4 'Date - Action or Follow-up Due Date
                            ' Also sets dtmAlertDate, which the alert colouring below needs.
                            ' Without a sort-id-4 column, or when DueDate is NULL, it stays
                            ' Date.MinValue and no row is coloured.
                            If IsDBNull(objRowView.Item("DueDate")) = False Then
                                bndLabel = New Label
                                bndLabel.ID = "alert"
                                dtmAlertDate = CDate(objRowView.Item("DueDate"))
                                ' Regions -1 and 1 put the month first, while -2, 2 and any other
                                ' value put the day first. Negative regions show 24-hour time and
                                ' the rest 12-hour time. For example, 14:05 shows as 14:05:00 or
                                ' as 2:05:00 PM.
                                Select Case intRegion
                                    Case -1 'US Format
                                        strAlertDate = Format(dtmAlertDate, "MM/dd/yyyy") & "<br />" & Format(dtmAlertDate, "HH:mm:ss")
                                    Case -2 'ISO Format
                                        strAlertDate = Format(dtmAlertDate, "dd/MM/yyyy") & "<br />" & Format(dtmAlertDate, "HH:mm:ss")
                                    Case 1 'US Format
                                        strAlertDate = Format(dtmAlertDate, "MM/dd/yyyy") & "<br />" & Format(dtmAlertDate, "h:mm:ss tt")
                                    Case 2 'ISO Format
                                        strAlertDate = Format(dtmAlertDate, "dd/MM/yyyy") & "<br />" & Format(dtmAlertDate, "h:mm:ss tt")
                                    Case Else
                                        strAlertDate = Format(dtmAlertDate, "dd/MM/yyyy") & "<br />" & Format(dtmAlertDate, "h:mm:ss tt")
                                End Select
                                'Check for overdue actions or tasks
                                If DateDiff(intMinute, System.DateTime.Now, dtmAlertDate) < 0 And intStatusID2 <> 3 And intStatusID2 <> 5 And intStatusID2 <> 6 Then
                                    bndLabel.Text = strAlertDate & "<br />" & "<b><font color=""#FF0000"">Overdue</font></b>"
                                Else
                                    If intStatusID2 = 5 Then
                                        bndLabel.Text = "<s>" & strAlertDate & "</s>" & "<br />" & "<b><font color=""#0000FF"">" & strStatus2 & "</font></b>"
                                    Else
                                        bndLabel.Text = strAlertDate
                                    End If
                                End If
                                objArgs.Row.Cells(intCount).Controls.Add(bndLabel)
                            End If
                        Case 10 'Date Entered
                            ' Also sets dtmEnteredDate, the starting point of the percentage alert
                            ' mode. Without a sort-id-10 column it stays Date.MinValue.
                            If IsDBNull(objRowView.Item("DateEntered")) = False Then
                                bndLabel = New Label
                                bndLabel.ID = "dateentered"
                                dtmEnteredDate = CDate(objRowView.Item("DateEntered"))
                                Select Case intRegion
                                    Case -1 'US Format
                                        strEnteredDate = Format(dtmEnteredDate, "MM/dd/yyyy") & "<br />" & Format(dtmEnteredDate, "HH:mm:ss")
                                    Case -2 'ISO Format
                                        strEnteredDate = Format(dtmEnteredDate, "dd/MM/yyyy") & "<br />" & Format(dtmEnteredDate, "HH:mm:ss")
                                    Case 1 'US Format
                                        strEnteredDate = Format(dtmEnteredDate, "MM/dd/yyyy") & "<br />" & Format(dtmEnteredDate, "h:mm:ss tt")
                                    Case 2 'ISO Format
                                        strEnteredDate = Format(dtmEnteredDate, "dd/MM/yyyy") & "<br />" & Format(dtmEnteredDate, "h:mm:ss tt")
                                    Case Else
                                        strEnteredDate = Format(dtmEnteredDate, "dd/MM/yyyy") & "<br />" & Format(dtmEnteredDate, "h:mm:ss tt")
                                End Select
                                bndLabel.Text = strEnteredDate
                                objArgs.Row.Cells(intCount).Controls.Add(bndLabel)
                            End If
                        Case 3 'Call Priority
                            bndLabel = New Label
                            bndLabel.ID = "priority"
                            Dim strPriorityID As String = ""
                            Dim strPriorityTitle As String = ""
                            ' The ID is shown alone unless a non-blank label exists. With a label,
                            ' it goes in the tooltip and is appended to the text only when
                            ' blnShowPriorityLabel is on; for example, 2 with label High shows "2
                            ' High" or just "2".
                            If IsDBNull(objRowView.Item("PriorityID")) = False Then
                                strPriorityID = CInt(objRowView.Item("PriorityID")).ToString
                                If IsDBNull(objRowView.Item("PriorityLabel")) = False Then
                                    If CStr(objRowView.Item("PriorityLabel")).Trim <> "" Then strPriorityTitle = objRowView.Item("PriorityLabel")
                                End If
                            End If
                            If strPriorityTitle <> "" Then
                                If blnShowPriorityLabel = True Then
                                    bndLabel.Text = strPriorityID & " " & strPriorityTitle
                                Else
                                    bndLabel.Text = strPriorityID
                                End If
                                bndLabel.ToolTip = strPriorityTitle
                            Else
                                bndLabel.Text = strPriorityID
                            End If
                            objArgs.Row.Cells(intCount).Controls.Add(bndLabel)
                        Case 6 'Subject
                            bndLabel = New Label
                            bndLabel.ID = "subject"
                            If IsDBNull(objRowView.Item("Subject")) = False Then strSubject = objRowView.Item("Subject")
                            ' strSubject stays "" when the value is NULL, so an empty label is
                            ' still added.
                            bndLabel.Text = HttpUtility.HtmlEncode(strSubject)
                            objArgs.Row.Cells(intCount).Controls.Add(bndLabel)
                        Case 5 'Requestor
                            bndLabel = New Label
                            bndLabel.ID = "requestors"
                            Dim strRequestorName As String = ""
                            Dim strContactName As String = ""
                            ' The first line is the C names and the second the R names, each
                            ' HTML-encoded and joined by a non-breaking space.
                            If IsDBNull(objRowView.Item("CFN")) = False Then strRequestorName = strRequestorName & HttpUtility.HtmlEncode(CStr(objRowView.Item("CFN")))
                            If IsDBNull(objRowView.Item("CLN")) = False Then strRequestorName = strRequestorName & "&nbsp;" & HttpUtility.HtmlEncode(CStr(objRowView.Item("CLN")))
                            If IsDBNull(objRowView.Item("RFN")) = False Then strContactName = strContactName & HttpUtility.HtmlEncode(CStr(objRowView.Item("RFN")))
                            If IsDBNull(objRowView.Item("RLN")) = False Then strContactName = strContactName & "&nbsp;" & HttpUtility.HtmlEncode(CStr(objRowView.Item("RLN")))
                            If IsDBNull(objRowView.Item("CUsername")) = False Then
                                ' A name turns bold in the VIP colour when the matching username
                                ' contains the VIP tag, compared without regard to case. A blank
                                ' tag turns this off.
                                If strVIPTag.Trim <> "" AndAlso InStr(CStr(objRowView.Item("CUsername")).Trim, strVIPTag.Trim, CompareMethod.Text) > 0 Then
                                    strRequestorName = "<FONT COLOR=""" & strVIPColor & """><b>" & strRequestorName & "</b></FONT>"
                                End If
                            End If
                            If IsDBNull(objRowView.Item("RUsername")) = False Then
                                If strVIPTag.Trim <> "" AndAlso InStr(CStr(objRowView.Item("RUsername")).Trim, strVIPTag.Trim, CompareMethod.Text) > 0 Then
                                    strContactName = "<FONT COLOR=""" & strVIPColor & """><b>" & strContactName & "</b></FONT>"
                                End If
                            End If
                            bndLabel.Text = strRequestorName & "<br />" & strContactName
                            objArgs.Row.Cells(intCount).Controls.Add(bndLabel)
                        Case Else
                    End Select
                    ' Composite fields from the XML are joined here. Each part is a column name,
                    ' and the literal ' ' part adds a space; for example, A+' '+B gives "valueA
                    ' valueB". NULL parts are dropped. This can add to the same cell as a sort-id
                    ' case above, and intQueueID serves only as the loop index.
                    If InStr(oSortableColumn.DataField, "+", CompareMethod.Text) > 0 Then
                        Dim strBound() As String = Split(oSortableColumn.DataField, "+")
                        bndLabel = New Label
                        For intQueueID = 0 To UBound(strBound)
                            If strBound(intQueueID) <> "' '" Then
                                If IsDBNull(objRowView.Item(strBound(intQueueID))) = False Then
                                    bndLabel.Text = bndLabel.Text & HttpUtility.HtmlEncode(CStr(objRowView.Item(strBound(intQueueID))))
                                End If
                            Else
                                bndLabel.Text = bndLabel.Text & " "
                            End If
                        Next
                        objArgs.Row.Cells(intCount).Controls.Add(bndLabel)
                    End If
                End If
            Next

            'Check for SLA alert
            Dim intQueueCount As Integer = 0
            Dim intLineColour As Integer = 0
            intLineColour = 0
            ' Alert colouring is skipped for statuses 3, 6 and 8.
            If intStatusID2 <> 3 And intStatusID2 <> 6 And intStatusID2 <> 8 Then
                'Get global SLA Alerts
                If blnMyCasesView = True Then
                    oVisualAlerts.QueueID = intQueueID2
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
                ' Checks levels 10 down to 1, so the lowest-numbered matching level sets the
                ' colour. A level counts only with a numeric threshold, a colour and a known due
                ' date.
                intQueueCount = 10
                Do While intQueueCount >= 1
                    If IsNumeric(strAlerts(intQueueCount, 1)) = True And strAlerts(intQueueCount, 2) <> "" And dtmAlertDate <> Date.MinValue Then
                        intAlert = strAlerts(intQueueCount, 1)
                        Select Case intAlertUnits
                            Case 0 'minutes
                                ' In minute mode, a level matches when the minutes left are below
                                ' its threshold, overdue rows included. For example, with level 1
                                ' at 60 and level 2 at 30, 20 minutes left matches both, and level
                                ' 1 wins.
                                If DateDiff(intMinute, System.DateTime.Now, dtmAlertDate) >= intAlert Then
                                    'Not yet within this alert window.
                                Else
                                    intLineColour = intQueueCount
                                End If
                            Case 1 'percentage
                                ' Percentage mode measures elapsed time as a share of the
                                ' entered-to-due span. For example, a 100-minute span with 80
                                ' minutes gone is 80%, which exceeds a threshold of 75. A zero
                                ' span gives 0%.
                                intDueHourSpan = DateDiff(intMinute, dtmEnteredDate, dtmAlertDate)
                                intCurrentHourSpan = DateDiff(intMinute, dtmEnteredDate, System.DateTime.Now)
                                intPercentage = 0
                                If intDueHourSpan <> 0 Then
                                    intPercentage = Math.Abs((intCurrentHourSpan / intDueHourSpan) * 100)
                                End If
                                If intPercentage > intAlert Then
                                    intLineColour = intQueueCount
                                End If
                            Case Else
                                'No provision at the moment to select a visual alert.
                        End Select
                    End If
                    intQueueCount -= 1
                Loop
                If intLineColour <> 0 Then
                    ' The colour is appended to any existing inline style instead of replacing it.
                    objArgs.Row.Attributes("style") = objArgs.Row.Attributes("style") & "background-color: " & strAlerts(intLineColour, 2) & ";"
                End If
                If blnMyCasesView = True Then
                    'Reset alerts
                    strAlerts(1, 1) = "" : strAlerts(1, 2) = ""
                    strAlerts(2, 1) = "" : strAlerts(2, 2) = ""
                    strAlerts(3, 1) = "" : strAlerts(3, 2) = ""
                    strAlerts(4, 1) = "" : strAlerts(4, 2) = ""
                    strAlerts(5, 1) = "" : strAlerts(5, 2) = ""
                    strAlerts(6, 1) = "" : strAlerts(6, 2) = ""
                    strAlerts(7, 1) = "" : strAlerts(7, 2) = ""
                    strAlerts(8, 1) = "" : strAlerts(8, 2) = ""
                    strAlerts(9, 1) = "" : strAlerts(9, 2) = ""
                    strAlerts(10, 1) = "" : strAlerts(10, 2) = ""
                End If
            End If
            ' The button goes in the last cell, the trailing tool column, and is added only when
            ' dead handling is enabled and the row is not already status 6. Its text uses the
            ' status 6 label, and it calls cmdGotoProblem with the ID and '12'.
            If blnEnableDead = True And intStatusID2 <> 6 Then 'Add a command to close the call as Dead
                bndButton = New Button
                bndButton.ID = "btnDead"
                bndButton.Text = oGlobalSettings.SysCallStatus.Item(6)
                bndButton.Attributes.Add("onclick", "cmdGotoProblem('" & objArgs.Row.DataItem("ProblemID") & "', '12');")
                objArgs.Row.Cells(objArgs.Row.Cells.Count - 1).Controls.Add(bndButton)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Fills the status dropdown from tbl_ProblemStatus in title order and selects intListValue
    ''' when an item has that value. The inserted values match the cases Show_Problems_By_Page
    ''' handles: "Current" is 0, and in custom mode 1000 "All" is -1 above it.
    ''' </summary>
    Function Set_Status(ByVal intListValue As Integer, ByVal intCustomMode As Integer) As Boolean
        Dim intCustomIndex As Integer = 0
        'Get connection string
        Dim oDB As New SqlDatabase(strConnect)
        strSQL = "SELECT ProblemStatusID, ProblemStatusTitle FROM tbl_ProblemStatus ORDER BY ProblemStatusTitle"
        Dim oDS As New DataSet
        oDS = oDB.ExecuteDataSet(CommandType.Text, strSQL)
        lstStatus.DataSource = oDS.Tables(0).DefaultView
        lstStatus.DataValueField = "ProblemStatusID"
        lstStatus.DataTextField = "ProblemStatusTitle"
        lstStatus.DataBind()
        lstStatus.Items.Insert(0, New ListItem("Current", "0"))
        If intCustomMode = 1000 Then lstStatus.Items.Insert(0, New ListItem("All", "-1"))

        ' FindByValue returns Nothing for an unknown value, so IndexOf gives -1 and the default
        ' selection stays.
        intCustomIndex = lstStatus.Items.IndexOf(lstStatus.Items.FindByValue((intListValue.ToString)))
        If intCustomIndex <> -1 Then lstStatus.SelectedIndex = intCustomIndex

        oDS.Dispose()
        oDS = Nothing
        oDB = Nothing
        Return True
    End Function
    ''' <summary>
    ''' Settings of one XML Column element, stored in oSortableColumnList at its grid column index.
    ''' Show_Problems_By_Page uses SortID and UseSystemLabel for header links, and CheckProblem uses
    ''' SortID and DataField to render cells.
    ''' </summary>
    Class CustomColumn
        Public SortID As Integer = 0
        Public ColumnHeader As String = String.Empty
        Public ColumnPrefix As String = String.Empty
        Public UseSystemLabel As Boolean = False
        Public DataField As String = String.Empty
    End Class
End Class
