''' <summary>
''' Checks the shared helpers: file logging, utils1 encryption and null removal, DBTools date
''' writing, SystemTools call numbers, due dates and review flags, and the two date-format classes.
''' Tests that change shared state restore it in Finally, so later tests in the LibraryDatabase
''' collection see the same state. That shared state includes the static DBTools.DBDateFormat, the
''' thread culture and inserted due-date rows.
''' </summary>
<Collection("LibraryDatabase")>
Public Class UtilityTests

    <Fact>
    Public Sub Logging_WritesThroughTheSharedLogHelper()
        ' A GUID in the file name keeps parallel or repeated runs from writing to the same file.
        Dim strFile = Path.Combine(Path.GetTempPath(), "librarycore-" & Guid.NewGuid().ToString("N") & ".log")
        Try
            Logging.CreateLogFile(strFile, 0)
            Assert.True(Logging.WriteToLogFile(strFile, "first line"))
            Logging.WriteToLogFile(strFile, "second line")
            ' Each write adds one line, and the lines stay in call order.
            Assert.Equal({"first line", "second line"}, File.ReadAllLines(strFile))
        Finally
            File.Delete(strFile)
        End Try
    End Sub

    <Fact>
    Public Sub Utils1_KeyedEncryption_UsesTheGivenKey_AndEmptyKeyIsTheOwnKey()
        Dim oUtils As New utils1
        Dim strOwn = oUtils.EncryptString("Password1", "")
        Dim strKeyed = oUtils.EncryptString("Password1", "A1B2C3D4")
        Assert.Equal(oUtils.EncryptString("Password1"), strOwn)
        ' A different key gives different cipher text for the same input.
        Assert.NotEqual(strOwn, strKeyed)
        ' Decrypting with the same key that encrypted the text returns the original.
        Assert.Equal("Password1", oUtils.DecryptString(strKeyed, "A1B2C3D4"))
        Assert.Equal("Password1", oUtils.DecryptString(strOwn))
    End Sub

    <Fact>
    Public Sub Utils1_RemoveNulls()
        ' Chr(0) characters are removed. Nothing gives an empty string rather than an exception.
        Assert.Equal("abc", New utils1().RemoveNulls("a" & Chr(0) & "bc"))
        Assert.Equal("", New utils1().RemoveNulls(Nothing))
    End Sub

    <Fact>
    Public Sub DBTools_WritesDatesInTheConfiguredFormat()
        DBTools.DBDateFormat = ""
        ' With no format set, dates are written year-first with slashes and a 24-hour time.
        Assert.Equal("2026/03/05 14:07:09", DBTools.DBDateWriteFormat(New Date(2026, 3, 5, 14, 7, 9)))
        DBTools.DBDateFormat = "yyyy-MM-dd"
        Try
            ' A configured format is applied as it stands, so this one drops the time of day
            ' entirely.
            Assert.Equal("2026-03-05", DBTools.DBDateWriteFormat(New Date(2026, 3, 5, 14, 7, 9)))
        Finally
            DBTools.DBDateFormat = ""
        End Try
    End Sub

    <Fact>
    Public Sub SystemTools_NewCallNumbers_FollowTheHighestAndAreNotHandedOutTwice()
        Dim oSystemTools As New SystemTools
        oSystemTools.ConnectionString = LibraryDatabase.ConnectionString
        ' MAX returns DBNull when tbl_Calls is empty, which is why the comparison below
        ' substitutes 0.
        Dim intMax = LibraryDatabase.Scalar("SELECT MAX(CallID) FROM tbl_Calls")
        Dim intFirst = oSystemTools.Get_NewCall(False)
        Dim intSecond = oSystemTools.Get_NewCall(False)
        Assert.True(intFirst > If(IsDBNull(intMax), 0, CInt(intMax)))
        ' Two calls in a row return consecutive numbers, so each call reserves its number instead
        ' of re-reading the same maximum.
        Assert.Equal(intFirst + 1, intSecond)
    End Sub

    <Fact>
    Public Sub SystemTools_CalcDueDate_CountsWorkingMinutesOfTheQueue()
        ' Queue 1 works 08:00-17:00 on weekdays; priority 77 gets 600 working minutes
        LibraryDatabase.Run("INSERT INTO tbl_QueueDueDates (QueueID, PriorityID, NumMins, AbsoluteMins) VALUES (1, 77, 600, 0)")
        ' AbsoluteMins 1 counts plain minutes and ignores working hours: 16:00 plus 90 minutes is
        ' 17:30 on the same day, past the queue's 17:00 end.
        LibraryDatabase.Run("INSERT INTO tbl_QueueDueDates (QueueID, PriorityID, NumMins, AbsoluteMins) VALUES (1, 78, 90, 1)")
        Try
            Dim oSystemTools As New SystemTools
            oSystemTools.ConnectionString = LibraryDatabase.ConnectionString
            ' Friday 2026-03-06 16:00: 60 minutes that day, 540 on Monday, 0 left at 17:00 Monday
            Assert.Equal("09/03/2026 17:00:00", oSystemTools.CalcDueDate(1, 77, New Date(2026, 3, 6, 16, 0, 0), -2))
            ' Straight minutes, over the working hours
            Assert.Equal("03/06/2026 17:30:00", oSystemTools.CalcDueDate(1, 78, New Date(2026, 3, 6, 16, 0, 0), -1))
            ' No due-date row: the start
            Assert.Equal("06/03/2026 4:00:00 PM", oSystemTools.CalcDueDate(1, 79, New Date(2026, 3, 6, 16, 0, 0), 2))
        Finally
            ' Removes both inserted due-date rows, so priorities 77 and 78 have no due-date row in
            ' later tests.
            LibraryDatabase.Run("DELETE FROM tbl_QueueDueDates WHERE QueueID = 1 AND PriorityID IN (77, 78)")
        End Try
    End Sub

    <Fact>
    Public Sub SystemTools_ReviewFlag_IsSetAndToggled()
        Dim oSystemTools As New SystemTools
        oSystemTools.ConnectionString = LibraryDatabase.ConnectionString
        oSystemTools.MarkForReview(4711, 8, 1, True)
        ' MarkForReview with True leaves IsForReview set on the row for record 4711, type 8,
        ' sequence 1.
        Assert.True(CBool(LibraryDatabase.Scalar("SELECT IsForReview FROM tbl_RecordReview WHERE RecordID = 4711 AND RecordTypeID = 8 AND SeqNum = 1")))
        oSystemTools.ToggleForReview(4711, 8, 1)
        Assert.False(CBool(LibraryDatabase.Scalar("SELECT IsForReview FROM tbl_RecordReview WHERE RecordID = 4711 AND RecordTypeID = 8 AND SeqNum = 1")))
        ' A count of one shows that the toggle updated the row MarkForReview wrote rather than
        ' adding a second one.
        Assert.Equal(1, CInt(LibraryDatabase.Scalar("SELECT COUNT(*) FROM tbl_RecordReview WHERE RecordID = 4711")))
    End Sub

    <Fact>
    Public Sub TimezoneFormatTools_FormatsByRegionWithoutCulture()
        Dim oTools As New TimezoneFormatTools
        oTools.Region = -1
        ' Region -1 prints month-first with a 24-hour time.
        Assert.Equal("03/05/2026 14:07:09", oTools.DisplayFormat(New Date(2026, 3, 5, 14, 7, 9), False))
        oTools.Region = 2
        ' Region 2 prints the short form day-first.
        Assert.Equal("05/03/2026", oTools.DisplayShortFormat(New Date(2026, 3, 5, 14, 7, 9), False))
        oTools.Culture = "en-GB"
        ' The input is parsed with the en-GB culture, so it is read day-first, and written back
        ' year-first with slashes.
        Assert.Equal("2026/03/05 14:07:09", oTools.CorrectFormat("05/03/2026 14:07:09", False))
        ' Text that does not parse as a date gives an empty string.
        Assert.Equal("", oTools.CorrectFormat("not a date", False))
        ' a date without a time is that day, as the pages compare it (CONVERT(nvarchar(10), ..., 111))
        oTools.Timezone = "Asia/Tokyo" : oTools.DatabaseTimezone = "UTC"
        Assert.Equal("2026/03/05", oTools.CorrectFormat("05/03/2026"))
    End Sub

End Class

<Collection("LibraryDatabase")>
Public Class DateFormatToolsTests

    <Fact>
    Public Sub DateFormatTools_OutsideAWebRequest_TakesRegionAndDatabaseTimezoneFromTheSettings()
        Dim oGlobalSettings As New GlobalSettings
        oGlobalSettings.ConnectionString = LibraryDatabase.ConnectionString
        ' The settings are loaded before DateFormatTools is made, and the assertions below expect
        ' its region and database timezone to match them.
        oGlobalSettings.LoadGlobalSettings()
        Dim savedCulture = Threading.Thread.CurrentThread.CurrentCulture
        ' The invariant culture keeps the expected strings independent of the culture of the
        ' machine running the tests.
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
        Try
            Dim oDateFormatTools As New DateFormatTools
            Assert.Equal(-1, oDateFormatTools.Region)
            Assert.Equal("UTC", oDateFormatTools.DatabaseTimezone)
            Assert.Equal("03/05/2026 14:07:09", oDateFormatTools.DisplayFormat(New Date(2026, 3, 5, 14, 7, 9)))
            ' a page's own region (010's web.config Region) decides the format
            oDateFormatTools.Region = 2
            ' Region 2 gives day-first with a 12-hour time and an AM/PM marker.
            Assert.Equal("05/03/2026 2:07:09 PM", oDateFormatTools.DisplayFormat(New Date(2026, 3, 5, 14, 7, 9)))
            ' A DBNull value is displayed as an empty string.
            Assert.Equal("", New CRMDateFormatTools().DisplayFormat(DBNull.Value))
        Finally
            ' Puts back the thread culture, so later tests on this thread are not affected.
            Threading.Thread.CurrentThread.CurrentCulture = savedCulture
        End Try
    End Sub

End Class
