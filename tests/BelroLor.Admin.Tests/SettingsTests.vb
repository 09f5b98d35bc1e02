' System settings: manage_global_settings.aspx lists the settings GlobalSettings.xml describes and
' writes the rows marked changed.
Imports System.Text.RegularExpressions

<Collection("belrolor")>
Public Class SettingsTests
    Implements IDisposable
    ''' <summary>
    ''' VIPTag's value as the constructor read it; Dispose writes it back after each test.
    ''' </summary>
    Private ReadOnly _strOld As String

    Public Sub New(fx As BelroLorFixture)
        Assert.True(fx.StartError Is Nothing, fx.StartError)
        _strOld = Str("SELECT Value1 FROM tbl_ApplicationSettings WHERE Name = @p0", "VIPTag")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' VIPTag is restored whatever the test changed.
        BelroLorFixture.Scalar("UPDATE tbl_ApplicationSettings SET Value1 = @p0 WHERE Name = @p1", _strOld, "VIPTag")
    End Sub

    ' The name prefix of the grid row whose hdnPropertyName is strName.
    Private Shared Function RowPrefix(r As BelroLorSession.Reply, strName As String) As String
        ' Matches hdnPropertyName with its value attribute either before or after the name. Only
        ' one group is filled, so joining both gives the prefix.
        Dim m = Regex.Match(r.Body, "name=""([^""]*)hdnPropertyName""[^>]*value=""" & strName & """|value=""" & strName & """[^>]*name=""([^""]*)hdnPropertyName""")
        ' Fails the test, naming the setting, when no row lists it.
        Assert.True(m.Success, strName & " not listed")
        Return m.Groups(1).Value & m.Groups(2).Value
    End Function

    <Fact>
    Public Sub Setting_ChangedAndSaved()
        Dim s = SignedIn()
        Dim r = Open(s, "manage_global_settings.aspx?typeid=1")
        ' Turning "VIP Tag" into "V I P Tag" first means either spelling on the page passes.
        Assert.Contains("V I P Tag", r.Body.Replace("VIP Tag", "V I P Tag"))
        Dim strRow = RowPrefix(r, "VIPTag"), strOther = RowPrefix(r, "VIPColor")
        ' VIPColor's stored value before the post; it must be unchanged afterwards.
        Dim strColour = Str("SELECT Value1 FROM tbl_ApplicationSettings WHERE Name = @p0", "VIPColor")
        ' the page's script copies the edited value and marks the row changed; VIPColor is posted
        ' with another value but not marked, so it stays
        r = Ok(Submit(s, r, New Dictionary(Of String, String) From {
            {strRow & "hdnPropertyValue1", "Key account"}, {strRow & "hdnPropertyChanged", "1"},
            {strOther & "hdnPropertyValue1", "#00FF00"}}))
        ' VIPTag was marked changed, so its posted value is written.
        Assert.Equal("Key account", Str("SELECT Value1 FROM tbl_ApplicationSettings WHERE Name = @p0", "VIPTag"))
        ' VIPColor was posted with a new value but not marked changed, so it keeps its old value.
        Assert.Equal(strColour, Str("SELECT Value1 FROM tbl_ApplicationSettings WHERE Name = @p0", "VIPColor"))
        ' the page shows the stored value again
        Assert.Equal("Key account", Field(r, RowPrefix(r, "VIPTag") & "hdnPropertyValue1"))
    End Sub

    ' A saved setting is used at once: the saved page posts itself again (hdnReload = 1, as its script does on
    ' load), which reloads the settings the application holds; here the search pages' months before today.
    <Fact>
    Public Sub Setting_Saved_ReloadedForTheApplication()
        ' The old value is put back in the Finally block.
        Dim strOld = Str("SELECT Value1 FROM tbl_ApplicationSettings WHERE Name = @p0", "SearchPreMonth")
        Dim s = SignedIn()
        ' The option selected for the year 27 months before now. For example, 27 months back from
        ' March of year Y is December of Y−3, so the option for Y−3 must be selected.
        Dim strYear = "<option selected=""selected"" value=""" & Year(DateAdd(DateInterval.Month, -27, Now)).ToString & """>"
        Try
            Dim r = Open(s, "manage_global_settings.aspx?typeid=1")
            ' Before a save, the page's reload script is off.
            Assert.Contains("if (false)", r.Body)
            Dim strRow = RowPrefix(r, "SearchPreMonth")
            r = Ok(Submit(s, r, New Dictionary(Of String, String) From {{strRow & "hdnPropertyValue1", "27"}, {strRow & "hdnPropertyChanged", "1"}}))
            ' After a save, the returned page turns the reload on.
            Assert.Contains("if (true)", r.Body)
            ' Before the reload, the search page does not yet use the new value.
            Assert.DoesNotContain(strYear, Open(s, "JourneyManagementSearch.aspx").Body)
            Assert.Contains("if (false)", Ok(Submit(s, r, New Dictionary(Of String, String) From {{"hdnReload", "1"}})).Body)
            ' After the reload, the search page selects the year 27 months back.
            Assert.Contains(strYear, Open(s, "JourneyManagementSearch.aspx").Body)
        Finally
            BelroLorFixture.Scalar("UPDATE tbl_ApplicationSettings SET Value1 = @p0 WHERE Name = @p1", strOld, "SearchPreMonth")
            ' The old value is restored in the table, and a reload makes the application use it
            ' again.
            Submit(s, Open(s, "manage_global_settings.aspx?typeid=1"), New Dictionary(Of String, String) From {{"hdnReload", "1"}})
        End Try
    End Sub

    <Fact>
    Public Sub YesNoSetting_OffersItsChoices()
        Dim s = SignedIn()
        Dim r = Open(s, "manage_global_settings.aspx?typeid=1")
        ' The Yes/No choices are given as pipe-separated IDs and texts, each list ending in "|".
        Assert.Contains("data-choiceid='1|0|' data-choicetext='Yes|No|'", r.Body)
    End Sub
    <Fact>
    Public Sub PortalInstance_AddedAndItsSettingSaved()
        ' The count of instances that have a title row (ID 3). The next instance number is the
        ' count plus one; for example, one existing instance makes the new one 2.
        Dim intBefore = Int("SELECT COUNT(DISTINCT InstanceID) FROM tbl_PortalSettings WHERE ID = 3")
        Dim intNew = intBefore + 1
        Try
            Dim s = SignedIn()
            Dim r = Open(s, "globalsettings_main.aspx")
            Assert.Contains("belroLor Portal", r.Body)
            r = Ok(Submit(s, r, New Dictionary(Of String, String) From {{"hdnAddInstance", "1"}}))
            ' The added instance's title row defaults to "SRSConnect " followed by its number.
            Assert.Equal("SRSConnect " & intNew.ToString, Str("SELECT Value1 FROM tbl_PortalSettings WHERE ID = 3 AND InstanceID = @p0", intNew))
            Assert.Contains("SRSConnect " & intNew.ToString, r.Body)

            ' the new instance's title, on its own tab
            Dim g = Open(s, "manage_global_settings.aspx?typeid=2&instanceid=" & intNew.ToString)
            Dim strRow = RowPrefix(g, "AppTitle")
            Ok(Submit(s, g, New Dictionary(Of String, String) From {{strRow & "hdnPropertyValue1", "Second portal"}, {strRow & "hdnPropertyChanged", "1"}}))
            ' The title is saved on the new instance's row.
            Assert.Equal("Second portal", Str("SELECT Value1 FROM tbl_PortalSettings WHERE ID = 3 AND InstanceID = @p0", intNew))
            ' Instance 1 keeps its own title.
            Assert.Equal("belroLor Portal", Str("SELECT Value1 FROM tbl_PortalSettings WHERE ID = 3 AND InstanceID = 1"))
        Finally
            ' Every row of the added instance is removed.
            BelroLorFixture.Scalar("DELETE FROM tbl_PortalSettings WHERE InstanceID = @p0", intNew)
        End Try
    End Sub

    <Fact>
    Public Sub ConnectionSetting_WithAParenthesisInItsPassword_Listed()
        ' The user and password are read before the change so Finally can restore them.
        Dim strUser = Str("SELECT Value3 FROM tbl_ApplicationSettings WHERE Name = @p0", "FCTDSN")
        Dim strPassword = Str("SELECT Value4 FROM tbl_ApplicationSettings WHERE Name = @p0", "FCTDSN")
        Try
            ' A password containing "(" is written for the test.
            BelroLorFixture.Scalar("UPDATE tbl_ApplicationSettings SET Value3 = N'sa', Value4 = N'pass(word' WHERE Name = @p0", "FCTDSN")
            Dim r = Open(SignedIn(), "manage_global_settings.aspx?typeid=1")
            ' The test passes if the FCTDSN row is still listed, which RowPrefix asserts.
            RowPrefix(r, "FCTDSN")
        Finally
            BelroLorFixture.Scalar("UPDATE tbl_ApplicationSettings SET Value3 = @p0, Value4 = @p1 WHERE Name = @p2", strUser, strPassword, "FCTDSN")
        End Try
    End Sub
End Class
