Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports AlreRen.belroLor.Library.ObjUsers
Imports AlreRen.belroLor.Library.Repairs
Imports AlreRen.belroLor.Library
Imports AlreRen.belroLor.Library.ObjCore
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports AlreRen.jalleVan
Imports System.Data.Common
Imports AlreRen.belroLor.Library.Security

Partial Class CRM_Search_Panel1
    Inherits System.Web.UI.Page

#Region "Global Variables"

    'Purpose : Private global variables

    Private strSQL As String = String.Empty
    Private strConnect As String = ""

    'Variable to hold the CRM module
    '1 : default
    '2 : MS CRM
    Private intCRMModule As Integer = 0

    'Maximum contacts per search
    Private intMaxContactsPerSearch As Integer = 0

    'Variable to hold the required search areas for FAST search
    Private strSearchAreas(12, 2) As String

    'Values bound to the keyword placeholders of the search clause
    Private lstKeyWordValues As New List(Of String)

    'Variables to hold the global settings
    Public oGlobalSettings As New Global.AlreRen.belroLor.Library.GlobalSettings
#End Region

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following procedure is required by the Web Form Designer
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    'Purpose : Page_Load
    'Inputs  : sender, e
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As _
                System.EventArgs) Handles MyBase.Load

#Region " Variables "

        'Dimension variables
        Dim strKeyWords As String = String.Empty
        Dim strReqSearchAreas As String = String.Empty
        Dim intSearchUsing As Integer = 0
        Dim intMode As Integer = 0
        Dim intRecordNum As Integer = 0
        Dim strAlpha As String = String.Empty

#End Region

#Region " Main Section "

        'Get the required settings from the global settings variable
        strConnect = oGlobalSettings.CRMDSN
        ' Only the values 1 to 4 select a column map here and a query in Show_Contacts.
        intCRMModule = oGlobalSettings.CRMModule
        intMaxContactsPerSearch = oGlobalSettings.MaxContactsPerSearch
        ' A setting of zero or less falls back to a cap of 500 rows, which goes into the TOP
        ' clause of the queries for modules 1, 2 and 4.
        If intMaxContactsPerSearch <= 0 Then intMaxContactsPerSearch = 500

        'Setup the search areas array
        If intCRMModule = 1 Then
            ' Row index 0 is never filled. Column 1 holds the label for a search area and column 2
            ' holds the SQL column that Contact_Search puts into the WHERE clause. The posted
            ' search areas are row numbers into this table, so the numbering must stay the same as
            ' the client's list of areas.
            strSearchAreas(1, 1) = "Company"
            strSearchAreas(2, 1) = "First Name"
            strSearchAreas(3, 1) = "Last Name"
            strSearchAreas(4, 1) = "KnownAs"
            strSearchAreas(5, 1) = "Job Title"
            strSearchAreas(6, 1) = "Department"
            strSearchAreas(7, 1) = "Phone"
            strSearchAreas(8, 1) = "Email"
            strSearchAreas(9, 1) = "Employee ID"
            strSearchAreas(1, 2) = "tbl_Contacts.Company"
            strSearchAreas(2, 2) = "tbl_Contacts.FirstName"
            strSearchAreas(3, 2) = "tbl_Contacts.Surname"
            strSearchAreas(4, 2) = "tbl_Contacts.KnownAs"
            strSearchAreas(5, 2) = "tbl_Contacts.JobTitle"
            strSearchAreas(6, 2) = "tbl_Contacts.BDepartment"
            strSearchAreas(7, 2) = "tbl_Contacts.BPhone"
            strSearchAreas(8, 2) = "tbl_Contacts.BEmail"
            strSearchAreas(9, 2) = "tbl_Contacts.CID"
        End If
        ' Modules 2 and 4 share the same map. Their views expose the same column names, and these
        ' names must exist in both views.
        If intCRMModule = 2 Then
            strSearchAreas(1, 1) = "Company"
            strSearchAreas(2, 1) = "First Name"
            strSearchAreas(3, 1) = "Last Name"
            strSearchAreas(4, 1) = "Known As"
            strSearchAreas(5, 1) = "Job Title"
            strSearchAreas(6, 1) = "Department"
            strSearchAreas(7, 1) = "Phone"
            strSearchAreas(8, 1) = "Email"
            strSearchAreas(9, 1) = "Employee ID"
            strSearchAreas(1, 2) = "OrgName"
            strSearchAreas(2, 2) = "FirstName"
            strSearchAreas(3, 2) = "LastName"
            strSearchAreas(4, 2) = "KnownAs"
            strSearchAreas(5, 2) = "JobTitle"
            strSearchAreas(6, 2) = "OrganizationLevel1"
            strSearchAreas(7, 2) = "Telephone1"
            strSearchAreas(8, 2) = "EmailAddress1"
            strSearchAreas(9, 2) = "EmployeeID"
        End If
        ' Rows 8 to 10 are blank for this module, so only rows 1 to 7 give a usable column.
        If intCRMModule = 3 Then
            strSearchAreas(1, 1) = "First Name"
            strSearchAreas(2, 1) = "Last Name"
            strSearchAreas(3, 1) = "KnownAs"
            strSearchAreas(4, 1) = "Title"
            strSearchAreas(5, 1) = "Division"
            strSearchAreas(6, 1) = "Department"
            strSearchAreas(7, 1) = "Phone"
            strSearchAreas(8, 1) = ""
            strSearchAreas(9, 1) = ""
            strSearchAreas(10, 1) = ""
            strSearchAreas(1, 2) = "Contact.FirstName"
            strSearchAreas(2, 2) = "Contact.Surname"
            strSearchAreas(3, 2) = "Contact.KnownAs"
            strSearchAreas(4, 2) = "Contact.Title"
            strSearchAreas(5, 2) = "Contact.Division"
            strSearchAreas(6, 2) = "Contact.Department"
            strSearchAreas(7, 2) = "Contact.Phone"
            strSearchAreas(8, 2) = ""
            strSearchAreas(9, 2) = ""
            strSearchAreas(10, 2) = ""
        End If
        If intCRMModule = 4 Then
            strSearchAreas(1, 1) = "Company"
            strSearchAreas(2, 1) = "First Name"
            strSearchAreas(3, 1) = "Last Name"
            strSearchAreas(4, 1) = "Known As"
            strSearchAreas(5, 1) = "Job Title"
            strSearchAreas(6, 1) = "Department"
            strSearchAreas(7, 1) = "Phone"
            strSearchAreas(8, 1) = "Email"
            strSearchAreas(9, 1) = "Employee ID"
            strSearchAreas(1, 2) = "OrgName"
            strSearchAreas(2, 2) = "FirstName"
            strSearchAreas(3, 2) = "LastName"
            strSearchAreas(4, 2) = "KnownAs"
            strSearchAreas(5, 2) = "JobTitle"
            strSearchAreas(6, 2) = "OrganizationLevel1"
            strSearchAreas(7, 2) = "Telephone1"
            strSearchAreas(8, 2) = "EmailAddress1"
            strSearchAreas(9, 2) = "EmployeeID"
        End If

#Region " First load "

        'Check if the form has been loaded the first time
        If Me.Request.TotalBytes = 0 Then
            'Form has been loaded the first time

            'Get the alpha char 
            strAlpha = UCase(Trim(Me.Request.QueryString("alpha")))
            ' With no alpha in the query string, the list opens at "A". The value is used as a
            ' surname prefix, so "SM" matches every surname starting with SM.
            If strAlpha = "" Then strAlpha = "A"

            'Set the client headings
            Me.txtHeader.Text = "&nbsp;Contact - " & Server.HtmlEncode(strAlpha)

            'Get the Mode
            If IsNumeric(Me.Request.QueryString("mode")) Then
                ' IsNumeric accepts text such as "1.5", which CType rounds to an Integer. Numeric
                ' text beyond the Integer range passes IsNumeric but throws OverflowException
                ' here.
                intMode = CType(Me.Request.QueryString("mode"), Integer)
            Else
                intMode = 0
            End If

            'Get the Rec
            If IsNumeric(Me.Request.QueryString("rec")) Then
                intRecordNum = CType(Me.Request.QueryString("rec"), Integer)
            Else
                intRecordNum = 0
            End If

            'Save the intMode and intRecoedNum to the text boxes
            txtMode.Value = intMode.ToString
            ' Mode and rec are written back to the hidden inputs as integers, with 0 for anything
            ' non-numeric.
            txtRec.Value = intRecordNum.ToString

            'Load the contacts whose surname starts with the alpha char
            Show_Contacts(strAlpha, "")

        Else
            'Load up the search results

            'Set the client headings
            Me.txtHeader.Text = "&nbsp;Contact - Search"

            'Get the Mode
            If IsNumeric(Me.Request.Form("txtFRM2Mode")) Then
                ' Any request with a body is treated as a search post, and these values come from
                ' the posting form's txtFRM2 fields, not from the query string.
                intMode = CType(Me.Request.Form("txtFRM2Mode"), Integer)
            Else
                intMode = 0
            End If

            'Get the Rec
            If IsNumeric(Me.Request.Form("txtFRM2Rec")) Then
                intRecordNum = CType(Me.Request.Form("txtFRM2Rec"), Integer)
            Else
                intRecordNum = 0
            End If

            'Save the intMode and intRecoedNum to the text boxes
            txtMode.Value = intMode.ToString
            txtRec.Value = intRecordNum.ToString

            '----------------------------------------

            'Get the keywords and areas for a fast search
            strKeyWords = Me.Request.Form("txtFRM2KeyWords")
            ' A missing keywords field reaches Split as an empty value. Split gives one empty
            ' keyword, which matches every non-null value in the chosen areas.
            strReqSearchAreas = Me.Request.Form("txtFRM2SearchAreas")

            'Search type
            If IsNumeric(Me.Request.Form("txtFRM2SearchUsing")) Then
                intSearchUsing = CType(Me.Request.Form("txtFRM2SearchUsing"), Integer)
            Else
                ' A missing or non-numeric search type means ANY.
                intSearchUsing = 1
            End If

            'Carry out search
            Me.Contact_Search(strKeyWords, strReqSearchAreas, intSearchUsing)

        End If

        'Bind the page
        Me.Page.DataBind()

#End Region

#End Region

    End Sub

    'Purpose : Process the search based on the parameters passed in to the search engine
    'Inputs  : NA
    'Outputs : NA
    'Returns : NA
    'Date    : 11/05/2005
    Public Function Contact_Search(ByVal strKeyWords As String, ByVal strReqSearchAreas As String, ByVal intSearchUsing As Integer) As Boolean

        'Purpose : Process the search based on the parameters passed in to the search engine

#Region " Search Method Checking "

        'Set the Search Method (ANY or ALL)
        Dim blnANYSearchMethod As Boolean 'True for ANY false for ALL
        ' Only 2 selects ALL. Every other value, including 0 and negatives, searches for ANY
        ' keyword.
        Select Case intSearchUsing
            Case 1 'ANY
                blnANYSearchMethod = True
            Case 2 'ALL
                blnANYSearchMethod = False
            Case Else
                blnANYSearchMethod = True
        End Select

#End Region

#Region " Dimension Variables "

        'Dimensions
        Dim intIndex As Integer 'Loop counter for keywords
        Dim intDim1 As Integer 'Loop limit for keywords
        Dim intIndexValue As Integer 'Loop counter for search areas
        Dim intDim2 As Integer 'Loop limit for search areas
        Dim intSearchAreaIndexValue As Integer
        Dim strSearchCriteria As String
        Dim strSearchAreasArray() As String
        Dim strKeyWordsArray() As String

#End Region

#Region " Prepare arrays of keywords and search areas "
        'Prepare arrays
        If blnANYSearchMethod Then
            ' ANY splits on spaces and drops empty words. Example: "jo  smith" gives "jo" and
            ' "smith". With no words at all, one empty keyword remains and becomes "%%", which
            ' matches any non-null value.
            strKeyWordsArray = Array.FindAll(Split(strKeyWords, " "), Function(strWord As String) strWord <> "")
            If strKeyWordsArray.Length = 0 Then strKeyWordsArray = New String() {""}
            intDim1 = UBound(strKeyWordsArray)
        Else
            ' ALL keeps the whole phrase as one keyword, so "jo smith" matches only where that
            ' exact text appears.
            intDim1 = 0
            ReDim strKeyWordsArray(0)
            strKeyWordsArray(0) = strKeyWords
        End If
        ' Search areas arrive as comma-separated row numbers into strSearchAreas, such as "2,3".
        ' Empty entries are dropped; with no area left, no filter is built and Show_Contacts
        ' lists the contacts as for an empty first letter.
        strSearchAreasArray = Array.FindAll(Split(strReqSearchAreas, ","), Function(strArea As String) strArea <> "")
        intDim2 = UBound(strSearchAreasArray)

#End Region

#Region " Prepare the Search Criteria for Processing "

        'Build the search clause
        strSearchCriteria = ""
        ' Show_Contacts binds @KeyWord0, @KeyWord1 and so on by list position. The list must
        ' therefore hold exactly this search's keywords, in order, and start from empty.
        lstKeyWordValues.Clear()
        For intIndex = 0 To intDim1
            ' Wrapping in % makes each keyword a contains-match. Any % or _ the user types still
            ' acts as a LIKE wildcard.
            lstKeyWordValues.Add("%" & strKeyWordsArray(intIndex) & "%")
        Next
        For intIndexValue = 0 To intDim2
            'Get the area index
            intSearchAreaIndexValue = Int(strSearchAreasArray(intIndexValue))
            For intIndex = 0 To intDim1
                ' Every area is tested against every keyword, and all terms are joined with Or.
                ' The keyword parameters are shared across areas. Example, module 1, "jo smith"
                ' with ANY and areas "2,3": tbl_Contacts.FirstName Like @KeyWord0 Or
                ' tbl_Contacts.FirstName Like @KeyWord1 Or tbl_Contacts.Surname Like @KeyWord0 Or
                ' tbl_Contacts.Surname Like @KeyWord1.
                strSearchCriteria = strSearchCriteria _
                    & Me.strSearchAreas(intSearchAreaIndexValue, 2) & " Like @KeyWord" & intIndex.ToString
                'If last record then do not insert or
                If (Not intIndex = intDim1) And (Not intDim1 = 0) Then strSearchCriteria = strSearchCriteria & " Or "
            Next
            'If last record then do not insert or
            If (Not intIndexValue = intDim2) And (Not intDim2 = 0) Then strSearchCriteria = strSearchCriteria & " Or "
        Next

#End Region

        'Show all the contacts based on the search results
        Me.Show_Contacts("", strSearchCriteria)

        'Return Value
        Return True

    End Function

    Public Function Show_Contacts(ByVal strAlpha As String, ByVal strFilter As String) As Boolean

        'Get the contacts
        If intCRMModule = 1 Then
            If strFilter <> "" Then
                ' The filter text comes from Contact_Search, built from strSearchAreas column
                ' names and placeholders. Keyword text reaches the database only as parameters.
                strSQL = "SELECT TOP " & intMaxContactsPerSearch.ToString & " tbl_Contacts.RecNum, tbl_Contacts.Title, tbl_Contacts.FirstName, tbl_Contacts.Surname, tbl_Contacts.KnownAs, tbl_Contacts.Company, tbl_Contacts.BEmail FROM tbl_Contacts WHERE " & strFilter & " ORDER BY Surname, KnownAs, FirstName"
            Else
                strSQL = "SELECT TOP " & intMaxContactsPerSearch.ToString & " tbl_Contacts.RecNum, tbl_Contacts.Title, tbl_Contacts.FirstName, tbl_Contacts.Surname, tbl_Contacts.KnownAs, tbl_Contacts.Company, tbl_Contacts.BEmail FROM tbl_Contacts WHERE Surname LIKE @Alpha ORDER BY Surname, KnownAs, FirstName"
            End If
        End If
        If intCRMModule = 2 Then
            If strFilter <> "" Then
                ' Module 2 selects OrganizationNumber, which CheckContact reads for this module.
                ' The module 4 query below does not select it.
                strSQL = "SELECT TOP " & intMaxContactsPerSearch.ToString & " OrganizationID, OrganizationNumber, ContactID, Salutation, FirstName, LastName, KnownAs, OrgName, EmailAddress1 FROM vew_VCRMCompanyAndContactDetails WHERE " & strFilter & " ORDER BY LastName, FirstName"
            Else
                strSQL = "SELECT TOP " & intMaxContactsPerSearch.ToString & " OrganizationID, OrganizationNumber, ContactID, Salutation, FirstName, vew_VCRMCompanyAndContactDetails.LastName, vew_VCRMCompanyAndContactDetails.KnownAs, vew_VCRMCompanyAndContactDetails.OrgName, EmailAddress1 FROM vew_VCRMCompanyAndContactDetails WHERE LastName LIKE @Alpha ORDER BY LastName, FirstName"
            End If
        End If

        'v3
        If intCRMModule = 3 Then
            ' This query has no TOP clause, so intMaxContactsPerSearch does not limit it. It
            ' selects only the four columns CheckContact reads for module 3.
            If strFilter <> "" Then
                strSQL = "SELECT Contact.ContactID, Contact.FirstName, Contact.Surname, Contact.KnownAs" _
                    & " FROM Contact WHERE " & strFilter & " ORDER BY Surname, KnownAs, FirstName"
            Else
                strSQL = "SELECT Contact.ContactID, Contact.FirstName, Contact.Surname, Contact.KnownAs" _
                    & " FROM Contact WHERE Surname LIKE @Alpha ORDER BY Surname, KnownAs, FirstName"
            End If
        End If

        If intCRMModule = 4 Then
            If strFilter <> "" Then
                strSQL = "SELECT TOP " & intMaxContactsPerSearch.ToString & " OrganizationID, ContactID, Salutation, FirstName, LastName, KnownAs, OrgName, EMailAddress1 FROM vew_AlreRenMSCRMContactDetails WHERE " & strFilter & " ORDER BY LastName, FirstName"
            Else
                strSQL = "SELECT TOP " & intMaxContactsPerSearch.ToString & " OrganizationID, ContactID, Salutation, FirstName, LastName, KnownAs, OrgName, EMailAddress1 FROM vew_AlreRenMSCRMContactDetails WHERE LastName LIKE @Alpha ORDER BY LastName, FirstName"
            End If
        End If

        'Create the CRM database object
        Dim db As Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim dsContacts As New DataSet
        Dim cmdContacts As DbCommand = db.GetSqlStringCommand(strSQL)
        ' The parameters added here must match the placeholders in strSQL: @KeyWordN for a filter,
        ' @Alpha otherwise.
        If strFilter <> "" Then
            For intKeyWord As Integer = 0 To lstKeyWordValues.Count - 1
                db.AddInParameter(cmdContacts, "@KeyWord" & intKeyWord.ToString, DbType.String, lstKeyWordValues(intKeyWord))
            Next
        Else
            ' A prefix match, for example "A" becomes "A%".
            db.AddInParameter(cmdContacts, "@Alpha", DbType.String, strAlpha & "%")
        End If
        dsContacts = db.ExecuteDataSet(cmdContacts)

        'Bind the grid
        Me.dgContacts.DataSource = dsContacts.Tables(0).DefaultView
        ' The grid reads the first result table, and each of its rows is then bound by
        ' CheckContact.
        Me.dgContacts.DataBind()

        'Release resources
        dsContacts.Dispose()
        dsContacts = Nothing
        db = Nothing

        Return True

    End Function

    'Purpose : Processes check boxes when databinding in a datagrid
    'Inputs  : object sender, DataGridItemEventArgs
    Public Sub CheckContact(ByVal objSender As Object, ByVal objArgs As System.Web.UI.WebControls.DataGridItemEventArgs)

        'Purpose : Processes check boxes when databinding in a datagrid
        'Inputs  : object sender, DataGridItemEventArgs

        'Dimension variables
        Dim strCompany As String = ""
        Dim strCompanyID As String = ""
        Dim strContactID As String = ""
        Dim strOrgNumber As String = ""
        Dim strFirstName As String = ""
        Dim strLastName As String = ""
        Dim strEmail As String = ""
        Dim strKnownAs As String = ""
        Dim strNote As String = ""
        Dim intCounter As Integer = 0
        Dim intContactNum As Integer = 0
        Dim objLabel As System.Web.UI.WebControls.Label
        Dim drvGrid As DataRowView

        'Check which row is being bound in order to bind the textbox
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            'Reset counters
            intCounter = 0
            ' intCounter is never changed, so modules 1 and 3 always pass '0' as the second
            ' argument of cmdSelect. Modules 2 and 4 pass the organisation ID in that position.
            intContactNum = 0

            'Set the data row view
            drvGrid = CType(objArgs.Item.DataItem, DataRowView)

            'Process contact depending on CRM
            If intCRMModule = 1 Then

                'Get a reference to the label
                objLabel = CType(objArgs.Item.FindControl("lblContact"), System.Web.UI.WebControls.Label)

                'Get the first name
                If Not IsDBNull(drvGrid("FirstName")) Then
                    strFirstName = drvGrid("FirstName")
                Else
                    strFirstName = ""
                End If

                'Get the last name
                If Not IsDBNull(drvGrid("Surname")) Then
                    strLastName = drvGrid("Surname")
                Else
                    strLastName = ""
                End If

                'Get the known as
                If Not IsDBNull(drvGrid("KnownAs")) Then
                    strKnownAs = drvGrid("KnownAs")
                Else
                    strKnownAs = ""
                End If

                'Get the email
                If Not IsDBNull(drvGrid("BEmail")) Then
                    strEmail = drvGrid("BEmail")
                Else
                    strEmail = ""
                End If

                'Check if KnownAs is blank
                If strKnownAs = "" Then
                    ' The name shows as surname followed by KnownAs, or by the first name when
                    ' KnownAs is blank. Example: "Smith Jo".
                    strNote = strLastName & " " & strFirstName
                Else
                    strNote = strLastName & " " & strKnownAs
                End If

                'Add the company name
                If Not IsDBNull(drvGrid("Company")) Then
                    strNote = strNote & " (" & drvGrid("Company") & ")"
                End If

                'Add to the client
                objLabel.Text = Server.HtmlEncode(strNote)

                'Get the contact ID
                If Not IsDBNull(drvGrid("RecNum")) Then
                    ' A null RecNum leaves the contact number at 0.
                    intContactNum = CType(drvGrid("RecNum"), Integer)
                End If

                'Encode the email for the script string
                strEmail = System.Web.HttpUtility.JavaScriptStringEncode(strEmail)

                'Add an attribute on click event
                objArgs.Item.Attributes("onclick") = "cmdSelect(this, '" & intCounter.ToString & "', '" & intContactNum.ToString & "', '0', '" & strEmail & "');"

            End If

            'get the organisation id
            If intCRMModule = 2 Then

                'Get a reference to the label
                objLabel = CType(objArgs.Item.FindControl("lblContact"), System.Web.UI.WebControls.Label)

                'Get the organisation ID
                If Not IsDBNull(drvGrid("OrganizationID")) Then
                    ' OrganizationID and ContactID must be Guid columns. A null leaves an empty
                    ' string in the cmdSelect call. Guid text needs no script encoding, while the
                    ' e-mail is JavaScript-encoded because it sits inside single quotes.
                    strCompanyID = CType(drvGrid("OrganizationID"), System.Guid).ToString
                End If

                'Get the contact ID
                If Not IsDBNull(drvGrid("ContactID")) Then
                    strContactID = CType(drvGrid("ContactID"), System.Guid).ToString
                End If

                'Get the org number
                If Not IsDBNull(drvGrid("OrganizationNumber")) Then
                    ' A null organisation number passes an empty string to cmdSelect.
                    strOrgNumber = CType(drvGrid("OrganizationNumber"), Integer).ToString
                End If

                'Get the first name
                If Not IsDBNull(drvGrid("FirstName")) Then
                    strFirstName = drvGrid("FirstName")
                Else
                    strFirstName = ""
                End If

                'Get the last name
                If Not IsDBNull(drvGrid("LastName")) Then
                    strLastName = drvGrid("LastName")
                Else
                    strLastName = ""
                End If

                'Get the known as
                If Not IsDBNull(drvGrid("KnownAs")) Then
                    strKnownAs = drvGrid("KnownAs")
                Else
                    strKnownAs = ""
                End If

                'Get the email
                If Not IsDBNull(drvGrid("EmailAddress1")) Then
                    strEmail = drvGrid("EmailAddress1")
                Else
                    strEmail = ""
                End If

                'Check if KnownAs is blank
                If strKnownAs = "" Then
                    strNote = strLastName & " " & strFirstName
                Else
                    strNote = strLastName & " " & strKnownAs
                End If

                'Get the company name
                If Not IsDBNull(drvGrid("OrgName")) Then
                    ' This module always appends the brackets, so a contact without a company
                    ' shows as "Smith Jo ()".
                    strCompany = drvGrid("OrgName")
                End If

                'Add to the countact
                objLabel.Text = Server.HtmlEncode(strNote & " (" & strCompany & ")")

                'Encode the email for the script string
                strEmail = System.Web.HttpUtility.JavaScriptStringEncode(strEmail)

                'Add an attribute on click event
                objArgs.Item.Attributes("onclick") = "cmdSelect(this, '" & strCompanyID & "', '" & strContactID & "', '" & strOrgNumber & "','" & strEmail & "');"

            End If

            'Process contact depending on CRM
            If intCRMModule = 3 Then

                'Get a reference to the label
                objLabel = CType(objArgs.Item.FindControl("lblContact"), System.Web.UI.WebControls.Label)

                'Get the first name
                If Not IsDBNull(drvGrid("FirstName")) Then
                    strFirstName = drvGrid("FirstName")
                Else
                    strFirstName = ""
                End If

                'Get the last name
                If Not IsDBNull(drvGrid("Surname")) Then
                    strLastName = drvGrid("Surname")
                Else
                    strLastName = ""
                End If

                'Get the known as
                If Not IsDBNull(drvGrid("KnownAs")) Then
                    strKnownAs = drvGrid("KnownAs")
                Else
                    strKnownAs = ""
                End If

                'Get the email
                strEmail = ""

                'Check if KnownAs is blank
                If strKnownAs = "" Then
                    strNote = strLastName & " " & strFirstName
                Else
                    strNote = strLastName & " " & strKnownAs
                End If

                'Add to the client
                objLabel.Text = Server.HtmlEncode(strNote)

                'Get the contact ID
                If Not IsDBNull(drvGrid("ContactID")) Then
                    ' Unlike modules 2 and 4, ContactID here is cast to Integer. The e-mail stays
                    ' empty because the module 3 query selects none.
                    intContactNum = CType(drvGrid("ContactID"), Integer)
                End If

                'Add an attribute on click event
                objArgs.Item.Attributes("onclick") = "cmdSelect(this, '" & intCounter.ToString & "', '" & intContactNum.ToString & "', '0', '" & strEmail & "');"

            End If

            'Process contact depending on CRM
            If intCRMModule = 4 Then

                'Get a reference to the label
                objLabel = CType(objArgs.Item.FindControl("lblContact"), System.Web.UI.WebControls.Label)

                'Get the organisation ID
                If Not IsDBNull(drvGrid("OrganizationID")) Then
                    ' The module 4 query selects no organisation number, so strOrgNumber stays
                    ' empty in the cmdSelect call.
                    strCompanyID = CType(drvGrid("OrganizationID"), System.Guid).ToString
                End If

                'Get the contact ID
                If Not IsDBNull(drvGrid("ContactID")) Then
                    strContactID = CType(drvGrid("ContactID"), System.Guid).ToString
                End If

                'Get the first name
                If Not IsDBNull(drvGrid("FirstName")) Then
                    strFirstName = drvGrid("FirstName")
                Else
                    strFirstName = ""
                End If

                'Get the last name
                If Not IsDBNull(drvGrid("LastName")) Then
                    strLastName = drvGrid("LastName")
                Else
                    strLastName = ""
                End If

                'Get the known as
                If Not IsDBNull(drvGrid("KnownAs")) Then
                    strKnownAs = drvGrid("KnownAs")
                Else
                    strKnownAs = ""
                End If

                'Get the email
                If Not IsDBNull(drvGrid("EMailAddress1")) Then
                    strEmail = drvGrid("EMailAddress1")
                Else
                    strEmail = ""
                End If

                'Check if KnownAs is blank
                If strKnownAs = "" Then
                    strNote = strLastName & " " & strFirstName
                Else
                    strNote = strLastName & " " & strKnownAs
                End If

                'Get the company name
                If Not IsDBNull(drvGrid("OrgName")) Then
                    strCompany = drvGrid("OrgName")
                End If

                'Add to the contact
                If strCompany <> "" Then
                    ' Brackets are added only when a company name is present.
                    objLabel.Text = Server.HtmlEncode(strNote & " (" & strCompany & ")")
                Else
                    objLabel.Text = Server.HtmlEncode(strNote)
                End If

                'Encode the email for the script string
                strEmail = System.Web.HttpUtility.JavaScriptStringEncode(strEmail)

                'Add an attribute on click event
                objArgs.Item.Attributes("onclick") = "cmdSelect(this, '" & strCompanyID & "', '" & strContactID & "', '" & strOrgNumber & "', '" & strEmail & "');"

            End If

        End If

    End Sub

End Class
