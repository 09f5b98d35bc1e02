' Serves an asset search page. On the first load it fills the filter lists (status, search field,
' asset type, search mode) and hides the grid. On each postback it reads those filters and the
' paging and sort state kept in hidden inputs (txtOrderByID, lstPageNum, txtMaxPages, txtDir). It
' then builds a LIKE filter from the keywords over the column names in strSearchAreas and has
' sp_VersaAsset_Search_By_Page return one page into dgAssets. Page_Load must fill strSearchAreas
' before Set_SearchWithin or Asset_Search_By_Page reads it. SetPaging depends on the page fields
' set just before it is called. CheckAsset adds the client click handlers and the parent/child
' markers to each bound data row.
Imports System
Imports System.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.Common
Partial Class VersaAsset_search
    Inherits System.Web.UI.Page

#Region "Local Variable Declarations"

    ''' <summary>
    ''' Scratch SQL text; only Set_Status uses it.
    ''' </summary>
    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Filled from VersaAssetsDSN in Page_Load; every query of this page and
    ''' oSystemTools/oSystemWebTools use it, while the security check and oUtils1 use the main
    ''' connection string.
    ''' </summary>
    Dim strConnect As String = String.Empty

    Dim intRegion As Integer = 0

    ''' <summary>
    ''' Set to -1 when the security check fails, just before the redirect.
    ''' </summary>
    Dim intReqUserID As Integer = 0

    ''' <summary>
    ''' From ?dmode; only the value 1 keeps grid column 16 visible.
    ''' </summary>
    Dim intDMode As Integer = 0

    ''' <summary>
    ''' Paging state for one request: intMaxPages comes from the previous response's txtMaxPages,
    ''' intPageNum starts at 1, intDirection is the step posted in txtDir, intTotalRecords is filled
    ''' by the search.
    ''' </summary>
    Dim intMaxPages As Integer = 0
    Dim intPageSize As Integer = 0
    Dim intPageNum As Integer = 1
    Dim intTotalRecords As Integer = 0
    Dim intDirection As Integer = 0

    Public oUtils1 As New utils1
    ''' <summary>
    ''' Rows 1 to 19 are used (row 0 and column 0 stay empty): column 1 is the label shown in
    ''' lstSearchWithin, column 2 the database column searched; the list item's value is the row
    ''' number.
    ''' </summary>
    Dim strSearchAreas(19, 2) As String
#End Region

    Dim oSecurityCheck As New SecurityCheck
    Dim oSystemTools As New SystemTools
    Dim oSystemWebTools As New SystemWebTools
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

    ''' <summary>
    ''' Runs the license and security checks, fills the search area table, then either prepares an
    ''' empty form (first load) or runs the search for the posted filters and page (postback).
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim intNewOrderByID As Integer = 0
        Dim intStatusID As Integer = 0

        Dim intSearchWithin As Integer = 0
        Dim intAssetTypeID As Integer = 0

        Dim strDateField As String = String.Empty

        Dim strFilterCriteria As String = String.Empty
        Dim strUsedKeywords As String = String.Empty

        Dim blnEnableMSSMS As Boolean = False

        ' get the connection string from the global settings
        strConnect = oGlobalSettings.VersaAssetsDSN
        intRegion = oGlobalSettings.Region
        ' The security check and oUtils1 use the main database, whereas strConnect points at the
        ' assets database.
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString

        Dim blnCanModuleBeUsed = False
        Dim objLicense = New ApplicationLicense With {.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString}
        ' Module 5 counts as usable only when the license key check passes and CheckModule(5)
        ' confirms it.
        If objLicense.CheckLicenseKey(strKey:="") Then
            blnCanModuleBeUsed = objLicense.CheckModule(5)
        End If
        objLicense = Nothing
        ' Response.Redirect ends the response by default, so nothing below runs for an unlicensed
        ' module.
        If blnCanModuleBeUsed = False Then Response.Redirect("../../LicenseRestriction.aspx?moduleid=5")

        intSearchWithin = oGlobalSettings.AssetSearchWithin

        blnEnableMSSMS = False
        If oGlobalSettings.EnableMSSMS = True Then
            blnEnableMSSMS = True
        End If
        intPageSize = 10
        intPageSize = oGlobalSettings.PageSize
        ' Clamps the configured page size to 1..200: 0 becomes 10, 500 becomes 200.
        If intPageSize < 1 Then
            intPageSize = 10
        End If
        If intPageSize > 200 Then
            intPageSize = 200
        End If

        ' Screen search areas (text to display on screen first):
        strSearchAreas(1, 1) = "Asset #"
        strSearchAreas(2, 1) = "Asset ID"
        strSearchAreas(3, 1) = "Asset Tag"
        strSearchAreas(4, 1) = "Location"
        strSearchAreas(5, 1) = "Model"
        strSearchAreas(6, 1) = "Serial No."
        strSearchAreas(7, 1) = "Assigned To Company"
        strSearchAreas(8, 1) = "Assigned To Position"
        strSearchAreas(9, 1) = "Assigned To First Name"
        strSearchAreas(10, 1) = "Assigned To Surname"
        ' The same three system labels head grid columns 12 to 14 in Asset_Search_By_Page.
        strSearchAreas(11, 1) = "Assigned To " & CStr(oGlobalSettings.SysLabels("SysLabel28"))
        strSearchAreas(12, 1) = "Assigned To " & CStr(oGlobalSettings.SysLabels("SysLabel29"))
        strSearchAreas(13, 1) = "Assigned To " & CStr(oGlobalSettings.SysLabels("SysLabel30"))
        strSearchAreas(14, 1) = "Assigned To Phone"
        strSearchAreas(15, 1) = "Assigned To Ext"
        strSearchAreas(16, 1) = "Assigned To Fax"
        strSearchAreas(17, 1) = "Assigned To Mobile"
        strSearchAreas(18, 1) = "Assigned To Email"
        strSearchAreas(19, 1) = "Computer Name"

        ' Screen search areas (fields to search - DB FIELD NAMES):
        strSearchAreas(1, 2) = "tbl_VersaAssets.AssetID"
        strSearchAreas(2, 2) = "tbl_VersaAssets.AssetDisplayID"
        strSearchAreas(3, 2) = "tbl_VersaAssets.AssetTag"
        strSearchAreas(4, 2) = "tbl_VersaAssets.Location"
        strSearchAreas(5, 2) = "tbl_VersaAssets.Model"
        strSearchAreas(6, 2) = "tbl_VersaAssets.SerialNumber"
        strSearchAreas(7, 2) = "tbl_VersaAssets.Company"
        strSearchAreas(8, 2) = "tbl_VersaAssets.JobTitle"
        strSearchAreas(9, 2) = "tbl_VersaAssets.FirstName"
        strSearchAreas(10, 2) = "tbl_VersaAssets.Surname"
        strSearchAreas(11, 2) = "tbl_VersaAssets.BOrg1"
        strSearchAreas(12, 2) = "tbl_VersaAssets.BOrg2"
        strSearchAreas(13, 2) = "tbl_VersaAssets.BLocation"
        strSearchAreas(14, 2) = "tbl_VersaAssets.BPhone"
        strSearchAreas(15, 2) = "tbl_VersaAssets.BExtension"
        strSearchAreas(16, 2) = "tbl_VersaAssets.BFax"
        strSearchAreas(17, 2) = "tbl_VersaAssets.BMobile"
        strSearchAreas(18, 2) = "tbl_VersaAssets.BEmail"
        strSearchAreas(19, 2) = "tbl_VersaAssets.ComputerName"

        ' security checking
        ' -----------------
        If oSecurityCheck.RunCheck Then
            ' The user id is only recorded; the page does not filter on it.
            intReqUserID = oSecurityCheck.UserID
        Else
            intReqUserID = -1
            Response.Redirect("../../denied.aspx")
        End If

        ' Shows the manage-assets area only to users allowed to manage assets.
        If oSecurityCheck.UserDetails.CanManageAssets = False Then
            divManageAssets.Visible = False
        Else
            divManageAssets.Visible = True
        End If

        ' Hides both noise filter areas unless EnableMSSMS is set.
        If blnEnableMSSMS = False Then
            divNoiseFilterSpacer.Visible = False
            divNoiseFilter.Visible = False
        End If

        ' quick general tasks class
        oSystemTools.ConnectionString = strConnect
        ' The helper that fills drop-down lists queries the assets database.
        oSystemWebTools.ConnectionString = strConnect

        ' Command mode (integer)
        If IsNumeric(Request.QueryString("dmode")) Then
            ' A non-numeric or missing dmode leaves intDMode at 0.
            intDMode = CInt(Request.QueryString("dmode"))
        End If

        ' -------------------------------------
        If Not Page.IsPostBack Then
            ' -------------------------------------
            ' initial page load

            Page.DataBind()

            ' Asset Drop Down:
            oSystemWebTools.Set_DropDownListBox(lstNewAssetType, "SELECT AssetTypeID, AssetType FROM tbl_VersaAssetTypes WHERE ManagedExternally = 0 ORDER BY AssetType", "AssetTypeID", "AssetType", True, 0)

            ' ------------------------
            ' Filter parameters:

            ' Status:
            Set_Status(intStatusID)
            ' Preselects the configured default search field; 0 or a value with no matching item
            ' leaves "All Fields" selected.
            Set_SearchWithin(intSearchWithin)
            ' The asset type list offers a different set of types depending on EnableMSSMS.
            Set_AssetType(intAssetTypeID, blnEnableMSSMS)

            ' Passing 0 selects nothing, so the first item ("Any Words") is the default.
            Set_SearchUsing(0)

            ' Seeds the hidden state the first postback reads: no sort column, page 1, one page.
            intNewOrderByID = 0
            txtOrderByID.Value = intNewOrderByID.ToString
            lstPageNum.Value = "1"
            txtMaxPages.Value = "1"
            ' Grid and pager stay hidden until a search has run.
            tblPager.Visible = False
            dgAssets.Visible = False
            divAssets.Visible = False

        Else
            ' -------------------------------------
            ' a postback (user clicked something)
            ' -------------------------------------

            ' Note:
            '   If lstStatus is changed the page is submitted. Therefore we need to handle
            '   when this happens differently.

            intNewOrderByID = CInt(txtOrderByID.Value)

            ' Value 101 is "Doesn't Matter", and it is sent to the search as it is.
            intStatusID = CInt(lstStatus.SelectedItem.Value)

            intSearchWithin = CInt(lstSearchWithin.SelectedItem.Value)
            intAssetTypeID = CInt(lstAssetType.SelectedItem.Value)

            ' Page count from the previous response; it bounds the page number below.
            intMaxPages = CInt(txtMaxPages.Value)

            ' An unreadable page number falls back to page 1.
            If IsNumeric(lstPageNum.Value) Then
                intPageNum = CInt(lstPageNum.Value)
            Else
                intPageNum = 1
            End If
            ' txtDir is the step to apply this time; it is reset to "0" further down, so a step is
            ' applied once.
            If IsNumeric(txtDir.Value) Then
                intDirection = CInt(txtDir.Value)
            End If

            ' Example: page 3 with step -1 gives 2; page 1 with step -1 gives 0, which is clamped
            ' back to 1.
            intPageNum = intPageNum + intDirection
            ' Sanity checking to make sure we don't try and page past
            ' the last page or before the first page:
            If intPageNum < 1 Then
                intPageNum = 1
            End If
            ' The clamp uses the previous page count, so a new, smaller result set can still be
            ' asked for a page beyond its end.
            If intPageNum > intMaxPages Then
                intPageNum = intMaxPages
            End If

            ' search keywords (and store it incase we need to recall it)
            strUsedKeywords = txtKeywords.Text
            txtKeywords.Text = strUsedKeywords

            ' ----------------------------------------------------------
            ' Possible WHERE clause options depend on dropdown option:
            ' ----------------------------------------------------------
            Asset_Search_By_Page(strUsedKeywords, intSearchWithin, intStatusID, intAssetTypeID, intNewOrderByID, intPageNum, intPageSize, intTotalRecords)
            ' intTotalRecords was set by reference inside Asset_Search_By_Page.
            lblPageNum.Text = intPageNum.ToString
            ' "/" on two Integers gives a Double: 25 records at 10 per page is 2.5, so Ceiling
            ' gives 3; 0 records give 0 pages.
            intMaxPages = CInt(Math.Ceiling(intTotalRecords / intPageSize))
            lblNumPages.Text = intMaxPages.ToString
            lblNumRecords.Text = intTotalRecords.ToString

            ' Must follow the line above, since SetPaging reads intMaxPages and intPageNum.
            SetPaging()

            ' Update the online values:
            lstPageNum.Value = intPageNum.ToString
            ' These values are what the next postback reads back.
            txtMaxPages.Value = intMaxPages.ToString
            txtDir.Value = "0"

            ' With no records, txtMaxPages is forced to "1". Otherwise a page count of 0 would
            ' clamp the next page number to 0 (1 > 0).
            If intTotalRecords = 0 Then
                ltSysMsg.Text = "<br>&nbsp;<b>No Records To Display</b>"
                txtMaxPages.Value = "1"
                tblPager.Visible = False
                dgAssets.Visible = False
                divAssets.Visible = False
            Else
                ltSysMsg.Text = ""
                tblPager.Visible = True
                dgAssets.Visible = True
                divAssets.Visible = True
            End If

            ' A second DataBind, after the grid and the lists have been filled for this request.
            Page.DataBind()

        End If ' Not (Page.IsPostBack)

    End Sub

    ''' <summary>
    ''' Rebuilds the page selector as options 1..intMaxPages and selects the current page; with no
    ''' pages it holds a single "1".
    ''' </summary>
    Sub SetPaging()
        Dim intCount As Integer

        lstPageNum.Items.Clear()
        intCount = 1
        If intMaxPages > 0 Then
            For intCount = 1 To intMaxPages
                lstPageNum.Items.Add(New ListItem(CStr(intCount), CStr(intCount)))
                If intPageNum = intCount Then
                    ' Items are 0-based and only the first intCount have been added, so page n
                    ' sits at index n - 1.
                    lstPageNum.Items.Item(intCount - 1).Selected = True
                End If
            Next
        Else
            ' Fall back:
            lstPageNum.Items.Add(New ListItem("1", "1"))
        End If
    End Sub

    ''' <summary>
    ''' Fills lstStatus from tbl_VersaAssetStatus and adds "Doesn't Matter" (value 101) on top; it
    ''' then selects intListValue if some item has that value. The return value is always True.
    ''' </summary>
    Function Set_Status(ByVal intListValue As Integer) As Boolean
        Dim intCount As Integer = 0

        Dim DB As New SqlDatabase(strConnect)
        Dim ds As New DataSet()
        strSQL = "Select AssetStatusID, AssetStatus From tbl_VersaAssetStatus Order By AssetStatus"
        ds = DB.ExecuteDataSet(CommandType.Text, strSQL)

        lstStatus.DataSource = ds.Tables(0).DefaultView
        lstStatus.DataValueField = "AssetStatusID"
        lstStatus.DataTextField = "AssetStatus"
        lstStatus.DataBind()
        ' Inserted after DataBind, which rebuilds the items from the data source and would drop an
        ' earlier insert.
        lstStatus.Items.Insert(0, New ListItem("Doesn't Matter", "101"))

        If intListValue <> 0 Then
            ' FindByValue gives Nothing when no item matches, and IndexOf then returns -1, so the
            ' current selection is left as it is.
            intCount = lstStatus.Items.IndexOf(lstStatus.Items.FindByValue(intListValue.ToString))
            If intCount <> -1 Then
                lstStatus.SelectedIndex = intCount
            End If
        End If
        ds.Dispose()
        ds = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Lists every labelled search area with its row number as value, then "All Fields" (0) on top.
    ''' UBound of the 2-D array is the first dimension's bound, 19.
    ''' </summary>
    Function Set_SearchWithin(ByVal intListValue As Integer) As Boolean
        Dim intCount As Integer = 0
        Dim intUBound As Integer = UBound(strSearchAreas)

        For intCount = 1 To intUBound
            If strSearchAreas(intCount, 1) <> "" Then
                lstSearchWithin.Items.Add(New ListItem(strSearchAreas(intCount, 1), intCount.ToString))
            End If
        Next
        ' The items are added by hand with no DataSource, so they survive only if DataBind leaves
        ' an unbound list's items alone.
        lstSearchWithin.DataBind()
        ' 0 makes Asset_Search_By_Page search all 19 columns.
        lstSearchWithin.Items.Insert(0, New ListItem("All Fields", "0"))

        If intListValue <> 0 Then
            intCount = lstSearchWithin.Items.IndexOf(lstSearchWithin.Items.FindByValue(intListValue.ToString))
            If intCount <> -1 Then
                lstSearchWithin.SelectedIndex = intCount
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Fills lstAssetType with the asset types whose module types fit the MSSMS setting and adds
    ''' "Doesn't Matter" (0) on top. The 0 reaches the search as ReqAssetTypeID 0.
    ''' </summary>
    Function Set_AssetType(ByVal intListValue As Integer, ByVal blnEnableMSSMS As Boolean) As Boolean
        Dim intCount As Integer = 0

        If blnEnableMSSMS = True Then
            oSystemWebTools.Set_DropDownListBox(lstAssetType, "SELECT AssetTypeID, AssetType FROM tbl_VersaAssetTypes WHERE ModuleTypeID IN (1,2,3,4,5,6) ORDER BY AssetType", "AssetTypeID", "AssetType", False, 0)
        Else
            oSystemWebTools.Set_DropDownListBox(lstAssetType, "SELECT AssetTypeID, AssetType FROM tbl_VersaAssetTypes WHERE ModuleTypeID NOT IN (1,5) ORDER BY AssetType", "AssetTypeID", "AssetType", False, 0)
        End If

        lstAssetType.DataBind()
        lstAssetType.Items.Insert(0, New ListItem("Doesn't Matter", "0"))

        If intListValue <> 0 Then
            intCount = lstAssetType.Items.IndexOf(lstAssetType.Items.FindByValue(intListValue.ToString))
            If intCount <> -1 Then
                lstAssetType.SelectedIndex = intCount
            End If
        End If
        Return True
    End Function

    Function Set_DateFields(ByVal intListValue As Integer) As Boolean
        Dim intCount As Integer = 0

        lstDateField.Items.Add(New ListItem("Logged Date", "1"))
        lstDateField.Items.Add(New ListItem("Due Date", "2"))
        lstDateField.Items.Add(New ListItem("Est Solution Date", "3"))
        lstDateField.Items.Add(New ListItem("Closed Date", "4"))

        lstDateField.DataBind()

        If intListValue <> 0 Then
            intCount = lstDateField.Items.IndexOf(lstDateField.Items.FindByValue(intListValue.ToString))
            If intCount <> -1 Then
                lstDateField.SelectedIndex = intCount
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Offers the two modes read back by Asset_Search_By_Page: 1 splits the keywords into words, 2
    ''' searches the text as one phrase.
    ''' </summary>
    Function Set_SearchUsing(ByVal intListValue As Integer) As Boolean
        Dim intCount As Integer = 0

        lstSearchUsing.Items.Add(New ListItem("Any Words", "1"))
        lstSearchUsing.Items.Add(New ListItem("Exact Phrase", "2"))
        lstSearchUsing.DataBind()
        If intListValue <> 0 Then
            intCount = lstSearchUsing.Items.IndexOf(lstSearchUsing.Items.FindByValue(intListValue.ToString))
            If intCount <> -1 Then
                lstSearchUsing.SelectedIndex = intCount
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Builds the filter text, calls the paging stored procedure, and binds the page of rows to
    ''' dgAssets. It returns the total match count through intTotalRecords and rewrites the sortable
    ''' column headers for the current sort.
    ''' </summary>
    Function Asset_Search_By_Page(ByVal strKeywords As String, ByVal intSearchWithin As Integer, ByVal intAssetStatusID As Integer, ByVal intAssetTypeID As Integer, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean

        ' Indexes 1 to 11 hold the sort value that each sortable header sends back.
        Dim intColNames(11) As Integer
        Dim intCount As Integer = 0
        Dim intArrayPos As Integer = 0
        Dim intArrayFieldNum As Integer = 0
        Dim intDir As Integer = 0
        Dim strThisCol As String = String.Empty
        Dim strFilterCriteria As String = String.Empty
        Dim strOrder As String = String.Empty
        Dim strBuild As String = String.Empty
        Dim strSearchWords() As String
        Dim blnAnyWords As Boolean = False
        Dim intMaxWords As Integer = 0
        Dim intMaxAreas As Integer = 0
        Dim intSortOrder As Integer = 0

        ' Doubling single quotes keeps a keyword like O'Neil inside the quoted LIKE literal as
        ' O''Neil.
        strKeywords = Replace(strKeywords, "'", "''")

        ' Any value other than 2 counts as "Any Words".
        Select Case CInt(lstSearchUsing.SelectedItem.Value)
            Case 1
                blnAnyWords = True
            Case 2
                blnAnyWords = False
            Case Else
                blnAnyWords = True
        End Select

        If blnAnyWords Then
            ' Splits on spaces and drops empty pieces: "disk  drive" gives {"disk","drive"}, so
            ' intMaxWords is 1.
            strSearchWords = Array.FindAll(Split(strKeywords, " "), Function(strWord As String) strWord <> "")
            ' Blank keywords leave one empty word, which makes each term LIKE '%%'.
            If strSearchWords.Length = 0 Then strSearchWords = New String() {""}
            intMaxWords = UBound(strSearchWords)
        Else
            intMaxWords = 0
            ReDim strSearchWords(0)
            strSearchWords(0) = strKeywords
        End If

        strFilterCriteria = ""
        ' 0 means all areas (rows 1 to 19); any other value means just that one row.
        If intSearchWithin = 0 Then
            intMaxAreas = UBound(strSearchAreas)
        Else
            intMaxAreas = 1
        End If
        For intArrayPos = 1 To intMaxAreas
            ' With a single area, the row comes from the user's choice rather than the loop
            ' counter.
            If intMaxAreas = 1 Then
                intArrayFieldNum = intSearchWithin
            Else
                intArrayFieldNum = intArrayPos
            End If
            For intCount = 0 To intMaxWords
                ' Example: Serial No. (6) with "ab cd" gives "tbl_VersaAssets.SerialNumber Like
                ' '%ab%' Or tbl_VersaAssets.SerialNumber Like '%cd%'".
                strFilterCriteria = strFilterCriteria & strSearchAreas(intArrayFieldNum, 2) & " Like '%" & strSearchWords(intCount) & "%'"
                ' " Or " goes between words, never after the last one and never when there is a
                ' single word.
                If intCount <> intMaxWords And intMaxWords <> 0 Then
                    strFilterCriteria = strFilterCriteria & " Or "
                End If
            Next
            ' Joins the areas with " Or " as well, so with all fields and one word the filter has
            ' 19 terms.
            If intArrayPos <> intMaxAreas And intMaxAreas <> 1 Then
                strFilterCriteria = strFilterCriteria & " Or "
            End If
        Next

        ' ----------------------------
        ' Get the required recordset
        ' ----------------------------

        Dim db As New SqlDatabase(strConnect)
        Dim cmd As DbCommand
        Dim ds As DataSet

        cmd = db.GetStoredProcCommand("sp_VersaAsset_Search_By_Page")

        db.AddInParameter(cmd, "Filter", SqlDbType.NVarChar, strFilterCriteria)
        ' A status of 0 is sent as 100.
        If intAssetStatusID <> 0 Then
            db.AddInParameter(cmd, "ReqStatusID", SqlDbType.Int, intAssetStatusID)
        Else
            db.AddInParameter(cmd, "ReqStatusID", SqlDbType.Int, 100)
        End If
        db.AddInParameter(cmd, "ReqAssetTypeID", SqlDbType.Int, intAssetTypeID)
        ' The sign of intOrderByID carries the direction: 4 sends SortBy 4 with SortOrder 1; -4 or
        ' 0 sends SortOrder 0.
        db.AddInParameter(cmd, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))
        If intOrderByID > 0 Then
            intSortOrder = 1
            db.AddInParameter(cmd, "SortOrder", SqlDbType.Int, intSortOrder)
        Else
            intSortOrder = 0
            db.AddInParameter(cmd, "SortOrder", SqlDbType.Int, intSortOrder)
        End If
        db.AddInParameter(cmd, "CurrentPage", SqlDbType.Int, intPageNum)
        db.AddInParameter(cmd, "PageSize", SqlDbType.Int, intPageSize)
        db.AddOutParameter(cmd, "TotalRecords", SqlDbType.Int, 4)

        ds = db.ExecuteDataSet(cmd)
        ' The output parameter can be read only once the command has run.
        intTotalRecords = CInt(db.GetParameterValue(cmd, "TotalRecords"))

        ' Binding to a DataView is what makes each row a DataRowView in CheckAsset.
        dgAssets.DataSource = ds.Tables(0).DefaultView

        dgAssets.DataBind()

        ds.Dispose()
        ds = Nothing

        cmd.Dispose()
        cmd = Nothing
        db = Nothing

        ' The sorted column's header sends the negated current value, so clicking it again
        ' reverses the order, and other headers send their own number. With intOrderByID 4, header
        ' 4 sends -4; with -4, it sends 4.
        For intCount = 1 To 11
            If intCount = Math.Abs(intOrderByID) Then
                ' Reverse the sort
                intDir = intOrderByID * -1
            Else
                intDir = intCount
            End If
            intColNames(intCount) = intDir
        Next

        ' Columns 2 and 3 are the cells CheckAsset colours for child and parent assets.
        dgAssets.Columns(1).HeaderText = ""
        dgAssets.Columns(2).HeaderText = ""
        dgAssets.Columns(3).HeaderText = ""

        ' Sort numbers 1 to 11 belong to columns 5 to 15; "Asset #" has no sort link.
        dgAssets.Columns(4).HeaderText = "Asset #"
        dgAssets.Columns(5).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColNames(1).ToString & ");' title='Click to sort'>Asset ID</a>")
        dgAssets.Columns(6).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColNames(2).ToString & ");' title='Click to sort'>Asset Tag</a>")
        dgAssets.Columns(7).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColNames(3).ToString & ");' title='Click to sort'>Type</a>")
        dgAssets.Columns(8).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColNames(4).ToString & ");' title='Click to sort'>Model</a>")
        dgAssets.Columns(9).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColNames(5).ToString & ");' title='Click to sort'>Computer Name</a>")
        dgAssets.Columns(10).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColNames(6).ToString & ");' title='Click to sort'>Serial No.</a>")
        dgAssets.Columns(11).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColNames(7).ToString & ");' title='Click to sort'>Assigned To</a>")
        dgAssets.Columns(12).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColNames(8).ToString & ");' title='Click to sort'>" & CStr(oGlobalSettings.SysLabels("SysLabel28")) & "</a>")
        dgAssets.Columns(13).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColNames(9).ToString & ");' title='Click to sort'>" & CStr(oGlobalSettings.SysLabels("SysLabel29")) & "</a>")
        dgAssets.Columns(14).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColNames(10).ToString & ");' title='Click to sort'>" & CStr(oGlobalSettings.SysLabels("SysLabel30")) & "</a>")
        dgAssets.Columns(15).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intColNames(11).ToString & ");' title='Click to sort'>Status</a>")

        ' Column 16 stays visible only in dmode 1.
        If intDMode <> 1 Then
            dgAssets.Columns(16).Visible = False
        End If

        Return True
    End Function

    ''' <summary>
    ''' For each data row (headers and footers are skipped), adds client click and double-click
    ''' calls carrying the AssetID and colours the child/parent cells. It also either hides the
    ''' clone image or gives it a clone call.
    ''' </summary>
    Sub CheckAsset(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)

        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            Dim drAsset As DataRowView
            ' The grid is bound to a DataView, so each item's DataItem is a DataRowView.
            drAsset = CType(objArgs.Item.DataItem, DataRowView)

            ' Simulate a row "onclick" event to call a function, passing it the Asset ID
            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & objArgs.Item.DataItem("AssetID") & "');"
            ' Both handlers receive the AssetID as a quoted string.
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & objArgs.Item.DataItem("AssetID") & "');"

            Dim imgClone As HtmlImage = CType(objArgs.Item.FindControl("imgClone"), HtmlImage)

            ' Checks for DBNull first, since CInt fails on DBNull.
            If Not IsDBNull(drAsset.Item("NumChildAssets")) Then
                If CInt(drAsset.Item("NumChildAssets")) > 0 Then
                    objArgs.Item.Cells(2).BackColor = System.Drawing.Color.Red
                    ' The tooltip carries the count, e.g. "Has Children (3)".
                    objArgs.Item.Cells(2).Attributes.Add("Title", "Has Children (" & CStr(drAsset.Item("NumChildAssets")) & ")")
                End If
            End If

            ' A positive AssetPID marks the row as having a parent.
            If Not IsDBNull(drAsset.Item("AssetPID")) Then
                If CInt(drAsset.Item("AssetPID")) > 0 Then
                    objArgs.Item.Cells(3).BackColor = System.Drawing.Color.Green
                    objArgs.Item.Cells(3).Attributes.Add("Title", "Has Parent")
                End If
            End If

            ' only show clone image if asset type valid
            Dim intAssetTypeID As Integer = CInt(drAsset.Item("AssetTypeID"))
            ' Asset types -31, -32 and -33 get no clone image; any other type gets a cmdCloneAsset
            ' call with the asset's id.
            If intAssetTypeID = -31 Or intAssetTypeID = -32 Or intAssetTypeID = -33 Then
                imgClone.Visible = False
            Else
                imgClone.Attributes.Add("onclick", "cmdCloneAsset('" & CInt(drAsset.Item("AssetID")).ToString & "');")
            End If
        End If

    End Sub

End Class
