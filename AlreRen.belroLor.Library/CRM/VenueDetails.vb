''' <summary>
''' A venue of CRM functions, a row of tbl_VCRMVenue keyed by VenueID. Its address is the
''' AddressDetails with ParentID VenueID, ParentTypeID 3 and AddressNumber 1 (AddressID).
''' SetVenueDetails adds it with a new VenueID when it is not stored yet.
''' </summary>
Public Class VenueDetails

    Public Property ConnectionString As String = ""
    Public Property VenueID As Guid = Guid.Empty
    Public Property Name1 As String = ""
    Public Property Name2 As String = ""
    Public Property Location1 As String = ""
    Public Property Location2 As String = ""
    Public Property Location3 As String = ""
    Public Property Location4 As String = ""
    Public Property ScheduledMaintenance As Date
    Public Property MaintenanceNotes As String = ""
    Public Property CreatedBy As Integer
    Public Property LastUpdatedBy As Integer

    Public ReadOnly Property AddressID As Guid = Guid.Empty
    Public ReadOnly Property DateEntered As Date
    Public ReadOnly Property LastUpdated As Date
    Public ReadOnly Property CreatedByName As String = ""
    Public ReadOnly Property LastUpdatedByName As String = ""

    Public Function GetVenueDetails() As Boolean
        Dim blnFound As Boolean = False
        Using cn As SqlConnection = CRMConnect(ConnectionString)
            Using cmd As SqlCommand = CRMNewCommand(cn, "SELECT * FROM tbl_VCRMVenue WHERE VenueID = @VenueID", "@VenueID", VenueID)
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    If dr.Read() Then
                        blnFound = True
                        Name1 = CRMStr(dr("VenueName1"))
                        Name2 = CRMStr(dr("VenueName2"))
                        Location1 = CRMStr(dr("VenueLocation1"))
                        Location2 = CRMStr(dr("VenueLocation2"))
                        Location3 = CRMStr(dr("VenueLocation3"))
                        Location4 = CRMStr(dr("VenueLocation4"))
                        ScheduledMaintenance = CRMDate(dr("ScheduledMaintenance"))
                        MaintenanceNotes = CRMStr(dr("ScheduledMaintenanceNotes"))
                        CreatedBy = CRMInt(dr("CreatedBy"))
                        LastUpdatedBy = CRMInt(dr("LastUpdatedBy"))
                        _DateEntered = CRMDate(dr("DateEntered"))
                        _LastUpdated = CRMDate(dr("LastUpdated"))
                    End If
                End Using
            End Using
            If blnFound Then
                Using cmd As SqlCommand = CRMNewCommand(cn, "SELECT AddressID FROM tbl_VCRMAddresses WHERE ParentID = @VenueID AND ParentTypeID = 3 AND AddressNumber = 1", "@VenueID", VenueID)
                    _AddressID = CRMGuid(cmd.ExecuteScalar())
                End Using
                _CreatedByName = CRMUserName(cn, CreatedBy)
                _LastUpdatedByName = CRMUserName(cn, LastUpdatedBy)
            End If
        End Using
        Return blnFound
    End Function

    Public Sub SetVenueDetails()
        Using cn As SqlConnection = CRMConnect(ConnectionString)
            Dim blnExists As Boolean = False
            If VenueID.Equals(Guid.Empty) Then
                VenueID = Guid.NewGuid()
            Else
                blnExists = CRMExists(cn, "SELECT VenueID FROM tbl_VCRMVenue WHERE VenueID = @VenueID", "@VenueID", VenueID)
            End If
            Dim strSQL As String
            If blnExists Then
                strSQL = "UPDATE tbl_VCRMVenue SET VenueName1 = @Name1, VenueName2 = @Name2, VenueLocation1 = @Location1, VenueLocation2 = @Location2, " &
                    "VenueLocation3 = @Location3, VenueLocation4 = @Location4, ScheduledMaintenance = @ScheduledMaintenance, " &
                    "ScheduledMaintenanceNotes = @MaintenanceNotes, LastUpdatedBy = @LastUpdatedBy, LastUpdated = @LastUpdated WHERE VenueID = @VenueID"
            Else
                strSQL = "INSERT INTO tbl_VCRMVenue (VenueID, VenueName1, VenueName2, VenueLocation1, VenueLocation2, VenueLocation3, VenueLocation4, " &
                    "ScheduledMaintenance, ScheduledMaintenanceNotes, CreatedBy, DateEntered, LastUpdatedBy, LastUpdated, ToBeDeleted) VALUES (@VenueID, " &
                    "@Name1, @Name2, @Location1, @Location2, @Location3, @Location4, @ScheduledMaintenance, @MaintenanceNotes, @CreatedBy, @LastUpdated, " &
                    "@LastUpdatedBy, @LastUpdated, 0)"
            End If
            CRMExecute(cn, strSQL, "@VenueID", VenueID, "@Name1", Name1, "@Name2", Name2, "@Location1", Location1, "@Location2", Location2,
                       "@Location3", Location3, "@Location4", Location4, "@ScheduledMaintenance", ScheduledMaintenance,
                       "@MaintenanceNotes", MaintenanceNotes, "@CreatedBy", CreatedBy, "@LastUpdatedBy", LastUpdatedBy, "@LastUpdated", Now)
        End Using
    End Sub

End Class
