''' <summary>
''' One CRM address, a row of tbl_VCRMAddresses. An address belongs to a parent (ParentID) of a
''' type (ParentTypeID: 1 organisation, 2 contact) and has a number per parent (1 the primary or
''' business address). Get_AddressDetails reads it by AddressID, or with AddressID empty by
''' parent, parent type and number; Set_AddressDetails updates it or adds it with a new AddressID.
''' </summary>
Public Class AddressDetails

    Public Property ConnectionString As String = ""
    Public Property AddressID As Guid = Guid.Empty
    Public Property ParentID As Guid = Guid.Empty
    Public Property ParentTypeID As Integer
    Public Property AddressNumber As Integer
    Public Property AddressTypeID As Integer
    Public Property AddressName As String = ""
    Public Property Address1 As String = ""
    Public Property Address2 As String = ""
    Public Property Address3 As String = ""
    Public Property City As String = ""
    Public Property StateID As Integer
    Public Property Zip As String = ""
    Public Property CountryID As Integer
    Public Property EmailAddress1 As String = ""
    Public Property EmailAddress2 As String = ""
    Public Property EmailAddress3 As String = ""
    Public Property Telephone1 As String = ""
    Public Property Telephone2 As String = ""
    Public Property Telephone3 As String = ""
    Public Property Fax1 As String = ""
    Public Property Fax2 As String = ""
    Public Property WebSiteURL As String = ""
    Public Property FTPSiteURL As String = ""
    Public Property IsMailingAddress As Boolean
    Public Property IsPrivate As Boolean
    Public Property LinkToOrganization As Boolean
    Public Property ScheduledMaintenance As Date
    Public Property MaintenanceNotes As String = ""
    Public Property CreatedBy As Integer
    Public Property LastUpdatedBy As Integer

    Public ReadOnly Property StateName As String = ""
    Public ReadOnly Property CountryName As String = ""
    Public ReadOnly Property DateEntered As Date
    Public ReadOnly Property LastUpdated As Date
    Public ReadOnly Property CreatedByName As String = ""
    Public ReadOnly Property LastUpdatedByName As String = ""

    ''' <summary>Reads the address. False (and blank values) when there is none.</summary>
    Public Function Get_AddressDetails() As Boolean
        ' The joins fetch the state and country names next to their IDs. Because they are outer
        ' joins, an address with no StateID or CountryID, or an unknown one, is still found and
        ' its name reads as "". The text ends in a space so either WHERE clause can be appended.
        Dim strSQL As String = "SELECT A.*, S.StateName AS StateNameText, C.CountryName AS CountryNameText FROM tbl_VCRMAddresses A " &
            "LEFT OUTER JOIN tbl_VCRMStateProvince S ON S.StateID = A.StateID LEFT OUTER JOIN tbl_VCRMCountries C ON C.CountryID = A.CountryID "
        Dim blnFound As Boolean = False
        Using cn As SqlConnection = CRMConnect(ConnectionString)
            Dim cmd As SqlCommand
            ' An empty AddressID selects the lookup by parent, parent type and number. A caller
            ' who knows only that it wants, say, the business address (number 1) of an
            ' organisation (type 1) can load it this way, and the row found then supplies the
            ' AddressID.
            If AddressID.Equals(Guid.Empty) Then
                cmd = CRMNewCommand(cn, strSQL & "WHERE A.ParentID = @ParentID AND A.ParentTypeID = @ParentTypeID AND A.AddressNumber = @AddressNumber",
                                 "@ParentID", ParentID, "@ParentTypeID", ParentTypeID, "@AddressNumber", AddressNumber)
            Else
                cmd = CRMNewCommand(cn, strSQL & "WHERE A.AddressID = @AddressID", "@AddressID", AddressID)
            End If
            Using dr As SqlDataReader = cmd.ExecuteReader()
                blnFound = dr.Read()
                ' The key and parent fields are overwritten only on a hit. On a miss they keep the
                ' caller's values, so a following Set_AddressDetails still knows where the address
                ' belongs, while every field below is blanked.
                If blnFound Then
                    AddressID = CRMGuid(dr("AddressID"))
                    ParentID = CRMGuid(dr("ParentID"))
                    ParentTypeID = CRMInt(dr("ParentTypeID"))
                    AddressNumber = CRMInt(dr("AddressNumber"))
                    AddressTypeID = CRMInt(dr("AddressTypeID"))
                End If
                ' Each field takes the row value on a hit and its blank value otherwise, so an
                ' object reused for a missing address carries no data from an earlier read.
                AddressName = If(blnFound, CRMStr(dr("AddressName")), "")
                Address1 = If(blnFound, CRMStr(dr("Address1")), "")
                Address2 = If(blnFound, CRMStr(dr("Address2")), "")
                Address3 = If(blnFound, CRMStr(dr("Address3")), "")
                City = If(blnFound, CRMStr(dr("City")), "")
                StateID = If(blnFound, CRMInt(dr("StateID")), 0)
                Zip = If(blnFound, CRMStr(dr("Zip")), "")
                CountryID = If(blnFound, CRMInt(dr("CountryID")), 0)
                EmailAddress1 = If(blnFound, CRMStr(dr("EmailAddress1")), "")
                EmailAddress2 = If(blnFound, CRMStr(dr("EmailAddress2")), "")
                EmailAddress3 = If(blnFound, CRMStr(dr("EmailAddress3")), "")
                Telephone1 = If(blnFound, CRMStr(dr("Telephone1")), "")
                Telephone2 = If(blnFound, CRMStr(dr("Telephone2")), "")
                Telephone3 = If(blnFound, CRMStr(dr("Telephone3")), "")
                Fax1 = If(blnFound, CRMStr(dr("Fax1")), "")
                Fax2 = If(blnFound, CRMStr(dr("Fax2")), "")
                ' The column is spelled WebsiteURL in the table, while the property is WebSiteURL.
                WebSiteURL = If(blnFound, CRMStr(dr("WebsiteURL")), "")
                FTPSiteURL = If(blnFound, CRMStr(dr("FTPSiteURL")), "")
                IsMailingAddress = If(blnFound, CRMBool(dr("IsMailingAddress")), False)
                IsPrivate = If(blnFound, CRMBool(dr("IsPrivate")), False)
                LinkToOrganization = If(blnFound, CRMBool(dr("LinkToOrganization")), False)
                ScheduledMaintenance = If(blnFound, CRMDate(dr("ScheduledMaintenance")), Date.MinValue)
                ' MaintenanceNotes is read from the column ScheduledMaintenanceNotes.
                MaintenanceNotes = If(blnFound, CRMStr(dr("ScheduledMaintenanceNotes")), "")
                CreatedBy = If(blnFound, CRMInt(dr("CreatedBy")), 0)
                LastUpdatedBy = If(blnFound, CRMInt(dr("LastUpdatedBy")), 0)
                ' The read-only values are set through their backing fields, and this is the only
                ' place they change. StateNameText and CountryNameText are the aliases given in
                ' the joins.
                _StateName = If(blnFound, CRMStr(dr("StateNameText")), "")
                _CountryName = If(blnFound, CRMStr(dr("CountryNameText")), "")
                _DateEntered = If(blnFound, CRMDate(dr("DateEntered")), Date.MinValue)
                _LastUpdated = If(blnFound, CRMDate(dr("LastUpdated")), Date.MinValue)
            End Using
            ' The command is chosen in two branches, so it sits outside a Using block and is
            ' disposed here before the connection is used again.
            cmd.Dispose()
            ' The names are looked up on the same connection after the reader is closed. On a
            ' miss, CreatedBy and LastUpdatedBy are 0, which CRMUserName turns into "" without
            ' running a query.
            _CreatedByName = CRMUserName(cn, CreatedBy)
            _LastUpdatedByName = CRMUserName(cn, LastUpdatedBy)
        End Using
        Return blnFound
    End Function

    ''' <summary>Writes the address; one not stored yet gets a new AddressID.</summary>
    Public Sub Set_AddressDetails()
        Using cn As SqlConnection = CRMConnect(ConnectionString)
            Dim blnExists As Boolean = False
            ' Without an AddressID, the address is matched by parent, parent type and number, as
            ' in Get_AddressDetails. A match adopts the stored AddressID, so the update lands on
            ' that row rather than adding a second address with the same number.
            If AddressID.Equals(Guid.Empty) Then
                Using cmd As SqlCommand = CRMNewCommand(cn, "SELECT AddressID FROM tbl_VCRMAddresses WHERE ParentID = @ParentID AND ParentTypeID = @ParentTypeID AND AddressNumber = @AddressNumber",
                                                     "@ParentID", ParentID, "@ParentTypeID", ParentTypeID, "@AddressNumber", AddressNumber)
                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        If dr.Read() Then
                            AddressID = CRMGuid(dr("AddressID"))
                            blnExists = True
                        End If
                    End Using
                End Using
                ' No match means a new address. A fresh Guid is made here and stays in AddressID
                ' for the caller after the insert.
                If Not blnExists Then AddressID = Guid.NewGuid()
            Else
                ' A given AddressID that is not yet in the table is inserted under that same ID,
                ' not a new one.
                blnExists = CRMExists(cn, "SELECT AddressID FROM tbl_VCRMAddresses WHERE AddressID = @AddressID", "@AddressID", AddressID)
            End If
            Dim strSQL As String
            If blnExists Then
                ' The update leaves CreatedBy and DateEntered as they were and sets LastUpdated to
                ' the current time.
                strSQL = "UPDATE tbl_VCRMAddresses SET ParentID = @ParentID, ParentTypeID = @ParentTypeID, AddressNumber = @AddressNumber, " &
                    "AddressTypeID = @AddressTypeID, AddressName = @AddressName, Address1 = @Address1, Address2 = @Address2, Address3 = @Address3, " &
                    "City = @City, StateID = @StateID, Zip = @Zip, CountryID = @CountryID, EmailAddress1 = @EmailAddress1, EmailAddress2 = @EmailAddress2, " &
                    "EmailAddress3 = @EmailAddress3, Telephone1 = @Telephone1, Telephone2 = @Telephone2, Telephone3 = @Telephone3, Fax1 = @Fax1, " &
                    "Fax2 = @Fax2, WebsiteURL = @WebsiteURL, FTPSiteURL = @FTPSiteURL, IsMailingAddress = @IsMailingAddress, IsPrivate = @IsPrivate, " &
                    "LinkToOrganization = @LinkToOrganization, ScheduledMaintenance = @ScheduledMaintenance, " &
                    "ScheduledMaintenanceNotes = @ScheduledMaintenanceNotes, LastUpdatedBy = @LastUpdatedBy, LastUpdated = @LastUpdated " &
                    "WHERE AddressID = @AddressID"
            Else
                ' DateEntered and LastUpdated both take @LastUpdated, so a new row records the
                ' same moment twice.
                strSQL = "INSERT INTO tbl_VCRMAddresses (AddressID, ParentID, ParentTypeID, AddressNumber, AddressTypeID, AddressName, Address1, " &
                    "Address2, Address3, City, StateID, Zip, CountryID, EmailAddress1, EmailAddress2, EmailAddress3, Telephone1, Telephone2, Telephone3, " &
                    "Fax1, Fax2, WebsiteURL, FTPSiteURL, IsMailingAddress, IsPrivate, LinkToOrganization, ScheduledMaintenance, " &
                    "ScheduledMaintenanceNotes, CreatedBy, DateEntered, LastUpdatedBy, LastUpdated) VALUES (@AddressID, @ParentID, @ParentTypeID, " &
                    "@AddressNumber, @AddressTypeID, @AddressName, @Address1, @Address2, @Address3, @City, @StateID, @Zip, @CountryID, @EmailAddress1, " &
                    "@EmailAddress2, @EmailAddress3, @Telephone1, @Telephone2, @Telephone3, @Fax1, @Fax2, @WebsiteURL, @FTPSiteURL, @IsMailingAddress, " &
                    "@IsPrivate, @LinkToOrganization, @ScheduledMaintenance, @ScheduledMaintenanceNotes, @CreatedBy, @LastUpdated, @LastUpdatedBy, @LastUpdated)"
            End If
            ' One parameter list serves both statements, and the update leaves @CreatedBy unused.
            ' Through CRMAddParam, an empty ParentID or a ScheduledMaintenance of Date.MinValue is
            ' stored as NULL.
            CRMExecute(cn, strSQL, "@AddressID", AddressID, "@ParentID", ParentID, "@ParentTypeID", ParentTypeID, "@AddressNumber", AddressNumber,
                    "@AddressTypeID", AddressTypeID, "@AddressName", AddressName, "@Address1", Address1, "@Address2", Address2,
                    "@Address3", Address3, "@City", City, "@StateID", StateID, "@Zip", Zip, "@CountryID", CountryID,
                    "@EmailAddress1", EmailAddress1, "@EmailAddress2", EmailAddress2, "@EmailAddress3", EmailAddress3,
                    "@Telephone1", Telephone1, "@Telephone2", Telephone2, "@Telephone3", Telephone3, "@Fax1", Fax1, "@Fax2", Fax2,
                    "@WebsiteURL", WebSiteURL, "@FTPSiteURL", FTPSiteURL, "@IsMailingAddress", IsMailingAddress, "@IsPrivate", IsPrivate,
                    "@LinkToOrganization", LinkToOrganization, "@ScheduledMaintenance", ScheduledMaintenance,
                    "@ScheduledMaintenanceNotes", MaintenanceNotes, "@CreatedBy", CreatedBy, "@LastUpdatedBy", LastUpdatedBy, "@LastUpdated", Now)
        End Using
    End Sub

End Class
