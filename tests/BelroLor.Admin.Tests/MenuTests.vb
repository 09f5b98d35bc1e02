' The frame's menu (main.aspx): the versaMenu control renders menus/main_Menu.xml by role, and every page the
' menus (main_Menu.xml and the Default theme's main_Menu_Default.xml) open in the frame or a window opens for the administrator.
Imports System.Text.RegularExpressions

<Collection("belrolor")>
Public Class MenuTests
    Private Shared Function Menus() As String
        Return Path.Combine(BelroLorFixture.Root, "009_BelroLor", "src", "menus")
    End Function

    Public Sub New(fx As BelroLorFixture)
        Assert.True(fx.StartError Is Nothing, fx.StartError)
    End Sub

    Private Shared Function Rendered(strRole As String) As String
        Dim vm As New AlreRen.versaMenuDN2.versamenu With {.Role = strRole, .MenuXMLFile = Path.Combine(Menus(), "main_Menu.xml")}
        Return vm.BuildMenu()
    End Function

    <Fact>
    Public Sub AdministrationEntries_ForTheAdministratorOnly_EachOpensInTheFrame()
        Dim strAdmin = Rendered("Admin"), strUser = Rendered("")
        Assert.Contains("cmdBrowseTo('groupmain.aspx');", strAdmin)
        Assert.Contains("cmdBrowseTo('reportsmain.aspx');", strUser)
        Assert.DoesNotContain("cmdBrowseTo('groupmain.aspx');", strUser)
        Assert.DoesNotContain("crmsecprofilemain.aspx", strUser)
        Dim s = SignedIn()
        Dim lstPages As New List(Of String)
        For Each strFile In {"main_Menu.xml", "main_Menu_Default.xml"}
            For Each m As Match In Regex.Matches(File.ReadAllText(Path.Combine(Menus(), strFile)), "(?:cmdBrowseTo|window\.open)\('([^']+)'")
                If Not lstPages.Contains(m.Groups(1).Value) Then lstPages.Add(m.Groups(1).Value)
            Next
        Next
        Assert.Contains("templatemain.aspx?recordtypeid=4", lstPages)
        ' the pages nothing else opens: session settings and client access contacts in windows of their own, custom tabs
        Assert.Contains("window.open('session_settings.aspx',", strUser)
        Assert.Contains("window.open('VersaCAT_Search.aspx',", strAdmin)
        Assert.Contains("manage-custom-tab.aspx", lstPages)
        For Each strPage In lstPages
            Dim r = s.Get(strPage)
            ' the change request policies answer with their module's licence gate
            If r.Status = 302 Then Assert.StartsWith("LicenseRestriction.aspx", r.Location.Substring(r.Location.LastIndexOf("/"c) + 1)) Else Ok(r)
        Next
    End Sub
End Class
