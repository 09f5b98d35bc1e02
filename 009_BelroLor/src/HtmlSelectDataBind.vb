' Stand-in for a Mono difference: Mono's HtmlSelect empties its items on DataBind even when it has no
' DataSource, where .NET keeps them. The pages fill their <select runat="server"> lists in code and then
' call DataBind (the list's own or Page.DataBind), so on Mono every such list came out empty. web.config
' maps HtmlSelect to this class (<pages><tagMapping>), which binds only when it has a data source.
Public Class HtmlSelectDataBind
    Inherits System.Web.UI.HtmlControls.HtmlSelect

    Protected Overrides Sub OnDataBinding(e As EventArgs)
        If DataSource IsNot Nothing OrElse DataSourceID <> "" Then MyBase.OnDataBinding(e)
    End Sub
End Class
