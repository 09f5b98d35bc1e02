''' <summary>
''' A contact's link to an organisation with the job held there: a row of
''' tbl_VCRMContactOrganization keyed by ContactID and OrganizationNumber (1 is the contact's
''' primary organisation). Name1 is the organisation name typed on the link when no
''' organisation record is linked; read back it shows the linked organisation's name.
''' </summary>
Public Class BusinessDetails

    Public Property ConnectionString As String = ""
    Public Property ContactID As Guid = Guid.Empty
    Public Property OrganizationNumber As Integer
    Public Property OrganizationID As Guid = Guid.Empty
    Public Property AddressID As Guid = Guid.Empty
    Public Property Name1 As String = ""
    Public Property JobTitle As String = ""
    Public Property EmployeeID As String = ""
    Public Property OrganizationLevel1 As String = ""
    Public Property OrganizationLevel2 As String = ""
    Public Property OrganizationLevel3 As String = ""
    Public Property OrganizationLevel4 As String = ""
    Public Property ManagerName As String = ""
    Public Property ManagerPhone As String = ""
    Public Property AssistantName As String = ""
    Public Property AssistantPhone As String = ""
    Public Property Notes As String = ""
    Public Property IsPrimaryOrganization As Boolean
    Public Property ScheduledMaintenance As Date
    Public Property ScheduledMaintenanceNotes As String = ""
    Public Property CreatedBy As Integer
    Public Property LastUpdatedBy As Integer

    Public ReadOnly Property DateEntered As Date
    Public ReadOnly Property LastUpdated As Date
    Public ReadOnly Property CreatedByName As String = ""
    Public ReadOnly Property LastUpdatedByName As String = ""

    ''' <summary>Reads the link with ContactID and OrganizationNumber. False when there is none.</summary>
    Public Function GetContactOrganization() As Boolean
        Dim blnFound As Boolean = False
        Using cn As SqlConnection = CRMConnect(ConnectionString)
            ' The outer join brings in the linked organisation's name as OrgName. A link with no
            ' OrganizationID, or one whose organisation row is gone, is still read, with OrgName
            ' NULL.
            Using cmd As SqlCommand = CRMNewCommand(cn, "SELECT CO.*, O.Name1 AS OrgName FROM tbl_VCRMContactOrganization CO LEFT OUTER JOIN tbl_VCRMOrganization O " &
                    "ON O.OrganizationID = CO.OrganizationID WHERE CO.ContactID = @ContactID AND CO.OrganizationNumber = @OrganizationNumber",
                    "@ContactID", ContactID, "@OrganizationNumber", OrganizationNumber)
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    ' The properties are filled only on a hit. On a miss they keep their previous
                    ' values, so check the result before using them.
                    If dr.Read() Then
                        blnFound = True
                        OrganizationID = CRMGuid(dr("OrganizationID"))
                        AddressID = CRMGuid(dr("AddressID"))
                        Name1 = CRMStr(dr("Name1"))
                        ' The organisation's own name replaces the typed Name1 only when an
                        ' organisation is linked and its name is not blank. For example, a link to
                        ' an organisation named "X" with Name1 "Y" reads back "X", while a link
                        ' with no OrganizationID keeps "Y". A read followed by
                        ' SetContactOrganization therefore writes the organisation's name into the
                        ' link's own Name1 column.
                        If Not OrganizationID.Equals(Guid.Empty) AndAlso CRMStr(dr("OrgName")) <> "" Then Name1 = CRMStr(dr("OrgName"))
                        JobTitle = CRMStr(dr("JobTitle"))
                        EmployeeID = CRMStr(dr("EmployeeID"))
                        OrganizationLevel1 = CRMStr(dr("OrganizationLevel1"))
                        OrganizationLevel2 = CRMStr(dr("OrganizationLevel2"))
                        OrganizationLevel3 = CRMStr(dr("OrganizationLevel3"))
                        OrganizationLevel4 = CRMStr(dr("OrganizationLevel4"))
                        ManagerName = CRMStr(dr("ManagerName"))
                        ManagerPhone = CRMStr(dr("ManagerPhone"))
                        AssistantName = CRMStr(dr("AssistantName"))
                        AssistantPhone = CRMStr(dr("AssistantPhone"))
                        Notes = CRMStr(dr("Notes"))
                        IsPrimaryOrganization = CRMBool(dr("IsPrimaryOrganization"))
                        ScheduledMaintenance = CRMDate(dr("ScheduledMaintenance"))
                        ScheduledMaintenanceNotes = CRMStr(dr("ScheduledMaintenanceNotes"))
                        CreatedBy = CRMInt(dr("CreatedBy"))
                        LastUpdatedBy = CRMInt(dr("LastUpdatedBy"))
                        ' The read-only dates are set through their backing fields. DateEntered is
                        ' written to the table only when the row is inserted.
                        _DateEntered = CRMDate(dr("DateEntered"))
                        _LastUpdated = CRMDate(dr("LastUpdated"))
                    End If
                End Using
            End Using
            ' The user names are looked up on the same connection after the reader is closed, and
            ' only on a hit. On a miss the names from any earlier read stay.
            If blnFound Then
                _CreatedByName = CRMUserName(cn, CreatedBy)
                _LastUpdatedByName = CRMUserName(cn, LastUpdatedBy)
            End If
        End Using
        Return blnFound
    End Function

    ''' <summary>Writes the link, adding it when the contact has no organisation with this number.</summary>
    Public Sub SetContactOrganization()
        ' ContactID must be set first. An empty Guid is sent as NULL, which matches no existing
        ' link.
        Using cn As SqlConnection = CRMConnect(ConnectionString)
            Dim strSQL As String
            ' A further organisation not yet numbered (0) takes the contact's next number, which the caller reads back.
            If OrganizationNumber < 1 Then
                ' This is MAX + 1 over this contact's rows. With numbers 1 and 2 stored, the new
                ' link is 3. With none stored, ISNULL gives 0 + 1 = 1, which makes the new link
                ' the primary organisation.
                OrganizationNumber = CInt(CRMNewCommand(cn, "SELECT ISNULL(MAX(OrganizationNumber), 0) + 1 FROM tbl_VCRMContactOrganization WHERE ContactID = @ContactID",
                    "@ContactID", ContactID).ExecuteScalar())
            End If
            ' Existence is decided by contact and number only, so saving with the number of an
            ' existing link overwrites that link, whatever organisation it pointed to. Either way
            ' the stored IsPrimaryOrganization is true for number 1 even when the property is
            ' False; the property itself is not changed.
            If CRMExists(cn, "SELECT ContactID FROM tbl_VCRMContactOrganization WHERE ContactID = @ContactID AND OrganizationNumber = @OrganizationNumber",
                      "@ContactID", ContactID, "@OrganizationNumber", OrganizationNumber) Then
                ' The update keeps CreatedBy and DateEntered. ContactID and OrganizationNumber
                ' identify the row and are not changed.
                strSQL = "UPDATE tbl_VCRMContactOrganization SET OrganizationID = @OrganizationID, AddressID = @AddressID, Name1 = @Name1, " &
                    "JobTitle = @JobTitle, EmployeeID = @EmployeeID, OrganizationLevel1 = @OrganizationLevel1, OrganizationLevel2 = @OrganizationLevel2, " &
                    "OrganizationLevel3 = @OrganizationLevel3, OrganizationLevel4 = @OrganizationLevel4, ManagerName = @ManagerName, " &
                    "ManagerPhone = @ManagerPhone, AssistantName = @AssistantName, AssistantPhone = @AssistantPhone, Notes = @Notes, " &
                    "IsPrimaryOrganization = @IsPrimaryOrganization, ScheduledMaintenance = @ScheduledMaintenance, " &
                    "ScheduledMaintenanceNotes = @ScheduledMaintenanceNotes, LastUpdatedBy = @LastUpdatedBy, LastUpdated = @LastUpdated " &
                    "WHERE ContactID = @ContactID AND OrganizationNumber = @OrganizationNumber"
            Else
                ' A new row gets DateEntered and LastUpdated from the same @LastUpdated value.
                strSQL = "INSERT INTO tbl_VCRMContactOrganization (ContactID, OrganizationNumber, OrganizationID, AddressID, Name1, JobTitle, EmployeeID, " &
                    "OrganizationLevel1, OrganizationLevel2, OrganizationLevel3, OrganizationLevel4, ManagerName, ManagerPhone, AssistantName, " &
                    "AssistantPhone, Notes, IsPrimaryOrganization, ScheduledMaintenance, ScheduledMaintenanceNotes, CreatedBy, DateEntered, " &
                    "LastUpdatedBy, LastUpdated) VALUES (@ContactID, @OrganizationNumber, @OrganizationID, @AddressID, @Name1, @JobTitle, @EmployeeID, " &
                    "@OrganizationLevel1, @OrganizationLevel2, @OrganizationLevel3, @OrganizationLevel4, @ManagerName, @ManagerPhone, @AssistantName, " &
                    "@AssistantPhone, @Notes, @IsPrimaryOrganization, @ScheduledMaintenance, @ScheduledMaintenanceNotes, @CreatedBy, @LastUpdated, " &
                    "@LastUpdatedBy, @LastUpdated)"
            End If
            ' Organisation number 1 is the contact's primary organisation.
            CRMExecute(cn, strSQL, "@ContactID", ContactID, "@OrganizationNumber", OrganizationNumber, "@OrganizationID", OrganizationID,
                    "@AddressID", AddressID, "@Name1", Name1, "@JobTitle", JobTitle, "@EmployeeID", EmployeeID,
                    "@OrganizationLevel1", OrganizationLevel1, "@OrganizationLevel2", OrganizationLevel2, "@OrganizationLevel3", OrganizationLevel3,
                    "@OrganizationLevel4", OrganizationLevel4, "@ManagerName", ManagerName, "@ManagerPhone", ManagerPhone,
                    "@AssistantName", AssistantName, "@AssistantPhone", AssistantPhone, "@Notes", Notes,
                    "@IsPrimaryOrganization", IsPrimaryOrganization OrElse OrganizationNumber = 1, "@ScheduledMaintenance", ScheduledMaintenance,
                    "@ScheduledMaintenanceNotes", ScheduledMaintenanceNotes, "@CreatedBy", CreatedBy, "@LastUpdatedBy", LastUpdatedBy, "@LastUpdated", Now)
        End Using
    End Sub

End Class
