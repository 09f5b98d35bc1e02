' Tutorials / guided tours: an administrator adds a tutorial on manage_versaTutorial.aspx; published, it is
' listed by versaTutorialAgent.asmx for the tour client, and versaTutorial.aspx offers the list to edit.
Imports System.Text.RegularExpressions

<Collection("belrolor")>
Public Class TutorialTests
    Public Sub New(fx As BelroLorFixture)
        Assert.True(fx.StartError Is Nothing, fx.StartError)
    End Sub

    <Fact>
    Public Sub WhatsNew_HandedOutByTheTourGuide()
        Using u As New PagesUser
            ' The JSON body may escape characters, so it is unescaped before the title, with its
            ' apostrophe, is looked for.
            Dim r = u.Session.Get("api/System/GetTourGuide/1")
            Assert.Equal(200, r.Status)
            Assert.Contains("What's new in belroLor", Text.RegularExpressions.Regex.Unescape(r.Body).Replace("\u0027", "'"))
        End Using
    End Sub

    <Fact>
    Public Sub Tutorial_AddedPublished_Listed()
        ' The unique title keys both the database lookup and the cleanup.
        Dim strTitle = "Tour " & Guid.NewGuid.ToString("N").Substring(0, 8)
        Try
            Using u As New PagesUser
                ' The list page must answer OK before the edit page is opened.
                PagesUser.Ok(u.Session.Get("versaTutorial.aspx"))
                Dim page = PagesUser.Ok(u.Session.Get("manage_versaTutorial.aspx?tutorialid=0"))
                ' hdnSaveMode 2 with cboxPublish on saves a new tutorial with empty slide fields.
                ' The row must then be published and not public.
                Dim r = PagesUser.Ok(u.Session.PostBack(page, New Dictionary(Of String, String) From {
                    {"txtTitle", strTitle}, {"cboxPublish", "on"}, {"hdnSaveMode", "2"}, {"txtSlideTitle", ""}, {"txtSlideBody", ""}}))
                ' CInt of a missing row throws, which fails the test when the save did not write
                ' the expected row.
                Dim intTutorialID = CInt(BelroLorFixture.Scalar("SELECT TutorialID FROM tbl_ixvadorTutorials WHERE TutorialTitle = @p0 AND IsPublished = 1 AND EnablePublicAccess = 0", strTitle))
                ' Attribute order in the markup can vary, so the pattern accepts the id before the
                ' value or after it. Either way the saved form must carry the new TutorialID.
                Assert.Matches("id=""hdnTutorialID""[^>]*value=""" & intTutorialID.ToString & """|value=""" & intTutorialID.ToString & """[^>]*id=""hdnTutorialID""", r.Body)

                Dim list = u.Session.Send("versaTutorialAgent.asmx/GetTutorialList", New Dictionary(Of String, String) From {{"mode", "0"}})
                Assert.Equal(200, list.Status)
                Assert.Contains("<TutorialID>" & intTutorialID.ToString & "</TutorialID>", list.Body)
                Assert.Contains(strTitle, list.Body)
                ' With mode 1 the same published tutorial must not be listed.
                Assert.DoesNotContain(strTitle, u.Session.Send("versaTutorialAgent.asmx/GetTutorialList", New Dictionary(Of String, String) From {{"mode", "1"}}).Body)

                ' A slide of the tutorial is shown on the slide tab and given to the tour client.
                Dim intSlideID = CInt(BelroLorFixture.Scalar("INSERT INTO tbl_ixvadorTutorialSlides (TutorialID, SlideOrder, SlideTitle, SlideBody) VALUES (@p0, 1, @p1, N'Click the queue list.'); SELECT SCOPE_IDENTITY()", intTutorialID, "Step " & strTitle))
                Dim slide = PagesUser.Ok(u.Session.Get("manage_versaTutorial.aspx?tutorialid=" & intTutorialID.ToString & "&slideid=" & intSlideID.ToString))
                ' The same order-tolerant pattern checks that the slide tab is filled with this
                ' slide's title.
                Assert.Matches("id=""txtSlideTitle""[^>]*value=""Step " & strTitle & """|value=""Step " & strTitle & """[^>]*id=""txtSlideTitle""", slide.Body)
                ' With slideid 0 the reply must include the slide added above.
                Dim slides = u.Session.Send("versaTutorialAgent.asmx/GetTutorialSlides", New Dictionary(Of String, String) From {{"tutorialid", intTutorialID.ToString}, {"slideid", "0"}})
                Assert.Contains("<SlideTitle>Step " & strTitle & "</SlideTitle>", slides.Body)
            End Using
        Finally
            ' The slides go first, matched by their title, and then the tutorial is deleted by its
            ' title.
            BelroLorFixture.Scalar("DELETE FROM tbl_ixvadorTutorialSlides WHERE SlideTitle = @p0", "Step " & strTitle)
            BelroLorFixture.Scalar("DELETE FROM tbl_ixvadorTutorials WHERE TutorialTitle = @p0", strTitle)
        End Try
    End Sub

    <Fact>
    Public Sub ManageTutorial_NotForNonAdministrators()
        Using u As New PagesUser(2)
            Dim r = u.Session.Get("manage_versaTutorial.aspx")
            Assert.Equal(302, r.Status)
            Assert.Contains("denied.aspx", r.Location)
        End Using
    End Sub
End Class
