' Shows one asset's software inventory in a paged, sortable grid. Page_Load checks access and
' clamps the page size. It then reads the asset id, sort code and page, from the query string on
' first load or from hidden fields on postback, and calls Show_Software_Inventory_By_Page, which
' binds one page and returns the total count by reference. That total sets the page count, the
' selector rebuilt by SetPaging, and the hidden fields written back for the next postback. A sort
' code's absolute value picks the column and its sign picks the order.
Imports BelroLor.vsFramework
Imports BelroLor.SecurityCheck
Imports AlreRen.belroLor.Library
Imports System.Data
Imports System.Data.Common
Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Public Class VersaAsset_Agent_PC_Software_Inventory
    Inherits System.Web.UI.Page
    Private strSQL As String = String.Empty
    Private strConnect As String = String.Empty
    Private intRegion As Integer = 0
    Private intMaxPages As Integer = 0
    Private intPageSize As Integer = 0
    Private intPageNum As Integer = 1
    Private intTotalRecords As Integer = 0
    ''' <summary>
    ''' Page step read from txtDir on postback and added to the page number; txtDir is reset to "0"
    ''' on every request so each move applies once.
    ''' </summary>
    Private intDirection As Integer = 0
    Public oUtils1 As New utils1
    Private oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New GlobalSettings


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim intAssetID As Integer = 0
        Dim intOrderByID As Integer = 0

        strConnect = oGlobalSettings.VersaAssetsDSN
        intRegion = oGlobalSettings.Region

        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        If Not oSecurityCheck.RunCheck Then
            Response.Redirect("../../denied.aspx")
        End If
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString

        intPageSize = 10
        intPageSize = oGlobalSettings.PageSize
        ' Keeping the size within 1 to 200 means the page-count division below never divides by
        ' zero.
        If intPageSize < 1 Then
            intPageSize = 10
        End If
        If intPageSize > 200 Then
            intPageSize = 200
        End If

        ' Default sort code 1 means SortBy 1 with SortOrder 1.
        intOrderByID = 1

        intDirection = 0

        If Not Page.IsPostBack Then

            If IsNumeric(Request.QueryString("assetid")) Then
                intAssetID = CInt(Request.QueryString("assetid"))
            Else
                intAssetID = 0
            End If

            If IsNumeric(Request.QueryString("orderbyid")) Then
                intOrderByID = CInt(Request.QueryString("orderbyid"))
            End If

            txtAssetID.Value = intAssetID.ToString

        Else

            ' On postback, sort and page count come from the hidden fields written at the end of
            ' the previous request.
            intOrderByID = CInt(txtOrderByID.Value)
            intMaxPages = CInt(txtMaxPages.Value)

            If IsNumeric(txtAssetID.Value) Then
                intAssetID = CInt(txtAssetID.Value)
            Else
                intAssetID = 0
            End If

            If IsNumeric(lstPageNum.Value) Then
                intPageNum = CInt(lstPageNum.Value)
            Else
                intPageNum = 1
            End If

            If IsNumeric(txtDir.Value) Then
                intDirection = CInt(txtDir.Value)
            End If

            ' With page 3 and direction -1 the result is 2; with page 3, direction 1 and 3 pages
            ' the upper bound holds it at 3.
            intPageNum += intDirection
            If intPageNum < 1 Then intPageNum = 1
            If intPageNum > intMaxPages Then intPageNum = intMaxPages

        End If

        txtOrderByID.Value = intOrderByID.ToString

        ' Without a positive asset id nothing is queried, the total stays 0, and the page shows
        ' the no-records message.
        If intAssetID > 0 Then
            Show_Software_Inventory_By_Page(intAssetID, intOrderByID, intPageNum, intPageSize, intTotalRecords)
        End If

        lblPageNum.Text = intPageNum.ToString
        ' With 25 records and size 10, Ceiling(2.5) gives 3 pages; 0 records gives 0 pages.
        intMaxPages = CInt(Math.Ceiling(intTotalRecords / intPageSize))
        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString

        ' Runs after the page number and page count are final, because it builds the selector from
        ' both fields.
        SetPaging()

        lstPageNum.Value = intPageNum.ToString
        txtMaxPages.Value = intMaxPages.ToString
        txtDir.Value = "0"

        If intMaxPages = 0 Then
            ltSysMsg.Text = "<br>&nbsp;<b>No Records To Display</b>"
            tblPager.Visible = False
            dgSoftwareInventory.Visible = False
        End If

        Page.DataBind()

    End Sub

    ''' <summary>
    ''' Rebuilds the page selector with options 1 to intMaxPages and selects the current page; with
    ''' no pages a single "1" is listed.
    ''' </summary>
    Public Sub SetPaging()
        Dim intPageId As Integer = 1
        lstPageNum.Items.Clear()
        If intMaxPages > 0 Then
            For intPageId = 1 To intMaxPages Step 1
                lstPageNum.Items.Add(New ListItem(CType(intPageId, String), CType(intPageId, String)))
                If intPageNum = intPageId Then lstPageNum.Items(intPageId - 1).Selected = True
            Next
        Else
            lstPageNum.Items.Add(New ListItem("1", "1"))
        End If
    End Sub

    ''' <summary>
    ''' Sends the absolute sort code as SortBy and the sign as SortOrder, 1 when positive and 0
    ''' otherwise, and fills intTotalRecords from the procedure's output parameter.
    ''' </summary>
    Public Function Show_Software_Inventory_By_Page(ByVal intAssetID As Integer, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean
        Dim intArr(10) As Integer
        Dim i As Integer = 0
        Dim intCurrentSort As Integer = 0
        Dim intSortId As Integer = 0

        Dim objDB As SqlDatabase = New SqlDatabase(strConnect)
        Dim objCommand As DbCommand = objDB.GetStoredProcCommand("sp_versaAssets_Get_PC_Software_Inventory_By_Page")
        objDB.AddInParameter(objCommand, "ReqClientID", SqlDbType.Int, intAssetID)
        objDB.AddInParameter(objCommand, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))
        If intOrderByID > 0 Then
            intSortId = 1
            objDB.AddInParameter(objCommand, "SortOrder", SqlDbType.Int, intSortId)
        Else
            intSortId = 0
            objDB.AddInParameter(objCommand, "SortOrder", SqlDbType.Int, intSortId)
        End If
        objDB.AddInParameter(objCommand, "CurrentPage", SqlDbType.Int, intPageNum)
        objDB.AddInParameter(objCommand, "PageSize", SqlDbType.Int, intPageSize)
        objDB.AddOutParameter(objCommand, "TotalRecords", SqlDbType.Int, 4)

        Dim oDT As DataSet = objDB.ExecuteDataSet(objCommand)
        ' The output parameter is read after ExecuteDataSet has run the command.
        intTotalRecords = CInt(objDB.GetParameterValue(objCommand, "TotalRecords"))
        dgSoftwareInventory.DataSource = oDT.Tables(0).DefaultView
        dgSoftwareInventory.DataBind()

        oDT.Dispose()
        oDT = Nothing
        objCommand.Dispose()
        objCommand = Nothing
        objDB = Nothing

        'Sorting
        For i = 1 To 10 Step 1
            ' Each column's header link sorts by its own number, except the current column, which
            ' gets the negated code. With code 2, Company links to -2 (SortOrder 0), and from -2
            ' it links back to 2.
            If i = Math.Abs(intOrderByID) Then
                intCurrentSort = intOrderByID * -1
            Else
                intCurrentSort = i
            End If
            intArr(i) = intCurrentSort
        Next

        ' Only the first three entries of the array are used, for the three visible column
        ' headers.
        dgSoftwareInventory.Columns(0).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intArr(1).ToString & ");' title='Click to sort'>Software</a>")
        dgSoftwareInventory.Columns(1).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intArr(2).ToString & ");' title='Click to sort'>Company</a>")
        dgSoftwareInventory.Columns(2).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intArr(3).ToString & ");' title='Click to sort'>Version</a>")

        Return True

    End Function

    ''' <summary>
    ''' Grid item handler: only data and alternating rows get click and double-click handlers, each
    ''' passed the row's ProductId. Header and footer rows are skipped.
    ''' </summary>
    Public Sub CheckItem(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
        If (objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem) Then
            Dim objRow As DataRowView
            objRow = CType(objArgs.Item.DataItem, DataRowView)
            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & objArgs.Item.DataItem("ProductId") & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & objArgs.Item.DataItem("ProductId") & "');"
        End If
    End Sub

End Class
