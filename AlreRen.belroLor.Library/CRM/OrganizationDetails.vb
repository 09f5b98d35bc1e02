''' <summary>
''' One CRM organisation, a row of tbl_VCRMOrganization keyed by OrganizationID. Set_OrganizationDetails
''' adds the row with a new OrganizationID when it is empty or not stored yet, else updates it.
''' </summary>
Public Class OrganizationDetails

    Public Property ConnectionString As String = ""
    Public Property OrganizationID As Guid = Guid.Empty
    Public Property Name1 As String = ""
    Public Property Name2 As String = ""
    Public Property Description As String = ""
    ''' <summary>
    ''' Guid.Empty means no stored primary contact. Get_OrganizationDetails may replace it with a
    ''' contact found through the organisation link.
    ''' </summary>
    Public Property PrimaryContactID As Guid = Guid.Empty
    Public Property AccountManagerID As Integer
    Public Property LeadSourceID As Integer
    Public Property OrganizationTypeID As Integer
    Public Property IndustryID As Integer
    Public Property ContactMethodID As Integer
    Public Property RatingID As Integer
    Public Property DoNotEMail As Boolean
    Public Property DoNotMail As Boolean
    Public Property DoNotPhone As Boolean
    Public Property DoNotFax As Boolean
    Public Property ScheduledMaintenance As Date
    Public Property ScheduledMaintenanceNotes As String = ""
    Public Property CreatedBy As Integer
    Public Property LastUpdatedBy As Integer

    ''' <summary>
    ''' Built by Get_OrganizationDetails from the contact's first, middle and last names. It is
    ''' never stored by Set_OrganizationDetails.
    ''' </summary>
    Public ReadOnly Property PrimaryContact As String = ""
    Public ReadOnly Property AccountManagerName As String = ""
    Public ReadOnly Property DateEntered As Date
    Public ReadOnly Property LastUpdated As Date
    Public ReadOnly Property CreatedByName As String = ""
    Public ReadOnly Property LastUpdatedByName As String = ""

    ''' <summary>
    ''' Reads the organisation. Without a stored primary contact, the first contact whose
    ''' organisation number OrganizationNumber is this organisation stands as primary contact.
    ''' </summary>
    Public Function Get_OrganizationDetails(ByVal OrganizationNumber As Integer) As Boolean
        ' blnFound lets the reader close before the same connection runs the contact and user-name
        ' queries.
        Dim blnFound As Boolean = False
        Using cn As SqlConnection = CRMConnect(ConnectionString)
            Using cmd As SqlCommand = CRMNewCommand(cn, "SELECT * FROM tbl_VCRMOrganization WHERE OrganizationID = @OrganizationID", "@OrganizationID", OrganizationID)
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    If dr.Read() Then
                        blnFound = True
                        Name1 = CRMStr(dr("Name1"))
                        Name2 = CRMStr(dr("Name2"))
                        Description = CRMStr(dr("Description"))
                        PrimaryContactID = CRMGuid(dr("PrimaryContactID"))
                        AccountManagerID = CRMInt(dr("AccountManagerID"))
                        LeadSourceID = CRMInt(dr("LeadSourceID"))
                        OrganizationTypeID = CRMInt(dr("OrganizationTypeID"))
                        IndustryID = CRMInt(dr("IndustryID"))
                        ContactMethodID = CRMInt(dr("ContactMethodID"))
                        RatingID = CRMInt(dr("RatingID"))
                        DoNotEMail = CRMBool(dr("DoNotEMail"))
                        DoNotMail = CRMBool(dr("DoNotMail"))
                        DoNotPhone = CRMBool(dr("DoNotPhone"))
                        DoNotFax = CRMBool(dr("DoNotFax"))
                        ScheduledMaintenance = CRMDate(dr("ScheduledMaintenance"))
                        ScheduledMaintenanceNotes = CRMStr(dr("ScheduledMaintenanceNotes"))
                        CreatedBy = CRMInt(dr("CreatedBy"))
                        LastUpdatedBy = CRMInt(dr("LastUpdatedBy"))
                        _DateEntered = CRMDate(dr("DateEntered"))
                        _LastUpdated = CRMDate(dr("LastUpdated"))
                    End If
                End Using
            End Using
            ' A missing organisation returns False before any contact or name lookup, leaving the
            ' read-only values untouched.
            If Not blnFound Then Return False
            Dim cmdContact As SqlCommand
            ' With no stored primary contact, the fallback searches the contact-organisation links
            ' for this organisation and the given OrganizationNumber.
            If PrimaryContactID.Equals(Guid.Empty) Then
                cmdContact = CRMNewCommand(cn, "SELECT C.ContactID, C.FirstName, C.MiddleName, C.LastName FROM tbl_VCRMContact C INNER JOIN tbl_VCRMContactOrganization CO " &
                    "ON CO.ContactID = C.ContactID WHERE CO.OrganizationID = @OrganizationID AND CO.OrganizationNumber = @OrganizationNumber",
                    "@OrganizationID", OrganizationID, "@OrganizationNumber", OrganizationNumber)
            Else
                ' With a stored PrimaryContactID, that contact is read directly and
                ' OrganizationNumber is not used.
                cmdContact = CRMNewCommand(cn, "SELECT ContactID, FirstName, MiddleName, LastName FROM tbl_VCRMContact WHERE ContactID = @ContactID", "@ContactID", PrimaryContactID)
            End If
            Using dr As SqlDataReader = cmdContact.ExecuteReader()
                ' If the fallback matches several contacts, the first row the reader returns is
                ' used. With no match, PrimaryContactID and PrimaryContact keep their previous
                ' values.
                If dr.Read() Then
                    ' A contact found by the fallback becomes PrimaryContactID in memory, so a
                    ' later Set_OrganizationDetails would store it.
                    PrimaryContactID = CRMGuid(dr("ContactID"))
                    ' Middle and last names are appended only when non-empty. First "Ann", middle
                    ' "" and last "Lee" gives "Ann Lee"; an empty first name gives " Lee", which
                    ' the Trim below turns into "Lee".
                    _PrimaryContact = CRMStr(dr("FirstName"))
                    If CRMStr(dr("MiddleName")) <> "" Then _PrimaryContact &= " " & CRMStr(dr("MiddleName"))
                    If CRMStr(dr("LastName")) <> "" Then _PrimaryContact &= " " & CRMStr(dr("LastName"))
                    _PrimaryContact = Trim(_PrimaryContact)
                End If
            End Using
            ' cmdContact is not inside a Using, so it is disposed here, after its reader has
            ' closed.
            cmdContact.Dispose()
            ' These lookups run on the same connection once the contact reader is closed.
            _AccountManagerName = CRMUserName(cn, AccountManagerID)
            _CreatedByName = CRMUserName(cn, CreatedBy)
            _LastUpdatedByName = CRMUserName(cn, LastUpdatedBy)
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Saves the organisation as an update when the ID is already stored, else as an insert.
    ''' </summary>
    Public Sub Set_OrganizationDetails()
        Using cn As SqlConnection = CRMConnect(ConnectionString)
            Dim blnExists As Boolean = False
            ' An empty OrganizationID gets a fresh Guid and no existence check, so the insert
            ' branch runs.
            If OrganizationID.Equals(Guid.Empty) Then
                OrganizationID = Guid.NewGuid()
            Else
                ' A given ID that is not stored is inserted under that ID.
                blnExists = CRMExists(cn, "SELECT OrganizationID FROM tbl_VCRMOrganization WHERE OrganizationID = @OrganizationID", "@OrganizationID", OrganizationID)
            End If
            Dim strSQL As String
            If blnExists Then
                ' The update leaves CreatedBy, DateEntered, IsDisabled, ToBeDeleted and
                ' RecordLockedBy as they are.
                strSQL = "UPDATE tbl_VCRMOrganization SET Name1 = @Name1, Name2 = @Name2, Description = @Description, PrimaryContactID = @PrimaryContactID, " &
                    "AccountManagerID = @AccountManagerID, LeadSourceID = @LeadSourceID, OrganizationTypeID = @OrganizationTypeID, IndustryID = @IndustryID, " &
                    "ContactMethodID = @ContactMethodID, RatingID = @RatingID, DoNotEMail = @DoNotEMail, DoNotMail = @DoNotMail, DoNotPhone = @DoNotPhone, " &
                    "DoNotFax = @DoNotFax, ScheduledMaintenance = @ScheduledMaintenance, ScheduledMaintenanceNotes = @ScheduledMaintenanceNotes, " &
                    "LastUpdatedBy = @LastUpdatedBy, LastUpdated = @LastUpdated WHERE OrganizationID = @OrganizationID"
            Else
                ' A new organisation starts with IsDisabled, ToBeDeleted and RecordLockedBy set to
                ' the literal 0. DateEntered takes the same @LastUpdated time.
                strSQL = "INSERT INTO tbl_VCRMOrganization (OrganizationID, Name1, Name2, Description, PrimaryContactID, AccountManagerID, LeadSourceID, " &
                    "OrganizationTypeID, IndustryID, ContactMethodID, RatingID, DoNotEMail, DoNotMail, DoNotPhone, DoNotFax, ScheduledMaintenance, " &
                    "ScheduledMaintenanceNotes, CreatedBy, DateEntered, LastUpdatedBy, LastUpdated, IsDisabled, ToBeDeleted, RecordLockedBy) VALUES (" &
                    "@OrganizationID, @Name1, @Name2, @Description, @PrimaryContactID, @AccountManagerID, @LeadSourceID, @OrganizationTypeID, @IndustryID, " &
                    "@ContactMethodID, @RatingID, @DoNotEMail, @DoNotMail, @DoNotPhone, @DoNotFax, @ScheduledMaintenance, @ScheduledMaintenanceNotes, " &
                    "@CreatedBy, @LastUpdated, @LastUpdatedBy, @LastUpdated, 0, 0, 0)"
            End If
            ' One parameter list serves both statements, and Now is taken once here for
            ' @LastUpdated. The UPDATE does not use @CreatedBy.
            CRMExecute(cn, strSQL, "@OrganizationID", OrganizationID, "@Name1", Name1, "@Name2", Name2, "@Description", Description,
                    "@PrimaryContactID", PrimaryContactID, "@AccountManagerID", AccountManagerID, "@LeadSourceID", LeadSourceID,
                    "@OrganizationTypeID", OrganizationTypeID, "@IndustryID", IndustryID, "@ContactMethodID", ContactMethodID,
                    "@RatingID", RatingID, "@DoNotEMail", DoNotEMail, "@DoNotMail", DoNotMail, "@DoNotPhone", DoNotPhone,
                    "@DoNotFax", DoNotFax, "@ScheduledMaintenance", ScheduledMaintenance, "@ScheduledMaintenanceNotes", ScheduledMaintenanceNotes,
                    "@CreatedBy", CreatedBy, "@LastUpdatedBy", LastUpdatedBy, "@LastUpdated", Now)
        End Using
    End Sub

End Class
