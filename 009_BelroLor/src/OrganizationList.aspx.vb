' Shows a paged, sortable grid of organization records with optional keyword, date, category and
' first-letter filters, plus per-row archive flags that can be saved back to the database.
' Page_Load checks access, then reads its state from the query string on the first request or from
' hidden fields on postback, and calls Show_Organizations_ByPage. That method builds a SQL
' criteria string through Get_SearchCriteria and GetKeywords, runs a paging stored procedure and
' binds the grid, which fires Bound_Organizations for each row. Page_Load then derives the page
' count and rebuilds the page dropdown. Sort, page, direction and search state round-trip between
' requests in hidden controls, and MarkAsDelete must run before the grid is rebound.
Option Explicit On

Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Imports AlreRen.belroLor.Library

Partial Public Class OrganizationList
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Created before the fields below because VB runs field initializers in declaration order, and
    ''' the next fields read their settings from this instance.
    ''' </summary>
    Public oGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' Connection string for every database call in this page.
    ''' </summary>
    Private strConnect As String = oGlobalSettings.CRMDSN
    ''' <summary>
    ''' Shared SQL text buffer used by MarkAsDelete, Get_SearchCriteria, GetKeywords and
    ''' GetLastSearchDate; each assigns it before use, so no value carries between them.
    ''' </summary>
    Private strSQL As String
    ''' <summary>
    ''' On postback this holds the previous render's page count, used to clamp the requested page;
    ''' Page_Load then recomputes it from intTotalRecords.
    ''' </summary>
    Private intMaxPages As Integer = 0
    ''' <summary>
    ''' Clamped to 1..200 in Page_Load before any query or division uses it.
    ''' </summary>
    Private intCRMPageSize As Integer = oGlobalSettings.CRMPageSize
    ''' <summary>
    ''' One-based page number passed to the stored procedure as CurrentPage.
    ''' </summary>
    Private intPageNum As Integer = 1
    ''' <summary>
    ''' Filled from the stored procedure's TotalRecords output parameter inside
    ''' Show_Organizations_ByPage.
    ''' </summary>
    Private intTotalRecords As Integer = 0
    ''' <summary>
    ''' Page offset posted in hdnDir (for example -1 or +1) and added to the selected page;
    ''' Page_Load writes "0" back after each request.
    ''' </summary>
    Private intDirection As Integer
    ''' <summary>
    ''' Set by Show_Organizations_ByPage before the grid binds and read in Bound_Organizations for
    ''' every row, so it must be set before DataBind.
    ''' </summary>
    Private blnDoSearch As Boolean = False
    ''' <summary>
    ''' RunCheck gates access in Page_Load and IsAdministrator decides archive visibility; Page_Load
    ''' releases the object at its end.
    ''' </summary>
    Private objSecurityCheck As New SecurityCheck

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
    ''' Clamps the page size, checks access, works out sort and page from the query string or from
    ''' posted hidden fields, loads the grid, then refreshes the paging labels and hidden state for
    ''' the next postback.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intSortBy As Integer

        ' A configured page size of 0 becomes 10 and 500 becomes 200; the lower bound also keeps
        ' the page-count division from dividing by zero.
        If intCRMPageSize < 1 Then
            intCRMPageSize = 10
        End If

        If intCRMPageSize > 200 Then
            intCRMPageSize = 200
        End If

        objSecurityCheck.ConnectionString = strConnect
        ' Response.Redirect with one argument ends the request, so a failed check never reaches
        ' the grid code.
        If Not objSecurityCheck.RunCheck() Then
            objSecurityCheck = Nothing
            Response.Redirect("crm_denied.aspx?errorid=1001")
        Else
            ' The user ID is kept in a hidden field so Show_Organizations_ByPage can pass it to
            ' the stored procedure; a non-numeric value is sent as 0 there.
            hdnUserID.Value = CType(Session("HD_USER"), UserDetails).UserID
        End If

        If Not Page.IsPostBack Then
            ' The sign of SortBy encodes direction: a positive number sorts that column ascending,
            ' a negative one descending.
            If IsNumeric(Request.QueryString("SortBy")) = True Then
                hdnSortBy.Value = Request.QueryString("SortBy")
            End If

            'Get the value from Page and how many records will be shown on each Page
            If IsNumeric(Request.QueryString("PageNum")) = True Then
                ' A non-numeric PageNum is ignored and the page stays at 1.
                intPageNum = CInt(Request.QueryString("PageNum"))
                lstPageNum.Value = CStr(intPageNum)
            End If

            'Get any filters that have been defined in the query string
            If Request.QueryString("AFilter") <> "" Then
                hdnAFilter.Value = Request.QueryString("AFilter")
            End If

            ' With no sort supplied, column 1 ascending is the default.
            If hdnSortBy.Value = "" Then
                intSortBy = 1
            Else
                intSortBy = CInt(hdnSortBy.Value)
            End If

            Call Show_Organizations_ByPage(intSortBy)
        Else
            ' Must run before Show_Organizations_ByPage rebinds the grid, because MarkAsDelete
            ' walks gvOrganizations.Rows to pair each posted checkbox with its organization ID.
            If IsNumeric(hdnDelete.Value) Then
                If CInt(hdnDelete.Value) = 1 Then
                    Call MarkAsDelete()
                End If
            End If

            ' Expects hdnSortBy and hdnMaxPages to hold the numbers written by the previous
            ' render; Show_Organizations_ByPage and the end of Page_Load write them.
            intSortBy = CInt(hdnSortBy.Value)
            intMaxPages = CInt(hdnMaxPages.Value)
            If IsNumeric(hdnDir.Value) Then
                intDirection = CInt(hdnDir.Value)
            End If
            
            ' Example: dropdown value "3" with hdnDir "1" gives page 4; with 5 pages a result of 6
            ' becomes 5, and 0 becomes 1.
            intPageNum = CInt(lstPageNum.Value) + intDirection
            If intPageNum < 1 Then
                intPageNum = 1
            End If

            ' The upper clamp runs after the lower one; hdnMaxPages is at least 1 from the
            ' previous render, so the page never ends below 1.
            If intPageNum > intMaxPages Then
                intPageNum = intMaxPages
            End If
            Call Show_Organizations_ByPage(intSortBy)
        End If

        ' Written after the data load because Show_Organizations_ByPage resets intPageNum to 1
        ' when no records match.
        lblPageNum.Text = intPageNum.ToString
        ' Integer "/" yields a Double in VB, so 45 records at 10 per page gives Ceiling(4.5) = 5
        ' pages; zero records would give 0, so it is forced to 1.
        intMaxPages = CInt(Math.Ceiling(intTotalRecords / intCRMPageSize))
        If intTotalRecords = 0 Then intMaxPages = 1
        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString
        ' Needs the final intMaxPages and intPageNum, so it must follow both assignments.
        Call SetPaging()
        lstPageNum.Value = intPageNum.ToString
        hdnMaxPages.Value = intMaxPages.ToString
        ' Resets the offset so a later postback that is not a page move keeps the current page.
        hdnDir.Value = "0"
        objSecurityCheck = Nothing
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Rebuilds the page dropdown with one item per page (value and text both the page number) and
    ''' selects the current page.
    ''' </summary>
    Public Sub SetPaging()
        Dim intX As Integer

        lstPageNum.Items.Clear()
        intX = 1
        If intMaxPages > 0 Then
            For intX = 1 To intMaxPages
                lstPageNum.Items.Add(New ListItem(CStr(intX), CStr(intX)))

                If intPageNum = intX Then
                    ' Items are zero-based while pages start at 1, hence intX - 1.
                    lstPageNum.Items(intX - 1).Selected = True
                End If
            Next
        Else
            ' Fallback single entry when intMaxPages is zero or negative.
            lstPageNum.Items.Add(New ListItem("1", "1"))
        End If

    End Sub

    ''' <summary>
    ''' Saves the archive flag for every row on the current grid page: a checked box sets
    ''' ToBeDeleted to 1 and an unchecked box sets it back to 0, one UPDATE per row with no shared
    ''' transaction.
    ''' </summary>
    Public Sub MarkAsDelete()
        Dim intX As Integer
        Dim chkDelete As CheckBox
        Dim hdnOrganizationID As System.Web.UI.HtmlControls.HtmlInputHidden
        Dim objRow As GridViewRow
        Dim objDB As Database = New SqlDatabase(strConnect)
        Dim objCommand As DbCommand

        intX = 0
        For Each objRow In gvOrganizations.Rows
            ' Rows are fetched by the running index intX, which moves in step with the For Each,
            ' so row N's checkbox pairs with row N's hidden ID.
            chkDelete = CType(gvOrganizations.Rows(intX).FindControl("chkDelete"), CheckBox)
            hdnOrganizationID = CType(gvOrganizations.Rows(intX).FindControl("hdnOrganizationID"), HtmlInputHidden)
            If chkDelete.Checked = True Then
                strSQL = "Update tbl_VCRMOrganization Set ToBeDeleted = 1 Where OrganizationID = @OrganizationID"
            Else
                strSQL = "Update tbl_VCRMOrganization Set ToBeDeleted = 0 Where OrganizationID = @OrganizationID"
            End If
            objCommand = objDB.GetSqlStringCommand(strSQL)
            ' The ID travels as a parameter rather than inside the SQL text.
            objDB.AddInParameter(objCommand, "OrganizationID", DbType.String, hdnOrganizationID.Value)
            objDB.ExecuteNonQuery(objCommand)
            intX = intX + 1
        Next

        ' Clears the request flag so the next postback does not save again unless the client sets
        ' it.
        hdnDelete.Value = "0"
    End Sub

    ''' <summary>
    ''' Returns a SQL fragment beginning with " Where", or an empty string when hdnUsing is not
    ''' numeric. It combines an optional date range, optional primary and secondary category IDs,
    ''' and either a keyword clause from GetKeywords or the AddressNumber = 1 restriction.
    ''' </summary>
    Function Get_SearchCriteria() As String
        Dim ReqCriteria As String = ""
        Dim rdrSearchFields As SqlDataReader
        Dim strFieldName As String
        Dim strKeywords As String
        Dim strSDate As String
        Dim strEDate As String
        Dim strDateField As String
        Dim objFormat As New DateFormatTools(strConnect)
        objFormat.Region = oGlobalSettings.Region

        ' TotalBytes is an Integer, so any posted body counts as True; posted search values are
        ' copied into the hidden controls so they survive into later renders.
        If Request.TotalBytes Then
            hdnKeywords.Value = Request.Form("hdnKeywords")
            hdnUsing.Value = Request.Form("hdnUsing")
            hdnSearchWithin.Value = Request.Form("hdnSearchWithin")
            hdnDateField.Value = Request.Form("hdnDateField")
            hdnSDate.Value = Request.Form("hdnSDate")
            hdnEDate.Value = Request.Form("hdnEDate")
            hdnCategory1.Value = Request.Form("hdnCategory1")
            hdnCategory2.Value = Request.Form("hdnCategory2")
        End If

        If IsNumeric(hdnUsing.Value) = True Then
            If IsNumeric(hdnDateField.Value) = True Then
                If CInt(hdnDateField.Value) > 0 Then
                    strDateField = hdnDateField.Value
                    ' Looks up the column name for the selected date field, which must be a
                    ' FieldTypeID 2 row whose SearchWithinID matches hdnDateField.
                    strSQL = "Select * From tbl_VCRMSearchableFields WHERE ParentTypeID = 1 AND FieldTypeID = " & 2 & " " & " AND SearchWithinID = " & CInt(strDateField) & " Order By SearchWithinID"
                    Dim objDB As Database = New SqlDatabase(strConnect)
                    rdrSearchFields = CType(objDB.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

                    ' When no field row matches, no date clause is added but the reader is still
                    ' closed below.
                    If rdrSearchFields.Read = True Then
                        strFieldName = CStr(rdrSearchFields("FieldName"))
                        strSDate = hdnSDate.Value
                        strEDate = hdnEDate.Value

                        If strSDate <> "" And strEDate <> "" Then
                            ' Dates are normalized for the configured region and written back, so
                            ' the next render posts the normalized form.
                            strSDate = objFormat.CorrectFormat(strSDate, True)
                            hdnSDate.Value = strSDate
                            strEDate = objFormat.CorrectFormat(strEDate, True)
                            hdnEDate.Value = strEDate
                            ' DateDiff(d, start, field) >= 0 keeps records on or after the start
                            ' day, and DateDiff(d, end, field) <= 0 keeps those on or before the
                            ' end day; both bounds are inclusive.
                            ReqCriteria = " Where (DateDiff(d, '" & Replace(strSDate, "'", "''") & "', " & strFieldName & ") >=0 And DateDiff(d, '" & Replace(strEDate, "'", "''") & "', " & strFieldName & ") <=0 ) "
                        Else
                            ' With only one bound supplied, the range is open on the other side.
                            If strSDate <> "" Then
                                strSDate = objFormat.CorrectFormat(strSDate, True)
                                hdnSDate.Value = strSDate
                                ReqCriteria = " Where (DateDiff(d, '" & Replace(strSDate, "'", "''") & "', " & strFieldName & ") >=0) "
                            Else
                                If strEDate <> "" Then
                                    strEDate = objFormat.CorrectFormat(strEDate, True)
                                    hdnEDate.Value = strEDate
                                    ReqCriteria = " Where (DateDiff(d, '" & Replace(strEDate, "'", "''") & "', " & strFieldName & ") <=0 ) "
                                End If
                            End If
                        End If
                    End If

                    rdrSearchFields.Close()
                    rdrSearchFields = Nothing
                End If
            End If

            ' Each category filter is joined with And to any earlier clause, or starts the Where
            ' clause itself.
            If IsNumeric(hdnCategory1.Value) = True Then
                If ReqCriteria <> "" Then
                    ReqCriteria = ReqCriteria & " And tbl_VCRMOrganizationCategory.PrimaryCategoryID = " & CInt(hdnCategory1.Value)
                Else
                    ReqCriteria = " Where tbl_VCRMOrganizationCategory.PrimaryCategoryID = " & CInt(hdnCategory1.Value)
                End If
            End If

            If IsNumeric(hdnCategory2.Value) = True Then
                If ReqCriteria <> "" Then
                    ReqCriteria = ReqCriteria & " And tbl_VCRMOrganizationCategory.SecondaryCategoryID = " & CInt(hdnCategory2.Value)
                Else
                    ReqCriteria = " Where tbl_VCRMOrganizationCategory.SecondaryCategoryID = " & CInt(hdnCategory2.Value)
                End If
            End If

            ' With keywords, the AddressNumber restriction is not applied, so rows for other
            ' address numbers can appear; Bound_Organizations greys those rows.
            If hdnKeywords.Value <> "" Then
                strKeywords = hdnKeywords.Value
                If ReqCriteria <> "" Then
                    ReqCriteria = ReqCriteria & "And " & GetKeywords(strKeywords)
                Else
                    ReqCriteria = " Where " & GetKeywords(strKeywords)
                End If
            Else
                If ReqCriteria <> "" Then
                    ReqCriteria = ReqCriteria & " And AddressNumber = 1"
                Else
                    ReqCriteria = " Where AddressNumber = 1"
                End If
            End If
        End If

        objFormat = Nothing

        Return ReqCriteria
    End Function

    ''' <summary>
    ''' Builds a parenthesized OR-chain of LIKE tests over the searchable fields (ParentTypeID 1,
    ''' FieldTypeID 1 or 3). hdnUsing 0 matches each space-separated word anywhere in a field; any
    ''' other value uses the whole string as the pattern. hdnSearchWithin 0 searches every field,
    ''' otherwise only fields with that SearchWithinID.
    ''' </summary>
    Function GetKeywords(Keywords As String) As String
        'This function just pulls searchable fields and creates the keyword search for them.
        Dim ReqCriteria As String
        Dim strUsing As String = hdnUsing.Value
        Dim strSearchWithin As String = hdnSearchWithin.Value
        Dim intNumFields As Integer
        Dim intSearchWithin As Integer
        Dim intRowCount As Integer
        Dim intSearchKeywordLoop As Integer = 0
        Dim strKeywords As String
        Dim arrKeywords() As String
        Dim dsSearchFields As DataSet
        Dim strFieldName As String
        Dim intSearchOrder As Integer
        Dim intCurrentSearchOrder As Integer = 1

        ReqCriteria = ""

        ' Quotes are doubled before splitting so each word can sit inside a SQL string literal.
        strKeywords = Replace(Keywords, "'", "''")
        'check if multiple keywords were entered
        arrKeywords = Split(strKeywords, " ", -1)

        'Get all the searchable fields
        strSQL = "Select * From tbl_VCRMSearchableFields WHERE ParentTypeID = 1 AND (FieldTypeID = 1 OR FieldTypeID = 3) ORDER BY SearchWithinID, SearchOrder"
        Dim objDB As Database = New SqlDatabase(strConnect)
        dsSearchFields = objDB.ExecuteDataSet(CommandType.Text, strSQL)
        intNumFields = dsSearchFields.Tables(0).Rows.Count
        ' Reassigned by every loop below, so this first value is never read.
        intSearchKeywordLoop = UBound(arrKeywords)
        If intNumFields > 0 Then
            ' Get_SearchCriteria only calls here after checking that hdnUsing is numeric.
            If CInt(strUsing) = 0 Then
                If CInt(strSearchWithin) = 0 Then
                    ' Example: words "red box" over fields F1 and F2 give "F1 Like '%red%'  Or F1
                    ' Like '%box%' Or F2 Like '%red%'  Or F2 Like '%box%' ", so any word in any
                    ' field matches.
                    For intRowCount = 0 To intNumFields - 1
                        strFieldName = CStr(dsSearchFields.Tables(0).Rows(intRowCount)("FieldName"))
                        For intSearchKeywordLoop = 0 To UBound(arrKeywords)
                            ReqCriteria = ReqCriteria & strFieldName & " Like '%" & arrKeywords(intSearchKeywordLoop) & "%' "
                            ' Puts " Or " between words but not after the last; a single word has
                            ' UBound 0 and gets none.
                            If (intSearchKeywordLoop <> UBound(arrKeywords)) And UBound(arrKeywords) <> 0 Then
                                ReqCriteria = ReqCriteria & " Or "
                            End If
                        Next
                        If intRowCount < intNumFields - 1 Then
                            ReqCriteria = ReqCriteria & " Or "
                        End If
                    Next
                Else
                    'need to check for sub searches requiring "and". Exmample Name: john smith and phone: 5557895
                    Dim ReqCriteria2 As String = ""
                    Dim arrCriteria() As String
                    ' A "/" splits the input into two word groups. The first group's words feed
                    ' the FieldTypeID 3 fields of the first SearchOrder, and when SearchOrder
                    ' changes, the second group takes over (the first group is reused if there is
                    ' no "/").
                    arrCriteria = Split(strKeywords, "/", -1)
                    arrKeywords = Split(arrCriteria(0), " ", -1)
                    intSearchKeywordLoop = UBound(arrKeywords)

                    For intRowCount = 0 To intNumFields - 1
                        intSearchWithin = CInt(dsSearchFields.Tables(0).Rows(intRowCount)("SearchWithinID"))
                        strFieldName = CStr(dsSearchFields.Tables(0).Rows(intRowCount)("FieldName"))
                        intSearchOrder = CInt(dsSearchFields.Tables(0).Rows(intRowCount)("SearchOrder"))

                        ' FieldTypeID 3 fields form AND-joined groups by SearchOrder; FieldTypeID
                        ' 1 fields in the Else branch are simply OR-ed on using whichever word
                        ' group is current.
                        If CInt(dsSearchFields.Tables(0).Rows(intRowCount)("FieldTypeID")) = 3 Then
                            If CInt(strSearchWithin) = intSearchWithin Then
                                ' Example: "ann lee/123", with field A at SearchOrder 1 and field
                                ' B at SearchOrder 2, gives "A Like '%ann%'  Or A Like '%lee%' )
                                ' AND (B Like '%123%' ", and the outer parentheses added at the
                                ' end close it. intCurrentSearchOrder starts at 1, so the first
                                ' grouped field is expected to have SearchOrder 1.
                                If intSearchOrder <> intCurrentSearchOrder Then
                                    ReqCriteria2 = ReqCriteria2 & ") AND"
                                    If arrCriteria.Length > 1 Then
                                        arrKeywords = Split(arrCriteria(1), " ", -1)
                                        intSearchKeywordLoop = UBound(arrKeywords)
                                    End If
                                End If
                                For intSearchKeywordLoop = 0 To UBound(arrKeywords)
                                    ' Empty entries from repeated spaces are skipped here, so they
                                    ' add no clause.
                                    If arrKeywords(intSearchKeywordLoop) <> "" Then
                                        If ReqCriteria2 = "" Then
                                            ReqCriteria2 = strFieldName & " Like '%" & arrKeywords(intSearchKeywordLoop) & "%' "
                                        Else
                                            ' A fragment ending in "AND" means a group was just
                                            ' closed, so the next test opens a new parenthesis
                                            ' instead of adding " Or ".
                                            If String.Compare(Right(ReqCriteria2, 3), "AND") = 0 Then
                                                ReqCriteria2 = ReqCriteria2 & " (" & strFieldName & " Like '%" & arrKeywords(intSearchKeywordLoop) & "%' "
                                            Else
                                                ReqCriteria2 = ReqCriteria2 & " Or " & strFieldName & " Like '%" & arrKeywords(intSearchKeywordLoop) & "%' "
                                            End If

                                        End If
                                    End If
                                Next
                                intCurrentSearchOrder = intSearchOrder
                            End If
                        Else
                            If CInt(strSearchWithin) = intSearchWithin Then
                                For intSearchKeywordLoop = 0 To UBound(arrKeywords)
                                    If arrKeywords(intSearchKeywordLoop) <> "" Then
                                        If ReqCriteria2 = "" Then
                                            ReqCriteria2 = strFieldName & " Like '%" & arrKeywords(intSearchKeywordLoop) & "%' "
                                        Else
                                            ReqCriteria2 = ReqCriteria2 & " Or " & strFieldName & " Like '%" & arrKeywords(intSearchKeywordLoop) & "%' "
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    Next
                    ReqCriteria = ReqCriteria & ReqCriteria2
                End If
            Else
                ' In this mode no % is added, so the test acts as equality unless the user typed
                ' LIKE wildcards.
                If CInt(strSearchWithin) = 0 Then
                    For intRowCount = 0 To intNumFields - 1
                        strFieldName = CStr(dsSearchFields.Tables(0).Rows(intRowCount)("FieldName"))
                        ReqCriteria = ReqCriteria & strFieldName & " LIKE '" & strKeywords & "' "
                        If intRowCount < intNumFields - 1 Then
                            ReqCriteria = ReqCriteria & " Or "
                        End If
                    Next
                Else
                    Dim ReqCriteria2 As String = ""
                    For intRowCount = 0 To intNumFields - 1
                        intSearchWithin = CInt(dsSearchFields.Tables(0).Rows(intRowCount)("SearchWithinID"))
                        strFieldName = CStr(dsSearchFields.Tables(0).Rows(intRowCount)("FieldName"))

                        If CInt(strSearchWithin) = intSearchWithin Then
                            If ReqCriteria2 = "" Then
                                ReqCriteria2 = strFieldName & " LIKE '" & strKeywords & "' "
                            Else
                                ReqCriteria2 = ReqCriteria2 & " Or "
                                ReqCriteria2 = ReqCriteria2 & strFieldName & " LIKE '" & strKeywords & "' "
                            End If
                        End If
                    Next

                    ReqCriteria = ReqCriteria & ReqCriteria2
                End If
            End If
        End If

        dsSearchFields = Nothing
        ' A keyword search that matched no searchable field becomes "1=0", which returns no rows
        ' instead of producing empty parentheses.
        If ReqCriteria = "" Then
            ReqCriteria = "1=0"
        End If
        ReqCriteria = "(" & ReqCriteria & ") "

        Return ReqCriteria
    End Function

    ''' <summary>
    ''' Assembles the final criteria (search, archive visibility, first-letter filter), calls
    ''' sp_Get_ManagedOrganizations_By_Page for one page, binds the grid and rebuilds the six
    ''' sortable header links.
    ''' </summary>
    Sub Show_Organizations_ByPage(ByVal SortBy As Integer)
        'this sub sorts and shows the grid based upon the fields selected, using the sp_Get_ManagedOrganizations_By_Page procedure
        Dim ReqCriteria As String = ""
        Dim objDB As SqlDatabase
        Dim objCommand As DbCommand
        Dim ds As DataSet
        Dim intSortBy As Integer
        Dim strImage As String
        Dim intRowCount As Integer
        Dim arrHeader(6) As String
        Dim arrImage(6) As String
        Dim arrHeaderText() As String = New String(6) {}

        ReqCriteria = Get_SearchCriteria()

        ' An empty result means no search state was posted; the default restriction applies and
        ' grid column 0, used by the search timestamp icon, is hidden.
        If ReqCriteria = "" Then
            ReqCriteria = " Where AddressNumber = 1"
            blnDoSearch = False
            gvOrganizations.Columns(0).Visible = False
        Else
            blnDoSearch = True
            gvOrganizations.Columns(0).Visible = True
        End If

        ' Non-administrators never see rows flagged ToBeDeleted and never see the archive
        ' controls; administrators see them only while chkShowArchive is checked.
        If objSecurityCheck.IsAdministrator = False Then
            ReqCriteria = ReqCriteria & " And ToBeDeleted <> 1"
            chkShowArchive.Visible = False
            lblShowArchive.Visible = False
            gvOrganizations.Columns(10).Visible = False
        Else
            If chkShowArchive.Checked = False Then
                ReqCriteria = ReqCriteria & " And ToBeDeleted <> 1"
                gvOrganizations.Columns(10).Visible = False
                btnArchive.Visible = False
            Else
                gvOrganizations.Columns(10).Visible = True
                btnArchive.Visible = True
                btnArchive.Value = "Archive"
                gvOrganizations.Columns(10).HeaderText = "Archived"
            End If
        End If

        ' Each character of hdnAFilter becomes a prefix test: "ABC" gives " AND (Name1 LIKE 'A%'
        ' OR Name1 LIKE 'B%'  OR Name1 LIKE 'C%' )"; empty or "All" adds no filter.
        If hdnAFilter.Value <> "" And hdnAFilter.Value <> "All" Then
            If hdnAFilter.Value.Length > 1 Then
                ReqCriteria = ReqCriteria & " AND (Name1 LIKE '" & Replace(Mid(hdnAFilter.Value, 1, 1), "'", "''") & "%' "
                For intRowCount = 1 To hdnAFilter.Value.Length - 1
                    ReqCriteria = ReqCriteria & " OR Name1 LIKE '" & Replace(Mid(hdnAFilter.Value, intRowCount + 1, 1), "'", "''") & "%' "
                Next intRowCount

                ReqCriteria = ReqCriteria & ")"
            Else
                ReqCriteria = ReqCriteria & " AND Name1 LIKE '" & Replace(hdnAFilter.Value, "'", "''") & "%'"
            End If
        End If

        objDB = New SqlDatabase(strConnect)
        objCommand = objDB.GetStoredProcCommand("sp_Get_ManagedOrganizations_By_Page")

        'add parameters for stored procedure
        If IsNumeric(hdnUserID.Value) Then
            ' Without a numeric user ID the procedure receives 0.
            objDB.AddInParameter(objCommand, "UserID", SqlDbType.Int, CInt(hdnUserID.Value))
        Else
            objDB.AddInParameter(objCommand, "UserID", SqlDbType.Int, 0)
        End If
        objDB.AddInParameter(objCommand, "ReqCriteria", SqlDbType.NVarChar, ReqCriteria)
        ' Example: SortBy -3 sends column 3 with SortOrder -1; SortBy 0 also counts as descending
        ' because it is below 1.
        objDB.AddInParameter(objCommand, "SortBy", SqlDbType.Int, Math.Abs(SortBy))
        ' Written back so the next postback rebuilds the same sort.
        Me.hdnSortBy.Value = SortBy
        If SortBy < 1 Then
            objDB.AddInParameter(objCommand, "SortOrder", SqlDbType.Int, -1)
        Else
            objDB.AddInParameter(objCommand, "SortOrder", SqlDbType.Int, 1)
        End If

        objDB.AddInParameter(objCommand, "CurrentPage", SqlDbType.Int, intPageNum)
        objDB.AddInParameter(objCommand, "PageSize", SqlDbType.Int, intCRMPageSize)
        ' The 4 is the byte size of the int output parameter; its value is read only after
        ' ExecuteDataSet has run the procedure.
        objDB.AddOutParameter(objCommand, "TotalRecords", SqlDbType.Int, 4)
        ds = objDB.ExecuteDataSet(objCommand)
        intTotalRecords = CInt(objDB.GetParameterValue(objCommand, "TotalRecords"))
        Me.gvOrganizations.DataSource = ds.Tables(0).DefaultView
        Me.gvOrganizations.DataBind()
        ' With no matches the page goes back to 1 and lblSysMsg is shown.
        If intTotalRecords = 0 Then
            intPageNum = 1
            lblSysMsg.Visible = True
        Else
            lblSysMsg.Visible = False
        End If

        ' Now set the header display
        For intRowCount = 1 To 6
            ' The sorted column's link carries the negated value so clicking it reverses
            ' direction; every other column links to its positive index. Example: SortBy 2 makes
            ' column 2 call CmdSort(-2) with the ascending image and column 5 call CmdSort(5).
            If intRowCount = Math.Abs(SortBy) Then
                intSortBy = SortBy * -1

                If SortBy < 1 Then
                    strImage = "<img " & "src=""../../images/descending.png"" />"
                Else
                    strImage = "<img " & "src=""../../images/ascending.png"" />"
                End If
            Else
                intSortBy = intRowCount
                strImage = ""
            End If

            arrHeader(intRowCount) = intSortBy
            arrImage(intRowCount) = strImage
        Next

        ' Index 0 of these arrays is unused; headers 1 to 6 line up with the sort numbers.
        arrHeaderText(1) = oGlobalSettings.SysLabels.Item("SysLabel101")

        arrHeaderText(2) = "Primary Contact"

        arrHeaderText(3) = oGlobalSettings.SysLabels.Item("SysLabel121")
        arrHeaderText(4) = oGlobalSettings.SysLabels.Item("SysLabel124")
        arrHeaderText(5) = oGlobalSettings.SysLabels.Item("SysLabel126")
        arrHeaderText(6) = oGlobalSettings.SysLabels.Item("SysLabel128")

        For intRowCount = 1 To 6
            ' Sort header n goes on grid column n + 3, so headers fill columns 4 to 9; column 10
            ' is the archive column toggled above.
            gvOrganizations.Columns(intRowCount + 3).HeaderText = "<a " & " href=""javascript:CmdSort(" & arrHeader(intRowCount) & ");"" style=""text-decoration:none"" title=""Click to sort"">" & arrHeaderText(intRowCount) & "</a>&nbsp;" & arrImage(intRowCount)
        Next intRowCount
    End Sub

    ''' <summary>
    ''' Fills each data or separator row from its DataRowView: client click handlers, status icons
    ''' (search history, unread email, notes, lock), archive state, encoded text fields,
    ''' click-to-dial, mail and web links, and the primary contact.
    ''' </summary>
    Sub Bound_Organizations(ByVal objSender As System.Object, ByVal objArgs As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gvOrganizations.RowDataBound
        Dim drvDataRow As DataRowView
        Dim hypEmail As HyperLink
        Dim hypWeb As HyperLink
        Dim hdnOrganizationID As System.Web.UI.HtmlControls.HtmlInputHidden
        Dim chkDelete As CheckBox
        Dim imgLock As System.Web.UI.WebControls.Image
        Dim imgSearch As System.Web.UI.WebControls.Image
        Dim imgEmail As System.Web.UI.WebControls.Image
        Dim imgNote As System.Web.UI.WebControls.Image
        Dim strWebSite As String
        Dim strWebSiteDisp As String
        Dim lblPrimaryContact As Label
        Dim lblOrganization As Label
        Dim lblTelephone As Label
        Dim lblFax As Label
        Dim strTelephone As String = String.Empty

        If objArgs.Row.RowType = DataControlRowType.DataRow Or objArgs.Row.RowType = DataControlRowType.Separator Then
            drvDataRow = CType(objArgs.Row.DataItem, DataRowView)
            hypEmail = CType(objArgs.Row.FindControl("hypEmail"), HyperLink)
            hypWeb = CType(objArgs.Row.FindControl("hypWeb"), HyperLink)
            hdnOrganizationID = CType(objArgs.Row.FindControl("hdnOrganizationID"), HtmlInputHidden)
            chkDelete = CType(objArgs.Row.FindControl("chkDelete"), CheckBox)
            imgLock = CType(objArgs.Row.FindControl("imgLock"), System.Web.UI.WebControls.Image)
            imgSearch = CType(objArgs.Row.FindControl("imgSearch"), System.Web.UI.WebControls.Image)
            imgEmail = CType(objArgs.Row.FindControl("imgEmail"), System.Web.UI.WebControls.Image)
            imgNote = CType(objArgs.Row.FindControl("imgNote"), System.Web.UI.WebControls.Image)
            lblPrimaryContact = CType(objArgs.Row.FindControl("lblPrimaryContact"), Label)
            lblOrganization = CType(objArgs.Row.FindControl("lblOrganization"), Label)
            lblTelephone = CType(objArgs.Row.FindControl("lblTelephone"), Label)
            lblFax = CType(objArgs.Row.FindControl("lblFax"), Label)

            If Not IsDBNull(drvDataRow("IsPrivate")) Then
                Dim boolPrivate As Boolean = CBool(drvDataRow("IsPrivate"))
            End If

            ' Click selects the row and opens its summary; double-click opens it for editing, both
            ' keyed by OrganizationID.
            objArgs.Row.Attributes("onclick") = "CmdRecordClick(this);CmdOpenSummary('" & drvDataRow("OrganizationID").ToString & "');"
            objArgs.Row.Attributes("ondblclick") = "CmdEditOrganization('" & drvDataRow("OrganizationID").ToString & "');"

            ' Only during a search; each row then runs one extra query through GetLastSearchDate
            ' to build its tooltip.
            If blnDoSearch = True Then
                imgSearch.Attributes("onmouseover") = "this.style.cursor='hand'"
                imgSearch.Attributes("onclick") = "CmdRecordSearchTime('" & drvDataRow("OrganizationID").ToString & "');"
                imgSearch.ImageUrl = "../../images/time.png"
                imgSearch.ImageAlign = ImageAlign.AbsMiddle
                imgSearch.Visible = True

                Dim strSearchDate As String = GetLastSearchDate(drvDataRow("OrganizationID").ToString())
                imgSearch.AlternateText = strSearchDate
                imgSearch.ToolTip = strSearchDate
            End If

            If Not IsDBNull(drvDataRow("ToBeDeleted")) Then
                If CBool(drvDataRow("ToBeDeleted")) = True Then
                    ' Pre-checking the box means a later MarkAsDelete save keeps this row flagged
                    ' unless the user clears it.
                    chkDelete.Checked = True
                    objArgs.Row.CssClass = "datagridArchiveRow"
                End If

            End If

            If Not IsDBNull(drvDataRow("UnreadEmail")) Then
                If CInt(drvDataRow("UnreadEmail")) > 0 Then
                    imgEmail.ImageUrl = "../../images/email1.png"
                    imgEmail.ImageAlign = ImageAlign.AbsMiddle
                    imgEmail.Visible = True
                End If
            End If

            If Not IsDBNull(drvDataRow("NoteCount")) Then
                If CInt(drvDataRow("NoteCount")) > 0 Then
                    imgNote.ImageUrl = "../../images/notes.png"
                    imgNote.ImageAlign = ImageAlign.AbsMiddle
                    imgNote.Visible = True
                    imgNote.ToolTip = "Notes"
                    imgNote.AlternateText = "Notes"
                End If
            End If

            If Not IsDBNull(drvDataRow("RecordLockedBy")) Then
                If IsNumeric(drvDataRow("RecordLockedBy")) Then
                    If CInt(drvDataRow("RecordLockedBy")) <> 0 Then
                        imgLock.Attributes("onmouseover") = "this.style.cursor='hand'"
                        ' The locking user's ID is passed to the unlock script, and the tooltip
                        ' shows LOCKFN then LOCKLN when present.
                        imgLock.Attributes("onclick") = "CmdUnlockRecord('" & drvDataRow("OrganizationID").ToString & "', " & CInt(drvDataRow("RecordLockedBy")).ToString & ");"
                        imgLock.ImageUrl = "../../images/lock1.png"
                        imgLock.ImageAlign = ImageAlign.AbsMiddle
                        imgLock.Visible = True

                        If Not IsDBNull(drvDataRow("LOCKFN")) Then
                            imgLock.AlternateText = CStr(drvDataRow("LOCKFN"))
                            imgLock.ToolTip = CStr(drvDataRow("LOCKFN"))
                        End If

                        If Not IsDBNull(drvDataRow("LOCKLN")) Then
                            imgLock.AlternateText = imgLock.AlternateText & " " & CStr(drvDataRow("LOCKLN"))
                            imgLock.ToolTip = imgLock.ToolTip & " " & CStr(drvDataRow("LOCKLN"))
                        End If
                    End If
                End If
            End If

            hdnOrganizationID.Value = drvDataRow("OrganizationID").ToString

            If Not IsDBNull(drvDataRow("Name1")) Then
                lblOrganization.Text = Server.HtmlEncode(CStr(drvDataRow("Name1")))
            Else
                lblOrganization.Text = ""
            End If

            If Not IsDBNull(drvDataRow("Telephone1")) Then
                strTelephone = CStr(drvDataRow("Telephone1"))
                ' The dial icon appears only for a non-empty number when the dialer integration
                ' setting is on; apostrophes become %27 so the number cannot close the JavaScript
                ' string literal.
                If Not String.IsNullOrEmpty(strTelephone) And AppConfiguration.Enable3CXIntegration Then
                    lblTelephone.Text = "<img title=""click to dial"" src=""../../images/makecall.png"" hspace=""4"" vspace=""0"" border=""0"" style=""cursor:pointer"" " _
                        & "onclick=""javascript:void(window.open('../../phone_dialer.aspx?telephone=" & Replace(Server.UrlEncode(strTelephone), "'", "%27") & "', 'PhoneDialer', 'width=400,height=320,left=100,top=100'))""/>" _
                        & Server.HtmlEncode(strTelephone)

                Else
                    lblTelephone.Text = Server.HtmlEncode(strTelephone)
                End If
            Else
                ' A null telephone leaves strTelephone at its initial empty value.
                lblTelephone.Text = strTelephone
            End If

            If Not IsDBNull(drvDataRow("Fax1")) Then
                lblFax.Text = Server.HtmlEncode(CStr(drvDataRow("Fax1")))
            Else
                lblFax.Text = ""
            End If

            If Not IsDBNull(drvDataRow("EmailAddress1")) Then
                hypEmail.Text = CStr(drvDataRow("EmailAddress1"))
                hypEmail.NavigateUrl = "mailto:" & CStr(drvDataRow("EmailAddress1"))
            Else
                hypEmail.Text = ""
                hypEmail.NavigateUrl = ""
                hypEmail.Target = ""
            End If

            If Not IsDBNull(drvDataRow("WebSiteURL")) Then
                strWebSite = CStr(drvDataRow("WebSiteURL"))
                strWebSiteDisp = strWebSite
                If strWebSite <> "" Then
                    If InStr(strWebSite, "http://") = 0 AndAlso InStr(strWebSite, "https://") = 0 Then
                        strWebSite = "http://" & CStr(drvDataRow("WebSiteURL"))
                    End If
                End If

                hypWeb.Text = strWebSiteDisp
                hypWeb.NavigateUrl = strWebSite
                hypWeb.Target = "_blank"
            Else
                hypWeb.Text = ""
                hypWeb.NavigateUrl = ""
                hypWeb.Target = ""
            End If

            If Not IsDBNull(drvDataRow("AddressNumber")) Then
                If CInt(drvDataRow("AddressNumber")) > 1 Then
                    ' Rows for address numbers above 1 are greyed, appended to any existing inline
                    ' style.
                    objArgs.Row.Attributes("style") = objArgs.Row.Attributes("style") & "color: #676767;"
                End If
            End If

            If Not IsDBNull(drvDataRow("PrimaryContactID")) Then
                Dim PrimaryContactId As Guid = drvDataRow("PrimaryContactID")
                ' The contact name is shown only when the ID is non-null, not the empty GUID, and
                ' the name itself is non-null.
                If Not PrimaryContactId.Equals(Guid.Empty) Then
                    If Not IsDBNull(drvDataRow("PrimaryContact")) Then
                        lblPrimaryContact.Text = Server.HtmlEncode(CStr(drvDataRow("PrimaryContact")))
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds tooltip text: a fixed first line, then up to five search dates for the organization,
    ''' newest first, one per line, each followed by " - " and its keywords when those are
    ''' non-empty. With no history only the first line is returned.
    ''' </summary>
    Function GetLastSearchDate(OrganizationID As String) As String
        'this function returns the last 5 search dates for CRMSearchDates 
        Dim objCRMFormatTools As New CRMDateFormatTools
        Dim StringSearchDateToolTip As String = "Timestamp this search"
        Dim rdrData As SqlDataReader

        strSQL = "Select Top 5 * From tbl_VCRMSearchDates Where ParentID = @ParentID And ParentTypeID = 1 " & " Order By SearchDate DESC"
        Dim objDB As Database = New SqlDatabase(strConnect)
        Dim objCommand As DbCommand = objDB.GetSqlStringCommand(strSQL)
        ' The organization ID is passed as a parameter; ParentTypeID 1 limits the lookup to
        ' organization records, as in the other queries here.
        objDB.AddInParameter(objCommand, "ParentID", DbType.String, OrganizationID)
        rdrData = CType(objDB.ExecuteReader(objCommand), SqlDataReader)
        While rdrData.Read
            StringSearchDateToolTip = StringSearchDateToolTip & vbCrLf & objCRMFormatTools.DisplayFormat(CDate(rdrData("SearchDate")))
            If CStr(rdrData("SearchKeywords")) <> "" Then
                StringSearchDateToolTip = StringSearchDateToolTip & " - " & CStr(rdrData("SearchKeywords"))
            End If
        End While
        rdrData.Close()
        rdrData = Nothing

        Return StringSearchDateToolTip
    End Function

End Class
