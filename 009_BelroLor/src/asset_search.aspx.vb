' Serves an asset search page that builds a filter from typed keywords and runs it through the
' sp_Asset_Search_By_Page stored procedure, one page at a time. Page_Load first requires a licence
' for module 5 and a passing security check, and redirects if either fails. The first request only
' fills the status, search-field and search-mode lists and hides the grid. Each postback reads the
' sort, page, page-count and direction values kept in hidden fields, runs the search, and writes
' the new paging state back into those fields for the next round trip. The shared strSearchAreas
' table maps each search-field list value to its label and SQL column.
Imports System
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common
Imports AlreRen.belroLor.Library

Public Class asset_search
    Inherits System.Web.UI.Page

    Dim strSQL As String, strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim intRegion As Integer = 0
    Dim intReqUserID As Integer, intMaxPages As Integer = 0
    Dim intPageSize As Integer, intPageNum As Integer = 1, intTotalRecords As Integer = 0, intDirection As Integer
    Public oUtils1 As New AlreRen.belroLor.Library.utils1
    ''' <summary>
    ''' Rows 1 to 6 each hold one searchable field: column 1 is the label shown in lstSearchWithin
    ''' and column 2 is the SQL column used in the filter. Row 0 and column 0 stay unused, so a
    ''' row's index doubles as its list value.
    ''' </summary>
    Dim strSearchAreas(6, 2) As String
    Private oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Check Configuration Settings
        intRegion = oGlobalSettings.Region
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString

        Dim x, y, intOrder, intAssetStatusID, intSearchWithin As Integer
        Dim strKeywords As String

        'check license
        Dim blnCheck As Boolean = False
        Dim oLic As New ApplicationLicense
        oLic.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        ' The module check runs only when the licence key passes; otherwise blnCheck stays False
        ' and the redirect below fires.
        If oLic.CheckLicenseKey("") Then
            blnCheck = oLic.CheckModule(5)
        End If
        oLic = Nothing

        If blnCheck = False Then
            Response.Redirect("../../LicenseRestriction.aspx?moduleid=5")
        End If

        intSearchWithin = (oGlobalSettings.AssetSearchWithin)

        'Get the Page Size
        intPageSize = 10
        ' The configured size replaces the default of 10 and is then clamped to 1..200, so 0
        ' becomes 10 and 500 becomes 200. The lower bound also keeps the page-count division later
        ' from dividing by zero.
        intPageSize = oGlobalSettings.PageSize
        If intPageSize < 1 Then
            intPageSize = 10
        End If
        If intPageSize > 200 Then
            intPageSize = 200
        End If

        strSearchAreas(1, 1) = "Asset ID"
        strSearchAreas(2, 1) = "Model"
        strSearchAreas(3, 1) = "Computer Name"
        strSearchAreas(4, 1) = "Serial No."
        strSearchAreas(5, 1) = "Assigned To First Name"
        strSearchAreas(6, 1) = "Assigned To Surname"

        strSearchAreas(1, 2) = "tbl_Assets.AssetDisplayID"
        strSearchAreas(2, 2) = "tbl_Assets.Model"
        strSearchAreas(3, 2) = "tbl_Assets.ComputerName"
        strSearchAreas(4, 2) = "tbl_Assets.SerialNumber"
        strSearchAreas(5, 2) = "tbl_Assets.FirstName"
        strSearchAreas(6, 2) = "tbl_Assets.Surname"

        ' The user ID is kept only when the check passes; a failed check sends the user to the
        ' denied page.
        If oSecurityCheck.RunCheck Then
            intReqUserID = oSecurityCheck.UserID
        Else
            intReqUserID = -1
            Response.Redirect("../../denied.aspx")
        End If

        ' On the first request no search runs: the lists are filled with no preset status or mode,
        ' the order starts at 0, and the grid and pager stay hidden until a postback.
        If Not Page.IsPostBack Then
            Page.DataBind()

            Set_Status(0)
            Set_SearchWithin(intSearchWithin)
            Set_SearchUsing(0)

            intOrder = 0
            txtOrderByID.Value = intOrder.ToString
            lstPageNum.Value = "1"
            txtMaxPages.Value = "1"
            tblPager.Visible = False
            dgAssets.Visible = False
        Else
            ' On postback, the state saved in the hidden fields on the previous round trip is read
            ' back before searching.
            intOrder = txtOrderByID.Value
            intAssetStatusID = CInt(lststatus.SelectedItem.Value)
            intSearchWithin = CInt(lstSearchWithin.SelectedItem.Value)
            intMaxPages = txtMaxPages.Value
            If IsNumeric(lstPageNum.Value) Then
                intPageNum = CInt(lstPageNum.Value)
            Else
                intPageNum = 1
            End If
            ' txtDir is a step added to the current page and is reset to "0" after use. Example:
            ' page 3 of 3 with direction +1 gives 4, which the clamp below turns back into 3.
            If IsNumeric(txtDir.Value) Then intDirection = CInt(txtDir.Value)
            intPageNum = intPageNum + intDirection
            If intPageNum < 1 Then intPageNum = 1
            If intPageNum > intMaxPages Then intPageNum = intMaxPages
            strKeywords = txtKeywords.Text
            txtKeywords.Text = strKeywords

            Asset_Search_By_Page(strKeywords, intSearchWithin, intAssetStatusID, intOrder, intPageNum, intPageSize, intTotalRecords)

            lblPageNum.Text = intPageNum.ToString
            ' Rounded up, so 23 records at 10 per page give 3 pages.
            intMaxPages = Math.Ceiling(intTotalRecords / intPageSize)
            lblNumPages.Text = intMaxPages.ToString
            lblNumRecords.Text = intTotalRecords.ToString
            SetPaging()

            lstPageNum.Value = intPageNum.ToString
            txtMaxPages.Value = intMaxPages.ToString
            txtDir.Value = "0"

            ' With no results, the stored page count is set back to 1, so the next postback's
            ' clamp keeps the page at 1.
            If intTotalRecords = 0 Then
                ltSysMsg.Text = "<br>&nbsp;<b>No Records To Display</b>"
                txtMaxPages.Value = "1"
                tblPager.Visible = False
                dgAssets.Visible = False
            Else
                ltSysMsg.Text = ""
                tblPager.Visible = True
                dgAssets.Visible = True
            End If

            ' Rebinds so the refreshed grid and labels show the values set above.
            Page.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the page dropdown as 1..intMaxPages and selects the current page. With zero pages
    ''' it offers a single "1".
    ''' </summary>
    Sub SetPaging()
        lstPageNum.Items.Clear()

        Dim x As Integer = 1

        If intMaxPages > 0 Then
            For x = 1 To intMaxPages
                lstPageNum.Items.Add(New ListItem(x, x))
                ' Items are added in order to an emptied list, so page x sits at index x - 1.
                If intPageNum = x Then lstPageNum.Items(x - 1).Selected = True
            Next
        Else
            lstPageNum.Items.Add(New ListItem("1", "1"))
        End If

    End Sub

    ''' <summary>
    ''' Fills the status list from tbl_AssetStatus and puts "Doesn't Matter" (value 101) first. A
    ''' non-zero intListValue selects the matching item if one exists; 0 leaves the first item
    ''' selected.
    ''' </summary>
    Sub Set_Status(ByVal intListValue As Integer)
        Dim x As Integer
        Dim objConnect As New SqlDatabase(strConnect)
        Dim dsData As New DataSet
        strSQL = "Select AssetStatusID, AssetStatus From tbl_AssetStatus Order By AssetStatusID"
        dsData = objConnect.ExecuteDataSet(Data.CommandType.Text, strSQL)

        lststatus.DataSource = dsData.Tables(0).DefaultView
        lststatus.DataValueField = "AssetStatusID"
        lststatus.DataTextField = "AssetStatus"
        lststatus.DataBind()

        lststatus.Items.Insert(0, New ListItem("Doesn't Matter", "101"))

        If intListValue <> 0 Then
            x = lststatus.Items.IndexOf(lststatus.Items.FindByValue(intListValue.ToString))
            If Not (x = -1) Then lststatus.SelectedIndex = x
        End If

        dsData.Dispose()
        dsData = Nothing

    End Sub

    ''' <summary>
    ''' Adds one item per labelled row of strSearchAreas, using the row index as its value, then
    ''' puts "All Fields" (value 0) first. Asset_Search_By_Page relies on these values to pick the
    ''' column.
    ''' </summary>
    Sub Set_SearchWithin(ByVal intListValue As Integer)
        Dim x As Integer

        For x = 1 To UBound(strSearchAreas)
            If Not strSearchAreas(x, 1) = "" Then
                lstSearchWithin.Items.Add(New ListItem(strSearchAreas(x, 1), x.ToString))
            End If
        Next
        lstSearchWithin.DataBind()

        lstSearchWithin.Items.Insert(0, New ListItem("All Fields", "0"))

        If intListValue <> 0 Then
            x = lstSearchWithin.Items.IndexOf(lstSearchWithin.Items.FindByValue(intListValue.ToString))
            If Not (x = -1) Then lstSearchWithin.SelectedIndex = x
        End If

    End Sub

    Sub Set_DateFields(ByVal intListValue As Integer)

        lstDateField.Items.Add(New ListItem("Logged Date", 1))
        lstDateField.Items.Add(New ListItem("Due Date", 2))
        lstDateField.Items.Add(New ListItem("Est Solution Date", 3))
        lstDateField.Items.Add(New ListItem("Closed Date", 4))

        lstDateField.DataBind()

        If intListValue <> 0 Then
            Dim x As Integer = lstDateField.Items.IndexOf(lstDateField.Items.FindByValue(intListValue.ToString))
            If Not (x = -1) Then lstDateField.SelectedIndex = x
        End If
    End Sub

    Sub Set_SearchUsing(ByVal intListValue As Integer)

        lstSearchUsing.Items.Add(New ListItem("Any Words", 1))
        lstSearchUsing.Items.Add(New ListItem("Exact Phrase", 2))

        lstSearchUsing.DataBind()

        If intListValue <> 0 Then
            Dim x As Integer = lstSearchUsing.Items.IndexOf(lstSearchUsing.Items.FindByValue(intListValue.ToString))
            If Not (x = -1) Then lstSearchUsing.SelectedIndex = x
        End If

    End Sub

    ''' <summary>
    ''' Turns the keywords into an OR-joined chain of prefix LIKE conditions and passes it as the
    ''' Filter parameter, along with status, sort and paging values. It binds the returned page to
    ''' dgAssets, returns the total match count through intTotalRecords, and rebuilds the sortable
    ''' column headers.
    ''' </summary>
    Sub Asset_Search_By_Page(ByVal strKeywords As String, ByVal intSearchWithin As Integer, ByVal intAssetStatusID As Integer, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer)
        Dim intSortIDs(10), x, y, z As Integer
        Dim strWhereClaus As String
        Dim strKeywordsArr() As String
        Dim blnAnyWords As Boolean
        Dim intKeywordsCnt, intSerachAreasCnt As Integer
        ' Single quotes are doubled because each keyword is placed inside a quoted SQL literal in
        ' the filter text.
        strKeywords = Replace(strKeywords, "'", "''")

        ' Mode 2 treats the whole text as one phrase. Mode 1, or any other value, splits it into
        ' words.
        Select Case lstSearchUsing.SelectedItem.Value
            Case 1
                blnAnyWords = True
            Case 2
                blnAnyWords = False
            Case Else
                blnAnyWords = True
        End Select

        If blnAnyWords Then
            ' Empty entries from repeated spaces are dropped. If nothing is left, a single empty
            ' keyword is used, which yields a bare Like '%' prefix pattern.
            strKeywordsArr = Array.FindAll(Split(strKeywords, " "), Function(strWord As String) strWord <> "")
            If strKeywordsArr.Length = 0 Then strKeywordsArr = New String() {""}
            intKeywordsCnt = UBound(strKeywordsArr)
        Else
            intKeywordsCnt = 0
            ReDim strKeywordsArr(0)
            strKeywordsArr(0) = strKeywords
        End If

        strWhereClaus = ""
        ' Value 0 ("All Fields") searches every row of strSearchAreas; any other value searches
        ' only that row.
        If (intSearchWithin = 0) Then
            intSerachAreasCnt = UBound(strSearchAreas)
        Else
            intSerachAreasCnt = 1
        End If

        ' Example: keywords "dell hp" over all fields give "tbl_Assets.AssetDisplayID Like 'dell%'
        ' Or tbl_Assets.AssetDisplayID Like 'hp%' Or tbl_Assets.Model Like 'dell%' ...", with " Or
        ' " between keywords and between fields but none at the end.
        For y = 1 To intSerachAreasCnt
            If intSerachAreasCnt = 1 Then
                z = intSearchWithin
            Else
                z = y
            End If

            For x = 0 To intKeywordsCnt
                strWhereClaus = strWhereClaus & strSearchAreas(z, 2) & " Like '" & strKeywordsArr(x) & "%'"
                If (Not x = intKeywordsCnt) And intKeywordsCnt <> 0 Then strWhereClaus = strWhereClaus & " Or "
            Next

            If (Not y = intSerachAreasCnt) And Not intSerachAreasCnt = 1 Then
                strWhereClaus = strWhereClaus & " Or "
            End If
        Next

        Dim objConnect As New SqlDatabase(strConnect)
        Dim dsData As New DataSet
        Dim objCommand As DbCommand = objConnect.GetStoredProcCommand("sp_Asset_Search_By_Page")

        objConnect.AddInParameter(objCommand, "Filter", SqlDbType.VarChar, strWhereClaus)

        ' A chosen status is sent as it is, so "Doesn't Matter" sends 101. A status of 0 is sent
        ' as 100.
        If intAssetStatusID <> 0 Then
            objConnect.AddInParameter(objCommand, "ReqStatusID", SqlDbType.Int, intAssetStatusID)
        Else
            objConnect.AddInParameter(objCommand, "ReqStatusID", SqlDbType.Int, 100)
        End If

        ' The sign of intOrderByID carries the direction: a positive value sends SortOrder 0,
        ' while zero or a negative value sends 1. Its absolute value picks the column.
        objConnect.AddInParameter(objCommand, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))
        If intOrderByID > 0 Then
            objConnect.AddInParameter(objCommand, "SortOrder", SqlDbType.Int, 0)
        Else
            objConnect.AddInParameter(objCommand, "SortOrder", SqlDbType.Int, 1)
        End If
        objConnect.AddInParameter(objCommand, "CurrentPage", SqlDbType.Int, intPageNum)
        objConnect.AddInParameter(objCommand, "PageSize", SqlDbType.Int, intPageSize)

        objConnect.AddOutParameter(objCommand, "TotalRecords", SqlDbType.Int, 4)

        dsData = objConnect.ExecuteDataSet(objCommand)
        ' The output parameter is read only after the command has run.
        intTotalRecords = objConnect.GetParameterValue(objCommand, "TotalRecords")

        dgAssets.DataSource = dsData.Tables(0).DefaultView
        dgAssets.DataBind()

        dsData.Dispose()
        dsData = Nothing
        objConnect = Nothing

        ' Each header link passes its own column number, except the current sort column, which
        ' passes the negated current order so that a second click flips direction. Example: order
        ' 3 makes column 3 pass -3; the next round makes it pass 3. Order 0 matches no column.
        For x = 1 To 10
            If (x = Math.Abs(intOrderByID)) Then
                y = intOrderByID * -1
            Else
                y = x
            End If

            intSortIDs(x) = y
        Next

        dgAssets.Columns(1).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intSortIDs(1).ToString & ");' title='Click to sort'>Asset ID</a>")
        dgAssets.Columns(2).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intSortIDs(2).ToString & ");' title='Click to sort'>Type</a>")
        dgAssets.Columns(3).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intSortIDs(3).ToString & ");' title='Click to sort'>Model</a>")
        dgAssets.Columns(4).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intSortIDs(4).ToString & ");' title='Click to sort'>Computer Name</a>")
        dgAssets.Columns(5).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intSortIDs(5).ToString & ");' title='Click to sort'>Serial No.</a>")
        dgAssets.Columns(6).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intSortIDs(6).ToString & ");' title='Click to sort'>Assigned To</a>")
        ' Columns 7 to 9 take their header text from the configured system labels instead of fixed
        ' text.
        dgAssets.Columns(7).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intSortIDs(7).ToString & ");' title='Click to sort'>" & oGlobalSettings.SysLabels.Item("SysLabel28") & "</a>")
        dgAssets.Columns(8).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intSortIDs(8).ToString & ");' title='Click to sort'>" & oGlobalSettings.SysLabels.Item("SysLabel29") & "</a>")
        dgAssets.Columns(9).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intSortIDs(9).ToString & ");' title='Click to sort'>" & oGlobalSettings.SysLabels.Item("SysLabel30") & "</a>")
        dgAssets.Columns(10).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intSortIDs(10).ToString & ");' title='Click to sort'>Status</a>")
    End Sub

    ''' <summary>
    ''' Only data rows (item and alternating item) get the client-side click and double-click
    ''' handlers, each given the row's AssetID. Header, footer and other rows are left as they are.
    ''' </summary>
    Sub CheckAsset(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
        If (objArgs.Item.ItemType = ListItemType.Item) Or (objArgs.Item.ItemType = ListItemType.AlternatingItem) Then
            Dim drv As DataRowView = objArgs.Item.DataItem
            Dim intNoteTotal As Integer
            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & objArgs.Item.DataItem("AssetID") & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & objArgs.Item.DataItem("AssetID") & "');"
        End If
    End Sub

End Class
