Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Namespace Global.versaChatLibrary

    ''' <summary>
    ''' The system users who are available for chat (tbl_ChatAvailableUsers in the chat database, which
    ''' falls back to the main one): a user registers with the number of chats he takes at once and is
    ''' removed again when he logs out of chat or of belroLor. CurrentChatCount is the number of chats the
    ''' chat server has the user in, MaxChatRooms the most he takes; both are read for the user last
    ''' registered or looked up through this object.
    ''' </summary>
    Public Class ChatAvailableUsers

        Private strConnect As String
        Private intMaxChatRooms As Integer = 1
        Private intCurrentChatCount As Integer = 0

        Public Sub New(ByVal ConnectionString As String)
            strConnect = ConnectionString
        End Sub

        Public ReadOnly Property MaxChatRooms() As Integer
            Get
                Return intMaxChatRooms
            End Get
        End Property

        Public ReadOnly Property CurrentChatCount() As Integer
            Get
                Return intCurrentChatCount
            End Get
        End Property

        Public Sub RegisterAvailableUser(ByVal UserID As Integer, ByVal MaxChatRooms As String)
            Dim intMax As Integer = 1
            If IsNumeric(MaxChatRooms) Then intMax = CInt(MaxChatRooms)

            Dim oDB As New SqlDatabase(strConnect)
            Dim oCmd As Common.DbCommand = oDB.GetSqlStringCommand( _
                "IF EXISTS (SELECT UserID FROM tbl_ChatAvailableUsers WHERE UserID = @UserID) " & _
                "UPDATE tbl_ChatAvailableUsers SET MaxChatRooms = @MaxChatRooms, DateRegistered = GETDATE() WHERE UserID = @UserID " & _
                "ELSE INSERT INTO tbl_ChatAvailableUsers (UserID, MaxChatRooms, CurrentChatCount, DateRegistered) VALUES (@UserID, @MaxChatRooms, 0, GETDATE())")
            oDB.AddInParameter(oCmd, "@UserID", DbType.Int32, UserID)
            oDB.AddInParameter(oCmd, "@MaxChatRooms", DbType.Int32, intMax)
            oDB.ExecuteNonQuery(oCmd)

            IsUserRegistered(UserID)
        End Sub

        Public Function IsUserRegistered(ByVal UserID As Integer) As Boolean
            Dim blnRegistered As Boolean = False
            Dim oDB As New SqlDatabase(strConnect)
            Dim oCmd As Common.DbCommand = oDB.GetSqlStringCommand("SELECT MaxChatRooms, CurrentChatCount FROM tbl_ChatAvailableUsers WHERE UserID = @UserID")
            oDB.AddInParameter(oCmd, "@UserID", DbType.Int32, UserID)
            Using drUser As IDataReader = oDB.ExecuteReader(oCmd)
                If drUser.Read Then
                    blnRegistered = True
                    If Not IsDBNull(drUser("MaxChatRooms")) Then intMaxChatRooms = CInt(drUser("MaxChatRooms"))
                    If Not IsDBNull(drUser("CurrentChatCount")) Then intCurrentChatCount = CInt(drUser("CurrentChatCount"))
                End If
            End Using
            Return blnRegistered
        End Function

        Public Sub LogoutSystemUser(ByVal UserID As Integer)
            Dim oDB As New SqlDatabase(strConnect)
            Dim oCmd As Common.DbCommand = oDB.GetSqlStringCommand("DELETE FROM tbl_ChatAvailableUsers WHERE UserID = @UserID")
            oDB.AddInParameter(oCmd, "@UserID", DbType.Int32, UserID)
            oDB.ExecuteNonQuery(oCmd)
            intCurrentChatCount = 0
        End Sub

    End Class

End Namespace
