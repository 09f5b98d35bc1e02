' Fills a selection list with the organizations the current user may view, optionally narrowed to
' those linked to one contact. Page_Load runs a security check to get the user ID, reads
' query-string values on the first request and calls Display_Managed_Organizations. That method
' builds a query over the organization, contact-link and record-security tables, and adds one list
' item per row, with the name as text and the ID as value. Requests without updateField are
' redirected to a denial page.
Imports System.Web.UI
Imports System.web
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient
Imports System.Data.Common
Imports Ionic.Zip
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports AlreRen.belroLor.Library



Public Class OrganizationSelection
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
    ''' Must be declared before strConnect, because field initializers run in declaration order and
    ''' strConnect reads CRMDSN from this object.
    ''' </summary>
    Private oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Private strConnect As String = oGlobalSettings.CRMDSN
    Dim strSQL As String ' SQL Generator
    Public intSelectMode As Integer = 0
    Public strUpdateField As String
    Public strHiddenField As String
    ''' <summary>
    ''' Stays -1 when the security check fails, and -1 is then used as the user ID in the profile
    ''' subquery.
    ''' </summary>
    Dim intUserID As Integer = -1

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strContactID As String = ""
        Dim oSecurityCheck As New SecurityCheck
        oSecurityCheck.ConnectionString = strConnect
        If oSecurityCheck.RunCheck() Then
            intUserID = oSecurityCheck.UserID
        End If
        oSecurityCheck = Nothing

        ' Query-string values are read only on the first request, so postbacks neither rebuild the
        ' list nor set the update and hidden field names.
        If Not Page.IsPostBack Then
            If Request.QueryString("ContactID") <> "" Then
                strContactID = Request.QueryString("ContactID")
            End If
            If Request.QueryString("updateField") <> "" Then
                strUpdateField = Request.QueryString("updateField")
                Display_Managed_Organizations(strContactID)
            Else
                Response.Redirect("crm_denied.aspx")
            End If
            If Request.QueryString("hiddenField") <> "" Then
                strHiddenField = Request.QueryString("hiddenField")
            End If

        End If
        ' Runs after the public fields are set, so page binding expressions see their query-string
        ' values.
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' An empty ContactID lists every visible organization, and any other value adds the contact
    ''' condition.
    ''' </summary>
    Public Sub Display_Managed_Organizations(ByVal ContactID As String)
        selOrganizations.Items.Clear()
        ' An organization linked to several contacts gives one joined row per link, and DISTINCT
        ' reduces these to one row per ID and name.
        strSQL = "SELECT DISTINCT tbl_VCRMOrganization.OrganizationID, tbl_VCRMOrganization.Name1 FROM tbl_VCRMOrganization LEFT OUTER JOIN tbl_VCRMContactOrganization ON tbl_VCRMOrganization.OrganizationID = tbl_VCRMContactOrganization.OrganizationID "
        ' Only security records of parent type 1 are matched, and only from the user's profiles
        ' that have CanViewRecords = 1.
        strSQL = strSQL & " INNER JOIN dbo.tbl_VCRMRecordSecurity ON dbo.tbl_VCRMRecordSecurity.ParentID = tbl_VCRMOrganization.OrganizationID AND dbo.tbl_VCRMRecordSecurity.ParentTypeID = 1 AND dbo.tbl_VCRMRecordSecurity.SecProfileID IN (SELECT dbo.tbl_VCRMUserSecurityProfiles.SecProfileID FROM dbo.tbl_VCRMUserSecurityProfiles INNER JOIN dbo.tbl_VCRMSecurityProfiles ON dbo.tbl_VCRMSecurityProfiles.SecProfileID = dbo.tbl_VCRMUserSecurityProfiles.SecProfileID AND dbo.tbl_VCRMSecurityProfiles.CanViewRecords = 1 WHERE dbo.tbl_VCRMUserSecurityProfiles.UserID = " & intUserID & ")"
        ' A null flag counts as not deleted and not disabled.
        strSQL = strSQL & " Where (ToBeDeleted = 0 OR ToBeDeleted IS NULL) AND (IsDisabled = 0 OR IsDisabled IS NULL) "
        If ContactID <> "" Then
            strSQL = strSQL & " AND tbl_VCRMContactOrganization.ContactID = @ContactID"
        End If
        strSQL = strSQL & " Order By tbl_VCRMOrganization.Name1"
        Dim strName As String = ""
        Dim strOrg As String = ""
        Dim objResults As SqlDataReader
        Dim db As New SqlDatabase(strConnect)
        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
        ' Uses the same test as the placeholder, so the parameter exists exactly when @ContactID
        ' appears in the SQL.
        If ContactID <> "" Then
            db.AddInParameter(cmd, "@ContactID", DbType.String, ContactID)
        End If
        objResults = CType(db.ExecuteReader(cmd), SqlDataReader)
        ' Finally closes the reader even if reading a row fails, for example when CStr gets a null
        ' Name1.
        Try

            While objResults.Read
                strName = CStr(objResults("Name1"))
                strOrg = objResults("OrganizationID").ToString
                selOrganizations.Items.Add(New ListItem(strName, strOrg))
            End While
        Finally
            objResults.Close()
        End Try
        objResults = Nothing
    End Sub

End Class
