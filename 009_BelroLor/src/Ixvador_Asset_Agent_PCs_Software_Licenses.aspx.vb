' Lists, a page at a time, the rows that a stored procedure returns for an asset ID, in a data
' grid with a page selector. Page_Load checks access and reads the page size. On the first request
' it reads asset, product and sort from the query string. On a postback it reads them back from
' hidden fields, along with the page number and a paging direction. When the asset ID is positive,
' Show_PC_Software_Licenses_By_Page binds the grid and hands back the total record count.
' Page_Load derives the page count from that total, rebuilds the selector through SetPaging, and
' writes the paging state back into the hidden fields for the next postback.
Imports System.Web.UI.WebControls
Imports AlreRen.belroLor.Library


Public Class IxvadorAsset_Agent_PC_Software_Licenses
    Inherits System.Web.UI.Page

    Dim strSQL As String = String.Empty
    Dim strConnect As String = String.Empty
    Dim intRegion As Integer = 0

    ''' <summary>
    ''' Page count from the previous request, carried in txtMaxPages, so a postback can clamp the
    ''' page number before the new total is known.
    ''' </summary>
    Dim intMaxPages As Integer = 0
    Dim intPageSize As Integer = 0
    Dim intPageNum As Integer = 1
    Dim intTotalRecords As Integer = 0
    ''' <summary>
    ''' Page offset read from txtDir and added to the current page; it is reset to "0" after each
    ''' load.
    ''' </summary>
    Dim intDirection As Integer = 0

    Public oUtils1 As New utils1
    Dim oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New GlobalSettings


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim intAssetID As Integer = 0
        Dim intProductID As Integer = 0
        Dim intOrderByID As Integer = 0

        strConnect = oGlobalSettings.IxvadorAssetsDSN
        intRegion = oGlobalSettings.Region

        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        ' A failed check redirects, and Response.Redirect ends the response by default, so nothing
        ' below runs.
        If Not oSecurityCheck.RunCheck Then
            Response.Redirect("../../denied.aspx")
        End If
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString

        intPageSize = 10
        intPageSize = oGlobalSettings.PageSize
        ' Keeps the page size within 1 to 200: a setting of 0 becomes 10 and a setting of 500
        ' becomes 200.
        If intPageSize < 1 Then intPageSize = 10        ' Setting minimum for page size
        If intPageSize > 200 Then intPageSize = 200     ' Setting maximum for page size

        ' Column 1 is the default sort; the sign of the order-by ID carries the sort direction.
        intOrderByID = 1
        intDirection = 0

        If Not Page.IsPostBack Then
            If IsNumeric(Request.QueryString("assetid")) Then
                intAssetID = CInt(Request.QueryString("assetid"))
            Else
                intAssetID = 0
            End If

            If IsNumeric(Request.QueryString("productid")) Then
                intProductID = CInt(Request.QueryString("productid"))
            Else
                intProductID = 0
            End If

            If IsNumeric(Request.QueryString("orderbyid")) Then
                intOrderByID = CInt(Request.QueryString("orderbyid"))
            End If

            txtAssetID.Value = intAssetID.ToString
            txtProductID.Value = intProductID.ToString

        Else
            ' Both hidden fields are written at the end of every load, so CInt expects them to
            ' hold numbers on a postback.
            intOrderByID = CInt(txtOrderByID.Value)

            intMaxPages = CInt(txtMaxPages.Value)

            ' retrieve filter criteria from form elements
            If IsNumeric(txtAssetID.Value) Then
                intAssetID = CInt(txtAssetID.Value)
            Else
                intAssetID = 0
            End If

            If IsNumeric(txtProductID.Value) Then
                intProductID = CInt(txtProductID.Value)
            Else
                intProductID = 0
            End If

            If IsNumeric(lstPageNum.Value) Then
                intPageNum = CInt(lstPageNum.Value)
            Else
                intPageNum = 1
            End If

            If IsNumeric(txtDir.Value) Then
                intDirection = CInt(txtDir.Value)
            End If

            ' set the new current page number based upon the current page number and the 
            ' value of the direction variable set in the cmdPage_Click javascript function
            intPageNum = intPageNum + intDirection

            ' A step past either end is clamped: page 1 with direction -1 gives 0, which becomes
            ' 1, and page 5 of 5 with +1 gives 6, which becomes 5.
            If intPageNum < 1 Then intPageNum = 1
            If intMaxPages > 0 AndAlso intPageNum > intMaxPages Then intPageNum = intMaxPages

        End If

        txtOrderByID.Value = intOrderByID.ToString


        ' With no asset ID, no query runs, so the total stays 0 and the "No Records" message
        ' appears.
        If intAssetID > 0 Then
            Show_PC_Software_Licenses_By_Page(intAssetID, intProductID, intOrderByID, intPageNum, intPageSize, intTotalRecords)
        End If

        lblPageNum.Text = intPageNum.ToString
        ' Rounds up, so that, for example, 23 records at 10 per page gives 2.3, which becomes 3
        ' pages.
        intMaxPages = CInt(Math.Ceiling(CDbl(intTotalRecords) / CDbl(intPageSize)))
        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString

        SetPaging()

        lstPageNum.Value = intPageNum.ToString
        txtMaxPages.Value = intMaxPages.ToString
        txtDir.Value = "0"

        If intMaxPages = 0 Then
            ltSysMsg.Text = "<br>&nbsp;<b>No Records To Display</b><br><br>&nbsp;Check that License Files have been defined for this product."
            tblPager.Visible = False
            dgPCs.Visible = False
        End If

        Page.DataBind()

    End Sub


    ''' <summary>
    ''' Reads the intMaxPages and intPageNum fields, so it must run after the page count is
    ''' computed; when there are no pages it still offers a single "1".
    ''' </summary>
    Public Sub SetPaging()
        ' populate the select object with page options for the recordset length
        Dim intPageCount As Integer = 1

        lstPageNum.Items.Clear()

        If intMaxPages > 0 Then
            For intPageCount = 1 To intMaxPages
                lstPageNum.Items.Add(New System.Web.UI.WebControls.ListItem(intPageCount, intPageCount))
                ' Items are added from page 1 onward, so page N sits at index N-1.
                If intPageNum = intPageCount Then lstPageNum.Items(intPageCount - 1).Selected = True
            Next
        Else
            lstPageNum.Items.Add(New System.Web.UI.WebControls.ListItem("1", "1"))
        End If

    End Sub


    ''' <summary>
    ''' Runs the paged stored procedure, binds the first result table to dgPCs, and returns the
    ''' total row count through the ByRef intTotalRecords.
    ''' </summary>
    Public Function Show_PC_Software_Licenses_By_Page(ByVal intAssetID As Integer, ByVal intProductID As Integer, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean
        Dim intX(10) As Integer
        Dim intPageOrderByID As Integer = 0
        Dim intOrderByDirection As Integer = 0
        Dim intPgNum As Integer = 0

        Dim dba As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim cmd1 As System.Data.Common.DbCommand
        Dim dsIxvadorNet As System.Data.DataSet

        cmd1 = dba.GetStoredProcCommand("sp_ixvadorAssets_Get_PCs_For_Software_License_By_Page")
        dba.AddInParameter(cmd1, "ReqAssetID", SqlDbType.Int, intAssetID)
        dba.AddInParameter(cmd1, "SortBy", SqlDbType.Int, System.Math.Abs(intOrderByID))
        ' A positive ID sends SortOrder 1 and zero or a negative ID sends 0, so -3 sorts column 3
        ' with SortOrder 0.
        If intOrderByID > 0 Then
            intOrderByDirection = 1
            dba.AddInParameter(cmd1, "SortOrder", SqlDbType.Int, intOrderByDirection)
        Else
            intOrderByDirection = 0
            dba.AddInParameter(cmd1, "SortOrder", SqlDbType.Int, intOrderByDirection)
        End If
        dba.AddInParameter(cmd1, "CurrentPage", SqlDbType.Int, intPageNum)
        dba.AddInParameter(cmd1, "PageSize", SqlDbType.Int, intPageSize)
        dba.AddOutParameter(cmd1, "TotalRecords", SqlDbType.Int, 4)

        dsIxvadorNet = dba.ExecuteDataSet(cmd1)
        ' The output parameter is only filled once the command has executed, so it is read after
        ' ExecuteDataSet.
        intTotalRecords = CInt(dba.GetParameterValue(cmd1, "TotalRecords"))

        dgPCs.DataSource = dsIxvadorNet.Tables(0).DefaultView
        dgPCs.DataBind()

        dsIxvadorNet.Dispose()
        dsIxvadorNet = Nothing
        cmd1.Dispose()
        cmd1 = Nothing
        dba = Nothing

        ' Fills intX(1..10) with each column's next order-by ID, negating the active one: an ID of
        ' 3 gives intX(3) = -3, and an ID of -3 gives 3.
        For intPgNum = 1 To 10
            If intPgNum = Math.Abs(intOrderByID) Then
                intPageOrderByID = intOrderByID * -1
            Else
                intPageOrderByID = intPgNum
            End If
            intX(intPgNum) = intPageOrderByID
        Next

        Return True
    End Function


    ''' <summary>
    ''' Handles each grid row; header and footer rows are skipped, and data rows get client click
    ''' and double-click handlers that are passed the row's AssetID.
    ''' </summary>
    Public Sub CheckItem(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
        Dim drv1 As System.Data.DataRowView

        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            drv1 = objArgs.Item.DataItem 'here I can access the data

            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & objArgs.Item.DataItem("AssetID") & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & objArgs.Item.DataItem("AssetID") & "');"

        End If
    End Sub

End Class
