' Lists the stored responses to one form, one page at a time, for administrators only. Page_Load
' checks access and clamps the page size. On the first request it copies formid from the query
' string into a hidden field. On postback it reads the previous page count, page number and
' direction back from hidden fields and moves to the new page. Show_FormResponses_By_Page runs the
' paging stored procedure, binds the grid and sets the record total, from which Page_Load derives
' the page count and stores it for the next round trip. Bound_FormResponses formats each row's
' dates and attaches client-side handlers.
Imports System.Math
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Public Class FormResponses
    Inherits System.Web.UI.Page

    Dim intRegion As Integer = 0
    Dim strConnect As String = ""
    Dim strSQL As String

    Dim objDataSet As New DataSet

    Dim intMaxPages As Integer = 0
    Dim intPageSize As Integer

    Dim intPageNum As Integer = 1
    Dim intTotalRecords As Integer = 0
    Dim intDirection As Integer

    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Protected WithEvents dgCreatedForms As System.Web.UI.WebControls.DataGrid
    Protected WithEvents hdnClone As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnDelete As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Table1 As System.Web.UI.HtmlControls.HtmlTable

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(sender As Object, e As EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' The FCTDSN setting serves the response query and date formatting, while the security
        ' check uses the separate ConnectionString setting.
        strConnect = oGlobalSettings.FCTDSN
        intRegion = oGlobalSettings.Region

        Dim SecurityCheck As SecurityCheck = New SecurityCheck()
        SecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        If SecurityCheck.RunCheck Then
            If Not SecurityCheck.IsAdministrator Then
                Response.Redirect("../../denied.aspx")
            End If
        Else
            Response.Redirect("../../denied.aspx")
        End If

        ' The configured size is kept within 1 to 200; for example 0 becomes 10 and 500 becomes
        ' 200.
        intPageSize = 10
        intPageSize = oGlobalSettings.PageSize

        If intPageSize < 1 Then
            intPageSize = 10
        End If

        If intPageSize > 200 Then
            intPageSize = 200
        End If

        If Not Page.IsPostBack() Then

            ' With a missing or non-numeric formid no query runs, so the total stays 0, the page
            ' count becomes 0 and the no-records message shows.
            If IsNumeric(Request.QueryString("formid")) Then
                hdnFormID.Value = Request.QueryString("formid")
                Show_FormResponses_By_Page()
            Else
                intMaxPages = 0
            End If

        Else

            ' These hidden fields hold the values written at the end of the previous render;
            ' hdnDir holds the step chosen on the client and is reset to "0" after every render.
            intMaxPages = CInt(hdnMaxPages.Value)
            If IsNumeric(txtPageNum.Value) Then
                intPageNum = CInt(txtPageNum.Value)
            End If

            If IsNumeric(hdnDir.Value) Then
                intDirection = CInt(hdnDir.Value)
            End If

            ' For example, page 3 with direction -1 gives 2, and page 5 with direction +1 and a
            ' maximum of 5 stays 5. When the stored maximum is 0, the second clamp leaves the page
            ' at 0.
            intPageNum = intPageNum + intDirection
            If intPageNum < 1 Then intPageNum = 1
            If intPageNum > intMaxPages Then intPageNum = intMaxPages

            Show_FormResponses_By_Page()

        End If

        lblPageNum.Text = intPageNum.ToString
        ' This runs after the query because only Show_FormResponses_By_Page sets intTotalRecords;
        ' 23 records at size 10 gives Ceiling(2.3) = 3 pages.
        intMaxPages = CInt(Ceiling(intTotalRecords / intPageSize))
        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString
        txtPageNum.Value = intPageNum.ToString
        hdnMaxPages.Value = intMaxPages.ToString
        hdnDir.Value = "0"

        tblSysMsg.Visible = False

        If intMaxPages = 0 Then
            tblSysMsg.Visible = True
            lblSysMsg.Text = "&nbsp;No Records To Display"
            tblPager.Visible = False
        End If

    End Sub


    ''' <summary>
    ''' The procedure gets a fixed sort (SortBy 1, SortOrder 0) plus the current page and size. Only
    ''' its first result table is bound, and TotalRecords is read after ExecuteDataSet has run.
    ''' </summary>
    Sub Show_FormResponses_By_Page()

        Dim ReturnValueArray(6, 2) As String
        Dim ReturnCodeArray(6) As String

        Dim blnGUIDResponses As Boolean
        blnGUIDResponses = oGlobalSettings.UseGUID

        Dim dbFormResponses As New SqlDatabase(strConnect)
        Dim objTempDS As New DataSet

        Dim dbCommand As Common.DbCommand = dbFormResponses.GetStoredProcCommand("sp_Get_FormResponses_By_Page")
        dbFormResponses.AddInParameter(dbCommand, "GUIDResponses", SqlDbType.Bit, blnGUIDResponses)
        ' CInt turns hdnFormID into a number before it is joined into the criteria text, and it
        ' throws if the field is not numeric.
        dbFormResponses.AddInParameter(dbCommand, "ReqCriterias", SqlDbType.NVarChar, " WHERE FormID=" & CInt(hdnFormID.Value))
        dbFormResponses.AddInParameter(dbCommand, "SortBy", SqlDbType.Int, 1)
        dbFormResponses.AddInParameter(dbCommand, "SortOrder", SqlDbType.Int, 0)
        dbFormResponses.AddInParameter(dbCommand, "CurrentPage", SqlDbType.Int, intPageNum)
        dbFormResponses.AddInParameter(dbCommand, "PageSize", SqlDbType.Int, intPageSize)
        dbFormResponses.AddOutParameter(dbCommand, "TotalRecords", SqlDbType.Int, 4)

        objTempDS = dbFormResponses.ExecuteDataSet(dbCommand)

        intTotalRecords = CInt(dbFormResponses.GetParameterValue(dbCommand, "TotalRecords"))

        dgFormResponses.DataSource = objTempDS.Tables(0).DefaultView
        dgFormResponses.DataBind()

        dbCommand.Dispose()
        dbCommand = Nothing
        objTempDS.Dispose()
        objTempDS = Nothing
        dbFormResponses = Nothing

    End Sub

    ''' <summary>
    ''' Runs for each grid item but only acts on data rows, skipping header, footer and other item
    ''' types. It creates a new DateFormatTools with the page's region on every call.
    ''' </summary>
    Sub Bound_FormResponses(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)

        Dim objDateFormat As DateFormatTools = New DateFormatTools(strConnect)
        objDateFormat.Region = intRegion

        If objArgs.Item.ItemType = ListItemType.Item Or _
               objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            Dim objRowView As DataRowView
            Dim lblDateEntered As Label
            Dim lblLastUpdated As Label

            objRowView = CType(objArgs.Item.DataItem, DataRowView)
            lblDateEntered = CType(objArgs.Item.FindControl("lblDateEntered"), Label)
            lblLastUpdated = CType(objArgs.Item.FindControl("lblLastUpdated"), Label)

            ' When a date is DBNull, its label keeps the text it already had.
            If Not IsDBNull(objRowView("DateEntered")) Then
                lblDateEntered.Text = objDateFormat.DisplayFormat(CDate(objRowView("DateEntered")), True)
            End If
            If Not IsDBNull(objRowView("LastUpdated")) Then
                lblLastUpdated.Text = objDateFormat.DisplayFormat(CDate(objRowView("LastUpdated")), True)
            End If

            objArgs.Item.Attributes("title") = "double click to view response"
            ' A double click passes the row's ResponseID and InstanceID as quoted strings to the
            ' client function cmdViewForm.
            objArgs.Item.Attributes("onDblClick") = "cmdViewForm('" & CStr(objRowView("ResponseID")) & "', '" & CStr(objRowView("InstanceID")) & "');"
            objArgs.Item.Attributes("onMouseOver") = "this.style.cursor='default'"
            objArgs.Item.Attributes("onClick") = "CmdRecordClick(this);"
        End If

    End Sub


End Class
