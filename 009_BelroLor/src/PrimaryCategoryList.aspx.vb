' Lists the primary categories of organizations or contacts in a grid for administrators, with the
' list chosen by the ParentTypeID query value. Page_Load runs the security check first, then on
' the first request passes the parsed ID to Display_PrimaryCategories, which binds the grid.
' Binding raises Bound_PrimaryCategories for each row, which adds a click handler carrying that
' row's ID and name.
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Web.UI.WebControls

Public Partial Class PrimaryCategoryList
    Inherits System.Web.UI.Page

    'objects
    Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Dim objSecurityCheck As New SecurityCheck
    'variables
    Dim strConnect As String = oGlobalSettings.CRMDSN
    ''' <summary>
    ''' Starts as Nothing, which VB treats as equal to "", so the empty check in
    ''' Display_PrimaryCategories also catches the unset case.
    ''' </summary>
    Dim strSQL As String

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

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Define
        Dim iParentTypeID As Int32
        'Security
        objSecurityCheck.ConnectionString = strConnect
        If objSecurityCheck.RunCheck = False Then
            objSecurityCheck = Nothing
            ' Response.Redirect with one argument ends the response, so a failed check never
            ' reaches the grid code.
            Response.Redirect("crm_denied.aspx?errorid=1001")
        ElseIf Not objSecurityCheck.IsAdministrator Then
            objSecurityCheck = Nothing
            Response.Redirect("crm_denied.aspx")
        End If
        'get values
        If Page.IsPostBack = False Then
            ' A missing or non-numeric value leaves the grid unbound. CInt rounds half to even, so
            ' "1.5" becomes 2 and shows contact categories.
            If IsNumeric(Request.QueryString("ParentTypeID")) Then
                iParentTypeID = CInt(Request.QueryString("ParentTypeID"))
                Call Display_PrimaryCategories(iParentTypeID)
            End If
        End If
        objSecurityCheck = Nothing
    End Sub

    ''' <summary>
    ''' 1 selects the organization table and 2 the contact table. Any other value leaves strSQL
    ''' empty and returns before any database call.
    ''' </summary>
    Sub Display_PrimaryCategories(ByVal ParentTypeID As Int32)
        'DEFINE
        Dim oDataSet As DataSet
        Dim oDatabase As Database

        'SQL
        If ParentTypeID = 1 Then
            strSQL = "Select * From tbl_VCRMOrganizationPrimaryCategory Order By PrimaryCategory"
        ElseIf ParentTypeID = 2 Then
            strSQL = "Select * From tbl_VCRMContactPrimaryCategory Order By PrimaryCategory"
        End If
        'Error Trap
        If strSQL = "" Then Exit Sub
        'open connection
        oDatabase = New SqlDatabase(strConnect)
        'EXECUTE
        oDataSet = oDatabase.ExecuteDataSet(CommandType.Text, strSQL)
        ' Only the first table of the result set is bound.
        gvPrimaryCategory.DataSource = oDataSet.Tables(0).DefaultView
        gvPrimaryCategory.DataBind()
    End Sub
    Sub Bound_PrimaryCategories(ByVal objSender As Object, ByVal objArgs As GridViewRowEventArgs) Handles gvPrimaryCategory.RowDataBound

        If objArgs.Row.RowType = DataControlRowType.DataRow Or _
              objArgs.Row.RowType = DataControlRowType.Separator Then
            Dim drv As DataRowView
            drv = CType(objArgs.Row.DataItem, DataRowView)
            With objArgs.Row
                .Attributes("style") = "cursor:'default'"
                ' Both values are JavaScript-encoded so that a quote in a category name cannot end
                ' the single-quoted script arguments.
                .Attributes("onclick") = "CmdRecordClick(this); CmdSelectRecord('" & System.Web.HttpUtility.JavaScriptStringEncode(drv("PrimaryCategoryID").ToString) & "', '" & System.Web.HttpUtility.JavaScriptStringEncode(CType(drv("PrimaryCategory"), String)) & "');"
            End With
        End If

    End Sub
End Class
