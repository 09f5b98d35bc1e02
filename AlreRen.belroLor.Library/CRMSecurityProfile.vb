''' <summary>
''' A CRM security profile (tbl_VCRMSecurityProfiles, in the CRM database the caller connects to). Users belong to
''' profiles (tbl_VCRMUserSecurityProfiles) and records are owned by profiles (tbl_VCRMRecordSecurity: ParentTypeID,
''' ParentID, SecProfileID). After UserInSecurityGroup the rights are those of the user's profiles among the given
''' ones; after Get_Profile those of profile SecProfileID.
''' </summary>
Public Class CRMSecurityProfile

    Private _strConnectionString As String = ""
    Private _intSecProfileID As Integer = 0
    Private _intUserID As Integer = 0
    Private _strProfileName As String = ""
    Private _blnCanEditContracts As Boolean = False
    Private _blnCanEditNotes As Boolean = False
    Private _blnCanEditPrivate As Boolean = False
    Private _blnCanEditRecords As Boolean = False
    Private _blnCanManageDocuments As Boolean = False
    Private _blnCanManageFunctions As Boolean = False
    Private _blnCanViewContracts As Boolean = False
    Private _blnCanViewCorrespondence As Boolean = False
    Private _blnCanViewPrivate As Boolean = False
    Private _blnCanViewRecords As Boolean = False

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

    Public Property UserID() As Integer
        Get
            Return _intUserID
        End Get
        Set(ByVal value As Integer)
            _intUserID = value
        End Set
    End Property

    Public ReadOnly Property ProfileName() As String
        Get
            Return _strProfileName
        End Get
    End Property

    Public Property CanEditContracts() As Boolean
        Get
            Return _blnCanEditContracts
        End Get
        Set(ByVal value As Boolean)
            _blnCanEditContracts = value
        End Set
    End Property

    Public Property CanEditNotes() As Boolean
        Get
            Return _blnCanEditNotes
        End Get
        Set(ByVal value As Boolean)
            _blnCanEditNotes = value
        End Set
    End Property

    Public Property CanEditPrivate() As Boolean
        Get
            Return _blnCanEditPrivate
        End Get
        Set(ByVal value As Boolean)
            _blnCanEditPrivate = value
        End Set
    End Property

    Public Property CanEditRecords() As Boolean
        Get
            Return _blnCanEditRecords
        End Get
        Set(ByVal value As Boolean)
            _blnCanEditRecords = value
        End Set
    End Property

    Public Property CanManageDocuments() As Boolean
        Get
            Return _blnCanManageDocuments
        End Get
        Set(ByVal value As Boolean)
            _blnCanManageDocuments = value
        End Set
    End Property

    Public Property CanManageFunctions() As Boolean
        Get
            Return _blnCanManageFunctions
        End Get
        Set(ByVal value As Boolean)
            _blnCanManageFunctions = value
        End Set
    End Property

    Public Property CanViewContracts() As Boolean
        Get
            Return _blnCanViewContracts
        End Get
        Set(ByVal value As Boolean)
            _blnCanViewContracts = value
        End Set
    End Property

    Public Property CanViewCorrespondence() As Boolean
        Get
            Return _blnCanViewCorrespondence
        End Get
        Set(ByVal value As Boolean)
            _blnCanViewCorrespondence = value
        End Set
    End Property

    Public Property CanViewPrivate() As Boolean
        Get
            Return _blnCanViewPrivate
        End Get
        Set(ByVal value As Boolean)
            _blnCanViewPrivate = value
        End Set
    End Property

    Public Property CanViewRecords() As Boolean
        Get
            Return _blnCanViewRecords
        End Get
        Set(ByVal value As Boolean)
            _blnCanViewRecords = value
        End Set
    End Property

    ''' <summary>Reads profile SecProfileID (name and rights).</summary>
    Public Sub Get_Profile()
        ClearRights()
        _strProfileName = ""
        Dim objDB As New SqlDatabase(_strConnectionString)
        Dim objCommand As DbCommand = objDB.GetSqlStringCommand("SELECT ProfileName, CanEditContracts, CanEditNotes, CanEditPrivate, CanEditRecords, CanManageDocuments, CanManageFunctions, CanViewContracts, CanViewCorrespondence, CanViewPrivate, CanViewRecords FROM tbl_VCRMSecurityProfiles WHERE SecProfileID = @SecProfileID")
        objDB.AddInParameter(objCommand, "@SecProfileID", DbType.Int32, _intSecProfileID)
        Using objReader As IDataReader = objDB.ExecuteReader(objCommand)
            If objReader.Read Then
                If Not IsDBNull(objReader("ProfileName")) Then _strProfileName = CStr(objReader("ProfileName"))
                _blnCanEditContracts = _blnCanEditContracts Or Flag(objReader("CanEditContracts"))
                _blnCanEditNotes = _blnCanEditNotes Or Flag(objReader("CanEditNotes"))
                _blnCanEditPrivate = _blnCanEditPrivate Or Flag(objReader("CanEditPrivate"))
                _blnCanEditRecords = _blnCanEditRecords Or Flag(objReader("CanEditRecords"))
                _blnCanManageDocuments = _blnCanManageDocuments Or Flag(objReader("CanManageDocuments"))
                _blnCanManageFunctions = _blnCanManageFunctions Or Flag(objReader("CanManageFunctions"))
                _blnCanViewContracts = _blnCanViewContracts Or Flag(objReader("CanViewContracts"))
                _blnCanViewCorrespondence = _blnCanViewCorrespondence Or Flag(objReader("CanViewCorrespondence"))
                _blnCanViewPrivate = _blnCanViewPrivate Or Flag(objReader("CanViewPrivate"))
                _blnCanViewRecords = _blnCanViewRecords Or Flag(objReader("CanViewRecords"))
            End If
        End Using
        objCommand.Dispose()
    End Sub

    ''' <summary>Writes the rights of profile SecProfileID.</summary>
    Public Sub Set_Profile()
        Dim objDB As New SqlDatabase(_strConnectionString)
        Dim objCommand As DbCommand = objDB.GetSqlStringCommand("UPDATE tbl_VCRMSecurityProfiles SET CanEditContracts = @CanEditContracts, CanEditNotes = @CanEditNotes, CanEditPrivate = @CanEditPrivate, CanEditRecords = @CanEditRecords, CanManageDocuments = @CanManageDocuments, CanManageFunctions = @CanManageFunctions, CanViewContracts = @CanViewContracts, CanViewCorrespondence = @CanViewCorrespondence, CanViewPrivate = @CanViewPrivate, CanViewRecords = @CanViewRecords WHERE SecProfileID = @SecProfileID")
        objDB.AddInParameter(objCommand, "@CanEditContracts", DbType.Boolean, _blnCanEditContracts)
        objDB.AddInParameter(objCommand, "@CanEditNotes", DbType.Boolean, _blnCanEditNotes)
        objDB.AddInParameter(objCommand, "@CanEditPrivate", DbType.Boolean, _blnCanEditPrivate)
        objDB.AddInParameter(objCommand, "@CanEditRecords", DbType.Boolean, _blnCanEditRecords)
        objDB.AddInParameter(objCommand, "@CanManageDocuments", DbType.Boolean, _blnCanManageDocuments)
        objDB.AddInParameter(objCommand, "@CanManageFunctions", DbType.Boolean, _blnCanManageFunctions)
        objDB.AddInParameter(objCommand, "@CanViewContracts", DbType.Boolean, _blnCanViewContracts)
        objDB.AddInParameter(objCommand, "@CanViewCorrespondence", DbType.Boolean, _blnCanViewCorrespondence)
        objDB.AddInParameter(objCommand, "@CanViewPrivate", DbType.Boolean, _blnCanViewPrivate)
        objDB.AddInParameter(objCommand, "@CanViewRecords", DbType.Boolean, _blnCanViewRecords)
        objDB.AddInParameter(objCommand, "@SecProfileID", DbType.Int32, _intSecProfileID)
        objDB.ExecuteNonQuery(objCommand)
        objCommand.Dispose()
    End Sub

    ''' <summary>The profiles owning a record, as a comma list of SecProfileIDs ("" when none).</summary>
    Public Function GetCRMRecordSecurityProfiles(ByVal intParentTypeID As Integer, ByVal objParentID As Object) As String
        Dim colIDs As New List(Of String)
        Dim objDB As New SqlDatabase(_strConnectionString)
        Dim objCommand As DbCommand = objDB.GetSqlStringCommand("SELECT SecProfileID FROM tbl_VCRMRecordSecurity WHERE ParentTypeID = @ParentTypeID AND ParentID = @ParentID ORDER BY SecProfileID")
        objDB.AddInParameter(objCommand, "@ParentTypeID", DbType.Int32, intParentTypeID)
        objDB.AddInParameter(objCommand, "@ParentID", DbType.Guid, ToGuid(objParentID))
        Using objReader As IDataReader = objDB.ExecuteReader(objCommand)
            While objReader.Read
                If Not IsDBNull(objReader("SecProfileID")) Then colIDs.Add(CInt(objReader("SecProfileID")).ToString)
            End While
        End Using
        objCommand.Dispose()
        Return String.Join(",", colIDs.ToArray)
    End Function

    ''' <summary>Makes the profiles in objSecProfileIDs (one id or a comma list) the owners of the record.</summary>
    Public Sub SetCRMRecordSecurityProfile(ByVal intParentTypeID As Integer, ByVal objParentID As Object, ByVal objSecProfileIDs As Object)
        Dim guidParentID As Guid = ToGuid(objParentID)
        Dim objDB As New SqlDatabase(_strConnectionString)
        Dim objCommand As DbCommand = objDB.GetSqlStringCommand("DELETE FROM tbl_VCRMRecordSecurity WHERE ParentTypeID = @ParentTypeID AND ParentID = @ParentID")
        objDB.AddInParameter(objCommand, "@ParentTypeID", DbType.Int32, intParentTypeID)
        objDB.AddInParameter(objCommand, "@ParentID", DbType.Guid, guidParentID)
        objDB.ExecuteNonQuery(objCommand)
        objCommand.Dispose()
        For Each intID As Integer In IDList(objSecProfileIDs)
            objCommand = objDB.GetSqlStringCommand("INSERT INTO tbl_VCRMRecordSecurity (ParentTypeID, ParentID, SecProfileID) VALUES (@ParentTypeID, @ParentID, @SecProfileID)")
            objDB.AddInParameter(objCommand, "@ParentTypeID", DbType.Int32, intParentTypeID)
            objDB.AddInParameter(objCommand, "@ParentID", DbType.Guid, guidParentID)
            objDB.AddInParameter(objCommand, "@SecProfileID", DbType.Int32, intID)
            objDB.ExecuteNonQuery(objCommand)
            objCommand.Dispose()
        Next
    End Sub

    ''' <summary>The profiles UserID belongs to, as a comma list ("" when none).</summary>
    Public Function UserHasSecurityGroup() As String
        Return String.Join(",", UserProfiles().ConvertAll(Function(i As Integer) i.ToString).ToArray)
    End Function

    ''' <summary>
    ''' True when UserID belongs to one of the profiles in objSecProfileIDs (one id or a comma list); the rights
    ''' are then those of these profiles of his together.
    ''' </summary>
    Public Function UserInSecurityGroup(ByVal objSecProfileIDs As Object) As Boolean
        Dim colUserProfiles As List(Of Integer) = UserProfiles()
        Dim blnMember As Boolean = False
        ClearRights()
        For Each intID As Integer In IDList(objSecProfileIDs)
            If colUserProfiles.Contains(intID) Then
                blnMember = True
                AddRights(intID)
            End If
        Next
        Return blnMember
    End Function

    Private Function UserProfiles() As List(Of Integer)
        Dim colIDs As New List(Of Integer)
        Dim objDB As New SqlDatabase(_strConnectionString)
        Dim objCommand As DbCommand = objDB.GetSqlStringCommand("SELECT SecProfileID FROM tbl_VCRMUserSecurityProfiles WHERE UserID = @UserID ORDER BY SecProfileID")
        objDB.AddInParameter(objCommand, "@UserID", DbType.Int32, _intUserID)
        Using objReader As IDataReader = objDB.ExecuteReader(objCommand)
            While objReader.Read
                If Not IsDBNull(objReader("SecProfileID")) AndAlso Not colIDs.Contains(CInt(objReader("SecProfileID"))) Then colIDs.Add(CInt(objReader("SecProfileID")))
            End While
        End Using
        objCommand.Dispose()
        Return colIDs
    End Function

    Private Sub AddRights(ByVal intSecProfileID As Integer)
        Dim objDB As New SqlDatabase(_strConnectionString)
        Dim objCommand As DbCommand = objDB.GetSqlStringCommand("SELECT ProfileName, CanEditContracts, CanEditNotes, CanEditPrivate, CanEditRecords, CanManageDocuments, CanManageFunctions, CanViewContracts, CanViewCorrespondence, CanViewPrivate, CanViewRecords FROM tbl_VCRMSecurityProfiles WHERE SecProfileID = @SecProfileID")
        objDB.AddInParameter(objCommand, "@SecProfileID", DbType.Int32, intSecProfileID)
        Using objReader As IDataReader = objDB.ExecuteReader(objCommand)
            If objReader.Read Then
                If _strProfileName = "" AndAlso Not IsDBNull(objReader("ProfileName")) Then _strProfileName = CStr(objReader("ProfileName"))
                _blnCanEditContracts = _blnCanEditContracts Or Flag(objReader("CanEditContracts"))
                _blnCanEditNotes = _blnCanEditNotes Or Flag(objReader("CanEditNotes"))
                _blnCanEditPrivate = _blnCanEditPrivate Or Flag(objReader("CanEditPrivate"))
                _blnCanEditRecords = _blnCanEditRecords Or Flag(objReader("CanEditRecords"))
                _blnCanManageDocuments = _blnCanManageDocuments Or Flag(objReader("CanManageDocuments"))
                _blnCanManageFunctions = _blnCanManageFunctions Or Flag(objReader("CanManageFunctions"))
                _blnCanViewContracts = _blnCanViewContracts Or Flag(objReader("CanViewContracts"))
                _blnCanViewCorrespondence = _blnCanViewCorrespondence Or Flag(objReader("CanViewCorrespondence"))
                _blnCanViewPrivate = _blnCanViewPrivate Or Flag(objReader("CanViewPrivate"))
                _blnCanViewRecords = _blnCanViewRecords Or Flag(objReader("CanViewRecords"))
            End If
        End Using
        objCommand.Dispose()
    End Sub

    Private Sub ClearRights()
        _blnCanEditContracts = False
        _blnCanEditNotes = False
        _blnCanEditPrivate = False
        _blnCanEditRecords = False
        _blnCanManageDocuments = False
        _blnCanManageFunctions = False
        _blnCanViewContracts = False
        _blnCanViewCorrespondence = False
        _blnCanViewPrivate = False
        _blnCanViewRecords = False
    End Sub

    Private Shared Function IDList(ByVal objIDs As Object) As List(Of Integer)
        Dim colIDs As New List(Of Integer)
        If objIDs Is Nothing OrElse IsDBNull(objIDs) Then Return colIDs
        For Each strID As String In CStr(objIDs).Split(","c)
            If IsNumeric(strID.Trim) Then colIDs.Add(CInt(strID.Trim))
        Next
        Return colIDs
    End Function

    Private Shared Function ToGuid(ByVal objID As Object) As Guid
        If TypeOf objID Is Guid Then Return CType(objID, Guid)
        Return New Guid(CStr(objID))
    End Function

    Private Shared Function Flag(ByVal objValue As Object) As Boolean
        If IsDBNull(objValue) Then Return False
        Return CBool(objValue)
    End Function

End Class
