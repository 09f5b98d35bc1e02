''' <summary>
''' The client logged on to the self-service portal (010), kept in the session as SYSTEM_USER:
''' who the client is, the e-mail address calls are matched by, an alias address and whether the
''' client may edit the portal profile.
''' </summary>
<Serializable()>
Public Class ClientDetails

    Public Property ConnectionString As String = ""
    Public Property Username As String = ""
    Public Property Email As String = ""
    Public Property AliasEmail As String = ""
    Public Property CanManageProfile As Boolean

End Class
