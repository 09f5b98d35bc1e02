' Lists the PCs linked to a software license for one asset and product, one page at a time. On the
' first request the asset and product ids come from the query string and go into hidden fields. On
' postback those fields, the sort choice, the page count and a paging step are read back.
' Page_Load clamps the page size and works out the current page. It calls
' Show_PC_Software_Licenses_By_Page, which fills the grid and returns the total record count, and
' then rebuilds the page list through SetPaging. A second page class only copies the query string
' ids into its own hidden fields.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports AlreRen.belroLor.Library

Partial Class IxvadorAsset_SMS_PC_Software_Licenses
    Inherits Page

    Dim strSQL As String = String.Empty
    Dim strConnect As String = String.Empty
    Dim intRegion As Integer = 0

    ''' <summary>
    ''' Page count from the previous render on postback, read from txtMaxPages and then recomputed
    ''' once the query has run.
    ''' </summary>
    Dim intMaxPages As Integer = 0
    Dim intPageSize As Integer
    Dim intPageNum As Integer = 1
    Dim intTotalRecords As Integer = 0
    ''' <summary>
    ''' Page step sent back through txtDir and added to the current page; txtDir is reset to 0 after
    ''' each render so that a step applies once.
    ''' </summary>
    Dim intDirection As Integer


    Public oUtils1 As New utils1
    Private oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New GlobalSettings


    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load

        Dim intAssetID As Integer
        Dim intProductID As Integer
        Dim intOrderByID As Integer
        Dim intpcCounter As Integer

        strConnect = oGlobalSettings.IxvadorAssetsDSN
        intRegion = oGlobalSettings.Region

        'REQUIRED FOR SECURITY CALLS!
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        ' Response.Redirect with one argument ends the request, so nothing below runs for a denied
        ' user.
        If Not oSecurityCheck.RunCheck Then
            Response.Redirect("../../denied.aspx")
        End If

        oUtils1.ConnectionString = oGlobalSettings.ConnectionString

        ' The 10 is replaced at once by the setting, and the result is kept within 1 to 200; a
        ' setting of 0 gives 10 and 500 gives 200. This also keeps the divisor of the page count
        ' above zero.
        intPageSize = 10
        intPageSize = oGlobalSettings.PageSize
        If intPageSize < 1 Then
            intPageSize = 10
        End If
        If intPageSize > 200 Then
            intPageSize = 200
        End If

        ' Sort code: its absolute value is the sort column and its sign picks SortOrder, so 1
        ' sorts column 1 with SortOrder 1 and -3 sorts column 3 with SortOrder 0.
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

            txtAssetID.Value = intAssetID.ToString()
            txtProductID.Value = intProductID.ToString()

        Else

            ' These hidden fields are rewritten at the end of every load, so on postback they hold
            ' the sort and page count of the previous render.
            intOrderByID = txtOrderByID.Value
            intMaxPages = txtMaxPages.Value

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
            Else
                'DO NOTHING
            End If

            ' Applies the step and then clamps it, lower bound first; page 5 of 5 with step 1
            ' gives 6 and then 5. When intMaxPages is 0, the upper clamp runs last and sets the
            ' page to 0.
            intPageNum = intPageNum + intDirection

            If intPageNum < 1 Then
                intPageNum = 1
            End If

            If intPageNum > intMaxPages Then
                intPageNum = intMaxPages
            End If

        End If

        txtOrderByID.Value = intOrderByID.ToString()

        ' And evaluates both sides. Without two positive ids no query runs, intTotalRecords stays
        ' 0, and the no-records message is shown below.
        If intAssetID > 0 And intProductID > 0 Then
            Show_PC_Software_Licenses_By_Page(intAssetID, intProductID, intOrderByID, intPageNum, intPageSize, intTotalRecords)
        End If

        lblPageNum.Text = intPageNum.ToString()
        ' Division in floating point, rounded up; 25 records at 10 per page gives 2.5, which
        ' becomes 3.
        intMaxPages = Math.Ceiling(intTotalRecords / intPageSize)
        lblNumPages.Text = intMaxPages.ToString()
        lblNumRecords.Text = intTotalRecords.ToString()
        SetPaging()

        lstPageNum.Value = intPageNum.ToString()
        txtMaxPages.Value = intMaxPages.ToString()
        txtDir.Value = "0"

        If intMaxPages = 0 Then
            ltSysMsg.Text = "<br>&nbsp;<b>No Records To Display</b><br><br>&nbsp;Check that License Files have been defined for this product."
            tblPager.Visible = False
            dgPCs.Visible = False
        End If

        ' Evaluates the binding expressions of the whole page after the labels and fields have
        ' been set.
        Page.DataBind()

    End Sub

    ''' <summary>
    ''' Fills the page dropdown with one entry per page from intMaxPages and selects the current
    ''' page through index i - 1; with 3 pages and page 2, items 1 to 3 are added and the second is
    ''' selected. With no pages a single entry "1" is added, so the list never ends up empty.
    ''' </summary>
    Sub SetPaging()

        Dim intNumPages As Integer
        Dim i As Integer

        lstPageNum.Items.Clear()

        intNumPages = intMaxPages

        i = 1
        If intNumPages > 0 Then

            For i = 1 To intNumPages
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
    ''' Works in two queries. First it gets the distribution rows for the asset and product and
    ''' joins their ClientID values into one list. Then it passes that list, the sort, the page and
    ''' the page size to a stored procedure that returns one page of PCs and writes the full count
    ''' into intTotalRecords by reference. If the first call returns no tables, the grid is not
    ''' bound and the count is left as it was.
    ''' </summary>
    Function Show_PC_Software_Licenses_By_Page(intAssetID As Integer, intProductID As Integer, intOrderByID As Integer, intPageNum As Integer, intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean

        Dim intSortValues(10) As Integer
        Dim i As Integer
        Dim intsortint As Integer

        Dim ReqClientIDs As String = ""

        Dim obj_software_licensing = New IxvadorAsset_SMS_Software_Details()
        Dim ds As DataSet = New DataSet

        obj_software_licensing.ConnectionString = strConnect
        obj_software_licensing.AssetID = intAssetID
        obj_software_licensing.ProductID = intProductID

        ds = obj_software_licensing.SoftwareDistribution()

        If ds.Tables.Count > 0 Then

            ' The first ClientID starts the list and later ones are prefixed with ", ", so ids 12,
            ' 15 and 20 give "12, 15, 20".
            For i = 0 To ds.Tables(0).Rows.Count - 1
                If ReqClientIDs = "" Then
                    ReqClientIDs = ds.Tables(0).Rows(i)("ClientID")
                Else
                    ReqClientIDs = ReqClientIDs & ", " & CStr(ds.Tables(0).Rows(i)("ClientID"))
                End If
            Next

            ds.Dispose()
            ds = Nothing

            Dim db As Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase
            Dim cmd As System.Data.Common.DbCommand
            Dim ds_licenses As DataSet

            db = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
            cmd = db.GetStoredProcCommand("sp_Get_SMS_PCs_For_Software_License_By_Page")

            db.AddInParameter(cmd, "ReqClientIDs", SqlDbType.NVarChar, ReqClientIDs)
            ' The procedure receives the column number without its sign; the sign is turned into
            ' SortOrder just below.
            db.AddInParameter(cmd, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))

            Dim intDirection As Integer

            If intOrderByID > 0 Then
                intDirection = 1
                db.AddInParameter(cmd, "SortOrder", SqlDbType.Int, intDirection)
            Else
                intDirection = 0
                db.AddInParameter(cmd, "SortOrder", SqlDbType.Int, intDirection)
            End If

            db.AddInParameter(cmd, "CurrentPage", SqlDbType.Int, intPageNum)
            db.AddInParameter(cmd, "PageSize", SqlDbType.Int, intPageSize)
            ' TotalRecords is an output parameter and can only be read once the command has run.
            db.AddOutParameter(cmd, "TotalRecords", SqlDbType.Int, 4)

            ds_licenses = db.ExecuteDataSet(cmd)
            ' Read after ExecuteDataSet so that the procedure's count is available for the page
            ' total in Page_Load.
            intTotalRecords = CInt(db.GetParameterValue(cmd, "TotalRecords"))
            dgPCs.DataSource = ds_licenses.Tables(0).DefaultView
            dgPCs.DataBind()

            ds_licenses.Dispose()
            ds_licenses = Nothing
            cmd.Dispose()
            cmd = Nothing
            db = Nothing

            For i = 1 To 10
                If i = Math.Abs(intOrderByID) Then
                    intsortint = intOrderByID * -1
                Else
                    intsortint = i
                End If
                intSortValues(i) = intsortint
            Next

        End If

        Return True

    End Function

    Public Sub CheckItem(objSender As Object, objArgs As DataGridItemEventArgs)

        Dim dRowview As DataRowView

        ' Only data rows are handled, so header, footer and pager rows, which have no data item,
        ' are skipped.
        If (objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem) Then
            dRowview = DirectCast(objArgs.Item.DataItem, DataRowView)

            ' Puts the row's AssetID into the client-side click and double-click calls, so script
            ' in the browser can tell which PC was picked.
            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & objArgs.Item.DataItem("AssetID") & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & objArgs.Item.DataItem("AssetID") & "');"

        End If

    End Sub

End Class

''' <summary>
''' Holds the asset and product ids from the query string in hidden fields for the client page.
''' </summary>
Public Class IxvadorAsset_SMS_PC_Software_Licenses_Panels
    Inherits Page

    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents txtAssetID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtProductID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load

        Dim intAssetID As Integer
        Dim intProductID As Integer

        ' Runs only on the first request; on postback the hidden fields keep the values they were
        ' given here.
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

            txtAssetID.Value = intAssetID.ToString()
            txtProductID.Value = intProductID.ToString()

        End If

    End Sub


End Class
