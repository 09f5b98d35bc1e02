' Runs a data bind of the whole hosting page every time it loads.
Partial Class liteheader
    Inherits System.Web.UI.UserControl

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Page.DataBind()
    End Sub

End Class
