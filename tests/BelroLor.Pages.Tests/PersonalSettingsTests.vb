' Personal settings from their pages: own time zone/region (user_timezone.aspx), terminal-services mode for the
' session (session_settings.aspx), grid columns (customise_columns.aspx) and home links (user_custom_settings.aspx).
<Collection("belrolor")>
Public Class PersonalSettingsTests
    ''' <summary>
    ''' The constructor fails each test with the start error when the shared site did not start.
    ''' </summary>
    Public Sub New(fx As BelroLorFixture)
        Assert.True(fx.StartError Is Nothing, fx.StartError)
    End Sub

    <Fact>
    Public Sub TimeZone_SavedInUsersAndSessionEnded()
        Using u As New PagesUser
            ' Get is checked for status 200 directly, the same condition Ok asserts.
            Dim page = u.Session.Get("user_timezone.aspx")
            Assert.Equal(200, page.Status)
            Assert.Contains(u.Username, page.Body)
            Assert.Contains("(UTC) Coordinated Universal Time", page.Body)
            Assert.Contains("English (United Kingdom)", page.Body)
            ' the lists show the user's own; a list left as it is keeps its value
            Assert.Contains("<option selected=""selected"" value=""UTC"">", page.Body)
            Assert.Contains("<option selected=""selected"" value=""en-US"">", page.Body)

            ' Only the region list is posted. The time-zone list, left as the page served it, must
            ' keep UTC; the database check below confirms this.
            Dim r = Submit(u.Session, page, New Dictionary(Of String, String) From {{"lstRegion", "en-GB"}})
            Assert.Equal(200, r.Status)
            ' The page answers the save with the hidden hdnUpdated field set to 1.
            Assert.Matches("id=""hdnUpdated""[^>]*value=""1""", r.Body)
            Assert.Equal("en-GB", CStr(BelroLorFixture.Scalar("SELECT UserRegion FROM tbl_Users WHERE UserID = @p0", u.UserID)))
            Assert.Equal("UTC", CStr(BelroLorFixture.Scalar("SELECT UserTimezone FROM tbl_Users WHERE UserID = @p0", u.UserID)))
        End Using
    End Sub

    <Fact>
    Public Sub SessionSettings_TerminalServicesShownAndWindowClosed()
        Using u As New PagesUser
            Dim page = u.Session.Get("session_settings.aspx")
            Assert.Equal(200, page.Status)
            Assert.DoesNotMatch("id=""cboxTS""[^>]*checked", page.Body)
            ' The reply to the post carries a window.close() script rather than the settings form.
            Dim r = u.Session.PostBack(page, New Dictionary(Of String, String) From {{"cboxTS", "on"}})
            Assert.Contains("window.close()", r.Body)
            ' kept for the session by the pages that check the user on each request
            PagesUser.Ok(u.Session.Get("user_timezone.aspx"))
            Assert.Matches("id=""cboxTS""[^>]*checked", u.Session.Get("session_settings.aspx").Body)
        End Using
    End Sub
    <Fact>
    Public Sub HomeLink_AddedThenRemoved_InUsersCustomisation()
        Using u As New PagesUser
            Dim page = PagesUser.Ok(u.Session.Get("user_custom_settings.aspx"))
            Dim r = PagesUser.Ok(Submit(u.Session, page, New Dictionary(Of String, String) From {
                {"txtTitle", "Intranet"}, {"txtURL", "http://intranet.example.org/"}, {"lstTarget", "_self"}}))
            Assert.Contains("http://intranet.example.org/", r.Body)
            ' Single fails unless the saved Customisation holds exactly one Link element.
            Dim link = XDocument.Parse(CStr(BelroLorFixture.Scalar("SELECT Customisation FROM tbl_Users WHERE UserID = @p0", u.UserID))).Descendants("Link").Single()
            Assert.Equal("Intranet", link.Attribute("title").Value)
            Assert.Equal("_self", link.Attribute("target").Value)
            Assert.Equal("http://intranet.example.org/", link.Value)

            ' Posting hdnRemLink as "0" must leave no Link element in Customisation, and the reply
            ' must no longer show the address.
            r = PagesUser.Ok(Submit(u.Session, r, New Dictionary(Of String, String) From {{"hdnRemLink", "0"}}))
            Assert.Empty(XDocument.Parse(CStr(BelroLorFixture.Scalar("SELECT Customisation FROM tbl_Users WHERE UserID = @p0", u.UserID))).Descendants("Link"))
            Assert.DoesNotContain("http://intranet.example.org/", r.Body)
        End Using
    End Sub

    ' My Home (main_panels.aspx): the links chosen in user_custom_settings.aspx and the user's reports listed by
    ' user_custom_page.aspx, each opened in its target (a panel through cmdOpenWinFrame); a report with no name is
    ' "Untitled"; the summary and the button bar beside them.
    <Fact>
    Public Sub MyHome_ChosenLinksAndReports_OpenInTheirTargets()
        Using u As New PagesUser
            Dim page = PagesUser.Ok(u.Session.Get("user_custom_settings.aspx"))
            PagesUser.Ok(Submit(u.Session, page, New Dictionary(Of String, String) From {{"txtTitle", "Intranet"}, {"txtURL", "http://intranet.example.org/"}, {"lstTarget", "_self"}}))
            ' a link aimed at a panel of My Home, and two reports
            BelroLorFixture.Scalar("UPDATE tbl_Users SET Customisation = REPLACE(Customisation, '</MyLinks>', '<Link title=""Queue"" target=""rightFrame1"">calls.aspx?queueid=1</Link></MyLinks>') WHERE UserID = @p0", u.UserID)
            BelroLorFixture.Scalar("UPDATE tbl_Users SET Customisation = REPLACE(Customisation, '<MyReports />', '<MyReports><Report name=""Open calls"">reporting.aspx?reportid=1</Report><Report name="""">reporting.aspx?reportid=2</Report></MyReports>') WHERE UserID = @p0", u.UserID)

            Dim home = PagesUser.Ok(u.Session.Get("user_custom_page.aspx"))
            Assert.Matches("href=""http://intranet.example.org/""[^>]*>Intranet<", home.Body)
            ' The link aimed at a panel is rendered as a cmdOpenWinFrame call, with its quotes
            ' written as &#39;.
            Assert.Contains("javascript:cmdOpenWinFrame(&#39;calls.aspx?queueid=1&#39;, &#39;rightFrame1&#39;);", home.Body)
            Assert.Matches("href=""reporting.aspx\?reportid=1""[^>]*>Open calls<", home.Body)
            ' The report saved with an empty name is listed under "Untitled".
            Assert.Matches("href=""reporting.aspx\?reportid=2""[^>]*>Untitled<", home.Body)
            Assert.Contains("Home1_TileButton2_btnTitle", home.Body)

            ' main_panels.aspx loads user_custom_page.aspx in a frame. The summary shows the
            ' user's name ("Page Tester" from PagesUser), and the button bar opens the call form
            ' in a new window.
            Assert.Contains("src=""user_custom_page.aspx""", PagesUser.Ok(u.Session.Get("main_panels.aspx")).Body)
            Assert.Contains("Page Tester", PagesUser.Ok(u.Session.Get("QuickSummary.aspx")).Body)
            Assert.Contains("window.open('manage_call_rich.aspx', '_blank')", PagesUser.Ok(u.Session.Get("Custom_Button_Bar.aspx")).Body)
        End Using
    End Sub
End Class
