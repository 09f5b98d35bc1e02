' Page that runs a security check on load, redirecting to denied.aspx on failure and otherwise
' keeping the returned user details before data-binding the page.
Imports AlreRen.belroLor.Library

Public Class QuickSummary
    Inherits System.Web.UI.Page
    Public oGlobalSettings As GlobalSettings = New GlobalSettings
    ''' <summary>
    ''' Relies on oGlobalSettings being declared above, because field initializers run in
    ''' declaration order.
    ''' </summary>
    Dim strConnect As String = oGlobalSettings.ConnectionString
    Public oUserDetails As UserDetails = New UserDetails


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim SecurityManager As New SecurityCheck
        SecurityManager.ConnectionString = strConnect
        If SecurityManager.RunCheck() = True Then
            oUserDetails = SecurityManager.UserDetails
        Else
            ' Response.Redirect ends the response by default, so a failed check never reaches
            ' DataBind.
            Response.Redirect("denied.aspx")
        End If
        SecurityManager = Nothing
        Page.DataBind()

    End Sub

End Class
