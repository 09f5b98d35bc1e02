' Fills an address list with the addresses belonging to one contact, for a page that is told by
' query string which field to update. Page_Load checks the updateField and ContactID values and
' redirects to crm_denied.aspx when either is missing. It keeps updateField and the optional
' hiddenField in public fields, which the final Page.DataBind exposes to the markup.
' Display_Addresses runs the query and adds one list item per row.
Imports System.Data.Common
Imports System.Web.UI
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql


Public Class AddressSelection
    Inherits System.Web.UI.Page

    Private oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Private strConnect As String = oGlobalSettings.CRMDSN

    Dim strSQL As String
    Public strUpdateField As String
    Public strHiddenField As String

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
        Dim ContactID As String

        If Not Page.IsPostBack Then
            If Request.QueryString.Item("updateField") <> "" Then
                strUpdateField = CType(Request.QueryString.Item("updateField"), String)
            Else
                ' Redirect ends the response, so an empty updateField never reaches the address
                ' lookup.
                Response.Redirect("crm_denied.aspx")
            End If

            ' hiddenField is optional and stays Nothing when it is absent.
            If Request.QueryString.Item("hiddenField") <> "" Then
                strHiddenField = CType(Request.QueryString.Item("hiddenField"), String)
            End If

            If Request.QueryString.Item("ContactID") <> "" Then
                ContactID = CType(Request.QueryString.Item("ContactID"), String)
                Display_Addresses(ContactID)
            Else
                Response.Redirect("crm_denied.aspx")
            End If
        End If

        Page.DataBind()
    End Sub

    Sub Display_Addresses(ByVal ContactID As String)
        Dim strAddress As String
        Dim strAddressID As String

        Dim Database As Database
        Dim cmd As DbCommand
        Dim dr As SqlClient.SqlDataReader

        ' The display name falls back in order: organization name, contact organization name, a
        ' non-empty AddressName, then the address type; DISTINCT drops rows repeated by the joins.
        ' Because the WHERE clause tests the joined contact's ID, only addresses whose ParentID
        ' equals @ContactID remain.
        strSQL = "SELECT DISTINCT tbl_VCRMAddresses.AddressID, " & _
            "(CASE WHEN tbl_VCRMOrganization.Name1 IS NOT NULL THEN tbl_VCRMOrganization.Name1 " & _
            "WHEN tbl_VCRMContactOrganization.Name1 IS NOT NULL THEN tbl_VCRMContactOrganization.Name1 " & _
            "WHEN tbl_VCRMAddresses.AddressName <> '' THEN tbl_VCRMAddresses.AddressName " & _
            "ELSE tbl_VCRMAddressTypes.AddressType END) AS AddressName " & _
            "FROM tbl_VCRMAddresses LEFT OUTER JOIN " & _
            "tbl_VCRMOrganization ON tbl_VCRMAddresses.ParentID = tbl_VCRMOrganization.OrganizationID INNER JOIN " & _
            "tbl_VCRMAddressTypes ON tbl_VCRMAddressTypes.AddressTypeID = tbl_VCRMAddresses.AddressTypeID LEFT OUTER JOIN " & _
            "tbl_VCRMContact ON tbl_VCRMAddresses.ParentID = tbl_VCRMContact.ContactID LEFT OUTER JOIN " & _
            "tbl_VCRMContactOrganization ON tbl_VCRMAddresses.ParentID = tbl_VCRMContactOrganization.OrganizationID  " & _
            "Where tbl_VCRMContact.ContactID = @ContactID"

        Database = New SqlDatabase(strConnect)
        cmd = Database.GetSqlStringCommand(strSQL)
        Database.AddInParameter(cmd, "@ContactID", DbType.String, ContactID)
        dr = Database.ExecuteReader(cmd)

        ' The Finally block closes the reader even when a cast fails partway through the rows.
        Try
            Do While dr.Read()
                strAddress = CType(dr.Item("AddressName"), String)
                strAddressID = CType(dr.Item("AddressID"), Guid).ToString
                ' Each item shows the name and carries the address GUID as a string value, so the
                ' selection identifies the address row.
                Me.selAddresses.Items.Add(New WebControls.ListItem(strAddress, strAddressID))
            Loop
        Finally
            dr.Close()
            dr = Nothing
        End Try
    End Sub

End Class
