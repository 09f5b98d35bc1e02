' 004: the versaMenu control's example pages render their menus from the XML files, filtered by role, and
' without a licence key every sub-menu item carries the demo mark.
<Collection("web")>
Public Class MenuTests
    Private ReadOnly _f As WebHostFixture

    Public Sub New(f As WebHostFixture)
        _f = f
        Assert.False(f.StartErrors.ContainsKey("004"), If(f.StartErrors.ContainsKey("004"), f.StartErrors("004"), ""))
    End Sub

    <Fact>
    Public Sub SamplePagesRenderTheMenusFromXml()
        Dim r = WebHostFixture.Send(WebHostFixture.Url("004", "versamenu-sample1.aspx"))
        Assert.Equal(200, r.Status)
        Assert.Contains("id=""MB1_Group1""", r.Body)
        Assert.Contains("id=""MB2_Group1""", r.Body)
        Assert.Contains(">Calls</div>", r.Body)
        Assert.Contains("Calls by Queue ( Demo )", r.Body)
    End Sub

    <Fact>
    Public Sub WithoutALicenceKeySubMenuItemsShowTheDemoMark()
        Dim body = WebHostFixture.Send(WebHostFixture.Url("004", "versamenu-sample2.aspx")).Body
        Assert.Contains("New Call ( Demo )", body)
        Assert.Contains(">Calls</div></td>", body)
    End Sub

    ' An item after one with a sub-menu still names its own group (the menubar) and its own sub-menu.
    <Fact>
    Public Sub ItemAfterASubMenuNamesItsOwnGroup()
        Dim body = WebHostFixture.Send(WebHostFixture.Url("004", "versamenu-sample2.aspx")).Body
        Assert.Contains("vm_menuItemOver('MB1_Item6', 'MB1_Group1', 'MB1_Group3', 1, 'bl')", body)
    End Sub

    <Fact>
    Public Sub ItemsForAnotherRoleAreLeftOut()
        Dim admin = WebHostFixture.Send(WebHostFixture.Url("004", "versamenu-sample2.aspx")).Body
        Dim user = WebHostFixture.Send(WebHostFixture.Url("004", "versamenu-sample3.aspx")).Body
        Assert.Contains(">Users ( Demo )<", admin)
        Assert.Contains(">Administration<", admin)
        Assert.DoesNotContain(">Users ( Demo )<", user)
        Assert.DoesNotContain(">Administration<", user)
        Assert.Contains(">My Calls ( Demo )<", user)
    End Sub
End Class
