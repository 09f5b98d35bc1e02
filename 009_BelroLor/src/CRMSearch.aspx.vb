' Builds the CRM search form from a ParentTypeID query-string value and an optional "type:terms"
' keywords string. Page_Load first runs the security check. On the first request it parses the
' keywords and picks the list page the search posts to. It then fills the field, date and category
' dropdowns from the searchable-fields and category tables. Every fill method reads the shared
' intParentTypeID field, so the keyword parse, which can overwrite that field, has to run before
' them. The primary-category fill sets the Disabled flags that the secondary-category fill reads.
Imports System.Data
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Public Class CRMSearch
    Inherits System.Web.UI.Page
    Public strActionForm As String
    Public intParentTypeID As Integer = 0
    Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Dim strConnect As String = oGlobalSettings.CRMDSN
    Dim strSQL As String
    ''' <summary>
    ''' Default SearchWithinID values to preselect for organization and contact searches.
    ''' </summary>
    Dim intContactDefaultSearch As Integer = oGlobalSettings.CRMContactSearchWithin
    Dim intOrganizationDefaultSearch As Integer = oGlobalSettings.CRMOrganizationSearchWithin
    Dim objSecurityCheck As New SecurityCheck


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.  
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        objSecurityCheck.ConnectionString = strConnect
        ' Response.Redirect ends the response by default, so a failed check stops the page here.
        If Not objSecurityCheck.RunCheck() Then
            objSecurityCheck = Nothing
            Response.Redirect("crm_denied.aspx?errorid=1001")
        End If

        If Not IsPostBack Then
            Dim strKeywords As String = String.Empty
            Dim arrKeywordData As String()

            ' A non-numeric or missing ParentTypeID skips the keyword parse and leaves
            ' intParentTypeID at 0.
            If IsNumeric(Request.QueryString("ParentTypeID")) Then
                intParentTypeID = Request.QueryString("ParentTypeID")
                strKeywords = Request.QueryString("keywords")
                ' Only the parts before and after the first colon are used. Text after a second
                ' colon is dropped.
                arrKeywordData = Split(strKeywords, ":")

                ' For example, "contact: "John Smith"" splits to "contact" and " "John Smith"".
                ' The prefix sets type 2. The trimmed quoted term loses its quotes and runs as an
                ' exact search. An unrecognised prefix keeps the query-string type.
                If arrKeywordData.Length > 1 Then ' Quick Search/Auto Search
                    hdnAutoSearch.Value = "1"
                    Select Case Trim(arrKeywordData(0)).ToLower
                        Case "company", "organisation", "organization"
                            intParentTypeID = 1
                        Case "contact", "person"
                            intParentTypeID = 2
                    End Select


                    strKeywords = Trim(arrKeywordData(1))

                    ' The length test keeps a lone quote character from counting as both the
                    ' opening and the closing quote.
                    If Len(strKeywords) > 1 And Left(strKeywords, 1) = """" And Right(strKeywords, 1) = """" Then
                        strKeywords = Mid(strKeywords, 2, Len(strKeywords) - 2)
                        txtKeywords.Value = strKeywords
                        radExact.Checked = True
                    Else
                        txtKeywords.Value = strKeywords
                        radAny.Checked = True
                    End If
                Else
                    ' With no colon, the whole keywords string becomes an any-word search.
                    hdnAutoSearch.Value = "1"
                    txtKeywords.Value = strKeywords
                    radAny.Checked = True
                End If

                ' Type 5 and unlisted types leave strActionForm unset.
                If intParentTypeID = 1 Then
                    strActionForm = "OrganizationList.aspx"
                ElseIf intParentTypeID = 2 Then
                    strActionForm = "ContactList.aspx"
                ElseIf intParentTypeID = 3 Then
                    strActionForm = "FunctionList.aspx"
                ElseIf intParentTypeID = 4 Then
                    strActionForm = "Correspondences.aspx"
                ElseIf intParentTypeID = 6 Then
                    strActionForm = "ScheduledMaintenance.aspx"
                ElseIf intParentTypeID = 7 Then
                    strActionForm = "ContractList.aspx"
                End If
            Else
                strActionForm = "OrganizationList.aspx"
            End If


            ' Setup_PrimaryCategories must run before Setup_SecondaryCategories, because the
            ' secondary fill reads the Disabled flags the primary fill sets.
            SetupSearchFields()
            Setup_DateFields()
            Setup_PrimaryCategories()
            Setup_SecondaryCategories()
        End If

        objSecurityCheck = Nothing
        ' Runs on every request, postbacks included, after the first-load setup above.
        DataBind()
    End Sub

    ''' <summary>
    ''' Fills selSearchWithin with the non-date fields (FieldTypeID other than 2) for the current
    ''' parent type. Each field's display name has its SysLabel placeholders replaced.
    ''' </summary>
    Public Sub SetupSearchFields()

        strSQL = "Select DISTINCT SearchWithinID, DisplayName "
        strSQL += "From tbl_VCRMSearchableFields "
        strSQL += "WHERE FieldTypeID <> 2 AND ParentTypeID = " & intParentTypeID & " "
        strSQL += "ORDER BY SearchWithinID"

        Dim objDatabase As Database = New SqlDatabase(strConnect)
        Dim intID As Integer = 0
        Dim strDisplayName As String = String.Empty
        Dim objDataSet As DataSet = objDatabase.ExecuteDataSet(Data.CommandType.Text, strSQL)
        Dim intRow As Integer

        For intRow = 0 To objDataSet.Tables(0).Rows.Count - 1

            strDisplayName = objDataSet.Tables(0).Rows(intRow)("DisplayName")

            ' Each key such as "SysLabel3" gives its number, and every "[SysLabel3]" (any case) is
            ' replaced by that label, XML-escaped. A label "Region & Area" gives "Region &amp;
            ' Area".
            If InStr(strDisplayName, "[SysLabel", CompareMethod.Text) > 0 Then
                Dim strSysKey As String = "", intSysKeyNum As Integer = 0, strReplaceName As String = String.Empty, strReplaceValue As String = String.Empty
                For Each strSysKey In oGlobalSettings.SysLabels.Keys
                    intSysKeyNum = CInt(Replace(strSysKey, "SysLabel", ""))
                    strReplaceName = XMLSafe(oGlobalSettings.SysLabels.Item(strSysKey))
                    strReplaceValue = "[SysLabel" & intSysKeyNum.ToString & "]"
                    strDisplayName = Replace(strDisplayName, strReplaceValue, strReplaceName, 1, -1, CompareMethod.Text)
                Next strSysKey

            End If

            intID = objDataSet.Tables(0).Rows(intRow)("SearchWithinID")
            selSearchWithin.Items.Add(New ListItem(strDisplayName, intID.ToString))
            ' Items are added in row order, so Items(intRow) is the item just added. That holds
            ' only because the "All Fields" entry is inserted after the loop.
            If intParentTypeID = 1 Then
                If intID = intOrganizationDefaultSearch Then
                    selSearchWithin.Items(intRow).Selected = True
                End If
            ElseIf intParentTypeID = 2 Then
                If intID = intContactDefaultSearch Then
                    selSearchWithin.Items(intRow).Selected = True
                End If
            Else
                ' For other types this sets the first row's item on every pass, so the first field
                ' ends up selected.
                selSearchWithin.Items(0).Selected = True
            End If
        Next

        ' Value 0 stands for searching across every field.
        selSearchWithin.Items.Insert(0, New ListItem("{ All Fields }", "0"))

    End Sub

    ''' <summary>
    ''' Fills selDateField with the date fields (FieldTypeID 2), the complement of
    ''' SetupSearchFields. The entry at index 0, with value "0", means no date field is chosen.
    ''' </summary>
    Public Sub Setup_DateFields()
        Dim objDatabase As Database = New SqlDatabase(strConnect)
        Dim intRow As Integer = 0

        strSQL = "Select DISTINCT SearchWithinID, DisplayName "
        strSQL += "From tbl_VCRMSearchableFields "
        strSQL += "WHERE FieldTypeID = 2 AND ParentTypeID = " & intParentTypeID & " "
        strSQL += "ORDER BY SearchWithinID "

        Dim objDataSet As DataSet = objDatabase.ExecuteDataSet(Data.CommandType.Text, strSQL)

        For intRow = 0 To objDataSet.Tables(0).Rows.Count - 1
            selDateField.Items.Add(New ListItem(objDataSet.Tables(0).Rows(intRow)("DisplayName"), objDataSet.Tables(0).Rows(intRow)("SearchWithinID")))
        Next

        selDateField.Items.Insert(0, New ListItem("{Select Below}", "0"))
    End Sub


    ''' <summary>
    ''' Each supported type maps its own category table to CategoryID and CategoryName. Functions
    ''' and correspondences also disable the secondary list. Type 7, type 0 and other types get an
    ''' empty query, which disables both lists.
    ''' </summary>
    Public Sub Setup_PrimaryCategories()
        Dim objDatabase As Database = New SqlDatabase(strConnect)
        Dim objReader As SqlClient.SqlDataReader
        Dim strItemValue As String
        Dim strItemText As String

        strSQL = ""

        If intParentTypeID = 1 Then         'organizations
            strSQL = "Select PrimaryCategoryID As CategoryID, PrimaryCategory As CategoryName "
            strSQL += "From tbl_VCRMOrganizationPrimaryCategory "
            strSQL += " Order By PrimaryCategory"
        ElseIf intParentTypeID = 2 Then     'contacts
            strSQL = "Select PrimaryCategoryID As CategoryID, PrimaryCategory As CategoryName "
            strSQL += "From tbl_VCRMContactPrimaryCategory"
            strSQL += " Order By PrimaryCategory"
        ElseIf intParentTypeID = 4 Then     'correspondences
            strSQL = "Select CategoryID As CategoryID, CategoryName As CategoryName "
            strSQL += "From tbl_VCRMCorrespondenceCategory"
            strSQL += " Order By CategoryName"

            selCategory2.Disabled = True
        ElseIf intParentTypeID = 3 Then
            strSQL = "Select FunctionCategoryID As CategoryID, FunctionCategory As CategoryName "
            strSQL += "From tbl_VCRMFunctionCategory "
            strSQL += " Order By FunctionCategory"
            selCategory2.Disabled = True
        ElseIf intParentTypeID = 7 Then
            strSQL = ""
        End If

        If strSQL <> "" Then
            objReader = objDatabase.ExecuteReader(Data.CommandType.Text, strSQL)
            While objReader.Read
                strItemValue = objReader("CategoryID")
                strItemText = objReader("CategoryName")
                selCategory1.Items.Add(New ListItem(strItemText, strItemValue))
            End While
            objReader.Close()
            objReader = Nothing
            selCategory1.Items.Insert(0, New ListItem("{ All Categories }", ""))
        Else
            selCategory1.Items.Insert(0, New ListItem("{ Disabled }", ""))
            selCategory1.Disabled = True
            selCategory2.Disabled = True
        End If
    End Sub

    ''' <summary>
    ''' Only adds the placeholder entry, chosen by the Disabled flag Setup_PrimaryCategories left on
    ''' selCategory2.
    ''' </summary>
    Public Sub Setup_SecondaryCategories()
        If selCategory2.Disabled Then
            selCategory2.Items.Insert(0, New ListItem("{ Disabled }", ""))
        Else
            selCategory2.Items.Insert(0, New ListItem("{ All Categories }", ""))
        End If
    End Sub

    ''' <summary>
    ''' Ampersands are replaced first so the entities added afterwards are not escaped again.
    ''' "a&lt;b&amp;c" becomes "a&amp;lt;b&amp;amp;c".
    ''' </summary>
    Public Function XMLSafe(ByVal strIn) As String
        strIn = Replace(strIn, "&", "&amp;")
        strIn = Replace(strIn, ">", "&gt;")
        strIn = Replace(strIn, "<", "&lt;")
        Return strIn
    End Function
End Class
