Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Partial Class SecondaryCategoryList
    Inherits System.Web.UI.Page

    '***************************************************************************************
    '*                       PRIVATE VARIABLES FOR THIS OBJECT
    '***************************************************************************************
    Dim oGlobalSettings As New GlobalSettings
    Dim strConnect As String = oGlobalSettings.CRMDSN
    Dim strSQL As String

    Dim objSecurityCheck As New SecurityCheck

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Both checks run on every request. Response.Redirect ends the response, so a failing user
    ''' never reaches the grid binding below.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '***************************************************************************************
        '*               PERFORM SECURITY CHECK AND REDIRECT IF NOT ADMINISTRATOR
        '***************************************************************************************
        objSecurityCheck.ConnectionString = strConnect
        If objSecurityCheck.RunCheck = False Then
            objSecurityCheck = Nothing
            Response.Redirect("crm_denied.aspx?errorid=1001")
        ElseIf objSecurityCheck.IsAdministrator() = False Then
            objSecurityCheck = Nothing
            Response.Redirect("crm_denied.aspx")
        End If

        If Not Page.IsPostBack Then
            ' Only a numeric ParentTypeID binds the grid. A missing or non-numeric value leaves
            ' the page with an empty grid.
            If IsNumeric(Request.QueryString("ParentTypeID")) Then
                Display_SecondaryCategories(Request.QueryString("ParentTypeID"))
            End If
        End If

        objSecurityCheck = Nothing
    End Sub

    ''' <summary>
    ''' Only 1 (organization) and 2 (contact) choose a table. Any other number leaves strSQL empty
    ''' and nothing is bound.
    ''' </summary>
    Sub Display_SecondaryCategories(ParentTypeID As Integer)

        '****************************************************************************************
        '* This procedure sets the correct SQL statement based on the ParentTypeID
        '****************************************************************************************
        If ParentTypeID = 1 Then
            'Secondary categories for Types of Organization
            strSQL = "Select * From tbl_VCRMOrganizationSecondaryCategory Order By SecondaryCategory"
        ElseIf ParentTypeID = 2 Then
            'Secondary categories for Types of Contact
            strSQL = "Select * From tbl_VCRMContactSecondaryCategory Order By SecondaryCategory"
        End If

        '*****************************************************************************************
        '* After correct SQL has been defined, connect to the database and display the records
        '*****************************************************************************************
        If strSQL <> "" Then
            Dim db As Database = New SqlDatabase(strConnect)
            Dim objDS As DataSet = db.ExecuteDataSet(CommandType.Text, strSQL)

            ' The grid binds to a DataView, so each row's DataItem in Bound_SecondaryCategories is
            ' a DataRowView.
            gvSecondaryCategory.DataSource = objDS.Tables(0).DefaultView
            gvSecondaryCategory.DataBind()
        End If

    End Sub

    ''' <summary>
    ''' Gives each data row a click handler that passes the category ID and name to the page script,
    ''' which returns the pick to the calling page.
    ''' </summary>
    Public Sub Bound_SecondaryCategories(ByVal objSender As Object, ByVal objArgs As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gvSecondaryCategory.RowDataBound
        Dim rowview As DataRowView
        If objArgs.Row.RowType = DataControlRowType.DataRow Or _
           objArgs.Row.RowType = DataControlRowType.Separator Then

            rowview = objArgs.Row.DataItem
            objArgs.Row.Attributes("style") = "cursor:'default'"

            ' The name is JavaScript-encoded because it sits inside a single-quoted script
            ' literal. A quote or backslash in it would otherwise end the string.
            objArgs.Row.Attributes("onclick") = "CmdRecordClick(this); CmdSelectRecord('" & _
                rowview("SecondaryCategoryID").ToString & "', '" & HttpUtility.JavaScriptStringEncode(CStr(rowview("SecondaryCategory"))) & "');"
        End If
    End Sub

End Class
