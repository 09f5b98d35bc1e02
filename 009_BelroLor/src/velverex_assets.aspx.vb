' Lists the assets for a company and contact, one page at a time, in one of two grids chosen by
' the IxvadorAssets setting. Page_Load runs the security check, takes the IDs from the query
' string on first load, and on postback restores paging and sort state from hidden fields. It then
' calls Asset_Search_By_Page, which runs the matching stored procedure, binds the grid, returns
' the total row count by reference and rebuilds the column headers as sort links. Page_Load
' derives the page count from that total, writes all state back to hidden fields for the next
' postback, and shows or hides the grids. CheckAsset and CheckIxvadorAsset give each data row
' client click handlers that carry its AssetID.
Imports AlreRen.belroLor.Library
Imports System.Data
Imports System.Configuration
Imports System.Web
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common

Partial Class velverex_assets
    Inherits System.Web.UI.Page

    Private strSQL As String
    ''' <summary>
    ''' The asset query takes its connection string from AppConfiguration, while the helper objects
    ''' get oGlobalSettings.ConnectionString in Page_Load.
    ''' </summary>
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString

    Private intRegion As Integer = 0
    Private intReqUserID As Integer
    Private intMaxPages As Integer = 0
    Private intPageSize As Integer
    Private intPageNum As Integer = 1
    Private intTotalRecords As Integer = 0
    ''' <summary>
    ''' Page step taken from txtDir on postback and added to the page number; it stays 0 when that
    ''' field is not numeric.
    ''' </summary>
    Private intDirection As Integer
    Public oUtils1 As New utils1
    Private oSecurityCheck As New SecurityCheck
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


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Page to show Assets linked to a contact.

        Dim strCompanyIDGUID As String = ""
        Dim strContactIDGUID As String = ""
        Dim intAssetModule As Integer = 0


        Dim intOrderByID As Integer

        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString

        intRegion = oGlobalSettings.Region
        ' Page size comes from settings and is held to 1..200; a setting of 0 falls back to 10 and
        ' 500 becomes 200.
        intPageSize = 10
        intPageSize = oGlobalSettings.PageSize
        If intPageSize < 1 Then intPageSize = 10 'Default setting
        If intPageSize > 200 Then intPageSize = 200 ' Limit This
        intAssetModule = 0
        ' Module 0 uses dgAssets and its stored procedure, module 1 uses dgIxvadorAssets and the
        ' other procedure; every branch below follows this choice.
        If oGlobalSettings.IxvadorAssets = True Then
            intAssetModule = 1
        Else
            intAssetModule = 0
        End If

        ' Get the user ID from the security check 
        '============================================    
        If oSecurityCheck.RunCheck() Then
            ' The check runs before any query, so a denied request never reaches the search.
            intReqUserID = oSecurityCheck.UserID
        Else
            intReqUserID = -1
            ' Response.Redirect with only a URL ends the request, so the rest of Page_Load does
            ' not run after a failed check.
            Response.Redirect("../../denied.aspx")
        End If

        'Is this the first time we have loaded this page?
        If Page.IsPostBack = False Then
            ' First time page has loaded - Load up from DB.

            strCompanyIDGUID = Request.QueryString("companyidguid")
            strContactIDGUID = Request.QueryString("contactidguid")

            ' Missing IDs become "NA"; the search runs unless both are "NA", so either ID alone is
            ' enough to query.
            If strCompanyIDGUID = "" Then strCompanyIDGUID = "NA"
            If strContactIDGUID = "" Then strContactIDGUID = "NA"

            ' Sort code 0 means no column has been chosen yet; Asset_Search_By_Page reads the sign
            ' of this code as the direction.
            intOrderByID = 0
            txtOrderByID.Value = intOrderByID.ToString
            txtPageNum.Value = "1"
            txtMaxPages.Value = "1"
            dgAssets.Visible = False

        Else
            ' Not first time loaded 
            strCompanyIDGUID = txtCompanyIDGUID.Value
            ' On postback all state comes from the hidden fields written at the end of the
            ' previous load, not from the query string.
            strContactIDGUID = txtContactIDGUID.Value

            intOrderByID = CInt(txtOrderByID.Value)
            intMaxPages = CInt(txtMaxPages.Value)

            If IsNumeric(txtPageNum.Value) Then
                intPageNum = CInt(txtPageNum.Value)
            Else
                intPageNum = 1
            End If

            If IsNumeric(txtDir.Value) Then intDirection = CInt(txtDir.Value)

            ' The step is added and the result held to 1..intMaxPages; page 3 of 3 with step +1
            ' stays on 3, and page 1 with step -1 stays on 1.
            intPageNum += intDirection

            If intPageNum < 1 Then intPageNum = 1
            If intPageNum > intMaxPages Then intPageNum = intMaxPages

        End If

        ' When both IDs are "NA" no query runs and intTotalRecords stays 0, which leads to the No
        ' Records message below.
        If Not (strCompanyIDGUID = "NA" And strContactIDGUID = "NA") Then
            Asset_Search_By_Page(intAssetModule, strCompanyIDGUID, strContactIDGUID, 100, intOrderByID, intPageNum, intPageSize, intTotalRecords)
        End If

        lblPageNum.Text = intPageNum.ToString
        ' The page count is rounded up: 23 records at size 10 give 2.3, so 3 pages; 0 records give
        ' 0, which the empty branch below replaces with 1 in txtMaxPages.
        intMaxPages = CInt(Math.Ceiling(intTotalRecords / intPageSize))
        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString

        hdnAssetModule.Value = intAssetModule.ToString
        txtCompanyIDGUID.Value = strCompanyIDGUID
        txtContactIDGUID.Value = strContactIDGUID
        txtPageNum.Value = intPageNum.ToString
        txtMaxPages.Value = intMaxPages.ToString
        ' The step is reset, so a later postback that does not set txtDir keeps the current page.
        txtDir.Value = "0"

        ' Only the grid of the active module can show; the grid of the other module is hidden on
        ' every load.
        If intAssetModule = 0 Then
            dgIxvadorAssets.Visible = False
        Else
            dgAssets.Visible = False
        End If

        If intTotalRecords = 0 Then
            ltSysMsg.Text = "<br />&nbsp;<b>No Records To Display</b>"
            txtMaxPages.Value = "1"
            If intAssetModule = 0 Then
                dgAssets.Visible = False
            Else
                dgIxvadorAssets.Visible = False
            End If
        Else
            ltSysMsg.Text = ""
            If intAssetModule = 0 Then
                dgAssets.Visible = True
            Else
                dgIxvadorAssets.Visible = True
            End If
        End If

        ' Binding runs last, after every label and grid holds its final value.
        Page.DataBind()


    End Sub

    ''' <summary>
    ''' Runs the paged stored procedure for the chosen module, binds its first table to the matching
    ''' grid, returns the row count through intTotalRecords and rebuilds the sortable headers; it
    ''' returns True on every path.
    ''' </summary>
    Function Asset_Search_By_Page(ByVal intAssetModule As Integer, ByVal strCompanyIDGUID As String, ByVal strContactIDGUID As String, ByVal intAssetStatusID As Integer, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean

        Dim vOrder(10) As Integer
        Dim x As Integer
        Dim y As Integer

        Dim sqldb As New SqlDatabase(strConnect)
        Dim objinfo As DataSet
        Dim objCommand As DbCommand

        objinfo = New DataSet
        If intAssetModule = 0 Then
            objCommand = sqldb.GetStoredProcCommand("sp_Get_VelveRex_Assets_By_Page")
        Else
            objCommand = sqldb.GetStoredProcCommand("sp_Get_VelveRex_IxvadorAssets_By_Page")
        End If
        sqldb.AddInParameter(objCommand, "ReqCompanyIDGUID", SqlDbType.VarChar, strCompanyIDGUID)
        sqldb.AddInParameter(objCommand, "ReqContactIDGUID", SqlDbType.VarChar, strContactIDGUID)

        ' A status of 0 is sent as 100; the only call here passes 100.
        If intAssetStatusID <> 0 Then
            sqldb.AddInParameter(objCommand, "ReqStatusID", SqlDbType.Int, intAssetStatusID)
        Else
            sqldb.AddInParameter(objCommand, "ReqStatusID", SqlDbType.Int, 100)

        End If

        ' The magnitude of intOrderByID picks the column and its sign the direction: 4 sends
        ' SortBy 4 with SortOrder 0, -4 sends SortBy 4 with SortOrder 1, and 0 sends SortBy 0 with
        ' SortOrder 1.
        sqldb.AddInParameter(objCommand, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))

        If intOrderByID > 0 Then
            sqldb.AddInParameter(objCommand, "SortOrder", SqlDbType.Int, 0)
        Else
            sqldb.AddInParameter(objCommand, "SortOrder", SqlDbType.Int, 1)
        End If

        sqldb.AddInParameter(objCommand, "CurrentPage", SqlDbType.Int, intPageNum)
        sqldb.AddInParameter(objCommand, "PageSize", SqlDbType.Int, intPageSize)
        sqldb.AddOutParameter(objCommand, "TotalRecords", SqlDbType.Int, 4)

        objinfo = sqldb.ExecuteDataSet(objCommand)
        ' The output parameter is read after ExecuteDataSet has run the command, when it holds the
        ' total the procedure set.
        intTotalRecords = CInt(sqldb.GetParameterValue(objCommand, "TotalRecords"))

        If intAssetModule = 0 Then
            dgAssets.DataSource = objinfo.Tables(0).DefaultView
            dgAssets.DataBind()
        Else
            dgIxvadorAssets.DataSource = objinfo.Tables(0).DefaultView
            dgIxvadorAssets.DataBind()
        End If

        objCommand.Dispose()
        objCommand = Nothing

        objinfo.Dispose()
        objinfo = Nothing

        sqldb = Nothing


        ' Builds the code each header link will post back: every column gets its own index, except
        ' the column now sorted, which gets the current code negated so a second click flips the
        ' direction. With intOrderByID = 3, vOrder(3) is -3 and the rest are 1..10; with 0 no
        ' column matches and every column keeps its index.
        For x = 1 To 10
            If x = Math.Abs(intOrderByID) Then
                y = (intOrderByID * -1)
            Else
                y = x
            End If

            vOrder(x) = y
        Next

        ' Header text is HTML that calls the client cmdSort function with the code from vOrder;
        ' columns 1 to 10 map to sort codes 1 to 10, and column 0 keeps its own header.
        If intAssetModule = 0 Then
            dgAssets.Columns(1).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & vOrder(1).ToString & ");' title='Click to sort'>Asset ID</a>")
            dgAssets.Columns(2).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & vOrder(2).ToString & ");' title='Click to sort'>Type</a>")
            dgAssets.Columns(3).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & vOrder(3).ToString & ");' title='Click to sort'>Model</a>")
            dgAssets.Columns(4).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & vOrder(4).ToString & ");' title='Click to sort'>Computer Name</a>")
            dgAssets.Columns(5).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & vOrder(5).ToString & ");' title='Click to sort'>Serial No.</a>")
            dgAssets.Columns(6).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & vOrder(6).ToString & ");' title='Click to sort'>Assigned To</a>")
            ' Three headers take their text from configured SysLabels entries instead of fixed
            ' words.
            dgAssets.Columns(7).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & vOrder(7).ToString & ");' title='Click to sort'>" & CStr(oGlobalSettings.SysLabels("SysLabel28")) & "</a>")
            dgAssets.Columns(8).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & vOrder(8).ToString & ");' title='Click to sort'>" & CStr(oGlobalSettings.SysLabels("SysLabel29")) & "</a>")
            dgAssets.Columns(9).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & vOrder(9).ToString & ");' title='Click to sort'>" & CStr(oGlobalSettings.SysLabels("SysLabel30")) & "</a>")
            dgAssets.Columns(10).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & vOrder(10).ToString & ");' title='Click to sort'>Status</a>")
        Else
            dgIxvadorAssets.Columns(1).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & vOrder(1).ToString & ");' title='Click to sort'>Asset ID</a>")
            dgIxvadorAssets.Columns(2).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & vOrder(2).ToString & ");' title='Click to sort'>Type</a>")
            dgIxvadorAssets.Columns(3).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & vOrder(3).ToString & ");' title='Click to sort'>Model</a>")
            dgIxvadorAssets.Columns(4).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & vOrder(4).ToString & ");' title='Click to sort'>Computer Name</a>")
            dgIxvadorAssets.Columns(5).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & vOrder(5).ToString & ");' title='Click to sort'>Serial No.</a>")
            dgIxvadorAssets.Columns(6).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & vOrder(6).ToString & ");' title='Click to sort'>Assigned To</a>")
            dgIxvadorAssets.Columns(7).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & vOrder(7).ToString & ");' title='Click to sort'>" & CStr(oGlobalSettings.SysLabels("SysLabel28")) & "</a>")
            dgIxvadorAssets.Columns(8).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & vOrder(8).ToString & ");' title='Click to sort'>" & CStr(oGlobalSettings.SysLabels("SysLabel29")) & "</a>")
            dgIxvadorAssets.Columns(9).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & vOrder(9).ToString & ");' title='Click to sort'>" & CStr(oGlobalSettings.SysLabels("SysLabel30")) & "</a>")
            dgIxvadorAssets.Columns(10).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & vOrder(10).ToString & ");' title='Click to sort'>Status</a>")

        End If
        Return True
    End Function

    ''' <summary>
    ''' Row handler for dgAssets; only data and alternating rows are touched, since header and
    ''' footer rows carry no DataItem, and each gets client click and double-click handlers that
    ''' pass the row's AssetID.
    ''' </summary>
    Public Sub CheckAsset(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)

        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            Dim vDataRowView As DataRowView
            vDataRowView = objArgs.Item.DataItem

            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & objArgs.Item.DataItem("AssetID") & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & objArgs.Item.DataItem("AssetID") & "');"
        End If
    End Sub

    ''' <summary>
    ''' Does the same as CheckAsset for the rows of dgIxvadorAssets.
    ''' </summary>
    Public Sub CheckIxvadorAsset(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)

        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            Dim vDataRowView As DataRowView
            vDataRowView = objArgs.Item.DataItem

            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & objArgs.Item.DataItem("AssetID") & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & objArgs.Item.DataItem("AssetID") & "');"
        End If
    End Sub

End Class
