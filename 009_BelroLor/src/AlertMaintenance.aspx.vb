' Shows the title, scheduled maintenance date and maintenance notes of one organization or
' contact, chosen by the ParentTypeID and ParentID query string values. Page_Load runs the
' security check first. On the first request it then passes the parsed values to
' GetMaintenanceDetails through the intParentTypeID and strParentID fields. GetMaintenanceDetails
' fills the public strTitle and strDescription fields with ready-made HTML, and the closing
' Page.DataBind call pushes them into the page markup, so it must run after the lookup.
Imports System.Data.Common
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql


Public Class AlertMaintenance
    Inherits System.Web.UI.Page

    Private oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    ''' <summary>
    ''' Field initializers run in declaration order, so oGlobalSettings above must already exist
    ''' when this value is read.
    ''' </summary>
    Private strConnect As String = oGlobalSettings.CRMDSN

    Private strSQL As String

    Public strTitle As String
    Public strDescription As String
    Private intParentTypeID As Integer = 0
    Private strParentID As String

    Dim objSecurityCheck As New SecurityCheck

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        objSecurityCheck.ConnectionString = strConnect
        ' Response.Redirect with one argument ends the response, so a failed check stops the page
        ' before any lookup runs.
        If objSecurityCheck.RunCheck() = False Then
            objSecurityCheck = Nothing
            Response.Redirect("crm_denied.aspx?errorid=1001")
        End If

        If Not Page.IsPostBack Then
            If IsNumeric(Request.QueryString.Item("ParentTypeID")) Then
                intParentTypeID = CType(Request.QueryString.Item("ParentTypeID"), Integer)

                ' The lookup needs both values; without a ParentID the output strings stay Nothing
                ' and the page binds empty text.
                If Request.QueryString.Item("ParentID") <> "" Then
                    strParentID = CType(Request.QueryString.Item("ParentID"), String)
                    GetMaintenanceDetails()
                End If
            End If
        End If
        objSecurityCheck = Nothing

        Page.DataBind()
    End Sub

    Sub GetMaintenanceDetails()
        Dim objDateFormatTools As New DateFormatTools(strConnect)
        objDateFormatTools.Region = oGlobalSettings.Region

        Dim Database As Database
        Dim cmd As DbCommand
        Dim dr As SqlClient.SqlDataReader

        Dim strCurrentMaintenance As String = ""
        Dim strCurrentMaintenanceNotes As String = ""

        strSQL = ""
        ' Type 1 reads an organization and type 2 a contact; both queries alias the display name
        ' as Title, so the same reading code below serves either one.
        If intParentTypeID = 1 Then
            strSQL = "Select Name1 As Title, ScheduledMaintenance, ScheduledMaintenanceNotes " & _
                "From tbl_VCRMOrganization Where OrganizationID = @ParentID"
        ElseIf intParentTypeID = 2 Then
            ' A NULL or empty middle name gives "First Last"; otherwise the name is "First Middle
            ' Last".
            strSQL = "Select (CASE WHEN MiddleName IS NULL THEN Convert(nvarchar(255), FirstName + ' ' + LastName) " & _
                "WHEN MiddleName = '' THEN Convert(nvarchar(255), FirstName + ' ' + LastName) " & _
                "ELSE Convert(nvarchar(255), FirstName + ' ' + MiddleName + ' ' + LastName) END) As Title, " & _
                "ScheduledMaintenance, ScheduledMaintenanceNotes " & _
                "From tbl_VCRMContact Where ContactID = @ParentID"
        End If


        Database = New SqlDatabase(strConnect)
        cmd = Database.GetSqlStringCommand(strSQL)
        Database.AddInParameter(cmd, "@ParentID", DbType.String, strParentID)
        dr = Database.ExecuteReader(cmd)

        ' Only the first row is read; when no row matches, strTitle and strDescription keep their
        ' default values.
        If dr.Read() Then
            If Not IsDBNull(dr.Item("Title")) Then strTitle = Server.HtmlEncode(CType(dr.Item("Title"), String)) & "<br />"

            If Not IsDBNull(dr.Item("ScheduledMaintenance")) Then
                strCurrentMaintenance = objDateFormatTools.DisplayFormat(CType(dr.Item("ScheduledMaintenance"), Date), True)

                ' The formatted date goes on its own bold line, which is appended under the title.
                strCurrentMaintenance = "<span class=""bold1"">" & strCurrentMaintenance & "</span><br />"
            End If

            If Not IsDBNull(dr.Item("ScheduledMaintenanceNotes")) Then
                strCurrentMaintenanceNotes = Server.HtmlEncode(CType(dr.Item("ScheduledMaintenanceNotes"), String))
                ' Encoding runs before the replace, so the note text is escaped while the inserted
                ' line breaks stay real tags; "a" CR LF "b" becomes "a<br />" LF "b".
                strCurrentMaintenanceNotes = Replace(strCurrentMaintenanceNotes, Chr(13), "<br />")
            End If

            strTitle &= strCurrentMaintenance
            strDescription = strCurrentMaintenanceNotes
        End If
        dr.Close()
        dr = Nothing

        objDateFormatTools = Nothing
    End Sub
End Class
