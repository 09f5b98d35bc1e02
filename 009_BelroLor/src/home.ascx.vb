' Shows today's date in long form in a label on each load, then data-binds the whole hosting page.
Imports System.Web.UI

Partial Class home
    Inherits System.Web.UI.UserControl

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        lblToday.Text = Now.ToLongDateString()
        Page.DataBind()
    End Sub

End Class
