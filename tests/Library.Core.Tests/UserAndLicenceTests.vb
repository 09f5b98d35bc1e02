''' <summary>
''' Reads a user row, a queue-membership security profile and the stored licence against the
''' first-start data of the database. The admin user's ID is looked up by username rather than
''' assumed. The licence tests delete or insert the LicenseKey settings row: MissingKey_IsRefused
''' deletes any stored key and does not put it back, while MalformedStoredKey_IsRefused removes its
''' own row in Finally. The count test compares the licence counters with direct COUNT queries, so
''' it holds whatever other rows exist.
''' </summary>
<Collection("LibraryDatabase")>
Public Class UserDetailsTests

    <Fact>
    Public Sub GetUserDetails_ReadsTheUsersRow()
        Dim intAdminID = CInt(LibraryDatabase.Scalar("SELECT UserID FROM tbl_Users WHERE Username = N'admin'"))
        Dim oUserDetails As New UserDetails
        oUserDetails.ConnectionString = LibraryDatabase.ConnectionString
        oUserDetails.UserID = intAdminID

        ' The expected values are those of the first-start admin row. GetUserDetails returns True
        ' once it has filled these properties.
        Assert.True(oUserDetails.GetUserDetails())
        Assert.Equal("System", oUserDetails.UserFirstName)
        Assert.Equal("Administrator", oUserDetails.UserLastName)
        Assert.Equal("administrator@localhost", oUserDetails.Email)
        Assert.Equal(1, oUserDetails.UserType)
        Assert.True(oUserDetails.LogonStatus)
        Assert.False(oUserDetails.IsArchived)
        Assert.True(oUserDetails.CanRunAdminReports)
        Assert.Equal(1, oUserDetails.DefaultQueueID)
        Assert.Equal("UTC", oUserDetails.UserTimezone)
    End Sub

    <Fact>
    Public Sub GetUserDetails_UnknownUser_IsFalse()
        Dim oUserDetails As New UserDetails
        oUserDetails.ConnectionString = LibraryDatabase.ConnectionString
        ' An ID with no row makes GetUserDetails return False instead of throwing.
        oUserDetails.UserID = -42
        Assert.False(oUserDetails.GetUserDetails())
    End Sub

    <Fact>
    Public Sub UserSecurityProfile_IsTheProfileOfTheQueueMembership()
        Dim intAdminID = CInt(LibraryDatabase.Scalar("SELECT UserID FROM tbl_Users WHERE Username = N'admin'"))
        Dim oSecurityProfile As New SecurityProfile
        oSecurityProfile.ConnectionString = LibraryDatabase.ConnectionString

        ' Queue 1 is a queue the admin belongs to, so the profile of that membership is found and
        ' its flags are set.
        Assert.True(oSecurityProfile.Get_UserSecurityProfile(intAdminID, 1))
        Assert.True(oSecurityProfile.ManageCalls)
        Assert.True(oSecurityProfile.ManageKnowledgeBase)

        ' Queue 999 has no membership, so the call returns False. ManageCalls then reads False,
        ' showing that the earlier profile is not kept after a failed lookup.
        Assert.False(oSecurityProfile.Get_UserSecurityProfile(intAdminID, 999))
        Assert.False(oSecurityProfile.ManageCalls)
    End Sub

End Class

''' <summary>
''' Each test makes its own ApplicationLicense through NewLicense, so no licence state carries over
''' between tests.
''' </summary>
<Collection("LibraryDatabase")>
Public Class ApplicationLicenseTests

    Private Function NewLicense() As ApplicationLicense
        Dim oLicense As New ApplicationLicense
        oLicense.ConnectionString = LibraryDatabase.ConnectionString
        Return oLicense
    End Function

    <Fact>
    Public Sub MissingKey_IsRefused()
        LibraryDatabase.Run("DELETE FROM tbl_ApplicationSettings WHERE Name = N'LicenseKey'")
        Dim oLicense = NewLicense()

        ' With the settings row deleted, there is nothing to read, so GetLicenseKey returns False.
        Assert.False(oLicense.GetLicenseKey())
        Assert.False(oLicense.CheckLicenseKey(""))
        ' No read error: main.aspx sends the user to License.aspx?error=1
        Assert.Equal("", oLicense.LicenseKeyError)
        Assert.False(oLicense.CheckModule(ApplicationLicense.BELROLOR_MODULES.VERSASHEET))
        Assert.False(oLicense.CheckActivationKey(""))
        ' A missing key counts as expired and gives an empty LicenseType.
        Assert.True(oLicense.IsKeyExpired())
        Assert.Equal("", oLicense.LicenseType)
    End Sub

    <Theory>
    <InlineData("not a key")>
    <InlineData("ABCDE-FGHIJ-KLMNO-PQRST")>
    <InlineData("ABCDE-FGHIJ-KLMNO-PQRST-UVWXY")>
    <InlineData("00000-00000-00000-00000-00000")>
    Public Sub MalformedKey_IsRefused(strKey As String)
        Dim oLicense = NewLicense()
        Assert.False(oLicense.CheckLicenseKey(strKey))
        Assert.False(oLicense.CheckModule(5))
        Assert.Equal(0, oLicense.MaxUsers)
    End Sub

    <Fact>
    Public Sub MalformedStoredKey_IsRefused()
        LibraryDatabase.Run("INSERT INTO tbl_ApplicationSettings (ID, Name, TypeID, Value1, Status) VALUES (9101, N'LicenseKey', 2, N'ZZZZZ-ZZZZZ-ZZZZZ-ZZZZZ-ZZZZZ', 1)")
        Try
            Dim oLicense = NewLicense()
            ' True here only means the row was read. The check on the next line still refuses the
            ' stored value, while LicenseKey keeps it exactly as stored.
            Assert.True(oLicense.GetLicenseKey())
            Assert.False(oLicense.CheckLicenseKey(""))
            Assert.Equal("ZZZZZ-ZZZZZ-ZZZZZ-ZZZZZ-ZZZZZ", oLicense.LicenseKey)
        Finally
            LibraryDatabase.Run("DELETE FROM tbl_ApplicationSettings WHERE ID = 9101")
        End Try
    End Sub

    <Fact>
    Public Sub UnreadableKey_GivesTheReadError()
        Dim oLicense As New ApplicationLicense
        ' Port 1 with a two-second connect timeout makes the read fail quickly.
        oLicense.ConnectionString = "Data Source=127.0.0.1,1;Initial Catalog=none;User ID=sa;Password=x;Connect Timeout=2"
        Assert.False(oLicense.GetLicenseKey())
        ' A failed read sets LicenseKeyError. This is how a read failure is told apart from a
        ' missing key, which leaves the error empty.
        Assert.NotEqual("", oLicense.LicenseKeyError)
    End Sub

    <Fact>
    Public Sub Counts_CountTheRows()
        Dim oLicense = NewLicense()
        Dim intUsers = oLicense.Get_UserCount()
        ' Get_UserCount counts only users whose Archived value is NULL or 0.
        Assert.Equal(CInt(LibraryDatabase.Scalar("SELECT COUNT(*) FROM tbl_Users WHERE Archived IS NULL OR Archived = 0")), intUsers)

        LibraryDatabase.Run("INSERT INTO tbl_Users (Username, FirstName, Archived) VALUES (N'licencecount', N'Count', 0)")
        LibraryDatabase.Run("INSERT INTO tbl_Users (Username, FirstName, Archived) VALUES (N'licencearchived', N'Gone', 1)")
        Try
            ' Of the two inserted users, only the non-archived one adds to the count, so the
            ' expected result is the earlier count plus one.
            Assert.Equal(intUsers + 1, oLicense.Get_UserCount())
        Finally
            LibraryDatabase.Run("DELETE FROM tbl_Users WHERE Username IN (N'licencecount', N'licencearchived')")
        End Try
        ' The queue and call counters are compared with unfiltered whole-table counts.
        Assert.Equal(CInt(LibraryDatabase.Scalar("SELECT COUNT(*) FROM tbl_Queues")), oLicense.Get_QueueCount())
        Assert.Equal(CInt(LibraryDatabase.Scalar("SELECT COUNT(*) FROM tbl_Calls")), oLicense.Get_CallCount())
    End Sub

End Class
