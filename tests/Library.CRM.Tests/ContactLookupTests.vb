''' <summary>
''' The sender lookup of 011 (dalvaRia.NewCall.vb, Log_NewCall): the configured queries get the address or
''' domain filled in, quotes doubled, and ContactLookup runs them against the CRM.
''' </summary>
<Collection("CRMDatabase")>
Public Class ContactLookupTests

    ''' <summary>
    ''' Each column alias matches a ContactLookup property that the tests read back. The address is
    ''' joined through the link row's AddressID for organisation number 1, so a contact is found by
    ''' the e-mail on the address recorded in its link. [EMAIL] is the placeholder that LookupFor
    ''' fills in.
    ''' </summary>
    Private Const CONTACT_QUERY As String = "SELECT O.Name1 AS CField1, C.FirstName AS CField2, C.LastName AS CField3, A.Telephone1 AS CField4, " &
        "C.Username AS CField9, O.OrganizationID AS CompanyIDGUID, C.ContactID AS ContactIDGUID FROM tbl_VCRMContact C " &
        "INNER JOIN tbl_VCRMContactOrganization CO ON CO.ContactID = C.ContactID AND CO.OrganizationNumber = 1 " &
        "INNER JOIN tbl_VCRMOrganization O ON O.OrganizationID = CO.OrganizationID " &
        "INNER JOIN tbl_VCRMAddresses A ON A.AddressID = CO.AddressID WHERE A.EmailAddress1 = '[EMAIL]'"
    Private Const DOMAIN_QUERY As String = "SELECT O.Name1 AS CField1, O.OrganizationID AS CompanyIDGUID FROM tbl_VCRMOrganization O " &
        "INNER JOIN tbl_VCRMAddresses A ON A.ParentID = O.OrganizationID AND A.ParentTypeID = 1 WHERE A.EmailAddress1 LIKE '%[DOMAIN]'"

    ''' <summary>
    ''' Saves the organisation and the contact first, because their IDs must exist before the
    ''' addresses and the link can point at them. The person address carries the e-mail that the
    ''' contact query matches, and the organisation gets an info@ address at the same domain for the
    ''' domain fallback. These tests delete nothing, so each one uses its own domain; otherwise rows
    ''' from other tests would match as well.
    ''' </summary>
    Private Function SaveContact(strOrg As String, strFirst As String, strLast As String, strEmail As String) As (Org As Guid, Contact As Guid)
        Dim oOrganization As New OrganizationDetails With {.ConnectionString = CRMDatabase.ConnectionString, .Name1 = strOrg}
        oOrganization.Set_OrganizationDetails()
        Dim oContact As New ContactDetails With {.ConnectionString = CRMDatabase.ConnectionString, .FirstName = strFirst, .LastName = strLast, .Username = strFirst}
        oContact.Set_ContactDetails()
        Dim oAddress As New AddressDetails With {.ConnectionString = CRMDatabase.ConnectionString, .ParentID = oContact.ContactID,
            .ParentTypeID = NameType.Person, .AddressNumber = 1, .AddressTypeID = 1, .EmailAddress1 = strEmail, .Telephone1 = "0200 123"}
        oAddress.Set_AddressDetails()
        Dim oOrgAddress As New AddressDetails With {.ConnectionString = CRMDatabase.ConnectionString, .ParentID = oOrganization.OrganizationID,
            .ParentTypeID = NameType.Organization, .AddressNumber = 1, .EmailAddress1 = "info@" & strEmail.Split("@"c)(1)}
        oOrgAddress.Set_AddressDetails()
        Dim oBusiness As New BusinessDetails With {.ConnectionString = CRMDatabase.ConnectionString, .ContactID = oContact.ContactID,
            .OrganizationNumber = 1, .OrganizationID = oOrganization.OrganizationID, .AddressID = oAddress.AddressID}
        oBusiness.SetContactOrganization()
        Return (oOrganization.OrganizationID, oContact.ContactID)
    End Function

    ''' <summary>What 011 does before LookupContact: the queries with [EMAIL] and [DOMAIN] filled in.</summary>
    Private Function LookupFor(strFrom As String) As ContactLookup
        Dim oContactLookup As New ContactLookup
        oContactLookup.ConnectionString = CRMDatabase.ConnectionString
        oContactLookup.ContactLookupQuery = CONTACT_QUERY
        oContactLookup.DomainLookupQuery = DOMAIN_QUERY
        ' CompareMethod.Text makes the placeholder match regardless of case. Single quotes are
        ' doubled so an apostrophe stays inside the SQL literal: o'x becomes o''x.
        oContactLookup.ContactLookupQuery = Replace(oContactLookup.ContactLookupQuery, "[EMAIL]", Replace(strFrom, "'", "''"), , , CompareMethod.Text)
        Dim strDomain As String = Mid(strFrom, InStr(strFrom, "@"))
        oContactLookup.DomainLookupQuery = Replace(oContactLookup.DomainLookupQuery, "[DOMAIN]", Replace(strDomain, "'", "''"), , , CompareMethod.Text)
        Return oContactLookup
    End Function

    <Fact>
    Public Sub SenderAddress_FindsTheContactAndCompany()
        Dim ids = SaveContact("Delta Logistics", "Harriet", "O'Neill", "h.oneill@delta.example")
        Dim oContactLookup = LookupFor("h.oneill@delta.example")

        ' VB's And evaluates both sides, so NumRecords is read after LookupContact has run. The
        ' test requires a match and exactly one row.
        Assert.True(oContactLookup.LookupContact() And oContactLookup.NumRecords = 1)
        Assert.Equal("Delta Logistics", oContactLookup.CField1)
        Assert.Equal("Harriet", oContactLookup.CField2)
        Assert.Equal("O'Neill", oContactLookup.CField3)
        Assert.Equal("0200 123", oContactLookup.CField4)
        ' CField5 is not in the query, and the test expects a column the query does not select to
        ' read back as an empty string.
        Assert.Equal("", oContactLookup.CField5)
        Assert.Equal("Harriet", oContactLookup.CField9)
        Assert.Equal(ids.Org, Guid.Parse(oContactLookup.CompanyIDGUID))
        Assert.Equal(ids.Contact, Guid.Parse(oContactLookup.ContactIDGUID))
        Assert.Equal("", oContactLookup.ErrorMsg)
    End Sub

    <Fact>
    Public Sub UnknownSender_FallsBackToTheCompanyOfTheDomain()
        Dim ids = SaveContact("Epsilon Foods", "Ivan", "Petrov", "ivan@epsilon.example")
        Dim oContactLookup = LookupFor("someone.else@epsilon.example")

        ' The sender's address is stored for no contact, so the contact query returns no rows.
        ' LookupDomain is expected to find the organisation through its info@ address, leaving
        ' ContactIDGUID empty.
        Assert.False(oContactLookup.LookupContact())
        Assert.Equal(0, oContactLookup.NumRecords)
        Assert.True(oContactLookup.LookupDomain)
        Assert.Equal("Epsilon Foods", oContactLookup.CField1)
        Assert.Equal(ids.Org, Guid.Parse(oContactLookup.CompanyIDGUID))
        Assert.Equal("", oContactLookup.ContactIDGUID)
    End Sub

    <Fact>
    Public Sub AddressSharedByTwoContacts_GivesNumRecordsTwo()
        ' Two contacts share one address under two organisations, so the contact query returns two
        ' rows. Both organisations' info@ addresses also match the domain, and the test expects
        ' LookupDomain to return False while NumRecords stays 2.
        SaveContact("Zeta One", "Ann", "Lee", "shared@zeta.example")
        SaveContact("Zeta Two", "Bob", "Lee", "shared@zeta.example")
        Dim oContactLookup = LookupFor("shared@zeta.example")

        oContactLookup.LookupContact()
        Assert.Equal(2, oContactLookup.NumRecords)
        Assert.False(oContactLookup.LookupDomain)
        Assert.Equal(2, oContactLookup.NumRecords)
    End Sub

    <Fact>
    Public Sub BrokenQuery_ReportsItsErrorAndFindsNothing()
        ' Only the contact query is set, and it names a table that does not exist. The test
        ' expects the failure to come back as False, zero rows and a non-empty ErrorMsg, not as an
        ' exception escaping LookupContact.
        Dim oContactLookup As New ContactLookup With {.ConnectionString = CRMDatabase.ConnectionString,
            .ContactLookupQuery = "SELECT CField1 FROM tbl_NoSuchTable WHERE Email = 'x@y.example'"}
        Assert.False(oContactLookup.LookupContact())
        Assert.Equal(0, oContactLookup.NumRecords)
        Assert.NotEqual("", oContactLookup.ErrorMsg)
    End Sub

End Class
