' 009's asset pages (module 5) over HTTP, signed in as the administrator from the data script. The database has
' no licence key: the pages that check module 5 send the user to LicenseRestriction.aspx, which shows the page
' compiled; the job's own code past that gate is tested through the classes, procedures, pages and services it uses.
Imports System.Text.RegularExpressions

<Collection("belrolor")>
Public Class AssetsTests
    Private ReadOnly _intAdminID As Integer

    Public Sub New(fx As BelroLorFixture)
        Assert.True(fx.StartError Is Nothing, fx.StartError)
        _intAdminID = CInt(BelroLorFixture.Scalar("SELECT UserID FROM tbl_Users WHERE Username = @p0", "admin"))
        BelroLorFixture.Scalar("DELETE FROM tbl_UserLockout WHERE UserID = @p0", _intAdminID)
    End Sub

    Private Function SignedIn() As BelroLorSession
        Dim s As New BelroLorSession
        Assert.Equal(302, s.SignIn("admin", "admin").Status)
        Return s
    End Function

    ' A page of module 5 without a licence key: it compiles and sends the user to LicenseRestriction.aspx naming it.
    Private Shared Sub AssertGate(s As BelroLorSession, strPage As String)
        Dim r = s.Get(strPage)
        Assert.True(r.Status = 302 AndAlso r.Location.Contains("LicenseRestriction.aspx?moduleid=5"), strPage & ": " & r.Status & " " & r.Body)
        Dim gate = s.Follow(r)
        Assert.Equal(200, gate.Status)
        Assert.Contains("The Assets module is not included", gate.Body)
    End Sub

    ' J35: the register's pages reach their gate; an asset is added and edited as manage_asset saves it, listed by
    ' its first letter in asset_list, found by asset_search's procedure, and removed from the list; an unknown
    ' asset is not loaded.
    <Fact>
    Public Sub AssetRegister()
        Dim s = SignedIn()
        Dim strTag = "Z" & DateTime.Now.Ticks.ToString.Substring(10)
        Dim intID1 = AddAsset(strTag & "-1", "Laptop X1")
        Dim intID2 = AddAsset(strTag & "-2", "Desk phone")
        For Each strPage In {"assetmain.aspx", "asset_search.aspx", "manage_asset.aspx?assetid=" & intID1, "Call_Assets.aspx?callid=1"}
            AssertGate(s, strPage)
        Next

        Dim oAsset As New BelroLor.AssetDetails With {.ConnectionString = BelroLorFixture.ConnectionString, .AssetID = intID1}
        Assert.True(oAsset.GetAssetDetails())
        oAsset.Model = "Laptop X2"
        Assert.True(oAsset.SetAssetDetails())
        Assert.Equal("Laptop X2", CStr(BelroLorFixture.Scalar("SELECT Model FROM tbl_Assets WHERE AssetID = @p0", intID1)))
        Assert.False(New BelroLor.AssetDetails With {.ConnectionString = BelroLorFixture.ConnectionString, .AssetID = -5}.GetAssetDetails())

        Dim r = s.Get("asset_list.aspx?alpha=26&filter=1&orderbyid=-9")
        Assert.Equal(200, r.Status)
        Assert.Contains("cmdRecordClick(this, '" & intID1 & "', '" & strTag & "-1');", Net.WebUtility.HtmlDecode(r.Body))
        Assert.Contains("Laptop X2", r.Body)
        Assert.Contains("Desk phone", r.Body)
        Assert.DoesNotContain("Laptop X2", s.Get("asset_list.aspx?alpha=1&filter=1").Body)

        Dim ds As DataSet = SearchAssets("tbl_Assets.AssetDisplayID Like '" & strTag & "%'", 101)
        Assert.Equal(2, ds.Tables(0).Rows.Count)
        Assert.Equal("Desk phone", CStr(ds.Tables(0).Rows(0)("Model")))

        r = s.Get("asset_list.aspx?alpha=26&filter=1&del=1&assetid=" & intID2)
        Assert.DoesNotContain(strTag & "-2", r.Body)
        Assert.Contains(strTag & "-1", r.Body)
        Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_Assets WHERE AssetID = @p0", intID2)))
    End Sub

    ' J39: the booking calendar's week, Sunday to Saturday, for a signed-in user: seven day headers, named after their
    ' own dates, a page back and a page forward a week apart; without sign-in the sign-in page answers instead.
    <Fact>
    Public Sub BookingSchedule()
        Assert.Equal(302, New BelroLorSession().Get("api/Bookings/GetBookingSchedule/1/0").Status)
        Dim s = SignedIn()
        Dim dteSunday = Date.Today.AddDays(-CInt(Date.Today.DayOfWeek))
        For Each kv In {New With {.Path = "-1/1", .Start = dteSunday.AddDays(-7)}, New With {.Path = "1/0", .Start = dteSunday}, New With {.Path = "1/1", .Start = dteSunday.AddDays(7)}}
            Dim r = s.Get("api/Bookings/GetBookingSchedule/" & kv.Path)
            Assert.Equal(200, r.Status)
            Dim days = Regex.Matches(r.Body, """DateValue"":""([^""]*)"",""DayName"":""([^""]*)""")
            Assert.Equal(7, days.Count)
            For i = 0 To 6
                Assert.Equal(kv.Start.AddDays(i).ToString("MMM dd", Globalization.CultureInfo.CurrentCulture) & " " & kv.Start.AddDays(i).DayOfWeek.ToString, days(i).Groups(1).Value & " " & days(i).Groups(2).Value)
            Next
        Next
    End Sub

    ' An asset saved as manage_asset saves a new one; its ID read back by its display ID.
    Private Shared Function AddAsset(strDisplayID As String, strModel As String) As Integer
        Dim oAsset As New BelroLor.AssetDetails With {.ConnectionString = BelroLorFixture.ConnectionString,
            .AssetDisplayID = strDisplayID, .Model = strModel, .FirstName = "Ann", .Surname = "Lee"}
        Assert.False(oAsset.SetAssetDetails())
        Return CInt(BelroLorFixture.Scalar("SELECT AssetID FROM tbl_Assets WHERE AssetDisplayID = @p0", strDisplayID))
    End Function

    ' asset_search's call of sp_Asset_Search_By_Page: the page's filter, any status, sorted by asset ID descending.
    Private Shared Function SearchAssets(strFilter As String, intStatusID As Integer) As DataSet
        Using c As New SqlConnection(BelroLorFixture.ConnectionString)
            c.Open()
            Using cmd As New SqlCommand("sp_Asset_Search_By_Page", c) With {.CommandType = CommandType.StoredProcedure}
                cmd.Parameters.AddWithValue("@Filter", strFilter)
                cmd.Parameters.AddWithValue("@ReqStatusID", intStatusID)
                cmd.Parameters.AddWithValue("@SortBy", 1)
                cmd.Parameters.AddWithValue("@SortOrder", 1)
                cmd.Parameters.AddWithValue("@CurrentPage", 1)
                cmd.Parameters.AddWithValue("@PageSize", 10)
                cmd.Parameters.Add("@TotalRecords", SqlDbType.Int).Direction = ParameterDirection.Output
                Dim ds As New DataSet
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(ds)
                End Using
                Assert.Equal(2, CInt(cmd.Parameters("@TotalRecords").Value))
                Return ds
            End Using
        End Using
    End Function
End Class
