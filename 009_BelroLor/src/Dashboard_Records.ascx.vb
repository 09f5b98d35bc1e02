' Renders a paged, sortable grid of calls, problems or change items for the user held in session.
' The grid is filled from stored procedures through the Enterprise Library data block. Page_Load
' reads paging and sort state from the query string on the first request and from hidden fields on
' postbacks. Show_Records_By_Page then runs the query, rebuilds the sortable column headers and
' writes the paging state back into those fields so the next postback can resume. CheckRecords
' formats each bound row, and the Next/Prev handlers move one page through UpdateDisplay.
Imports System.Web.UI.WebControls

Partial Public Class Dashboard_Records
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' Read when the control instance is created, so every query on this request uses the same
    ''' connection string.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim intRegion As Integer = 0
    ''' <summary>
    ''' Page_Load resets this to 0 on each request, so queries ask for the open-only status value
    ''' unless that assignment changes.
    ''' </summary>
    Dim intRecordStatusID As Integer = 0
    ''' <summary>
    ''' Record type selects both the stored procedure and the ID/status columns read per row: 1, 4
    ''' and 8 are queried, and 2 suppresses loading entirely.
    ''' </summary>
    Dim intRecordTypeID As Integer = 1
    ''' <summary>
    ''' Signed sort key: the absolute value is the column number sent as SortBy, and the sign picks
    ''' the direction (positive gives SortOrder 0, zero or negative gives 1).
    ''' </summary>
    Dim intOrderByID As Integer = 0
    Dim intMaxPages As Integer = 0
    Dim intPageSize As Integer
    Dim intPageNum As Integer = 1
    Dim intTotalRecords As Integer = 0
    ''' <summary>
    ''' Page step applied by UpdateDisplay: -1 for Prev, +1 for Next, 0 for a plain refresh.
    ''' </summary>
    Dim intDirection As Integer
    ''' <summary>
    ''' Set by the hosting page before Load; only copied into hdnPageMode on the first request,
    ''' after which the hidden field is the source of truth.
    ''' </summary>
    Dim intPageMode As Integer = 0
    Dim intReqUserID As Integer = 0
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

    Public Property PageMode As Integer
        Get
            Return intPageMode
        End Get
        Set(value As Integer)
            intPageMode = value
        End Set
    End Property

    Public Property PageSize As Integer
        Get
            Return intPageSize
        End Get
        Set(value As Integer)
            intPageSize = value
        End Set
    End Property


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        intRegion = oGlobalSettings.Region
        ' Expects a UserDetails object under "HD_USER" in session; without one the cast yields
        ' Nothing and reading UserID throws.
        intReqUserID = CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID
        ' Clamps the page size set by the host into 1..200, defaulting to 10 when it was never
        ' set.
        If intPageSize <= 0 Then intPageSize = 10
        If intPageSize < 1 Then intPageSize = 10
        If intPageSize > 200 Then intPageSize = 200
        intRecordStatusID = 0
        ' The hidden sort field must already hold a number here, since CInt is applied without a
        ' check on every load.
        intOrderByID = CInt(txtOrderByID.Value)
        intDirection = 0
        ' First request takes type and sort from the query string and stores them in hidden
        ' fields; postbacks read everything back from those fields instead.
        If Not Page.IsPostBack Then
            If IsNumeric(Request.QueryString("recordtypeid")) Then
                intRecordTypeID = CInt(Request.QueryString("recordtypeid"))
                txtRecordTypeID.Value = CStr(intRecordTypeID)
            End If
            If IsNumeric(Request.QueryString("sortbyid")) Then
                intOrderByID = CInt(Request.QueryString("sortbyid"))
                txtOrderByID.Value = CStr(intOrderByID)
            End If
            ' Persisting the mode lets Show_Records_By_Page, which reads hdnPageMode, keep the
            ' same filter across postbacks.
            hdnPageMode.Value = CStr(intPageMode)
            If intRecordTypeID <> 2 Then
                Show_Records_By_Page(intRecordTypeID, intReqUserID, intRecordStatusID, intOrderByID, intPageNum, intPageSize, intTotalRecords)
            End If
        Else
            ' On a Next/Prev postback this refresh runs with direction 0 first, then the command
            ' handler calls UpdateDisplay again with its direction.
            UpdateDisplay()
        End If

        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Rebuilds the current page from posted hidden fields, applying intDirection and clamping the
    ''' result to 1..intMaxPages before querying.
    ''' </summary>
    Function UpdateDisplay() As Boolean
        If IsNumeric(txtRecordTypeID.Value) Then
            intRecordTypeID = CInt(txtRecordTypeID.Value)
        Else
            ' A missing or non-numeric type falls back to calls (1).
            intRecordTypeID = 1
        End If
        If intRecordTypeID = 2 Then
            Return True
        Else
            intOrderByID = CInt(txtOrderByID.Value)
            intMaxPages = CInt(txtMaxPages.Value)
            If IsNumeric(lstPageNum.Value) Then
                intPageNum = CInt(lstPageNum.Value)
            Else
                intPageNum = 1
            End If
            ' Example: page 3 of 3 with direction +1 gives 4, which the upper clamp returns to 3.
            ' The lower clamp runs first, so when intMaxPages is 0 the page ends as 0.
            intPageNum = intPageNum + intDirection
            If intPageNum < 1 Then
                intPageNum = 1
            End If
            If intPageNum > intMaxPages Then
                intPageNum = intMaxPages
            End If
            intReqUserID = CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID
            Show_Records_By_Page(intRecordTypeID, intReqUserID, intRecordStatusID, intOrderByID, intPageNum, intPageSize, intTotalRecords)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Queries one page when the page mode allows it, binds the grid and updates pager labels, the
    ''' page dropdown and hidden fields. intTotalRecords is ByRef so the caller's field receives the
    ''' stored procedure's total.
    ''' </summary>
    Function Show_Records_By_Page(intRecordTypeID As Integer, intReqUserID As Integer, intRecordStatusID As Integer, intOrderByID As Integer, _
                                  intPageNum As Integer, intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean

        Dim blnGetIssues As Boolean = False
        Dim intColHeaderSortBy(10) As Integer
        Dim intDefaultSortOrder As Integer = 0
        Dim intNewSortOrder As Integer = 0
        Dim intCustomMode As Integer = 0

        ' Modes 1 and 3 need a positive user ID and pass CustomMode 1 or 54. Mode 2 queries with
        ' CustomMode 0, and any other mode skips the query.
        intPageMode = CInt(hdnPageMode.Value)
        Select Case intPageMode
            Case 1
                If intReqUserID > 0 Then
                    intCustomMode = 1
                    blnGetIssues = True
                End If
            Case 2
                blnGetIssues = True
            Case 3
                If intReqUserID > 0 Then
                    intCustomMode = 54
                    blnGetIssues = True
                End If
            Case Else
                blnGetIssues = False
        End Select
        ' Only types 1, 4 and 8 have a procedure; otherwise no query runs and the labels below
        ' show the total passed in, normally 0, giving the "No Records" message.
        If blnGetIssues AndAlso (intRecordTypeID = 1 OrElse intRecordTypeID = 4 OrElse intRecordTypeID = 8) Then
            Dim db As Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
            Dim ds As DataSet = New DataSet
            Dim dbCommand As System.Data.Common.DbCommand = Nothing
            Select Case intRecordTypeID
                Case 1 'Calls
                    ' EnableCustomViews swaps each procedure for its custom-view variant; both
                    ' receive the same parameter list built below.
                    If oGlobalSettings.EnableCustomViews Then
                        dbCommand = db.GetStoredProcCommand("sp_Get_Custom_Calls_By_Page")
                    Else
                        dbCommand = db.GetStoredProcCommand("sp_Get_Calls_By_Page")
                    End If
                Case 4 'Problems
                    If oGlobalSettings.EnableCustomViews Then
                        dbCommand = db.GetStoredProcCommand("sp_Get_Custom_Problems_By_Page")
                    Else
                        dbCommand = db.GetStoredProcCommand("sp_Get_Problems_By_Page")
                    End If
                Case 8 'Change Items
                    If oGlobalSettings.EnableCustomViews Then
                        dbCommand = db.GetStoredProcCommand("sp_Get_Custom_ChangeRequests_By_Page")
                    Else
                        dbCommand = db.GetStoredProcCommand("sp_Get_ChangeRequests_By_Page")
                    End If
            End Select
            db.AddInParameter(dbCommand, "ReqContactEmail", SqlDbType.NVarChar, System.DBNull.Value)
            db.AddInParameter(dbCommand, "ReqQueueID", SqlDbType.NVarChar, 0)
            db.AddInParameter(dbCommand, "ReqGroupID", SqlDbType.NVarChar, -1)
            db.AddInParameter(dbCommand, "ReqUserID", SqlDbType.Int, intReqUserID)
            db.AddInParameter(dbCommand, "ReqKey1ID", SqlDbType.Int, 0)
            db.AddInParameter(dbCommand, "ReqKey2ID", SqlDbType.Int, 0)
            db.AddInParameter(dbCommand, "ReqKey3ID", SqlDbType.Int, 0)
            If intCustomMode <> 0 Then
                db.AddInParameter(dbCommand, "CustomMode", SqlDbType.Int, intCustomMode)
            Else
                db.AddInParameter(dbCommand, "CustomMode", SqlDbType.Int, 0)
            End If
            If intRecordStatusID = -1 Then
                db.AddInParameter(dbCommand, "ReqStatusIDs", SqlDbType.VarChar, "101") 'closed only
            ElseIf intRecordStatusID <> 0 Then
                db.AddInParameter(dbCommand, "ReqStatusIDs", SqlDbType.VarChar, intRecordStatusID.ToString)
            Else
                db.AddInParameter(dbCommand, "ReqStatusIDs", SqlDbType.VarChar, "100") 'open only
            End If
            ' Example: intOrderByID -3 sends SortBy 3 with SortOrder 1, and +3 sends SortBy 3 with
            ' SortOrder 0.
            db.AddInParameter(dbCommand, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))
            If intOrderByID > 0 Then
                db.AddInParameter(dbCommand, "SortOrder", SqlDbType.Int, 0)
            Else
                db.AddInParameter(dbCommand, "SortOrder", SqlDbType.Int, 1)
            End If
            db.AddInParameter(dbCommand, "CurrentPage", SqlDbType.Int, intPageNum)
            db.AddInParameter(dbCommand, "PageSize", SqlDbType.Int, intPageSize)
            db.AddOutParameter(dbCommand, "TotalRecords", SqlDbType.Int, 4)
            ds = db.ExecuteDataSet(dbCommand)
            ' The output parameter is only readable after ExecuteDataSet has run the command.
            intTotalRecords = CInt(db.GetParameterValue(dbCommand, "TotalRecords"))
            dgRecords.DataSource = ds.Tables(0).DefaultView
            dgRecords.DataBind()
            ds.Dispose()
            ds = Nothing
            db = Nothing

            'toggle sort order by for each column header link
            For intColumn As Integer = 1 To 10
                If intColumn = Math.Abs(intOrderByID) Then
                    intNewSortOrder = intOrderByID * -1
                Else
                    intNewSortOrder = intColumn
                End If
                intColHeaderSortBy(intColumn) = intNewSortOrder
            Next

            Dim utils1 As New AlreRen.belroLor.Library.utils1
            ' The first sortable header takes its label from system labels chosen by record type.
            ' Grid columns 2 to 6 map to sort keys 1, 6, 2, 7 and 4.
            Select Case intRecordTypeID
                Case 1 'Calls
                    dgRecords.Columns(2).HeaderText = utils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColHeaderSortBy(1).ToString + ");' title='Click to sort'>" + CStr(oGlobalSettings.SysLabels("SysLabel2")) + "</a>")
                Case 4
                    dgRecords.Columns(2).HeaderText = utils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColHeaderSortBy(1).ToString + ");' title='Click to sort'>" + CStr(oGlobalSettings.SysLabels("SysLabel34")) + "</a>")
                Case 8
                    dgRecords.Columns(2).HeaderText = utils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColHeaderSortBy(1).ToString + ");' title='Click to sort'>" + CStr(oGlobalSettings.SysLabels("SysLabel42")) + "</a>")
                Case Else
                    dgRecords.Columns(2).HeaderText = utils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColHeaderSortBy(1).ToString + ");' title='Click to sort'>" + CStr(oGlobalSettings.SysLabels("SysLabel2")) + "</a>")
            End Select
            dgRecords.Columns(3).HeaderText = utils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColHeaderSortBy(6).ToString + ");' title='Click to sort'>Summary</a>")
            dgRecords.Columns(4).HeaderText = utils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColHeaderSortBy(2).ToString + ");' title='Click to sort'>Status</a>")
            dgRecords.Columns(5).HeaderText = utils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColHeaderSortBy(7).ToString + ");' title='Click to sort'>" + CStr(oGlobalSettings.SysLabels("SysLabel10")) + "</a>")
            dgRecords.Columns(6).HeaderText = utils1.ConvertQuotes("<a href='javascript:cmdSort(" + intColHeaderSortBy(4).ToString + ");' title='Click to sort'>Due Date</a>")
        End If

        txtOrderByID.Value = intOrderByID.ToString
        lblPageNum.Text = intPageNum.ToString
        ' Example: 23 records at 10 per page gives Ceiling(2.3) = 3 pages. Zero records gives 0
        ' pages and takes the "No Records" branch below.
        intMaxPages = CInt(Math.Ceiling(intTotalRecords / intPageSize))
        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString
        'set paging
        SetPaging()
        lstPageNum.Value = intPageNum.ToString
        ' Hidden fields carry max page and current page into UpdateDisplay on the next postback.
        txtMaxPages.Value = intMaxPages.ToString
        txtDir.Value = "0" ' reset to neutral
        If intMaxPages = 0 Then
            ltSysMsg.Text = "<br />&nbsp;<b>No Records To Display</b>"
            tblPager.Visible = False
            dgRecords.Visible = False
        Else
            ltSysMsg.Text = ""
            tblPager.Visible = True
            dgRecords.Visible = True
        End If

        dgRecords.DataBind()
        Return True
    End Function

    ''' <summary>
    ''' Refills the page dropdown with 1..intMaxPages and selects the current page. With no pages it
    ''' still offers a single "1" entry.
    ''' </summary>
    Sub SetPaging()
        Dim intPage As Integer
        lstPageNum.Items.Clear()
        intPage = 1
        If intMaxPages > 0 Then
            For intPage = 1 To intMaxPages
                lstPageNum.Items.Add(New ListItem(CStr(intPage), CStr(intPage)))
                If intPageNum = intPage Then
                    ' Items are added in order from 1, so page N sits at index N-1.
                    lstPageNum.Items.Item(intPage - 1).Selected = True
                End If
            Next
        Else
            lstPageNum.Items.Add(New ListItem("1", "1"))
        End If
    End Sub

    ''' <summary>
    ''' Runs for each row as the grid binds. It fills labels, client click handlers and icons from
    ''' the row's DataRowView and skips header, footer and pager rows.
    ''' </summary>
    Public Sub CheckRecords(objSender As Object, objArgs As System.Web.UI.WebControls.DataGridItemEventArgs) Handles dgRecords.ItemDataBound
        If (objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem) Then
            Dim drv As DataRowView
            Dim new_date As Date
            Dim strOutDate As String = String.Empty
            Dim strSummary As String = String.Empty
            Dim strStatus As String = String.Empty
            Dim intRecordID As Integer = 0
            Dim lblTemp As Label
            Dim imgRecord As Image

            intRecordID = 0
            strSummary = ""
            strStatus = ""

            drv = CType(objArgs.Item.DataItem, DataRowView)
            lblTemp = CType(objArgs.Item.FindControl("datedue"), Label)
            If Not IsDBNull(drv("DueDate")) Then
                new_date = CDate(drv("DueDate"))
                ' Region codes -1 and 1 give month-first dates and -2 and 2 give day-first dates.
                ' Negative codes use 24-hour time and positive codes use 12-hour time with AM/PM.
                ' Any other region, including 0, falls back to day-first 12-hour.
                Select Case intRegion
                    Case -1
                        strOutDate = Format(new_date, "MM/dd/yyyy HH:mm:ss")
                    Case -2
                        strOutDate = Format(new_date, "dd/MM/yyyy HH:mm:ss")
                    Case 1
                        strOutDate = Format(new_date, "MM/dd/yyyy h:mm:ss tt")
                    Case 2
                        strOutDate = Format(new_date, "dd/MM/yyyy h:mm:ss tt")
                    Case Else
                        strOutDate = Format(new_date, "dd/MM/yyyy h:mm:ss tt")
                End Select
                lblTemp.Text = strOutDate
            End If

            If Not IsDBNull(drv("Subject")) Then
                strSummary = CStr(drv("Subject"))
            End If
            lblTemp = CType(objArgs.Item.FindControl("lblSummary"), Label)
            ' Subject and status text come from the database and are HTML-encoded before display.
            lblTemp.Text = Server.HtmlEncode(strSummary)

            imgRecord = CType(objArgs.Item.FindControl("imgGotoRecord"), Image)
            ' The ID and status columns differ per record type. A type outside 1, 4 and 8 leaves
            ' the ID at 0 and the status label untouched.
            Select Case intRecordTypeID
                Case 1 'Calls
                    If Not IsDBNull(drv("CallID")) Then
                        intRecordID = CInt(drv("CallID"))
                    End If
                    lblTemp = CType(objArgs.Item.FindControl("lblRecordID"), Label)
                    lblTemp.Text = intRecordID.ToString
                    If Not IsDBNull(drv("CallStatusTitle")) Then
                        strStatus = CStr(drv("CallStatusTitle"))
                    End If
                    lblTemp = CType(objArgs.Item.FindControl("lblStatus"), Label)
                    lblTemp.Text = Server.HtmlEncode(strStatus)
                Case 4 'Problems
                    If Not IsDBNull(drv("ProblemID")) Then
                        intRecordID = CInt(drv("ProblemID"))
                    End If
                    lblTemp = CType(objArgs.Item.FindControl("lblRecordID"), Label)
                    lblTemp.Text = intRecordID.ToString
                    If Not IsDBNull(drv("ProblemStatusTitle")) Then
                        strStatus = CStr(drv("ProblemStatusTitle"))
                    End If
                    lblTemp = CType(objArgs.Item.FindControl("lblStatus"), Label)
                    lblTemp.Text = Server.HtmlEncode(strStatus)
                Case 8 'Change Items
                    If Not IsDBNull(drv("ChangeRequestID")) Then
                        intRecordID = CInt(drv("ChangeRequestID"))
                    End If
                    lblTemp = CType(objArgs.Item.FindControl("lblRecordID"), Label)
                    lblTemp.Text = intRecordID.ToString
                    If Not IsDBNull(drv("ChangeRequestStatusTitle")) Then
                        strStatus = CStr(drv("ChangeRequestStatusTitle"))
                    End If
                    lblTemp = CType(objArgs.Item.FindControl("lblStatus"), Label)
                    lblTemp.Text = Server.HtmlEncode(strStatus)
            End Select
            ' The client-side scripts receive the record ID and type as quoted strings: a single
            ' click calls one handler and a double-click calls another.
            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & intRecordID.ToString & "', '" & intRecordTypeID.ToString & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdGotoRecord('" & intRecordID.ToString & "', '" & intRecordTypeID.ToString & "');"

            imgRecord = CType(objArgs.Item.FindControl("imgEmailUpdate"), Image)
            If Not IsDBNull(drv("NumEmails")) Then
                ' Each icon shows only when its count column is present and non-zero, and is
                ' hidden otherwise.
                If CInt(drv("NumEmails")) <> 0 Then
                    imgRecord.ImageUrl = "../images/email2.png"
                    imgRecord.AlternateText = "Email Update"
                    imgRecord.ToolTip = "Email Update"
                Else
                    imgRecord.Visible = False
                End If
            Else
                imgRecord.Visible = False
            End If

            imgRecord = CType(objArgs.Item.FindControl("imgAttachment"), Image)
            If Not IsDBNull(drv("NumAtt")) Then
                If CInt(drv("NumAtt")) <> 0 Then
                    imgRecord.ImageUrl = "../images/attachments.png"
                    imgRecord.AlternateText = "Attachments"
                    imgRecord.ToolTip = "Attachments"
                Else
                    imgRecord.Visible = False
                End If
            Else
                imgRecord.Visible = False
            End If

        End If
    End Sub

    ''' <summary>
    ''' Runs after Page_Load's own refresh and re-renders with the page advanced by one, clamped to
    ''' the last page.
    ''' </summary>
    Public Sub btnNext_Command(sender As Object, e As System.Web.UI.WebControls.CommandEventArgs)
        intDirection = 1
        UpdateDisplay()
    End Sub

    Public Sub btnPrev_Command(sender As Object, e As System.Web.UI.WebControls.CommandEventArgs)
        intDirection = -1
        UpdateDisplay()
    End Sub

    ''' <summary>
    ''' Finds the control that caused the postback. It tries __EVENTTARGET first, which is set for
    ''' controls posting through script. Otherwise it scans the form keys for a Button or
    ''' ImageButton.
    ''' </summary>
    Public Function GetPostBackControl() As System.Web.UI.Control
        Dim postbackControlName As String = String.Empty
        postbackControlName = Me.Page.Request.Params("__EVENTTARGET")
        If postbackControlName IsNot Nothing _
        And postbackControlName <> String.Empty Then
            Return Me.Page.FindControl(postbackControlName)
        Else
            Dim ctrlStr As String = String.Empty
            Dim requestCtrl As System.Web.UI.Control = Nothing
            ' if __EVENTTARGET is null, the control is a button type and we need to 
            ' iterate over the form collection to find it
            ' ctrlStr will contain the ID of the control that initiated the postback
            For Each item As String In Me.Page.Request.Form
                ctrlStr = item
                ' An image button posts its click coordinates as "name.x" and "name.y", so the
                ' two-character suffix is removed before looking up the control.
                If ctrlStr.EndsWith(".x") Or ctrlStr.EndsWith(".y") Then
                    ctrlStr = ctrlStr.Substring(0, ctrlStr.Length - 2)
                    requestCtrl = Me.Page.FindControl(ctrlStr)
                Else
                    requestCtrl = Me.Page.FindControl(ctrlStr)
                End If
                ' The first form key that resolves to a Button or ImageButton wins. Nothing is
                ' returned if no key matches.
                If TypeOf requestCtrl Is Button Or _
                   TypeOf requestCtrl Is ImageButton Then
                    Return requestCtrl
                End If
            Next
        End If
        Return Nothing
    End Function

End Class
