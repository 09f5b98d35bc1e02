' Gives an administrator a page to remove or add secondary categories for organizations or
' contacts, using a parent type of 1 or 2 to pick the table. Page_Load checks security first and
' redirects users who fail it or are not administrators. A first visit saves the ParentTypeID
' query value into a hidden field and sets the tab title to match. Later postbacks look at hidden
' delete and save flags and call Delete_SecondaryCategory before Add_SecondaryCategory, both of
' which read the saved parent type and run a parameterized statement on the CRM connection.
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common
Public Class ManageSecondaryCategory
    Inherits System.Web.UI.Page

    Dim oGlobalSettings As New GlobalSettings
    Dim objSecurityCheck As New SecurityCheck
    ''' <summary>
    ''' Set from the settings object as the page is created; the security check and both data
    ''' methods use this one connection string.
    ''' </summary>
    Dim strConnect As String = oGlobalSettings.CRMDSN
    ''' <summary>
    ''' Left as Nothing when the parent type is neither 1 nor 2; because VB treats Nothing as equal
    ''' to "", the later strSQL &lt;&gt; "" checks then skip the database work.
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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        '//check security *********************************
        objSecurityCheck.ConnectionString = strConnect
        ' A redirect ends the response, so when RunCheck fails (error 1001) or the user is not an
        ' administrator, nothing below executes.
        If objSecurityCheck.RunCheck = False Then
            objSecurityCheck = Nothing
            Response.Redirect("crm_denied.aspx?errorid=1001")
        Else
            If objSecurityCheck.IsAdministrator() = False Then
                objSecurityCheck = Nothing
                Response.Redirect("crm_denied.aspx")
            End If
        End If
        '//*************************************************
        If Not Page.IsPostBack Then
            ' Read only on the first request and carried in a hidden field through postbacks;
            ' values other than 1 or 2, such as 5, are sent to the denied page.
            If IsNumeric(Request.QueryString("ParentTypeID")) Then
                hdnParentTypeID.Value = Request.QueryString("ParentTypeID")
                If CInt(hdnParentTypeID.Value) = 1 Then
                    lblTabTitle.Text = "Organization"
                ElseIf CInt(hdnParentTypeID.Value) = 2 Then
                    lblTabTitle.Text = "Contact"
                Else
                    objSecurityCheck = Nothing
                    Response.Redirect("crm_denied.aspx")
                End If
            End If
        Else
            ' Flags equal to 1 trigger their action, the delete always before the save, and both
            ' are reset to "" so a later postback does not run the action again.
            If IsNumeric(hdnDelete.Value) Then
                If CInt(hdnDelete.Value) = 1 Then
                    Delete_SecondaryCategory()
                End If
                hdnDelete.Value = ""
            End If
            If IsNumeric(hdnSave.Value) Then
                If CInt(hdnSave.Value) = 1 Then
                    Add_SecondaryCategory()
                End If
                hdnSave.Value = ""
            End If
        End If
        objSecurityCheck = Nothing
        ' Runs last so that bound controls show the state after this request's delete or insert.
        Page.DataBind()
    End Sub
    Public Sub Delete_SecondaryCategory()
        If CInt(hdnParentTypeID.Value) = 1 Then
            strSQL = "Delete From tbl_VCRMOrganizationSecondaryCategory Where SecondaryCategoryID = @SecondaryCategoryID"
        ElseIf CInt(hdnParentTypeID.Value) = 2 Then
            strSQL = "Delete From tbl_VCRMContactSecondaryCategory Where SecondaryCategoryID = @SecondaryCategoryID"
        End If
        If strSQL <> "" Then
            Dim db As Database
            db = New SqlDatabase(strConnect)
            Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
            ' The hidden field's ID is bound as a parameter rather than placed in the SQL string.
            db.AddInParameter(cmd, "@SecondaryCategoryID", DbType.String, hdnSecondaryCategoryID.Value)
            db.ExecuteNonQuery(cmd)
        End If

    End Sub
    Public Sub Add_SecondaryCategory()
        ' Nothing is inserted for a blank entry; the text box value is the only column the insert
        ' sets.
        If txtSecondaryCategory.Value <> "" Then
            If CInt(hdnParentTypeID.Value) = 1 Then
                strSQL = "Insert Into tbl_VCRMOrganizationSecondaryCategory (SecondaryCategory)  Values (@SecondaryCategory)"
            ElseIf CInt(hdnParentTypeID.Value) = 2 Then
                strSQL = "Insert Into tbl_VCRMContactSecondaryCategory (SecondaryCategory)  Values (@SecondaryCategory)"
            End If
            If strSQL <> "" Then
                Dim db As Database
                db = New SqlDatabase(strConnect)
                Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
                db.AddInParameter(cmd, "@SecondaryCategory", DbType.String, txtSecondaryCategory.Value)
                db.ExecuteNonQuery(cmd)
            End If
        End If
    End Sub

End Class
