' Shows one page of a client product's component files in a grid that can be sorted and paged.
' Page_Load runs a security check and reads the client ID, product ID, sort key and page from the
' query string on first load, or from hidden fields on postback. It then calls
' Show_Software_Product_Components_By_Page, which runs a stored procedure, binds the grid and sets
' the total record count. That count gives the page count, SetPaging rebuilds the page list, and
' the hidden fields are written back so the next postback can restore the same state.
Imports System.Web
Imports System.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Web.UI.WebControls

Public Class VersaAsset_SMS_PC_Software_Product_Components
    Inherits System.Web.UI.Page

    Dim strSQL As String = String.Empty
    Dim strConnect As String = String.Empty
    Dim intRegion As Integer = 0
    ''' <summary>
    ''' On postback this holds the previous render's page count and caps the requested page; it is
    ''' recomputed after the query runs.
    ''' </summary>
    Dim intMaxPages As Integer = 0
    Dim intPageSize As Integer = 0
    Dim intPageNum As Integer = 1
    ''' <summary>
    ''' Filled ByRef by the query; stays 0 when the query is skipped, which gives zero pages.
    ''' </summary>
    Dim intTotalRecords As Integer = 0
    ''' <summary>
    ''' Offset added to the selected page on postback, e.g. 1 moves page 3 to page 4.
    ''' </summary>
    Dim intDirection As Integer = 0
    Public oUtils1 As New AlreRen.belroLor.Library.utils1
    Private oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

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
        Dim intClientID As Integer = Nothing
        Dim intProductID As Integer = Nothing
        Dim intOrderByID As Integer = Nothing

        strConnect = oGlobalSettings.VersaAssetsDSN
        intRegion = oGlobalSettings.Region

        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        ' Response.Redirect with only a URL ends the request, so a failed check stops the rest of
        ' the load.
        If Not oSecurityCheck.RunCheck Then
            Response.Redirect("../../denied.aspx")
        End If
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString

        intPageSize = 10
        ' The configured size replaces the default 10 and is then kept within 1 to 200.
        intPageSize = oGlobalSettings.PageSize

        If intPageSize < 1 Then
            intPageSize = 10
        End If

        If intPageSize > 200 Then
            intPageSize = 200
        End If

        ' The sign of the sort key carries direction: positive keys send SortOrder 1, negative
        ' keys send 0.
        intOrderByID = 1
        intDirection = 0

        If Not Page.IsPostBack Then

            If IsNumeric(Request.QueryString("clientid")) Then
                intClientID = CInt(Request.QueryString("clientid"))
            Else
                intClientID = 0
            End If

            If IsNumeric(Request.QueryString("productid")) Then
                intProductID = CInt(Request.QueryString("productid"))
            Else
                intProductID = 0
            End If

            If IsNumeric(Request.QueryString("orderbyid")) Then
                intOrderByID = CInt(Request.QueryString("orderbyid"))
            End If

            txtClientID.Value = intClientID.ToString
            txtProductID.Value = intProductID.ToString

        Else

            ' These hidden fields hold the values written at the end of the previous load.
            intOrderByID = CInt(txtOrderByID.Value)
            intMaxPages = CInt(txtMaxPages.Value)

            If IsNumeric(txtClientID.Value) Then
                intClientID = CInt(txtClientID.Value)
            Else
                intClientID = 0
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

            ' The low clamp runs before the high one, so when the previous render had zero pages
            ' the page ends up as 0.
            intPageNum = intPageNum + intDirection

            If intPageNum < 1 Then
                intPageNum = 1
            End If

            If intPageNum > intMaxPages Then
                intPageNum = intMaxPages
            End If

        End If

        txtOrderByID.Value = intOrderByID.ToString

        ' Both IDs must be nonzero; otherwise the total stays 0 and the no-records message is
        ' shown.
        If intClientID <> 0 And intProductID <> 0 Then
            Show_Software_Product_Components_By_Page(intClientID, intProductID, intOrderByID, intPageNum, intPageSize, intTotalRecords)
        End If

        lblPageNum.Text = intPageNum.ToString
        ' For example, 25 records at size 10 gives Ceiling(2.5) = 3 pages.
        intMaxPages = CInt(System.Math.Ceiling(intTotalRecords / intPageSize))
        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString
        SetPaging()

        lstPageNum.Value = intPageNum.ToString
        txtMaxPages.Value = intMaxPages.ToString
        ' Reset so that a postback which sets no direction stays on the same page.
        txtDir.Value = "0"

        If intMaxPages = 0 Then
            ltSysMsg.Text = "<br>&nbsp;<b>No Records To Display</b>"
            tblPager.Visible = False
            dgSoftwareProductComponents.Visible = False
        End If

        Page.DataBind()

    End Sub

    ''' <summary>
    ''' Adds one list item per page and selects the current one; with zero pages it adds a single
    ''' item "1".
    ''' </summary>
    Sub SetPaging()

        Dim intCount As Integer = 1

        lstPageNum.Items.Clear()

        If intMaxPages > 0 Then

            For intCount = 1 To intMaxPages
                lstPageNum.Items.Add(New System.Web.UI.WebControls.ListItem(CStr(intCount), CStr(intCount)))
                If intPageNum = intCount Then
                    ' Items are zero-based, so page n is item n - 1.
                    lstPageNum.Items(intCount - 1).Selected = True
                End If
            Next

        Else
            lstPageNum.Items.Add(New System.Web.UI.WebControls.ListItem("1", "1"))

        End If

    End Sub

    ''' <summary>
    ''' Always returns True; the row count comes back through intTotalRecords.
    ''' </summary>
    Function Show_Software_Product_Components_By_Page(ByVal intClientID As Integer, ByVal intProductID As Integer, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean

        Dim arrHeaders(10) As Integer
        Dim intCount As Integer = 0
        Dim intTemp As Integer = 0
        Dim intSortOrder As Integer = 0
        Dim oDatabase As New SqlDatabase(strConnect)
        Dim oDBCommandWrapper As System.Data.Common.DbCommand = oDatabase.GetStoredProcCommand("sp_Get_SMS_PC_Software_Product_Components_By_Page")
        Dim dsTemp As DataSet

        oDatabase.AddInParameter(oDBCommandWrapper, "ReqClientID", SqlDbType.Int, intClientID)
        oDatabase.AddInParameter(oDBCommandWrapper, "ReqProductID", SqlDbType.Int, intProductID)
        ' For example, a key of -3 sends SortBy 3 and SortOrder 0.
        oDatabase.AddInParameter(oDBCommandWrapper, "SortBy", SqlDbType.Int, System.Math.Abs(intOrderByID))

        If intOrderByID > 0 Then
            intSortOrder = 1
            oDatabase.AddInParameter(oDBCommandWrapper, "SortOrder", SqlDbType.Int, intSortOrder)
        Else
            intSortOrder = 0
            oDatabase.AddInParameter(oDBCommandWrapper, "SortOrder", SqlDbType.Int, intSortOrder)
        End If

        oDatabase.AddInParameter(oDBCommandWrapper, "CurrentPage", SqlDbType.Int, intPageNum)
        oDatabase.AddInParameter(oDBCommandWrapper, "PageSize", SqlDbType.Int, intPageSize)

        ' The size 4 matches a 4-byte SQL int.
        oDatabase.AddOutParameter(oDBCommandWrapper, "TotalRecords", SqlDbType.Int, 4)

        dsTemp = oDatabase.ExecuteDataSet(oDBCommandWrapper)

        ' The output parameter is read only after ExecuteDataSet has run the command.
        intTotalRecords = CInt(oDatabase.GetParameterValue(oDBCommandWrapper, "TotalRecords"))

        dgSoftwareProductComponents.DataSource = dsTemp.Tables(0).DefaultView
        dgSoftwareProductComponents.DataBind()

        dsTemp.Dispose()
        dsTemp = Nothing
        oDBCommandWrapper.Dispose()
        oDBCommandWrapper = Nothing
        oDatabase = Nothing

        intCount = 1

        ' Fills arrHeaders(1) to (10) with each column's sort key, but negates the key for the
        ' column already sorted, so clicking it again reverses direction. For example, key 2 gives
        ' arrHeaders(2) = -2 and key -2 gives 2, while the other slots keep their own index. Index
        ' 0 is never set.
        Do
            If intCount = (System.Math.Abs(intOrderByID)) Then
                intTemp = intOrderByID * (-1)
            Else
                intTemp = intCount
            End If
            arrHeaders(intCount) = intTemp
            intCount = intCount + 1
        Loop While intCount <= 10

        ' Each header link passes its arrHeaders value to the cmdSort script; only slots 1 to 5
        ' are used, one for each of the five columns.
        dgSoftwareProductComponents.Columns(0).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & arrHeaders(1).ToString & ");' title='Click to sort'>File Name</a>")
        dgSoftwareProductComponents.Columns(1).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & arrHeaders(2).ToString & ");' title='Click to sort'>Description</a>")
        dgSoftwareProductComponents.Columns(2).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & arrHeaders(3).ToString & ");' title='Click to sort'>Version</a>")
        dgSoftwareProductComponents.Columns(3).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & arrHeaders(4).ToString & ");' title='Click to sort'>Size</a>")
        dgSoftwareProductComponents.Columns(4).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & arrHeaders(5).ToString & ");' title='Click to sort'>Path</a>")

        Return True

    End Function

    ''' <summary>
    ''' Gives each grid data row client-side click and double-click handlers that receive the row
    ''' element and its FileId.
    ''' </summary>
    Public Sub CheckItem(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)

        Dim objData As DataRowView

        'Check that the current item is a DataRow and not a header or footer
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            objData = CType(objArgs.Item.DataItem, DataRowView)

            objArgs.Item.Attributes("onclick") = CStr("cmdRecordClick(this, '" & objArgs.Item.DataItem("FileId") & "');")
            objArgs.Item.Attributes("ondblclick") = CStr("cmdRecordDblClick(this, '" & objArgs.Item.DataItem("FileId") & "');")

        End If

    End Sub

End Class
