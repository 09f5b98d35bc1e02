Imports AlreRen.belroLor.Library

''' <summary>
''' The portal's page checks: is a client logged on (a ClientDetails in the session as
''' SYSTEM_USER), may this client see a change request, and is a call's queue one the portal
''' shows (AllowedQueues).
''' </summary>
Public Class ClientSecurityCheck

    Public Property ConnectionString As String = ""

    ''' <summary>True when the session holds a logged-on client.</summary>
    Public Function RunCheck() As Boolean
        Dim ctx As HttpContext = HttpContext.Current
        If ctx Is Nothing OrElse ctx.Session Is Nothing Then Return False
        Return TypeOf ctx.Session("SYSTEM_USER") Is ClientDetails
    End Function

    ''' <summary>
    ''' True when the client (by e-mail or alias e-mail) requested the change request, is its
    ''' secondary requestor or is one of its approvers.
    ''' </summary>
    Public Function CheckChangeRequest(ByVal ChangeRequestID As Integer, ByVal Email As String, ByVal AliasEmail As String) As Boolean
        If Trim(Email) = "" AndAlso Trim(AliasEmail) = "" Then Return False
        Using cn As New SqlConnection(ConnectionString)
            cn.Open()
            Using cmd As New SqlCommand("SELECT ChangeRequestID FROM tbl_ChangeRequests WHERE ChangeRequestID = @ChangeRequestID AND " &
                    "(Email IN (@Email, @AliasEmail) OR ReqEmail IN (@Email, @AliasEmail) OR ChangeRequestID IN " &
                    "(SELECT ChangeRequestID FROM tbl_ChangeRequestApprovalLog WHERE Email IN (@Email, @AliasEmail)))", cn)
                cmd.Parameters.Add("@ChangeRequestID", SqlDbType.Int).Value = ChangeRequestID
                cmd.Parameters.Add("@Email", SqlDbType.NVarChar).Value = If(Trim(Email) = "", CObj(DBNull.Value), Trim(Email))
                cmd.Parameters.Add("@AliasEmail", SqlDbType.NVarChar).Value = If(Trim(AliasEmail) = "", CObj(DBNull.Value), Trim(AliasEmail))
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    Return dr.Read()
                End Using
            End Using
        End Using
    End Function

    ''' <summary>True when QueueID is in the comma-separated AllowedQueues list.</summary>
    Public Function CheckAllowedQueues(ByVal AllowedQueues As String, ByVal QueueID As Integer) As Boolean
        For Each strQueue As String In Split(AllowedQueues, ",")
            If IsNumeric(Trim(strQueue)) AndAlso CInt(Trim(strQueue)) = QueueID Then Return True
        Next
        Return False
    End Function

End Class
