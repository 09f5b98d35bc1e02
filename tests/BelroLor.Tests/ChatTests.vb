' 009's chat availability (versaChatLibrary.ChatAvailableUsers, as ChatRoom.aspx, Global.asax and
' user_service.asmx use it) against tbl_ChatAvailableUsers in the SQL Server stand-in.
<Collection("WebDatabase")>
Public Class ChatAvailableUsersTests

    <Fact>
    Public Sub RegisterAvailableUser_MakesTheUserAvailableWithHisNumberOfChats_LogoutRemovesHim()
        Dim oChat As New versaChatLibrary.ChatAvailableUsers(WebDatabase.ConnectionString)
        ' The chat limit is passed as a string, but the assertions expect it back as the integer
        ' 3, with no chats counted yet.
        oChat.RegisterAvailableUser(601, "3")
        Assert.Equal(3, oChat.MaxChatRooms)
        Assert.Equal(0, oChat.CurrentChatCount)

        ' the chat service counts the chats the user is in
        WebDatabase.Scalar("UPDATE tbl_ChatAvailableUsers SET CurrentChatCount = 2 WHERE UserID = 601")
        ' A fresh instance reads the stored row, so it must see the CurrentChatCount written
        ' directly by the UPDATE, not a value held in oChat.
        Dim oLookup As New versaChatLibrary.ChatAvailableUsers(WebDatabase.ConnectionString)
        Assert.True(oLookup.IsUserRegistered(601))
        Assert.Equal(3, oLookup.MaxChatRooms)
        Assert.Equal(2, oLookup.CurrentChatCount)

        oLookup.LogoutSystemUser(601)
        Assert.False(New versaChatLibrary.ChatAvailableUsers(WebDatabase.ConnectionString).IsUserRegistered(601))
    End Sub

    <Fact>
    Public Sub RegisterAvailableUser_AgainChangesTheNumberOfChatsOfTheOneRow()
        Dim oChat As New versaChatLibrary.ChatAvailableUsers(WebDatabase.ConnectionString)
        oChat.RegisterAvailableUser(602, "1")
        ' Registering the same user again must keep one row and replace its limit: 1 then 4 leaves
        ' MaxChatRooms at 4 and a row count of 1.
        oChat.RegisterAvailableUser(602, "4")

        Assert.Equal(4, oChat.MaxChatRooms)
        Assert.Equal(1, CInt(WebDatabase.Scalar("SELECT COUNT(*) FROM tbl_ChatAvailableUsers WHERE UserID = 602")))
    End Sub

End Class
