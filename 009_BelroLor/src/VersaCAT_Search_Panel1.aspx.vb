' Lists contacts from tbl_ClientAccess in a DataGrid, either by surname initial or by a keyword
' search posted from another form. Page_Load picks the path by whether the request has a body.
' With no body it browses by the alpha query value; otherwise Contact_Search turns the posted
' keywords, area numbers and match mode into a parameterised WHERE clause. Contact_Search and
' Show_Contacts share lstFilterValues, whose positions must match the @p numbers in that clause.
' Show_Contacts runs the query and binds the grid, and CheckContact then formats each data row's
' text and click handler.
Imports System
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data
Imports System.EventArgs
Imports System.Configuration
Imports System.Web.UI.WebControls


Partial Class versaCAT_Search_Panel1
    Inherits System.Web.UI.Page


    Dim strSQL As String
    ''' <summary>
    ''' This is read when the page object is created, before any event handler runs.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim intMaxContactsPerSearch As Integer
    ''' <summary>
    ''' Column 2 of rows 1 to 9 maps an area number to the table column it searches. Rows 10 to 12
    ''' stay empty and are rejected by Contact_Search.
    ''' </summary>
    Dim strSearchAreas(12, 2) As String
    Dim lstFilterValues As New System.Collections.Generic.List(Of String)

    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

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

        Dim strKeyWords, strReqSearchAreas, strAlpha As String
        Dim intSearchUsing As Integer

        ' In case the Global Setting were not run before
        ' This way all Web pages will be free-standing

        ' Read in the Global Settings
        intMaxContactsPerSearch = oGlobalSettings.MaxContactsPerSearch
        ' A zero or negative setting falls back to 500, so the TOP clause always gets a positive
        ' count.
        If intMaxContactsPerSearch <= 0 Then intMaxContactsPerSearch = 500


        strSearchAreas(1, 2) = "tbl_ClientAccess.Company"
        strSearchAreas(2, 2) = "tbl_ClientAccess.FirstName"
        strSearchAreas(3, 2) = "tbl_ClientAccess.Surname"
        strSearchAreas(4, 2) = "tbl_ClientAccess.KnownAs"
        strSearchAreas(5, 2) = "tbl_ClientAccess.JobTitle"
        strSearchAreas(6, 2) = "tbl_ClientAccess.BOrg1"
        strSearchAreas(7, 2) = "tbl_ClientAccess.BPhone"
        strSearchAreas(8, 2) = "tbl_ClientAccess.BEmail"
        strSearchAreas(9, 2) = "tbl_ClientAccess.CID"


        ' A request with no body browses by initial; any posted body is treated as a search.
        If Request.TotalBytes = 0 Then
            'alpha paramater
            strAlpha = UCase(Trim(Request.QueryString("alpha")))
            ' A missing alpha value defaults to A. The value is HTML-encoded for the header and
            ' reaches the query only as a parameter.
            If strAlpha = "" Then strAlpha = "A"
            txtHeader.Text = "&nbsp;Contact - " & Server.HtmlEncode(strAlpha)
            Show_Contacts(strAlpha, "")
        Else
            ' alpha paramater not passed but it is a postback from Application
            txtHeader.Text = "&nbsp;Contact - Search"
            strKeyWords = Request.Form("txtFRM2KeyWords")
            strReqSearchAreas = Request.Form("txtFRM2SearchAreas")
            ' A missing or non-numeric mode falls back to 1.
            If IsNumeric(Request.Form("txtFRM2SearchUsing")) Then
                intSearchUsing = CInt(Request.Form("txtFRM2SearchUsing"))
            Else
                intSearchUsing = 1
            End If

            Contact_Search(strKeyWords, strReqSearchAreas, intSearchUsing)
        End If

        Page.DataBind()
    End Sub

    Function Contact_Search(ByVal strKeyWords As String, ByVal strReqSearchAreas As String, ByVal intSearchUsing As Integer) As Boolean

        Dim intArea2, intArea, intKeyWord2, intKeyWord, intReqSearchAreas As Integer
        Dim strFilter As String
        Dim blnSearchUsingAnd As Boolean
        Dim strReqSearchAreaArray(), strKeyWordArray() As String

        If strKeyWords Is Nothing Then strKeyWords = ""

        ' Mode 2 keeps the whole keyword text as one phrase; 1 and any other value split it on
        ' spaces.
        Select Case intSearchUsing
            Case 1
                blnSearchUsingAnd = True
            Case 2
                blnSearchUsingAnd = False
            Case Else
                blnSearchUsingAnd = True
        End Select

        If blnSearchUsingAnd Then
            ' Empty entries from repeated spaces are dropped. If nothing remains, one empty term
            ' is kept, which becomes Like '%%' and matches any non-null value.
            strKeyWordArray = Array.FindAll(Split(strKeyWords, " "), Function(strWord As String) strWord <> "")
            If strKeyWordArray.Length = 0 Then strKeyWordArray = New String() {""}
            intKeyWord = UBound(strKeyWordArray)
        Else
            intKeyWord = 0
            ReDim strKeyWordArray(0)
            strKeyWordArray(0) = strKeyWords
        End If

        ' A missing or empty area list splits into one empty entry, which becomes 0 and is
        ' skipped.
        strReqSearchAreaArray = Split(strReqSearchAreas, ",")
        intReqSearchAreas = UBound(strReqSearchAreaArray)

        strFilter = ""
        lstFilterValues.Clear()
        For intArea2 = 0 To intReqSearchAreas Step 1
            If IsNumeric(strReqSearchAreaArray(intArea2)) Then
                intArea = CInt(strReqSearchAreaArray(intArea2))
            Else
                intArea = 0
            End If

            ' Only numbers 1 to 12 that have a column name pass, so column names always come from
            ' the fixed array and posted text reaches SQL only as parameter values.
            If intArea >= 1 And intArea <= UBound(strSearchAreas, 1) AndAlso strSearchAreas(intArea, 2) <> "" Then
                For intKeyWord2 = 0 To intKeyWord Step 1

                    If strFilter <> "" Then
                        strFilter = strFilter & " Or "
                    End If

                    ' The next placeholder number is the list's count taken before Add, so @pN
                    ' always names list entry N.
                    strFilter = strFilter & strSearchAreas(intArea, 2) & " Like '%' + @p" & lstFilterValues.Count.ToString & " + '%'"
                    lstFilterValues.Add(strKeyWordArray(intKeyWord2))

                Next
            End If

        Next

        ' If no area was valid the filter is empty. Show_Contacts then takes its alpha branch with
        ' an empty prefix and returns contacts with a non-null Surname, up to the row cap.
        Show_Contacts("", strFilter)

        Return True

    End Function


    ''' <summary>
    ''' Runs either the filter query or the surname-prefix query, both capped by
    ''' intMaxContactsPerSearch and sorted by Surname, KnownAs and FirstName. It binds the first
    ''' result table to dgContacts. A non-empty strFilter selects the filter branch, and strAlpha is
    ''' then ignored.
    ''' </summary>
    Function Show_Contacts(ByVal strAlpha As String, ByVal strFilter As String) As Boolean

        Dim objDB As Sql.SqlDatabase
        Dim objDataSet As DataSet
        Dim objCommand As System.Data.Common.DbCommand
        Dim intParam As Integer


        If Not strFilter = "" Then
            strSQL = "SELECT TOP " & intMaxContactsPerSearch.ToString & " tbl_ClientAccess.RecNum, tbl_ClientAccess.Title, " & _
                         "tbl_ClientAccess.FirstName, tbl_ClientAccess.Surname, tbl_ClientAccess.KnownAs, tbl_ClientAccess.Company " & _
                         "FROM tbl_ClientAccess " & _
                         "WHERE " & strFilter & _
                         " ORDER BY Surname, KnownAs, FirstName"

        Else
            strSQL = "SELECT TOP " & intMaxContactsPerSearch.ToString & " tbl_ClientAccess.RecNum, tbl_ClientAccess.Title, " & _
                           "tbl_ClientAccess.FirstName, tbl_ClientAccess.Surname, tbl_ClientAccess.KnownAs, tbl_ClientAccess.Company " & _
                           "FROM tbl_ClientAccess " & _
                           "WHERE Surname LIKE @Alpha + '%' ORDER BY Surname, KnownAs, FirstName"

        End If

        ' Initialize the database Object
        objDB = New Sql.SqlDatabase(strConnect)
        ' Initialize the DataSet Object
        objDataSet = New DataSet
        objCommand = objDB.GetSqlStringCommand(strSQL)
        If Not strFilter = "" Then
            ' Parameters are added in list order, so @p0 upward line up with the placeholders
            ' built in Contact_Search.
            For intParam = 0 To lstFilterValues.Count - 1
                objDB.AddInParameter(objCommand, "@p" & intParam.ToString, DbType.String, lstFilterValues(intParam))
            Next
        Else
            ' A null prefix becomes empty, which with the trailing % matches every non-null
            ' surname.
            objDB.AddInParameter(objCommand, "@Alpha", DbType.String, If(strAlpha, ""))
        End If
        objDataSet = objDB.ExecuteDataSet(objCommand)

        Me.dgContacts.DataSource = objDataSet.Tables(0).DefaultView
        Me.dgContacts.DataBind()

        ' Destroy and dispose of Recordsets
        objDataSet.Dispose()
        objDataSet = Nothing

        objDB = Nothing

        Return True

    End Function


    ''' <summary>
    ''' Fills each data row's lblContact with "Surname FirstName", or "Surname KnownAs" when KnownAs
    ''' is non-empty, plus " (Company)" when Company is not null. For example, Lee, Ann, Annie and
    ''' Acme give "Lee Annie (Acme)".
    ''' </summary>
    Public Sub CheckContact(ByVal objSender As Object, ByVal objArgs As System.Web.UI.WebControls.DataGridItemEventArgs)

        Dim strOnClick As String
        Dim strEmail As String = ""
        Dim strOwner, strLastName, strFirstName, strKnownAs As String
        Dim intRec As Integer

        strKnownAs = ""
        strFirstName = ""
        strLastName = ""
        strOwner = ""

        ' Header, footer and other row types have no data row and are left untouched.
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            intRec = 0

            Dim rowView As DataRowView = CType(objArgs.Item.DataItem, DataRowView)

            Dim labelToFill As System.Web.UI.WebControls.Label = CType(objArgs.Item.FindControl("lblContact"), System.Web.UI.WebControls.Label)

            If Not IsDBNull(rowView("FirstName")) Then strFirstName = CStr(rowView("FirstName")) Else strFirstName = ""
            If Not IsDBNull(rowView("Surname")) Then strLastName = CStr(rowView("Surname")) Else strLastName = ""
            If Not IsDBNull(rowView("KnownAs")) Then strKnownAs = CStr(rowView("KnownAs")) Else strKnownAs = ""

            If strKnownAs = "" Then
                strOwner = strLastName & " " & strFirstName
            Else
                strOwner = strLastName & " " & strKnownAs
            End If

            If Not IsDBNull(rowView("Company")) Then strOwner = strOwner & " (" & CStr(rowView("Company")) & ")"

            ' The text is encoded so characters such as < in stored names show as text.
            labelToFill.Text = Server.HtmlEncode(strOwner)

            ' A null RecNum leaves 0, which is still written into the click handler.
            If Not IsDBNull(rowView("RecNum")) Then intRec = CInt(rowView("RecNum"))

            ' Clicking the row calls the client-side cmdSelect with the row element and the record
            ' number as a quoted string.
            strOnClick = "cmdSelect(this, '" & intRec.ToString & "');"
            objArgs.Item.Attributes("onclick") = strOnClick

        End If
    End Sub

End Class
