''' <summary>Correspondence, notes, contracts, account terms and venues kept against CRM records.</summary>
<Collection("CRMDatabase")>
Public Class RecordsOfAnOrganisationTests

    ''' <summary>
    ''' Saves an organisation with only a name and returns the ID assigned by that save, which the
    ''' later records use as their parent or owner.
    ''' </summary>
    Private Function NewOrganisation(strName As String) As Guid
        Dim oOrganization As New OrganizationDetails With {.ConnectionString = CRMDatabase.ConnectionString, .Name1 = strName}
        oOrganization.Set_OrganizationDetails()
        Return oOrganization.OrganizationID
    End Function

    <Fact>
    Public Sub CorrespondenceQueuedForMailing_IsWhat008Sends()
        Dim gOrg = NewOrganisation("Theta Travel")
        Dim oCorrespondence As New CorrespondenceDetails With {.ConnectionString = CRMDatabase.ConnectionString, .OrganizationID = gOrg,
            .CorrespondenceActionID = 1, .Subject = "Your quote", .Message = "<p>Attached.</p>", .MailFrom = "crm@localhost",
            .MailTo = "buyer@theta.example", .IsUnread = True, .PerformedOn = New Date(2026, 3, 1, 9, 30, 0)}
        ' CorrespondenceID starts empty, and the save is expected to assign a non-empty ID.
        oCorrespondence.SetCorrepondenceDetails()
        Assert.NotEqual(Guid.Empty, oCorrespondence.CorrespondenceID)

        ' The list page marks it read and queues it for sending.
        Dim oListed As New CorrespondenceDetails With {.ConnectionString = CRMDatabase.ConnectionString, .CorrespondenceID = oCorrespondence.CorrespondenceID,
            .IsUnread = False, .SendMail = True}
        ' Each of these three calls is made on an object holding only the ID and the relevant
        ' fields. The reload below still shows the subject, organisation and date from the first
        ' save, so each call must change only its own columns.
        oListed.SetCorrespondenceReadStatus()
        oListed.SetCorrespondenceSendStatus()
        oListed.SetCorrespondenceFlag(2)

        ' 008 briteLio picks correspondence up with this query.
        Dim objQueued = CRMDatabase.Scalar("SELECT Subject FROM tbl_VCRMCorrespondence WHERE SendMail = 1 AND ActionID IN (1,3,4) AND CorrespondenceID = @ID",
                                           New SqlParameter("@ID", oCorrespondence.CorrespondenceID))
        ' SendMail becomes 1 only after SetCorrespondenceSendStatus, and the ID keeps this test's
        ' row apart from any others. The row is returned only when the send queue's query would
        ' pick it up.
        Assert.Equal("Your quote", CStr(objQueued))

        Dim oReloaded As New CorrespondenceDetails With {.ConnectionString = CRMDatabase.ConnectionString, .CorrespondenceID = oCorrespondence.CorrespondenceID}
        Assert.True(oReloaded.GetCorrespondenceDetails())
        Assert.False(oReloaded.IsUnread)
        Assert.Equal(2, oReloaded.Flag)
        Assert.Equal(gOrg, oReloaded.OrganizationID)
        ' The time is given to the second, and the test expects it back exactly.
        Assert.Equal(New Date(2026, 3, 1, 9, 30, 0), oReloaded.PerformedOn)

        ' 009's correspondence list shows the same read state and flag.
        Using cn As New SqlConnection(CRMDatabase.ConnectionString)
            cn.Open()
            Using cmd As New SqlCommand("sp_Get_Correspondences_By_Page", cn) With {.CommandType = CommandType.StoredProcedure}
                ' The procedure takes its filter as SQL text. Limiting it to this one
                ' correspondence makes this row the only one, and so the first on page 1.
                cmd.Parameters.AddWithValue("@ReqCriteria", "WHERE tbl_VCRMCorrespondence.CorrespondenceID = '" & oCorrespondence.CorrespondenceID.ToString & "'")
                cmd.Parameters.AddWithValue("@UserID", 1)
                cmd.Parameters.AddWithValue("@SortBy", 1)
                cmd.Parameters.AddWithValue("@SortOrder", 0)
                cmd.Parameters.AddWithValue("@CurrentPage", 1)
                cmd.Parameters.AddWithValue("@PageSize", 10)
                ' TotalRecords is declared as an output parameter, but the test never reads it.
                cmd.Parameters.Add("@TotalRecords", SqlDbType.Int).Direction = ParameterDirection.Output
                Using dr = cmd.ExecuteReader()
                    Assert.True(dr.Read())
                    Assert.Equal(2, CInt(dr("Flag")))
                    Assert.False(CBool(dr("IsUnread")))
                End Using
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub NewContract_TakesTheNextNumber_AndKeepsItsAmountsAndDates()
        Dim gOrg = NewOrganisation("Iota Insurance")
        Dim oContract As New ContractDetails With {.ConnectionString = CRMDatabase.ConnectionString}
        ' The save does not assign the number; the caller takes it from Get_Next_ContractID. If
        ' this returns 7, the contract is saved as 7 and the next call must return 8, which holds
        ' only because tests in the collection run one at a time.
        Dim intNext = oContract.Get_Next_ContractID()
        oContract.ContractID = intNext
        oContract.OrganizationID = gOrg
        oContract.ContractTitle = "Support 2026"
        ' The amount goes in as text and is compared as a Double after reload, so its formatting
        ' does not matter. The empty Discount is expected to come back as "0".
        oContract.ContractAmount = "1250.50"
        oContract.Discount = ""
        oContract.StartDate = New Date(2026, 1, 1)
        ' Nothing for a Date in VB is Date.MinValue, which is also what the reload is expected to
        ' return.
        oContract.EndDate = Nothing
        oContract.Set_ContractDetails()

        Assert.Equal(intNext + 1, New ContractDetails With {.ConnectionString = CRMDatabase.ConnectionString}.Get_Next_ContractID())
        Dim oReloaded As New ContractDetails With {.ConnectionString = CRMDatabase.ConnectionString, .ContractID = intNext}
        Assert.True(oReloaded.Get_ContractDetails(1))
        Assert.Equal("Support 2026", oReloaded.ContractTitle)
        Assert.Equal(1250.5, CDbl(oReloaded.ContractAmount))
        Assert.Equal("0", oReloaded.Discount)
        Assert.Equal(New Date(2026, 1, 1), oReloaded.StartDate)
        Assert.Equal(Date.MinValue, oReloaded.EndDate)
        Assert.Equal(gOrg, oReloaded.OrganizationID)
    End Sub

    <Fact>
    Public Sub AccountTermsAndNotes_AreKeptWithTheOrganisation()
        Dim gOrg = NewOrganisation("Kappa Kitchens")
        Dim oAccount As New AccountDetails With {.ConnectionString = CRMDatabase.ConnectionString, .OrganizationID = gOrg,
            .BusinessNumber = "GB123", .CreditLimit = 5000, .Discount = 10, .TaxCodeID = 2}
        ' The account terms are keyed by OrganizationID alone, and Get_AccountInfo finds them
        ' again from that key.
        oAccount.Set_AccountInfo()
        Dim oReadBack As New AccountDetails With {.ConnectionString = CRMDatabase.ConnectionString, .OrganizationID = gOrg}
        oReadBack.Get_AccountInfo()
        Assert.Equal("GB123", oReadBack.BusinessNumber)
        Assert.Equal(5000.0, oReadBack.CreditLimit)
        Assert.Equal(10, oReadBack.Discount)

        Dim oNote As New NotesDetails With {.ConnectionString = CRMDatabase.ConnectionString, .ParentID = gOrg,
            .ParentTypeID = CRMLibrary.RecordTypeEnum.Organizations, .Subject = "Visit", .Body = "Met the buyer."}
        oNote.SetNoteDetails()
        Dim oNoteBack As New NotesDetails With {.ConnectionString = CRMDatabase.ConnectionString, .NoteID = oNote.NoteID}
        ' The reload has only the NoteID and is expected to restore the body and the parent ID.
        Assert.True(oNoteBack.GetNoteDetails())
        Assert.Equal("Met the buyer.", oNoteBack.Body)
        Assert.Equal(gOrg, oNoteBack.ParentID)
    End Sub

    <Fact>
    Public Sub Venue_FindsItsAddress()
        Dim oVenue As New VenueDetails With {.ConnectionString = CRMDatabase.ConnectionString, .Name1 = "Town Hall", .Location1 = "Main Room"}
        oVenue.SetVenueDetails()
        ' The address is saved against the venue's ID, with a parent type given as a number.
        Dim oAddress As New AddressDetails With {.ConnectionString = CRMDatabase.ConnectionString, .ParentID = oVenue.VenueID,
            .ParentTypeID = 3, .AddressNumber = 1, .Address1 = "1 Square"}
        oAddress.Set_AddressDetails()

        Dim oReloaded As New VenueDetails With {.ConnectionString = CRMDatabase.ConnectionString, .VenueID = oVenue.VenueID}
        Assert.True(oReloaded.GetVenueDetails())
        Assert.Equal("Town Hall", oReloaded.Name1)
        Assert.Equal("Main Room", oReloaded.Location1)
        ' The venue object never set AddressID, yet the reload is expected to expose the ID of the
        ' address saved against the venue.
        Assert.Equal(oAddress.AddressID, oReloaded.AddressID)
    End Sub

End Class
