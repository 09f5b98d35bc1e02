''' <summary>
''' One user of tbl_Users: set ConnectionString and UserID, then GetUserDetails reads the row. The pages keep
''' it in Session("HD_USER"), so it is serializable; TerminalServices is the session's own flag (set on the
''' session settings page), not a column.
''' </summary>
<Serializable()>
Public Class UserDetails

    ''' <summary>
    ''' The connection string every read goes to; GetUserDetails builds its SqlDatabase from it, so
    ''' it must be set before that call.
    ''' </summary>
    Private _strConnectionString As String = ""
    ''' <summary>
    ''' Key of the row to load; GetUserDetails only uses it in the WHERE clause and never writes it,
    ''' so after a failed lookup it still holds the ID that was asked for.
    ''' </summary>
    Private _intUserID As Integer = 0
    Private _strUsername As String = ""
    ''' <summary>
    ''' Kept exactly as the column holds it; nothing in this class encrypts or decrypts it.
    ''' </summary>
    Private _strPassword As String = ""
    ''' <summary>
    ''' Never read from or written to the database; only the property setter changes it, so it
    ''' survives GetUserDetails and travels with the object in session.
    ''' </summary>
    Private _blnTerminalServices As Boolean = False
    Private _strAddress As String = ""
    Private _strAliasUsername As String = ""
    ''' <summary>
    ''' Holds the column value unchanged; the AuthenticationToken property transforms it on each
    ''' read instead of at load time.
    ''' </summary>
    Private _strAuthenticationToken As String = ""
    Private _blnCanBeAssignedJobs As Boolean = False
    Private _blnCanManageAssets As Boolean = False
    Private _blnCanManageLibrary As Boolean = False
    Private _blnCannotChangePassword As Boolean = False
    Private _blnCanRunAdminReports As Boolean = False
    Private _blnCanRunReports As Boolean = False
    Private _strCity As String = ""
    Private _strCountry As String = ""
    Private _intDefaultQueueID As Integer = 0
    Private _strEmail As String = ""
    Private _strHome As String = ""
    Private _blnIsArchived As Boolean = False
    Private _strJobTitle As String = ""
    Private _blnLogonStatus As Boolean = False
    Private _strMobile As String = ""
    Private _blnMustChangePassword As Boolean = False
    Private _strNotes As String = ""
    Private _strOrganisation As String = ""
    Private _strPage As String = ""
    ''' <summary>
    ''' Has no initialiser, so it starts as Date.MinValue, the same value GetUserDetails gives a
    ''' NULL column; a caller cannot tell a never-loaded object from a user with no recorded date.
    ''' </summary>
    Private _datPasswordLastUpdated As Date
    Private _blnPasswordNeverExpires As Boolean = False
    Private _strSignature As String = ""
    Private _strState As String = ""
    Private _strTitle As String = ""
    Private _strUserCode As String = ""
    Private _strUserFirstName As String = ""
    Private _strUserLastName As String = ""
    Private _strUserRegion As String = ""
    Private _strUserTheme As String = ""
    Private _strUserTimezone As String = ""
    ''' <summary>
    ''' Stays 0 until a row is loaded, and a NULL column also leaves it at 0.
    ''' </summary>
    Private _intUserType As Integer = 0
    Private _strWork As String = ""
    Private _strZip As String = ""

    ''' <summary>
    ''' Read and write, unlike the column-backed properties further down, which are read-only and
    ''' change only through GetUserDetails.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return _strConnectionString
        End Get
        Set(ByVal value As String)
            _strConnectionString = value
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

    ''' <summary>As stored: encrypted when UNPWDEncryption is 1 (the pages decrypt it through utils1).</summary>
    Public Property Username() As String
        Get
            Return _strUsername
        End Get
        Set(ByVal value As String)
            _strUsername = value
        End Set
    End Property

    ''' <summary>As stored: encrypted with UserCode when UNPWDEncryption is 1 or 2.</summary>
    Public Property Password() As String
        Get
            Return _strPassword
        End Get
        Set(ByVal value As String)
            _strPassword = value
        End Set
    End Property

    ''' <summary>
    ''' Session-only setting: GetUserDetails leaves it alone, so setting it before or after a reload
    ''' gives the same result.
    ''' </summary>
    Public Property TerminalServices() As Boolean
        Get
            Return _blnTerminalServices
        End Get
        Set(ByVal value As Boolean)
            _blnTerminalServices = value
        End Set
    End Property

    ''' <summary>Reads the user UserID; False when there is no such user.</summary>
    Public Function GetUserDetails() As Boolean
        ' Stays False unless the reader returns a row, which is how a missing user is reported
        ' without an exception.
        Dim blnFound As Boolean = False
        ' UserID is selected but never read back into the object; every other column maps to one
        ' field below, with FirstName and LastName landing in UserFirstName and UserLastName and
        ' Archived in IsArchived.
        Dim strSQL As String = "SELECT UserID, Username, Password, Address1, AliasUsername, AuthenticationToken, CanBeAssignedJobs, CanManageAssets, CanManageLibrary, CannotChangePassword, CanRunAdminReports, CanRunReports, City, Country, DefaultQueueID, Email, Home, Archived, JobTitle, LogonStatus, Mobile, MustChangePassword, Notes, Organisation, Page, PasswordLastUpdated, PasswordNeverExpires, Signature, State, Title, UserCode, FirstName, LastName, UserRegion, UserTheme, UserTimezone, UserType, Work, Zip FROM tbl_Users WHERE UserID = @UserID"
        ' A new SqlDatabase is made per call from the stored string, so an object restored from
        ' session can reload as long as ConnectionString was serialized with it.
        Dim objDB As New SqlDatabase(_strConnectionString)
        Dim objCommand As DbCommand = objDB.GetSqlStringCommand(strSQL)
        ' The ID goes in as a typed Int32 parameter rather than being joined into the SQL text.
        objDB.AddInParameter(objCommand, "@UserID", DbType.Int32, _intUserID)
        ' The Using block disposes the reader even if a conversion below throws; a throw leaves
        ' the fields before it already overwritten with the new row and the rest with their old
        ' values.
        Using objReader As IDataReader = objDB.ExecuteReader(objCommand)
            ' Only the first row is read; any further rows with the same UserID would be ignored.
            If objReader.Read Then
                ' Each column follows the same pattern: NULL becomes the type's empty value (""
                ' for text, False for flags, 0 for numbers), anything else is converted with CStr,
                ' CBool, CInt or CDate, which throws if the stored value cannot be converted.
                _strUsername = If(IsDBNull(objReader("Username")), "", CStr(objReader("Username")))
                _strPassword = If(IsDBNull(objReader("Password")), "", CStr(objReader("Password")))
                _strAddress = If(IsDBNull(objReader("Address1")), "", CStr(objReader("Address1")))
                _strAliasUsername = If(IsDBNull(objReader("AliasUsername")), "", CStr(objReader("AliasUsername")))
                _strAuthenticationToken = If(IsDBNull(objReader("AuthenticationToken")), "", CStr(objReader("AuthenticationToken")))
                ' CBool accepts a bit column directly and also turns a numeric column into True
                ' for any non-zero value, e.g. 2 gives True and 0 gives False.
                _blnCanBeAssignedJobs = If(IsDBNull(objReader("CanBeAssignedJobs")), False, CBool(objReader("CanBeAssignedJobs")))
                _blnCanManageAssets = If(IsDBNull(objReader("CanManageAssets")), False, CBool(objReader("CanManageAssets")))
                _blnCanManageLibrary = If(IsDBNull(objReader("CanManageLibrary")), False, CBool(objReader("CanManageLibrary")))
                _blnCannotChangePassword = If(IsDBNull(objReader("CannotChangePassword")), False, CBool(objReader("CannotChangePassword")))
                _blnCanRunAdminReports = If(IsDBNull(objReader("CanRunAdminReports")), False, CBool(objReader("CanRunAdminReports")))
                _blnCanRunReports = If(IsDBNull(objReader("CanRunReports")), False, CBool(objReader("CanRunReports")))
                _strCity = If(IsDBNull(objReader("City")), "", CStr(objReader("City")))
                _strCountry = If(IsDBNull(objReader("Country")), "", CStr(objReader("Country")))
                ' 0 here covers both a NULL column and a stored 0, so the value alone cannot tell
                ' "no default queue" from queue 0.
                _intDefaultQueueID = If(IsDBNull(objReader("DefaultQueueID")), 0, CInt(objReader("DefaultQueueID")))
                _strEmail = If(IsDBNull(objReader("Email")), "", CStr(objReader("Email")))
                _strHome = If(IsDBNull(objReader("Home")), "", CStr(objReader("Home")))
                _blnIsArchived = If(IsDBNull(objReader("Archived")), False, CBool(objReader("Archived")))
                _strJobTitle = If(IsDBNull(objReader("JobTitle")), "", CStr(objReader("JobTitle")))
                _blnLogonStatus = If(IsDBNull(objReader("LogonStatus")), False, CBool(objReader("LogonStatus")))
                _strMobile = If(IsDBNull(objReader("Mobile")), "", CStr(objReader("Mobile")))
                _blnMustChangePassword = If(IsDBNull(objReader("MustChangePassword")), False, CBool(objReader("MustChangePassword")))
                _strNotes = If(IsDBNull(objReader("Notes")), "", CStr(objReader("Notes")))
                _strOrganisation = If(IsDBNull(objReader("Organisation")), "", CStr(objReader("Organisation")))
                _strPage = If(IsDBNull(objReader("Page")), "", CStr(objReader("Page")))
                ' Date.MinValue stands for NULL, so an age worked out from it, e.g. today minus
                ' PasswordLastUpdated, comes out at roughly two thousand years rather than
                ' failing.
                _datPasswordLastUpdated = If(IsDBNull(objReader("PasswordLastUpdated")), Date.MinValue, CDate(objReader("PasswordLastUpdated")))
                _blnPasswordNeverExpires = If(IsDBNull(objReader("PasswordNeverExpires")), False, CBool(objReader("PasswordNeverExpires")))
                _strSignature = If(IsDBNull(objReader("Signature")), "", CStr(objReader("Signature")))
                _strState = If(IsDBNull(objReader("State")), "", CStr(objReader("State")))
                _strTitle = If(IsDBNull(objReader("Title")), "", CStr(objReader("Title")))
                _strUserCode = If(IsDBNull(objReader("UserCode")), "", CStr(objReader("UserCode")))
                _strUserFirstName = If(IsDBNull(objReader("FirstName")), "", CStr(objReader("FirstName")))
                _strUserLastName = If(IsDBNull(objReader("LastName")), "", CStr(objReader("LastName")))
                _strUserRegion = If(IsDBNull(objReader("UserRegion")), "", CStr(objReader("UserRegion")))
                _strUserTheme = If(IsDBNull(objReader("UserTheme")), "", CStr(objReader("UserTheme")))
                _strUserTimezone = If(IsDBNull(objReader("UserTimezone")), "", CStr(objReader("UserTimezone")))
                _intUserType = If(IsDBNull(objReader("UserType")), 0, CInt(objReader("UserType")))
                _strWork = If(IsDBNull(objReader("Work")), "", CStr(objReader("Work")))
                _strZip = If(IsDBNull(objReader("Zip")), "", CStr(objReader("Zip")))
                ' Set only after every field has been assigned, so a True result means the whole
                ' row was copied.
                blnFound = True
            End If
        End Using
        ' The command is not in a Using block of its own, so it is disposed here, after the reader
        ' has been closed.
        objCommand.Dispose()
        ' On False no field has been touched, so an object reused for a different UserID still
        ' carries the previous user's details.
        Return blnFound
    End Function

    ''' <summary>
    ''' Backed by the Address1 column only.
    ''' </summary>
    Public ReadOnly Property Address() As String
        Get
            Return _strAddress
        End Get
    End Property

    Public ReadOnly Property AliasUsername() As String
        Get
            Return _strAliasUsername
        End Get
    End Property

    ''' <summary>The API token as the pages hand it to their scripts: SecurityCheck.CheckSecurityToken shifts it back (18) to the stored one.</summary>
    Public ReadOnly Property AuthenticationToken() As String
        Get
            ' A new utils1 is created on each read and the stored token passed through
            ' SimpleEncryptDecrypt with arguments 18 and 1, so repeated reads repeat the work and
            ' the field itself is never changed.
            Return New utils1().SimpleEncryptDecrypt(_strAuthenticationToken, 18, 1)
        End Get
    End Property

    Public ReadOnly Property CanBeAssignedJobs() As Boolean
        Get
            Return _blnCanBeAssignedJobs
        End Get
    End Property

    Public ReadOnly Property CanManageAssets() As Boolean
        Get
            Return _blnCanManageAssets
        End Get
    End Property

    Public ReadOnly Property CanManageLibrary() As Boolean
        Get
            Return _blnCanManageLibrary
        End Get
    End Property

    Public ReadOnly Property CannotChangePassword() As Boolean
        Get
            Return _blnCannotChangePassword
        End Get
    End Property

    Public ReadOnly Property CanRunAdminReports() As Boolean
        Get
            Return _blnCanRunAdminReports
        End Get
    End Property

    Public ReadOnly Property CanRunReports() As Boolean
        Get
            Return _blnCanRunReports
        End Get
    End Property

    Public ReadOnly Property City() As String
        Get
            Return _strCity
        End Get
    End Property

    Public ReadOnly Property Country() As String
        Get
            Return _strCountry
        End Get
    End Property

    ''' <summary>
    ''' 0 when the column was NULL or no row has been loaded.
    ''' </summary>
    Public ReadOnly Property DefaultQueueID() As Integer
        Get
            Return _intDefaultQueueID
        End Get
    End Property

    Public ReadOnly Property Email() As String
        Get
            Return _strEmail
        End Get
    End Property

    Public ReadOnly Property Home() As String
        Get
            Return _strHome
        End Get
    End Property

    ''' <summary>
    ''' Maps to the Archived column; False when it is NULL.
    ''' </summary>
    Public ReadOnly Property IsArchived() As Boolean
        Get
            Return _blnIsArchived
        End Get
    End Property

    Public ReadOnly Property JobTitle() As String
        Get
            Return _strJobTitle
        End Get
    End Property

    ''' <summary>
    ''' Snapshot of the column as it was when GetUserDetails ran; it is not refreshed if the stored
    ''' status changes later.
    ''' </summary>
    Public ReadOnly Property LogonStatus() As Boolean
        Get
            Return _blnLogonStatus
        End Get
    End Property

    Public ReadOnly Property Mobile() As String
        Get
            Return _strMobile
        End Get
    End Property

    Public ReadOnly Property MustChangePassword() As Boolean
        Get
            Return _blnMustChangePassword
        End Get
    End Property

    Public ReadOnly Property Notes() As String
        Get
            Return _strNotes
        End Get
    End Property

    Public ReadOnly Property Organisation() As String
        Get
            Return _strOrganisation
        End Get
    End Property

    Public ReadOnly Property Page() As String
        Get
            Return _strPage
        End Get
    End Property

    ''' <summary>
    ''' Date.MinValue when the column was NULL or nothing has been loaded.
    ''' </summary>
    Public ReadOnly Property PasswordLastUpdated() As Date
        Get
            Return _datPasswordLastUpdated
        End Get
    End Property

    Public ReadOnly Property PasswordNeverExpires() As Boolean
        Get
            Return _blnPasswordNeverExpires
        End Get
    End Property

    Public ReadOnly Property Signature() As String
        Get
            Return _strSignature
        End Get
    End Property

    Public ReadOnly Property State() As String
        Get
            Return _strState
        End Get
    End Property

    Public ReadOnly Property Title() As String
        Get
            Return _strTitle
        End Get
    End Property

    Public ReadOnly Property UserCode() As String
        Get
            Return _strUserCode
        End Get
    End Property

    ''' <summary>
    ''' From the FirstName column; UserLastName likewise reads LastName.
    ''' </summary>
    Public ReadOnly Property UserFirstName() As String
        Get
            Return _strUserFirstName
        End Get
    End Property

    Public ReadOnly Property UserLastName() As String
        Get
            Return _strUserLastName
        End Get
    End Property

    Public ReadOnly Property UserRegion() As String
        Get
            Return _strUserRegion
        End Get
    End Property

    Public ReadOnly Property UserTheme() As String
        Get
            Return _strUserTheme
        End Get
    End Property

    Public ReadOnly Property UserTimezone() As String
        Get
            Return _strUserTimezone
        End Get
    End Property

    ''' <summary>
    ''' 0 for a NULL column as well as before any load.
    ''' </summary>
    Public ReadOnly Property UserType() As Integer
        Get
            Return _intUserType
        End Get
    End Property

    Public ReadOnly Property Work() As String
        Get
            Return _strWork
        End Get
    End Property

    Public ReadOnly Property Zip() As String
        Get
            Return _strZip
        End Get
    End Property

End Class
