' Gates the page with a security check on the global connection string, keeping the approved
' user's details for data binding and otherwise redirecting to the denied page.
Imports AlreRen.belroLor.Library
Imports AlreRen.belroLor.Library.SrsFieldMaster

Partial Class mainlite10
    Inherits System.Web.UI.Page

    Public oGlobalSettings As New GlobalSettings
    Public oUserDetails As New UserDetails

    Private strConnect As String = oGlobalSettings.ConnectionString


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim oSecurityCheck As New SecurityCheck
        oSecurityCheck.ConnectionString = strConnect
        If oSecurityCheck.RunCheck() Then
            oUserDetails = oSecurityCheck.UserDetails
        Else
            Response.Redirect("../../denied.aspx")
        End If

        ' Reached only after a passed check, because the single-argument Redirect ends the
        ' response, so bindings see the checked user.
        Me.Page.DataBind()
    End Sub

End Class
