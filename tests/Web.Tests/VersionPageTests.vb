' 014: the web services site answers with its version page.
<Collection("web")>
Public Class VersionPageTests
    Private ReadOnly _f As WebHostFixture

    Public Sub New(f As WebHostFixture)
        _f = f
        Assert.False(f.StartErrors.ContainsKey("014"), If(f.StartErrors.ContainsKey("014"), f.StartErrors("014"), ""))
    End Sub

    <Fact>
    Public Sub VersionPageAnswers()
        ' An empty page name requests the site root, which must answer with the version page.
        Dim r = WebHostFixture.Send(WebHostFixture.Url("014", ""))
        Assert.Equal(200, r.Status)
        Assert.Contains("Assembly: belroLorWebServices", r.Body)
        ' The version label must hold four dot-separated numbers.
        Assert.Matches("<span id=""lblVersion"">\d+\.\d+\.\d+\.\d+</span>", r.Body)
    End Sub
End Class
