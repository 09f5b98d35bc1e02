''' <summary>
''' The portal's drop-down lists (an HtmlSelect). Mono's HtmlSelect empties its items on every DataBind,
''' where .NET keeps them when the list has no DataSource; the portal's pages fill their lists first and
''' then call Page.DataBind, so this keeps such items as .NET does.
''' </summary>
Public Class PortalSelect
    Inherits System.Web.UI.HtmlControls.HtmlSelect

    Protected Overrides Sub OnDataBinding(ByVal e As EventArgs)
        If DataSource IsNot Nothing OrElse DataSourceID <> "" Then
            MyBase.OnDataBinding(e)
            Exit Sub
        End If
        Dim arrItems(Items.Count - 1) As System.Web.UI.WebControls.ListItem
        Items.CopyTo(arrItems, 0)
        MyBase.OnDataBinding(e)
        Items.AddRange(arrItems)
    End Sub

End Class
