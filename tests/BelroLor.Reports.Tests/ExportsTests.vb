' 009's download of a record's export (downloadfile.aspx) and the menu page BuildMenu.aspx, over HTTP signed in as
' the administrator from the data script.
Imports System.Text.RegularExpressions

<Collection("belrolor")>
Public Class ExportsTests
    Private ReadOnly _fx As BelroLorFixture

    Public Sub New(fx As BelroLorFixture)
        _fx = fx
        Assert.True(fx.StartError Is Nothing, fx.StartError)
        BelroLorFixture.Scalar("DELETE FROM tbl_UserLockout WHERE UserID = (SELECT UserID FROM tbl_Users WHERE Username = @p0)", "admin")
    End Sub

    <Fact>
    Public Sub DownloadFile_HandsOverTheExportOnce_BuildMenuDrawsTheMenu()
        Dim s = SignedIn()
        Dim intCallID = 900000 + New Random().Next(99999)
        ' The zip a print page's exportzip=1 leaves in the TempFolder, named as the page names it.
        Dim strTemp = CStr(BelroLorFixture.Scalar("SELECT Value1 FROM tbl_ApplicationSettings WHERE Name = N'TempFolder'"))
        Dim strLabel = CStr(BelroLorFixture.Scalar("SELECT CustomLabel FROM tbl_SystemLabels WHERE SystemLabel = N'SysLabel1'"))
        ' The site runs with MONO_IOMAP=all, so its backslashes are folder separators here.
        Dim strZip = (strTemp & If(strTemp.EndsWith("\"), "", "\") & strLabel & " - " & intCallID.ToString & ".zip").Replace("\"c, Path.DirectorySeparatorChar)
        Dim strContent = "PK export of call " & intCallID.ToString
        IO.File.WriteAllText(strZip, strContent)

        ' Handed over, then gone from the TempFolder; a record type with no export sends nothing.
        Dim d = s.Get("downloadfile.aspx?recordtypeid=1&recordid=" & intCallID.ToString)
        Assert.True(d.Status = 200, d.Body)
        Assert.Equal(strContent, d.Body)
        Assert.False(IO.File.Exists(strZip))
        Dim n = s.Get("downloadfile.aspx?recordtypeid=3&recordid=" & intCallID.ToString)
        Assert.Equal(200, n.Status)
        Assert.DoesNotContain("PK export", n.Body)

        ' The menu page: the bar's top items, and each list (hidden until its item is pointed at) with its items.
        Dim m = s.Get("BuildMenu.aspx")
        Assert.True(m.Status = 200, m.Body)
        Assert.DoesNotContain("Num Items", m.Body)
        Assert.Matches("<td[^>]*id=""MB1_item_\d+""[^>]*>New</td>", Regex.Replace(m.Body, "\s+", " "))
        Dim strList = Regex.Match(m.Body, "<table[^>]*class=""MenuList""[^>]*>.*?Change Request.*?</table>\s*</td>\s*</tr>\s*</table>", RegexOptions.Singleline).Value
        Assert.True(strList.Contains(">Call<") AndAlso strList.Contains(">Problem<"), m.Body)
    End Sub
End Class
