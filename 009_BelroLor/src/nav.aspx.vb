' On every load, checks the application licence for module 16 and redirects to the licence
' restriction page unless both the key check and the module check return True.
Imports System.Web.HttpContext
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Partial Class timesheet_nav
    Inherits System.Web.UI.Page

    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Dim strConnect As String = oGlobalSettings.ConnectionString

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim myDeny As Boolean = False
        Dim oLicense As New AlreRen.belroLor.Library.ApplicationLicense

        oLicense.ConnectionString = strConnect
        If oLicense.CheckLicenseKey("") = True Then
            myDeny = oLicense.CheckModule(16) ' Deny, if no module
        End If

        oLicense = Nothing

        ' myDeny stays False when CheckLicenseKey does not return True, so that case also
        ' redirects.
        If myDeny = False Then
            Response.Redirect("../../LicenseRestriction.aspx?moduleid=16")
        End If

    End Sub

End Class
