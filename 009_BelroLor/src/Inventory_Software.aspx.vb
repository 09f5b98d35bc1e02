' Shows one client's software inventory as a paged, sortable grid, loaded through a stored
' procedure. Page_Load runs a security check and reads settings, then takes the client id and sort
' order from the query string on the first request, or from hidden fields on postback. It applies
' the paging step and calls Show_Software_Inventory_By_Page, which binds the grid, returns the
' record count by reference and rebuilds the sort links in the headers. Page number, page count,
' direction and sort order travel between requests in page controls.
Imports System.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Public Class VersaAsset_SMS_PC_Software_Inventory
    Inherits System.Web.UI.Page

    Dim strSQL As String
    Dim strConnect As String = ""
    Dim intRegion As Integer = 0
    ''' <summary>
    ''' On postback this holds the page count stored by the previous render until it is recomputed
    ''' from the new total.
    ''' </summary>
    Dim intMaxPages As Integer = 0
    Dim intPageSize As Integer
    Dim intPageNum As Integer = 1
    Dim intTotalRecords As Integer = 0
    ''' <summary>
    ''' Page step posted back through txtDir. It is added once to the current page and then reset to
    ''' zero.
    ''' </summary>
    Dim intDirection As Integer

    Public oUtils1 As New AlreRen.belroLor.Library.utils1
    Dim oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings()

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

    Private Sub Page_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        strConnect = oGlobalSettings.VersaAssetsDSN
        intRegion = oGlobalSettings.Region
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        ' Response.Redirect with a single argument ends the response, so nothing below runs for a
        ' failed check.
        If Not oSecurityCheck.RunCheck Then
            Response.Redirect("../../denied.aspx")
        End If
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString

        ' The page size is kept between 1 and 200, and any configured value below 1 falls back to
        ' 10.
        intPageSize = 10
        intPageSize = oGlobalSettings.PageSize
        If intPageSize < 1 Then
            intPageSize = 10
        End If
        If intPageSize > 200 Then
            intPageSize = 200
        End If

        Dim intClientID As Integer
        Dim intOrderByID As Integer = 1
        intDirection = 0

        If Not Page.IsPostBack Then
            'initial view request
            If IsNumeric(Request.QueryString("clientid")) Then
                intClientID = CInt(Request.QueryString("clientid"))
            Else
                intClientID = 0
            End If

            If IsNumeric(Request.QueryString("orderbyid")) Then
                intOrderByID = CInt(Request.QueryString("orderbyid"))
            End If

            ' Stored in a hidden field so that later postbacks keep the client without the query
            ' string.
            txtClientID.Value = intClientID.ToString

        Else
            'postback
            intOrderByID = CInt(txtOrderByID.Value)
            ' This is the previous page count, so the page number is clamped against the last
            ' result set.
            intMaxPages = CInt(txtMaxPages.Value)

            If IsNumeric(txtClientID.Value) Then
                intClientID = CInt(txtClientID.Value)
            Else
                intClientID = 0
            End If

            If IsNumeric(lstPageNum.Value) Then
                intPageNum = CInt(lstPageNum.Value)
            Else
                intPageNum = 1
            End If

            If IsNumeric(txtDir.Value) Then
                intDirection = CInt(txtDir.Value)
            End If

            ' For example, page 3 with a posted direction of -1 becomes page 2.
            intPageNum = intPageNum + intDirection

            If intPageNum < 1 Then
                intPageNum = 1
            End If

            ' The upper clamp runs after the lower one, so when the stored page count is 0 the
            ' page number ends at 0.
            If intPageNum > intMaxPages Then
                intPageNum = intMaxPages
            End If

        End If

        ' Written back so the next postback reads the sort order that is now in effect.
        txtOrderByID.Value = intOrderByID.ToString

        ' Only a positive client id is queried. Otherwise the total stays 0 and the no-records
        ' message is shown.
        If intClientID > 0 Then
            Show_Software_Inventory_By_Page(intClientID, intOrderByID, intPageNum, intPageSize, intTotalRecords)
        End If

        lblPageNum.Text = intPageNum.ToString

        ' The / operator divides as floating point, so 25 records at 10 per page gives 2.5,
        ' rounded up to 3 pages.
        intMaxPages = CInt(System.Math.Ceiling((intTotalRecords / intPageSize)))
        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString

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
    ''' Fills the page list with 1 to intMaxPages and selects the current page. With no pages it
    ''' adds a single item "1".
    ''' </summary>
    Sub SetPaging()
        'load pager list
        lstPageNum.Items.Clear()
        Dim intPageIndex As Integer = intPageNum

        If intMaxPages > 0 Then
            For lpLoop = 1 To intMaxPages
                lstPageNum.Items.Add(New ListItem(CStr(lpLoop), CStr(lpLoop)))
                If intPageIndex = lpLoop Then
                    ' List items are zero-based, so page n is item n-1.
                    lstPageNum.Items(lpLoop - 1).Selected = True
                End If
            Next
        Else
            lstPageNum.Items.Add(New ListItem("1", "1"))
        End If

    End Sub

    ''' <summary>
    ''' The sign of intOrderByID sets the direction and its absolute value sets the column. A
    ''' positive value sends SortOrder 1, and zero or a negative value sends 0. The function always
    ''' returns True.
    ''' </summary>
    Function Show_Software_Inventory_By_Page(ByVal intClientID As Integer, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean

        Dim intControl(10) As Integer
        Dim i As Integer
        Dim intSort As Integer
        Dim k As Integer

        Dim db As SqlDatabase

        Dim dbCommand As Common.DbCommand

        Dim dsTemp As DataSet

        db = New SqlDatabase(strConnect)

        dbCommand = db.GetStoredProcCommand("sp_Get_SMS_PC_Software_Inventory_By_Page")
        db.AddInParameter(dbCommand, "ReqClientID", SqlDbType.Int, intClientID)
        db.AddInParameter(dbCommand, "SortBy", SqlDbType.Int, System.Math.Abs(intOrderByID))

        If intOrderByID > 0 Then
            k = 1
            db.AddInParameter(dbCommand, "SortOrder", SqlDbType.Int, k)
        Else
            k = 0
            db.AddInParameter(dbCommand, "SortOrder", SqlDbType.Int, k)
        End If

        db.AddInParameter(dbCommand, "CurrentPage", SqlDbType.Int, intPageNum)
        db.AddInParameter(dbCommand, "PageSize", SqlDbType.Int, intPageSize)
        db.AddOutParameter(dbCommand, "TotalRecords", SqlDbType.Int, 4)

        dsTemp = db.ExecuteDataSet(dbCommand)
        ' The output parameter can be read only after the command has executed.
        intTotalRecords = CInt(db.GetParameterValue(dbCommand, "TotalRecords"))

        dgSoftwareInventory.DataSource = dsTemp.Tables(0).DefaultView
        dgSoftwareInventory.DataBind()

        dsTemp.Dispose()
        dsTemp = Nothing
        dbCommand.Dispose()
        dbCommand = Nothing
        db = Nothing

        ' The column currently sorted gets its negated id so that clicking it again flips the
        ' direction. Other columns get their own id. For intOrderByID 2 the array holds 1, -2, 3
        ' and so on. Only entries 1 to 3 reach the headers.
        For i = 1 To 10
            If i = System.Math.Abs(intOrderByID) Then
                intSort = intOrderByID * -1
            Else
                intSort = i
            End If
            intControl(i) = intSort
        Next

        dgSoftwareInventory.Columns(0).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intControl(1).ToString & ");' title='Click to sort'>Software</a>")
        dgSoftwareInventory.Columns(1).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intControl(2).ToString & ");' title='Click to sort'>Company</a>")
        dgSoftwareInventory.Columns(2).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intControl(3).ToString & ");' title='Click to sort'>Version</a>")

        Return True

    End Function
    ''' <summary>
    ''' Grid item handler. For data and alternating rows only, it adds client-side click and
    ''' double-click handlers that receive the row's ProductId.
    ''' </summary>
    Public Sub CheckItem(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)

        If objArgs.Item.ItemType = ListItemType.Item Or _
           objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            Dim row As DataRowView = CType(objArgs.Item.DataItem, DataRowView)

            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & objArgs.Item.DataItem("ProductId") & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & objArgs.Item.DataItem("ProductId") & "');"
        End If

    End Sub

End Class
