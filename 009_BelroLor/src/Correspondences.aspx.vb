' Lists correspondence records in a paged, sortable grid, optionally limited to one contact or
' organization and filtered by posted search fields, and carries out delete, flag, read-status and
' resend actions posted back through hidden inputs. Page_Load checks access and reads the query
' string on first load, or applies pending actions on postback. It then works out the page number
' and calls Show_Correspondences_ByPage. That method builds a WHERE fragment from
' Get_SearchCriteria, GetKeywords and the email-address lookups and passes it to a stored
' procedure. The procedure's total count drives the page count and SetPaging. Sort, current page,
' maximum page and page direction persist between requests only in hidden inputs, so each request
' writes them back, and Bound_Correspondence formats each grid row as it binds.
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports AlreRen.belroLor.Library
Imports System.Text.RegularExpressions

Public Class Correspondences
	Inherits System.Web.UI.Page

	''' <summary>
	''' Supplies the connection string and the configured page size, both read into the fields below
	''' when the page object is created.
	''' </summary>
	Dim oGlobalSettings as new GlobalSettings
	dim strConnect as string = oGlobalSettings.CRMDSN
	''' <summary>
	''' Shared scratch field for SQL text; DeleteCheckRows, Get_SearchCriteria, GetKeywords and both
	''' address lookups overwrite it before use, so no value carries from one call to the next.
	''' </summary>
	Dim strSQL As String
	''' <summary>
	''' Highest page number; on postback it is first read from hdnMaxPages to clamp navigation, then
	''' recomputed from intTotalRecords once the grid has loaded.
	''' </summary>
	Dim intMaxPages As Integer = 0
	Dim intCRMPageSize As Integer = oGlobalSettings.CRMPageSize
	Dim intPageNum As Integer = 1
	''' <summary>
	''' Set from the stored procedure's TotalRecords output in Show_Correspondences_ByPage; it stays
	''' 0 until that call.
	''' </summary>
	Dim intTotalRecords As Integer = 0
	''' <summary>
	''' Page step read from hdnDir on postback and added to the current page; it stays 0 when hdnDir
	''' isn't numeric.
	''' </summary>
	Dim intDirection As Integer
	Dim objSecurityCheck As New SecurityCheck
    Dim objSecurityProfile As New CRMSecurityProfile
    ''' <summary>
    ''' Converts posted search dates for SQL in Get_SearchCriteria and formats date columns for
    ''' display in Bound_Correspondence.
    ''' </summary>
    Dim objDateFormat As New CRMDateFormatTools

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
		Dim SortBy As Integer 

		' Clamps the page size to 1..200: values below 1 fall back to 10, so 0 becomes 10 and 500
		' becomes 200.
		if intCRMPageSize < 1 then intCRMPageSize = 10
		if intCRMPageSize > 200 then intCRMPageSize = 200

		'*** Begin: Validate the User is allowed to view this page (Func or Org or Contact) ***
		objSecurityCheck.ConnectionString = strConnect
		' Response.Redirect with one argument ends the response, so a failed check stops the
		' request here; otherwise the profile gets the session user's ID, which the stored
		' procedure call needs.
		If objSecurityCheck.RunCheck() = False Then
			objSecurityCheck = Nothing
			Response.Redirect("crm_denied.aspx?errorid=1001")
		Else
			'*** Initialize the security profile ***
			objSecurityProfile.ConnectionString = strConnect
			' Requires a UserDetails object in session under HD_USER; a missing entry casts to
			' Nothing and reading UserID then throws.
			objSecurityProfile.UserID = CType(Session("HD_USER"), UserDetails).UserID
		End If
			
		' First load copies scope, sort and page from the query string into hidden inputs, so
		' later postbacks can rebuild the same query without the query string.
		If Page.IsPostBack = False Then
			'Setup the inital page
			hdnCorrespondenceID.Value = "" 		'This is used to track the correspondence record being edited
			' Any non-empty ParentTypeID later hides grid columns 4 and 5 in
			' Show_Correspondences_ByPage.
			hdnParentTypeID.Value = Request.QueryString("ParentTypeID") 		'This is used to track whether displaying Organization, Function or Contact level Correspondences
				
			' If both a contact and an organization are given, the contact wins, because
			' Show_Correspondences_ByPage tests hdnContactID first.
			If Request.QueryString("ContactID") <> "" Then
					hdnContactID.Value = Request.QueryString("ContactID")
			Else
				hdnContactID.Value = ""
			End If

			If Request.QueryString("OrganizationID") <> "" Then
					hdnOrganizationID.Value = Request.QueryString("OrganizationID")
			Else
				hdnOrganizationID.Value = ""
			End If

			If Request.QueryString("FunctionID") <> "" Then
					hdnFunctionID.Value = Request.QueryString("FunctionID")
			Else
				hdnFunctionID.Value = ""
			End If
				
			' A non-numeric owner ID is stored as 0.
			If isNumeric(Request.QueryString("GroupOwnerID")) Then
					hdnGroupOwnerID.Value = Request.QueryString("GroupOwnerID")
			Else
				hdnGroupOwnerID.Value = "0"
			End If

			' The sort value may be negative: its sign selects descending order and its absolute
			' value the column, as decoded in Show_Correspondences_ByPage.
			If isNumeric(Request.QueryString("SortBy")) Then
				hdnSortBy.Value = Request.QueryString("SortBy")
			Else
				hdnSortBy.Value = "1"
			End If

			' Only the first load takes the page from the query string; on postback it comes from
			' lstPageNum plus hdnDir.
			If isNumeric(Request.QueryString("PageNum")) Then
				intPageNum = Request.QueryString("PageNum")
				lstPageNum.Value = intPageNum
			Else
				intPageNum = 1
				lstPageNum.Value = "1"
			End If

			If hdnSortBy.Value = "" Then
					SortBy = 1
                If hdnFunctionID.Value <> "" Then
                    SortBy = 2
                End If
			Else
					SortBy = hdnSortBy.Value
			End If

            Show_Correspondences_ByPage(SortBy)
		Else
			' When hdnDelete holds 1, checked rows are deleted before the grid reloads, so removed
			' rows are gone from the refreshed page; DeleteCheckRows resets the flag so a later
			' postback doesn't repeat the delete.
			If isNumeric(hdnDelete.Value) Then
				If CInt(hdnDelete.Value) = 1 Then
					DeleteCheckRows()
				End If
			End If
				
			' Flag, read-status and resend requests all apply to the one record named in
			' hdnCorrespondenceID and can share one CorrespondenceDetails object in the same
			' postback; each hidden value is cleared once applied so it isn't replayed.
			If isNumeric(hdnFlagID.Value) Or isNumeric(hdnIsUnRead.Value) Or isNumeric(hdnResend.Value) Then
				If hdnCorrespondenceID.Value <> "" Then
						Dim objCorrespondenceDetails As New CorrespondenceDetails()
						objCorrespondenceDetails.ConnectionString = strConnect
						' The Guid constructor raises FormatException if the hidden value isn't a
						' GUID string.
						objCorrespondenceDetails.CorrespondenceID = New Guid(hdnCorrespondenceID.Value)

                    If isNumeric(hdnFlagID.Value) Then
                        objCorrespondenceDetails.SetCorrespondenceFlag(CInt(hdnFlagID.Value))
                        hdnFlagID.Value = ""
                    End If

                    If isNumeric(hdnIsUnRead.Value) Then
                        ' 1 marks the record unread; any other number marks it read.
                        If CInt(hdnIsUnRead.Value) = 1 Then
								objCorrespondenceDetails.IsUnread = True
							Else
								objCorrespondenceDetails.IsUnread = False
							End If
							objCorrespondenceDetails.SetCorrespondenceReadStatus()
							hdnIsUnRead.Value = ""
						End If
							
						If isNumeric(hdnResend.Value) Then
							' 1 sets SendMail true and any other number false before the send
							' status is saved.
							If CInt(hdnResend.Value) = 1 Then
								objCorrespondenceDetails.SendMail = True
							Else
								objCorrespondenceDetails.SendMail = False
							End If
							objCorrespondenceDetails.SetCorrespondenceSendStatus()
							hdnResend.Value = ""
						End If
						objCorrespondenceDetails =  Nothing
					End If
				End If
				
				' The previous Show_Correspondences_ByPage call wrote hdnSortBy with its sign, so
				' both sort column and direction carry over.
				SortBy = CInt(hdnSortBy.Value)

				'********************
				'Determine next page to load
				'********************
				intMaxPages =  CInt(hdnMaxPages.Value)
				' Example: lstPageNum 3 with hdnDir 1 loads page 4; on page 5 of 5 the same step
				' gives 6, clamped back to 5, and a step of -1 from page 1 gives 0, raised to 1.
				If isNumeric(hdnDir.Value) Then intDirection =  CInt(hdnDir.Value)
				intPageNum = CInt(lstPageNum.Value) + intDirection
				If intPageNum < 1 Then intPageNum = 1
				If intPageNum > intMaxPages Then intPageNum = intMaxPages

				Show_Correspondences_ByPage(SortBy)
			End If

            ' Runs for first loads and postbacks alike, after Show_Correspondences_ByPage has set
            ' intTotalRecords and may have reset intPageNum to 1.
            lblPageNum.Text = intPageNum.ToString()

			'Calcuate the Max Pages
            intMaxPages = Math.Ceiling(CDbl(intTotalRecords) / CDbl(intCRMPageSize))
			' The page count is the ceiling of records over page size, so 25 records at 10 per
			' page gives 3; no records gives 0, which is forced to 1 to keep a single selectable
			' page.
			if intTotalRecords = 0 Then intMaxPages = 1
			lblNumPages.Text = intMaxPages.ToString()
			lblNumRecords.Text = intTotalRecords.ToString()
			' SetPaging clears and rebuilds lstPageNum, so its value is assigned after the
			' rebuild. hdnMaxPages and hdnDir are then written for the next postback, with
			' direction reset to 0 so a plain postback stays on the same page.
			SetPaging()
			lstPageNum.Value = intPageNum.ToString()
            hdnMaxPages.Value = intMaxPages.ToString()
			hdnDir.Value = "0"

			' Both objects are released only after the grid query, which needed the profile's
			' UserID.
			objSecurityCheck = Nothing
			objSecurityProfile = Nothing

			' Evaluates the page's data-binding expressions after all labels and hidden values are
			' set.
			Page.DataBind()
        End Sub
	
	''' <summary>
	''' Fills lstPageNum with one item per page, 1 to intMaxPages, and selects the item equal to
	''' intPageNum. For intMaxPages 3 and page 2 it adds 1, 2 and 3 and selects index 1. When
	''' intMaxPages isn't positive, a single item 1 is added.
	''' </summary>
	Sub SetPaging()
		Dim intCounter As Integer
		lstPageNum.Items.Clear()
		intCounter = 1
		If intMaxPages > 0 Then 
				Dim intPageCount As Integer
				For intPageCount = 1 To intMaxPages
					lstPageNum.Items.Add(New ListItem(CStr(intPageCount),CStr(intPageCount)))
					If intPageNum = intPageCount Then
						lstPageNum.Items(intPageCount-1).Selected = True
					End If
				Next
		Else
            lstPageNum.Items.Add(New ListItem("1", "1"))
		End If
	End Sub
	
	''' <summary>
	''' Deletes each grid row whose chkDelete box is ticked, reading the ID from that row's own
	''' hdnCorrespondenceID input; this local shadows the page-level field of the same name. The row
	''' index advances in step with the For Each, so FindControl reads the row being enumerated.
	''' Each delete is a separate command run at once, so earlier deletes stay done if a later one
	''' fails.
	''' </summary>
	Sub DeleteCheckRows()
		Dim intCurrRow As Integer = 0
		Dim objEmpRow As GridViewRow
		Dim chkDelete As CheckBox
		Dim hdnCorrespondenceID As HtmlInputHidden
		Dim objDatabasePL As Database
		
        objDatabasePL = New SqlDatabase(strConnect)
		
		For Each objEmpRow In gvCorrespondences.Rows
            chkDelete = CType(gvCorrespondences.Rows(intCurrRow).FindControl("chkDelete"), CheckBox)
            hdnCorrespondenceID = CType(gvCorrespondences.Rows(intCurrRow).FindControl("hdnCorrespondenceID"), HtmlInputHidden)
			If chkDelete.Checked Then
                strSQL = "Delete From tbl_VCRMCorrespondence Where CorrespondenceID = @CorrespondenceID"
                Dim objDeleteCmd As DbCommand = objDatabasePL.GetSqlStringCommand(strSQL)
                objDatabasePL.AddInParameter(objDeleteCmd, "@CorrespondenceID", DbType.String, hdnCorrespondenceID.Value)
				objDatabasePL.ExecuteNonQuery(objDeleteCmd)
			End If
            intCurrRow = intCurrRow + 1
		Next
		
		' Reset so the next postback doesn't delete again.
		hdnDelete.Value = "0"
	End Sub
	
	''' <summary>
	''' Builds a WHERE fragment from the search hidden fields, or returns an empty string when no
	''' search applies; Show_Correspondences_ByPage tests for the empty string to choose between
	''' starting with WHERE and appending with AND.
	''' </summary>
	Function Get_SearchCriteria() As String
	Dim strReturnSQL As String = ""
	Dim rdoRecordSet As SqlDataReader
	
		' When the request carries a body, the posted search values are copied into the hidden
		' controls so they persist into the rendered page.
		If Request.TotalBytes <> 0 Then
			hdnKeywords.Value = Request.Form("hdnKeywords")
			hdnUsing.Value = Request.Form("hdnUsing")
			hdnSearchWithin.Value = Request.Form("hdnSearchWithin")
			hdnDateField.Value = Request.Form("hdnDateField")
			hdnSDate.Value = Request.Form("hdnSDate")
			hdnEDate.Value = Request.Form("hdnEDate")
			hdnCategory1.Value = Request.Form("hdnCategory1")
		End If

		' No criteria are built unless hdnUsing holds a number, even if dates or category are
		' filled in.
		If isNumeric(hdnUsing.Value) Then
            If isNumeric(hdnDateField.Value) Then
                If CInt(hdnDateField.Value) > 0 Then
                    ' Looks up the date column for the chosen date field among searchable fields
                    ' of parent type 4 and field type 2; if no row matches, no date filter is
                    ' added.
                    strSQL = "Select * From tbl_VCRMSearchableFields WHERE ParentTypeID = 4 AND FieldTypeID = 2 " & _
                    " AND SearchWithinID = @SearchWithinID Order By SearchWithinID"
                    Dim objDatabasePL As Database = New SqlDatabase(strConnect)
                    Dim objFieldCmd As DbCommand = objDatabasePL.GetSqlStringCommand(strSQL)
                    objDatabasePL.AddInParameter(objFieldCmd, "@SearchWithinID", DbType.Int32, CInt(hdnDateField.Value))
                    rdoRecordSet = CType(objDatabasePL.ExecuteReader(objFieldCmd), SqlDataReader)
                    If rdoRecordSet.Read() Then
                        ' A day-based DateDiff from the start date to the column is 0 or more when
                        ' the column falls on or after that day, and a DateDiff from the end date
                        ' is 0 or less when it falls on or before. With both dates set, records on
                        ' either end day are included. The converted dates have quotes doubled to
                        ' stay inside their SQL literals, and the column name from the table is
                        ' inserted as-is.
                        If hdnSDate.Value <> "" And hdnEDate.Value <> "" Then
                            Dim strSDate As String = Replace(objDateFormat.CorrectFormat(hdnSDate.Value).ToString(), "'", "''")
                            Dim strEDate As String = Replace(objDateFormat.CorrectFormat(hdnEDate.Value).ToString(), "'", "''")
                            strReturnSQL = " Where (DateDiff(d, '" & strSDate & "', " & rdoRecordSet("FieldName") & ") >=0 And " & _
                            "DateDiff(d, '" & strEDate & "', " &  rdoRecordSet("FieldName") & ") <=0 ) "
                        ElseIf hdnSDate.Value <> "" Then
                            Dim strSDate As String = Replace(objDateFormat.CorrectFormat(hdnSDate.Value).ToString(), "'", "''")
                            strReturnSQL = " Where (DateDiff(d, '" & strSDate & "', " &  rdoRecordSet("FieldName") & ") >=0) "
                        ElseIf hdnEDate.Value <> "" Then
                            Dim strEDate As String = Replace(objDateFormat.CorrectFormat(hdnEDate.Value).ToString(), "'", "''")
                            strReturnSQL = " Where (DateDiff(d, '" & strEDate & "', " &  rdoRecordSet("FieldName") & ") <=0 ) "
                        End If
                    End If
                    rdoRecordSet.Close()
                    rdoRecordSet = Nothing
                End If
            End If
				
            ' CInt limits the category value to an integer before it is concatenated.
            If isNumeric(hdnCategory1.Value) Then
                If strReturnSQL <> "" Then
                    strReturnSQL &= " And tbl_VCRMCorrespondence.CorrespondenceCategoryID = " & CInt(hdnCategory1.Value)
                Else
                    strReturnSQL = " Where tbl_VCRMCorrespondence.CorrespondenceCategoryID = " & CInt(hdnCategory1.Value)
                End If
            End If
				
            ' GetKeywords returns a parenthesised clause, so its internal Or terms don't mix with
            ' the date and category And terms.
            If hdnKeywords.Value <> "" Then
                If strReturnSQL <> "" Then
                    strReturnSQL &= "And " & GetKeywords(hdnKeywords.Value)
                Else
                    strReturnSQL = " Where " & GetKeywords(hdnKeywords.Value)
                End If
            End If
        End If
		
		Get_SearchCriteria = strReturnSQL
		
	End Function
	
	''' <summary>
	''' Builds a parenthesised clause that matches the keywords against text fields listed in
	''' tbl_VCRMSearchableFields for parent type 4 and field type 1. hdnUsing 0 matches any single
	''' word, and any other value matches the whole phrase. hdnSearchWithin 0 searches every listed
	''' field; otherwise only rows whose SearchWithinID equals it are searched.
	''' </summary>
	Function GetKeywords(ByVal Keywords As String) As String
	    Dim strWhereClause As String
	    Dim strField As String
	    Dim strFieldWithin As String
	    Dim strUsing As String = hdnUsing.Value 'ANY or All
	    Dim strSearchWithin As String = hdnSearchWithin.Value 'All Fields or a field
	    Dim KeywordArray() As String
	    Dim rsResult As DataSet
	    Dim intRecordCount As Integer
	    Dim intKeywordCount As Integer = 0
	    Dim intCounter As Integer
	    Dim intCounter2 As Integer
        Dim intSearchWithinID As Integer
        Dim intSearchWithinCount As Integer
	    Dim strKeywords As String

	    '1st Escape any ' in the keyword string.
	    strKeywords = Replace(Keywords, "'", "''")
	    ' Splitting on spaces and dropping empty entries absorbs repeated spaces; if nothing
	    ' remains, one empty keyword is used, which yields LIKE '%%' in the any-word, all-fields
	    ' case.
	    KeywordArray = Array.FindAll(Split(strKeywords, " "), Function(strWord As String) strWord <> "")
	    If KeywordArray.Length = 0 Then KeywordArray = New String() {""}

		strSQL = "Select * From tbl_VCRMSearchableFields WHERE ParentTypeID = 4 AND FieldTypeID = 1" & _
			" ORDER BY SearchWithinID"
        Dim objDatabasePL As Database = New SqlDatabase(strConnect)
        rsResult = objDatabasePL.ExecuteDataSet(CommandType.Text, strSQL)
        intRecordCount = rsResult.Tables(0).Rows.Count
	    ' UBound gives the last index, so loops run 0 To intKeywordCount; for two words it is 1.
	    intKeywordCount = UBound(KeywordArray)
	    Dim intSearchOrder As Integer
	    Dim intlastsearchwithin As Integer
	    Dim strSameFieldAdd As String

		intSearchOrder = 1
		intlastsearchwithin = 1
			
		' With no searchable fields the clause stays empty and becomes 1=0 below.
		If intRecordCount > 0 Then
			'*** Search insert order all or search within ***
			If CInt(strUsing) = 0 Then
				'*** Run this code if they selected: Any of the Words ***
				If CInt(strSearchWithin) = 0 Then
					'*** Run this code if they selected: all fields ***
					For intCounter = 0 to intRecordCount -1
                        ' Any word, all fields: every field and word pair is joined with Or.
                        ' Fields A and B with words red box give A Like '%red%' Or A Like '%box%'
                        ' Or B Like '%red%' Or B Like '%box%'.
                        strField = rsResult.Tables(0).Rows(intCounter).Item("FieldName")
                        For intCounter2 = 0 To intKeywordCount
                            strWhereClause &= strField & " Like '%" & KeywordArray(intCounter2) & "%' "
                            If intCounter2 <> intKeywordCount And intKeywordCount <> 0 Then strWhereClause &= " Or "
                        Next
                        If intCounter < intRecordCount - 1 Then strWhereClause &= " Or "
                    Next
                Else
                    '*** Run this code if they selected: a specific field ***
                    strSameFieldAdd = ""
                    ' The keyword string is split on / and the part before the first / is split on
                    ' single spaces without removing empties, which is why blank words are skipped
                    ' below.
                    Dim KWArray() As String = Split(strKeywords, "/")

                    KeywordArray = Split(KWArray(0)," ")
                    intKeywordCount = UBound(KeywordArray)

                    For intCounter = 0 To intRecordCount - 1
                        intSearchWithinID = rsResult.Tables(0).Rows(intCounter).Item("SearchWithinID")
                        strField = rsResult.Tables(0).Rows(intCounter).Item("FieldName")
                        intSearchOrder = rsResult.Tables(0).Rows(intCounter).Item("SearchOrder")

                        If CInt(rsResult.Tables(0).Rows(intCounter).Item("FieldTypeID")) = 3 Then
                            If CInt(strSearchWithin) = intSearchWithinID Then
                                If intSearchOrder <> intlastsearchwithin Then 'new
                                    strSameFieldAdd &= ") AND"
                                    If KWArray.Length > 0 Then
                                        KeywordArray = Split(KWArray(1)," ")
                                        intKeywordCount = UBound(KeywordArray)
                                    End If
                                End If
                                For intCounter2 = 0 To intKeywordCount
                                    If KeywordArray(intCounter2) <> "" Then
                                        If strSameFieldAdd = "" Then
                                            strSameFieldAdd = strField & " Like '%" & KeywordArray(intCounter2) & "%' "
                                        Else
                                            If String.Compare(Right(strSameFieldAdd, 3), "AND", False) = 0 Then
                                                strSameFieldAdd &= " (" & strField & " Like '%" & KeywordArray(intCounter2) & "%' "
                                            Else
                                                strSameFieldAdd &= " Or " + strField & " Like '%" & KeywordArray(intCounter2) & "%' "
                                            End If
                                        End If
                                    End If
                                Next
                                intlastsearchwithin = intSearchOrder
                            End If
                        Else
                            ' Each non-empty word adds an Or term on every listed field whose
                            ' SearchWithinID equals the selection, so several rows sharing that ID
                            ' are all searched. One matching field A with words red box gives A
                            ' Like '%red%' Or A Like '%box%'.
                            If CInt(strSearchWithin) = intSearchWithinID Then
                                For intCounter2 = 0 To intKeywordCount
                                    If KeywordArray(intCounter2) <> "" Then
                                        If strSameFieldAdd = "" Then
                                            strSameFieldAdd = strField & " Like '%" & KeywordArray(intCounter2) & "%' "
                                        Else
                                            strSameFieldAdd &= " Or " & strField & " Like '%" & KeywordArray(intCounter2) & "%' "
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    Next
                    strWhereClause &= strSameFieldAdd
                End If
            Else
                ' Phrase search uses the whole keyword string, quotes doubled, as one LIKE
                ' pattern. So red box matches only where those words appear together with the same
                ' spacing; with hdnSearchWithin 0, every listed field is searched.
                If CInt(strSearchWithin) = 0 Then
                    For intCounter = 0 To intRecordCount - 1
                        strField = rsResult.Tables(0).Rows(intCounter).Item("FieldName")
                        strWhereClause &= strField & " LIKE '%" & strKeywords & "%' "
                        If intCounter < intRecordCount - 1 Then strWhereClause &= " Or "
                    Next
                Else
                    ' Same phrase pattern, but limited to fields whose SearchWithinID equals the
                    ' selection, joined with Or.
                    strSameFieldAdd = ""
                    For intCounter = 0 To intRecordCount - 1
                        intSearchWithinID = rsResult.Tables(0).Rows(intCounter).Item("SearchWithinID")
                        strField = rsResult.Tables(0).Rows(intCounter).Item("FieldName")
                        If CInt(strSearchWithin) = intSearchWithinID Then
                            If strSameFieldAdd = "" Then
                                strSameFieldAdd = strField & " LIKE '%" & strKeywords & "%' "
                            Else
                                strSameFieldAdd &= " Or "
                                strSameFieldAdd &= strField & " LIKE '%" & strKeywords & "%' "
                            End If
                        End If
                    Next
                    strWhereClause &= strSameFieldAdd
                End If
            End If
        End If
        rsResult = Nothing

        ' An empty clause, from no fields or no field matching the selection, becomes 1=0, so the
        ' search matches no rows instead of producing empty parentheses.
        If strWhereClause = "" Then
            strWhereClause = "1=0"
        End If

        GetKeywords = "(" & strWhereClause & ") "
	End Function
	
	''' <summary>
	''' Loads one page of correspondence into gvCorrespondences through
	''' sp_Get_Correspondences_By_Page and rebuilds the sortable headers. A negative SortBy means
	''' descending order on column Abs(SortBy), and the signed value is saved in hdnSortBy for the
	''' next postback. Also sets intTotalRecords from the procedure's output and may reset
	''' intPageNum.
	''' </summary>
	Sub Show_Correspondences_ByPage(ByVal SortBy As Integer)
		Dim Criteria As String = ""
		Dim intCounter As Integer = 0
		Dim objSuppDb As SqlDatabase
		Dim objSuppCmd As DbCommand
		Dim rdsSuppResults As DataSet

		Dim intSortOrder As Integer
		Dim SortArray(7), SortImgArray(7) As String
		Dim strSortImg As String
		Dim intNewSortOrder As Integer

		Criteria = Get_SearchCriteria() 'Get search criteria

        ' Contact scope matches records linked by ContactID, or any record whose From, To, Cc or
        ' Bcc contains one of the contact's mailing-address emails. The opening (( and the closing
        ' ) below wrap the ID test and address terms together. With one address x: ((ContactID =
        ' 'id') OR (MailFrom LIKE '%x%') OR ... OR (MailBcc LIKE '%x%') ).
        If hdnContactID.Value <> "" Then
            Dim strMailAddresses As String() = GetContactEmailAddresses(hdnContactID.Value)
            If Criteria = "" Then
                Criteria = " WHERE ((tbl_VCRMCorrespondence.ContactID = '" & Replace(hdnContactID.Value, "'", "''") & "') "
            Else
                Criteria &= " AND ((tbl_VCRMCorrespondence.ContactID = '" & Replace(hdnContactID.Value, "'", "''") & "') "
            End If
            intCounter = 0
            While intCounter <= UBound(strMailAddresses)
                ' Slots left as Nothing compare equal to an empty string in Visual Basic, so
                ' missing addresses add no terms.
                If strMailAddresses(intCounter) <> "" Then
                    Criteria &= "OR (tbl_VCRMCorrespondence.MailFrom LIKE '%" & strMailAddresses(intCounter) & "%') OR " & _
                    "(tbl_VCRMCorrespondence.MailTo LIKE '%" & strMailAddresses(intCounter) & "%') OR " & _
                    "(tbl_VCRMCorrespondence.MailCc LIKE '%" & strMailAddresses(intCounter) & "%') OR " & _
                    "(tbl_VCRMCorrespondence.MailBcc LIKE '%" & strMailAddresses(intCounter) & "%') "
                End If
                intCounter = intCounter + 1
            End While
            Criteria &= ") "
        ElseIf hdnOrganizationID.Value <> "" Then
            If Criteria = "" Then
                Criteria = " WHERE ((tbl_VCRMCorrespondence.OrganizationID = '" & Replace(hdnOrganizationID.Value, "'", "''") & "') "
            Else
                Criteria &= " AND ((tbl_VCRMCorrespondence.OrganizationID = '" & Replace(hdnOrganizationID.Value, "'", "''") & "') "
            End If

            Dim strMailAddresses As String() = GetOrgEmailAddresses(hdnOrganizationID.Value)
            intCounter = 0
            While intCounter <= UBound(strMailAddresses)
                If strMailAddresses(intCounter) <> "" Then
                    Criteria &= "OR (tbl_VCRMCorrespondence.MailFrom LIKE '%" & strMailAddresses(intCounter) & "%') OR " & _
                    "(tbl_VCRMCorrespondence.MailTo LIKE '%" & strMailAddresses(intCounter) & "%') OR " & _
                    "(tbl_VCRMCorrespondence.MailCc LIKE '%" & strMailAddresses(intCounter) & "%') OR " & _
                    "(tbl_VCRMCorrespondence.MailBcc LIKE '%" & strMailAddresses(intCounter) & "%') "
                End If
                intCounter = intCounter + 1
            End While
            Criteria &= ") "
        End If

        ' radMailIn limits results to ActionID 2 and radMailOut to ActionID 1, 3 or 4; with
        ' neither checked, no action filter is added.
        If Criteria <> "" Then
            If radMailIn.Checked = True Then
                Criteria &= " AND (tbl_VCRMCorrespondence.ActionID = 2)"
            ElseIf radMailOut.Checked = True Then
                Criteria &= " AND (tbl_VCRMCorrespondence.ActionID IN (1,3,4))"
            End If
        Else
            If radMailIn.Checked = True Then
                Criteria = " WHERE (tbl_VCRMCorrespondence.ActionID = 2)"
            ElseIf radMailOut.Checked = True Then
                Criteria = " WHERE (tbl_VCRMCorrespondence.ActionID IN (1,3,4))"
            End If
        End If

		objSuppDb = New SqlDatabase(strConnect)
		objSuppCmd = objSuppDb.GetStoredProcCommand("sp_Get_Correspondences_By_Page")
		' The procedure receives the WHERE fragment as text, with column and direction sent
		' separately. SortBy -3 sends SortBy 3 and SortOrder -1, while 3 sends SortOrder 1; a
		' SortBy of 0 also sends SortOrder -1.
		objSuppDb.AddInParameter(objSuppCmd, "UserID", SqlDbType.Int, objSecurityProfile.UserID)
		objSuppDb.AddInParameter(objSuppCmd, "ReqCriteria", SqlDbType.NVarChar, Criteria)
		objSuppDb.AddInParameter(objSuppCmd, "SortBy", SqlDbType.Int, Math.Abs(SortBy))
		hdnSortBy.Value = CStr(SortBy)
		If SortBy < 1 Then
			objSuppDb.AddInParameter(objSuppCmd, "SortOrder", SqlDbType.Int, -1)
		Else
			objSuppDb.AddInParameter(objSuppCmd, "SortOrder", SqlDbType.Int, 1)
		End If
		objSuppDb.AddInParameter(objSuppCmd, "CurrentPage", SqlDbType.Int, intPageNum)
		objSuppDb.AddInParameter(objSuppCmd, "PageSize", SqlDbType.Int, intCRMPageSize)
		' TotalRecords is an output parameter, readable only after ExecuteDataSet has run, and
		' counts all matching rows rather than just this page.
		objSuppDb.AddOutParameter(objSuppCmd, "TotalRecords", SqlDbType.Int, 4)
		rdsSuppResults = objSuppDb.ExecuteDataSet(objSuppCmd)
		intTotalRecords = CInt(objSuppDb.GetParameterValue(objSuppCmd, "TotalRecords"))
		gvCorrespondences.DataSource = rdsSuppResults.Tables(0).DefaultView
		gvCorrespondences.DataBind()

		' With no results the page number returns to 1 and the system message label is shown.
		If intTotalRecords = 0 Then
			intPageNum = 1
			lblSysMsg.Visible = True
		Else 
			lblSysMsg.Visible = False
		End If

		' Computes each header's next sort value for columns 1 to 7. The current column gets
		' SortBy negated, so clicking it flips direction, and every other column gets its own
		' positive number. SortBy 3 gives column 3 the link CmdSort(-3) with the ascending image;
		' SortBy -3 gives CmdSort(3) with the descending image.
		intCounter = 1
		Do While intCounter < 8
			If intCounter = Math.Abs(SortBy) Then
				intNewSortOrder = SortBy * -1
				If SortBy < 1 Then 
					strSortImg = "<img src=""../../images/descending.png"" />"
				Else 
					strSortImg = "<img src=""../../images/ascending.png"" />"
				End If
			Else 
				intNewSortOrder = intCounter
				strSortImg = ""
			End If
			SortArray(intCounter) = intNewSortOrder
			SortImgArray(intCounter) = strSortImg
			intCounter = intCounter + 1
		Loop
	
		' Captions are indexed 1 to 7 to line up with the sort numbers.
		Dim FieldArray(7) As String
		FieldArray(1) = "Subject"
		FieldArray(2) = "Full Name"
		FieldArray(3) = "Organization"
		FieldArray(4) = "Action"
		FieldArray(5) = "Category"
		FieldArray(6) = "Date Entered"
		FieldArray(7) = "Last Updated"

		intCounter = 1
		Do While intCounter < 8
			' Sort number n maps to grid column n + 2, so captions fill columns 3 through 9, and
			' column 10 gets the delete link.
			gvCorrespondences.Columns(intCounter+2).HeaderText = "<a  href=""javascript:CmdSort(" & CStr(SortArray(intCounter)) & ");"" style=""text-decoration:none"" " & _
				"title=""Click to sort"">" & FieldArray(intCounter) & "</a>&nbsp;" & SortImgArray(intCounter)
			intCounter = intcounter + 1
		Loop
		
		gvCorrespondences.Columns(10).HeaderText = "<a  href=""javascript:CmdDelete();"" style=""text-decoration:none"" " & _
		"title=""Click to delete checked records"">Delete</a>"

		' Both statements after Then belong to the single-line If, so columns 4 and 5, holding
		' Full Name and Organization, are hidden whenever a ParentTypeID was supplied.
		If hdnParentTypeID.Value <> "" Then gvCorrespondences.Columns(4).Visible = False : gvCorrespondences.Columns(5).Visible = False
	End Sub
	
	''' <summary>
	''' Returns a three-slot array of the contact's email addresses from its mailing address
	''' (ParentTypeID 2), with quotes doubled for the LIKE literals built by
	''' Show_Correspondences_ByPage. Only the first matching row is read; null columns, or no row at
	''' all, leave slots as Nothing.
	''' </summary>
	Function GetContactEmailAddresses(ByVal ContactID As String) As String()
		Dim objDatabasePL As Database
		Dim rsResult As SqlClient.SqlDataReader
        Dim straryEmailAddresses(2) As String

        strSQL = "SELECT EmailAddress1, EmailAddress2, EmailAddress3 FROM tbl_VCRMAddresses WHERE tbl_VCRMAddresses.ParentID = @ParentID " & _
        "AND tbl_VCRMAddresses.ParentTypeID = 2 AND tbl_VCRMAddresses.IsMailingAddress = 1"
		objDatabasePL = New SqlDatabase(strConnect)
		Dim objAddressCmd As DbCommand = objDatabasePL.GetSqlStringCommand(strSQL)
		objDatabasePL.AddInParameter(objAddressCmd, "@ParentID", DbType.String, ContactID)
		rsResult = CType(objDatabasePL.ExecuteReader(objAddressCmd), SqlClient.SqlDataReader)
		If rsResult.Read() Then
            If Not IsDBNull(rsResult("EmailAddress1")) Then straryEmailAddresses(0) = Replace(rsResult("EmailAddress1"), "'", "''")
            If Not IsDBNull(rsResult("EmailAddress2")) Then straryEmailAddresses(1) = Replace(rsResult("EmailAddress2"), "'", "''")
            If Not IsDBNull(rsResult("EmailAddress3")) Then straryEmailAddresses(2) = Replace(rsResult("EmailAddress3"), "'", "''")
        End If

        rsResult.Close()
		rsResult = Nothing
        Return straryEmailAddresses
    End Function
	
	''' <summary>
	''' Same as GetContactEmailAddresses, but for organization addresses with ParentTypeID 1.
	''' </summary>
	Function GetOrgEmailAddresses(ByVal OrganizationID As String) As String()
		Dim objDatabasePL As Database
		Dim rsResult As SqlClient.SqlDataReader
        Dim straryEmailAddresses(2) As String
		
		strSQL = "SELECT EmailAddress1, EmailAddress2, EmailAddress3 FROM tbl_VCRMAddresses WHERE tbl_VCRMAddresses.ParentID = @ParentID " & _
			"AND tbl_VCRMAddresses.ParentTypeID = 1 AND tbl_VCRMAddresses.IsMailingAddress = 1"
		objDatabasePL = New SqlDatabase(strConnect)
		Dim objAddressCmd As DbCommand = objDatabasePL.GetSqlStringCommand(strSQL)
		objDatabasePL.AddInParameter(objAddressCmd, "@ParentID", DbType.String, OrganizationID)
        rsResult = CType(objDatabasePL.ExecuteReader(objAddressCmd), SqlClient.SqlDataReader)
		If rsResult.Read() Then
            If Not IsDBNull(rsResult("EmailAddress1")) Then straryEmailAddresses(0) = Replace(rsResult("EmailAddress1"), "'", "''")
            If Not IsDBNull(rsResult("EmailAddress2")) Then straryEmailAddresses(1) = Replace(rsResult("EmailAddress2"), "'", "''")
            If Not IsDBNull(rsResult("EmailAddress3")) Then straryEmailAddresses(2) = Replace(rsResult("EmailAddress3"), "'", "''")
        End If

        rsResult.Close()
		rsResult = Nothing
        Return straryEmailAddresses
    End Function

'*** Start the RegEx Function to validate an email address or return a bool value ***
Function IsEmail(ByVal email As String) As Boolean
    ' Static builds the regex once per page instance and reuses it for every bound row; \A and \Z
    ' anchor the whole string, and IgnoreCase lets upper-case letters match. Used to tell whether
    ' MailTo holds exactly one address.
    Static emailExpression As New Regex("\A(?:[a-z0-9!#$%&'*+/=?^_`{|}~-]+(?:\.[a-z0-9!#$%&'*+/=?^_`{|}~-]+)*@(?:[a-z0-9](?:[a-z0-9-]*[a-z0-9])?\.)+[a-z0-9](?:[a-z0-9-]*[a-z0-9])?)\Z", RegexOptions.IgnoreCase)
   return emailExpression.IsMatch(email)
End Function
'*** End of Function ****

    Sub Bound_Correspondence(ByVal objSender As Object, ByVal objArgs As GridViewRowEventArgs) Handles gvCorrespondences.RowDataBound
        ' Formats each bound row's labels and icons from its DataRowView and wires client-side
        ' handlers with the record's GUID.
        If objArgs.Row.RowType = DataControlRowType.DataRow Or objArgs.Row.RowType = DataControlRowType.Separator Then
            Dim drw As DataRowView = CType(objArgs.Row.DataItem, DataRowView)
            Dim imgEmail As Image = CType(objArgs.Row.FindControl("imgEmail"), Image)
            Dim imgAttach As Image = CType(objArgs.Row.FindControl("imgAttach"), Image)
            Dim imgFlag As Image = CType(objArgs.Row.FindControl("imgFlag"), Image)
            Dim lblSubject As Label = CType(objArgs.Row.FindControl("lblSubject"), Label)
            Dim lblDateEntered As Label = CType(objArgs.Row.FindControl("lblDateEntered"), Label)
            Dim lblLastUpdated As Label = CType(objArgs.Row.FindControl("lblLastUpdated"), Label)
            Dim lblFullName As Label = CType(objArgs.Row.FindControl("lblFullName"), Label)
            Dim lblName1 As Label = CType(objArgs.Row.FindControl("lblName1"), Label)
            Dim lblCorrespondenceAction As Label = CType(objArgs.Row.FindControl("lblCorrespondenceAction"), Label)
            Dim lblCorrespondenceCategory As Label = CType(objArgs.Row.FindControl("lblCorrespondenceCategory"), Label)
            Dim hdnCorrespondenceID As HtmlInputHidden = CType(objArgs.Row.FindControl("hdnCorrespondenceID"), HtmlInputHidden)

            ' Right-click opens the client context menu for this record, and returning false
            ' suppresses the browser's own menu.
            objArgs.Row.Attributes("oncontextmenu") = "goContext(this, '" & drw("CorrespondenceID").ToString() & "'); return false;"

            ' Subject is HTML-encoded before display.
            If Not IsDBNull(drw("Subject")) Then lblSubject.Text = HttpUtility.HtmlEncode(CStr(drw("Subject")))

            ' ActionID 2, the value the in-mail filter selects, shows the full name, else the
            ' sender. Other actions show the full name, else MailTo when it is exactly one valid
            ' address, else Multiple Recipients.
            If Not IsDBNull(drw("ActionID")) Then
                Select Case CInt(drw("ActionID"))
                    Case 2
                        If Not IsDBNull(drw("FullName")) Then lblFullName.Text = HttpUtility.HtmlEncode(CStr(drw("FullName"))) Else lblFullName.Text = HttpUtility.HtmlEncode(CStr(drw("MailFrom")))
                    Case Else
                        If Not IsDBNull(drw("FullName")) Then
                            lblFullName.Text = drw("FullName")
                        Else
                            If IsEmail(drw("MailTo")) = True Then
                                lblFullName.Text = drw("MailTo")
                            Else
                                lblFullName.Text = "Multiple Recipients"
                            End If
                        End If
                End Select
            End If

            If Not IsDBNull(drw("OrgName")) Then lblName1.Text = drw("OrgName")
            If Not IsDBNull(drw("ActionName")) Then lblCorrespondenceAction.Text = drw("ActionName")
            If Not IsDBNull(drw("CorrespondenceCategory")) Then lblCorrespondenceCategory.Text = drw("CorrespondenceCategory")
            If Not IsDBNull(drw("DateEntered")) Then lblDateEntered.Text = objDateFormat.DisplayFormat(CDate(drw("DateEntered")))
            If Not IsDBNull(drw("LastUpdated")) Then lblLastUpdated.Text = objDateFormat.DisplayFormat(CDate(drw("LastUpdated")))

            ' For ActionID 2, email1 shows when unread and email2 when read; for ActionID 1,
            ' sendemail shows when SendMail is true and sentemail when false. Other actions set no
            ' email icon.
            If Not IsDBNull(drw("ActionID")) Then
                If CInt(drw("ActionID")) = 2 Then
                    If Not IsDBNull(drw("IsUnread")) Then
                        If CBool(drw("IsUnread")) = True Then
                            imgEmail.Visible = True
                            imgEmail.ImageUrl = "../../images/email1.png"
                        Else
                            imgEmail.Visible = True
                            imgEmail.ImageUrl = "../../images/email2.png"
                        End If
                    End If
                ElseIf CInt(drw("ActionID")) = 1 And CBool(drw("SendMail")) = True Then
                    imgEmail.Visible = True
                    imgEmail.ImageUrl = "../../images/sendemail.png"
                ElseIf CInt(drw("ActionID")) = 1 And CBool(drw("SendMail")) = False Then
                    imgEmail.Visible = True
                    imgEmail.ImageUrl = "../../images/sentemail.png"
                End If
            End If

            ' The attachment count becomes the icon's alt text and tooltip; a count of 0 sets no
            ' icon.
            If Not IsDBNull(drw("NumAttachments")) Then
                If CInt(drw("NumAttachments")) > 0 Then
                    imgAttach.Visible = True
                    imgAttach.AlternateText = drw("NumAttachments")
                    imgAttach.Attributes.Add("title", drw("NumAttachments"))
                    imgAttach.ImageUrl = "../../images/attachment.png"
                End If
            End If

            ' Flag values 1 to 6 select red, blue, yellow, green, orange and purple; any other
            ' value sets no flag image.
            If Not IsDBNull(drw("Flag")) Then
                Select Case CInt(drw("Flag"))
                    Case 1
                        imgFlag.Visible = True
                        imgFlag.ImageUrl = "../../images/redflag.png"
                    Case 2
                        imgFlag.Visible = True
                        imgFlag.ImageUrl = "../../images/blueflag.png"
                    Case 3
                        imgFlag.Visible = True
                        imgFlag.ImageUrl = "../../images/yellowflag.png"
                    Case 4
                        imgFlag.Visible = True
                        imgFlag.ImageUrl = "../../images/greenflag.png"
                    Case 5
                        imgFlag.Visible = True
                        imgFlag.ImageUrl = "../../images/orangeflag.png"
                    Case 6
                        imgFlag.Visible = True
                        imgFlag.ImageUrl = "../../images/purpleflag.png"
                End Select
            End If

            ' Storing the ID in the row's hidden input lets DeleteCheckRows find it on the delete
            ' postback; the cast requires CorrespondenceID to hold a Guid.
            Dim strCorrespondenceID As Guid = CType(drw("CorrespondenceID"), Guid)
            hdnCorrespondenceID.Value = strCorrespondenceID.ToString()
            objArgs.Row.Attributes("style") = "cursor:'default'"
            ' A single click selects the row and shows the record; a double click opens the
            ' correspondence.
            objArgs.Row.Attributes("onclick") = "CmdRecordClick(this);CmdViewRecord('" & strCorrespondenceID.ToString() & "');"
            objArgs.Row.Attributes("ondblclick") = "CmdViewCorrespondence('" & strCorrespondenceID.ToString() & "');"
        End If
    End Sub

End Class
