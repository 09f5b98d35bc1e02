' Lists function records from tbl_VCRMFunction one page at a time, with column sorting, search
' filters, a starting-letter filter and archive marking for administrators. Page_Load checks
' access, then reads the sort, page and filter from the query string on first load, or from hidden
' fields on postback. It then calls Show_Functions_ByPage, which builds a WHERE clause through
' Get_SearchCriteria and GetKeywords, runs a paging stored procedure and binds the grid;
' Bound_Functions formats each bound row. After binding, Page_Load works out the page count and
' rebuilds the page list through SetPaging. The class fields intPageNum, intTotalRecords,
' intMaxPages and strSQL are shared across these methods, and the hidden fields carry state from
' one request to the next.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports AlreRen.belroLor.Library

Public Class FunctionList
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Field initialisers run in declaration order, so this settings object must stay declared
    ''' before the fields below that read the region, DSN and page size from it.
    ''' </summary>
    Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

    Dim intRegion As Integer = oGlobalSettings.Region

    Dim strConnect As String = oGlobalSettings.CRMDSN

    Dim strSQL As String

    ''' <summary>
    ''' On postback this is read from hdnMaxPages to clamp the page number, then recalculated from
    ''' intTotalRecords once the query has run.
    ''' </summary>
    Dim intMaxPages As Integer = 0

    ''' <summary>
    ''' Clamped to the range 1..200 in Page_Load before any query uses it.
    ''' </summary>
    Dim intCRMPageSize As Integer = oGlobalSettings.CRMPageSize
    Dim intPageNum As Integer = 1
    ''' <summary>
    ''' Filled from the TotalRecords output parameter in Show_Functions_ByPage; the page count is
    ''' derived from it.
    ''' </summary>
    Dim intTotalRecords As Integer = 0
    ''' <summary>
    ''' Offset added to the selected page on postback. hdnDir is reset to "0" at the end of every
    ''' load, so a postback that does not set it stays on the same page.
    ''' </summary>
    Dim intDirection As Integer

    ''' <summary>
    ''' Created in Page_Load before any query, because both the search date parsing and the row date
    ''' display use it.
    ''' </summary>
    Dim objDateFormat As DateFormatTools

    ''' <summary>
    ''' Replaced by the user returned from the security check, whose UserID drives the profile and
    ''' administrator checks.
    ''' </summary>
    Dim objUserDetails As New UserDetails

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

        ' Response.Redirect(url) ends the response, so none of the code below runs when CRM events
        ' are disabled.
        If (AppConfiguration.EnableCRMEvents = False) Then
            Response.Redirect("crm_denied.aspx?errorid=1003")
        End If

        objDateFormat = New DateFormatTools(strConnect)

        objUserDetails.ConnectionString = strConnect

        ' For example, a configured size of 0 becomes 10 and a size of 500 becomes 200.
        If intCRMPageSize < 1 Then intCRMPageSize = 10
        If intCRMPageSize > 200 Then intCRMPageSize = 200

        Dim Security = New SecurityCheck

        Security.ConnectionString = strConnect

        ' A user who fails the check is redirected; otherwise their details are kept for the later
        ' permission checks.
        If Not Security.RunCheck Then
            Response.Redirect("crm_denied.aspx?ErrorID=1001")
        Else
            objUserDetails = Security.UserDetails
            Security.UserID = objUserDetails.UserID
        End If

        If Page.IsPostBack = False Then

            ' First request: the query string seeds the hidden fields that later postbacks read
            ' back. Non-numeric values are ignored.
            If IsNumeric(Request.QueryString("SortBy")) = True Then
                hdnSortBy.Value = Request.QueryString("SortBy")
            End If
            If IsNumeric(Request.QueryString("PageNum")) = True Then
                intPageNum = Request.QueryString("PageNum")

                lstPageNum.Value = CStr(intPageNum)
            End If

            If Not Request.QueryString("AFilter") = "" Then
                hdnAFilter.Value = Request.QueryString("AFilter")
            End If

            Dim lngSortBy As Integer

            ' With no sort given, the default of 1 sorts by the first column in ascending order.
            If hdnSortBy.Value = "" Then
                lngSortBy = 1
            Else
                lngSortBy = CInt(hdnSortBy.Value)
            End If

            ' The security profile is checked only on the first load, not on postbacks.
            CheckSecurityProfile()

            Show_Functions_ByPage(lngSortBy)

        Else
            'check whether it is a delete operation
            If IsNumeric(hdnDelete.Value) = True Then
                ' The client sets hdnDelete to 1 before posting, so the archive flags are saved
                ' before the grid is queried and rebound.
                If CInt(hdnDelete.Value) = 1 Then
                    MarkAsDelete()
                End If
            End If

            ' hdnSortBy is always written by Show_Functions_ByPage during rendering, so it holds a
            ' number on postback.
            Dim lngSortBy As Integer = CInt(hdnSortBy.Value)

            intMaxPages = hdnMaxPages.Value
            If IsNumeric(hdnDir.Value) = True Then
                intDirection = hdnDir.Value
            End If
            ' Example: page 3 selected with hdnDir -1 gives page 2. Page 5 of 5 with +1 gives 6,
            ' which is clamped back to 5.
            intPageNum = CInt(lstPageNum.Value) + intDirection
            If intPageNum < 1 Then intPageNum = 1
            If intPageNum > intMaxPages Then intPageNum = intMaxPages

            Show_Functions_ByPage(lngSortBy)
        End If

        ' Set after the query because Show_Functions_ByPage resets intPageNum to 1 when nothing
        ' matches.
        lblPageNum.Text = intPageNum.ToString

        ' Example: 45 records at 10 per page gives Ceiling(4.5) = 5. Zero records would give 0
        ' pages, so 1 is used instead.
        intMaxPages = Math.Ceiling(intTotalRecords / intCRMPageSize)
        If intTotalRecords = 0 Then intMaxPages = 1

        lblNumPages.Text = intMaxPages.ToString

        lblNumRecords.Text = intTotalRecords.ToString

        ' SetPaging clears and refills the list, so the selected value is written again after it.
        SetPaging()
        lstPageNum.Value = intPageNum.ToString
        hdnMaxPages.Value = intMaxPages.ToString
        hdnDir.Value = "0"

        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Rebuilds the page drop-down with entries 1..intMaxPages and selects the current page. The
    ''' item index is i - 1 because list items are zero-based while page numbers start at 1.
    ''' </summary>
    Sub SetPaging()
        lstPageNum.Items.Clear()

        Dim i As Integer = 1

        If intMaxPages > 0 Then

            For i = 1 To intMaxPages
                lstPageNum.Items.Add(New System.Web.UI.WebControls.ListItem(CStr(i), CStr(i)))
                If intPageNum = i Then
                    lstPageNum.Items(i - 1).Selected = True
                End If
            Next
        Else
            ' Keeps at least one entry so the list always has a value to post back.
            lstPageNum.Items.Add(New System.Web.UI.WebControls.ListItem("1", "1"))
        End If
    End Sub

    ''' <summary>
    ''' Writes every grid row's checkbox state back to ToBeDeleted, setting 1 when checked and 0
    ''' when unchecked, so unticking a row restores it. It runs on postback before the grid is
    ''' rebound, so it reads the rows posted from the previous render.
    ''' </summary>
    Sub MarkAsDelete()

        Dim i As Integer = 0
        Dim MyDataGridItem As DataGridItem

        Dim db As Database = New SqlDatabase(strConnect)

        For Each MyDataGridItem In dgFunctions.Items

            Dim FunctionIDHidden As HtmlControls.HtmlInputHidden

            ' The counter i walks the Items collection in step with the For Each.
            Dim MyCheckBox As CheckBox = CType(dgFunctions.Items(i).FindControl("chkDelete"), CheckBox)
            FunctionIDHidden = CType(dgFunctions.Items(i).FindControl("hdnFunctionID"), HtmlControls.HtmlInputHidden)

            If MyCheckBox.Checked = True Then
                strSQL = "Update tbl_VCRMFunction Set ToBeDeleted = 1 Where FunctionID = @FunctionID"
            Else
                strSQL = "Update tbl_VCRMFunction Set ToBeDeleted = 0 Where FunctionID = @FunctionID"
            End If

            Dim cmdUpdate As DbCommand = db.GetSqlStringCommand(strSQL)
            ' The ID comes from the hidden field that Bound_Functions filled for the row.
            db.AddInParameter(cmdUpdate, "FunctionID", DbType.String, FunctionIDHidden.Value)

            db.ExecuteNonQuery(cmdUpdate)

            i = i + 1
        Next
        ' Clears the flag so the next postback does not repeat the update.
        hdnDelete.Value = "0"
    End Sub

    ''' <summary>
    ''' Returns either an empty string or a clause starting with " Where " that joins the date
    ''' range, category and keyword conditions with And. Nothing is added unless hdnUsing is
    ''' numeric.
    ''' </summary>
    Function Get_SearchCriteria() As String

        Dim strCriteria As String = ""

        ' When the request has a body, the posted search values are copied into the hidden
        ' controls so they survive into the next render.
        If Request.TotalBytes <> 0 Then
            hdnKeywords.Value = Request.Form("hdnKeywords")
            hdnUsing.Value = Request.Form("hdnUsing")
            hdnSearchWithin.Value = Request.Form("hdnSearchWithin")
            hdnDateField.Value = Request.Form("hdnDateField")
            hdnSDate.Value = Request.Form("hdnSDate")
            hdnEDate.Value = Request.Form("hdnEDate")
            hdnCategory1.Value = Request.Form("hdnCategory1")
        End If

        If IsNumeric(hdnUsing.Value) Then

            'just check now to see if the user has searched date, category, keyword fields
            If IsNumeric(hdnDateField.Value) = True Then
                If CInt(hdnDateField.Value) > 0 Then

                    ' Looks up the column name of the date field chosen by SearchWithinID. That
                    ' FieldName is then placed into the clause as the column to compare.
                    strSQL = "Select * From tbl_VCRMSearchableFields WHERE ParentTypeID = 3 AND FieldTypeID = 2 " & _
                        " AND SearchWithinID = @SearchWithinID Order By SearchWithinID"

                    Dim db As Database = New SqlDatabase(strConnect)

                    Dim cmdFields As DbCommand = db.GetSqlStringCommand(strSQL)
                    db.AddInParameter(cmdFields, "SearchWithinID", DbType.Int32, CInt(hdnDateField.Value))

                    Dim datareader As System.Data.IDataReader = db.ExecuteReader(cmdFields)

                    If datareader.Read Then

                        ' DateDiff(d, start, field) >= 0 keeps rows on or after the start day, and
                        ' DateDiff(d, end, field) <= 0 keeps rows on or before the end day.
                        ' Example: a field value four days after the start gives 4, so the row is
                        ' included.
                        If Not hdnSDate.Value = "" And Not hdnEDate.Value = "" Then
                            strCriteria = " Where (DateDiff(d, '" & Replace(objDateFormat.CorrectFormat(hdnSDate.Value, True), "'", "''") & "', " & CStr(datareader.Item("FieldName")) & ") >=0 And " & _
                                "DateDiff(d, '" & Replace(objDateFormat.CorrectFormat(hdnEDate.Value, True), "'", "''") & "', " & CStr(datareader.Item("FieldName")) & ") <=0 ) "
                        Else
                            ' With only one bound given, the range is open on the other side.
                            If Not hdnSDate.Value = "" Then
                                strCriteria = " Where (DateDiff(d, '" & Replace(objDateFormat.CorrectFormat(hdnSDate.Value, True), "'", "''") & "', " & CStr(datareader.Item("FieldName")) & ") >=0) "
                            ElseIf Not hdnEDate.Value = "" Then
                                strCriteria = " Where (DateDiff(d, '" & Replace(objDateFormat.CorrectFormat(hdnEDate.Value, True), "'", "''") & "', " & CStr(datareader.Item("FieldName")) & ") <=0 ) "
                            End If
                        End If

                    End If
                    datareader.Close()
                    datareader = Nothing

                End If
            End If


            'check for category
            If IsNumeric(hdnCategory1.Value) Then
                ' CInt keeps the appended category value numeric.
                If Not strCriteria = "" Then
                    strCriteria &= " And FunctionCategoryID = " & CInt(hdnCategory1.Value)
                Else
                    strCriteria = " Where FunctionCategoryID = " & CInt(hdnCategory1.Value)
                End If

            End If

            'Check if any keywords have been entered and whether it uses the operator AND or OR
            If Not hdnKeywords.Value = "" Then

                If Not strCriteria = "" Then
                    strCriteria &= "And " & GetKeywords(hdnKeywords.Value)
                Else
                    strCriteria = " Where " & GetKeywords(hdnKeywords.Value)
                End If
            End If

        End If

        Get_SearchCriteria = strCriteria

    End Function

    ''' <summary>
    ''' Builds a bracketed OR expression over the keyword fields (FieldTypeID = 1). A hdnUsing of 0
    ''' matches each word separately with LIKE '%word%'; any other value matches the whole phrase
    ''' with LIKE and no wildcards. A hdnSearchWithin of 0 searches every keyword field; any other
    ''' value searches only the field whose SearchWithinID equals it.
    ''' </summary>
    Function GetKeywords(ByVal Keywords As String) As String

        Dim strUsing As String = hdnUsing.Value
        Dim strWithin As String = hdnSearchWithin.Value

        Dim arrKeywords() As String
        Dim strOutput As String
        Dim intLastKeyword As Integer = 0
        Dim strModKeywords As String

        ' Quotes are doubled once here, before splitting, so both the word list and the whole
        ' phrase use the escaped text.
        strModKeywords = Replace(Keywords, "'", "''")

        arrKeywords = Split(strModKeywords, " ")

        strSQL = "Select * From tbl_VCRMSearchableFields WHERE ParentTypeID = 3 AND FieldTypeID = 1 ORDER BY SearchWithinID"

        Dim db As Database = New SqlDatabase(strConnect)

        Dim ds As DataSet
        Dim intRecords As Integer
        Dim i, j As Integer

        ds = db.ExecuteDataSet(CommandType.Text, strSQL)

        intRecords = ds.Tables(0).Rows.Count

        ' Index of the last word, so a single word gives 0.
        intLastKeyword = UBound(arrKeywords)

        If intRecords > 0 Then

            Dim fieldname1 As String
            Dim SearchWithinID1 As Integer

            Dim strField As String

            'Check if the user is concerned with all three fields firstname, lastname and companyname
            If CType(strUsing, Integer) = 0 Then

                'check whether he wants the operator AND or OR
                If CType(strWithin, Integer) = 0 Then

                    For i = 0 To intRecords - 1
                        fieldname1 = ds.Tables(0).Rows(i).Item("FieldName")

                        'Loop through the number of criteria to get the required SQL
                        For j = 0 To intLastKeyword
                            ' Example: fields A and B with the words x and y give A Like '%x%' Or
                            ' A Like '%y%' Or B Like '%x%' Or B Like '%y%'.
                            strOutput = strOutput & fieldname1 & " Like " & "'%" & arrKeywords(j) & "%' "

                            ' Puts Or between the words of one field but not after the last word.
                            If Not j = intLastKeyword And Not intLastKeyword = 0 Then
                                strOutput &= " Or "
                            End If

                        Next

                        'check whether its the last element in the arraylist, we should not append the OR clause
                        If Not i >= intRecords - 1 Then
                            ' Joins the groups for each field with Or, but not after the last
                            ' field.
                            strOutput &= " Or "
                        End If

                    Next

                Else

                    ' Collects terms only for the field whose SearchWithinID matches, joining them
                    ' with Or.
                    strField = ""

                    For i = 0 To intRecords - 1
                        SearchWithinID1 = ds.Tables(0).Rows(i).Item("SearchWithinID")
                        fieldname1 = ds.Tables(0).Rows(i).Item("FieldName")

                        'compare the searchwithinID to get the fieldname
                        If CType(strWithin, Integer) = SearchWithinID1 Then

                            For j = 0 To intLastKeyword
                                If strField = "" Then
                                    strField = fieldname1 & " Like " & "'%" & arrKeywords(j) & "%' "
                                Else
                                    strField &= " Or " & fieldname1 & " Like " & "'%" & arrKeywords(j) & "%' "
                                End If
                            Next
                        End If

                    Next
                    strOutput &= strField

                End If

            Else
                'Check if he wants to search for the exact keyword
                If CType(strWithin, Integer) = 0 Then

                    For i = 0 To intRecords - 1

                        fieldname1 = ds.Tables(0).Rows(i).Item("FieldName")
                        ' There are no wildcards here, so LIKE matches the whole phrase as typed
                        ' against each field.
                        strOutput = strOutput & fieldname1 & " LIKE '" & strModKeywords & "' "

                        If Not i >= intRecords - 1 Then
                            strOutput &= " Or "
                        End If

                    Next

                Else

                    strField = ""

                    For i = 0 To intRecords - 1
                        SearchWithinID1 = ds.Tables(0).Rows(i).Item("SearchWithinID")
                        fieldname1 = ds.Tables(0).Rows(i).Item("FieldName")

                        'compare the searchwithinID to get the fieldname
                        If CType(strWithin, Integer) = SearchWithinID1 Then

                            If strField = "" Then
                                strField = fieldname1 & " LIKE " & "'" & strModKeywords & "' "
                            Else
                                strField &= " Or "
                                strField &= fieldname1 & " LIKE " & "'" & strModKeywords & "' "
                            End If
                        End If

                    Next
                    strOutput &= strField

                End If

            End If

        End If

        ds = Nothing

        ' When no field matched, "1=0" keeps the clause valid while returning no rows.
        If strOutput = "" Then
            strOutput = "1=0"
        End If

        ' The brackets keep these Or terms from mixing with the And conditions around them.
        strOutput = "(" & strOutput & ") "

        GetKeywords = strOutput

        Return GetKeywords

    End Function


    ''' <summary>
    ''' Builds the full criteria, adds the archive and starting-letter filters, calls
    ''' sp_Get_Functions_By_Page for the current page, binds the grid and rewrites the sortable
    ''' column headers.
    ''' </summary>
    Sub Show_Functions_ByPage(ByVal SortBy As Integer)

        Dim strCriteria As String = ""

        strCriteria = Get_SearchCriteria()

        ' The default condition gives the clause a Where, so the " AND ..." fragments added below
        ' always have something to attach to.
        If strCriteria = "" Then
            strCriteria &= " Where AddressNumber = 1"
        End If

        Dim Security As New SecurityCheck

        Security.ConnectionString = strConnect
        Security.UserID = objUserDetails.UserID

        ' Administrators can show archived rows through chkShowArchive. Column 5 holds the archive
        ' checkboxes, and its header link calls CmdDelete.
        If Security.IsAdministrator Then

            If chkShowArchive.Checked = False Then

                strCriteria &= " AND tbl_VCRMFunction.ToBeDeleted <> 1"
                dgFunctions.Columns(5).Visible = False
            Else
                dgFunctions.Columns(5).Visible = True
            End If

            dgFunctions.Columns(5).HeaderText = "<a href=""javascript:CmdDelete();"" style=""text-decoration:none"">Archive</a>"
        Else
            ' Non-administrators never see rows marked ToBeDeleted and cannot see the archive
            ' controls.
            strCriteria &= " AND tbl_VCRMFunction.ToBeDeleted <> 1"

            chkShowArchive.Visible = False
            lblShowArchive.Visible = False

            dgFunctions.Columns(5).Visible = False

        End If

        If Not hdnAFilter.Value = "" Then

            ' A prefix match: the letter filter "B" keeps names starting with B.
            strCriteria &= " AND FunctionName LIKE '" & Replace(hdnAFilter.Value, "'", "''") & "%'"
        End If

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim cmd As DbCommand = db.GetStoredProcCommand("sp_Get_Functions_By_Page")
        db.AddInParameter(cmd, "ReqCriteria", SqlDbType.NVarChar, strCriteria)

        ' The sign of SortBy encodes the direction. Example: -3 sends SortBy 3 with SortOrder -1,
        ' which means descending on the third field.
        db.AddInParameter(cmd, "SortBy", SqlDbType.Int, Math.Abs(SortBy))

        ' Stored so the next postback can read the current sort back.
        hdnSortBy.Value = CStr(SortBy)

        If SortBy < 1 Then
            db.AddInParameter(cmd, "SortOrder", SqlDbType.Int, -1)
        Else
            db.AddInParameter(cmd, "SortOrder", SqlDbType.Int, 1)
        End If

        db.AddInParameter(cmd, "CurrentPage", SqlDbType.Int, intPageNum)
        db.AddInParameter(cmd, "PageSize", SqlDbType.Int, intCRMPageSize)

        ' Receives the number of matching rows across all pages, not just the current page.
        db.AddOutParameter(cmd, "TotalRecords", SqlDbType.Int, 4)

        Dim dsvPeople As DataSet = db.ExecuteDataSet(cmd)

        intTotalRecords = db.GetParameterValue(cmd, "TotalRecords")

        dgFunctions.DataSource = dsvPeople.Tables(0).DefaultView

        dgFunctions.DataBind()

        ' When nothing matches, the page is reset and the message label is shown.
        If intTotalRecords = 0 Then
            'reset pagenum
            intPageNum = 1
            lblSysMsg.Visible = True
        Else
            lblSysMsg.Visible = False
        End If

        ' These arrays are indexed 1..5 to match the sort numbers; element 0 is not used.
        Dim SortI(5) As String
        Dim i, SortB As Integer
        Dim SortSpan1(5) As String
        Dim sortimage As String

        ' The link for the active column carries the negated value, so clicking it toggles the
        ' direction, while every other column links to ascending order. Example: SortBy 2 gives
        ' column 2 CmdSort(-2) with the ascending image; SortBy -2 gives CmdSort(2) with the
        ' descending image.
        For i = 1 To 5
            If i = Math.Abs(SortBy) Then
                SortB = CInt(SortBy * -1)
                If SortBy < 1 Then
                    sortimage = "<img src=""../../images/descending.png"">"
                Else
                    sortimage = "<img src=""../../images/ascending.png"">"
                End If
            Else
                SortB = i
                sortimage = ""
            End If
            SortI(i) = CStr(SortB)
            SortSpan1(i) = sortimage
        Next

        Dim SortS(5) As String

        SortS(1) = "Event"
        SortS(2) = "Venue"
        SortS(3) = "Event Date"
        SortS(4) = "Date Entered"
        SortS(5) = "Last Updated"

        For i = 1 To 5
            ' Sort number i maps to grid column i - 1.
            dgFunctions.Columns(i - 1).HeaderText = "<a  href=""javascript:CmdSort(" & SortI(i) & ");"" style=""text-decoration:none""" & _
                "title=""Click to sort"">" & SortS(i) & "</a>" & "&nbsp;" & SortSpan1(i)
        Next

        ' Column 3 is hidden after its header has been set.
        dgFunctions.Columns(3).Visible = False
    End Sub

    ''' <summary>
    ''' Handles data rows only, skipping headers and footers. It sets the client click and
    ''' double-click handlers, marks archived rows, formats the dates and stores the row ID used by
    ''' MarkAsDelete.
    ''' </summary>
    Sub Bound_Functions(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)

        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            'if its the item or alternating item

            Dim drwView As DataRowView = CType(objArgs.Item.DataItem, DataRowView)

            Dim FunctionIDHidden As HtmlControls.HtmlInputHidden
            Dim MyCheckBox As CheckBox

            Dim FunctionDateLabel As Label, DateEnteredLabel As Label
            Dim LastUpdatedLabel As Label

            Dim VenueLabel As Label

            MyCheckBox = CType(objArgs.Item.FindControl("chkDelete"), CheckBox)

            FunctionDateLabel = CType(objArgs.Item.FindControl("lblFunctionDate"), Label)
            DateEnteredLabel = CType(objArgs.Item.FindControl("lblDateEntered"), Label)
            LastUpdatedLabel = CType(objArgs.Item.FindControl("lblLastUpdated"), Label)
            VenueLabel = CType(objArgs.Item.FindControl("lblVenue"), Label)

            objArgs.Item.Attributes("style") = "cursor:'default'"

            objArgs.Item.Attributes("title") = "Double Click To Edit Event"

            objArgs.Item.Attributes("onclick") = "CmdRecordClick(this);"

            ' FunctionID must hold a Guid, or this cast throws.
            objArgs.Item.Attributes("ondblclick") = "CmdEditFunction('" & CType(drwView("FunctionID"), Guid).ToString & "');"

            ' Archived rows start with their checkbox ticked and are highlighted. That checkbox
            ' state is what MarkAsDelete writes back on the next delete postback.
            If Not IsDBNull(drwView("ToBeDeleted")) Then
                If CBool(drwView("ToBeDeleted")) Then
                    MyCheckBox.Checked = True
                    objArgs.Item.Attributes("style") = "color: #FFFFFF; background-color: #A9054A"

                End If
            End If

            ' Null dates are shown blank; other dates go through the shared display format.
            If Not IsDBNull(drwView("FunctionDate")) Then
                FunctionDateLabel.Text = objDateFormat.DisplayFormat(CType(drwView("FunctionDate"), Date), True)
            Else
                FunctionDateLabel.Text = ""
            End If

            If Not IsDBNull(drwView("DateEntered")) Then
                DateEnteredLabel.Text = objDateFormat.DisplayFormat(CType(drwView("DateEntered"), Date), True)
            Else
                DateEnteredLabel.Text = ""
            End If

            If Not IsDBNull(drwView("LastUpdated")) Then
                LastUpdatedLabel.Text = objDateFormat.DisplayFormat(CType(drwView("LastUpdated"), Date), True)
            Else
                LastUpdatedLabel.Text = ""
            End If

            If Not IsDBNull(drwView("VenueName")) Then
                VenueLabel.Text = CType(drwView("VenueName"), String)
            Else
                VenueLabel.Text = ""
            End If

            FunctionIDHidden = CType(objArgs.Item.FindControl("hdnFunctionID"), HtmlControls.HtmlInputHidden)

            ' MarkAsDelete reads this value to know which record a checkbox belongs to.
            FunctionIDHidden.Value = drwView("FunctionID").ToString


        End If

    End Sub

    ''' <summary>
    ''' Redirects to the same denial page if the user has no security group, is not in the default
    ''' profile group, or cannot view records.
    ''' </summary>
    Sub CheckSecurityProfile()

        Dim objCRMSecurityProfile As New CRMSecurityProfile

        objCRMSecurityProfile.ConnectionString = strConnect
        objCRMSecurityProfile.UserID = objUserDetails.UserID

        ' The required group is the default CRM security profile ID from the global settings.
        Dim intSecurityProfileID As Integer = oGlobalSettings.DefaultCRMSecurityProfileID

        If objCRMSecurityProfile.UserHasSecurityGroup = "" Then
            Response.Redirect("crm_denied.aspx?errorid=1002")
        ElseIf Not objCRMSecurityProfile.UserInSecurityGroup(CStr(intSecurityProfileID)) Then
            Response.Redirect("crm_denied.aspx?errorid=1002")
        ElseIf objCRMSecurityProfile.CanViewRecords = False Then
            Response.Redirect("crm_denied.aspx?errorid=1002")
        End If

        objCRMSecurityProfile = Nothing
    End Sub

End Class
