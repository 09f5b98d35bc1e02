''' <summary>
''' Checks that organisations, contacts, addresses and the links between them survive a save and a
''' reload through the CRM detail classes, using the shared test database. SaveOrganisation writes
''' an organisation, a contact, the organisation's address and the contact-organisation link, in
''' that order, because each later record needs IDs assigned by the earlier saves. It then saves the
''' organisation a second time to set its primary contact, since the contact's ID exists only after
''' the contact's own save. The tests reload each record through fresh objects that hold only the
''' keys, then compare fields, including defaults for values that were never set. Where the classes
''' expose nothing, CRMDatabase.Scalar reads the tables directly to count rows or fetch a column.
''' </summary>
<Collection("CRMDatabase")>
Public Class OrganizationContactAddressTests

    ''' <summary>Saves an organisation with its office address and a primary contact linked to it, as 009's ManageOrganization does.</summary>
    Private Function SaveOrganisation(strName As String, strFirst As String, strLast As String, strEmail As String) As (Org As Guid, Contact As Guid, Address As Guid)
        Dim oOrganization As New OrganizationDetails With {.ConnectionString = CRMDatabase.ConnectionString, .Name1 = strName, .Name2 = "Ltd",
            .Description = "Customer since 2020", .IndustryID = 3, .DoNotFax = True, .CreatedBy = 1, .LastUpdatedBy = 1}
        oOrganization.Set_OrganizationDetails()

        Dim oContact As New ContactDetails With {.ConnectionString = CRMDatabase.ConnectionString, .Salutation = "Ms", .FirstName = strFirst,
            .LastName = strLast, .KnownAs = "Jo", .Username = strFirst.ToLower() & "." & strLast.ToLower(), .ContactTypeID = 1,
            .Birthday = New Date(1980, 5, 17), .CreatedBy = 1, .LastUpdatedBy = 1}
        ' The second test expects this value to stay in the Password column after the contact is
        ' loaded and saved again without Password being set.
        oContact.Password = "stored-secret"
        oContact.Set_ContactDetails()

        Dim oAddress As New AddressDetails With {.ConnectionString = CRMDatabase.ConnectionString, .ParentID = oOrganization.OrganizationID,
            .ParentTypeID = NameType.Organization, .AddressNumber = 1, .AddressTypeID = 1, .AddressName = strName, .Address1 = "1 High Street",
            .City = "Leeds", .Zip = "LS1 1AA", .CountryID = 0, .EmailAddress1 = strEmail, .Telephone1 = "0113 000000", .IsMailingAddress = True}
        oAddress.Set_AddressDetails()

        Dim oBusiness As New BusinessDetails With {.ConnectionString = CRMDatabase.ConnectionString, .ContactID = oContact.ContactID,
            .OrganizationNumber = 1, .OrganizationID = oOrganization.OrganizationID, .AddressID = oAddress.AddressID, .JobTitle = "Buyer"}
        oBusiness.SetContactOrganization()

        oOrganization.PrimaryContactID = oContact.ContactID
        ' This second save carries the OrganizationID assigned by the first one, so the reload
        ' test expects the same row to come back with the primary contact filled in.
        oOrganization.Set_OrganizationDetails()
        Return (oOrganization.OrganizationID, oContact.ContactID, oAddress.AddressID)
    End Function

    <Fact>
    Public Sub OrganisationWithContactAndAddress_SavedAndReloaded()
        Dim ids = SaveOrganisation("Acme Widgets", "Joanna", "Smith", "joanna.smith@acme.example")

        Dim oOrganization As New OrganizationDetails With {.ConnectionString = CRMDatabase.ConnectionString, .OrganizationID = ids.Org}
        Assert.True(oOrganization.Get_OrganizationDetails(1))
        Assert.Equal("Acme Widgets", oOrganization.Name1)
        Assert.Equal("Ltd", oOrganization.Name2)
        Assert.Equal("Customer since 2020", oOrganization.Description)
        Assert.Equal(3, oOrganization.IndustryID)
        Assert.True(oOrganization.DoNotFax)
        ' DoNotMail is never set, so False is the expected default.
        Assert.False(oOrganization.DoNotMail)
        Assert.Equal(ids.Contact, oOrganization.PrimaryContactID)
        ' PrimaryContact is expected to be built from the contact's first and last names, joined
        ' by one space.
        Assert.Equal("Joanna Smith", oOrganization.PrimaryContact)

        Dim oContact As New ContactDetails With {.ConnectionString = CRMDatabase.ConnectionString, .ContactID = ids.Contact}
        Assert.True(oContact.Get_ContactDetails())
        Assert.Equal("Ms", oContact.Salutation)
        Assert.Equal("Joanna", oContact.FirstName)
        Assert.Equal("Smith", oContact.LastName)
        ' MiddleName and Anniversary were never set, so they are expected to read back as an empty
        ' string and Date.MinValue.
        Assert.Equal("", oContact.MiddleName)
        Assert.Equal(New Date(1980, 5, 17), oContact.Birthday)
        Assert.Equal(Date.MinValue, oContact.Anniversary)
        ' The contact's organisation ID, address ID and organisation name come from the link saved
        ' through BusinessDetails, not from the contact's own save.
        Assert.Equal(ids.Org, oContact.OrganizationID)
        Assert.Equal(ids.Address, oContact.AddressID)
        Assert.Equal("Acme Widgets", oContact.OrganizationName)

        ' The address is looked up by parent, parent type and address number, with no AddressID
        ' given.
        Dim oAddress As New AddressDetails With {.ConnectionString = CRMDatabase.ConnectionString, .ParentID = ids.Org,
            .ParentTypeID = NameType.Organization, .AddressNumber = 1}
        Assert.True(oAddress.Get_AddressDetails())
        Assert.Equal(ids.Address, oAddress.AddressID)
        Assert.Equal("1 High Street", oAddress.Address1)
        Assert.Equal("Leeds", oAddress.City)
        Assert.Equal("joanna.smith@acme.example", oAddress.EmailAddress1)
        Assert.True(oAddress.IsMailingAddress)

        ' The link is read by contact and organisation number. The organisation's Name1 is
        ' expected to come back with it.
        Dim oBusiness As New BusinessDetails With {.ConnectionString = CRMDatabase.ConnectionString, .ContactID = ids.Contact, .OrganizationNumber = 1}
        Assert.True(oBusiness.GetContactOrganization())
        Assert.Equal("Buyer", oBusiness.JobTitle)
        Assert.Equal("Acme Widgets", oBusiness.Name1)
        Assert.Equal(ids.Address, oBusiness.AddressID)
    End Sub

    <Fact>
    Public Sub SavingAgain_UpdatesTheSameRows_AndKeepsAPasswordThatWasNotSet()
        Dim ids = SaveOrganisation("Beta Tools", "Peter", "Jones", "peter.jones@beta.example")

        Dim oContact As New ContactDetails With {.ConnectionString = CRMDatabase.ConnectionString, .ContactID = ids.Contact}
        Assert.True(oContact.Get_ContactDetails())
        oContact.LastName = "Jones-Smith"
        oContact.Set_ContactDetails()

        ' Exactly one row means the second Set_ContactDetails updated the loaded contact's row
        ' rather than inserting a new one.
        Assert.Equal(1, CInt(CRMDatabase.Scalar("SELECT COUNT(*) FROM tbl_VCRMContact WHERE ContactID = @ContactID", New SqlParameter("@ContactID", ids.Contact))))
        Assert.Equal("stored-secret", CStr(CRMDatabase.Scalar("SELECT Password FROM tbl_VCRMContact WHERE ContactID = @ContactID", New SqlParameter("@ContactID", ids.Contact))))
        Dim oReloaded As New ContactDetails With {.ConnectionString = CRMDatabase.ConnectionString, .ContactID = ids.Contact}
        oReloaded.Get_ContactDetails()
        Assert.Equal("Jones-Smith", oReloaded.LastName)

        ' An address saved without its AddressID is found by parent and number, not added twice.
        Dim oAddress As New AddressDetails With {.ConnectionString = CRMDatabase.ConnectionString, .ParentID = ids.Org,
            .ParentTypeID = NameType.Organization, .AddressNumber = 1, .Address1 = "2 Low Road"}
        ' This object has no AddressID, yet the test expects it to take over the existing ID for
        ' the same parent and number, leaving one address row for the organisation.
        oAddress.Set_AddressDetails()
        Assert.Equal(ids.Address, oAddress.AddressID)
        Assert.Equal(1, CInt(CRMDatabase.Scalar("SELECT COUNT(*) FROM tbl_VCRMAddresses WHERE ParentID = @ParentID", New SqlParameter("@ParentID", ids.Org))))
    End Sub

    <Fact>
    Public Sub MissingRecords_ReadAsFalseWithBlankValues()
        ' A fresh GUID matches no stored contact, so the read must return False.
        Dim oContact As New ContactDetails With {.ConnectionString = CRMDatabase.ConnectionString, .ContactID = Guid.NewGuid()}
        Assert.False(oContact.Get_ContactDetails())

        Dim oAddress As New AddressDetails With {.ConnectionString = CRMDatabase.ConnectionString, .ParentID = Guid.NewGuid(),
            .ParentTypeID = NameType.Person, .AddressNumber = 2, .Address1 = "left over", .City = "left over"}
        Assert.False(oAddress.Get_AddressDetails())
        Assert.Equal(Guid.Empty, oAddress.AddressID)
        Assert.Equal("", oAddress.Address1)
        Assert.Equal("", oAddress.City)

        Dim oOrganization As New OrganizationDetails With {.ConnectionString = CRMDatabase.ConnectionString, .OrganizationID = Guid.NewGuid()}
        Assert.False(oOrganization.Get_OrganizationDetails(1))
    End Sub

    <Fact>
    Public Sub ContactIsFoundByFullName()
        Dim ids = SaveOrganisation("Gamma Parts", "Olivia", "Quested", "olivia@gamma.example")
        Dim oContact As New ContactDetails With {.ConnectionString = CRMDatabase.ConnectionString}
        ' The lookup takes the first and last names joined by one space. A name that matches
        ' nobody must return False.
        Assert.True(oContact.GetContactDetailsByName("Olivia Quested"))
        Assert.Equal(ids.Contact, oContact.ContactID)
        Assert.Equal("Gamma Parts", oContact.OrganizationName)
        Assert.False(New ContactDetails With {.ConnectionString = CRMDatabase.ConnectionString}.GetContactDetailsByName("Nobody Known"))
    End Sub

End Class
