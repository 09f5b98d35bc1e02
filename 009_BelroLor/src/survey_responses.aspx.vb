' Shows the responses to one survey form in a grid that is paged and sorted by a stored procedure.
' Page_Load checks for an administrator and restores sort and paging state from hidden fields. It
' moves the page number by the step in hdnDir and calls Show_FormResponses_By_Page, which fills
' the grid and rebuilds each column header as a sort link. Page_Load then derives the page count
' from the returned total and writes the state back for the next postback. Bound_FormResponses
' runs for each row, formatting the dates and attaching client-side click handlers. The sort value
' is a column number whose sign gives the direction, where a negative value means descending.
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports AlreRen.belroLor.Library


Partial Class survey_responses
    Inherits System.Web.UI.Page

    Private oGlobalSettings As New GlobalSettings()
    ''' <summary>
    ''' Filled in Page_Load with the survey DSN before any query runs.
    ''' </summary>
    Private strConnect As String = ""
    Private strSQL As String
    Private objDataSet As New DataSet
    Private intMaxPages As Integer = 0
    Private intPageSize As Integer
    Private intPageNum As Integer = 1
    Private intTotalRecords As Integer = 0
    Private intDirection As Integer
    Private intSortBy As Integer
    Private oUtils As New utils1

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        strConnect = oGlobalSettings.IxvadorSurveyDSN

        Dim oSecurityCheck As New SecurityCheck
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        If oSecurityCheck.RunCheck Then
            If Not oSecurityCheck.IsAdministrator Then
                Response.Redirect("../../denied.aspx")
            End If
        Else
            Response.Redirect("../../denied.aspx")
        End If

        ' The page size is read on every request, because both the query and the page-count
        ' calculation below depend on it.
        intPageSize = oGlobalSettings.PageSize
        If Not Page.IsPostBack Then
            'sort by the first field
            If hdnSortBy.Value = "" Then
                intSortBy = 1
                hdnSortBy.Value = "1"
            Else
                intSortBy = CType(hdnSortBy.Value, Integer)
            End If
            ' Without a numeric formid no query runs, so intTotalRecords stays 0, the page count
            ' works out to 0 and the system message is shown.
            If IsNumeric(Request.QueryString("formid")) Then
                hdnFormID.Value = Request.QueryString("formid")
                Show_FormResponses_By_Page()
            Else
                intMaxPages = 0
            End If
        Else
            intSortBy = CType(hdnSortBy.Value, Integer)
            Integer.TryParse(hdnMaxPages.Value, intMaxPages)
            ' A failed TryParse sets the value to 0, which the lower clamp then raises to at least
            ' 1 when the step is not positive.
            Integer.TryParse(txtPageNum.Value, intPageNum)
            If IsNumeric(hdnDir.Value) Then intDirection = CType(hdnDir.Value, Integer)
            ' For example, page 3 with hdnDir -1 gives page 2, and page 3 with hdnDir 1 and 3
            ' pages gives 4, which is clamped back to 3.
            intPageNum = intPageNum + intDirection
            If intPageNum < 1 Then intPageNum = 1
            If intPageNum > intMaxPages Then intPageNum = intMaxPages
            Show_FormResponses_By_Page()
        End If

        lblPageNum.Text = CType(intPageNum, String)
        ' The count is recomputed from the new total, so 45 records at a page size of 20 give
        ' Ceiling(2.25) = 3, and this value bounds the clamp on the next postback.
        intMaxPages = Math.Ceiling(CType(intTotalRecords, Double) / CType(intPageSize, Double))
        lblNumPages.Text = CType(intMaxPages, String)
        lblNumRecords.Text = CType(intTotalRecords, String)
        txtPageNum.Value = CType(intPageNum, String)
        hdnMaxPages.Value = CType(intMaxPages, String)
        ' Resetting the step to 0 makes a later postback that doesn't set it again stay on the
        ' same page.
        hdnDir.Value = CType(0, String)
        lblSysMsg.Visible = False
        If intMaxPages = 0 Then
            lblSysMsg.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Fetches one page of responses for the form in hdnFormID and sets intTotalRecords from the
    ''' procedure's output parameter, which Page_Load uses afterwards.
    ''' </summary>
    Sub Show_FormResponses_By_Page()
        Dim objDatabase As New SqlDatabase(strConnect)
        Dim objCommand As DbCommand = objDatabase.GetStoredProcCommand("sp_VSCT_Get_FormResponses_By_Page")
        Dim lngFormID As Long = 0
        Long.TryParse(hdnFormID.Value, lngFormID)
        ' The criteria go as SQL text, built from a FormID parsed to Long, so only a number is
        ' appended; an unparsable value becomes 0.
        objDatabase.AddInParameter(objCommand, "ReqCriterias", SqlDbType.NVarChar, " WHERE tbl_VSCTFormStatus.FormID=" & lngFormID.ToString)
        ' SortBy receives the column number and SortOrder the signed value, so -3 sends column 3
        ' with order -3.
        objDatabase.AddInParameter(objCommand, "SortBy", SqlDbType.Int, Math.Abs(intSortBy))
        objDatabase.AddInParameter(objCommand, "SortOrder", SqlDbType.Int, intSortBy)
        objDatabase.AddInParameter(objCommand, "CurrentPage", SqlDbType.Int, intPageNum)
        objDatabase.AddInParameter(objCommand, "PageSize", SqlDbType.Int, intPageSize)
        objDatabase.AddOutParameter(objCommand, "TotalRecords", SqlDbType.Int, intTotalRecords)
        Dim objDs As DataSet = objDatabase.ExecuteDataSet(objCommand)
        ' The output parameter can be read only after ExecuteDataSet has run the command.
        intTotalRecords = CType(objDatabase.GetParameterValue(objCommand, "TotalRecords"), Integer)
        dgFormResponses.DataSource = objDs.Tables(0).DefaultView
        Dim intNumColumns As Integer = dgFormResponses.Columns.Count
        ' VB array bounds are upper indexes, so these hold intNumColumns+1 slots and are filled
        ' from 1, so each index matches a 1-based column number.
        Dim arrColumnActions(intNumColumns) As String
        Dim arrColumnHeaderImages(intNumColumns) As String
        Dim intCurrentColumn As Integer
        Dim intColumnActionID As Integer
        Dim strColumnHeaderImage As String
        For intCurrentColumn = 1 To intNumColumns
            If intCurrentColumn = Math.Abs(intSortBy) Then
                ' The current sort column's link sends the negated value, which flips the
                ' direction: with intSortBy 2, column 2 links to -2 and every other column links
                ' to its own positive number.
                intColumnActionID = intSortBy * -1
                If intSortBy < 1 Then
                    strColumnHeaderImage = "<img src=""../../images/descending.png"">"
                Else
                    strColumnHeaderImage = "<img src=""../../images/ascending.png"">"
                End If
            Else
                intColumnActionID = intCurrentColumn
                strColumnHeaderImage = ""
            End If
            arrColumnActions(intCurrentColumn) = intColumnActionID
            arrColumnHeaderImages(intCurrentColumn) = strColumnHeaderImage
        Next
        For intCurrentColumn = 0 To intNumColumns - 1
            ' The existing header text is reduced with HTMLToPlainText and trimmed before being
            ' wrapped in a link that calls CmdSort with that column's action value.
            dgFormResponses.Columns(intCurrentColumn).HeaderText = "<a  href=""javascript:CmdSort(" & arrColumnActions(intCurrentColumn + 1) & ");"" style=""text-decoration:none;padding-right:5px""title=""Click to sort"">" & Trim(oUtils.HTMLToPlainText(dgFormResponses.Columns(intCurrentColumn).HeaderText)) & "</a>"
        Next
        ' Binding raises the item events that Bound_FormResponses handles.
        dgFormResponses.DataBind()
    End Sub

    Sub Bound_FormResponses(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
        ' Only data rows are handled, and header, footer and other item types pass through
        ' unchanged.
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            Dim drwView As DataRowView = objArgs.Item.DataItem

            Dim lblDateEntered As Label = objArgs.Item.FindControl("lblDateEntered")
            Dim lblLastUpdated As Label = objArgs.Item.FindControl("lblLastUpdated")

            ' A null date leaves the label's text as it was.
            If Not IsDBNull(drwView("DateEntered")) Then lblDateEntered.Text = CDate(drwView("DateEntered")).ToString

            If Not IsDBNull(drwView("LastUpdated")) Then lblLastUpdated.Text = CDate(drwView("LastUpdated")).ToString

            ' drop in the attributes
            objArgs.Item.Attributes("title") = "double click to view response"
            ' An empty ResponseGUID makes the row pass ResponseID to cmdViewForm, and otherwise
            ' the GUID string is passed; both forms send InstanceID second.
            If CType(drwView("ResponseGUID"), Guid).Equals(Guid.Empty) Then
                objArgs.Item.Attributes("onDblClick") = "cmdViewForm('" & CStr(drwView("ResponseID")) & "', '" & CStr(drwView("InstanceID")) & "');"
            Else
                objArgs.Item.Attributes("onDblClick") = "cmdViewForm('" & CType(drwView("ResponseGUID"), Guid).ToString & "', '" & CStr(drwView("InstanceID")) & "');"
            End If

            objArgs.Item.Attributes("onMouseOver") = "this.style.cursor='default'"
            objArgs.Item.Attributes("onClick") = "CmdRecordClick(this);"

        End If
    End Sub


End Class
