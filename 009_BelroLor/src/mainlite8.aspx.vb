' Admits the request only after a security check passes, then shows one of two child views chosen
' by the pagemode query value. It also stores that mode in a page field before binding.
Imports AlreRen.belroLor.Library

Partial Class mainlite8
    Inherits System.Web.UI.Page

    Dim strConnect As String = String.Empty
    Public oGlobalSettings As New GlobalSettings
    Dim oSecurityCheck As New SecurityCheck
    Dim oUserDetails As New UserDetails

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim intMode As Integer = 0

        strConnect = oGlobalSettings.ConnectionString

        oSecurityCheck.ConnectionString = strConnect
        ' A failed check redirects the browser to the denied page; otherwise the checked user's
        ' details are kept for this request.
        If oSecurityCheck.RunCheck = True Then
            oUserDetails = oSecurityCheck.UserDetails
        Else
            Response.Redirect("../../denied.aspx")
        End If

        'Page parameters
        If IsNumeric(Request.QueryString.Item("pagemode")) Then
            intMode = CType(Request.QueryString.Item("pagemode"), Integer)
        Else
            ' A missing or non-numeric pagemode falls back to mode 1, the home view; a numeric
            ' mode other than 1 or 2 leaves both views hidden.
            intMode = 1
        End If

        'Hide all Windows first
        HideControls()

        Select Case intMode
            Case 1
                Home1.Visible = True
            Case 2
                Calls1.Visible = True
        End Select

        'Set the Mode Value
        pagemode.Value = intMode.ToString

        Page.DataBind()

    End Sub

    Sub HideControls()

        Home1.Visible = False

        Calls1.Visible = False

    End Sub

End Class
