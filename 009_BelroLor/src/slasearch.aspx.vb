' Runs a paged search over SLA mapping records, shows one page of results in a grid, and lets each
' result row's SLA be changed and saved from a dropdown. On first load the page fills the two
' search dropdowns and hides the grid. On a postback whose hidden txtUpdate is "0", Search reads
' the page, sort and direction from hidden inputs, builds a LIKE filter and calls a paged stored
' procedure. It then writes the page counts back into those inputs for the next post. CheckSLA
' fills each bound row's dropdown from objSLADataSet, so Search loads that list before binding the
' grid, and UpdateSLA saves one row by UID and then reruns Search.
Imports System.Configuration
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Imports AlreRen.Controls
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports BelroLor.AppConfiguration
Imports System.Security.Cryptography
Imports System.Web

Public Class slasearch
Inherits System.Web.UI.Page

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents txtKeywords As System.Web.UI.WebControls.TextBox
    Protected WithEvents lstSearchUsing As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lstSearchWithin As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblTemp As System.Web.UI.WebControls.Label
    Protected WithEvents txtUpdate As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtOrderByID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtMaxPages As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtDir As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents tblPager As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lblPageNum As System.Web.UI.WebControls.Label
    Protected WithEvents lblNumPages As System.Web.UI.WebControls.Label
    Protected WithEvents lblNumRecords As System.Web.UI.WebControls.Label
    Protected WithEvents btnPrev As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents txtPageNum As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnNext As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents dgSLA As System.Web.UI.WebControls.DataGrid
    Protected WithEvents ltSysMsg As System.Web.UI.WebControls.Literal
    Protected WithEvents field2 As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents field3 As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents field4 As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents field5 As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents field6 As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents field7 As System.Web.UI.HtmlControls.HtmlSelect

    ''' <summary>
    ''' Shared SQL text buffer; Get_AvailableSLAs, UpdateSLA and Get_UserQueues each overwrite it
    ''' before use.
    ''' </summary>
    Dim strSQL As String
    ''' <summary>
    ''' Distinct SLA list that Search loads and CheckSLA reads while the grid binds. It holds no
    ''' tables until Search has run on the current request.
    ''' </summary>
    Dim objSLADataSet As New DataSet
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim intRegion As Integer = 0
    Dim intMaxPages As Integer = 0
    Dim intPageSize As Integer
    Dim intPageNum As Integer = 1
    Dim intTotalRecords As Integer = 0
    Dim intDirection As Integer
    Public oUtils1 As New utils1
    ''' <summary>
    ''' Only indexes 1 to 6 are filled. Column 1 holds the label shown in lstSearchWithin, and
    ''' column 2 holds the column name placed in the SQL filter. The dropdown item's value is the
    ''' row index into this array.
    ''' </summary>
    Dim strSearchAreas(6, 2) As String
    Private oSecurityCheck As New SecurityCheck
    Public oGlobalSettings as New GlobalSettings()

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
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString
	
        intRegion = oGlobalSettings.Region
        intPageSize = 10
        ' The configured page size is clamped to 1..200. For example, 0 becomes 10 and 500 becomes
        ' 200, so the page-count division in Search never divides by zero.
        intPageSize = oGlobalSettings.PageSize
        If intPageSize < 1 Then
            intPageSize = 10
        End If
        If intPageSize > 200 Then
            intPageSize = 200
        End If
        strSearchAreas(1, 1) = "Company"
        strSearchAreas(2, 1) = "Site"
        strSearchAreas(3, 1) = "Cost Centre"
        strSearchAreas(4, 1) = "Division"
        strSearchAreas(5, 1) = "Department"
        strSearchAreas(6, 1) = "SLA"
        strSearchAreas(1, 2) = "Company"
        strSearchAreas(2, 2) = "Site"
        strSearchAreas(3, 2) = "CostCentre"
        strSearchAreas(4, 2) = "BDivision"
        strSearchAreas(5, 2) = "BDepartment"
        strSearchAreas(6, 2) = "SLA"
        ' On a first visit nothing is searched. Order, page and max-pages are seeded with 0, 1 and
        ' 1, so Search's integer conversions on a later post have valid text.
        If Not Page.IsPostBack Then
            'Every time you navigate to a page you need to do the data binding
            'for the page to show the values from vb inside the html.
            Page.DataBind()
            Set_SearchWithin(1)
            Set_SearchUsing(0)
            txtOrderByID.Value = 0.ToString
            txtPageNum.Value = "1"
            txtMaxPages.Value = "1"
            tblPager.Visible = False
            dgSLA.Visible = False
        Else
            ' Only a post whose hidden txtUpdate is "0" runs a search. The field is then set to
            ' "1", so later posts skip the search unless the value is set back to "0".
            If txtUpdate.Value = "0" Then
                Search()
                'A search post binds what it changed; any other post (a row's Set) keeps the grid
                'as posted until its handler has read the row.
                Page.DataBind()
            End If
            txtUpdate.Value = "1"
        End If
    End Sub
    Private Sub Page_Unload(sender As Object, e As EventArgs) Handles Me.Unload

    End Sub

    Function Search() As Boolean
        Dim strKeywords As String
        Dim intSearchWithin As Integer
        Dim intOrderByID As Integer
        ' txtOrderByID and txtMaxPages must hold integer text. Page_Load seeds them, and Search
        ' writes them back after every run.
        intOrderByID = CInt(txtOrderByID.Value)
        intSearchWithin = CInt(lstSearchWithin.SelectedItem.Value)
        intMaxPages = CInt(txtMaxPages.Value)
        If IsNumeric(txtPageNum.Value) = True Then
            intPageNum = CInt(txtPageNum.Value)
        Else
            intPageNum = 1
        End If
        ' A numeric txtDir is an offset added to the current page. If it is not numeric,
        ' intDirection keeps its earlier value.
        If IsNumeric(txtDir.Value) = True Then
            intDirection = CInt(txtDir.Value)
        End If
        intPageNum = intPageNum + intDirection
        ' The page is clamped to 1..intMaxPages, using the page count from the previous search.
        ' For example, page 4 with direction +1 and 4 pages gives 5, which becomes 4.
        If intPageNum < 1 Then
            intPageNum = 1
        End If
        If intPageNum > intMaxPages Then
            intPageNum = intMaxPages
        End If
        strKeywords = txtKeywords.Text
        txtKeywords.Text = strKeywords
        'Get All SLAs
        objSLADataSet = Get_AvailableSLAs()
        'Search Function.
        SLA_Search_By_Page(strKeywords, intSearchWithin, intOrderByID, intPageNum, intPageSize, intTotalRecords)
        lblPageNum.Text = intPageNum.ToString
        ' Example: 25 records at 10 per page gives 2.5, rounded up to 3 pages. Zero records gives
        ' 0 pages, and the hidden max is then forced to "1" below so the next clamp keeps page 1.
        intMaxPages = CInt(Math.Ceiling(CDbl(intTotalRecords / intPageSize)))
        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString
        txtPageNum.Value = intPageNum.ToString
        txtMaxPages.Value = intMaxPages.ToString
        ' The direction is cleared so that the next post does not move the page again unless it
        ' sets a new offset.
        txtDir.Value = "0"
        If intTotalRecords = 0 Then
            ltSysMsg.Text = "<br>&nbsp;<b>No Records To Display</b>"
            txtMaxPages.Value = "1"
            tblPager.Visible = False
            dgSLA.Visible = False
        Else
            ltSysMsg.Text = ""
            tblPager.Visible = True
            dgSLA.Visible = True
        End If
        Return True
    End Function

    Function Set_SearchWithin(ByVal intListValue As Integer) As Boolean
        '--------------------------------------------------------------------------------
        ' Description: Sets the values in the 'SearchWithin' dropdown list.
        ' Date		 : 13/05/2008 5:30:11
        '--------------------------------------------------------------------------------

        Dim intCount As Integer
        Dim intMax As Integer
        Dim intListIndex As Integer
        intMax = UBound(strSearchAreas)
        ' Each non-empty label is added with its array index as the value. Calling this twice
        ' would add the items twice, which is why Page_Load calls it only on the first visit.
        For intCount = 1 To intMax
            If strSearchAreas(intCount, 1) <> "" Then
                lstSearchWithin.Items.Add(New ListItem(strSearchAreas(intCount, 1), intCount.ToString))
            End If
        Next
        lstSearchWithin.DataBind()
        ' "All Fields" uses value 0, which SLA_Search_By_Page treats as searching every area.
        ' Passing 1, as Page_Load does, preselects Company.
        lstSearchWithin.Items.Insert(0, New ListItem("All Fields", "0"))
        If intListValue <> 0 Then
            intListIndex = lstSearchWithin.Items.IndexOf(lstSearchWithin.Items.FindByValue(intListValue.ToString))
            If intListIndex <> -1 Then
                lstSearchWithin.SelectedIndex = intListIndex
            End If
        End If
        Return True

    End Function

    Function Set_SearchUsing(ByVal intListValue As Integer) As Boolean
        '--------------------------------------------------------------------------------
        ' Description: Sets the values in the 'SearchUsing' dropdown list.
        ' Date		 : 13/05/2008 5:30:11
        '--------------------------------------------------------------------------------

        Dim intListIndex As Integer
        ' Value 1 splits the text into separate words, and value 2 searches the whole text as one
        ' phrase. Passing 0 leaves the first item selected.
        lstSearchUsing.Items.Add(New ListItem("Any Words", "1"))
        lstSearchUsing.Items.Add(New ListItem("Exact Phrase", "2"))
        lstSearchUsing.DataBind()
        If intListValue <> 0 Then
            intListIndex = lstSearchUsing.Items.IndexOf(lstSearchUsing.Items.FindByValue(intListValue.ToString))
            If intListIndex <> -1 Then
                lstSearchUsing.SelectedIndex = intListIndex
            End If
        End If
        Return True

    End Function


    Function SLA_Search_By_Page(ByVal strKeywords As String, ByVal intSearchWithin As Integer, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean
        '--------------------------------------------------------------------------------
        ' Description: Searches the SLA mappings for the keywords within the chosen
        '              fields and binds one page of results to the grid.
        ' Date		 : 2008/06/17.12:05:20 PM.
        '--------------------------------------------------------------------------------

        Dim intNewIDs(10) As Integer
        Dim intSearchUsing As Integer
        Dim intAreaCount As Integer
        Dim intValue As Integer
        Dim intNewValue As Integer
        Dim intCount As Integer
        Dim intKeyCount As Integer
        Dim intKeywordsCount As Integer
        Dim strSearchText As String
        Dim strKeyWordsArray() As String
        Dim blnIsAllKeyWords As Boolean
        ' Single quotes are doubled because each keyword is pasted inside quoted LIKE literals in
        ' the filter text.
        strKeywords = Replace(strKeywords, "'", "''")
        intSearchUsing = CInt(lstSearchUsing.SelectedItem.Value)
        Select Case intSearchUsing
            Case 1
                blnIsAllKeyWords = True
            Case 2
                blnIsAllKeyWords = False
            Case Else
                blnIsAllKeyWords = True
        End Select
        If blnIsAllKeyWords = True Then
            ' Runs of spaces leave no empty words. Blank input becomes a single "" keyword, giving
            ' Like '%%', which matches any non-null value. intKeywordsCount is the upper index,
            ' not the count.
            strKeyWordsArray = Array.FindAll(Split(strKeywords, " "), Function(strWord As String) strWord <> "")
            If strKeyWordsArray.Length = 0 Then
                strKeyWordsArray = New String() {""}
            End If
            intKeywordsCount = UBound(strKeyWordsArray)
        Else
            intKeywordsCount = 0
            ' An exact phrase is one keyword holding the whole text, spaces included.
            ReDim strKeyWordsArray(0)
            strKeyWordsArray(0) = strKeywords
        End If
        strSearchText = ""
        ' With 0 every area 1..6 is searched; otherwise the loop runs once, on the chosen area.
        If intSearchWithin = 0 Then
            intCount = UBound(strSearchAreas)
        Else
            intCount = 1
        End If
        For intAreaCount = 1 To intCount
            If intCount = 1 Then
                intValue = intSearchWithin
            Else
                intValue = intAreaCount
            End If
            For intKeyCount = 0 To intKeywordsCount
                ' Example: "acme north" as any words within Company gives "Company Like '%acme%'
                ' Or Company Like '%north%'". One keyword x across all fields gives "Company Like
                ' '%x%' Or Site Like '%x%' Or ... SLA Like '%x%'".
                strSearchText = strSearchText & strSearchAreas(intValue, 2) & " Like '%" & strKeyWordsArray(intKeyCount) & "%'"
                If intKeyCount <> intKeywordsCount And intKeywordsCount <> 0 Then
                    strSearchText = strSearchText & " Or "
                End If
            Next
            ' " Or " is added between areas only when several areas are searched, so the filter
            ' never ends with a dangling Or.
            If intAreaCount <> intCount And intCount <> 1 Then
                strSearchText = strSearchText & " Or "
            End If
        Next

        Dim objSqlDatabase As New SqlDatabase(strConnect)
        Dim objDataSet As New DataSet
        Dim objDbCommand As DbCommand

        objDbCommand = objSqlDatabase.GetStoredProcCommand("sp_SLA_Search_By_Page")
        objSqlDatabase.AddInParameter(objDbCommand, "Filter", SqlDbType.NVarChar, strSearchText)
        ' The sort column is the absolute value of intOrderByID and its sign picks the order. A
        ' positive value sends SortOrder 0; zero or a negative value sends 1.
        objSqlDatabase.AddInParameter(objDbCommand, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))
        If intOrderByID > 0 Then
            objSqlDatabase.AddInParameter(objDbCommand, "SortOrder", SqlDbType.Int, 0)
        Else
            objSqlDatabase.AddInParameter(objDbCommand, "SortOrder", SqlDbType.Int, 1)
        End If
        objSqlDatabase.AddInParameter(objDbCommand, "CurrentPage", SqlDbType.Int, intPageNum)
        objSqlDatabase.AddInParameter(objDbCommand, "PageSize", SqlDbType.Int, intPageSize)
        ' TotalRecords is read only after ExecuteDataSet has run. Because the parameter is ByRef,
        ' it fills Search's intTotalRecords, which drives the page count and the empty-result
        ' message.
        objSqlDatabase.AddOutParameter(objDbCommand, "TotalRecords", SqlDbType.Int, 4)
        objDataSet = objSqlDatabase.ExecuteDataSet(objDbCommand)
        intTotalRecords = CInt(objSqlDatabase.GetParameterValue(objDbCommand, "TotalRecords"))
        dgSLA.DataSource = objDataSet.Tables(0).DefaultView
        ' This DataBind raises the grid's per-row handling, so objSLADataSet must already be
        ' loaded.
        dgSLA.DataBind()
        objDbCommand.Dispose()
        objDbCommand = Nothing
        objDataSet.Dispose()
        objDataSet = Nothing
        objSqlDatabase = Nothing


        ' Builds the sort id each header link sends. The column now sorted gets the negated
        ' current id, and every other column gets its own number. Example: intOrderByID 3 gives
        ' ids 1, 2, -3, 4..., so clicking Site again sends -3 and reverses the order; -3 gives
        ' back 3.
        For intCount = 1 To 10
            If intCount = Math.Abs(intOrderByID) Then
                intNewValue = intOrderByID * -1
            Else
                intNewValue = intCount
            End If
            intNewIDs(intCount) = intNewValue
        Next
        ' Columns 0 to 6 take ids 1 to 7, passing each to the client cmdSort call in the header
        ' link.
        dgSLA.Columns(0).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intNewIDs(1).ToString & ");' title='Click to sort'>SLA ID</a>")
        dgSLA.Columns(1).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intNewIDs(2).ToString & ");' title='Click to sort'>Company</a>")
        dgSLA.Columns(2).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intNewIDs(3).ToString & ");' title='Click to sort'>Site</a>")
        dgSLA.Columns(3).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intNewIDs(4).ToString & ");' title='Click to sort'>Cost Centre</a>")
        dgSLA.Columns(4).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intNewIDs(5).ToString & ");' title='Click to sort'>Division</a>")
        dgSLA.Columns(5).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intNewIDs(6).ToString & ");' title='Click to sort'>Department</a>")
        dgSLA.Columns(6).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intNewIDs(7).ToString & ");' title='Click to sort'>SLA</a>")
        Return True
    End Function

    Function Get_AvailableSLAs() As DataSet
        '--------------------------------------------------------------------------------
        ' Description: Populates the dataset with the SLAs in the SLAMapping table
        '              ordered by SLA.
        ' Date		 : 2010/02/10 10:10:20 AM.
        '--------------------------------------------------------------------------------
        Dim objSLADataSet As New DataSet
        strSQL = "SELECT DISTINCT SLA FROM tbl_SLAMapping ORDER BY SLA"
        Try
            ' Returns each distinct SLA value once, in SLA order. Search stores the result in the
            ' page-level objSLADataSet, which this local name hides.
            objSLADataSet = _
            New SqlDatabase(strConnect).ExecuteDataSet(CommandType.Text, strSQL)
        Catch
            ' Pass the database error on to the caller.
            Throw
        End Try
        Return objSLADataSet
    End Function

    Sub UpdateSLA(ByVal objSender As Object, ByVal objArgs As EventArgs)
        '--------------------------------------------------------------------------------
        ' Description: Saves the SLA selected in a row of the SLA grid.
        ' Date		 : 31/05/2007 4:37:25 PM
        '--------------------------------------------------------------------------------

        Dim objSladdlWork As DropDownList
        Dim objSLAUIDHiddenText As HtmlInputHidden
        Dim objParent As TableCell
        Dim objOrigParent As TableRow
        Dim objSender2 As Button
        Dim strSLA As String
        Dim strSLAUID As String

        ' The sender must be a Button. Only the "SetSLA" command saves; any other command falls
        ' through to the refresh below.
        objSender2 = CType(objSender, Button)
        Select Case objSender2.CommandName
            Case "SetSLA"
                ' Walks from the button to its cell and then its row, so lstSLA and txtUID are
                ' looked up inside the row that was clicked.
                objParent = CType(objSender2.Parent, TableCell)
                objOrigParent = CType(objParent.Parent, TableRow)
                objSladdlWork = CType(objOrigParent.FindControl("lstSLA"), DropDownList)
                objSLAUIDHiddenText = CType(objOrigParent.FindControl("txtUID"), HtmlInputHidden)
                ' Reads the raw posted values by UniqueID, so the saved value does not depend on
                ' the dropdown's server-side item list, which Page_Load does not rebuild on these
                ' posts.
                strSLA = Request.Form(objSladdlWork.UniqueID)
                strSLAUID = Request.Form(objSLAUIDHiddenText.UniqueID)
                Dim objSqlDatabase As New SqlDatabase(strConnect)
                strSQL = "UPDATE tbl_SLAMapping SET SLA = @SLA WHERE UID = @UID"
                Dim objDbCommand As DbCommand = objSqlDatabase.GetSqlStringCommand(strSQL)
                objSqlDatabase.AddInParameter(objDbCommand, "SLA", SqlDbType.NVarChar, strSLA)
                ' The UID text must be an integer. A row bound with no UID posts "0".
                objSqlDatabase.AddInParameter(objDbCommand, "UID", SqlDbType.Int, strSLAUID)
                objSqlDatabase.ExecuteNonQuery(objDbCommand)
                objDbCommand.Dispose()
            Case Else
        End Select
        ' Search runs after every command. It reloads the SLA list and rebinds the grid, so the
        ' saved value shows at once.
        Search()
    End Sub
    Sub CheckSLA(ByVal objSender As Object, ByVal objArgs As System.Web.UI.WebControls.DataGridItemEventArgs)
        '--------------------------------------------------------------------------------
        ' Description: Use to make sure the correct SLA is displayed in the dropdownlist
        ' Date		 : 31/05/2007 4:14:46 PM
        '--------------------------------------------------------------------------------

        Dim objDataRowView As System.Data.DataRowView
        Dim objSladdlWork As DropDownList
        Dim intItemLoop As Integer
        Dim strSLA As String
        Dim objSLAUIDHiddenText As HtmlInputHidden

        ' Only data rows carry a DataRowView; header, footer and pager items are skipped.
        If objArgs.Item.ItemType = ListItemType.Item Or _
            objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            objDataRowView = CType(objArgs.Item.DataItem, DataRowView)
            'Get the hidden text fields
            objSLAUIDHiddenText = CType(objArgs.Item.FindControl("txtUID"), HtmlInputHidden)
            'Check whether or not the field has data in it.
            If IsDBNull(objDataRowView("UID")) = False Then
                'Set the hidden text field to the correct value.
                objSLAUIDHiddenText.Value = CStr(objDataRowView("UID"))
            Else
                ' Rows without a UID post "0", so UpdateSLA always receives integer text.
                objSLAUIDHiddenText.Value = "0"
            End If
            
            'For each field set the values from the dataset row.
            objSladdlWork = CType(objArgs.Item.FindControl("lstSLA"), DropDownList)
            ' Cleared first so that rebinding the same row never duplicates items.
            objSladdlWork.Items.Clear()
            'get the values from the SLa table.
            For intItemLoop = 0 To objSLADataSet.Tables(0).Rows.Count - 1
                If IsDBNull(objSLADataSet.Tables(0).Rows(intItemLoop).Item("SLA")) = False Then
                    objSladdlWork.Items.Add(CStr(objSLADataSet.Tables(0).Rows(intItemLoop).Item("SLA")))
                End If
            Next
            objSladdlWork.DataBind()
            ' The placeholder has value "", so a row whose SLA is null or empty selects it.
            ' Example: a null SLA gives strSLA "", which finds index 0.
            objSladdlWork.Items.Insert(0, New ListItem("{ Select Below }", ""))

            'Get the value for the drop down, if exists.
            strSLA = ""
            If IsDBNull(objDataRowView("SLA")) = False Then
                strSLA = CStr(objDataRowView("SLA"))
            End If
            ' An SLA that is not in the distinct list also falls back to the placeholder at index
            ' 0.
            intItemLoop = objSladdlWork.Items.IndexOf(objSladdlWork.Items.FindByValue(strSLA))
            If intItemLoop <> -1 Then
                'Found.
                objSladdlWork.SelectedIndex = intItemLoop
            Else
                'Not found or empty.
                objSladdlWork.SelectedIndex = 0
            End If

        End If

    End Sub
    Function Get_UserQueues(ByVal intUserID As String) As String
        '--------------------------------------------------------------------------------
        ' Description: Get the Queue ID's that the user belongs to based on
        '              QueueStatus = 1 (is active).
        ' Date		 : 18/04/2008 11:59:50 AM
        '--------------------------------------------------------------------------------
        Dim strTempQueues As String = ""
        Dim objDataReader As SqlDataReader
        ' Joins queue membership to queues and keeps only active queues (QueueStatus = 1) for the
        ' given user.
        strSQL = "SELECT tbl_QueueUsers.UserID, tbl_QueueUsers.QueueID AS QID, tbl_Queues.QueueName, tbl_Queues.QueueStatus " & _
                 "FROM tbl_QueueUsers INNER JOIN " & _
                 "tbl_Queues ON tbl_QueueUsers.QueueID = tbl_Queues.QueueID " & _
                 "WHERE UserID = @UserID AND QueueStatus = 1"
        Dim objSqlDatabase As New SqlDatabase(strConnect)
        Dim objDbCommand As DbCommand = objSqlDatabase.GetSqlStringCommand(strSQL)
        objSqlDatabase.AddInParameter(objDbCommand, "UserID", SqlDbType.Int, intUserID)
        objDataReader = _
        CType(objSqlDatabase.ExecuteReader(objDbCommand), SqlDataReader)
        ' Collects non-null queue IDs as comma-separated text. For example, queues 3 and 7 give
        ' "3,7", and no rows give "".
        While objDataReader.Read
            If IsDBNull(objDataReader("QID")) = False Then
                If strTempQueues = "" Then
                    strTempQueues = CInt(objDataReader("QID")).ToString
                Else
                    strTempQueues = strTempQueues & "," & CInt(objDataReader("QID")).ToString
                End If
            End If
        End While
        ' The reader is closed after the loop.
        objDataReader.Close()
        objDataReader = Nothing
        Return strTempQueues
    End Function

End Class
