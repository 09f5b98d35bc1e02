' Shows scheduled maintenance records in a paged, sortable grid, but only after the security check
' passes. Page_Load reads the sort and page state from the query string on the first request, or
' from hidden fields on postback. It then calls Show_ScheduledMaintenance_ByPage, which gets a
' WHERE clause from Get_SearchCriteria and GetKeywords, runs a paging stored procedure and binds
' the grid. The total record count that procedure returns into intTotalRecords sets the page
' count, the page dropdown built by SetPaging, and the hidden fields written back for the next
' postback. Bound_Maintenance formats each grid row as it binds.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Partial Class ScheduledMaintenance
    Inherits System.Web.UI.Page

    Private oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    ''' <summary>
    ''' Read once when the page object is built and used for the security check and every database
    ''' call.
    ''' </summary>
    Dim strConnect As String = oGlobalSettings.CRMDSN
    ''' <summary>
    ''' Shared scratch query text, overwritten by Get_SearchCriteria and GetKeywords.
    ''' </summary>
    Dim strSQL As String
    ''' <summary>
    ''' On postback this starts from hdnMaxPages, then Page_Load recomputes it from intTotalRecords.
    ''' </summary>
    Dim intMaxPages As Integer = 0
    ''' <summary>
    ''' Clamped in Page_Load to the range 1 to 200, which also keeps the page-count division away
    ''' from zero.
    ''' </summary>
    Dim intCRMPageSize As Integer = oGlobalSettings.CRMPageSize
    ''' <summary>
    ''' One-based current page, except that Show_ScheduledMaintenance_ByPage sets it to 0 when
    ''' nothing matches.
    ''' </summary>
    Dim intPageNum As Integer = 1
    ''' <summary>
    ''' Filled from the stored procedure's TotalRecords output parameter.
    ''' </summary>
    Dim intTotalRecords As Integer = 0
    ''' <summary>
    ''' Page step posted in hdnDir and added to the selected page; it stays 0 when hdnDir is not
    ''' numeric.
    ''' </summary>
    Dim intDirection As Integer
    Dim objSecurityCheck As New SecurityCheck
    Protected WithEvents tblPager As System.Web.UI.HtmlControls.HtmlTable

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim intSortBy As Integer = 0

        ' The check runs before any data work; a failed check redirects, which ends the request.
        objSecurityCheck.ConnectionString = strConnect
        If objSecurityCheck.RunCheck() = False Then
            objSecurityCheck = Nothing
            Response.Redirect("crm_denied.aspx?errorid=1001")
        End If

        ' For example, a configured size of 0 becomes 10 and a size of 500 becomes 200.
        If intCRMPageSize < 1 Then
            intCRMPageSize = 10
        End If
        If intCRMPageSize > 200 Then
            intCRMPageSize = 200
        End If


        ' On the first request, query string values are taken only when numeric; with no sort
        ' given, sort 1 means Title ascending.
        If Not Page.IsPostBack Then
            If IsNumeric(Request.QueryString("SortBy")) Then
                hdnSortBy.Value = Request.QueryString("SortBy")
            End If

            If IsNumeric(Request.QueryString("PageNum")) Then
                intPageNum = CInt(Request.QueryString("PageNum"))
                lstPageNum.Value = CStr(intPageNum)
            End If

            If hdnSortBy.Value = "" Then
                intSortBy = 1
            Else
                intSortBy = CInt(hdnSortBy.Value)
            End If

        Else
            ' On postback, page = selected page + direction, clamped to 1..max; e.g. page 4 of 4
            ' with hdnDir 1 gives 5, then 4.
            intMaxPages = CInt(hdnMaxPages.Value)
            If IsNumeric(hdnDir.Value) Then
                intDirection = CInt(hdnDir.Value)
            End If
            intPageNum = CInt(lstPageNum.Value) + intDirection
            If intPageNum < 1 Then
                intPageNum = 1
            End If
            If intMaxPages > 0 And intPageNum > intMaxPages Then
                intPageNum = intMaxPages
            End If
            If IsNumeric(hdnSortBy.Value) Then
                intSortBy = CInt(hdnSortBy.Value)
            End If
        End If

        ' The query runs with the requested page first; if the records now fill fewer pages, it
        ' runs again on the last page. E.g. 25 records at size 10 give Ceiling(2.5) = 3, so a
        ' request for page 5 is reset to 3 and re-queried.
        Call Show_ScheduledMaintenance_ByPage(intSortBy)
        intMaxPages = CInt(Math.Ceiling(intTotalRecords / intCRMPageSize))
        If intMaxPages > 0 And intPageNum > intMaxPages Then
            intPageNum = intMaxPages
            Call Show_ScheduledMaintenance_ByPage(intSortBy)
        End If

        lblPageNum.Text = intPageNum.ToString
        intMaxPages = CInt(Math.Ceiling(intTotalRecords / intCRMPageSize))
        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString

        ' SetPaging must run after intMaxPages and intPageNum reach their final values.
        Call SetPaging()

        ' These values are written back for the next postback; hdnDir returns to 0 so a plain
        ' postback stays on the same page.
        lstPageNum.Value = intPageNum.ToString
        hdnMaxPages.Value = intMaxPages.ToString
        hdnDir.Value = "0"

        objSecurityCheck = Nothing
        Page.DataBind()

    End Sub

    ''' <summary>
    ''' Rebuilds the dropdown with one item per page and selects the current page; item i sits at
    ''' index i-1 because items are added in order. With no pages, a single "1" item is shown.
    ''' </summary>
    Public Sub SetPaging()

        Dim i As Integer = 1
        lstPageNum.Items.Clear()
        If intMaxPages > 0 Then
            For i = 1 To intMaxPages
                lstPageNum.Items.Add(New ListItem(CStr(i), CStr(i)))
                If intPageNum = i Then
                    lstPageNum.Items(i - 1).Selected = True
                End If
            Next
        Else
            lstPageNum.Items.Add(New ListItem("1", "1"))
        End If

    End Sub

    ''' <summary>
    ''' Builds a WHERE clause from the search hidden fields. It returns an empty string when
    ''' hdnUsing is not numeric, and the caller reads that as no search.
    ''' </summary>
    Public Function Get_SearchCriteria() As String

        Dim strCriteria As String = ""
        Dim oDateFormat As New DateFormatTools(strConnect)
        oDateFormat.Region = oGlobalSettings.Region


        ' When the request has a body, the hidden fields are refreshed from the posted form values
        ' of the same names.
        If Request.TotalBytes <> 0 Then
            hdnKeywords.Value = Request.Form("hdnKeywords")
            hdnUsing.Value = Request.Form("hdnUsing")
            hdnSearchWithin.Value = Request.Form("hdnSearchWithin")
            hdnDateField.Value = Request.Form("hdnDateField")
            hdnSDate.Value = Request.Form("hdnSDate")
            hdnEDate.Value = Request.Form("hdnEDate")
        End If

        ' A date filter applies only when the date field id is above 0 and a searchable field row
        ' of type 2 matches it; that row's FieldName is the column compared.
        If IsNumeric(hdnUsing.Value) Then
            If IsNumeric(hdnDateField.Value) Then
                If CInt(hdnDateField.Value) > 0 Then

                    strSQL = "Select * From tbl_VCRMSearchableFields WHERE ParentTypeID = 5 AND FieldTypeID = 2  AND SearchWithinID = " & CInt(hdnDateField.Value) & " Order By SearchWithinID"

                    Dim oData As SqlDataReader = CType(New SqlDatabase(strConnect).ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
                    If oData.Read Then
                        If hdnSDate.Value <> "" And hdnEDate.Value <> "" Then
                            hdnSDate.Value = oDateFormat.CorrectFormat(hdnSDate.Value, True)
                            hdnEDate.Value = oDateFormat.CorrectFormat(hdnEDate.Value, True)
                            ' DateDiff in days keeps start <= field <= end, inclusive by day; e.g.
                            ' start 1 Jan and field 5 Jan give 4, which is >= 0. Both dates pass
                            ' through CorrectFormat first, and the result is written back to the
                            ' hidden fields.
                            strCriteria = " WHERE (DateDiff(d, '" & Replace(hdnSDate.Value, "'", "''") & "', " & CStr(oData("FieldName")) & ") >=0 And DateDiff(d, '" & Replace(hdnEDate.Value, "'", "''") & "', " & CStr(oData("FieldName")) & ") <=0 ) "
                        ElseIf hdnSDate.Value <> "" Then
                            hdnSDate.Value = oDateFormat.CorrectFormat(hdnSDate.Value, True)
                            strCriteria = " WHERE (DateDiff(d, '" & Replace(hdnSDate.Value, "'", "''") & "', " & CStr(oData("FieldName")) & ") >=0) "
                        ElseIf hdnEDate.Value <> "" Then
                            hdnEDate.Value = oDateFormat.CorrectFormat(hdnEDate.Value, True)
                            strCriteria = " WHERE (DateDiff(d, '" & Replace(hdnEDate.Value, "'", "''") & "', " & CStr(oData("FieldName")) & ") <=0 ) "
                        End If
                    End If

                    oData.Close()
                    oData = Nothing
                End If
            End If

            ' GetKeywords returns a parenthesised term, so it is joined to a date filter with And
            ' or becomes the whole clause.
            If hdnKeywords.Value <> "" Then
                If strCriteria <> "" Then
                    strCriteria = strCriteria & "And " & GetKeywords(hdnKeywords.Value)
                Else
                    strCriteria = " WHERE " & GetKeywords(hdnKeywords.Value)
                End If
            End If

        End If

        oDateFormat = Nothing
        Return strCriteria

    End Function

    ''' <summary>
    ''' Reads hdnUsing and hdnSearchWithin directly. Using 0 matches any word with %word% patterns;
    ''' any other value matches the whole phrase. SearchWithin 0 searches every field; any other
    ''' value searches only fields whose SearchWithinID equals it.
    ''' </summary>
    Public Function GetKeywords(ByVal Keywords As String) As String

        Dim strSearchWords As String = ""
        Dim strUsing As String = hdnUsing.Value
        Dim strSearchWithin As String = hdnSearchWithin.Value
        Dim strColumnName As String
        Dim intRows As Integer
        Dim intRow As Integer
        Dim intMaxWord As Integer = 0
        Dim intWord As Integer
        Dim arrWord() As String
        Dim strFormattedKeywords As String
        Dim intParentID As Integer
        Dim intSearchOrder As Integer = 1
        Dim intCurrentSearchOrder As Integer = 1

        ' Single quotes are doubled before the text is placed inside SQL literals.
        strFormattedKeywords = Replace(Keywords, "'", "''")
        ' Splitting on single spaces turns repeated spaces into empty entries, which the category
        ' branches skip.
        arrWord = Split(strFormattedKeywords, " ")

        ' Rows are ordered by SearchWithinID and then SearchOrder; the checklist grouping below
        ' depends on SearchOrder arriving in sequence.
        strSQL = "Select * From tbl_VCRMSearchableFields WHERE ParentTypeID = 5 AND (FieldTypeID = 1 OR FieldTypeID = 3) ORDER BY SearchWithinID, SearchOrder"
        Dim oData As DataSet = New SqlDatabase(strConnect).ExecuteDataSet(CommandType.Text, strSQL)

        intRows = oData.Tables(0).Rows.Count
        intMaxWord = UBound(arrWord)

        If intRows > 0 Then

            If CInt(strUsing) = 0 Then
                ' Every field is ORed with every word; fields A and B with words x y give A Like
                ' '%x%' Or A Like '%y%' Or B Like '%x%' Or B Like '%y%'.
                If CInt(strSearchWithin) = 0 Then
                    For intRow = 0 To intRows - 1
                        strColumnName = CStr(oData.Tables(0).Rows(intRow).Item("FieldName"))
                        For intWord = 0 To intMaxWord
                            strSearchWords = strSearchWords & strColumnName & " Like '%" & arrWord(intWord) & "%' "
                            If intWord <> intMaxWord And intMaxWord <> 0 Then
                                strSearchWords = strSearchWords & " Or "
                            End If
                        Next
                        If intRow < intRows - 1 Then
                            strSearchWords = strSearchWords & " Or "
                        End If
                    Next
                Else
                    Dim strWordSearch As String = ""

                    ' Keywords split on "/" give the words for the first SearchOrder group (part
                    ' 0) and for later groups (part 1).
                    Dim arrTempWords2() As String = Split(strFormattedKeywords, "/")
                    arrWord = Split(arrTempWords2(0), " ")
                    intMaxWord = UBound(arrWord)

                    For intRow = 0 To intRows - 1
                        intParentID = CInt(oData.Tables(0).Rows(intRow).Item("SearchWithinID"))
                        strColumnName = CStr(oData.Tables(0).Rows(intRow).Item("FieldName"))
                        intSearchOrder = CInt(oData.Tables(0).Rows(intRow).Item("SearchOrder"))
                        ' When a type 3 row's SearchOrder changes, the previous group is closed
                        ' with ") AND" and the words switch to the part after "/".
                        If CInt(oData.Tables(0).Rows(intRow).Item("FieldTypeID")) = 3 Then 'checklist all words
                            If CInt(strSearchWithin) = intParentID Then
                                If intSearchOrder <> intCurrentSearchOrder Then
                                    strWordSearch = strWordSearch & ") AND"

                                    If arrTempWords2.Length > 1 Then
                                        arrWord = Split(arrTempWords2(1), " ")
                                        intMaxWord = UBound(arrWord)
                                    End If
                                End If
                                For intWord = 0 To intMaxWord
                                    If arrWord(intWord) <> "" Then
                                        If strWordSearch = "" Then
                                            strWordSearch = strColumnName & " Like '%" & arrWord(intWord) & "%' "
                                        ElseIf String.Compare(Microsoft.VisualBasic.Right(strWordSearch, 3), "AND") = 0 Then
                                            strWordSearch = strWordSearch & " (" & strColumnName & " Like '%" & arrWord(intWord) & "%' "
                                        Else
                                            strWordSearch = strWordSearch & " Or " & strColumnName & " Like '%" & arrWord(intWord) & "%' "
                                        End If
                                    End If
                                Next
                                intCurrentSearchOrder = intSearchOrder
                            End If
                        Else
                            If CInt(strSearchWithin) = intParentID Then
                                For intWord = 0 To intMaxWord
                                    If arrWord(intWord) <> "" Then
                                        If strWordSearch = "" Then
                                            strWordSearch = strColumnName & " Like '%" & arrWord(intWord) & "%' "
                                        Else
                                            strWordSearch = strWordSearch & " Or " & strColumnName & " Like '%" & arrWord(intWord) & "%' "
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    Next
                    strSearchWords = strSearchWords & strWordSearch

                End If
            Else
                ' LIKE without % wildcards matches the whole field value against the whole phrase.
                If CInt(strSearchWithin) = 0 Then
                    For intRow = 0 To intRows - 1
                        strColumnName = CStr(oData.Tables(0).Rows(intRow).Item("FieldName"))
                        strSearchWords = strSearchWords & strColumnName & " LIKE '" & strFormattedKeywords & "' "
                        If intRow < intRows - 1 Then
                            strSearchWords = strSearchWords & " Or "
                        End If
                    Next
                Else
                    Dim strWholeWord As String = ""

                    For intRow = 0 To intRows - 1
                        intParentID = CInt(oData.Tables(0).Rows(intRow).Item("SearchWithinID"))
                        strColumnName = CStr(oData.Tables(0).Rows(intRow).Item("FieldName"))
                        If CInt(strSearchWithin) = intParentID Then
                            If strWholeWord = "" Then
                                strWholeWord = strColumnName & " LIKE '" & strFormattedKeywords & "' "
                            Else
                                strWholeWord = strWholeWord & " Or "
                                strWholeWord = strWholeWord & strColumnName & " LIKE '" & strFormattedKeywords & "' "
                            End If
                        End If
                    Next
                    strSearchWords = strSearchWords & strWholeWord

                End If

            End If

        End If

        oData = Nothing

        ' "1=0" makes an empty term match no rows, so a keyword search with no usable fields
        ' returns nothing instead of everything.
        If strSearchWords = "" Then
            strSearchWords = "1=0"
        End If

        strSearchWords = "(" & strSearchWords & ") "
        Return strSearchWords

    End Function


    ''' <summary>
    ''' The sign of SortBy gives the direction (negative or 0 is descending) and its magnitude gives
    ''' the column: 1 is Title, 2 is scheduled date.
    ''' </summary>
    Public Sub Show_ScheduledMaintenance_ByPage(ByVal SortBy As Integer)

        Dim strCriteria As String = ""

        strCriteria = Get_SearchCriteria()

        ' With no search, only items whose ScheduledDate is at or after the current server time
        ' are listed.
        If strCriteria = "" Then
            strCriteria = " WHERE DATEDIFF(ss, ScheduledDate, GetDate()) <= 0 "
        End If

        Dim objDB As New Sql.SqlDatabase(strConnect)
        Dim objCmd As Common.DbCommand = objDB.GetStoredProcCommand("sp_Get_ScheduledMaintenance_By_Page")

        ' The criteria text goes to the stored procedure as an nvarchar parameter.
        objDB.AddInParameter(objCmd, "ReqCriteria", SqlDbType.NVarChar, strCriteria)
        objDB.AddInParameter(objCmd, "CurrentPage", SqlDbType.Int, intPageNum)
        objDB.AddInParameter(objCmd, "PageSize", SqlDbType.Int, intCRMPageSize)
        objDB.AddInParameter(objCmd, "SortBy", SqlDbType.Int, Math.Abs(SortBy))
        ' The signed sort is stored so later postbacks keep the same column and direction.
        hdnSortBy.Value = CStr(SortBy)
        If SortBy < 1 Then
            objDB.AddInParameter(objCmd, "SortOrder", SqlDbType.Int, -1)
        Else
            objDB.AddInParameter(objCmd, "SortOrder", SqlDbType.Int, 1)
        End If

        ' TotalRecords can be read only after the procedure has executed.
        objDB.AddOutParameter(objCmd, "TotalRecords", SqlDbType.Int, 4)
        Dim oData As DataSet = objDB.ExecuteDataSet(objCmd)
        intTotalRecords = CInt(objDB.GetParameterValue(objCmd, "TotalRecords"))

        gvMaintenance.DataSource = oData.Tables(0).DefaultView
        gvMaintenance.DataBind()

        ' With no matches the page becomes 0 and the message label is shown, so Page_Load displays
        ' page 0 of 0.
        If intTotalRecords = 0 Then
            intPageNum = 0
            lblSysMsg.Visible = True
        End If

        Dim intHeadingIndex As Integer
        Dim intLink As Integer
        Dim strImg As String
        Dim strLink(2) As String
        Dim strImgTag(2) As String

        ' The active column's link carries the negated sort to toggle direction; e.g. SortBy 2
        ' gives link -2 with the ascending image. The other column links to its own positive
        ' index.
        For intHeadingIndex = 1 To 2
            If intHeadingIndex = Math.Abs(SortBy) Then
                intLink = SortBy * (-1)
                If SortBy < 1 Then
                    strImg = "<img src=""../../images/descending.png"" />"
                Else
                    strImg = "<img src=""../../images/ascending.png"" />"
                End If
            Else
                intLink = intHeadingIndex
                strImg = ""
            End If
            strLink(intHeadingIndex) = CStr(intLink)
            strImgTag(intHeadingIndex) = strImg
        Next

        Dim arrHeadings(2) As String
        arrHeadings(1) = "Title"
        arrHeadings(2) = "Scheduled Maintenance"

        For intHeadingIndex = 1 To 2
            ' Headings are 1-based while grid columns are 0-based, hence intHeadingIndex - 1.
            gvMaintenance.Columns(intHeadingIndex - 1).HeaderText = "<a  href=""javascript:CmdSort(" & strLink(intHeadingIndex) & ");"" style=""text-decoration:none"" title=""Click to sort"">" & arrHeadings(intHeadingIndex) & "</a>&nbsp;" & strImgTag(intHeadingIndex)
        Next

    End Sub

    ''' <summary>
    ''' Runs once for each grid row as the grid binds.
    ''' </summary>
    Public Sub Bound_Maintenance(ByVal objSender As Object, ByVal objArgs As GridViewRowEventArgs) Handles gvMaintenance.RowDataBound

        ' Header and footer rows are skipped because only data rows carry the DataRowView read
        ' below.
        If objArgs.Row.RowType = DataControlRowType.DataRow _
            Or objArgs.Row.RowType = DataControlRowType.Separator Then
            Dim dvPageItem As DataRowView = CType(objArgs.Row.DataItem, DataRowView)

            Dim imgStatus As Image = CType(objArgs.Row.FindControl("imgStatus"), Image)
            Dim lblTitle As Label = CType(objArgs.Row.FindControl("lblTitle"), Label)
            Dim lblScheduleMaintenance As Label = CType(objArgs.Row.FindControl("lblScheduleMaintenance"), Label)

            Dim oDateFormatTool As New AlreRen.belroLor.Library.CRMDateFormatTools

            objArgs.Row.Attributes("style") = "cursor:default;"
            objArgs.Row.Attributes("onclick") = "CmdRecordClick(this);"
            objArgs.Row.Attributes("title") = "Double Click To View Details"
            ' A double click passes the row's ParentTypeID and ParentID to CmdViewDetails.
            objArgs.Row.Attributes("ondblclick") = "CmdViewDetails(" & CInt(dvPageItem("ParentTypeID")) & ", '" & dvPageItem("ParentID").ToString & "');"

            If Not IsDBNull(dvPageItem("Title")) Then
                ' HtmlEncode makes markup in a title show as plain text.
                lblTitle.Text = Server.HtmlEncode(CStr(dvPageItem("Title")))
            Else
                lblTitle.Text = ""
            End If

            If Not IsDBNull(dvPageItem("ScheduledDate")) Then
                lblScheduleMaintenance.Text = oDateFormatTool.DisplayFormat(CDate(dvPageItem("ScheduledDate")))
                ' A negative day difference means the date falls on a later calendar day, so it
                ' gets true1; e.g. tomorrow gives -1. Today, past and missing dates get false1.
                If DateDiff("d", CDate(dvPageItem("ScheduledDate")), Now) < 0 Then
                    imgStatus.ImageUrl = "../../images/true1.png"
                Else
                    imgStatus.ImageUrl = "../../images/false1.png"
                End If
            Else
                imgStatus.ImageUrl = "../../images/false1.png"
            End If

        End If

    End Sub


End Class
