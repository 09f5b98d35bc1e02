''' <summary>
''' A queue security profile (tbl_SecurityProfiles): what a queue member may do in the queue. A user's profile
''' for a queue is the SecProfileID of his tbl_QueueUsers row.
''' </summary>
Public Class SecurityProfile

    ''' <summary>
    ''' Connection string for every query this class runs. Set it before calling Get_Profile,
    ''' Set_Profile or Get_UserSecurityProfile.
    ''' </summary>
    Private _strConnectionString As String = ""
    ''' <summary>
    ''' Profile id used by Get_Profile and Set_Profile. It comes from the SecProfileID setter, or
    ''' Get_UserSecurityProfile replaces it, setting 0 when the user is not a queue member.
    ''' </summary>
    Private _intSecProfileID As Integer = 0
    ''' <summary>
    ''' Each right mirrors a column of tbl_SecurityProfiles. Get_Profile overwrites all seven, the
    ''' properties change them in memory only, and Set_Profile writes them back.
    ''' </summary>
    Private _blnManageCalls As Boolean = False
    Private _blnManageProblems As Boolean = False
    Private _blnManageChangeRequests As Boolean = False
    Private _blnManageKnowledgeBase As Boolean = False
    Private _blnManageHotNews As Boolean = False
    Private _blnManageEvents As Boolean = False
    Private _blnUnlockCalls As Boolean = False

    Public WriteOnly Property ConnectionString() As String
        Set(ByVal value As String)
            _strConnectionString = value
        End Set
    End Property

    Public WriteOnly Property SecProfileID() As Integer
        Set(ByVal value As Integer)
            _intSecProfileID = value
        End Set
    End Property

    ''' <summary>Reads the profile SecProfileID; the rights stay False when there is no such profile.</summary>
    Public Sub Get_Profile()
        ' Reset first, so that when no row matches, rights loaded earlier on the same object do
        ' not survive into the new result.
        _blnManageCalls = False
        _blnManageProblems = False
        _blnManageChangeRequests = False
        _blnManageKnowledgeBase = False
        _blnManageHotNews = False
        _blnManageEvents = False
        _blnUnlockCalls = False

        Dim objDB As New SqlDatabase(_strConnectionString)
        Dim objCommand As DbCommand = objDB.GetSqlStringCommand("SELECT ManageCalls, ManageProblems, ManageChangeRequests, ManageKnowledgeBase, ManageHotNews, ManageEvents, UnlockCalls FROM tbl_SecurityProfiles WHERE SecProfileID = @SecProfileID")
        objDB.AddInParameter(objCommand, "@SecProfileID", DbType.Int32, _intSecProfileID)
        Using objReader As IDataReader = objDB.ExecuteReader(objCommand)
            ' Only the first matching row is read.
            If objReader.Read Then
                ' Flag turns NULL into False and any nonzero number into True, so a stored 2 also
                ' grants the right.
                _blnManageCalls = Flag(objReader("ManageCalls"))
                _blnManageProblems = Flag(objReader("ManageProblems"))
                _blnManageChangeRequests = Flag(objReader("ManageChangeRequests"))
                _blnManageKnowledgeBase = Flag(objReader("ManageKnowledgeBase"))
                _blnManageHotNews = Flag(objReader("ManageHotNews"))
                _blnManageEvents = Flag(objReader("ManageEvents"))
                _blnUnlockCalls = Flag(objReader("UnlockCalls"))
            End If
        End Using
        objCommand.Dispose()
    End Sub

    ''' <summary>Writes the rights of profile SecProfileID.</summary>
    Public Sub Set_Profile()
        ' All seven columns are written from the current fields, so load the profile or set every
        ' property first; any right left unset goes out as 0.
        Dim objDB As New SqlDatabase(_strConnectionString)
        Dim objCommand As DbCommand = objDB.GetSqlStringCommand("UPDATE tbl_SecurityProfiles SET ManageCalls = @ManageCalls, ManageProblems = @ManageProblems, ManageChangeRequests = @ManageChangeRequests, " & _
            "ManageKnowledgeBase = @ManageKnowledgeBase, ManageHotNews = @ManageHotNews, ManageEvents = @ManageEvents, UnlockCalls = @UnlockCalls WHERE SecProfileID = @SecProfileID")
        ' Booleans are sent as Int32 1 or 0, the same form Flag reads back.
        objDB.AddInParameter(objCommand, "@ManageCalls", DbType.Int32, If(_blnManageCalls, 1, 0))
        objDB.AddInParameter(objCommand, "@ManageProblems", DbType.Int32, If(_blnManageProblems, 1, 0))
        objDB.AddInParameter(objCommand, "@ManageChangeRequests", DbType.Int32, If(_blnManageChangeRequests, 1, 0))
        objDB.AddInParameter(objCommand, "@ManageKnowledgeBase", DbType.Int32, If(_blnManageKnowledgeBase, 1, 0))
        objDB.AddInParameter(objCommand, "@ManageHotNews", DbType.Int32, If(_blnManageHotNews, 1, 0))
        objDB.AddInParameter(objCommand, "@ManageEvents", DbType.Int32, If(_blnManageEvents, 1, 0))
        objDB.AddInParameter(objCommand, "@UnlockCalls", DbType.Int32, If(_blnUnlockCalls, 1, 0))
        objDB.AddInParameter(objCommand, "@SecProfileID", DbType.Int32, _intSecProfileID)
        ' If no row has this SecProfileID, the update changes nothing and raises no error; no row
        ' is inserted.
        objDB.ExecuteNonQuery(objCommand)
        objCommand.Dispose()
    End Sub

    ''' <summary>
    ''' Reads the profile the user has in the queue. False (and no rights) when he is no member of it.
    ''' </summary>
    Public Function Get_UserSecurityProfile(ByVal intUserID As Integer, ByVal intQueueID As Integer) As Boolean
        Dim blnFound As Boolean = False
        Dim objDB As New SqlDatabase(_strConnectionString)
        Dim objCommand As DbCommand = objDB.GetSqlStringCommand("SELECT SecProfileID FROM tbl_QueueUsers WHERE UserID = @UserID AND QueueID = @QueueID")
        objDB.AddInParameter(objCommand, "@UserID", DbType.Int32, intUserID)
        objDB.AddInParameter(objCommand, "@QueueID", DbType.Int32, intQueueID)
        Using objReader As IDataReader = objDB.ExecuteReader(objCommand)
            ' A membership row whose SecProfileID is NULL counts the same as no membership.
            If objReader.Read AndAlso Not IsDBNull(objReader("SecProfileID")) Then
                _intSecProfileID = CInt(objReader("SecProfileID"))
                blnFound = True
            End If
        End Using
        objCommand.Dispose()
        ' Without this, the id from an earlier call would stay in place; with it, the rights come
        ' from a profile row with id 0, if one exists.
        If Not blnFound Then _intSecProfileID = 0
        ' Called on both paths, so the rights on this object always match the id just resolved.
        Get_Profile()
        Return blnFound
    End Function

    ''' <summary>
    ''' Shared helper for Get_Profile. It maps DBNull to False and compares everything else as an
    ''' integer, so a value that cannot convert with CInt throws.
    ''' </summary>
    Private Shared Function Flag(ByVal objValue As Object) As Boolean
        If IsDBNull(objValue) Then Return False
        Return CInt(objValue) <> 0
    End Function

    ''' <summary>
    ''' The setters affect only this object until Set_Profile runs.
    ''' </summary>
    Public Property ManageCalls() As Boolean
        Get
            Return _blnManageCalls
        End Get
        Set(ByVal value As Boolean)
            _blnManageCalls = value
        End Set
    End Property

    Public Property ManageProblems() As Boolean
        Get
            Return _blnManageProblems
        End Get
        Set(ByVal value As Boolean)
            _blnManageProblems = value
        End Set
    End Property

    Public Property ManageChangeRequests() As Boolean
        Get
            Return _blnManageChangeRequests
        End Get
        Set(ByVal value As Boolean)
            _blnManageChangeRequests = value
        End Set
    End Property

    Public Property ManageKnowledgeBase() As Boolean
        Get
            Return _blnManageKnowledgeBase
        End Get
        Set(ByVal value As Boolean)
            _blnManageKnowledgeBase = value
        End Set
    End Property

    Public Property ManageHotNews() As Boolean
        Get
            Return _blnManageHotNews
        End Get
        Set(ByVal value As Boolean)
            _blnManageHotNews = value
        End Set
    End Property

    Public Property ManageEvents() As Boolean
        Get
            Return _blnManageEvents
        End Get
        Set(ByVal value As Boolean)
            _blnManageEvents = value
        End Set
    End Property

    Public Property UnlockCalls() As Boolean
        Get
            Return _blnUnlockCalls
        End Get
        Set(ByVal value As Boolean)
            _blnUnlockCalls = value
        End Set
    End Property

End Class
