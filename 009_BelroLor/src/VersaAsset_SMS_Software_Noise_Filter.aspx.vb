' Serves a paged search over assets for assigning software noise filters. Page_Load checks access
' and reads settings; on the first request it fills the search lists and hides the results, and on
' later postbacks it runs Search when the hidden update flag is "0". Search turns the hidden
' paging fields into a page number, loads the noise filter types and calls
' SMS_Software_Noise_Filter_Search_By_Page, which builds a LIKE filter, runs a paging stored
' procedure and binds dgFilter. CheckSoftware fills each bound row's dropdown from the shared
' filter dataset, and UpdateFilter stores a row's chosen filter and searches again. Paging state
' lasts between requests only in the hidden fields lstPageNum, txtMaxPages and txtDir.
Option Explicit On

Imports Microsoft.VisualBasic.CallType
Imports System
Imports System.DBNull
Imports System.String
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices.Marshal
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.Web
Imports AlreRen.belroLor.Library
Imports System.Web.Mail
Imports Microsoft.Exchange
Public Class VersaAsset_SMS_Software_Noise_Filter
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    Public Sub New()
        MyBase.New()
    End Sub

    'Required by the Web Form Designer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    'Declare variables
    Dim strSQL As String
    ''' <summary>
    ''' Search fills this before the grid is bound, and CheckSoftware reads it for every data row.
    ''' It is created fresh with each page object, so it is empty unless Search has run in the
    ''' current request.
    ''' </summary>
    Dim objNoiseFilterDataSet As DataSet = New DataSet
    Dim strConnectionString As String = ""
    Dim intRegion As Int32 = 0
    Dim intMaxPages As Int32 = 0
    ''' <summary>
    ''' Taken from the global settings in Page_Load and kept within 1 to 200. For example, a setting
    ''' of 0 gives 10 rows a page and 500 gives 200.
    ''' </summary>
    Dim intPageSize As Int32
    Dim intPageNum As Int32 = 1
    Dim intTotalRecords As Int32 = 0
    ''' <summary>
    ''' Page offset read from the hidden txtDir field and added to the current page number in
    ''' Search, which then sets txtDir back to "0".
    ''' </summary>
    Dim intDirection As Int32
    Public oUtils1 As utils1 = New AlreRen.belroLor.Library.utils1
    ''' <summary>
    ''' Only indexes 1 and 2 are used. Column 1 holds the label shown in lstSearchWithin, column 2
    ''' the SQL column the keywords are matched against, and the row index becomes the list value.
    ''' </summary>
    Dim strSearchAreas(2, 2) As String
    Dim oSecurityCheck As SecurityCheck = New SecurityCheck
    Dim oSystemTools As AlreRen.belroLor.Library.SystemTools = New AlreRen.belroLor.Library.SystemTools
    Dim oSystemWebTools As SystemWebTools = New SystemWebTools
    Public oGlobalSettings As AlreRen.belroLor.Library.GlobalSettings = New AlreRen.belroLor.Library.GlobalSettings

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim bPostBack As Boolean = Me.Page.IsPostBack

        'Code that runs on page load
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        ' Response.Redirect ends the response by default, so the rest of the load does not run for
        ' a denied user.
        If Not oSecurityCheck.RunCheck Then
            Response.Redirect("../../denied.aspx")
        End If
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString

        strConnectionString = oGlobalSettings.VersaAssetsDSN
        intRegion = oGlobalSettings.Region

        'Set page size
        intPageSize = 10
        intPageSize = oGlobalSettings.PageSize
        If intPageSize < 1 Then intPageSize = 10
        If intPageSize > 200 Then intPageSize = 200

        ' Set up structures to define search areas
        strSearchAreas(1, 1) = "Asset ID"
        strSearchAreas(2, 1) = "Asset Display ID"
        strSearchAreas(1, 2) = "tbl_VersaAssets.AssetID"
        strSearchAreas(2, 2) = "tbl_VersaAssets.AssetDisplayID"

        ' Set up system tools
        oSystemTools.ConnectionString = strConnectionString
        oSystemWebTools.ConnectionString = strConnectionString

        ' The Set_ functions append to their lists without clearing them, so calling them on every
        ' request would duplicate the entries.
        If Not bPostBack Then
            'Bind page
            Me.Page.DataBind()

            'Clear controls
            Set_SearchWithin(1)
            ' Zero makes no explicit choice, so each list keeps its first entry selected: "Any
            ' Words" and "Doesn't Matter".
            Set_SearchUsing(0)
            Set_NoiseFilter(0)
            txtOrderByID.Value = "0"

            'Set paging defaults
            lstPageNum.Value = "1"
            ' These seed the hidden paging state that Search reads on the next postback.
            txtMaxPages.Value = "1"

            tblPager.Visible = False    ' Hide pager
            dgFilter.Visible = False    ' Hide results

        Else
            'Check for updates
            If txtUpdate.Value = "0" Then
                'Run search
                Search()
            End If

            'Reset update flag
            txtUpdate.Value = "1"
            ' The search runs only when the client posts txtUpdate as "0". The flag then goes back
            ' to "1", so other postbacks leave the results as they are unless a handler such as
            ' UpdateFilter searches itself.
            Me.Page.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Reads the criteria and paging state from the controls, fetches one page, then writes the new
    ''' page number, page count and visibility back into the labels and hidden fields. It returns
    ''' True in every case.
    ''' </summary>
    Function [Search]() As Boolean
        Dim intOrderByID As Int32
        Dim intSearchWithin As Int32
        Dim intNoiseFilter As Int32
        Dim strKeywords As String

        intOrderByID = CInt(txtOrderByID.Value)
        intSearchWithin = CInt(lstSearchWithin.SelectedItem.Value)
        intNoiseFilter = CInt(lstNoiseFilter.SelectedItem.Value)
        ' This is the page count from the previous search, so the bound check below uses that
        ' count, not the new total.
        intMaxPages = CInt(txtMaxPages.Value)

        If IsNumeric(lstPageNum.Value) Then
            intPageNum = CInt(lstPageNum.Value)
        Else
            intPageNum = 1
        End If

        If IsNumeric(txtDir.Value) Then
            intDirection = CInt(txtDir.Value)
        End If

        ' Example: page 3 with txtDir -1 gives page 2, and page 3 with txtDir 5 and 4 pages is
        ' clamped to 4.
        intPageNum = intPageNum + intDirection

        ' Check page bounds
        If intPageNum < 1 Then intPageNum = 1
        If intPageNum > intMaxPages Then intPageNum = intMaxPages

        strKeywords = txtKeywords.Text
        txtKeywords.Text = strKeywords

        ' Get dataset of Available Noise Filters
        objNoiseFilterDataSet = Get_AvailableNoiseFilters()

        ' Fetch a page of records
        SMS_Software_Noise_Filter_Search_By_Page(strKeywords, intSearchWithin, intNoiseFilter, intOrderByID, intPageNum, intPageSize, intTotalRecords)

        ' Set up page vars
        lblPageNum.Text = intPageNum.ToString
        ' Example: 23 records at 10 per page gives Ceiling(2.3) = 3 pages, and zero records gives
        ' 0 pages.
        intMaxPages = CInt(System.Math.Ceiling(intTotalRecords / intPageSize))
        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString

        ' Show current page in list box
        Call SetPaging()

        ' Set up hidden vars
        lstPageNum.Value = intPageNum.ToString
        txtMaxPages.Value = intMaxPages.ToString
        txtDir.Value = "0"

        ' Display a message if there are no records to display
        If intTotalRecords = 0 Then
            ltSysMsg.Text = "<br>&nbsp;<b>No Records To Display</b>"
            ' Forced to 1 so that the next search's bound check cannot clamp the page number down
            ' to 0.
            txtMaxPages.Value = "1"
            tblPager.Visible = False
            dgFilter.Visible = False
        Else
            ltSysMsg.Text = ""
            tblPager.Visible = True
            dgFilter.Visible = True
        End If

        Return True
    End Function

    ''' <summary>
    ''' Rebuilds lstPageNum with one entry per page, using the page number as both text and value,
    ''' and selects intPageNum. List indexes start at 0, hence intCount - 1. With no pages it offers
    ''' a single page 1.
    ''' </summary>
    Sub SetPaging()

        'Clear list boxes
        lstPageNum.Items.Clear()
        Dim intCount As Integer = 1

        'Set page list -------------------------------------------------------------------------------------
        If intMaxPages > 0 Then
            For intCount = 1 To intMaxPages
                lstPageNum.Items.Add(New ListItem(intCount, intCount))
                If intPageNum = intCount Then lstPageNum.Items(intCount - 1).Selected = True
            Next
        Else
            lstPageNum.Items.Add(New ListItem("1", "1"))
        End If

    End Sub

    ''' <summary>
    ''' Lists each search area whose label is not empty, using its row index as the value, then puts
    ''' "All Fields" with value 0 at the top. A nonzero argument selects the matching entry.
    ''' </summary>
    Function Set_SearchWithin(ByVal intListValue As Int32) As Boolean

        ' Add items from searchAreas array
        Dim i As Integer
        For i = 1 To UBound(strSearchAreas, 1)
            If strSearchAreas(i, 1) <> "" Then
                lstSearchWithin.Items.Add(New ListItem(strSearchAreas(i, 1), i.ToString))
            End If
        Next
        lstSearchWithin.DataBind()

        ' Add Default: All Fields
        lstSearchWithin.Items.Insert(0, New ListItem("All Fields", "0"))

        ' Select item in list
        If intListValue <> 0 Then
            ' FindByValue returns Nothing when no item matches and IndexOf then gives -1, so an
            ' unknown value leaves the default selection in place.
            i = lstSearchWithin.Items.IndexOf(lstSearchWithin.Items.FindByValue(intListValue.ToString))
            If i <> -1 Then
                lstSearchWithin.SelectedIndex = i
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Offers "Any Words" (1) and "Exact Phrase" (2). The search falls back to any words for any
    ''' other value.
    ''' </summary>
    Function Set_SearchUsing(ByVal intListValue As Int32) As Boolean
        Dim i As Integer

        'Add items manually
        lstSearchUsing.Items.Add(New ListItem("Any Words", "1"))
        lstSearchUsing.Items.Add(New ListItem("Exact Phrase", "2"))
        lstSearchUsing.DataBind()

        'Select item in list
        If intListValue <> 0 Then
            i = lstSearchUsing.Items.IndexOf(lstSearchUsing.Items.FindByValue(intListValue.ToString))
            If i <> -1 Then
                lstSearchUsing.SelectedIndex = i
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Loads the noise filter types from the database into lstNoiseFilter and adds two fixed
    ''' choices in front of them.
    ''' </summary>
    Function Set_NoiseFilter(ByVal intListValue As Int32) As Boolean
        Dim i As Integer

        'Add items to list
        oSystemWebTools.Set_DropDownListBox(lstNoiseFilter, "SELECT NoiseFilterID, NoiseFilter FROM tbl_VersaAssetNoiseFilterTypes ORDER BY NoiseFilter", "NoiseFilterID", "NoiseFilter", False, 0)
        lstNoiseFilter.DataBind()
        lstNoiseFilter.Items.Insert(0, New ListItem("Unassigned", "-1"))
        ' Both inserts go to index 0, so "Doesn't Matter" (0) ends up first and "Unassigned" (-1)
        ' second. The search treats 0 as no filter, -1 as no assigned filter and a positive value
        ' as that filter's ID.
        lstNoiseFilter.Items.Insert(0, New ListItem("Doesn't Matter", "0"))

        'Select item in list
        If intListValue <> 0 Then
            i = lstNoiseFilter.Items.IndexOf(lstNoiseFilter.Items.FindByValue(intListValue.ToString))
            If i <> -1 Then
                lstNoiseFilter.SelectedIndex = i
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Builds a WHERE-style filter string from the keywords, search area and noise filter choice.
    ''' It passes the filter, sort and paging values to the stored procedure, binds the returned
    ''' page to dgFilter, and returns the total match count through intTotalRecords.
    ''' </summary>
    Function SMS_Software_Noise_Filter_Search_By_Page(ByVal strKeywords As String, ByVal intSearchWithin As Int32, ByVal intNoiseFilter As Int32, ByVal intOrderByID As Int32, ByVal intPageNum As Int32, ByVal intPageSize As Int32, ByRef intTotalRecords As Int32) As Boolean
        Dim intSortBy(10) As Int32
        ' Example: O'Neil becomes O''Neil, which stays inside the quoted Like pattern.
        strKeywords = Microsoft.VisualBasic.Strings.Replace(strKeywords, "'", "''")     'Do quote conversion so they work in SQL

        ' Parse search keywords
        Dim i, intCount, intField, intNewSortBy As Int32
        Dim strFilter As String
        Dim strKeywordParts() As String
        Dim bSearchAnyWords As Boolean
        Dim intUpperBound, intNumFields, intFieldMax As Integer

        ' Search by any words unless exact phrase is selected
        Select Case CInt(lstSearchUsing.SelectedItem.Value)
            Case Is = 1
                bSearchAnyWords = True
            Case Is = 2
                bSearchAnyWords = False
            Case Else
                bSearchAnyWords = True
        End Select
        ' Split keywords
        If bSearchAnyWords = True Then
            ' Repeated spaces leave empty strings, which are dropped. If nothing is left, one
            ' empty keyword remains, and Like '%%' then matches every non-null value.
            strKeywordParts = Array.FindAll(Microsoft.VisualBasic.Strings.Split(strKeywords, " "), Function(strWord As String) strWord <> "")
            If strKeywordParts.Length = 0 Then strKeywordParts = New String() {""}
            intUpperBound = UBound(strKeywordParts)
        Else
            intUpperBound = 0
            ReDim strKeywordParts(0)
            strKeywordParts(0) = strKeywords
        End If

        ' Determine which fields to search
        strFilter = ""
        ' A value of 0 means All Fields and searches both columns. Any other value searches only
        ' the column at that index.
        If intSearchWithin = 0 Then
            intNumFields = UBound(strSearchAreas, 1)
        Else
            intNumFields = 1
        End If

        ' Loop through fields, putting together sql where statement
        For intField = 1 To intNumFields
            If intNumFields = 1 Then
                intFieldMax = intSearchWithin
            Else
                intFieldMax = intField
            End If

            For intCount = 0 To intUpperBound
                ' Example: "ab cd" across all fields gives AssetID Like '%ab%' Or AssetID Like
                ' '%cd%' Or AssetDisplayID Like '%ab%' Or AssetDisplayID Like '%cd%', with each
                ' column carrying its table prefix.
                strFilter = strFilter & strSearchAreas(intFieldMax, 2) & " Like '%" & strKeywordParts(intCount) & "%'"
                If intCount <> intUpperBound And intUpperBound <> 0 Then
                    strFilter = strFilter & " Or "
                End If
            Next

            If intField <> intNumFields And intNumFields <> 1 Then
                strFilter = strFilter & " Or "
            End If
        Next

        'Filter for noise filter
        If intNoiseFilter <> 0 Then strFilter = "(" & strFilter & ")"
        ' The OR chain was wrapped in parentheses just above, so this AND condition applies to all
        ' of it.
        If intNoiseFilter = -1 Then strFilter = strFilter & " AND tbl_VersaAsset_SMS_Software_Noise.NoiseFilterID IS NULL"
        If intNoiseFilter > 0 Then strFilter = strFilter & " AND tbl_VersaAsset_SMS_Software_Noise.NoiseFilterID = " & intNoiseFilter.ToString

        Dim objSQLDatabase As SQLDatabase = New SQLDatabase(strConnectionString)
        Dim oCmd As System.Data.Common.DbCommand = objSQLDatabase.GetStoredProcCommand("sp_SMS_Software_Noise_Filter_Search_By_Page")

        objSQLDatabase.AddInParameter(oCmd, "Filter", SqlDbType.NVarChar, strFilter)
        ' The magnitude of intOrderByID picks the column, and its sign picks the direction.
        objSQLDatabase.AddInParameter(oCmd, "SortBy", SqlDbType.Int, System.Math.Abs(intOrderByID))

        ' Pass 1 for ascending, 0 for descending sort order
        If intOrderByID > 0 Then
            ' Only a positive value is ascending; zero counts as descending.
            intNewSortBy = 1
            objSQLDatabase.AddInParameter(oCmd, "SortOrder", SqlDbType.Int, intNewSortBy)
        Else
            intNewSortBy = 0
            objSQLDatabase.AddInParameter(oCmd, "SortOrder", SqlDbType.Int, intNewSortBy)
        End If

        objSQLDatabase.AddInParameter(oCmd, "CurrentPage", SqlDbType.Int, intPageNum)
        objSQLDatabase.AddInParameter(oCmd, "PageSize", SqlDbType.Int, intPageSize)
        ' The output value can be read only after ExecuteDataSet has run the command, as done
        ' below.
        objSQLDatabase.AddOutParameter(oCmd, "TotalRecords", SqlDbType.Int, 4)

        ' Run Stored Procedure
        Dim oDataSet As DataSet = objSQLDatabase.ExecuteDataSet(oCmd)
        intTotalRecords = CInt(objSQLDatabase.GetParameterValue(oCmd, "TotalRecords"))

        ' Bind data
        dgFilter.DataSource = oDataSet.Tables(0).DefaultView
        dgFilter.DataBind()

        ' Clean up variables
        oDataSet.Dispose()
        oDataSet = Nothing
        oCmd.Dispose()
        oCmd = Nothing
        objSQLDatabase = Nothing

        ' Reset column headers and sort property (on datagrid) so when clicked it sorts correctly
        For i = 1 To 10
            If i = Math.Abs(intOrderByID) Then
                intSortBy(i) = intOrderByID * -1
            Else
                intSortBy(i) = i
            End If
        Next
        ' Only the first two columns get sort links, using keys 1 and 2.
        dgFilter.Columns(0).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intSortBy(1).ToString & ");' title='Click to sort'>Asset #</a>")
        dgFilter.Columns(1).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intSortBy(2).ToString & ");' title='Click to sort'>Asset ID</a>")

        Return True
    End Function

    ''' <summary>
    ''' Returns the noise filter types ordered by name, using the same query that fills
    ''' lstNoiseFilter. It also leaves that query in the shared strSQL field.
    ''' </summary>
    Function Get_AvailableNoiseFilters() As DataSet
        Dim oDataSet As DataSet = New DataSet

        Dim objSQLDatabase As SQLDatabase = New SQLDatabase(strConnectionString)

        'Get Noise Filters
        strSQL = "SELECT NoiseFilterID, NoiseFilter FROM tbl_VersaAssetNoiseFilterTypes ORDER BY NoiseFilter"
        Return objSQLDatabase.ExecuteDataSet(CommandType.Text, strSQL)
    End Function

    ''' <summary>
    ''' Handles a row's button. For "SetFilter" it replaces the stored noise filter of that row's
    ''' asset with the value chosen in the row's dropdown, then searches again.
    ''' </summary>
    Sub UpdateFilter(ByVal objSender As System.Object, ByVal objArgs As System.EventArgs)
        Dim cmd As System.Web.UI.WebControls.Button = CType(objSender, System.Web.UI.WebControls.Button)
        Dim lstAvailableNoiseFilters As System.Web.UI.WebControls.DropDownList
        Dim txtAssetID As System.Web.UI.HtmlControls.HtmlInputHidden

        Select Case cmd.CommandName
            Case Is = "SetFilter"               ' SET BUTTON
                ' The button sits in a cell of the grid row, so its parent's parent is the row,
                ' and the row's own dropdown and hidden asset ID are found there.
                Dim tblDataRow As System.Web.UI.WebControls.TableRow = CType(CType(cmd.Parent, System.Web.UI.WebControls.TableCell).Parent, System.Web.UI.WebControls.TableRow)
                Dim intNoiseFilterID As Integer = 0
                Dim intAssetID As Integer = 0

                lstAvailableNoiseFilters = CType(tblDataRow.FindControl("lstCurrentNoiseFilter"), System.Web.UI.WebControls.DropDownList)
                txtAssetID = CType(tblDataRow.FindControl("txtAssetID"), System.Web.UI.HtmlControls.HtmlInputHidden)

                ' The "{ Select Below }" placeholder has an empty value, which is not numeric.
                ' Choosing it leaves the ID at 0, so the asset's filter is only removed.
                If IsNumeric(lstAvailableNoiseFilters.SelectedValue) Then intNoiseFilterID = CType(lstAvailableNoiseFilters.SelectedValue, Int32)
                If IsNumeric(txtAssetID.Value) Then intAssetID = CType(txtAssetID.Value, Int32)

                ' A hidden ID of 0, which CheckSoftware writes for a null AssetID, makes the
                ' button do nothing except search again.
                If intAssetID <> 0 Then
                    Dim objSQLDatabase As SQLDatabase = New SQLDatabase(strConnectionString)
                    'First remove all selections
                    strSQL = "DELETE FROM tbl_VersaAsset_SMS_Software_Noise WHERE AssetID = " & intAssetID.ToString
                    ' Deleting before inserting leaves at most one row per asset written by this
                    ' handler.
                    objSQLDatabase.ExecuteNonQuery(CommandType.Text, strSQL)

                    'Now insert selection
                    If intNoiseFilterID <> 0 Then
                        strSQL = "INSERT INTO tbl_VersaAsset_SMS_Software_Noise (AssetID, NoiseFilterID) VALUES (" & intAssetID.ToString & ", " & intNoiseFilterID.ToString & ")"
                        objSQLDatabase.ExecuteNonQuery(CommandType.Text, strSQL)
                    End If
                    objSQLDatabase = Nothing
                End If

        End Select

        ' Runs for any command name and rebinds the grid with the current criteria, so the new
        ' assignment shows.
        Me.Search()
    End Sub

    ''' <summary>
    ''' Prepares one bound grid row: it adds the client click handlers, stores the AssetID in the
    ''' row's hidden field, and fills the row's dropdown from objNoiseFilterDataSet with the current
    ''' filter selected.
    ''' </summary>
    Sub CheckSoftware(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
        ' Header, footer and other item types are skipped because they carry no data row.
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            Dim dr As DataRowView
            Dim intCount As Integer
            Dim intCurrentValue As Int32

            dr = CType(objArgs.Item.DataItem, DataRowView)
            'Attach events to datagrid row
            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & objArgs.Item.DataItem("AssetID") & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & objArgs.Item.DataItem("AssetID") & "');"

            'Set asset id
            Dim txtAssetID As System.Web.UI.HtmlControls.HtmlInputHidden = CType(objArgs.Item.FindControl("txtAssetID"), System.Web.UI.HtmlControls.HtmlInputHidden)
            If Not IsDBNull(dr("AssetID")) Then
                txtAssetID.Value = CType(dr("AssetID"), Int32).ToString
            Else
                txtAssetID.Value = "0"
            End If

            'Set up dropdown with available filters
            Dim lstAvailableNoiseFilters As DropDownList = CType(objArgs.Item.FindControl("lstCurrentNoiseFilter"), DropDownList)
            ' Cleared first so the row's list holds only the entries added below.
            lstAvailableNoiseFilters.Items.Clear()

            'List all available filters
            For intCount = 0 To objNoiseFilterDataSet.Tables(0).Rows.Count - 1
                ' Filter types with a null name or a null ID are left out of the list.
                If Not IsDBNull(objNoiseFilterDataSet.Tables(0).Rows(intCount)("NoiseFilter")) AndAlso Not IsDBNull(objNoiseFilterDataSet.Tables(0).Rows(intCount)("NoiseFilterID")) Then
                    lstAvailableNoiseFilters.Items.Add(New ListItem(CType(objNoiseFilterDataSet.Tables(0).Rows(intCount)("NoiseFilter"), String), CType(objNoiseFilterDataSet.Tables(0).Rows(intCount)("NoiseFilterID"), Int32).ToString))
                End If
            Next
            lstAvailableNoiseFilters.DataBind()
            lstAvailableNoiseFilters.Items.Insert(0, New ListItem("{ Select Below }", ""))

            'Set selected noise filter
            intCurrentValue = 0
            ' A null NoiseFilterID becomes 0. Unless some filter has ID 0, that matches no entry,
            ' so the placeholder at index 0 is selected, as it is for any ID not found in the
            ' list.
            If Not IsDBNull(dr("NoiseFilterID")) Then intCurrentValue = CType(dr("NoiseFilterID"), Int32)
            intCount = lstAvailableNoiseFilters.Items.IndexOf(lstAvailableNoiseFilters.Items.FindByValue(intCurrentValue.ToString))
            If intCount <> -1 Then
                lstAvailableNoiseFilters.SelectedIndex = intCount
            Else
                lstAvailableNoiseFilters.SelectedIndex = 0
            End If
        End If
    End Sub

End Class
