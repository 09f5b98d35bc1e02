' The record search of search.aspx (standard and full-text tabs). The record types it searches come from the
' licence (calls with a valid key, problems with module 12, change requests with module 13); the licence check
' stays in force, so without a key the page offers none.
Imports System.Text.RegularExpressions

<Collection("belrolor")>
Public Class SearchTests
    Public Sub New(fx As BelroLorFixture)
        Assert.True(fx.StartError Is Nothing, fx.StartError)
    End Sub

    <Fact>
    Public Sub SearchPage_ShowsItsForm_WithNoRecordTypeWithoutALicence()
        Using u As New PagesUser
            Dim page = PagesUser.Ok(u.Session.Get("search.aspx?recordtypeid=1&keywords=printer"))
            ' The form of the standard tab: keywords from the address, search areas, queues, statuses, dates.
            Assert.Matches("<input[^>]*value=""printer""[^>]*name=""txtKeywords""", page.Body)
            Assert.Contains("All Fields", page.Body)
            Assert.Contains("Logged By First Name", page.Body)
            Assert.Contains("Doesn't Matter", Net.WebUtility.HtmlDecode(page.Body))
            Assert.Contains("Logged Date", page.Body)
            ' No licence key: no record type to search in, on either tab.
            Assert.Matches("(?s)<select name=""lstRecordType""[^>]*>\s*</select>", page.Body)
            Assert.Matches("(?s)<select name=""lstFTRecordType""[^>]*>\s*</select>", page.Body)
            Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_ApplicationSettings WHERE Name = N'LicenseKey' AND ISNULL(Value1, N'') <> N''")))
        End Using
    End Sub
    <Fact>
    Public Sub FullTextSearchPage_TakesKeywordsFromTheAddress_WithNoRecordTypeWithoutALicence()
        Using u As New PagesUser
            Dim page = PagesUser.Ok(u.Session.Get("full_text_search.aspx?recordtypeid=1&keywords=" & Uri.EscapeDataString("call:""disk full""")))
            ' "call:" picks the record type, the quotes an exact phrase (search using 2).
            Assert.Matches("<input[^>]*value=""disk full""[^>]*name=""txtKeywords""", page.Body)
            Assert.Matches("<option selected=""selected"" value=""2"">Exact Phrase</option>", page.Body)
            Assert.Matches("(?s)<select name=""lstRecordType""[^>]*>\s*</select>", page.Body)
        End Using
    End Sub
    <Fact>
    Public Sub SearchPages_ATypePrefixInTheAddressKeywords_PicksTheRecordType()
        Using u As New PagesUser
            For Each strPage In {"full_text_search.aspx", "search.aspx"}
                Dim page = PagesUser.Ok(u.Session.Get(strPage & "?recordtypeid=1&keywords=" & Uri.EscapeDataString("problem: disk full")))
                Assert.Matches("<title>\s*Problem Search\s*</title>", page.Body)
                Assert.Matches("<input[^>]*value=""disk full""[^>]*name=""txtKeywords""", page.Body)
            Next
        End Using
    End Sub
End Class
