' Shows contacts in a paged, sortable grid that can be narrowed to one organization, a set of
' last-name initials, or criteria posted from a search form. Page_Load checks access, reads paging
' and sort values from the query string on the first request or from hidden fields on postback,
' applies pending archive or remove actions, and then calls Show_Contacts_ByPage. That method
' builds WHERE-clause text through Get_SearchCriteria and GetKeywords and sends it, with sort and
' paging values, to a stored procedure. Bound_Contacts then adds click handlers, icons and
' tooltips to each bound row. Hidden fields carry sort, page, page count, direction, delete flag,
' organization and filter between requests, and the query helpers share the strSQL field.
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.Text.RegularExpressions

Partial Class ContactList
    Inherits System.Web.UI.Page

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
    ''' Field initializers run in declaration order, so this must stay above the fields that read
    ''' CRMDSN and CRMPageSize from it.
    ''' </summary>
    Private oGlobalSettings As New GlobalSettings
    Private strConnect As String = oGlobalSettings.CRMDSN
    ''' <summary>
    ''' Shared by the query helpers below; each one overwrites it before building its command, so no
    ''' value survives from one helper to the next.
    ''' </summary>
    Private strSQL As String
    ''' <summary>
    ''' On postback this is first restored from hdnMaxPages to clamp the requested page, then
    ''' recomputed from intTotalRecords once the list is loaded.
    ''' </summary>
    Private intMaxPages As Integer = 0
    Private intCRMPageSize As Integer = oGlobalSettings.CRMPageSize
    Private intPageNum As Integer = 1
    Private intTotalRecords As Integer = 0
    ''' <summary>
    ''' Page step sent by the client (for example -1 or +1); hdnDir is reset to "0" at the end of
    ''' every load, so a postback without a step stays on the same page.
    ''' </summary>
    Private intDirection As Integer
    ''' <summary>
    ''' Set by Show_Contacts_ByPage before the grid binds and read by Bound_Contacts during binding
    ''' to decide whether rows get the search-timestamp icon.
    ''' </summary>
    Private blnDoSearch As Boolean = False

    Private objSecurityCheck As New SecurityCheck

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intSortBy As Integer

        ' Keeps the configured page size within 1..200: a setting of 0 becomes 10 and 500 becomes
        ' 200, which also keeps the page-count division from using zero.
        If intCRMPageSize < 1 Then intCRMPageSize = 10
        If intCRMPageSize > 200 Then intCRMPageSize = 200

        'Security Check
        objSecurityCheck.ConnectionString = strConnect

        ' Response.Redirect with one argument ends the response, so nothing below runs for a
        ' denied user.
        If Not objSecurityCheck.RunCheck Then
            objSecurityCheck = Nothing
            Response.Redirect("crm_denied.aspx?errorid=1001")
        Else
            ' The session user's id goes into a hidden field; Show_Contacts_ByPage later passes it
            ' as UserID when it is numeric and 0 otherwise.
            Me.hdnUserID.Value = CType(Session.Item("HD_USER"), UserDetails).UserID
        End If

        ' First request: sort, page, organization and letter filter come from the query string,
        ' and non-numeric SortBy or PageNum values are ignored. With no sort given, sort 1 (first
        ' column, ascending) is used.
        If Not Page.IsPostBack Then
            If IsNumeric(Request.QueryString("SortBy")) Then Me.hdnSortBy.Value = Request.QueryString("SortBy")
            If IsNumeric(Request.QueryString("PageNum")) Then
                intPageNum = CInt(Request.QueryString("PageNum"))
                lstPageNum.Value = intPageNum
            End If
            If Request.QueryString("OrganizationID") <> "" Then Me.hdnOrganizationID.Value = Request.QueryString("OrganizationID")
            If Request.QueryString("AFilter") <> "" Then Me.hdnAFilter.Value = Request.QueryString("AFilter")
            If Me.hdnSortBy.Value = "" Then
                intSortBy = 1
            Else
                intSortBy = Me.hdnSortBy.Value
            End If
            Show_Contacts_ByPage(intSortBy)
        Else
            ' hdnDelete = 1 means the client asked to apply the checkboxes. MarkAsDelete runs
            ' before the grid is rebound, so it reads the rows as last rendered and the reload
            ' below shows the new state.
            If IsNumeric(Me.hdnDelete.Value) Then
                If CInt(Me.hdnDelete.Value) = 1 Then Call MarkAsDelete()
            End If
            ' These hidden fields were written by the previous render, so CInt relies on them
            ' holding numbers.
            intSortBy = CInt(Me.hdnSortBy.Value)
            intMaxPages = CInt(Me.hdnMaxPages.Value)
            If IsNumeric(Me.hdnDir.Value) Then intDirection = CInt(hdnDir.Value)
            ' New page = selected page + step, clamped to 1..intMaxPages. Example: page 3 with
            ' step -1 gives 2; page 5 of 5 with step +1 gives 6, which is clamped back to 5.
            intPageNum = CInt(lstPageNum.Value) + intDirection
            If intPageNum < 1 Then intPageNum = 1
            If intPageNum > intMaxPages Then intPageNum = intMaxPages
            Show_Contacts_ByPage(intSortBy)
        End If
        ' Read after Show_Contacts_ByPage, which resets intPageNum to 1 when the list is empty.
        lblPageNum.Text = intPageNum.ToString
        ' Math.Ceiling rounds up partial pages: 23 records at 10 per page gives 2.3, which rounds
        ' up to 3 pages. With no records the result is 0, so the next line forces 1 and the saved
        ' page count is always at least 1.
        intMaxPages = Math.Ceiling(intTotalRecords / intCRMPageSize)
        If intTotalRecords = 0 Then intMaxPages = 1
        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString
        ' SetPaging rebuilds the page drop-down from intMaxPages and intPageNum, so both must be
        ' final before this call.
        Call SetPaging()
        lstPageNum.Value = intPageNum.ToString
        hdnMaxPages.Value = intMaxPages.ToString
        hdnDir.Value = "0"

        objSecurityCheck = Nothing

        ' Evaluates the page's data-binding expressions after all values above are set.
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Fills the page drop-down with 1..intMaxPages, each item using the page number as both text
    ''' and value, and selects the current page. A non-positive page count still yields a single
    ''' "1".
    ''' </summary>
    Public Sub SetPaging()
        Dim intCounter As Integer = 1
        lstPageNum.Items.Clear()
        If intMaxPages > 0 Then
            For intCounter = 1 To intMaxPages
                lstPageNum.Items.Add(New ListItem(intCounter, intCounter))
                If intPageNum = intCounter Then
                    ' Items are zero-based, so page n sits at index n - 1.
                    lstPageNum.Items(intCounter - 1).Selected = True
                End If
            Next intCounter
        Else
            lstPageNum.Items.Add(New ListItem("1", "1"))
        End If
    End Sub

    ''' <summary>
    ''' Returns the id of the first organization whose Name1 or Name2 equals the given name, or an
    ''' empty string when none matches.
    ''' </summary>
    Public Function GetOrganizationID(ByVal OrganizationName As String) As String
        Dim dtrOrganizations As SqlDataReader
        Dim strOrganizationID As String = ""

        strSQL = "Select OrganizationID From tbl_VCRMOrganization " & _
            " Where Name1 = @OrganizationName Or Name2 = @OrganizationName"

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim cmdOrganization As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmdOrganization, "OrganizationName", SqlDbType.NVarChar, OrganizationName)

        dtrOrganizations = db.ExecuteReader(cmdOrganization)

        If dtrOrganizations.Read Then strOrganizationID = dtrOrganizations("OrganizationID").ToString

        dtrOrganizations.Close()
        dtrOrganizations = Nothing

        Return strOrganizationID
    End Function

    ''' <summary>
    ''' blnMiddleName chooses whether the compared name includes the middle name. Example: with
    ''' False, "Ann Lee" matches FirstName 'Ann' and LastName 'Lee'. Returns the first matching
    ''' ContactID, or an empty string.
    ''' </summary>
    Public Function GetContactID(ByVal blnMiddleName As Boolean, ByVal FullName As String) As String
        Dim dtrContacts As SqlDataReader
        Dim strContactID As String = ""

        If blnMiddleName Then
            ' Under SQL Server's default null handling, a NULL MiddleName makes the whole
            ' concatenation NULL, so such rows never match this form.
            strSQL = "Select ContactID From tbl_VCRMContact" & _
                " Where Convert(NVARCHAR(300), FirstName + ' ' + MiddleName + ' ' + LastName) = @FullName"
        Else
            strSQL = "Select ContactID From tbl_VCRMContact" & _
                " Where Convert(NVARCHAR(300), FirstName + ' ' + LastName) = @FullName"
        End If

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim cmdContact As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmdContact, "FullName", SqlDbType.NVarChar, FullName)

        dtrContacts = db.ExecuteReader(cmdContact)

        If dtrContacts.Read Then strContactID = dtrContacts("ContactID").ToString

        dtrContacts.Close()
        dtrContacts = Nothing

        Return strContactID
    End Function

    ''' <summary>
    ''' Returns the contact's mailing-address id (IsMailingAddress = 1), taking the first row if
    ''' several match, or an empty string when there is none.
    ''' </summary>
    Public Function GetAddressID(ByVal strContactID As String) As String
        Dim dtrAddresses As SqlDataReader
        Dim strAddressID As String = ""

        strSQL = "Select AddressID From tbl_VCRMAddresses " & _
            " Where ParentID = @ParentID And IsMailingAddress = 1"

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim cmdAddress As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmdAddress, "ParentID", SqlDbType.NVarChar, strContactID)

        dtrAddresses = db.ExecuteReader(cmdAddress)

        If dtrAddresses.Read Then strAddressID = dtrAddresses("AddressID").ToString

        dtrAddresses.Close()
        dtrAddresses = Nothing

        Return strAddressID
    End Function

    ''' <summary>
    ''' Looks up a function's name by id; an unknown id yields an empty string.
    ''' </summary>
    Public Function GetFunctionName(ByVal FunctionID As String) As String
        Dim dtrFunctions As SqlDataReader
        Dim strFunctionName As String = ""

        strSQL = "Select FunctionName From tbl_VCRMFunction " & _
            " Where FunctionID = @FunctionID"

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim cmdFunction As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmdFunction, "FunctionID", SqlDbType.NVarChar, FunctionID)

        dtrFunctions = db.ExecuteReader(cmdFunction)

        If dtrFunctions.Read Then strFunctionName = dtrFunctions("FunctionName").ToString

        dtrFunctions.Close()
        dtrFunctions = Nothing

        Return strFunctionName
    End Function

    ''' <summary>
    ''' Applies the grid checkboxes. With an organization in view, each checked row is removed from
    ''' that organization and unchecked rows are left alone. Otherwise every visible row with a
    ''' contact id gets ToBeDeleted set to match its checkbox, so unchecking a row restores it. Rows
    ''' whose checkbox is hidden are skipped.
    ''' </summary>
    Public Sub MarkAsDelete()
        Dim intCounter As Integer = 0
        Dim chkDelete As CheckBox
        Dim hdnContactID As HtmlInputHidden
        Dim db As SqlDatabase = New SqlDatabase(strConnect)

        ' The row is read by index through intCounter, which advances in step with the For Each
        ' loop.
        For Each objGridRow As GridViewRow In Me.gvContacts.Rows
            chkDelete = CType(Me.gvContacts.Rows(intCounter).FindControl("chkDelete"), CheckBox)
            hdnContactID = CType(Me.gvContacts.Rows(intCounter).FindControl("hdnContactID"), HtmlInputHidden)
            If chkDelete.Visible = True Then
                If hdnOrganizationID.Value <> "" Then
                    If chkDelete.Checked = True Then
                        Dim cmdDelete As DbCommand = db.GetStoredProcCommand("sp_DeleteContactFromOrganization")
                        ' Both hidden values must hold GUID text here, because New Guid throws on
                        ' any other format.
                        db.AddInParameter(cmdDelete, "ContactID", SqlDbType.UniqueIdentifier, New Guid(hdnContactID.Value))
                        db.AddInParameter(cmdDelete, "OrganizationID", SqlDbType.UniqueIdentifier, New Guid(hdnOrganizationID.Value))
                        db.ExecuteNonQuery(cmdDelete)
                    End If
                Else
                    ' Rows that Bound_Contacts left without a contact id (distribution-group rows)
                    ' are skipped.
                    If hdnContactID.Value <> "" Then
                        If chkDelete.Checked = True Then
                            strSQL = "Update tbl_VCRMContact Set ToBeDeleted = 1 Where ContactID = @ContactID"
                        Else
                            strSQL = "Update tbl_VCRMContact Set ToBeDeleted = 0 Where ContactID = @ContactID"
                        End If
                        Dim cmdArchive As DbCommand = db.GetSqlStringCommand(strSQL)
                        db.AddInParameter(cmdArchive, "ContactID", SqlDbType.NVarChar, hdnContactID.Value)
                        db.ExecuteNonQuery(cmdArchive)
                    End If
                End If
            End If
            intCounter += 1
        Next
        ' Clearing the flag stops the next postback from applying the same checkboxes again.
        Me.hdnDelete.Value = "0"
    End Sub

    ''' <summary>
    ''' Builds the WHERE text for a search, or returns an empty string when hdnUsing is not numeric.
    ''' Show_Contacts_ByPage treats that empty result as "no search". The date, category and keyword
    ''' parts are joined in that order, the first one starting with Where and the rest with And.
    ''' </summary>
    Public Function Get_SearchCriteria() As String
        Dim strSearchCriteria As String = ""
        Dim objDateFormatTools As DateFormatTools = New DateFormatTools(strConnect)
        Dim dtrSearchFields As SqlDataReader

        objDateFormatTools.Region = oGlobalSettings.Region

        ' When the request has a body, the search form's posted values are copied into the hidden
        ' fields so that later postbacks repeat the same search; on a bodiless GET the fields keep
        ' their current values.
        If Request.TotalBytes <> 0 Then
            Me.hdnKeywords.Value = Request.Form("hdnKeywords")
            Me.hdnUsing.Value = Request.Form("hdnUsing")
            Me.hdnSearchWithin.Value = Request.Form("hdnSearchWithin")
            Me.hdnDateField.Value = Request.Form("hdnDateField")
            Me.hdnSDate.Value = Request.Form("hdnSDate")
            Me.hdnEDate.Value = Request.Form("hdnEDate")
            Me.hdnCategory1.Value = Request.Form("hdnCategory1")
            Me.hdnCategory2.Value = Request.Form("hdnCategory2")
        End If
        '---------------------- check search dates ------------------------- 
        If IsNumeric(Me.hdnUsing.Value) Then
            ' No date field chosen (blank, non-numeric or <= 0) skips the date lookup and goes
            ' straight to the category checks.
            If Not IsNumeric(Me.hdnDateField.Value) OrElse _
                CInt(Me.hdnDateField.Value) <= 0 Then GoTo GetCategory
            ' Finds the column name for the chosen date field (FieldTypeID 2 rows).
            strSQL = "Select * From tbl_VCRMSearchableFields WHERE ParentTypeID = 2 AND FieldTypeID = 2 " & _
                " AND SearchWithinID = @SearchWithinID Order By SearchWithinID"

            Dim db As SqlDatabase = New SqlDatabase(strConnect)
            Dim cmdSearchFields As DbCommand = db.GetSqlStringCommand(strSQL)
            db.AddInParameter(cmdSearchFields, "SearchWithinID", SqlDbType.Int, CInt(Me.hdnDateField.Value))

            dtrSearchFields = db.ExecuteReader(cmdSearchFields)
            ' DateDiff(d, start, field) >= 0 means the field is on or after the start day, and
            ' DateDiff(d, end, field) <= 0 means it is on or before the end day. With both dates
            ' given, the range is inclusive at the day level; with one date, only that bound
            ' applies.
            If dtrSearchFields.Read Then
                If Me.hdnSDate.Value <> "" And Me.hdnEDate.Value <> "" Then
                    Me.hdnSDate.Value = objDateFormatTools.CorrectFormat(Me.hdnSDate.Value, True)
                    Me.hdnEDate.Value = objDateFormatTools.CorrectFormat(Me.hdnEDate.Value, True)
                    ' Dates are first normalized by CorrectFormat and have their single quotes
                    ' doubled before being placed in quoted literals; the column name is taken as
                    ' stored in the table.
                    strSearchCriteria = " Where (DateDiff(d, '" & Replace(Me.hdnSDate.Value, "'", "''") & "', " & CStr(dtrSearchFields("FieldName")) & ") >=0 And " & _
                        "DateDiff(d, '" & Replace(Me.hdnEDate.Value, "'", "''") & "', " & CStr(dtrSearchFields("FieldName")) & ") <=0 ) "
                ElseIf Me.hdnSDate.Value <> "" Then
                    Me.hdnSDate.Value = objDateFormatTools.CorrectFormat(Me.hdnSDate.Value, True)
                    strSearchCriteria = " Where (DateDiff(d, '" & Replace(Me.hdnSDate.Value, "'", "''") & "', " & CStr(dtrSearchFields("FieldName")) & ") >=0) "
                ElseIf Me.hdnEDate.Value <> "" Then
                    Me.hdnEDate.Value = objDateFormatTools.CorrectFormat(Me.hdnEDate.Value, True)
                    strSearchCriteria = " Where (DateDiff(d, '" & Replace(Me.hdnEDate.Value, "'", "''") & "', " & CStr(dtrSearchFields("FieldName")) & ") <=0 ) "
                End If
            End If
            dtrSearchFields.Close()
            dtrSearchFields = Nothing
GetCategory:
            '---------------------- check category selections ------------------------- 
            If IsNumeric(Me.hdnCategory1.Value) Then
                If strSearchCriteria <> "" Then
                    strSearchCriteria = strSearchCriteria & " And tbl_VCRMContactCategory.PrimaryCategoryID = " & CInt(Me.hdnCategory1.Value)
                Else
                    strSearchCriteria = " Where tbl_VCRMContactCategory.PrimaryCategoryID = " & CInt(Me.hdnCategory1.Value)
                End If
            End If
            If IsNumeric(Me.hdnCategory2.Value) Then
                If strSearchCriteria <> "" Then
                    strSearchCriteria = strSearchCriteria & " And tbl_VCRMContactCategory.SecondaryCategoryID = " & CInt(Me.hdnCategory2.Value)
                Else
                    strSearchCriteria = " Where tbl_VCRMContactCategory.SecondaryCategoryID = " & CInt(Me.hdnCategory2.Value)
                End If
            End If
            '---------------------- check other search criteria ------------------------- 
            If Me.hdnKeywords.Value <> "" Then
                If strSearchCriteria <> "" Then
                    strSearchCriteria = strSearchCriteria & "And " & GetKeywords(Me.hdnKeywords.Value)
                Else
                    strSearchCriteria = " Where " & GetKeywords(Me.hdnKeywords.Value)
                End If
            Else
                If strSearchCriteria <> "" Then
                    strSearchCriteria = strSearchCriteria & " And AddressNumber = 1"
                Else
                    strSearchCriteria = " Where AddressNumber = 1"
                End If
            End If
        End If
        objDateFormatTools = Nothing
        Return strSearchCriteria
    End Function

    ''' <summary>
    ''' Builds a parenthesized OR chain of LIKE tests over the keyword-searchable fields
    ''' (FieldTypeID 1 rows). hdnUsing 0 splits the text into words, any other value uses it whole;
    ''' hdnSearchWithin 0 uses every field, otherwise only fields whose SearchWithinID matches.
    ''' Single quotes are doubled first. Both hidden values must be numeric, because CInt converts
    ''' them.
    ''' </summary>
    Public Function GetKeywords(ByVal Keywords As String) As String
        Dim strKeywords As String
        Dim strSearchWord As String
        Dim intCount As Integer
        Dim intSearchWord As Integer
        Dim intCounter As Integer
        Dim intSearchOrder As Integer = 1
        Dim intPrevSearchOrder As Integer = 1
        Dim intSearchWithinID As Integer
        Dim strFieldName As String
        Dim strTempKeywords As String
        Dim strKeywordsGroup As String
        Dim dstSearchFields As DataSet
        Dim arrSearch() As String
        Dim arrTemp() As String
        Dim db As SqlDatabase = New SqlDatabase(strConnect)

        strTempKeywords = Me.hdnUsing.Value
        strKeywordsGroup = Me.hdnSearchWithin.Value
        strSearchWord = Replace(Keywords, "'", "''")
        arrSearch = Split(strSearchWord, " ")
        strSQL = "Select * From tbl_VCRMSearchableFields WHERE ParentTypeID = 2 AND FieldTypeID = 1 ORDER BY SearchWithinID"
        dstSearchFields = db.ExecuteDataSet(CommandType.Text, strSQL)
        intCount = dstSearchFields.Tables(0).Rows.Count
        intSearchWord = UBound(arrSearch)
        If intCount > 0 Then
            If CInt(strTempKeywords) = 0 Then 'All words
                If CInt(strKeywordsGroup) = 0 Then 'All Field in tbl_VCRMSearchableFields
                    'Concatenate strKeyword string
                    For intCounter = 0 To intCount - 1
                        strFieldName = CStr(dstSearchFields.Tables(0).Rows(intCounter)("FieldName"))
                        For intCount2 As Integer = 0 To intSearchWord
                            strKeywords = strKeywords & strFieldName & " Like '%" & arrSearch(intCount2) & "%' "
                            ' Adds Or between a field's word tests but not after the last one; a
                            ' single word (upper bound 0) gets none.
                            If intCount2 <> intSearchWord And intSearchWord <> 0 Then strKeywords = strKeywords & " Or "
                        Next
                        If intCounter < intCount - 1 Then strKeywords = strKeywords & " Or "
                    Next
                Else
                    Dim strOtherKeywords As String = "" 'If keywords in Address table are used only
                    'Concatenate strKeyword string
                    arrTemp = Split(strSearchWord, "/")
                    arrSearch = Split(arrTemp(0), " ")
                    intSearchWord = UBound(arrSearch)

                    For intCounter = 0 To intCount - 1
                        intSearchWithinID = CType(dstSearchFields.Tables(0).Rows(intCounter)("SearchWithinID"), Integer)
                        strFieldName = CStr(dstSearchFields.Tables(0).Rows(intCounter)("FieldName"))
                        intSearchOrder = CType(dstSearchFields.Tables(0).Rows(intCounter)("SearchOrder"), Integer)
                        If CType(dstSearchFields.Tables(0).Rows(intCounter)("FieldTypeID"), Integer) = 3 Then 'If field type is address
                            If CInt(strKeywordsGroup) = intSearchWithinID Then
                                ' A SearchOrder change closes the current group with ") AND", and
                                ' the next test opens a new group with " (" because the text then
                                ' ends in "AND".
                                If intSearchOrder <> intPrevSearchOrder Then
                                    strOtherKeywords = strOtherKeywords & ") AND"
                                    If arrTemp.Length > 1 Then
                                        arrSearch = Split(arrTemp(1), " ")
                                        intSearchWord = UBound(arrSearch)
                                    End If
                                End If
                                Dim intCount2 As Integer
                                For intCount2 = 0 To intSearchWord
                                    ' Split yields empty entries for repeated spaces; these are
                                    ' skipped so no Like '%%' test is produced.
                                    If arrSearch(intCount2) <> "" Then
                                        If strOtherKeywords = "" Then
                                            strOtherKeywords = strFieldName & " Like '%" & arrSearch(intCount2) & "%' "
                                        Else
                                            If String.Compare(Right(strOtherKeywords, 3), "AND", False) = 0 Then
                                                strOtherKeywords = strOtherKeywords & " (" & strFieldName & " Like '%" & arrSearch(intCount2) & "%' "
                                            Else
                                                strOtherKeywords = strOtherKeywords & " Or " & strFieldName & " Like '%" & arrSearch(intCount2) & "%' "
                                            End If
                                        End If
                                    End If
                                Next
                                intPrevSearchOrder = intSearchOrder
                            End If
                        Else
                            If CInt(strKeywordsGroup) = intSearchWithinID Then
                                Dim intCount2 As Integer
                                For intCount2 = 0 To intSearchWord
                                    If arrSearch(intCount2) <> "" Then
                                        If strOtherKeywords = "" Then
                                            strOtherKeywords = strFieldName & " Like '%" & arrSearch(intCount2) & "%' "
                                        Else
                                            strOtherKeywords = strOtherKeywords & " Or " & strFieldName & " Like '%" & arrSearch(intCount2) & "%' "
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    Next
                    strKeywords = strKeywords & strOtherKeywords
                End If
            Else 'Any words
                ' The whole text is used as a LIKE pattern without added wildcards, so "Smith"
                ' becomes FieldName LIKE 'Smith ' and matches an exact value unless the user typed
                ' % or _.
                If CInt(strKeywordsGroup) = 0 Then 'All Field in tbl_VCRMSearchableFields
                    For intCounter = 0 To intCount - 1
                        strFieldName = CStr(dstSearchFields.Tables(0).Rows(intCounter)("FieldName"))
                        strKeywords = strKeywords & strFieldName & " LIKE '" & strSearchWord & "' "
                        If intCounter < intCount - 1 Then strKeywords = strKeywords & " Or "
                    Next
                Else
                    Dim strOtherKeywords As String = ""
                    For intCounter = 0 To intCount - 1
                        intSearchWithinID = CType(dstSearchFields.Tables(0).Rows(intCounter)("SearchWithinID"), Integer)
                        strFieldName = CStr(dstSearchFields.Tables(0).Rows(intCounter)("FieldName"))
                        If CInt(strKeywordsGroup) = intSearchWithinID Then
                            If strOtherKeywords = "" Then
                                strOtherKeywords = strFieldName & " LIKE '" & strSearchWord & "' "
                            Else
                                strOtherKeywords = strOtherKeywords & " Or "
                                strOtherKeywords = strOtherKeywords & strFieldName & " LIKE '" & strSearchWord & "' "
                            End If
                        End If
                    Next
                    strKeywords = strKeywords & strOtherKeywords
                End If
            End If
        End If
        dstSearchFields = Nothing
        ' When no field matched the chosen group, "1=0" is used so the search returns no rows
        ' instead of producing invalid SQL.
        If strKeywords = "" Then
            strKeywords = "1=0"
        End If
        strKeywords = "(" & strKeywords & ") "

        GetKeywords = strKeywords
    End Function

    ''' <summary>
    ''' Assembles the criteria text, chooses the Search and AllowDistGroup flags, adds the archive
    ''' and letter filters, and calls sp_Get_Contacts_By_Page with the criteria, sort, page and page
    ''' size. It reads back TotalRecords, binds the grid, and rebuilds the sortable column headers.
    ''' Page_Load relies on it to set intTotalRecords and possibly reset intPageNum.
    ''' </summary>
    Public Sub Show_Contacts_ByPage(ByVal SortBy As Integer)
        ' Only indices 1..4 are used, one per sortable header.
        Dim arrSortBy(4) As String
        Dim arrSortImage(4) As String
        Dim arrFields(6) As String
        Dim intCount As Integer
        Dim intSortBy As Integer
        Dim strSortImage As String
        Dim strSearchCriteria As String = ""
        Dim dstContactList As DataSet
        Dim db As SqlDatabase = New SqlDatabase(strConnect)

        strSearchCriteria = Get_SearchCriteria()

        Dim cmdContacts As DbCommand = db.GetStoredProcCommand("sp_Get_Contacts_By_Page")

        If IsNumeric(Me.hdnUserID.Value) Then
            db.AddInParameter(cmdContacts, "UserID", SqlDbType.Int, CInt(Me.hdnUserID.Value))
        Else
            db.AddInParameter(cmdContacts, "UserID", SqlDbType.Int, 0)
        End If


        ' Without a search, the default filter requires a first name, AddressNumber 1 and
        ' OrganizationNumber 1. With an organization in view, the filter is replaced by one on
        ' that organization (dropping OrganizationNumber) and AllowDistGroup is set to False.
        ' Column 0 is shown only for searches.
        If strSearchCriteria = "" Then
            db.AddInParameter(cmdContacts, "Search", SqlDbType.Bit, False)
            strSearchCriteria = " Where FirstName <> '' And AddressNumber = 1 AND OrganizationNumber = 1"

            If Me.hdnOrganizationID.Value <> "" Then
                db.AddInParameter(cmdContacts, "AllowDistGroup", SqlDbType.Bit, False)

                strSearchCriteria = " Where FirstName <> '' And AddressNumber = 1 " & _
                    " AND tbl_VCRMContactOrganization.OrganizationID = '" & Replace(Me.hdnOrganizationID.Value, "'", "''") & "'"

            End If
            blnDoSearch = False
            gvContacts.Columns(0).Visible = False
        Else
            db.AddInParameter(cmdContacts, "Search", SqlDbType.Bit, True)
            blnDoSearch = True
            gvContacts.Columns(0).Visible = True
        End If

        ' Non-administrators never see rows marked ToBeDeleted, and column 9 is hidden for them.
        ' For administrators with an organization in view, column 9 becomes the "Remove" column
        ' that MarkAsDelete uses. Otherwise archived rows and the Archived column appear only
        ' while chkShowArchive is ticked.
        If objSecurityCheck.IsAdministrator = False Then
            strSearchCriteria = strSearchCriteria & " And tbl_VCRMContact.ToBeDeleted <> 1"
            chkShowArchive.Visible = False
            lblShowArchive.Visible = False
            gvContacts.Columns(9).Visible = False
        Else
            If Me.hdnOrganizationID.Value <> "" Then
                chkShowArchive.Visible = False
                lblShowArchive.Visible = False
                btnArchive.Visible = True
                btnArchive.Value = "Remove"
                gvContacts.Columns(9).HeaderText = "Remove"
            Else
                If chkShowArchive.Checked = False Then
                    strSearchCriteria = strSearchCriteria & " And tbl_VCRMContact.ToBeDeleted <> 1"
                    gvContacts.Columns(9).Visible = False
                    btnArchive.Visible = False
                Else
                    gvContacts.Columns(9).Visible = True
                    btnArchive.Visible = True
                    btnArchive.Value = "Archive"
                    gvContacts.Columns(9).HeaderText = "Archived"
                End If
            End If
        End If

        ' Each character of hdnAFilter becomes an OR-ed LastName prefix test. Example: "ABC" gives
        ' AND (LastName LIKE 'A%' OR LastName LIKE 'B%' OR LastName LIKE 'C%'). "All" and an empty
        ' value add nothing.
        If hdnAFilter.Value <> "" And hdnAFilter.Value <> "All" Then
            If hdnAFilter.Value.Length > 1 Then
                strSearchCriteria = strSearchCriteria & " AND (LastName LIKE '" & Replace(Mid(hdnAFilter.Value, 1, 1), "'", "''") & "%' "
                Dim intCounter As Integer = 0
                For intCounter = 1 To hdnAFilter.Value.Length - 1
                    strSearchCriteria = strSearchCriteria & " OR LastName LIKE '" & Replace(Mid(hdnAFilter.Value, intCounter + 1, 1), "'", "''") & "%' "
                Next
                strSearchCriteria = strSearchCriteria & ")"
            Else
                strSearchCriteria = strSearchCriteria & " AND LastName LIKE '" & Replace(hdnAFilter.Value, "'", "''") & "%'"
            End If
        End If

        db.AddInParameter(cmdContacts, "ReqCriteria", SqlDbType.NVarChar, strSearchCriteria)
        ' The sign of SortBy carries the direction and its size the column. Example: -2 sends
        ' SortBy 2 with SortOrder -1. The signed value is kept in hdnSortBy for the next postback.
        db.AddInParameter(cmdContacts, "SortBy", SqlDbType.Int, Math.Abs(SortBy))
        Me.hdnSortBy.Value = CStr(SortBy)
        If SortBy < 1 Then
            db.AddInParameter(cmdContacts, "SortOrder", SqlDbType.Int, -1)
        Else
            db.AddInParameter(cmdContacts, "SortOrder", SqlDbType.Int, 1)
        End If
        db.AddInParameter(cmdContacts, "CurrentPage", SqlDbType.Int, intPageNum)
        db.AddInParameter(cmdContacts, "PageSize", SqlDbType.Int, intCRMPageSize)
        db.AddOutParameter(cmdContacts, "TotalRecords", SqlDbType.Int, 4)

        dstContactList = db.ExecuteDataSet(cmdContacts)
        ' The output parameter is read after ExecuteDataSet, once the command has run.
        intTotalRecords = CType(db.GetParameterValue(cmdContacts, "TotalRecords"), Integer)
        gvContacts.DataSource = dstContactList.Tables(0).DefaultView
        gvContacts.DataBind()
        ' An empty result resets the page to 1, which Page_Load then shows, and reveals the
        ' no-records message.
        If intTotalRecords = 0 Then
            intPageNum = 1
            lblSysMsg.Visible = True
        Else
            lblSysMsg.Visible = False
        End If

        '------------------------ build sortby array for header tags --------------------
        For intCount = 1 To 4
            If intCount = Math.Abs(SortBy) Then
                intSortBy = SortBy * -1
                If SortBy < 1 Then
                    strSortImage = "<img src=""../../images/descending.png"">"
                Else
                    strSortImage = "<img src=""../../images/ascending.png"">"
                End If
            Else
                intSortBy = intCount
                strSortImage = ""
            End If
            arrSortBy(intCount) = intSortBy
            arrSortImage(intCount) = strSortImage
        Next
        '------------------------ get header label texts --------------------
        arrFields(1) = "Full Name"
        arrFields(2) = oGlobalSettings.SysLabels("SysLabel101") 'Primary Address
        arrFields(3) = oGlobalSettings.SysLabels("SysLabel130") 'Business Telephone
        arrFields(4) = oGlobalSettings.SysLabels("SysLabel135") 'E-Mail Address
        '------------------------ modify datagrid headertext --------------------
        For intCount = 1 To 4
            ' Grid columns 4..7 carry the four sortable headers; the header text is raw HTML whose
            ' link calls the client-side CmdSort.
            gvContacts.Columns(intCount + 3).HeaderText = "<a  href=""javascript:CmdSort(" & _
                arrSortBy(intCount) & ");"" style=""text-decoration:none""title=""Click to sort"">" & _
                arrFields(intCount) & "</a>&nbsp;" & arrSortImage(intCount)
        Next

        ' When another user holds the organization's lock, the Remove column is hidden whatever
        ' was decided above.
        If Me.hdnOrganizationID.Value <> "" AndAlso IsParentRecordLocked() Then
            gvContacts.Columns(9).Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Decorates each data row: click and double-click handlers, lock, note, email and search
    ''' icons, encoded text, email links, and the hidden contact id that MarkAsDelete reads on the
    ''' next postback.
    ''' </summary>
    Public Sub Bound_Contacts(ByVal objSender As Object, ByVal objArgs As GridViewRowEventArgs) Handles gvContacts.RowDataBound
        Dim drv As DataRowView
        Dim lblPhone As Label
        Dim lblName As Label
        Dim lblOrganization As Label
        Dim hypEmail As HyperLink
        Dim lblEmail As Label
        Dim hdnContactID As HtmlInputHidden
        Dim chkDelete As CheckBox
        Dim imgLock As Image
        Dim imgSearch As Image
        Dim imgEmail As Image
        Dim imgNote As Image
        Dim imgLinked As Image
        Dim strString As String
        Dim strPName1 As String = String.Empty
        Dim intDistributionGroupID As Integer = -1

        If objArgs.Row.RowType = DataControlRowType.DataRow Or _
            objArgs.Row.RowType = DataControlRowType.Separator Then

            drv = CType(objArgs.Row.DataItem, DataRowView)
            lblPhone = CType(objArgs.Row.FindControl("lblPhone"), Label)
            lblName = CType(objArgs.Row.FindControl("lblFullname"), Label)
            lblOrganization = CType(objArgs.Row.FindControl("lblOrganization"), Label)
            hypEmail = CType(objArgs.Row.FindControl("hypEmail"), HyperLink)
            lblEmail = CType(objArgs.Row.FindControl("lblEmail"), Label)
            hdnContactID = CType(objArgs.Row.FindControl("hdnContactID"), HtmlInputHidden)
            chkDelete = CType(objArgs.Row.FindControl("chkDelete"), CheckBox)
            imgLock = CType(objArgs.Row.FindControl("imgLock"), Image)
            imgSearch = CType(objArgs.Row.FindControl("imgSearch"), Image)
            imgEmail = CType(objArgs.Row.FindControl("imgEmail"), Image)
            imgNote = CType(objArgs.Row.FindControl("imgNote"), Image)
            imgLinked = CType(objArgs.Row.FindControl("imgLinked"), Image)

            ' DistributionGroupID -1 marks an ordinary contact row, which opens the summary on
            ' click and the contact editor on double-click. Any other value is treated as a group
            ' row: a click only selects it, and a double-click opens the editor with the group id.
            intDistributionGroupID = CInt(drv("DistributionGroupID"))
            objArgs.Row.Attributes("style") = "cursor:default;"
            If intDistributionGroupID = -1 Then
                objArgs.Row.Attributes("onclick") = "CmdRecordClick(this);" & _
                    "CmdOpenSummary('" & drv("ContactID").ToString & "', '" & _
                    drv("OrganizationID").ToString & "');"
                objArgs.Row.Attributes("ondblclick") = "CmdEditContact('" & drv("ContactID").ToString & "');"
            Else
                objArgs.Row.Attributes("onclick") = "CmdRecordClick(this);"
                objArgs.Row.Attributes("ondblclick") = "CmdEditContact('" & drv("DistributionGroupID").ToString & "');"
            End If

            ' The timestamp icon appears only in search results; GetLastSearchDate runs one query
            ' per row to fill its tooltip.
            If blnDoSearch And intDistributionGroupID = -1 Then
                Dim strLastSearchDate As String
                imgSearch.Attributes("onmouseover") = "this.style.cursor='hand'"
                imgSearch.Attributes("onclick") = "CmdRecordSearchTime('" & drv("ContactID").ToString & "');"
                imgSearch.ImageUrl = "../../images/time.png"
                imgSearch.ImageAlign = ImageAlign.AbsMiddle
                imgSearch.Visible = True
                strLastSearchDate = GetLastSearchDate(drv("ContactID").ToString)
                imgSearch.AlternateText = strLastSearchDate
                imgSearch.ToolTip = strLastSearchDate
            End If

            ' The context menu is wired only for contact rows while an organization is in view.
            If Me.hdnOrganizationID.Value <> "" And intDistributionGroupID = -1 Then
                objArgs.Row.Attributes("oncontextmenu") = "goContext(this, '" & drv("ContactID").ToString & "'); return false;"
            End If

            If Not IsDBNull(drv("PName1")) Then
                strPName1 = CStr(drv("PName1"))
            Else
                strPName1 = ""
            End If

            ' Archived rows start with their checkbox ticked, so MarkAsDelete keeps them archived
            ' unless the user unticks them.
            If Not IsDBNull(drv("ToBeDeleted")) Then
                If CType(drv("ToBeDeleted"), Boolean) Then
                    chkDelete.Checked = True
                    objArgs.Row.CssClass = "datagridArchiveRow"
                End If
            End If

            ' A numeric, non-zero RecordLockedBy shows a clickable lock icon. Its tooltip is
            ' "Locked By: " followed by LOCKFN and LOCKLN, each added only when present.
            If Not IsDBNull(drv("RecordLockedBy")) Then
                If IsNumeric(drv("RecordLockedBy")) Then
                    If CInt(drv("RecordLockedBy")) <> 0 Then
                        imgLock.Attributes("onmouseover") = "this.style.cursor='hand'"
                        imgLock.Attributes("onclick") = "CmdUnlockRecord('" & drv("ContactID").ToString & "', " & CInt(drv("RecordLockedBy")) & ");"
                        imgLock.ImageUrl = "../../images/lock1.png"
                        imgLock.ImageAlign = ImageAlign.AbsMiddle
                        imgLock.Visible = True
                        If Not IsDBNull(drv("LOCKFN")) Then
                            imgLock.AlternateText = "Locked By: " & CStr(drv("LOCKFN")) & " "
                            imgLock.ToolTip = "Locked By: " & CStr(drv("LOCKFN"))
                        End If

                        If Not IsDBNull(drv("LOCKLN")) Then
                            imgLock.AlternateText = imgLock.AlternateText & CStr(drv("LOCKLN"))
                            imgLock.ToolTip = imgLock.ToolTip & " " & CStr(drv("LOCKLN"))
                        End If
                    End If
                End If
            End If
            If Not IsDBNull(drv("UnreadEmail")) Then
                If CType(drv("UnreadEmail"), Integer) > 0 Then
                    imgEmail.ImageUrl = "../../images/email1.png"
                    imgEmail.ImageAlign = ImageAlign.AbsMiddle
                    imgEmail.Visible = True
                End If
            End If

            If Not IsDBNull(drv("NoteCount")) Then
                If CType(drv("NoteCount"), Integer) > 0 Then
                    imgNote.ImageUrl = "../../images/notes.png"
                    imgNote.ImageAlign = ImageAlign.AbsMiddle
                    imgNote.Visible = True
                    imgNote.ToolTip = "Notes"
                    imgNote.AlternateText = "Notes"

                End If
            End If

            ' Labels render their text as HTML, so database values are encoded first.
            lblName.Text = Server.HtmlEncode(drv("FullName").ToString)

            If Not IsDBNull(drv("Name1")) Then
                lblOrganization.Text = Server.HtmlEncode(drv("Name1").ToString)
            End If

            Dim strPhone As String = String.Empty

            If Not IsDBNull(drv("Telephone1")) Then
                strPhone = CType(drv("Telephone1"), String)
                ' When the dialing setting is on and a number exists, a dial icon is prefixed that
                ' opens phone_dialer.aspx in a popup. The number is URL-encoded with apostrophes
                ' as %27 so the JavaScript string literal stays intact, then HTML-encoded for the
                ' attribute.
                If Not String.IsNullOrEmpty(strPhone) And AppConfiguration.Enable3CXIntegration Then
                    lblPhone.Text = "<img title=""click to dial"" src=""../../images/makecall.png"" hspace=""4"" vspace=""0"" border=""0"" style=""cursor:pointer"" onclick=""javascript:void(window.open('../../phone_dialer.aspx?telephone=" & Server.HtmlEncode(Replace(Server.UrlEncode(strPhone), "'", "%27")) & "', 'PhoneDialer', 'width=400,height=320,left=100,top=100'))""/>" & Server.HtmlEncode(strPhone)
                Else
                    lblPhone.Text = Server.HtmlEncode(strPhone)
                End If
            Else
                lblPhone.Text = strPhone
            End If


            If Not IsDBNull(drv("EmailAddress1")) Then
                strString = CType(drv("EmailAddress1"), String)
                ' A Static local is built on the first bound row and reused for the later rows of
                ' the same page instance.
                Static objRegEx As New Regex("^[_a-z0-9-]+(.[a-z0-9-]+)?@[a-z0-9-]+(.[a-z0-9-]+)*(.[a-z]{2,4})$", RegexOptions.IgnoreCase)

                ' Matching addresses become mailto links; anything else is shown as plain label
                ' text.
                If objRegEx.IsMatch(strString) Then
                    hypEmail.Text = strString
                    hypEmail.NavigateUrl = "mailto:" & CStr(drv("EmailAddress1"))
                    lblEmail.Visible = False
                    hypEmail.Visible = True
                Else
                    lblEmail.Text = strString
                    lblEmail.Visible = True
                    hypEmail.Visible = False
                End If
            Else
                lblEmail.Visible = False
                hypEmail.Visible = False
            End If

            ' When a search was posted, rows with an AddressNumber other than 1 are extra address
            ' rows linked to a contact. Their checkbox is hidden, so MarkAsDelete skips them, and
            ' a link icon names the contact, plus PName1 when present.
            If Request.Form("hdnUsing") <> "" Then 'Address Record is displayed
                If Not IsDBNull(drv("AddressNumber")) Then
                    If CType(drv("AddressNumber"), Integer) <> 1 Then
                        chkDelete.Visible = False
                        If strPName1 = "" Then
                            imgLinked.AlternateText = "Linked with """ & drv("FullName").ToString & """"
                            imgLinked.ToolTip = "Linked with """ & drv("FullName").ToString & """"
                        Else
                            imgLinked.AlternateText = "Linked with """ & drv("FullName").ToString & """ (" & strPName1 & ")"
                            imgLinked.ToolTip = "Linked with """ & drv("FullName").ToString & """ (" & strPName1 & ")"
                        End If
                        imgLinked.ImageUrl = "../../images/link.png"
                        imgLinked.ImageAlign = ImageAlign.AbsMiddle
                        imgLinked.Visible = True
                    End If
                End If
            End If
            ' Contacts without an organization are shown in grey text.
            If IsDBNull(drv("OrganizationID")) Then
                objArgs.Row.Attributes("style") = objArgs.Row.Attributes("style") & "color: #676767;"
            End If
            ' Group rows (id > 0) are bold italic and reuse imgEmail for a people icon. They leave
            ' hdnContactID empty, which is how MarkAsDelete's archive branch skips them.
            If intDistributionGroupID > 0 Then
                objArgs.Row.Attributes("style") = objArgs.Row.Attributes("style") & "font-weight: bold; font-style: italic;"
                imgEmail.ImageUrl = "../../images/people1.png"
                imgEmail.ImageAlign = ImageAlign.AbsMiddle
                imgEmail.Visible = True
            Else
                hdnContactID.Value = drv("ContactID").ToString
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns "Timestamp this search" followed by up to five of the contact's latest search dates,
    ''' newest first, one per line, each with its keywords when present. With no history, only the
    ''' heading is returned.
    ''' </summary>
    Public Function GetLastSearchDate(ByVal ContactID As String) As String
        Dim dtrSearches As SqlDataReader
        Dim strSearchDate As String
        Dim objCRMDateFormatTools As New CRMDateFormatTools
        Dim strLastSearchDate As String = "Timestamp this search"

        strSQL = "Select Top 5 * From tbl_VCRMSearchDates Where ParentID = @ParentID" & _
            " And ParentTypeID = 2 " & _
            " Order By SearchDate DESC"

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim cmdSearches As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmdSearches, "ParentID", SqlDbType.NVarChar, ContactID)

        dtrSearches = db.ExecuteReader(cmdSearches)

        While dtrSearches.Read
            strSearchDate = objCRMDateFormatTools.DisplayFormat(CType(dtrSearches("SearchDate"), Date))
            strLastSearchDate = strLastSearchDate & vbNewLine & strSearchDate
            If CStr(dtrSearches("SearchKeywords")) <> "" Then strLastSearchDate = strLastSearchDate & " - " & CStr(dtrSearches("SearchKeywords"))
        End While

        dtrSearches.Close()
        dtrSearches = Nothing

        Return strLastSearchDate
    End Function

    ''' <summary>
    ''' True only when the organization in view has a non-zero lock held by someone other than the
    ''' session user. It returns False with no organization in view or when the current user holds
    ''' the lock.
    ''' </summary>
    Public Function IsParentRecordLocked() As Boolean
        Dim blnResult As Boolean = False

        ' This local shadows the shared strSQL field, so the query built here leaves the field
        ' untouched.
        Dim strSQL As String = String.Empty

        If Me.hdnOrganizationID.Value <> "" Then strSQL = "Select RecordLockedBy From tbl_VCRMOrganization " & _
                " WHERE (RecordLockedBy IS NOT NULL AND RecordLockedBy <> 0) AND (OrganizationID = @OrganizationID)"

        If strSQL <> String.Empty Then
            Dim db As New SqlDatabase(strConnect)
            Dim cmdLocked As DbCommand = db.GetSqlStringCommand(strSQL)
            db.AddInParameter(cmdLocked, "OrganizationID", SqlDbType.NVarChar, Me.hdnOrganizationID.Value)
            Dim dtsResultSet As New DataSet
            dtsResultSet = db.ExecuteDataSet(cmdLocked)

            If dtsResultSet.Tables(0).Rows.Count > 0 Then
                If CInt(dtsResultSet.Tables(0).Rows(0).Item("RecordLockedBy")) <> CType(Session.Item("HD_USER"), UserDetails).UserID Then blnResult = True
            End If
            dtsResultSet.Dispose()
        End If

        Return blnResult
    End Function
End Class
