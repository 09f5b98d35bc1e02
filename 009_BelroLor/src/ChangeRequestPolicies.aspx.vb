' Renders the page only after two checks pass: a license check for module 13, then a security
' check that must report an administrator. A failure redirects to a license restriction page or to
' the denied page. On first load, a numeric dmode of 1 hides the button cell, widens the frame
' cell to two columns and shows the Apply button. Every load ends by data-binding the page.
Imports AlreRen.belroLor.Library
Public Class ChangeRequestPolicies
    Inherits System.Web.UI.Page
    Private oSecurityCheck As New SecurityCheck
    Private oSecurityProfile As New SecurityProfile
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim bAdmin As Boolean = False, bCpl As Boolean = False

        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityProfile.ConnectionString = oGlobalSettings.ConnectionString

        dim blnVSRSlicensed as boolean = false
        dim objApplicationLicense as  new AlreRen.belroLor.Library.ApplicationLicense
        objApplicationLicense.ConnectionString = AppConfiguration.ConnectionStringSettings.connectionstring
        if objApplicationLicense.CheckLicenseKey("") = true then
            blnVSRSlicensed = objApplicationLicense.CheckModule(13)
        end if
        objApplicationLicense = nothing

        ' Response.Redirect with only a URL ends the response, so the security checks below run
        ' only when the module is licensed.
        if blnVSRSlicensed = false
            response.redirect("../../LicenseRestriction.aspx?moduleid=" & 13)
        end if


        If (oSecurityCheck.RunCheck()) Then
            If (oSecurityCheck.IsAdministrator) Then
                bAdmin = True
            End If
        Else
            Response.Redirect("../../denied.aspx")
        End If

        ' bCpl is never set in this method, so only an administrator gets past this check.
        If (bAdmin = False And bCpl = False) Then
            Response.Redirect("../../denied.aspx")
        End If
        If (Me.Page.IsPostBack = False) Then
            btnApply.Visible = False
            If (IsNumeric(Request.QueryString("dmode")) = True) Then
                If (CInt(Request.QueryString("dmode")) = 1) Then
                    cellButtons.Visible = False
                    cellIFRAME.ColSpan = 2
                    btnApply.Visible = True
                End If
            End If


        End If
        Me.Page.DataBind()
    End Sub
End Class
