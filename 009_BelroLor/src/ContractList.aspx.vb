' Shows a paged, sortable grid of contracts to a user who passes a security check, filtered by
' status, optional contact or organization, an optional date range and optional keywords.
' Page_Load reads the filters from the query string on first load, or from hidden fields on
' postback. It then calls Show_Contracts_ByPage, which builds a WHERE fragment through
' Get_SearchCriteria and GetKeywords and runs a stored procedure. The hidden fields hdnSortBy,
' hdnMaxPages and hdnDir and the lstPageNum list carry paging state between postbacks. Page_Load
' can only compute the page count after the query has set intTotalRecords.
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Web.UI
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports AlreRen.belroLor.Library

Partial Class ContractList
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Must stay declared before the fields that read from it, because instance field initializers
    ''' run in declaration order.
    ''' </summary>
    Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

    ''' <summary>
    ''' Connection string used by the security check and by every query on the page.
    ''' </summary>
    Dim strConnect As String = oGlobalSettings.CRMDSN
    Dim strSQL As String
    ''' <summary>
    ''' On postback this is first read from hdnMaxPages to clamp the requested page, then recomputed
    ''' from intTotalRecords.
    ''' </summary>
    Dim intMaxPages As Integer = 0

    Dim intCRMPageSize As Integer = oGlobalSettings.CRMPageSize

    ''' <summary>
    ''' One-based page number sent to the stored procedure as CurrentPage.
    ''' </summary>
    Dim intPageNum As Integer = 1

    ''' <summary>
    ''' Filled from the stored procedure's TotalRecords output parameter.
    ''' </summary>
    Dim intTotalRecords As Integer = 0
    ''' <summary>
    ''' Offset added to the currently selected page on postback; it stays 0 when hdnDir is not
    ''' numeric.
    ''' </summary>
    Dim intDirection As Integer
    Dim objDateFormat As New AlreRen.belroLor.Library.CRMDateFormatTools
    Dim objSecurityCheck As New SecurityCheck
    ''' <summary>
    ''' Stays -1 unless the security check succeeds; passed to the stored procedure as UserID.
    ''' </summary>
    Dim intUserID As Integer = -1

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

        ' Max size of grid = 200
        If intCRMPageSize < 1 Then
            intCRMPageSize = 10
        End If
        If intCRMPageSize > 200 Then
            intCRMPageSize = 200
        End If

        ' Response.Redirect with one argument ends the response, so a failed check never reaches
        ' the queries below.
        objSecurityCheck.ConnectionString = strConnect
        If Not objSecurityCheck.RunCheck() Then
            objSecurityCheck = Nothing
            Response.Redirect("crm_denied.aspx?errorid=1001")
        Else
            intUserID = objSecurityCheck.UserID
        End If

        Dim intSortBy As Integer

        If Not Me.IsPostBack Then

            ' With no StatusIDs in the query string, the list defaults to status "1"; the text
            ' goes to the stored procedure as is.
            If Request.QueryString("StatusIDs") <> "" Then
                hdnStatusIDs.Value = Request.QueryString("StatusIDs")
            Else
                hdnStatusIDs.Value = "1"
            End If

            If IsNumeric(Request.QueryString("SortBy")) Then
                hdnSortBy.Value = Request.QueryString("SortBy")
            End If

            ' A non-numeric or missing PageNum leaves the page at 1.
            If IsNumeric(Request.QueryString("PageNum")) Then
                intPageNum = Request.QueryString("PageNum")
                lstPageNum.Value = intPageNum
            End If

            hdnContactID.Value = Request.QueryString("ContactID")
            hdnOrganizationID.Value = Request.QueryString("OrganizationID")

            ' An empty sort defaults to column 1 ascending; a negative value means descending (see
            ' Show_Contracts_ByPage).
            If hdnSortBy.Value = "" Then
                intSortBy = 1
            Else
                intSortBy = hdnSortBy.Value
            End If

            Show_Contracts_ByPage(intSortBy)
        Else

            ' On postback the signed sort value is the one Show_Contracts_ByPage wrote on the
            ' previous render, or a new one set by the client.
            intSortBy = hdnSortBy.Value

            intMaxPages = hdnMaxPages.Value

            If IsNumeric(hdnDir.Value) Then
                intDirection = hdnDir.Value
            End If

            ' Requested page is the selected page plus the direction. With page 3 selected and
            ' hdnDir -1 this gives 2. With page 5 of 5 and hdnDir 1 it gives 6, which the clamp
            ' below brings back to 5.
            intPageNum = CInt(lstPageNum.Value) + intDirection

            'Make sure we're not going past first or last page
            If intPageNum < 1 Then
                intPageNum = 1
            End If
            If intPageNum > intMaxPages Then
                intPageNum = intMaxPages
            End If

            Show_Contracts_ByPage(intSortBy)
        End If

        lblPageNum.Text = intPageNum.ToString

        ' Uses floating division before Math.Ceiling, so 45 records at 20 per page give 3 pages.
        intMaxPages = Math.Ceiling(intTotalRecords / intCRMPageSize)

        ' Allow search with no results
        If intTotalRecords = 0 Then intMaxPages = 1

        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString

        ' Must run after intPageNum and intMaxPages hold their final values, because it rebuilds
        ' the page list from them.
        SetPaging()

        Set_Status()

        ' Stores the page and page count for the next postback. hdnDir is reset so a postback
        ' without a direction stays on the same page.
        lstPageNum.Value = intPageNum.ToString
        hdnMaxPages.Value = intMaxPages.ToString

        hdnDir.Value = "0"

        objSecurityCheck = Nothing

        Me.DataBind()

    End Sub

    '*** Handle paging search results
    Sub SetPaging()
        ' Rebuilds the page dropdown with one item per page from 1 to intMaxPages and selects the
        ' current page.
        Dim intPage As Integer
        lstPageNum.Items.Clear()

        If intMaxPages > 0 Then
            For intPage = 1 To intMaxPages
                lstPageNum.Items.Add(New ListItem(intPage, intPage))
                If intPageNum = intPage Then
                    ' Items are zero-based while pages start at 1, hence the minus one.
                    lstPageNum.Items(intPage - 1).Selected = True
                End If
            Next
        Else
            ' With no pages the list still offers page 1.
            lstPageNum.Items.Add(New ListItem("1", "1"))
        End If

    End Sub

    ''' <summary>
    ''' Runs on every request, including postbacks, and rebinds the status list ordered by name; it
    ''' always returns True.
    ''' </summary>
    Function Set_Status() As Boolean

        Dim objDB As Database = New SqlDatabase(strConnect)
        Dim dsStatus As DataSet

        strSQL = "SELECT ContractStatusID, ContractStatus FROM tbl_VCRMContractStatus ORDER BY ContractStatus"

        dsStatus = New DataSet
        dsStatus = objDB.ExecuteDataSet(CommandType.Text, strSQL)
        lstStatus.DataSource = dsStatus.Tables(0).DefaultView
        lstStatus.DataValueField = "ContractStatusID"
        lstStatus.DataTextField = "ContractStatus"
        lstStatus.DataBind()

        dsStatus.Dispose()
        dsStatus = Nothing

        Return True

    End Function


    ' Get Search Criteria
    Function Get_SearchCriteria() As String

        ' Returns a fragment starting with " WHERE ", or an empty string when no date or keyword
        ' condition applies.
        Dim strReqCriteria As String = ""
        Dim objDateFormatTools As New DateFormatTools(strConnect)

        objDateFormatTools.Region = oGlobalSettings.Region

        ' When the request has a body, the hidden fields take the posted items of the same names,
        ' so the criteria below follow the submitted values.
        If Request.TotalBytes <> 0 Then
            hdnKeywords.Value = Request.Form.Item("hdnKeywords")
            hdnUsing.Value = Request.Form.Item("hdnUsing")
            hdnSearchWithin.Value = Request.Form.Item("hdnSearchWithin")
            hdnDateField.Value = Request.Form.Item("hdnDateField")
            hdnSDate.Value = Request.Form.Item("hdnSDate")
            hdnEDate.Value = Request.Form.Item("hdnEDate")
            hdnCategory1.Value = Request.Form.Item("hdnCategory1")
            hdnCategory2.Value = Request.Form.Item("hdnCategory2")
        End If

        Dim dr As SqlDataReader

        ' The date and keyword criteria are only built when hdnUsing is numeric; otherwise the
        ' result stays empty.
        If IsNumeric(hdnUsing.Value) Then

            If IsNumeric(hdnDateField.Value) Then
                ' A positive date field ID selects a searchable date field (ParentTypeID 7,
                ' FieldTypeID 2), whose FieldName column value is placed directly into the
                ' DateDiff expressions.
                If CInt(hdnDateField.Value) > 0 Then

                    strSQL = "Select * From tbl_VCRMSearchableFields WHERE ParentTypeID = 7 AND FieldTypeID = 2  AND SearchWithinID = @SearchWithinID Order By SearchWithinID"
                    Dim objFieldDB As New SqlDatabase(strConnect)
                    Dim cmdField As Common.DbCommand = objFieldDB.GetSqlStringCommand(strSQL)
                    objFieldDB.AddInParameter(cmdField, "SearchWithinID", DbType.Int32, CInt(hdnDateField.Value))
                    dr = CType(objFieldDB.ExecuteReader(cmdField), System.Data.SqlClient.SqlDataReader)

                    If dr.Read Then
                        ' Both dates give an inclusive range. A record 5 days after the start and
                        ' 3 days before the end yields DateDiff values of 5 and -3, which pass the
                        ' >=0 and <=0 tests.
                        If (hdnSDate.Value <> "" And hdnEDate.Value <> "") Then
                            ' Dates are normalized by CorrectFormat, and single quotes are doubled
                            ' before the text goes into the SQL.
                            hdnSDate.Value = objDateFormatTools.CorrectFormat(hdnSDate.Value, True)
                            hdnEDate.Value = objDateFormatTools.CorrectFormat(hdnEDate.Value, True)
                            strReqCriteria = " WHERE (DateDiff(d, '" & Replace(hdnSDate.Value, "'", "''") & "', " & CStr(dr.Item("FieldName")) & ") >=0 AND DateDiff(d, '" & Replace(hdnEDate.Value, "'", "''") & "', " & CStr(dr.Item("FieldName")) & ") <=0 ) "
                        ElseIf (hdnSDate.Value <> "") Then
                            hdnSDate.Value = objDateFormatTools.CorrectFormat(hdnSDate.Value, True)
                            strReqCriteria = " WHERE (DateDiff(d, '" & Replace(hdnSDate.Value, "'", "''") & "', " & CStr(dr.Item("FieldName")) & ") >=0) "
                        ElseIf (hdnEDate.Value <> "") Then
                            hdnEDate.Value = objDateFormatTools.CorrectFormat(hdnEDate.Value, True)
                            strReqCriteria = " WHERE (DateDiff(d, '" & Replace(hdnEDate.Value, "'", "''") & "', " & CStr(dr.Item("FieldName")) & ") <=0 ) "
                        End If
                    End If

                    ' The reader is closed whether or not a matching field row was found.
                    dr.Close()
                    dr = Nothing

                End If
            End If

            ' Keywords join any date condition with AND, or start the WHERE clause themselves.
            If hdnKeywords.Value <> "" Then
                If strReqCriteria <> "" Then
                    strReqCriteria = strReqCriteria & " AND " & GetKeywords(hdnKeywords.Value)
                Else
                    strReqCriteria = " WHERE " & GetKeywords(hdnKeywords.Value)
                End If
            End If

        End If

        objDateFormatTools = Nothing

        Get_SearchCriteria = strReqCriteria

    End Function

    Function GetKeywords(ByVal Keywords As String) As String

        ' Builds a parenthesized condition of LIKE tests. hdnUsing 0 searches word by word, and
        ' any other value matches the whole text. hdnSearchWithin 0 searches all fields, and any
        ' other value picks fields by SearchWithinID.
        Dim strUsing As String = hdnUsing.Value
        Dim strWithin As String = hdnSearchWithin.Value

        Dim strOutput As String
        Dim i As Integer
        Dim j As Integer
        Dim intLastKeyword As Integer = 0
        Dim intFieldID As Integer
        Dim strCheck As String
        Dim arrKeywords() As String
        Dim strModKeywords As String

        ' Quotes are doubled once here, so every branch below embeds already escaped text.
        strModKeywords = Replace(Keywords, "'", "''")
        arrKeywords = Split(strModKeywords, " ")

        ' The order by SearchWithinID, then SearchOrder, is what lets the category branch detect a
        ' change of SearchOrder between rows.
        strSQL = "Select * From tbl_VCRMSearchableFields WHERE ParentTypeID = 7 AND FieldTypeID IN (1, 3) ORDER BY SearchWithinID, SearchOrder"

        Dim objDB As Database = New SqlDatabase(strConnect)
        Dim dsFields As DataSet = objDB.ExecuteDataSet(CommandType.Text, strSQL)

        Dim intRecords As Integer = dsFields.Tables(0).Rows.Count
        intLastKeyword = UBound(arrKeywords)
        Dim intSearchOrder As Integer = 1
        Dim intLastSearchOrder As Integer = 1

        ' With no searchable fields strOutput stays empty and becomes "1=0" below, matching no
        ' rows.
        If intRecords > 0 Then
            If CInt(strUsing) = 0 Then 'all words

                If CInt(strWithin) = 0 Then ' all fields
                    ' Every field is tested against every word, all joined by OR. For fields A and
                    ' B and the words "x y" this gives A LIKE '%x%' OR A LIKE '%y%' OR B LIKE
                    ' '%x%' OR B LIKE '%y%'.
                    For i = 0 To intRecords - 1
                        strCheck = dsFields.Tables(0).Rows(i).Item("FieldName")
                        For j = 0 To intLastKeyword
                            strOutput = strOutput & strCheck & " LIKE '%" & arrKeywords(j) & "%' "
                            If j <> intLastKeyword And intLastKeyword <> 0 Then
                                strOutput = strOutput & " OR "
                            End If
                        Next
                        If i < intRecords - 1 Then
                            strOutput = strOutput & " OR "
                        End If
                    Next
                Else 'specific field
                    Dim strField As String = ""
                    ' For a specific field, the text can hold two word groups separated by "/".
                    ' The group before the slash applies first, and the group after it applies
                    ' once a category's SearchOrder changes.
                    Dim arrFields() As String = Split(strModKeywords, "/")
                    arrKeywords = Split(arrFields(0), " ")
                    intLastKeyword = UBound(arrKeywords)
                    For i = 0 To intRecords - 1
                        intFieldID = dsFields.Tables(0).Rows(i).Item("SearchWithinID")
                        strCheck = dsFields.Tables(0).Rows(i).Item("FieldName")
                        intSearchOrder = dsFields.Tables(0).Rows(i).Item("SearchOrder")
                        ' For category fields, a change of SearchOrder closes the current group
                        ' with ") AND", and the next word opens "(". With fields F1 (order 1) and
                        ' F2 (order 2) and the text "a/b", this gives F1 LIKE '%a%' ) AND (F2 LIKE
                        ' '%b%', balanced by the outer parentheses added at the end.
                        If CInt(dsFields.Tables(0).Rows(i).Item("FieldTypeID")) = 3 Then 'category (multiple fields) 
                            If CInt(strWithin) = intFieldID Then
                                If intSearchOrder <> intLastSearchOrder Then
                                    strField = strField & ") AND"
                                    If arrFields.Length > 1 Then
                                        arrKeywords = Split(arrFields(1), " ")
                                        intLastKeyword = UBound(arrKeywords)
                                    End If
                                End If

                                For j = 0 To intLastKeyword
                                    If arrKeywords(j) <> "" Then
                                        If strField = "" Then
                                            strField = strCheck & " LIKE '%" & arrKeywords(j) & "%' "
                                        Else
                                            ' Case-sensitive check for the trailing "AND" that a
                                            ' SearchOrder change just appended.
                                            If String.Compare(Right(strField, 3), "AND", False) = 0 Then
                                                strField = strField & " (" & strCheck & " LIKE '%" & arrKeywords(j) & "%' "
                                            Else
                                                strField = strField & " OR " & strCheck & " LIKE '%" & arrKeywords(j) & "%' "
                                            End If

                                        End If
                                    End If
                                Next

                                intLastSearchOrder = intSearchOrder
                            End If
                        Else
                            ' Ordinary fields matching the chosen ID OR each non-empty word into
                            ' the condition.
                            If CInt(strWithin) = intFieldID Then
                                For j = 0 To intLastKeyword
                                    If arrKeywords(j) <> "" Then
                                        If strField = "" Then
                                            strField = strCheck & " LIKE '%" & arrKeywords(j) & "%' "
                                        Else
                                            strField = strField & " OR " & strCheck & " LIKE '%" & arrKeywords(j) & "%' "
                                        End If

                                    End If
                                Next
                            End If
                        End If

                    Next

                    strOutput = strOutput & strField

                End If
            Else 'exact match

                ' Exact match compares each field with the whole escaped text without adding
                ' wildcards, ORed across fields.
                If CInt(strWithin) = 0 Then 'all fields
                    For i = 0 To intRecords - 1
                        strCheck = dsFields.Tables(0).Rows(i).Item("FieldName")
                        strOutput = strOutput & strCheck & " LIKE '" & strModKeywords & "' "
                        If i < intRecords - 1 Then
                            strOutput = strOutput & " OR "
                        End If
                    Next
                Else 'specific field
                    Dim strField As String = ""
                    For i = 0 To intRecords - 1
                        intFieldID = dsFields.Tables(0).Rows(i).Item("SearchWithinID")
                        strCheck = dsFields.Tables(0).Rows(i).Item("FieldName")
                        If CInt(strWithin) = intFieldID Then
                            If strField = "" Then
                                strField = strCheck & " LIKE '" & strModKeywords & "' "
                            Else
                                strField = strField & " OR "
                                strField = strField & strCheck & " LIKE '" & strModKeywords & "' "
                            End If
                        End If
                    Next
                    strOutput = strOutput & strField
                End If
            End If
        End If

        dsFields = Nothing

        ' Keeps the caller's WHERE or AND valid even when no field produced a test; "1=0" matches
        ' nothing.
        If strOutput = "" Then
            strOutput = "1=0"
        End If

        strOutput = "(" & strOutput & ") "

        GetKeywords = strOutput

    End Function

    Sub Show_Contracts_ByPage(ByVal SortBy As Integer)

        ' Combines the search criteria with the contact and organization restrictions, fetches one
        ' page from the stored procedure, binds the grid and rewrites the sortable column headers.
        Dim strReqCriteria As String = ""

        strReqCriteria = Get_SearchCriteria()

        'Restrict to Contact and/or Organization
        If (hdnContactID.Value <> "") Then
            If strReqCriteria <> "" Then
                strReqCriteria = strReqCriteria & " AND tbl_VCRMContracts.ContactID = '" & Replace(hdnContactID.Value, "'", "''") & "'"
            Else
                strReqCriteria = "WHERE tbl_VCRMContracts.ContactID = '" & Replace(hdnContactID.Value, "'", "''") & "'"
            End If
        End If
        If (hdnOrganizationID.Value <> "") Then
            If strReqCriteria <> "" Then
                strReqCriteria = strReqCriteria & " AND tbl_VCRMContracts.OrganizationID = '" & Replace(hdnOrganizationID.Value, "'", "''") & "'"
            Else
                strReqCriteria = "WHERE tbl_VCRMContracts.OrganizationID = '" & Replace(hdnOrganizationID.Value, "'", "''") & "'"
            End If
        End If

        Dim Db As SqlDatabase = New SqlDatabase(strConnect)
        Dim dbCommandWrapper As Common.DbCommand
        Dim dsContracts As DataSet

        ' The procedure gets the status list, user, criteria text, sort column, direction, page
        ' and page size, and returns that page's rows plus the TotalRecords output.
        dbCommandWrapper = Db.GetStoredProcCommand("sp_Get_Contracts_By_Page")
        Db.AddInParameter(dbCommandWrapper, "StatusIDs", SqlDbType.VarChar, hdnStatusIDs.Value)
        Db.AddInParameter(dbCommandWrapper, "UserID", SqlDbType.Int, intUserID)
        Db.AddInParameter(dbCommandWrapper, "ReqCriteria", SqlDbType.NVarChar, strReqCriteria)
        ' The sign of SortBy encodes direction. For -3 the procedure gets column 3 with SortOrder
        ' -1, and a zero or negative value always gives -1.
        Db.AddInParameter(dbCommandWrapper, "SortBy", SqlDbType.Int, Math.Abs(SortBy))
        ' The signed value is kept for the next postback.
        hdnSortBy.Value = SortBy
        If SortBy < 1 Then
            Db.AddInParameter(dbCommandWrapper, "SortOrder", SqlDbType.Int, -1)
        Else
            Db.AddInParameter(dbCommandWrapper, "SortOrder", SqlDbType.Int, 1)
        End If
        Db.AddInParameter(dbCommandWrapper, "CurrentPage", SqlDbType.Int, intPageNum)
        Db.AddInParameter(dbCommandWrapper, "PageSize", SqlDbType.Int, intCRMPageSize)
        Db.AddOutParameter(dbCommandWrapper, "TotalRecords", SqlDbType.Int, 4)

        dsContracts = Db.ExecuteDataSet(dbCommandWrapper)

        intTotalRecords = Db.GetParameterValue(dbCommandWrapper, "TotalRecords")

        gvContracts.DataSource = dsContracts.Tables(0).DefaultView
        gvContracts.DataBind()

        ' An empty result resets the page to 1 and shows the no-results message.
        If intTotalRecords = 0 Then
            intPageNum = 1
            lblSysMsg.Visible = True
        Else
            lblSysMsg.Visible = False
        End If

        Dim intSortArray(6) As String
        Dim strSortImageArray(6) As String

        Dim i As Integer
        Dim strTempImg As String
        Dim intNewSort As Integer

        ' Each column link sorts that column ascending, except the current column, whose link
        ' flips the sign. With SortBy 2, column 2 links to CmdSort(-2) and shows the ascending
        ' image, while the others link to CmdSort(i). Index 0 is unused.
        For i = 1 To 6
            If i = Math.Abs(SortBy) Then
                intNewSort = SortBy * -1
                If SortBy < 1 Then
                    strTempImg = "<img src=""../../images/descending.png""" & " />"
                Else
                    strTempImg = "<img src=""../../images/ascending.png""" & " />"
                End If
            Else
                intNewSort = i
                strTempImg = ""
            End If
            intSortArray(i) = intNewSort
            strSortImageArray(i) = strTempImg
        Next

        Dim strColHead(6) As String
        strColHead(1) = "Contract No."
        strColHead(2) = "Title"
        strColHead(3) = "Start Date"
        strColHead(4) = "End Date"
        strColHead(5) = "Status"
        strColHead(6) = "LastUpdated"

        ' Assumes the grid's first six columns appear in this order.
        For i = 1 To 6
            gvContracts.Columns(i - 1).HeaderText = "<a  href=""javascript:CmdSort(" & intSortArray(i) & ");"" style=""text-decoration:none"" title=""Click to sort"">" & strColHead(i) & "</a>&nbsp;" & strSortImageArray(i)
        Next

    End Sub

    ''' <summary>
    ''' Runs for each bound grid row, wiring client-side click and double-click handlers and filling
    ''' the row's labels from the data row.
    ''' </summary>
    Sub Bound_Contracts(ByVal objSender As Object, ByVal objArgs As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gvContracts.RowDataBound

        'Retrieve the Row object that is databound
        Dim RowView As System.Data.DataRowView
        Dim objRow As System.Web.UI.WebControls.GridViewRow
        Dim objContractNum As System.Web.UI.WebControls.Label
        Dim objContractTitle As System.Web.UI.WebControls.Label
        Dim objStartDate As System.Web.UI.WebControls.Label
        Dim objEndDate As System.Web.UI.WebControls.Label
        Dim objContractStatus As System.Web.UI.WebControls.Label
        Dim objLastUpdated As System.Web.UI.WebControls.Label

        '*** Row is being bound.
        If objArgs.Row.RowType = DataControlRowType.DataRow Or objArgs.Row.RowType = DataControlRowType.Separator Then

            RowView = CType(objArgs.Row.DataItem, System.Data.DataRowView)
            objRow = objArgs.Row

            objContractNum = objArgs.Row.FindControl("lblContractNum")
            objContractTitle = objArgs.Row.FindControl("lblContractTitle")
            objStartDate = objArgs.Row.FindControl("lblStartDate")
            objEndDate = objArgs.Row.FindControl("lblEndDate")
            objContractStatus = objArgs.Row.FindControl("lblContractStatus")
            objLastUpdated = objArgs.Row.FindControl("lblLastUpdated")

            objRow.Attributes("style") = "cursor:default;"
            objRow.Attributes("onclick") = "CmdRecordClick(this);"
            ' A double-click passes the row's ContractID to the client-side edit function.
            objRow.Attributes("ondblclick") = "CmdEditContract('" & RowView("ContractID").ToString & "');"

            ' Null values leave a label unchanged, and dates are shown through DisplayFormat.
            If Not IsDBNull(RowView("ContractNum")) Then
                objContractNum.Text = RowView("ContractNum")
            End If
            If Not IsDBNull(RowView("ContractTitle")) Then
                objContractTitle.Text = RowView("ContractTitle")
            End If
            If Not IsDBNull(RowView("StartDate")) Then
                objStartDate.Text = objDateFormat.DisplayFormat(CDate(RowView("StartDate")))
            End If
            If Not IsDBNull(RowView("EndDate")) Then
                objEndDate.Text = objDateFormat.DisplayFormat(CDate(RowView("EndDate")))
            End If
            If Not IsDBNull(RowView("ContractStatus")) Then
                objContractStatus.Text = RowView("ContractStatus")
            End If
            If Not IsDBNull(RowView("LastUpdated")) Then
                objLastUpdated.Text = objDateFormat.DisplayFormat(CDate(RowView("LastUpdated")))
            End If

        End If

    End Sub

End Class
