' Every instance reads shared, process-wide hashtables, so a setting means the same thing wherever
' it is read. The ConnectionString property picks the database, taking it from the config when no
' caller has set one, and changing it marks everything unloaded. LoadGlobalSettings, or the lazy
' EnsureLoaded and EnsureLabelsLoaded calls, read the rows into new tables and swap them in under
' _objLock. A failed read is swallowed and leaves the old tables in place, and the next lazy try
' waits 30 seconds. Each setting property looks up one row by name and converts it with GetString,
' GetInteger, GetBoolean, GetPassword or GetConnection, falling back to a default when the row or
' value is missing.
Imports System.Configuration

''' <summary>
''' The suite's settings: one row per setting in tbl_ApplicationSettings (Name, TypeID, Value1..Value4,
''' Status = 1, as the belroLorSMC console and manage_global_settings write them), the system labels
''' (tbl_SystemLabels) and the call, problem and change request status names. The values are held once
''' per process, so every New GlobalSettings sees what the last load read; a page that reads a setting
''' before any load was made loads them through the connection string of the config.
''' </summary>
Public Class GlobalSettings

    ''' <summary>Date formats by the Region setting, as the pages switch on them.</summary>
    Public Enum REGION_IDS
        ''' <summary>
        ''' Region is read as a plain Integer, so callers compare it with these members by number; a
        ''' missing Region row gives 0, which matches none of them.
        ''' </summary>
        UnitedStates = -1
        UnitedStates2Digit = -2
        ''' <summary>
        ''' The positive members sit beside the negative ones; a stored "-1" passes IsNumeric and
        ''' Val, so GetInteger returns -1 (UnitedStates) as readily as 1 (UnitedStates_12HR).
        ''' </summary>
        UnitedStates_12HR = 1
        England_12HR = 2
    End Enum

    ''' <summary>
    ''' The lock guards only the swaps of the shared tables and flags. Readers never take it and
    ''' simply use whatever table reference is current, which works because each load fills a new
    ''' Hashtable before replacing the reference.
    ''' </summary>
    Private Shared ReadOnly _objLock As New Object
    ''' <summary>
    ''' This is shared, so setting ConnectionString on any instance switches the database for every
    ''' instance in the process.
    ''' </summary>
    Private Shared _strConnectionString As String = ""
    ''' <summary>
    ''' This becomes True only when LoadSysSettings has finished. It goes back to False when the
    ''' connection string changes, and from then on EnsureLoaded reloads on the next read.
    ''' </summary>
    Private Shared _blnLoaded As Boolean = False
    Private Shared _blnLabelsLoaded As Boolean = False
    ' Name (any case) -> String(4): TypeID in index 0, Value1..Value4 in index 1..4
    Private Shared _htSettings As New Hashtable(StringComparer.OrdinalIgnoreCase)
    Private Shared _htSysLabels As New Hashtable(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' The status tables have no comparer and are keyed by the Integer from CInt. A lookup must
    ''' pass an Integer; a Long 3 or a string "3" does not match the key 3.
    ''' </summary>
    Private Shared _htSysCallStatus As New Hashtable
    Private Shared _htSysProblemStatus As New Hashtable
    Private Shared _htSysChangeRequestStatus As New Hashtable

#Region "Connection string"

    ''' <summary>
    ''' The main database. Until a caller sets it, it comes from the config the way the parts read it:
    ''' connectionStrings SqlServerConnectionString (web.config of 009/014), then connectionStrings DSN
    ''' (010), then appSettings DSN (the services' app.config).
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            ' The config is read only while the field is empty. If the config yields "" as well,
            ' every later read consults the config again.
            If _strConnectionString = "" Then
                _strConnectionString = ConfigConnectionString()
            End If
            Return _strConnectionString
        End Get
        Set(ByVal value As String)
            ' Nothing becomes "" so the comparison below and the "" checks in the load methods
            ' always work on a string.
            If value Is Nothing Then value = ""
            SyncLock _objLock
                ' Setting the same string again changes nothing, so a page that sets it on every
                ' request does not force a reload.
                If value <> _strConnectionString Then
                    ' Another database: what was read from the old one no longer holds
                    _strConnectionString = value
                    ' Both flags and both retry times are cleared so the next read loads at once
                    ' from the new database. Until then readers still see the tables read from the
                    ' old one.
                    _blnLoaded = False
                    _blnLabelsLoaded = False
                    _datNextTry = Date.MinValue
                    _datNextLabelsTry = Date.MinValue
                End If
            End SyncLock
        End Set
    End Property

    ''' <summary>
    ''' The first source present wins: the SqlServerConnectionString entry, then the DSN entry, then
    ''' the DSN appSetting. An entry that exists but is empty still wins, so a blank
    ''' SqlServerConnectionString gives "" even when DSN is set.
    ''' </summary>
    Private Shared Function ConfigConnectionString() As String
        Dim strConnect As String = ""
        Try
            If Not ConfigurationManager.ConnectionStrings("SqlServerConnectionString") Is Nothing Then
                strConnect = ConfigurationManager.ConnectionStrings("SqlServerConnectionString").ConnectionString
            ElseIf Not ConfigurationManager.ConnectionStrings("DSN") Is Nothing Then
                strConnect = ConfigurationManager.ConnectionStrings("DSN").ConnectionString
            ElseIf ConfigurationManager.AppSettings("DSN") <> "" Then
                strConnect = ConfigurationManager.AppSettings("DSN")
            End If
        Catch ex As Exception
            ' Any failure reading the config (for example a malformed config section) gives "",
            ' which the load methods treat as no database.
            strConnect = ""
        End Try
        ' This ensures the result is never Nothing, which the "" comparisons in the property and
        ' the load methods rely on.
        If strConnect Is Nothing Then strConnect = ""
        Return strConnect
    End Function

#End Region

#Region "Loading"

    ''' <summary>
    ''' Reads every active setting, the system labels and the status names. Nothing is read while no
    ''' connection string is known, nor from a database that cannot be read or holds no settings (the
    ''' console hands over master's at New Installation, and the connection it tried when its check
    ''' failed): the caller goes on with the values held, and a setting read half a minute later tries
    ''' the load again.
    ''' </summary>
    Public Sub LoadGlobalSettings()
        ' The two loads sit in separate Try blocks, so a failure reading settings does not stop
        ' the labels from loading. Neither exception reaches the caller.
        Try
            LoadSysSettings()
        Catch ex As Exception
            ' An explicit call ignores _datNextTry and always tries. The time set here only holds
            ' back the lazy retries in EnsureLoaded.
            _datNextTry = Now.AddSeconds(30)
        End Try
        Try
            LoadSysLabels()
        Catch ex As Exception
            ' This uses its own retry time, so a failing labels read does not delay loading the
            ' settings.
            _datNextLabelsTry = Now.AddSeconds(30)
        End Try
    End Sub

    ''' <summary>Reads the active rows of tbl_ApplicationSettings.</summary>
    Public Sub LoadSysSettings()
        ' Reading the property may fill the connection string from the config on the way.
        Dim strConnect As String = ConnectionString
        ' With no connection string the method returns without setting _blnLoaded or _datNextTry.
        ' Every setting read then comes back here and gets the defaults.
        If strConnect = "" Then Exit Sub

        ' Rows go into a new table that is swapped in only at the end. An exception midway
        ' therefore leaves the table held before fully in use.
        Dim htSettings As New Hashtable(StringComparer.OrdinalIgnoreCase)
        Dim strSQL As String = "SELECT Name, TypeID, Value1, Value2, Value3, Value4 FROM tbl_ApplicationSettings WHERE Status = @Status"
        Dim objDB As New SqlDatabase(strConnect)
        Dim objCommand As DbCommand = objDB.GetSqlStringCommand(strSQL)
        ' Only rows with Status = 1 are read, so a setting switched to any other status reads as
        ' missing and takes its default.
        objDB.AddInParameter(objCommand, "@Status", DbType.Int32, 1)
        Using objReader As IDataReader = objDB.ExecuteReader(objCommand)
            While objReader.Read
                If Not IsDBNull(objReader("Name")) Then
                    Dim strValues(4) As String
                    ' TypeID is kept as text in index 0, and NULL becomes "". GetConnection
                    ' compares that text with "5" and "6".
                    strValues(0) = If(IsDBNull(objReader("TypeID")), "", CStr(objReader("TypeID")))
                    For i As Integer = 1 To 4
                        If IsDBNull(objReader("Value" & i.ToString)) Then
                            ' A NULL value stays Nothing rather than "", so the Get helpers can
                            ' tell it apart and return their defaults. For example, a NULL Value1
                            ' for PageSize gives 20.
                            strValues(i) = Nothing
                        Else
                            strValues(i) = CStr(objReader("Value" & i.ToString))
                        End If
                    Next
                    ' With a name stored twice the first active row counts
                    If Not htSettings.ContainsKey(CStr(objReader("Name")).Trim) Then
                        htSettings.Add(CStr(objReader("Name")).Trim, strValues)
                    End If
                End If
            End While
        End Using
        ' The command is disposed only once the reader has been fully read and closed.
        objCommand.Dispose()

        SyncLock _objLock
            ' With no active rows, an empty table replaces the old one and _blnLoaded still
            ' becomes True. Every setting then returns its default until the next explicit load or
            ' connection change.
            _htSettings = htSettings
            _blnLoaded = True
        End SyncLock
    End Sub

    ''' <summary>
    ''' Reads the system labels (SystemLabel, e.g. "SysLabel1", to CustomLabel) and the names of the call,
    ''' problem and change request statuses.
    ''' </summary>
    Public Sub LoadSysLabels()
        Dim strConnect As String = ConnectionString
        If strConnect = "" Then Exit Sub

        Dim htLabels As New Hashtable(StringComparer.OrdinalIgnoreCase)
        Dim objDB As New SqlDatabase(strConnect)
        ' Rows with a NULL on either side are skipped. Here the indexer assigns, so with a
        ' SystemLabel stored twice the last row read wins, unlike the settings where the first row
        ' wins.
        Using objReader As IDataReader = objDB.ExecuteReader(CommandType.Text, "SELECT SystemLabel, CustomLabel FROM tbl_SystemLabels")
            While objReader.Read
                If Not IsDBNull(objReader("SystemLabel")) AndAlso Not IsDBNull(objReader("CustomLabel")) Then
                    htLabels(CStr(objReader("SystemLabel"))) = CStr(objReader("CustomLabel"))
                End If
            End While
        End Using

        ' The three status reads share objDB. If any of them throws, none of the four new tables
        ' is swapped in and _blnLabelsLoaded keeps its old value.
        Dim htCallStatus As Hashtable = ReadStatusNames(objDB, "SELECT CallStatusID, CallStatusTitle FROM tbl_CallStatus")
        Dim htProblemStatus As Hashtable = ReadStatusNames(objDB, "SELECT ProblemStatusID, ProblemStatusTitle FROM tbl_ProblemStatus")
        Dim htChangeRequestStatus As Hashtable = ReadStatusNames(objDB, "SELECT ChangeRequestStatusID, ChangeRequestStatusTitle FROM tbl_ChangeRequestStatus")

        SyncLock _objLock
            _htSysLabels = htLabels
            _htSysCallStatus = htCallStatus
            _htSysProblemStatus = htProblemStatus
            _htSysChangeRequestStatus = htChangeRequestStatus
            ' The flag is set only after all four tables have been replaced.
            _blnLabelsLoaded = True
        End SyncLock
    End Sub

    ''' <summary>
    ''' Columns are read by position, so each SELECT must list the ID first and the title second.
    ''' IDs go through CInt and become Integer keys; a repeated ID keeps the last title read.
    ''' </summary>
    Private Shared Function ReadStatusNames(ByVal objDB As Database, ByVal strSQL As String) As Hashtable
        Dim htStatus As New Hashtable
        Using objReader As IDataReader = objDB.ExecuteReader(CommandType.Text, strSQL)
            While objReader.Read
                If Not IsDBNull(objReader(0)) AndAlso Not IsDBNull(objReader(1)) Then
                    htStatus(CInt(objReader(0))) = CStr(objReader(1))
                End If
            End While
        End Using
        Return htStatus
    End Function

    ' A setting read before any load loads them through the known connection string; after a failure
    ' there the defaults hold and the next try is made half a minute later.
    Private Shared _datNextTry As Date = Date.MinValue
    ''' <summary>
    ''' This has its own retry time, apart from _datNextTry, so the settings and labels back off
    ''' independently after a failure.
    ''' </summary>
    Private Shared _datNextLabelsTry As Date = Date.MinValue

    ''' <summary>
    ''' GetValue and GetConnection call this before every lookup. Once _blnLoaded is True it never
    ''' reloads, so edits to tbl_ApplicationSettings are seen only after an explicit load or a
    ''' change of connection string.
    ''' </summary>
    Private Sub EnsureLoaded()
        ' Example: a load fails at 10:00:00, so reads until 10:00:30 return defaults without
        ' touching the database. No lock is taken here, so concurrent first reads may each load,
        ' and the last swap stands.
        If Not _blnLoaded AndAlso Now >= _datNextTry Then
            Try
                LoadSysSettings()
            Catch ex As Exception
                _datNextTry = Now.AddSeconds(30)
            End Try
        End If
    End Sub

    Private Sub EnsureLabelsLoaded()
        ' Labels and status names follow the same pattern as the settings, on their own flag and
        ' their own retry time.
        If Not _blnLabelsLoaded AndAlso Now >= _datNextLabelsTry Then
            Try
                LoadSysLabels()
            Catch ex As Exception
                _datNextLabelsTry = Now.AddSeconds(30)
            End Try
        End If
    End Sub

#End Region

#Region "Reading one setting"

    ''' <summary>Value1..Value4 (intValue) of the named setting, Nothing when there is no such row.</summary>
    Private Function GetValue(ByVal strName As String, Optional ByVal intValue As Integer = 1) As String
        ' A missing name returns Nothing from the Hashtable, and the CType of Nothing is Nothing,
        ' so no exception is raised for an unknown setting.
        EnsureLoaded()
        Dim strValues() As String = CType(_htSettings(strName), String())
        If strValues Is Nothing Then Return Nothing
        ' intValue is not range-checked. 1 to 4 select Value1 to Value4, 0 returns the TypeID
        ' text, and anything else throws. Every caller in this class passes the default of 1.
        Return strValues(intValue)
    End Function

    Private Function GetString(ByVal strName As String, Optional ByVal strDefault As String = "") As String
        Dim strValue As String = GetValue(strName)
        ' Only Nothing (a missing row or a NULL Value1) gives the default; a stored empty string
        ' comes back as "".
        If strValue Is Nothing Then Return strDefault
        Return strValue
    End Function

    Private Function GetInteger(ByVal strName As String, Optional ByVal intDefault As Integer = 0) As Integer
        Dim strValue As String = GetValue(strName)
        ' Strings that IsNumeric rejects, such as "abc", give the default. Otherwise Val converts
        ' and CInt rounds half to even, so "25" gives 25 and "2.5" gives 2. A number beyond the
        ' Integer range passes IsNumeric and then makes CInt throw an OverflowException.
        If strValue Is Nothing OrElse Not IsNumeric(strValue) Then Return intDefault
        Return CInt(Val(strValue))
    End Function

    ''' <summary>Booleans are stored as 0/1 (the console's type 3); True/False is read as well.</summary>
    Private Function GetBoolean(ByVal strName As String, Optional ByVal blnDefault As Boolean = False) As Boolean
        Dim strValue As String = GetValue(strName)
        If strValue Is Nothing Then Return blnDefault
        strValue = strValue.Trim
        ' After trimming, any numeric text is True unless it is zero: " 1 " and "2" give True, "0"
        ' gives False.
        If IsNumeric(strValue) Then Return Val(strValue) <> 0
        Dim blnValue As Boolean
        ' Boolean.TryParse accepts "true" or "FALSE" in any case; text such as "yes" or "on" falls
        ' through to the default.
        If Boolean.TryParse(strValue, blnValue) Then Return blnValue
        Return blnDefault
    End Function

    ''' <summary>
    ''' Password settings are stored encrypted when UNPWDEncryption is 1 or 2 (manage_global_settings
    ''' encrypts them through utils1); they are handed back through utils1.DecryptString.
    ''' </summary>
    Private Function GetPassword(ByVal strName As String) As String
        Dim strValue As String = GetString(strName)
        ' UNPWDEncryption is read through GetInteger on each call. Both mode 1 and mode 2 decrypt
        ' passwords, and an empty value is returned as it is without decryption.
        If strValue <> "" AndAlso (UNPWDEncryption = 1 Or UNPWDEncryption = 2) Then
            Dim oUtils As New utils1
            strValue = oUtils.DecryptString(strValue, "")
        End If
        Return strValue
    End Function

    ''' <summary>
    ''' A connection setting (TypeID 5 or 6) holds server, database, user and password in Value1..Value4;
    ''' a NULL or "SSPI" user or password means Windows login. With UNPWDEncryption 1 user and password are
    ''' stored encrypted, with 2 the password only. A setting of that name of another type is taken as
    ''' the connection string itself.
    ''' </summary>
    Private Function GetConnection(ByVal strName As String) As String
        ' The raw array is used here, not GetValue, because the setting's type and all four values
        ' are needed.
        EnsureLoaded()
        Dim strValues() As String = CType(_htSettings(strName), String())
        If strValues Is Nothing Then Return ""
        ' Any TypeID other than "5" or "6", including "" from a NULL, returns Value1 as it is. A
        ' NULL Value1 gives "".
        If strValues(0) <> "5" And strValues(0) <> "6" Then
            Return If(strValues(1), "")
        End If

        Dim strServer As String = If(strValues(1), "")
        Dim strDatabase As String = If(strValues(2), "")
        ' A NULL user or password defaults to "SSPI", so either one missing means Windows login.
        Dim strUser As String = If(strValues(3), "SSPI")
        Dim strPassword As String = If(strValues(4), "SSPI")

        ' Example: server "SQL1", database "Help" and a NULL user give "Server=SQL1;
        ' Database=Help; Integrated Security=SSPI;". The check runs before any decryption, so only
        ' a stored plain "SSPI" is recognised.
        If strUser = "SSPI" Or strPassword = "SSPI" Then
            Return "Server=" & strServer & "; Database=" & strDatabase & "; Integrated Security=SSPI;"
        End If

        Dim oUtils As New utils1
        ' Mode 1 decrypts both the user and the password, mode 2 only the password, and any other
        ' value uses both as stored.
        If UNPWDEncryption = 1 Then
            strUser = oUtils.DecryptString(strUser, "")
            strPassword = oUtils.DecryptString(strPassword, "")
        ElseIf UNPWDEncryption = 2 Then
            strPassword = oUtils.DecryptString(strPassword, "")
        End If
        ' The parts are joined as they are, with no quoting.
        Return "Server=" & strServer & "; Database=" & strDatabase & "; uid=" & strUser & "; pwd=" & strPassword & ";"
    End Function

#End Region

#Region "Labels and status names"

    ''' <summary>System labels by SystemLabel ("SysLabel1" ...); a label not there gives Nothing.</summary>
    Public ReadOnly Property SysLabels() As Hashtable
        Get
            ' The shared Hashtable itself is returned, not a copy. An entry a caller adds or
            ' changes is seen by every instance until the next labels load replaces the table.
            EnsureLabelsLoaded()
            Return _htSysLabels
        End Get
    End Property

    ''' <summary>Call status names by CallStatusID.</summary>
    Public ReadOnly Property SysCallStatus() As Hashtable
        Get
            ' The keys are Integer CallStatusIDs, so a lookup must pass an Integer; a missing ID
            ' gives Nothing.
            EnsureLabelsLoaded()
            Return _htSysCallStatus
        End Get
    End Property

    ''' <summary>Problem status names by ProblemStatusID.</summary>
    Public ReadOnly Property SysProblemStatus() As Hashtable
        Get
            ' This behaves like SysCallStatus but is keyed by ProblemStatusID.
            EnsureLabelsLoaded()
            Return _htSysProblemStatus
        End Get
    End Property

    ''' <summary>Change request status names by ChangeRequestStatusID.</summary>
    Public ReadOnly Property SysChangeRequestStatus() As Hashtable
        Get
            ' This behaves like SysCallStatus but is keyed by ChangeRequestStatusID.
            EnsureLabelsLoaded()
            Return _htSysChangeRequestStatus
        End Get
    End Property

#End Region

#Region "Settings (one row of tbl_ApplicationSettings each, by Name)"

    ''' <summary>
    ''' Each setting property reads the shared table on every access and keeps no copy, so a reload
    ''' or a change of connection string shows on the next read. A missing row gives 0, "" or False
    ''' unless a default is passed.
    ''' </summary>
    Public ReadOnly Property AddCommentsToSolution() As Integer
        Get
            Return GetInteger("AddCommentsToSolution")
        End Get
    End Property

    Public ReadOnly Property AlertUnits() As Integer
        Get
            Return GetInteger("AlertUnits")
        End Get
    End Property

    ''' <summary>
    ''' Through GetBoolean a stored "1" gives True, "0" gives False, "True" gives True, and "on"
    ''' gives the default False.
    ''' </summary>
    Public ReadOnly Property AppendTask() As Boolean
        Get
            Return GetBoolean("AppendTask")
        End Get
    End Property

    ''' <summary>
    ''' GetString returns "" when the row is missing or Value1 is NULL.
    ''' </summary>
    Public ReadOnly Property ApplicationTheme() As String
        Get
            Return GetString("ApplicationTheme")
        End Get
    End Property

    Public ReadOnly Property ApplyCustomRoutingRules() As Boolean
        Get
            Return GetBoolean("ApplyCustomRoutingRules")
        End Get
    End Property

    Public ReadOnly Property ApplyDefaultQueue() As Boolean
        Get
            Return GetBoolean("ApplyDefaultQueue")
        End Get
    End Property

    Public ReadOnly Property AppTitle() As String
        Get
            Return GetString("AppTitle")
        End Get
    End Property

    Public ReadOnly Property AssetSearchWithin() As Integer
        Get
            Return GetInteger("AssetSearchWithin")
        End Get
    End Property

    Public ReadOnly Property AttMode() As Integer
        Get
            Return GetInteger("AttMode")
        End Get
    End Property

    Public ReadOnly Property AzureADInstance() As String
        Get
            Return GetString("AzureADInstance")
        End Get
    End Property

    Public ReadOnly Property AzureClientID() As String
        Get
            Return GetString("AzureClientID")
        End Get
    End Property

    ''' <summary>
    ''' This is read as a plain string through GetString, unlike the DSN settings, so it is never
    ''' built from Value1..Value4 nor decrypted.
    ''' </summary>
    Public ReadOnly Property AzureStorageConnectionString() As String
        Get
            Return GetString("AzureStorageConnectionString")
        End Get
    End Property

    Public ReadOnly Property AzureTenantID() As String
        Get
            Return GetString("AzureTenantID")
        End Get
    End Property

    Public ReadOnly Property BccAddress() As String
        Get
            Return GetString("BccAddress")
        End Get
    End Property

    ''' <summary>
    ''' The property name is lowercase, but the lookup ignores case, so the row may be stored with
    ''' any capitalisation.
    ''' </summary>
    Public ReadOnly Property belroLorURL() As String
        Get
            Return GetString("belroLorURL")
        End Get
    End Property

    Public ReadOnly Property BillingModule() As Integer
        Get
            Return GetInteger("BillingModule")
        End Get
    End Property

    Public ReadOnly Property BillingPrompt() As Integer
        Get
            Return GetInteger("BillingPrompt")
        End Get
    End Property

    Public ReadOnly Property CallBillingReadOnly() As Boolean
        Get
            Return GetBoolean("CallBillingReadOnly")
        End Get
    End Property

    Public ReadOnly Property CallDefaultTab() As String
        Get
            Return GetString("CallDefaultTab")
        End Get
    End Property

    Public ReadOnly Property CallEscalation() As Boolean
        Get
            Return GetBoolean("CallEscalation")
        End Get
    End Property

    Public ReadOnly Property CallTagPrefix() As String
        Get
            Return GetString("CallTagPrefix")
        End Get
    End Property

    Public ReadOnly Property CallTagSuffix() As String
        Get
            Return GetString("CallTagSuffix")
        End Get
    End Property

    Public ReadOnly Property ChangeRequestTagPrefix() As String
        Get
            Return GetString("ChangeRequestTagPrefix")
        End Get
    End Property

    Public ReadOnly Property ChangeRequestTagSuffix() As String
        Get
            Return GetString("ChangeRequestTagSuffix")
        End Get
    End Property

    Public ReadOnly Property ChartBaseURL() As String
        Get
            Return GetString("ChartBaseURL")
        End Get
    End Property

    Public ReadOnly Property CheckEmailXML() As Boolean
        Get
            Return GetBoolean("CheckEmailXML")
        End Get
    End Property

    Public ReadOnly Property CheckUpdatesOnStartup() As Boolean
        Get
            Return GetBoolean("CheckUpdatesOnStartup")
        End Get
    End Property

    Public ReadOnly Property CodeBase() As String
        Get
            Return GetString("CodeBase")
        End Get
    End Property

    Public ReadOnly Property ContactLookup() As Boolean
        Get
            Return GetBoolean("ContactLookup")
        End Get
    End Property

    ''' <summary>
    ''' GetConnection builds a connection string when the row's TypeID is 5 or 6, and otherwise
    ''' returns Value1 as the whole string.
    ''' </summary>
    Public ReadOnly Property ContactLookupDSN() As String
        Get
            Return GetConnection("ContactLookupDSN")
        End Get
    End Property

    Public ReadOnly Property ContactLookupQuery() As String
        Get
            Return GetString("ContactLookupQuery")
        End Get
    End Property

    ''' <summary>
    ''' This comes back as a String, whereas PasswordResetTemplateID and
    ''' WarrantyNotificationTemplateID are Integers, so a caller that needs a number must convert it
    ''' and handle "".
    ''' </summary>
    Public ReadOnly Property ContractNotificationTemplateID() As String
        Get
            Return GetString("ContractNotificationTemplateID")
        End Get
    End Property

    Public ReadOnly Property CorporateLogo1() As String
        Get
            Return GetString("CorporateLogo1")
        End Get
    End Property

    Public ReadOnly Property CRMContactSearchWithin() As Integer
        Get
            Return GetInteger("CRMContactSearchWithin")
        End Get
    End Property

    ''' <summary>
    ''' This follows the same rules as ContactLookupDSN; a missing row gives "".
    ''' </summary>
    Public ReadOnly Property CRMDSN() As String
        Get
            Return GetConnection("CRMDSN")
        End Get
    End Property

    Public ReadOnly Property CRMMailServer() As String
        Get
            Return GetString("CRMMailServer")
        End Get
    End Property

    Public ReadOnly Property CRMModule() As Integer
        Get
            Return GetInteger("CRMModule")
        End Get
    End Property

    Public ReadOnly Property CRMOrganizationSearchWithin() As Integer
        Get
            Return GetInteger("CRMOrganizationSearchWithin")
        End Get
    End Property

    ''' <summary>
    ''' The default 20 applies only when the row is missing, NULL or not numeric; a stored "0"
    ''' returns 0.
    ''' </summary>
    Public ReadOnly Property CRMPageSize() As Integer
        Get
            Return GetInteger("CRMPageSize", 20)
        End Get
    End Property

    Public ReadOnly Property CRMSMTPAccount() As String
        Get
            Return GetString("CRMSMTPAccount")
        End Get
    End Property

    Public ReadOnly Property CRMSMTPAddress() As String
        Get
            Return GetString("CRMSMTPAddress")
        End Get
    End Property

    ''' <summary>
    ''' This is decrypted only when UNPWDEncryption is 1 or 2, and otherwise returned as stored. It
    ''' is decrypted again on every read.
    ''' </summary>
    Public ReadOnly Property CRMSMTPPassword() As String
        Get
            Return GetPassword("CRMSMTPPassword")
        End Get
    End Property

    Public ReadOnly Property CRMSMTPRetries() As Integer
        Get
            Return GetInteger("CRMSMTPRetries")
        End Get
    End Property

    Public ReadOnly Property CRMSMTPServerAuthentication() As Integer
        Get
            Return GetInteger("CRMSMTPServerAuthentication")
        End Get
    End Property

    Public ReadOnly Property CRMSMTPServerPort() As Integer
        Get
            Return GetInteger("CRMSMTPServerPort")
        End Get
    End Property

    ''' <summary>
    ''' CRMSMTPServerSSL and CRMSMTPSSLTLS are separate rows, read as a Boolean and as an Integer;
    ''' nothing here keeps them consistent.
    ''' </summary>
    Public ReadOnly Property CRMSMTPServerSSL() As Boolean
        Get
            Return GetBoolean("CRMSMTPServerSSL")
        End Get
    End Property

    Public ReadOnly Property CRMSMTPSSLTLS() As Integer
        Get
            Return GetInteger("CRMSMTPSSLTLS")
        End Get
    End Property

    Public ReadOnly Property CurrentUserCalls() As Boolean
        Get
            Return GetBoolean("CurrentUserCalls")
        End Get
    End Property

    Public ReadOnly Property CustomButtonBarXML() As String
        Get
            Return GetString("CustomButtonBarXML")
        End Get
    End Property

    Public ReadOnly Property CustomCallTagPrefix() As String
        Get
            Return GetString("CustomCallTagPrefix")
        End Get
    End Property

    Public ReadOnly Property CustomCallTagSuffix() As String
        Get
            Return GetString("CustomCallTagSuffix")
        End Get
    End Property

    Public ReadOnly Property CustomFooterMenuXML() As String
        Get
            Return GetString("CustomFooterMenuXML")
        End Get
    End Property

    Public ReadOnly Property CustomTaskTagPrefix() As String
        Get
            Return GetString("CustomTaskTagPrefix")
        End Get
    End Property

    Public ReadOnly Property CustomTaskTagSuffix() As String
        Get
            Return GetString("CustomTaskTagSuffix")
        End Get
    End Property

    ''' <summary>
    ''' The DateFormatTools constructor hands this value on as the database timezone; a missing row
    ''' gives "".
    ''' </summary>
    Public ReadOnly Property DatabaseTimezone() As String
        Get
            Return GetString("DatabaseTimezone")
        End Get
    End Property

    Public ReadOnly Property DefaultCallType() As Integer
        Get
            Return GetInteger("DefaultCallType")
        End Get
    End Property

    Public ReadOnly Property DefaultCallTypeForEmail() As Integer
        Get
            Return GetInteger("DefaultCallTypeForEmail")
        End Get
    End Property

    Public ReadOnly Property DefaultCountryName() As String
        Get
            Return GetString("DefaultCountryName")
        End Get
    End Property

    Public ReadOnly Property DefaultCRMSecurityProfileID() As Integer
        Get
            Return GetInteger("DefaultCRMSecurityProfileID")
        End Get
    End Property

    Public ReadOnly Property DefaultCRMView() As Integer
        Get
            Return GetInteger("DefaultCRMView")
        End Get
    End Property

    Public ReadOnly Property DefaultInvalidSubject() As String
        Get
            Return GetString("DefaultInvalidSubject")
        End Get
    End Property

    Public ReadOnly Property DefaultQueue() As Integer
        Get
            Return GetInteger("DefaultQueue")
        End Get
    End Property

    Public ReadOnly Property DefaultSignature() As Integer
        Get
            Return GetInteger("DefaultSignature")
        End Get
    End Property

    Public ReadOnly Property DefaultStateName() As String
        Get
            Return GetString("DefaultStateName")
        End Get
    End Property

    Public ReadOnly Property DefaultTutorial() As String
        Get
            Return GetString("DefaultTutorial")
        End Get
    End Property

    Public ReadOnly Property DefaultUpdateType() As Integer
        Get
            Return GetInteger("DefaultUpdateType")
        End Get
    End Property

    Public ReadOnly Property DomainLookupQuery() As String
        Get
            Return GetString("DomainLookupQuery")
        End Get
    End Property

    Public ReadOnly Property EmailEmbeddedObjects() As Boolean
        Get
            Return GetBoolean("EmailEmbeddedObjects")
        End Get
    End Property

    Public ReadOnly Property EmailRequestors() As Integer
        Get
            Return GetInteger("EmailRequestors")
        End Get
    End Property

    Public ReadOnly Property EmailResolveAndClose() As Boolean
        Get
            Return GetBoolean("EmailResolveAndClose")
        End Get
    End Property

    Public ReadOnly Property EnableAnnouncements() As Boolean
        Get
            Return GetBoolean("EnableAnnouncements")
        End Get
    End Property

    Public ReadOnly Property EnableCustomControls() As Boolean
        Get
            Return GetBoolean("EnableCustomControls")
        End Get
    End Property

    Public ReadOnly Property EnableCustomScripts() As Boolean
        Get
            Return GetBoolean("EnableCustomScripts")
        End Get
    End Property

    Public ReadOnly Property EnableCustomViews() As Boolean
        Get
            Return GetBoolean("EnableCustomViews")
        End Get
    End Property

    Public ReadOnly Property EnableDead() As Boolean
        Get
            Return GetBoolean("EnableDead")
        End Get
    End Property

    Public ReadOnly Property EnableDefaultTags() As Boolean
        Get
            Return GetBoolean("EnableDefaultTags")
        End Get
    End Property

    Public ReadOnly Property EnableFax() As Boolean
        Get
            Return GetBoolean("EnableFax")
        End Get
    End Property

    Public ReadOnly Property EnableMSSMS() As Boolean
        Get
            Return GetBoolean("EnableMSSMS")
        End Get
    End Property

    Public ReadOnly Property EnforceClosureType() As Boolean
        Get
            Return GetBoolean("EnforceClosureType")
        End Get
    End Property

    Public ReadOnly Property ErrorEmail() As String
        Get
            Return GetString("ErrorEmail")
        End Get
    End Property

    ''' <summary>
    ''' This is a plain integer through GetInteger; a missing or non-numeric value gives 0.
    ''' </summary>
    Public ReadOnly Property EWSExchangeVersion() As Integer
        Get
            Return GetInteger("EWSExchangeVersion")
        End Get
    End Property

    Public ReadOnly Property EWSTimezone() As String
        Get
            Return GetString("EWSTimezone")
        End Get
    End Property

    Public ReadOnly Property ExpandGroups() As Boolean
        Get
            Return GetBoolean("ExpandGroups")
        End Get
    End Property

    Public ReadOnly Property ExtendedSubjectTagCheck() As Boolean
        Get
            Return GetBoolean("ExtendedSubjectTagCheck")
        End Get
    End Property

    Public ReadOnly Property FaxAddressPrefix() As String
        Get
            Return GetString("FaxAddressPrefix")
        End Get
    End Property

    Public ReadOnly Property FaxAddressSuffix() As String
        Get
            Return GetString("FaxAddressSuffix")
        End Get
    End Property

    Public ReadOnly Property FaxCodeBase() As Integer
        Get
            Return GetInteger("FaxCodeBase")
        End Get
    End Property

    Public ReadOnly Property FaxEncoding() As Integer
        Get
            Return GetInteger("FaxEncoding")
        End Get
    End Property

    Public ReadOnly Property FaxFormat() As Integer
        Get
            Return GetInteger("FaxFormat")
        End Get
    End Property

    Public ReadOnly Property FaxSendAsAttachment() As Boolean
        Get
            Return GetBoolean("FaxSendAsAttachment")
        End Get
    End Property

    Public ReadOnly Property FaxSMTPAccount() As String
        Get
            Return GetString("FaxSMTPAccount")
        End Get
    End Property

    Public ReadOnly Property FaxSMTPAuthentication() As Integer
        Get
            Return GetInteger("FaxSMTPAuthentication")
        End Get
    End Property

    Public ReadOnly Property FaxSMTPFrom() As String
        Get
            Return GetString("FaxSMTPFrom")
        End Get
    End Property

    ''' <summary>
    ''' This goes through GetPassword, with the same decryption rule as SMTPPassword.
    ''' </summary>
    Public ReadOnly Property FaxSMTPPassword() As String
        Get
            Return GetPassword("FaxSMTPPassword")
        End Get
    End Property

    Public ReadOnly Property FaxSMTPPort() As Integer
        Get
            Return GetInteger("FaxSMTPPort")
        End Get
    End Property

    Public ReadOnly Property FaxSMTPServer() As String
        Get
            Return GetString("FaxSMTPServer")
        End Get
    End Property

    Public ReadOnly Property FaxSMTPSSLTLS() As Integer
        Get
            Return GetInteger("FaxSMTPSSLTLS")
        End Get
    End Property

    Public ReadOnly Property FaxSMTPStartTLS() As Boolean
        Get
            Return GetBoolean("FaxSMTPStartTLS")
        End Get
    End Property

    ''' <summary>
    ''' This goes through GetConnection, so a row of TypeID 5 or 6 is assembled from server,
    ''' database, user and password.
    ''' </summary>
    Public ReadOnly Property FCTDSN() As String
        Get
            Return GetConnection("FCTDSN")
        End Get
    End Property

    Public ReadOnly Property FiscalEnd() As String
        Get
            Return GetString("FiscalEnd")
        End Get
    End Property

    Public ReadOnly Property FiscalStart() As String
        Get
            Return GetString("FiscalStart")
        End Get
    End Property

    Public ReadOnly Property ForceCallDependencies() As Integer
        Get
            Return GetInteger("ForceCallDependencies")
        End Get
    End Property

    Public ReadOnly Property ForceCommentsOnClose() As Boolean
        Get
            Return GetBoolean("ForceCommentsOnClose")
        End Get
    End Property

    Public ReadOnly Property FormsModule() As Boolean
        Get
            Return GetBoolean("FormsModule")
        End Get
    End Property

    Public ReadOnly Property IxvadorAssets() As Boolean
        Get
            Return GetBoolean("IxvadorAssets")
        End Get
    End Property

    ''' <summary>
    ''' This is assembled by GetConnection like the other DSN settings.
    ''' </summary>
    Public ReadOnly Property IxvadorAssetsDSN() As String
        Get
            Return GetConnection("IxvadorAssetsDSN")
        End Get
    End Property

    Public ReadOnly Property IxvadorSurveyDSN() As String
        Get
            Return GetConnection("IxvadorSurveyDSN")
        End Get
    End Property

    Public ReadOnly Property IxvadorSurveys() As Boolean
        Get
            Return GetBoolean("IxvadorSurveys")
        End Get
    End Property

    Public ReadOnly Property IxvadorSurveyURL() As String
        Get
            Return GetString("IxvadorSurveyURL")
        End Get
    End Property

    Public ReadOnly Property KBArticlePrefix() As String
        Get
            Return GetString("KBArticlePrefix")
        End Get
    End Property

    Public ReadOnly Property KBBaseURL() As String
        Get
            Return GetString("KBBaseURL")
        End Get
    End Property

    Public ReadOnly Property KBSearchModule() As Integer
        Get
            Return GetInteger("KBSearchModule")
        End Get
    End Property

    Public ReadOnly Property LexiconFile() As String
        Get
            Return GetString("LexiconFile")
        End Get
    End Property

    Public ReadOnly Property LogFilesRetentionDays() As Integer
        Get
            Return GetInteger("LogFilesRetentionDays")
        End Get
    End Property

    Public ReadOnly Property MailboxAuthMode() As Integer
        Get
            Return GetInteger("MailboxAuthMode")
        End Get
    End Property

    ''' <summary>
    ''' This is decrypted through GetPassword when UNPWDEncryption is 1 or 2.
    ''' </summary>
    Public ReadOnly Property MailboxPassword() As String
        Get
            Return GetPassword("MailboxPassword")
        End Get
    End Property

    Public ReadOnly Property MailboxPort() As Integer
        Get
            Return GetInteger("MailboxPort")
        End Get
    End Property

    Public ReadOnly Property MailboxProfile() As String
        Get
            Return GetString("MailboxProfile")
        End Get
    End Property

    Public ReadOnly Property MailboxProtocol() As Integer
        Get
            Return GetInteger("MailboxProtocol")
        End Get
    End Property

    Public ReadOnly Property MailboxSSL() As Boolean
        Get
            Return GetBoolean("MailboxSSL")
        End Get
    End Property

    Public ReadOnly Property MailFormat() As Integer
        Get
            Return GetInteger("MailFormat")
        End Get
    End Property

    Public ReadOnly Property MailServer() As String
        Get
            Return GetString("MailServer")
        End Get
    End Property

    Public ReadOnly Property MailServerTimeout() As Integer
        Get
            Return GetInteger("MailServerTimeout")
        End Get
    End Property

    Public ReadOnly Property ManualClientDetails() As Integer
        Get
            Return GetInteger("ManualClientDetails")
        End Get
    End Property

    Public ReadOnly Property MapAPIKey() As String
        Get
            Return GetString("MapAPIKey")
        End Get
    End Property

    Public ReadOnly Property MapAPIMethod() As Integer
        Get
            Return GetInteger("MapAPIMethod")
        End Get
    End Property

    Public ReadOnly Property MaxContactsPerSearch() As Integer
        Get
            Return GetInteger("MaxContactsPerSearch")
        End Get
    End Property

    Public ReadOnly Property MaxDownloadRetries() As Integer
        Get
            Return GetInteger("MaxDownloadRetries")
        End Get
    End Property

    Public ReadOnly Property MaxLogFileSize() As Integer
        Get
            Return GetInteger("MaxLogFileSize")
        End Get
    End Property

    ''' <summary>
    ''' The three menu buttons, their links and tooltips are nine separate rows, each read on its
    ''' own with "" as the default.
    ''' </summary>
    Public ReadOnly Property MenuButton1() As String
        Get
            Return GetString("MenuButton1")
        End Get
    End Property

    Public ReadOnly Property MenuButton2() As String
        Get
            Return GetString("MenuButton2")
        End Get
    End Property

    Public ReadOnly Property MenuButton3() As String
        Get
            Return GetString("MenuButton3")
        End Get
    End Property

    Public ReadOnly Property MenuButtonLink1() As String
        Get
            Return GetString("MenuButtonLink1")
        End Get
    End Property

    Public ReadOnly Property MenuButtonLink2() As String
        Get
            Return GetString("MenuButtonLink2")
        End Get
    End Property

    Public ReadOnly Property MenuButtonLink3() As String
        Get
            Return GetString("MenuButtonLink3")
        End Get
    End Property

    Public ReadOnly Property MenuButtonToolTip1() As String
        Get
            Return GetString("MenuButtonToolTip1")
        End Get
    End Property

    Public ReadOnly Property MenuButtonToolTip2() As String
        Get
            Return GetString("MenuButtonToolTip2")
        End Get
    End Property

    Public ReadOnly Property MenuButtonToolTip3() As String
        Get
            Return GetString("MenuButtonToolTip3")
        End Get
    End Property

    Public ReadOnly Property MultiMailbox() As Boolean
        Get
            Return GetBoolean("MultiMailbox")
        End Get
    End Property

    Public ReadOnly Property MyHome() As Boolean
        Get
            Return GetBoolean("MyHome")
        End Get
    End Property

    Public ReadOnly Property MyHomeMain() As String
        Get
            Return GetString("MyHomeMain")
        End Get
    End Property

    Public ReadOnly Property MyHomeNavigation() As String
        Get
            Return GetString("MyHomeNavigation")
        End Get
    End Property

    Public ReadOnly Property NotifyOnClose() As Boolean
        Get
            Return GetBoolean("NotifyOnClose")
        End Get
    End Property

    Public ReadOnly Property NotifyOnOpen() As Boolean
        Get
            Return GetBoolean("NotifyOnOpen")
        End Get
    End Property

    Public ReadOnly Property NotifyOwnerOnEmailUpdateFromRequestor() As Boolean
        Get
            Return GetBoolean("NotifyOwnerOnEmailUpdateFromRequestor")
        End Get
    End Property

    Public ReadOnly Property NotifyParentCall() As Integer
        Get
            Return GetInteger("NotifyParentCall")
        End Get
    End Property

    Public ReadOnly Property NotifyParentChangeRequest() As Integer
        Get
            Return GetInteger("NotifyParentChangeRequest")
        End Get
    End Property

    Public ReadOnly Property NotifyParentProblem() As Integer
        Get
            Return GetInteger("NotifyParentProblem")
        End Get
    End Property

    Public ReadOnly Property NumClassificationLevel() As Integer
        Get
            Return GetInteger("NumClassificationLevel")
        End Get
    End Property

    Public ReadOnly Property OwnerIsCallWatcher() As Boolean
        Get
            Return GetBoolean("OwnerIsCallWatcher")
        End Get
    End Property

    ''' <summary>
    ''' The default is 20 when the row is missing or not numeric.
    ''' </summary>
    Public ReadOnly Property PageSize() As Integer
        Get
            Return GetInteger("PageSize", 20)
        End Get
    End Property

    Public ReadOnly Property PasswordResetTemplateID() As Integer
        Get
            Return GetInteger("PasswordResetTemplateID")
        End Get
    End Property

    Public ReadOnly Property PreviewPane() As Integer
        Get
            Return GetInteger("PreviewPane")
        End Get
    End Property

    Public ReadOnly Property PriorityDueDateChangedPrompt() As Boolean
        Get
            Return GetBoolean("PriorityDueDateChangedPrompt")
        End Get
    End Property

    Public ReadOnly Property ProblemTagPrefix() As String
        Get
            Return GetString("ProblemTagPrefix")
        End Get
    End Property

    Public ReadOnly Property ProblemTagSuffix() As String
        Get
            Return GetString("ProblemTagSuffix")
        End Get
    End Property

    Public ReadOnly Property ProcessMailBody() As Integer
        Get
            Return GetInteger("ProcessMailBody")
        End Get
    End Property

    Public ReadOnly Property ProxyDomain() As String
        Get
            Return GetString("ProxyDomain")
        End Get
    End Property

    ''' <summary>
    ''' This is decrypted through GetPassword like the other password settings.
    ''' </summary>
    Public ReadOnly Property ProxyPassword() As String
        Get
            Return GetPassword("ProxyPassword")
        End Get
    End Property

    ''' <summary>
    ''' This is kept as a String, unlike the Integer SMTP and mailbox ports, so "8080" stays text
    ''' and a missing row gives "".
    ''' </summary>
    Public ReadOnly Property ProxyPort() As String
        Get
            Return GetString("ProxyPort")
        End Get
    End Property

    Public ReadOnly Property ProxyURL() As String
        Get
            Return GetString("ProxyURL")
        End Get
    End Property

    Public ReadOnly Property ProxyUsername() As String
        Get
            Return GetString("ProxyUsername")
        End Get
    End Property

    Public ReadOnly Property ReadingPane() As Boolean
        Get
            Return GetBoolean("ReadingPane")
        End Get
    End Property

    Public ReadOnly Property RedirectQueue() As Integer
        Get
            Return GetInteger("RedirectQueue")
        End Get
    End Property

    Public ReadOnly Property RedirectTag() As String
        Get
            Return GetString("RedirectTag")
        End Get
    End Property

    Public ReadOnly Property Refresh1() As Integer
        Get
            Return GetInteger("Refresh1")
        End Get
    End Property

    ''' <summary>
    ''' The DateFormatTools constructor takes this as its region. A stored "-2" gives -2
    ''' (UnitedStates2Digit), and a missing row gives 0.
    ''' </summary>
    Public ReadOnly Property Region() As Integer
        Get
            Return GetInteger("Region")
        End Get
    End Property

    Public ReadOnly Property RemoveDomainFromUsername() As Boolean
        Get
            Return GetBoolean("RemoveDomainFromUsername")
        End Get
    End Property

    Public ReadOnly Property RenderEMLAttachments() As Boolean
        Get
            Return GetBoolean("RenderEMLAttachments")
        End Get
    End Property

    Public ReadOnly Property ReOpenClosed() As Boolean
        Get
            Return GetBoolean("ReOpenClosed")
        End Get
    End Property

    Public ReadOnly Property RestrictQueueAssignment() As Boolean
        Get
            Return GetBoolean("RestrictQueueAssignment")
        End Get
    End Property

    Public ReadOnly Property RouteCcAsTo() As Boolean
        Get
            Return GetBoolean("RouteCcAsTo")
        End Get
    End Property

    Public ReadOnly Property SearchModule() As Integer
        Get
            Return GetInteger("SearchModule")
        End Get
    End Property

    ''' <summary>
    ''' The default is 20, the same as PageSize and CRMPageSize.
    ''' </summary>
    Public ReadOnly Property SearchPageSize() As Integer
        Get
            Return GetInteger("SearchPageSize", 20)
        End Get
    End Property

    Public ReadOnly Property SearchPostMonth() As Integer
        Get
            Return GetInteger("SearchPostMonth")
        End Get
    End Property

    Public ReadOnly Property SearchPreMonth() As Integer
        Get
            Return GetInteger("SearchPreMonth")
        End Get
    End Property

    Public ReadOnly Property ServiceRefresh() As Integer
        Get
            Return GetInteger("ServiceRefresh")
        End Get
    End Property

    Public ReadOnly Property ShowCallComments() As Boolean
        Get
            Return GetBoolean("ShowCallComments")
        End Get
    End Property

    Public ReadOnly Property ShowCallTools() As Boolean
        Get
            Return GetBoolean("ShowCallTools")
        End Get
    End Property

    Public ReadOnly Property ShowCorrespondenceHistory() As Boolean
        Get
            Return GetBoolean("ShowCorrespondenceHistory")
        End Get
    End Property

    Public ReadOnly Property ShowCustomButtonBar() As Boolean
        Get
            Return GetBoolean("ShowCustomButtonBar")
        End Get
    End Property

    Public ReadOnly Property ShowPriorityLabel() As Integer
        Get
            Return GetInteger("ShowPriorityLabel")
        End Get
    End Property

    Public ReadOnly Property ShowProblemTools() As Boolean
        Get
            Return GetBoolean("ShowProblemTools")
        End Get
    End Property

    Public ReadOnly Property ShowTutorialOnStartup() As Boolean
        Get
            Return GetBoolean("ShowTutorialOnStartup")
        End Get
    End Property

    ''' <summary>
    ''' This is the SiteID row of tbl_ApplicationSettings, read as an integer with a default of 0.
    ''' </summary>
    Public ReadOnly Property SiteID() As Integer
        Get
            Return GetInteger("SiteID")
        End Get
    End Property

    Public ReadOnly Property SLALookup() As Boolean
        Get
            Return GetBoolean("SLALookup")
        End Get
    End Property

    Public ReadOnly Property SMTPAccount() As String
        Get
            Return GetString("SMTPAccount")
        End Get
    End Property

    Public ReadOnly Property SMTPAuthentication() As Integer
        Get
            Return GetInteger("SMTPAuthentication")
        End Get
    End Property

    Public ReadOnly Property SMTPDateHeaderFormat() As String
        Get
            Return GetString("SMTPDateHeaderFormat")
        End Get
    End Property

    Public ReadOnly Property SMTPDateHeaderTimeZone() As String
        Get
            Return GetString("SMTPDateHeaderTimeZone")
        End Get
    End Property

    Public ReadOnly Property SMTPLog() As Boolean
        Get
            Return GetBoolean("SMTPLog")
        End Get
    End Property

    ''' <summary>
    ''' This is decrypted through GetPassword when UNPWDEncryption is 1 or 2, and otherwise returned
    ''' as stored.
    ''' </summary>
    Public ReadOnly Property SMTPPassword() As String
        Get
            Return GetPassword("SMTPPassword")
        End Get
    End Property

    Public ReadOnly Property SMTPPort() As Integer
        Get
            Return GetInteger("SMTPPort")
        End Get
    End Property

    Public ReadOnly Property SMTPRetries() As Integer
        Get
            Return GetInteger("SMTPRetries")
        End Get
    End Property

    Public ReadOnly Property SMTPServer() As String
        Get
            Return GetString("SMTPServer")
        End Get
    End Property

    Public ReadOnly Property SMTPServer2() As String
        Get
            Return GetString("SMTPServer2")
        End Get
    End Property

    Public ReadOnly Property SMTPSSLTLS() As Integer
        Get
            Return GetInteger("SMTPSSLTLS")
        End Get
    End Property

    Public ReadOnly Property SMTPStartTLS() As Boolean
        Get
            Return GetBoolean("SMTPStartTLS")
        End Get
    End Property

    ''' <summary>
    ''' The default 30 applies only when the row is missing or not numeric; a stored "0" is returned
    ''' as 0.
    ''' </summary>
    Public ReadOnly Property SQLCommandTimeout() As Integer
        Get
            Return GetInteger("SQLCommandTimeout", 30)
        End Get
    End Property

    Public ReadOnly Property SysAdminEmail() As String
        Get
            Return GetString("SysAdminEmail")
        End Get
    End Property

    Public ReadOnly Property SysServiceDomain() As String
        Get
            Return GetString("SysServiceDomain")
        End Get
    End Property

    ''' <summary>
    ''' This goes through GetPassword like the SMTP passwords.
    ''' </summary>
    Public ReadOnly Property SysServicePassword() As String
        Get
            Return GetPassword("SysServicePassword")
        End Get
    End Property

    Public ReadOnly Property SysServiceTimeout() As Integer
        Get
            Return GetInteger("SysServiceTimeout")
        End Get
    End Property

    Public ReadOnly Property SysServiceURL() As String
        Get
            Return GetString("SysServiceURL")
        End Get
    End Property

    Public ReadOnly Property SysServiceUserName() As String
        Get
            Return GetString("SysServiceUserName")
        End Get
    End Property

    Public ReadOnly Property TaskEscalation() As Boolean
        Get
            Return GetBoolean("TaskEscalation")
        End Get
    End Property

    Public ReadOnly Property TaskTagPrefix() As String
        Get
            Return GetString("TaskTagPrefix")
        End Get
    End Property

    Public ReadOnly Property TaskTagSuffix() As String
        Get
            Return GetString("TaskTagSuffix")
        End Get
    End Property

    Public ReadOnly Property TempFolder() As String
        Get
            Return GetString("TempFolder")
        End Get
    End Property

    ''' <summary>
    ''' GetPassword and GetConnection read this on every call. Only 1 and 2 lead to decryption; 0, a
    ''' missing row and any other number leave values as stored.
    ''' </summary>
    Public ReadOnly Property UNPWDEncryption() As Integer
        Get
            Return GetInteger("UNPWDEncryption")
        End Get
    End Property

    Public ReadOnly Property UpdateBodyCRTOBR() As Boolean
        Get
            Return GetBoolean("UpdateBodyCRTOBR")
        End Get
    End Property

    Public ReadOnly Property UpdateContactModule() As Integer
        Get
            Return GetInteger("UpdateContactModule")
        End Get
    End Property

    Public ReadOnly Property UpdateDueDateOnEmailUpdate() As Boolean
        Get
            Return GetBoolean("UpdateDueDateOnEmailUpdate")
        End Get
    End Property

    Public ReadOnly Property UseGUID() As Boolean
        Get
            Return GetBoolean("UseGUID")
        End Get
    End Property

    Public ReadOnly Property UseMasterCounters() As Boolean
        Get
            Return GetBoolean("UseMasterCounters")
        End Get
    End Property

    Public ReadOnly Property UserAccessAudit() As Boolean
        Get
            Return GetBoolean("UserAccessAudit")
        End Get
    End Property

    Public ReadOnly Property VelveRexContactLookupQuery() As String
        Get
            Return GetString("VelveRexContactLookupQuery")
        End Get
    End Property

    Public ReadOnly Property VersaAssets() As Boolean
        Get
            Return GetBoolean("VersaAssets")
        End Get
    End Property

    ''' <summary>
    ''' This is assembled by GetConnection like the other DSN settings.
    ''' </summary>
    Public ReadOnly Property VersaAssetsDSN() As String
        Get
            Return GetConnection("VersaAssetsDSN")
        End Get
    End Property

    ''' <summary>
    ''' The property name starts in lowercase; the case-insensitive lookup still finds a row stored
    ''' as "VersaChat".
    ''' </summary>
    Public ReadOnly Property versaChat() As Boolean
        Get
            Return GetBoolean("versaChat")
        End Get
    End Property

    ''' <summary>
    ''' This is assembled by GetConnection like the other DSN settings.
    ''' </summary>
    Public ReadOnly Property VersaSurveyDSN() As String
        Get
            Return GetConnection("VersaSurveyDSN")
        End Get
    End Property

    Public ReadOnly Property VersaSurveys() As Boolean
        Get
            Return GetBoolean("VersaSurveys")
        End Get
    End Property

    Public ReadOnly Property VersaSurveyURL() As String
        Get
            Return GetString("VersaSurveyURL")
        End Get
    End Property

    Public ReadOnly Property VIPColor() As String
        Get
            Return GetString("VIPColor")
        End Get
    End Property

    Public ReadOnly Property VIPTag() As String
        Get
            Return GetString("VIPTag")
        End Get
    End Property

    Public ReadOnly Property WarrantyNotification() As Integer
        Get
            Return GetInteger("WarrantyNotification")
        End Get
    End Property

    Public ReadOnly Property WarrantyNotificationTemplateID() As Integer
        Get
            Return GetInteger("WarrantyNotificationTemplateID")
        End Get
    End Property

    ''' <summary>
    ''' This is a plain integer through GetInteger, defaulting to 0 when the row is missing.
    ''' </summary>
    Public ReadOnly Property WeeksAvailableInTimesheet() As Integer
        Get
            Return GetInteger("WeeksAvailableInTimesheet")
        End Get
    End Property

#End Region

End Class
