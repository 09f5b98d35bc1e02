' J52 chat: the status bar's chat status (modules/versaChat/chatroomstatus.aspx) follows the user's chat sign-in
' (tbl_ChatAvailableUsers); ChatRoom reaches its module 17 gate (no key in a new database).
Imports System.Text.RegularExpressions

<Collection("belrolor")>
Public Class ChatPagesTests
    Public Sub New(fx As BelroLorFixture)
        Assert.True(fx.StartError Is Nothing, fx.StartError)
    End Sub

    <Fact>
    Public Sub ChatStatus_FollowsTheChatSignIn_ChatRoomReachesItsGate()
        Using u As New PagesUser
            Dim strStatus = "id=""hdnChatStatus""[^>]*value=""{0}""|value=""{0}""[^>]*id=""hdnChatStatus"""
            Assert.Matches(String.Format(strStatus, "Offline"), PagesUser.Ok(u.Session.Get("modules/versaChat/chatroomstatus.aspx")).Body)
            BelroLorFixture.Scalar("INSERT INTO tbl_ChatAvailableUsers (UserID, MaxChatRooms, CurrentChatCount, DateRegistered) VALUES (@p0, 2, 0, GETDATE())", u.UserID)
            Try
                Assert.Matches(String.Format(strStatus, "Online"), PagesUser.Ok(u.Session.Get("modules/versaChat/chatroomstatus.aspx")).Body)
            Finally
                BelroLorFixture.Scalar("DELETE FROM tbl_ChatAvailableUsers WHERE UserID = @p0", u.UserID)
            End Try
            Dim r = u.Session.Get("ChatRoom.aspx")
            Assert.True(r.Status = 302, "ChatRoom.aspx " & r.Status & ": " & r.Body)
            Assert.EndsWith("LicenseRestriction.aspx?moduleid=17", r.Location)
        End Using
    End Sub
End Class
