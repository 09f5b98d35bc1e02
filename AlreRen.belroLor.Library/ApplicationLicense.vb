''' <summary>Licence types as the licence key carries them.</summary>
Public Enum LicenseType
    Full = 1
    Volume = 2
    Free = 3
    Demo = 4
    Community = 5
End Enum

''' <summary>Module ids as ApplicationLicense.CheckModule takes them (from 012 obnoTia).</summary>
Public Enum VersaModuleType
    SystemEscalations = 15
End Enum

Namespace License
    ''' <summary>Module ids as ApplicationLicense.CheckModule takes them.</summary>
    Public Enum [Module]
        Tasks = 6
    End Enum
End Namespace

''' <summary>
''' The suite's licence. The key is stored in tbl_ApplicationSettings (Name LicenseKey, Value1) with its
''' activation key (Name ActivationKey) and is checked the suite's way (as versamenu.vb checks the menu's
''' key): utils1.SimpleEncryptDecrypt(key, 15, 2) gives 25 characters; characters 12-15 are the marker
''' "FLIC" and characters 22-25 the utils1.CalcCheckSum of the first 21. The other characters carry the
''' licence: 1-2 type (hex), 3-5 users (hex, FFF = 4095 = unlimited), 6-7 queues (hex, FF = 255 =
''' unlimited), 8 portals (hex, F = 15 = unlimited), 9-10 licence days in tens (hex, FF = 2550 = never
''' expires), 11 the application's major version (base 36), 16-17 agent assets in tens (hex, FF = 2550 =
''' unlimited), 18-21 the licensed modules (base 36, bit n-1 for module n).
''' The activation key decodes the same way to the activation date (1-8, yyyyMMdd), the marker "FACT"
''' (9-12), characters 22-25 and 1-5 of the decoded licence key (13-16, 17-21) and its own check sum (22-25).
''' No key is made here and none is taken without these checks: without a valid key CheckLicenseKey is
''' False and every module is refused.
''' </summary>
Public Class ApplicationLicense

    ''' <summary>Module ids (see CheckModule), by the names the pages use.</summary>
    Public Enum BELROLOR_MODULES
        SCHEDULING = 3
        ASSETS = 5
        TASKS = 6
        KNOWLEDGEBASE = 8
        VERSATRAK = 10
        VERSASHEET = 11
        PROBLEMS = 12
        CHANGEREQUESTS = 13
        TIMESHEETS = 16
        VERSACHAT = 17
    End Enum

    Public Enum Modules
        KnowledgeBase = 8
    End Enum

    Public Enum ModuleType
        Routing = 14
    End Enum

    Public Enum Product
        VERSAtrak_PRO = 10
    End Enum

    Public Enum ProductModules
        FormBuilder = 9
    End Enum

    Private Const LICENSE_MARKER As String = "FLIC"
    Private Const ACTIVATION_MARKER As String = "FACT"
    Private Const KEY_SHIFT As Integer = 15

    Private _strConnectionString As String = ""
    Private _strLicenseKey As String = ""
    Private _strActivationKey As String = ""
    Private _strLicenseKeyError As String = ""
    Private _strDecodedKey As String = ""
    Private _blnValidKey As Boolean = False
    Private _intLicenseTypeID As Integer = 0
    Private _intMaxUsers As Integer = 0
    Private _intMaxQueues As Integer = 0
    Private _intMaxPortals As Integer = 0
    Private _intNumDaysUntilExpiry As Integer = 0
    Private _intLicenseVersion As Integer = 0
    Private _intNumAgentAssets As Integer = 0
    Private _intModules As Integer = 0
    Private _blnValidActivation As Boolean = False
    Private _datActivationDate As Date = Date.MinValue

    Public WriteOnly Property ConnectionString() As String
        Set(ByVal value As String)
            _strConnectionString = value
        End Set
    End Property

#Region "Keys"

    ''' <summary>
    ''' Reads the stored licence and activation keys. True when a licence key is stored; a database error
    ''' gives False with the message in LicenseKeyError.
    ''' </summary>
    Public Function GetLicenseKey() As Boolean
        _strLicenseKeyError = ""
        Try
            _strLicenseKey = ReadSetting("LicenseKey")
            _strActivationKey = ReadSetting("ActivationKey")
        Catch ex As Exception
            _strLicenseKeyError = "The licence key could not be read: " & ex.Message
            Return False
        End Try
        Return _strLicenseKey <> ""
    End Function

    Private Function ReadSetting(ByVal strName As String) As String
        Dim strValue As String = ""
        Dim objDB As New SqlDatabase(_strConnectionString)
        Dim objCommand As DbCommand = objDB.GetSqlStringCommand("SELECT Value1 FROM tbl_ApplicationSettings WHERE Name = @Name AND Status = 1")
        objDB.AddInParameter(objCommand, "@Name", DbType.String, strName)
        Using objReader As IDataReader = objDB.ExecuteReader(objCommand)
            If objReader.Read AndAlso Not IsDBNull(objReader("Value1")) Then
                strValue = CStr(objReader("Value1")).Trim
            End If
        End Using
        objCommand.Dispose()
        Return strValue
    End Function

    ''' <summary>
    ''' Checks strKey, or with "" the stored key (read first when it has not been). True only for a key that
    ''' passes every check; its values are then in the properties.
    ''' </summary>
    Public Function CheckLicenseKey(Optional ByVal strKey As String = "") As Boolean
        If strKey Is Nothing OrElse strKey = "" Then
            If _strLicenseKey = "" Then GetLicenseKey()
            strKey = _strLicenseKey
        Else
            _strLicenseKey = strKey
        End If

        ClearLicence()
        Dim strDecoded As String = DecodeKey(strKey, LICENSE_MARKER)
        If strDecoded = "" Then Return False

        Try
            _intLicenseTypeID = Convert.ToInt32(Mid(strDecoded, 1, 2), 16)
            _intMaxUsers = Convert.ToInt32(Mid(strDecoded, 3, 3), 16)
            _intMaxQueues = Convert.ToInt32(Mid(strDecoded, 6, 2), 16)
            _intMaxPortals = Convert.ToInt32(Mid(strDecoded, 8, 1), 16)
            _intNumDaysUntilExpiry = Convert.ToInt32(Mid(strDecoded, 9, 2), 16) * 10
            _intLicenseVersion = FromBase36(Mid(strDecoded, 11, 1))
            _intNumAgentAssets = Convert.ToInt32(Mid(strDecoded, 16, 2), 16) * 10
            _intModules = FromBase36(Mid(strDecoded, 18, 4))
        Catch ex As Exception
            ClearLicence()
            Return False
        End Try
        If Not [Enum].IsDefined(GetType(LicenseType), _intLicenseTypeID) Or _intLicenseVersion < 0 Or _intModules < 0 Then
            ClearLicence()
            Return False
        End If

        _strDecodedKey = strDecoded
        _blnValidKey = True
        Return True
    End Function

    ''' <summary>
    ''' Checks the activation key (strKey, or with "" the stored one) against the checked licence key and
    ''' takes the activation date from it. A licence that never expires (2550 days) needs no activation.
    ''' </summary>
    Public Function CheckActivationKey(Optional ByVal strKey As String = "") As Boolean
        _blnValidActivation = False
        _datActivationDate = Date.MinValue
        If Not _blnValidKey AndAlso Not CheckLicenseKey("") Then Return False

        If _intNumDaysUntilExpiry >= 2550 Then
            _blnValidActivation = True
            Return True
        End If

        If strKey Is Nothing OrElse strKey = "" Then
            strKey = _strActivationKey
        Else
            _strActivationKey = strKey
        End If
        Dim strDecoded As String = DecodeKey(strKey, ACTIVATION_MARKER, 9)
        If strDecoded = "" Then Return False
        If Mid(strDecoded, 13, 4) <> Mid(_strDecodedKey, 22, 4) Or Mid(strDecoded, 17, 5) <> Mid(_strDecodedKey, 1, 5) Then Return False

        Dim datActivation As Date
        If Not Date.TryParseExact(Mid(strDecoded, 1, 8), "yyyyMMdd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, datActivation) Then
            Return False
        End If
        _datActivationDate = datActivation
        _blnValidActivation = True
        Return True
    End Function

    ''' <summary>True when the licence is not valid, not activated, or its days since activation are over.</summary>
    Public Function IsKeyExpired() As Boolean
        If Not _blnValidKey AndAlso Not CheckLicenseKey("") Then Return True
        If _intNumDaysUntilExpiry >= 2550 Then Return False
        If Not _blnValidActivation AndAlso Not CheckActivationKey("") Then Return True
        Return Now > _datActivationDate.AddDays(_intNumDaysUntilExpiry)
    End Function

    ''' <summary>True when the checked licence includes module intModule.</summary>
    Public Function CheckModule(ByVal intModule As Integer) As Boolean
        If Not _blnValidKey Then Return False
        If intModule < 1 Or intModule > 20 Then Return False
        Return (_intModules And (1 << (intModule - 1))) <> 0
    End Function

    ''' <summary>
    ''' The 25 decoded characters of a key (dashes dropped, as utils1.SimpleEncryptDecrypt does) when they
    ''' carry the marker at intMarkerAt and the check sum of the first 21 in the last four; "" otherwise.
    ''' </summary>
    Private Shared Function DecodeKey(ByVal strKey As String, ByVal strMarker As String, Optional ByVal intMarkerAt As Integer = 12) As String
        If strKey Is Nothing OrElse strKey.Trim = "" Then Return ""
        Try
            Dim strPlain As String = Replace(strKey.Trim.ToUpper, "-", "")
            ' Only letters and digits can be decoded
            For Each chrKey As Char In strPlain
                If Not ((chrKey >= "A"c And chrKey <= "Z"c) Or (chrKey >= "0"c And chrKey <= "9"c)) Then Return ""
            Next
            If strPlain.Length <> 25 Then Return ""

            Dim oUtils As New utils1
            Dim strDecoded As String = oUtils.SimpleEncryptDecrypt(strPlain, KEY_SHIFT, 2)
            If strDecoded.Length <> 25 Then Return ""
            If Mid(strDecoded, intMarkerAt, 4) <> strMarker Then Return ""
            Dim strCheckSum As String = Mid(strDecoded, 22, 4)
            If Not IsNumeric(strCheckSum) OrElse Not strCheckSum Like "####" Then Return ""
            If CInt(strCheckSum) <> oUtils.CalcCheckSum(Mid(strDecoded, 1, 21)) Then Return ""
            Return strDecoded
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Private Shared Function FromBase36(ByVal strValue As String) As Integer
        Dim intValue As Integer = 0
        For Each chrDigit As Char In strValue
            Dim intDigit As Integer = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ".IndexOf(chrDigit)
            If intDigit < 0 Then Return -1
            intValue = intValue * 36 + intDigit
        Next
        Return intValue
    End Function

    Private Sub ClearLicence()
        _blnValidKey = False
        _blnValidActivation = False
        _strDecodedKey = ""
        _intLicenseTypeID = 0
        _intMaxUsers = 0
        _intMaxQueues = 0
        _intMaxPortals = 0
        _intNumDaysUntilExpiry = 0
        _intLicenseVersion = 0
        _intNumAgentAssets = 0
        _intModules = 0
        _datActivationDate = Date.MinValue
    End Sub

#End Region

#Region "Counts"

    ''' <summary>Users that can log on (not archived).</summary>
    Public Function Get_UserCount() As Integer
        Return Count("SELECT COUNT(*) FROM tbl_Users WHERE Archived IS NULL OR Archived = 0")
    End Function

    Public Function Get_QueueCount() As Integer
        Return Count("SELECT COUNT(*) FROM tbl_Queues")
    End Function

    Public Function Get_CallCount() As Integer
        Return Count("SELECT COUNT(*) FROM tbl_Calls")
    End Function

    ''' <summary>PCs that an agent has reported (one system row each).</summary>
    Public ReadOnly Property Get_AgentAssetCount() As Integer
        Get
            Return Count("SELECT COUNT(*) FROM tbl_IxvadorAssets_Computer_System_Data")
        End Get
    End Property

    Private Function Count(ByVal strSQL As String) As Integer
        Dim intCount As Integer = 0
        Dim objDB As New SqlDatabase(_strConnectionString)
        Using objReader As IDataReader = objDB.ExecuteReader(CommandType.Text, strSQL)
            If objReader.Read AndAlso Not IsDBNull(objReader(0)) Then intCount = CInt(objReader(0))
        End Using
        Return intCount
    End Function

#End Region

#Region "Licence values"

    Public ReadOnly Property LicenseKey() As String
        Get
            Return _strLicenseKey
        End Get
    End Property

    ''' <summary>Why the key could not be read ("" when it was read, valid or not).</summary>
    Public ReadOnly Property LicenseKeyError() As String
        Get
            Return _strLicenseKeyError
        End Get
    End Property

    Public ReadOnly Property LicenseTypeID() As Integer
        Get
            Return _intLicenseTypeID
        End Get
    End Property

    ''' <summary>The licence type's name ("Full", "Volume", "Free", "Demo", "Community"), "" without a valid key.</summary>
    Public ReadOnly Property LicenseType() As String
        Get
            If Not _blnValidKey Then Return ""
            Return [Enum].GetName(GetType(LicenseType), _intLicenseTypeID)
        End Get
    End Property

    Public ReadOnly Property LicenseVersion() As Integer
        Get
            Return _intLicenseVersion
        End Get
    End Property

    Public ReadOnly Property MaxUsers() As Integer
        Get
            Return _intMaxUsers
        End Get
    End Property

    Public ReadOnly Property MaxQueues() As Integer
        Get
            Return _intMaxQueues
        End Get
    End Property

    Public ReadOnly Property MaxPortals() As Integer
        Get
            Return _intMaxPortals
        End Get
    End Property

    Public ReadOnly Property NumAgentAssets() As Integer
        Get
            Return _intNumAgentAssets
        End Get
    End Property

    Public ReadOnly Property NumDaysUntilExpiry() As Integer
        Get
            Return _intNumDaysUntilExpiry
        End Get
    End Property

    Public ReadOnly Property ActivationDate() As Date
        Get
            Return _datActivationDate
        End Get
    End Property

#End Region

End Class
