''' <summary>
''' Checks that GlobalSettings.LoadGlobalSettings reads the rows of tbl_ApplicationSettings into
''' properties, system labels and call statuses, and that what one load reads is seen by other
''' instances, including instances that read a value before any load. Tests that change rows restore
''' them in Finally and load again, so later tests and new instances see the installed values again.
''' The last two tests pass if a load with an empty or unreachable connection completes without
''' throwing.
''' </summary>
<Collection("LibraryDatabase")>
Public Class GlobalSettingsTests

    Private Function LoadedSettings() As GlobalSettings
        Dim oGlobalSettings As New GlobalSettings
        oGlobalSettings.ConnectionString = LibraryDatabase.ConnectionString
        oGlobalSettings.LoadGlobalSettings()
        Return oGlobalSettings
    End Function

    <Fact>
    Public Sub LoadGlobalSettings_ReadsSettingsLabelsAndStatusesFromTheDatabase()
        Dim oGlobalSettings = LoadedSettings()

        Assert.Equal(20, oGlobalSettings.PageSize)
        Assert.Equal(-1, oGlobalSettings.Region)
        Assert.Equal(1, oGlobalSettings.SiteID)
        Assert.Equal("/tmp", oGlobalSettings.TempFolder)
        Assert.Equal("UTC", oGlobalSettings.DatabaseTimezone)
        Assert.False(oGlobalSettings.UserAccessAudit)
        Assert.Equal("Call", CStr(oGlobalSettings.SysLabels("SysLabel1")))
        Assert.Equal("Open", CStr(oGlobalSettings.SysCallStatus(1)))
    End Sub

    <Fact>
    Public Sub NewInstance_SeesWhatTheLastLoadRead()
        LibraryDatabase.Run("UPDATE tbl_ApplicationSettings SET Value1 = N'35' WHERE Name = N'SearchPageSize'")
        Try
            ' Only this instance loads, yet a new instance that never loaded reads 35, so the
            ' loaded values are held shared between instances.
            LoadedSettings()
            Dim oOtherPage As New GlobalSettings
            Assert.Equal(35, oOtherPage.SearchPageSize)
        Finally
            LibraryDatabase.Run("UPDATE tbl_ApplicationSettings SET Value1 = N'20' WHERE Name = N'SearchPageSize'")
            ' Loading after the restore puts 20 back into the shared values for later tests.
            LoadedSettings()
        End Try
    End Sub

    <Fact>
    Public Sub SettingReadBeforeAnyLoad_LoadsThroughTheConnectionString()
        Dim oGlobalSettings As New GlobalSettings
        oGlobalSettings.ConnectionString = "Data Source=127.0.0.1,1;Initial Catalog=none;User ID=sa;Password=x;Connect Timeout=2"
        ' The unreachable string is replaced before any read, so the reads below load through the
        ' library database: Region -1 and "Call" come from its rows.
        oGlobalSettings.ConnectionString = LibraryDatabase.ConnectionString
        Assert.Equal(-1, New GlobalSettings().Region)
        Assert.Equal("Call", CStr(New GlobalSettings().SysLabels("SysLabel1")))
    End Sub

    <Fact>
    Public Sub InactiveRowsAreNotLoaded_AndBooleansAreReadFromZeroOne()
        ' A Status of 0 keeps the row from being loaded, so VIPTag reads as an empty string.
        LibraryDatabase.Run("UPDATE tbl_ApplicationSettings SET Status = 0 WHERE Name = N'VIPTag'")
        ' Value1 "1" is read as True.
        LibraryDatabase.Run("UPDATE tbl_ApplicationSettings SET Value1 = N'1' WHERE Name = N'EnableCustomViews'")
        Try
            Dim oGlobalSettings = LoadedSettings()
            Assert.Equal("", oGlobalSettings.VIPTag)
            Assert.True(oGlobalSettings.EnableCustomViews)
        Finally
            LibraryDatabase.Run("UPDATE tbl_ApplicationSettings SET Status = 1 WHERE Name = N'VIPTag'")
            LibraryDatabase.Run("UPDATE tbl_ApplicationSettings SET Value1 = N'0' WHERE Name = N'EnableCustomViews'")
        End Try
    End Sub

    <Fact>
    Public Sub ConnectionSetting_IsBuiltFromServerDatabaseUserAndPassword_DecryptedByUtils1()
        Dim oUtils As New utils1
        ' UNPWDEncryption 2 makes the load decrypt the stored password through utils1; the row
        ' below stores EncryptString("s3cret", "") as its password.
        LibraryDatabase.Run("UPDATE tbl_ApplicationSettings SET Value1 = N'2' WHERE Name = N'UNPWDEncryption'")
        ' The installed FCTDSN row is switched off so that only row 9002 supplies the setting.
        LibraryDatabase.Run("UPDATE tbl_ApplicationSettings SET Status = 0 WHERE Name = N'FCTDSN'")
        LibraryDatabase.Run("INSERT INTO tbl_ApplicationSettings (ID, Name, TypeID, Value1, Value2, Value3, Value4, Status) VALUES (9002, N'FCTDSN', 6, N'127.0.0.1', N'Forms', N'formsuser', @Password, 1)",
                            New SqlParameter("@Password", oUtils.EncryptString("s3cret", "")))
        Try
            Dim oGlobalSettings = LoadedSettings()
            ' Value1 to Value4 become Server, Database, uid and the decrypted pwd, each followed
            ' by a semicolon.
            Assert.Equal("Server=127.0.0.1; Database=Forms; uid=formsuser; pwd=s3cret;", oGlobalSettings.FCTDSN)
        Finally
            LibraryDatabase.Run("DELETE FROM tbl_ApplicationSettings WHERE ID = 9002")
            LibraryDatabase.Run("UPDATE tbl_ApplicationSettings SET Status = 1 WHERE Name = N'FCTDSN'")
            LibraryDatabase.Run("UPDATE tbl_ApplicationSettings SET Value1 = N'0' WHERE Name = N'UNPWDEncryption'")
            LoadedSettings()
        End Try
    End Sub

    <Fact>
    Public Sub ConnectionSetting_WrittenAtInstallation_Connects()
        Dim oGlobalSettings = LoadedSettings()
        Using objConnection As New SqlConnection(oGlobalSettings.CRMDSN)
            objConnection.Open()
            Assert.Equal(LibraryDatabase.Name, objConnection.Database)
        End Using
    End Sub

    <Fact>
    Public Sub LoadGlobalSettings_WithoutConnectionString_ReadsNothingAndDoesNotThrow()
        Dim oGlobalSettings As New GlobalSettings
        ' The connection string is saved and put back in Finally so that an empty string is not
        ' left for later reads; the test passes if the load does not throw.
        Dim strSaved = oGlobalSettings.ConnectionString
        Try
            oGlobalSettings.ConnectionString = ""
            oGlobalSettings.LoadGlobalSettings()
        Finally
            oGlobalSettings.ConnectionString = strSaved
        End Try
    End Sub

    <Fact>
    Public Sub LoadGlobalSettings_WithUnreachableDatabase_ReadsNothingAndDoesNotThrow()
        Dim oGlobalSettings As New GlobalSettings
        Try
            ' No server listens on port 1, and Connect Timeout=2 makes the failed load return
            ' within seconds.
            oGlobalSettings.ConnectionString = "Data Source=127.0.0.1,1;Initial Catalog=none;User ID=sa;Password=x;Connect Timeout=2"
            oGlobalSettings.LoadGlobalSettings()
        Finally
            ' Restores the library database's string so that later reads do not load through the
            ' unreachable one.
            oGlobalSettings.ConnectionString = LibraryDatabase.ConnectionString
        End Try
    End Sub

End Class
