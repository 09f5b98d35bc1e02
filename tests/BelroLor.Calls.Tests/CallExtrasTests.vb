' 009's call extras over HTTP (issue group C): deep links, a call's properties, the lite pages, archive and stored mail.
Imports System.Text.RegularExpressions

Partial Public Class CallsTests

    ' goto_record.aspx finds a call by its number and hands it to gotocall.asmx, whose answer opens it.
    <Fact>
    Public Sub DeepLink_GotoRecord_FindsTheCallAndGotoCallChecksIt()
        Dim s = SignedIn()
        For Each intCallID In {LogCall(s, "Deep link A"), LogCall(s, "Deep link B")}
            Dim r = s.Get("goto_record.aspx?recordid=" & intCallID.ToString)
            Assert.True(r.Status = 200, r.Body)
            Assert.Contains("cmdGotoRecord(" & intCallID.ToString & ", 1);", r.Body)
            Dim check = s.Send("gotocall.asmx/CheckCall", New Dictionary(Of String, String) From {{"intCallID", intCallID.ToString}, {"intUserID", _intAdminID.ToString}, {"intFMode", "0"}})
            Assert.True(check.Status = 200, check.Body)
            Assert.Contains("<callvalid>true</callvalid>", check.Body)
            Assert.Contains("<uservalid>true</uservalid>", check.Body)
        Next
        Dim intNone = CInt(BelroLorFixture.Scalar("SELECT MAX(CallID) FROM tbl_Calls")) + 1000
        Assert.Equal("0", Field(s.Get("goto_record.aspx?recordid=" & intNone.ToString), "hdnRecordCount"))
        Assert.Contains("<callvalid>false</callvalid>", s.Send("gotocall.asmx/CheckCall", New Dictionary(Of String, String) From {{"intCallID", intNone.ToString}, {"intUserID", _intAdminID.ToString}, {"intFMode", "0"}}).Body)
    End Sub

    ' properties.aspx shows a call's logged date and saves another one typed there; a date that is none changes nothing.
    <Fact>
    Public Sub Properties_LoggedDateChanged_Saved()
        Dim s = SignedIn()
        Dim intCallID = LogCall(s, "Properties")
        Dim r = s.Get("properties.aspx?recordid=" & intCallID.ToString & "&recordtypeid=1")
        Assert.True(r.Status = 200, r.Body)
        Dim strShown = Field(r, "txtLoggedDate")
        Assert.NotEqual("", strShown)
        Dim saved = Submit(s, r, New Dictionary(Of String, String) From {{"txtLoggedDate", "not a date"}})
        Assert.Equal(302, saved.Status)
        Dim datBefore = CDate(BelroLorFixture.Scalar("SELECT DateEntered FROM tbl_Calls WHERE CallID = @p0", intCallID))
        saved = Submit(s, r, New Dictionary(Of String, String) From {{"txtLoggedDate", strShown.Replace(datBefore.Year.ToString, (datBefore.Year - 1).ToString)}})
        Assert.Equal(302, saved.Status)
        Assert.Equal(datBefore.Year - 1, CDate(BelroLorFixture.Scalar("SELECT DateEntered FROM tbl_Calls WHERE CallID = @p0", intCallID)).Year)
    End Sub
End Class
