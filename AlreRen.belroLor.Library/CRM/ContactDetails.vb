''' <summary>
''' One velveRex CRM contact, a row of tbl_VCRMContact keyed by ContactID. Set ConnectionString
''' and ContactID, then Get_ContactDetails fills the properties; Set_ContactDetails writes them
''' back, adding the row (with a new ContactID when it is empty) if it is not there yet.
''' OrganizationID, AddressID and OrganizationName come from the contact's organisation number 1
''' (tbl_VCRMContactOrganization).
''' </summary>
Public Class ContactDetails

    ''' <summary>
    ''' Each of Get_ContactDetails, GetContactDetailsByName and Set_ContactDetails opens its own
    ''' connection with CRMConnect from this string, so it must be set before any of them is called.
    ''' </summary>
    Public Property ConnectionString As String = ""
    ''' <summary>
    ''' Guid.Empty marks a contact that is not stored yet, and Set_ContactDetails gives it a new
    ''' Guid before inserting. Load overwrites it with the ID of the row it finds, so after a lookup
    ''' by name it holds the matched contact's ID.
    ''' </summary>
    Public Property ContactID As Guid = Guid.Empty
    Public Property Salutation As String = ""
    Public Property FirstName As String = ""
    Public Property MiddleName As String = ""
    Public Property LastName As String = ""
    Public Property KnownAs As String = ""
    Public Property Postnominals As String = ""
    Public Property Username As String = ""
    Public Property ContactTypeID As Integer
    Public Property GenderID As Integer
    Public Property MaritalID As Integer
    Public Property RatingID As Integer
    Public Property ContactMethodID As Integer
    ''' <summary>
    ''' Birthday and Anniversary are filled through CRMDate on reading and are sent back unchanged
    ''' as parameters on saving.
    ''' </summary>
    Public Property Birthday As Date
    Public Property Anniversary As Date
    Public Property SpousesName As String = ""
    Public Property Notes As String = ""
    Public Property DoNotEMail As Boolean
    Public Property DoNotMail As Boolean
    Public Property DoNotPhone As Boolean
    Public Property DoNotFax As Boolean
    Public Property CanLogon As Boolean
    Public Property CanManageProfile As Boolean
    Public Property Culture As String = ""
    Public Property Timezone As String = ""
    Public Property SupportEmail As String = ""
    Public Property SupportSubject As String = ""
    Public Property TrackJob As Boolean
    Public Property TrackName As Boolean
    Public Property ScheduledMaintenance As Date
    Public Property ScheduledMaintenanceNotes As String = ""
    ''' <summary>
    ''' Only the INSERT in Set_ContactDetails writes CreatedBy. The UPDATE leaves the stored creator
    ''' as it is, so changing this on an existing contact has no effect in the table.
    ''' </summary>
    Public Property CreatedBy As Integer
    Public Property LastUpdatedBy As Integer
    ''' <summary>
    ''' Load sets this from the organisation's Name1, or from the link's own Name1 when the link has
    ''' no OrganizationID. Set_ContactDetails never writes it.
    ''' </summary>
    Public Property OrganizationName As String = ""

    ''' <summary>
    ''' Nothing means "not set" and leaves the stored password untouched. Any other value, including
    ''' "", is written by the extra UPDATE at the end of Set_ContactDetails.
    ''' </summary>
    Private strPassword As String = Nothing
    ''' <summary>The stored (already encrypted) password. Left unset, Set_ContactDetails keeps the stored one.</summary>
    Public WriteOnly Property Password As String
        Set(ByVal Value As String)
            strPassword = Value
        End Set
    End Property

    ''' <summary>
    ''' These are set only by Load, through their backing fields. Set_ContactDetails writes Now to
    ''' the table but does not refresh them, so after a save they keep the values last read.
    ''' </summary>
    Public ReadOnly Property DateEntered As Date
    Public ReadOnly Property LastUpdated As Date
    Public ReadOnly Property CreatedByName As String = ""
    Public ReadOnly Property LastUpdatedByName As String = ""
    ''' <summary>
    ''' These stay Guid.Empty when the contact has no link with OrganizationNumber 1.
    ''' Set_ContactDetails does not write tbl_VCRMContactOrganization, so they are read-only here.
    ''' </summary>
    Public ReadOnly Property OrganizationID As Guid = Guid.Empty
    Public ReadOnly Property AddressID As Guid = Guid.Empty

    ''' <summary>
    ''' Both SELECTs share this column list, so every column that Load reads by name must appear in
    ''' it. A column missing from the list makes the reader's name indexer throw.
    ''' </summary>
    Private Const FIELDS As String = "ContactID, Salutation, FirstName, MiddleName, LastName, KnownAs, Postnominals, Username, " &
        "ContactTypeID, GenderID, MaritalID, RatingID, ContactMethodID, Birthday, Anniversary, SpousesName, Notes, DoNotEMail, DoNotMail, " &
        "DoNotPhone, DoNotFax, CanLogon, CanManageProfile, Culture, Timezone, SupportEmail, SupportSubject, TrackJob, TrackName, " &
        "ScheduledMaintenance, ScheduledMaintenanceNotes, CreatedBy, DateEntered, LastUpdatedBy, LastUpdated"

    ''' <summary>Reads the contact with ContactID. False when there is none.</summary>
    Public Function Get_ContactDetails() As Boolean
        ' The connection is disposed after Load returns, which includes the user-name and
        ' organisation queries that Load runs on it.
        Using cn As SqlConnection = CRMConnect(ConnectionString)
            Return Load(cn, "SELECT " & FIELDS & " FROM tbl_VCRMContact WHERE ContactID = @ContactID", "@ContactID", ContactID)
        End Using
    End Function

    ''' <summary>
    ''' Finds a contact by a full name typed as "First Last" or "First Middle Last" (the first match).
    ''' </summary>
    Public Function GetContactDetailsByName(ByVal FullName As String) As Boolean
        ' Doubled apostrophes are undone first, so a name escaped for SQL text such as O''Brien
        ' matches the stored O'Brien. The name is then trimmed and split on single spaces; runs of
        ' spaces produce empty elements.
        Dim aName() As String = Split(Trim(Replace(FullName, "''", "'")), " ")
        Dim strFirst As String = aName(0)
        Dim strLast As String = ""
        Dim strMiddle As String = ""
        ' With a single word, strLast stays "", so the query below looks for LastName = ''.
        If aName.Length > 1 Then strLast = aName(aName.Length - 1)
        ' This joins every word between the first and the last. For example, "Mary Ann Lee Smith"
        ' gives four parts: strFirst "Mary", strMiddle "Ann Lee" (start 1, count 2) and strLast
        ' "Smith".
        If aName.Length > 2 Then strMiddle = String.Join(" ", aName, 1, aName.Length - 2)
        Using cn As SqlConnection = CRMConnect(ConnectionString)
            ' Three or more words must match MiddleName exactly. Two words ignore MiddleName, so
            ' "Mary Smith" also finds a stored Mary Ann Smith.
            If aName.Length > 2 Then
                ' Rows flagged ToBeDeleted are skipped here and in the two-word query, but
                ' Get_ContactDetails by ID has no such filter.
                Return Load(cn, "SELECT " & FIELDS & " FROM tbl_VCRMContact WHERE FirstName = @FirstName AND MiddleName = @MiddleName AND LastName = @LastName AND (ToBeDeleted IS NULL OR ToBeDeleted = 0)",
                            "@FirstName", strFirst, "@MiddleName", strMiddle, "@LastName", strLast)
            End If
            Return Load(cn, "SELECT " & FIELDS & " FROM tbl_VCRMContact WHERE FirstName = @FirstName AND LastName = @LastName AND (ToBeDeleted IS NULL OR ToBeDeleted = 0)",
                        "@FirstName", strFirst, "@LastName", strLast)
        End Using
    End Function

    ''' <summary>
    ''' NamesAndValues alternates parameter names and values and is passed to CRMNewCommand. Only
    ''' the first row is used. When no row is found, no property changes and the result is False.
    ''' </summary>
    Private Function Load(ByVal cn As SqlConnection, ByVal strSQL As String, ByVal ParamArray NamesAndValues() As Object) As Boolean
        Dim blnFound As Boolean = False
        Using cmd As SqlCommand = CRMNewCommand(cn, strSQL, NamesAndValues)
            Using dr As SqlDataReader = cmd.ExecuteReader()
                If dr.Read() Then
                    blnFound = True
                    ' ContactID is replaced here so that the organisation query below, and the
                    ' caller, use the ID of the row found.
                    ContactID = CRMGuid(dr("ContactID"))
                    Salutation = CRMStr(dr("Salutation"))
                    FirstName = CRMStr(dr("FirstName"))
                    MiddleName = CRMStr(dr("MiddleName"))
                    LastName = CRMStr(dr("LastName"))
                    KnownAs = CRMStr(dr("KnownAs"))
                    Postnominals = CRMStr(dr("Postnominals"))
                    Username = CRMStr(dr("Username"))
                    ContactTypeID = CRMInt(dr("ContactTypeID"))
                    GenderID = CRMInt(dr("GenderID"))
                    MaritalID = CRMInt(dr("MaritalID"))
                    RatingID = CRMInt(dr("RatingID"))
                    ContactMethodID = CRMInt(dr("ContactMethodID"))
                    Birthday = CRMDate(dr("Birthday"))
                    Anniversary = CRMDate(dr("Anniversary"))
                    SpousesName = CRMStr(dr("SpousesName"))
                    Notes = CRMStr(dr("Notes"))
                    DoNotEMail = CRMBool(dr("DoNotEMail"))
                    DoNotMail = CRMBool(dr("DoNotMail"))
                    DoNotPhone = CRMBool(dr("DoNotPhone"))
                    DoNotFax = CRMBool(dr("DoNotFax"))
                    CanLogon = CRMBool(dr("CanLogon"))
                    CanManageProfile = CRMBool(dr("CanManageProfile"))
                    Culture = CRMStr(dr("Culture"))
                    Timezone = CRMStr(dr("Timezone"))
                    SupportEmail = CRMStr(dr("SupportEmail"))
                    SupportSubject = CRMStr(dr("SupportSubject"))
                    TrackJob = CRMBool(dr("TrackJob"))
                    TrackName = CRMBool(dr("TrackName"))
                    ScheduledMaintenance = CRMDate(dr("ScheduledMaintenance"))
                    ScheduledMaintenanceNotes = CRMStr(dr("ScheduledMaintenanceNotes"))
                    CreatedBy = CRMInt(dr("CreatedBy"))
                    ' Read-only auto-properties are assigned through their generated backing
                    ' fields.
                    _DateEntered = CRMDate(dr("DateEntered"))
                    LastUpdatedBy = CRMInt(dr("LastUpdatedBy"))
                    _LastUpdated = CRMDate(dr("LastUpdated"))
                End If
            End Using
        End Using
        ' These lookups run only after the first reader has been disposed, because a SqlConnection
        ' allows one open reader unless MARS is enabled.
        If blnFound Then
            _CreatedByName = CRMUserName(cn, CreatedBy)
            _LastUpdatedByName = CRMUserName(cn, LastUpdatedBy)
            ' Only the link with OrganizationNumber 1 is read. The LEFT OUTER JOIN keeps the link
            ' row even when it has no matching organisation.
            Using cmd As SqlCommand = CRMNewCommand(cn, "SELECT CO.OrganizationID, CO.AddressID, CO.Name1 AS LinkName, O.Name1 AS OrgName " &
                    "FROM tbl_VCRMContactOrganization CO LEFT OUTER JOIN tbl_VCRMOrganization O ON O.OrganizationID = CO.OrganizationID " &
                    "WHERE CO.ContactID = @ContactID AND CO.OrganizationNumber = 1", "@ContactID", ContactID)
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    If dr.Read() Then
                        _OrganizationID = CRMGuid(dr("OrganizationID"))
                        _AddressID = CRMGuid(dr("AddressID"))
                        OrganizationName = CRMStr(dr("OrgName"))
                        ' When the link holds no organisation ID, the name typed on the link
                        ' itself is used instead.
                        If _OrganizationID.Equals(Guid.Empty) Then OrganizationName = CRMStr(dr("LinkName"))
                    End If
                End Using
            End Using
        End If
        Return blnFound
    End Function

    ''' <summary>Writes the contact; a new one gets a new ContactID.</summary>
    Public Sub Set_ContactDetails()
        Using cn As SqlConnection = CRMConnect(ConnectionString)
            Dim blnExists As Boolean = False
            ' An empty ID always leads to an INSERT. A non-empty ID that is not in the table is
            ' also inserted, under that same ID.
            If ContactID.Equals(Guid.Empty) Then
                ContactID = Guid.NewGuid()
            Else
                blnExists = CRMExists(cn, "SELECT ContactID FROM tbl_VCRMContact WHERE ContactID = @ContactID", "@ContactID", ContactID)
            End If
            Dim strSQL As String
            If blnExists Then
                strSQL = "UPDATE tbl_VCRMContact SET Salutation = @Salutation, FirstName = @FirstName, MiddleName = @MiddleName, LastName = @LastName, " &
                    "KnownAs = @KnownAs, Postnominals = @Postnominals, Username = @Username, ContactTypeID = @ContactTypeID, GenderID = @GenderID, " &
                    "MaritalID = @MaritalID, RatingID = @RatingID, ContactMethodID = @ContactMethodID, Birthday = @Birthday, Anniversary = @Anniversary, " &
                    "SpousesName = @SpousesName, Notes = @Notes, DoNotEMail = @DoNotEMail, DoNotMail = @DoNotMail, DoNotPhone = @DoNotPhone, " &
                    "DoNotFax = @DoNotFax, CanLogon = @CanLogon, CanManageProfile = @CanManageProfile, Culture = @Culture, Timezone = @Timezone, " &
                    "SupportEmail = @SupportEmail, SupportSubject = @SupportSubject, TrackJob = @TrackJob, TrackName = @TrackName, " &
                    "ScheduledMaintenance = @ScheduledMaintenance, ScheduledMaintenanceNotes = @ScheduledMaintenanceNotes, " &
                    "LastUpdatedBy = @LastUpdatedBy, LastUpdated = @LastUpdated WHERE ContactID = @ContactID"
            Else
                ' A new row takes @LastUpdated (Now) for both DateEntered and LastUpdated, and
                ' starts with IsDisabled, ToBeDeleted and RecordLockedBy at 0.
                strSQL = "INSERT INTO tbl_VCRMContact (ContactID, Salutation, FirstName, MiddleName, LastName, KnownAs, Postnominals, Username, " &
                    "ContactTypeID, GenderID, MaritalID, RatingID, ContactMethodID, Birthday, Anniversary, SpousesName, Notes, DoNotEMail, DoNotMail, " &
                    "DoNotPhone, DoNotFax, CanLogon, CanManageProfile, Culture, Timezone, SupportEmail, SupportSubject, TrackJob, TrackName, " &
                    "ScheduledMaintenance, ScheduledMaintenanceNotes, CreatedBy, DateEntered, LastUpdatedBy, LastUpdated, IsDisabled, ToBeDeleted, RecordLockedBy) " &
                    "VALUES (@ContactID, @Salutation, @FirstName, @MiddleName, @LastName, @KnownAs, @Postnominals, @Username, " &
                    "@ContactTypeID, @GenderID, @MaritalID, @RatingID, @ContactMethodID, @Birthday, @Anniversary, @SpousesName, @Notes, @DoNotEMail, @DoNotMail, " &
                    "@DoNotPhone, @DoNotFax, @CanLogon, @CanManageProfile, @Culture, @Timezone, @SupportEmail, @SupportSubject, @TrackJob, @TrackName, " &
                    "@ScheduledMaintenance, @ScheduledMaintenanceNotes, @CreatedBy, @LastUpdated, @LastUpdatedBy, @LastUpdated, 0, 0, 0)"
            End If
            ' One parameter list serves both statements. The UPDATE does not use @CreatedBy, and
            ' @LastUpdated is Now rather than the LastUpdated property.
            CRMExecute(cn, strSQL, "@ContactID", ContactID, "@Salutation", Salutation, "@FirstName", FirstName, "@MiddleName", MiddleName,
                    "@LastName", LastName, "@KnownAs", KnownAs, "@Postnominals", Postnominals, "@Username", Username,
                    "@ContactTypeID", ContactTypeID, "@GenderID", GenderID, "@MaritalID", MaritalID, "@RatingID", RatingID,
                    "@ContactMethodID", ContactMethodID, "@Birthday", Birthday, "@Anniversary", Anniversary, "@SpousesName", SpousesName,
                    "@Notes", Notes, "@DoNotEMail", DoNotEMail, "@DoNotMail", DoNotMail, "@DoNotPhone", DoNotPhone, "@DoNotFax", DoNotFax,
                    "@CanLogon", CanLogon, "@CanManageProfile", CanManageProfile, "@Culture", Culture, "@Timezone", Timezone,
                    "@SupportEmail", SupportEmail, "@SupportSubject", SupportSubject, "@TrackJob", TrackJob, "@TrackName", TrackName,
                    "@ScheduledMaintenance", ScheduledMaintenance, "@ScheduledMaintenanceNotes", ScheduledMaintenanceNotes,
                    "@CreatedBy", CreatedBy, "@LastUpdatedBy", LastUpdatedBy, "@LastUpdated", Now)
            ' The password is written in its own UPDATE after the row exists, so it works the same
            ' way for new and existing contacts.
            If strPassword IsNot Nothing Then
                CRMExecute(cn, "UPDATE tbl_VCRMContact SET Password = @Password WHERE ContactID = @ContactID", "@Password", strPassword, "@ContactID", ContactID)
            End If
        End Using
    End Sub

End Class
