' Chat: the status bar's chat status (modules/versaChat/chatroomstatus.aspx) follows the user's chat sign-in
' (tbl_ChatAvailableUsers); ChatRoom reaches its module 17 gate (no key in a new database). Past the gate, its two
' calls of the chat service its versaChatWebAPI setting names (scripts/chat-start.sh's stand-in).
Imports System.Text.RegularExpressions
Imports System.Xml.Linq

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
            Dim strChat = Path.Combine(BelroLorFixture.Root, "scripts", "chat-start.sh")
            Process.Start("bash", """" & strChat & """").WaitForExit()
            Dim strApi = XDocument.Load(Path.Combine(BelroLorFixture.Root, "009_BelroLor", "src", "web.config")).Descendants("add").First(Function(x) x.@key = "versaChatWebAPI").@value
            Try
                Assert.Matches(String.Format(strStatus, "Online"), PagesUser.Ok(u.Session.Get("modules/versaChat/chatroomstatus.aspx")).Body)
                ' the users signed in to chat, the user among them; his rooms: none yet
                Using wc As New Net.WebClient
                    Assert.Contains(u.UserID.ToString, wc.DownloadString(strApi & "GetCurrentActiveUsers").Split(","c))
                    Dim xRooms = XDocument.Parse(wc.DownloadString(strApi & "GetCurrentChatRooms/" & Web.HttpUtility.UrlEncode(u.Username & "@localhost") & "/"))
                    Assert.Equal("versaChatRoom", xRooms.Root.Name.LocalName)
                    Assert.Empty(xRooms.Root.Elements())
                    BelroLorFixture.Scalar("DELETE FROM tbl_ChatAvailableUsers WHERE UserID = @p0", u.UserID)
                    Assert.DoesNotContain(u.UserID.ToString, wc.DownloadString(strApi & "GetCurrentActiveUsers").Split(","c))
                End Using
            Finally
                BelroLorFixture.Scalar("DELETE FROM tbl_ChatAvailableUsers WHERE UserID = @p0", u.UserID)
                Process.Start("bash", """" & strChat & """ stop").WaitForExit()
            End Try
            Dim r = u.Session.Get("ChatRoom.aspx")
            Assert.True(r.Status = 302, "ChatRoom.aspx " & r.Status & ": " & r.Body)
            Assert.EndsWith("LicenseRestriction.aspx?moduleid=17", r.Location)
        End Using
    End Sub
End Class
