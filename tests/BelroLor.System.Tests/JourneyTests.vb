' Journey management: a journey record (numbered as a call) with the traveller and vehicle, and its trip legs
' (each numbered as a task) between locations of tbl_ST_Locations.
Imports System.Text.RegularExpressions

''' <summary>
''' The tests share one database through the belrolor collection's fixture, so each test makes its
''' own rows under a fresh tag and deletes them by id in a Finally block, leaving the shipped data
''' as it found it.
''' </summary>
<Collection("belrolor")>
Public Class JourneyTests
    Public Sub New(fx As BelroLorFixture)
        ' A fixture that failed to start makes every test here fail at once with the start error
        ' as the message, instead of failing later at some page request.
        Assert.True(fx.StartError Is Nothing, fx.StartError)
    End Sub

    <Fact>
    Public Sub Journey_SavedWithTripBetweenLocations()
        ' Eight hex characters from a new GUID, so names such as "Depot 1a2b3c4d" belong only to
        ' this run and the Contains and Matches checks cannot be satisfied by other rows.
        Dim strTag = Guid.NewGuid.ToString("N").Substring(0, 8)
        ' LocationIDs are inserted explicitly, so the two new ones take the next free numbers:
        ' with a highest LocationID of 12 they are 13 and 14; on an empty table ISNULL gives 0 and
        ' they are 1 and 2.
        Dim intFrom = CInt(BelroLorFixture.Scalar("SELECT ISNULL(MAX(LocationID), 0) + 1 FROM tbl_ST_Locations"))
        BelroLorFixture.Scalar("INSERT INTO tbl_ST_Locations (LocationID, Location) VALUES (@p0, @p1), (@p2, @p3)", intFrom, "Depot " & strTag, intFrom + 1, "Mine " & strTag)
        ' Starts at 0 so the Finally deletes still run with a value when the page fails before the
        ' id is read.
        Dim intRecordID As Integer = 0
        Try
            Using u As New PagesUser
                ' Journeys are for the members of the journeys' queue (queue 1 in the shipped settings).
                BelroLorFixture.Scalar("INSERT INTO tbl_QueueUsers (QueueID, SecProfileID, UserID) VALUES (1, 1, @p0)", u.UserID)
                ' Opened without a recordid, the page already carries in hdnRecordID the id that
                ' the saved record, its call and its trips are later looked up by.
                Dim page = PagesUser.Ok(u.Session.Get("JourneyManagementRecord.aspx"))
                ' The pattern accepts either attribute order. The whole match is split on quotes
                ' and the first numeric piece is kept: id="hdnRecordID" value="42" splits into
                ' id=, hdnRecordID, value=, 42 and an empty string, giving 42. With no match,
                ' First throws.
                intRecordID = CInt(Regex.Match(page.Body, "id=""hdnRecordID""[^>]*value=""(\d+)""|value=""(\d+)""[^>]*id=""hdnRecordID""").Value.Split(""""c).First(Function(s) IsNumeric(s)))
                ' The record page lists the new locations, so it reads tbl_ST_Locations when
                ' loaded.
                Assert.Contains("Depot " & strTag, page.Body)

                ' A btnSave postback stores only the journey header; the locations are left at 0
                ' and the times blank, so no trip leg is expected from it.
                Dim r = PagesUser.Ok(u.Session.PostBack(page, New Dictionary(Of String, String) From {
                    {"txtCompany", "Acme " & strTag}, {"txtFirstName", "Jo"}, {"txtLastName", "Driver"}, {"txtState", "WA"},
                    {"txtVehicleRego", "1ABC234"}, {"txtUnitNumber", "U7"}, {"txtDepartureTime", ""}, {"txtArrivalTime", ""},
                    {"lstDepartureLocation", "0"}, {"lstDestinationLocation", "0"}, {"btnSave", "Save"}}))
                Assert.Equal("1ABC234", CStr(BelroLorFixture.Scalar("SELECT VehicleRego FROM tbl_ST_JourneyManagementRecords WHERE RecordID = @p0", intRecordID)))
                Assert.Equal("Acme " & strTag, CStr(BelroLorFixture.Scalar("SELECT Company FROM tbl_ST_JourneyManagementRecords WHERE RecordID = @p0", intRecordID)))

                ' Posted back from the page the save returned, with btnTripSave, this adds the
                ' first leg from the Depot to the Mine.
                r = PagesUser.Ok(u.Session.PostBack(r, New Dictionary(Of String, String) From {
                    {"txtCompany", "Acme " & strTag}, {"txtFirstName", "Jo"}, {"txtLastName", "Driver"}, {"txtState", "WA"},
                    {"txtVehicleRego", "1ABC234"}, {"txtUnitNumber", "U7"},
                    {"lstDepartureLocation", intFrom.ToString}, {"lstDestinationLocation", (intFrom + 1).ToString},
                    {"txtDepartureTime", "12/20/2026 08:00"}, {"txtArrivalTime", "12/20/2026 10:30"}, {"btnTripSave", "Save"}}))
                ' The first leg of a journey is numbered SeqNum 1.
                Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_ST_JourneyManagementRecordTrips WHERE RecordID = @p0 AND DepartureLocationID = @p1 AND DestinationLocationID = @p2 AND SeqNum = 1", intRecordID, intFrom, intFrom + 1)))
                ' The duration is kept in minutes: 08:00 to 10:30 is 2 × 60 + 30 = 150.
                Assert.Equal(150, CInt(BelroLorFixture.Scalar("SELECT TripDuration FROM tbl_ST_JourneyManagementRecordTrips WHERE RecordID = @p0", intRecordID)))
                ' The same 150 minutes are shown as "2 hrs 30 mins", after the destination's name.
                Assert.Matches("Mine " & strTag & "[\s\S]*2 hrs 30 mins", r.Body)

                ' The trip is found by its vehicle within its departure dates.
                Dim search = PagesUser.Ok(u.Session.Get("JourneyManagementSearch.aspx"))
                ' The search page's year list reaches the year after the current one.
                Assert.Contains(">" & (Now.Year + 1).ToString & "</option>", search.Body)
                ' A journey without a due date is not marked overdue.
                BelroLorFixture.Scalar("UPDATE tbl_Calls SET DueDate = NULL WHERE CallID = @p0", intRecordID)
                ' The December 2026 range holds the leg's departure on 12/20/2026, so the vehicle
                ' search finds the journey.
                Dim found = PagesUser.Ok(u.Session.PostBack(search, New Dictionary(Of String, String) From {
                    {"txtKeywords", "1ABC234"}, {"lstSearchUsing", "2"}, {"lstSearchWithin", "5"}, {"lstStatus", "101"}, {"lstDateField", "1"},
                    {"startDate", "2026-12-01 00:00:00"}, {"endDate", "2026-12-31 23:59:59"}, {"txtPageNum", "1"}}))
                ' Lazy matches require the company, then the departure location, then the
                ' destination, in that order in the result.
                Assert.Matches("Acme " & strTag & "[\s\S]*?Depot " & strTag & "[\s\S]*?Mine " & strTag, found.Body)
                ' With the call's DueDate set to NULL just before the search, the result carries
                ' no Overdue mark.
                Assert.DoesNotContain("Overdue", found.Body)
                ' A location's name is shown as typed, a tag in it as text.
                BelroLorFixture.Scalar("UPDATE tbl_ST_Locations SET Location = @p0 WHERE LocationID = @p1", "Mine <b>" & strTag & "</b>", intFrom + 1)
                ' The location name is changed in the database after the leg was saved, so the
                ' search shows the current name, encoded.
                Assert.Contains("Mine &lt;b&gt;" & strTag & "&lt;/b&gt;", PagesUser.Ok(u.Session.PostBack(search, New Dictionary(Of String, String) From {
                    {"txtKeywords", "1ABC234"}, {"lstSearchUsing", "2"}, {"lstSearchWithin", "5"}, {"lstStatus", "101"}, {"lstDateField", "1"},
                    {"startDate", "2026-12-01 00:00:00"}, {"endDate", "2026-12-31 23:59:59"}, {"txtPageNum", "1"}})).Body)
                ' The record page also shows the changed name without a live tag.
                Assert.DoesNotContain("Mine <b>" & strTag, PagesUser.Ok(u.Session.Get("JourneyManagementRecord.aspx?recordid=" & intRecordID.ToString)).Body)
                ' and by its company within all the journey's fields
                Assert.Matches("id=""lblNumRecords"">1<", PagesUser.Ok(u.Session.PostBack(search, New Dictionary(Of String, String) From {
                    {"txtKeywords", "Acme " & strTag}, {"lstSearchUsing", "2"}, {"lstSearchWithin", "0"}, {"lstStatus", "101"}, {"lstDateField", "1"},
                    {"startDate", "2026-12-01 00:00:00"}, {"endDate", "2026-12-31 23:59:59"}, {"txtPageNum", "1"}})).Body)
                ' A November range misses the 12/20 departure, so the same vehicle search returns
                ' nothing.
                Assert.Contains("<b>No Records To Display</b>", u.Session.PostBack(search, New Dictionary(Of String, String) From {
                    {"txtKeywords", "1ABC234"}, {"lstSearchUsing", "2"}, {"lstSearchWithin", "5"}, {"lstStatus", "101"}, {"lstDateField", "1"},
                    {"startDate", "2026-11-01 00:00:00"}, {"endDate", "2026-11-30 23:59:59"}, {"txtPageNum", "1"}}).Body)

                ' The journey is listed among the current ones with its traveller and vehicle.
                Dim list = PagesUser.Ok(u.Session.Get("JourneyManagementRecords.aspx"))
                ' The row's double-click handler carries the record id, with the apostrophes
                ' HTML-encoded; the traveller is shown as first and last name joined by a space.
                Assert.Matches("cmdRecordDblClick\(this, &#39;" & intRecordID.ToString & "&#39;\)[\s\S]*?Acme " & strTag & "[\s\S]*?Jo Driver[\s\S]*?1ABC234", list.Body)
                ' A status without journeys, then all of them again: the journey is listed on page 1.
                Dim none = PagesUser.Ok(u.Session.Get("JourneyManagementRecords.aspx?recordstatusid=9"))
                ' With recordstatusid=9 in the query the list is empty.
                Assert.Contains("<b>No Records To Display</b>", none.Body)
                ' Posting txtRecordStatusID 101 and page 1 from that empty list brings the journey
                ' back.
                Dim all = PagesUser.Ok(u.Session.PostBack(none, New Dictionary(Of String, String) From {{"txtRecordStatusID", "101"}, {"txtPageNum", "1"}}))
                Assert.Contains("cmdRecordDblClick(this, &#39;" & intRecordID.ToString & "&#39;)", all.Body)
                Assert.DoesNotContain("No Records To Display", all.Body)
                ' The journey's company is listed as typed, a tag in it as text.
                BelroLorFixture.Scalar("UPDATE tbl_ST_JourneyManagementRecords SET Company = @p0 WHERE RecordID = @p1", "Acme <b>" & strTag & "</b>", intRecordID)
                ' The list is fetched again so that it reads the company written straight to the
                ' table.
                list = PagesUser.Ok(u.Session.Get("JourneyManagementRecords.aspx"))
                Assert.Contains("Acme &lt;b&gt;" & strTag & "&lt;/b&gt;", list.Body)
                Assert.DoesNotContain("Acme <b>" & strTag, list.Body)
                ' The same December vehicle search, now showing the changed company.
                found = PagesUser.Ok(u.Session.PostBack(search, New Dictionary(Of String, String) From {
                    {"txtKeywords", "1ABC234"}, {"lstSearchUsing", "2"}, {"lstSearchWithin", "5"}, {"lstStatus", "101"}, {"lstDateField", "1"},
                    {"startDate", "2026-12-01 00:00:00"}, {"endDate", "2026-12-31 23:59:59"}, {"txtPageNum", "1"}}))
                Assert.Contains("Acme &lt;b&gt;" & strTag & "&lt;/b&gt;", found.Body)
                Assert.DoesNotContain("Acme <b>" & strTag, found.Body)
                ' A leg with only one of its times is listed without a duration.
                BelroLorFixture.Scalar("UPDATE tbl_ST_JourneyManagementRecordTrips SET DepartureTime = NULL WHERE RecordID = @p0", intRecordID)
                ' With only the destination time left on the leg, no hours-and-minutes duration is
                ' shown.
                Assert.DoesNotContain(" hrs ", PagesUser.Ok(u.Session.Get("JourneyManagementRecord.aspx?recordid=" & intRecordID.ToString)).Body)
                ' Moves the arrival time into the departure and clears the arrival, so the other
                ' time is now the missing one; again no duration is shown.
                BelroLorFixture.Scalar("UPDATE tbl_ST_JourneyManagementRecordTrips SET DepartureTime = DestinationTime, DestinationTime = NULL WHERE RecordID = @p0", intRecordID)
                Assert.DoesNotContain(" hrs ", PagesUser.Ok(u.Session.Get("JourneyManagementRecord.aspx?recordid=" & intRecordID.ToString)).Body)
                ' A leg is saved with its departure time or its arrival time left blank.
                r = PagesUser.Ok(u.Session.PostBack(PagesUser.Ok(u.Session.Get("JourneyManagementRecord.aspx?recordid=" & intRecordID.ToString)), New Dictionary(Of String, String) From {
                    {"lstDepartureLocation", (intFrom + 1).ToString}, {"lstDestinationLocation", intFrom.ToString},
                    {"txtDepartureTime", ""}, {"txtArrivalTime", "12/20/2026 14:00"}, {"btnTripSave", "Save"}}))
                ' Posted back from the page the previous trip save returned, this adds a third leg
                ' with a departure time but no arrival.
                PagesUser.Ok(u.Session.PostBack(r, New Dictionary(Of String, String) From {
                    {"lstDepartureLocation", intFrom.ToString}, {"lstDestinationLocation", (intFrom + 1).ToString},
                    {"txtDepartureTime", "12/21/2026 08:00"}, {"txtArrivalTime", ""}, {"btnTripSave", "Save"}}))
                ' Leg numbering goes on after the first leg: the leg saved without a departure is
                ' SeqNum 2 and the one without an arrival is SeqNum 3.
                Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_ST_JourneyManagementRecordTrips WHERE RecordID = @p0 AND SeqNum = 2 AND DepartureTime IS NULL AND DestinationTime IS NOT NULL", intRecordID)))
                Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_ST_JourneyManagementRecordTrips WHERE RecordID = @p0 AND SeqNum = 3 AND DepartureTime IS NOT NULL AND DestinationTime IS NULL", intRecordID)))
                ' A closed journey's legs are listed without their edit and delete commands.
                BelroLorFixture.Scalar("UPDATE tbl_Calls SET CallStatusID = 3 WHERE CallID = @p0", intRecordID)
                ' Status 3 is the one the completion flow in the next test gives the call; the
                ' record page then shows no edit1.gif command on its legs.
                Assert.DoesNotContain("edit1.gif", PagesUser.Ok(u.Session.Get("JourneyManagementRecord.aspx?recordid=" & intRecordID.ToString)).Body)
                ' The queue membership from the start of the test is removed while the user still
                ' exists.
                BelroLorFixture.Scalar("DELETE FROM tbl_QueueUsers WHERE UserID = @p0", u.UserID)
            End Using
        Finally
            ' Cleanup keyed on the record id, which is also the call id: actions and audit entries
            ' first, then the call, the trips, the journey record, and the two locations after the
            ' trips that name them.
            BelroLorFixture.Scalar("DELETE FROM tbl_Actions WHERE RecordID = @p0", intRecordID)
            BelroLorFixture.Scalar("DELETE FROM tbl_CallAudit WHERE CallID = @p0", intRecordID)
            BelroLorFixture.Scalar("DELETE FROM tbl_Calls WHERE CallID = @p0", intRecordID)
            BelroLorFixture.Scalar("DELETE FROM tbl_ST_JourneyManagementRecordTrips WHERE RecordID = @p0", intRecordID)
            BelroLorFixture.Scalar("DELETE FROM tbl_ST_JourneyManagementRecords WHERE RecordID = @p0", intRecordID)
            BelroLorFixture.Scalar("DELETE FROM tbl_ST_Locations WHERE LocationID IN (@p0, @p1)", intFrom, intFrom + 1)
        End Try
    End Sub

    ''' <summary>
    ''' Follows one journey through the call flow: the header saved as a call of queue 1, each leg
    ''' made a task, one leg put in duress, and another completed.
    ''' </summary>
    <Fact>
    Public Sub Journey_LoggedAsCall_TripsInDuressAndCompleted()
        ' Same tag and next-free-location setup as the test above, with its own rows.
        Dim strTag = Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim intFrom = CInt(BelroLorFixture.Scalar("SELECT ISNULL(MAX(LocationID), 0) + 1 FROM tbl_ST_Locations"))
        BelroLorFixture.Scalar("INSERT INTO tbl_ST_Locations (LocationID, Location) VALUES (@p0, @p1), (@p2, @p3)", intFrom, "Depot " & strTag, intFrom + 1, "Mine " & strTag)
        ' Both ids start at 0 so the cleanup can run if the page fails before they are read.
        Dim intRecordID As Integer = 0, intTripID As Integer = 0
        Try
            ' The shipped settings file names queue 1 and the journey and trip templates of the data script.
            Using u As New PagesUser
                ' Journeys are for the members of the journeys' queue.
                BelroLorFixture.Scalar("INSERT INTO tbl_QueueUsers (QueueID, SecProfileID, UserID) VALUES (1, 1, @p0)", u.UserID)
                ' Queue membership is in place before the record page is opened.
                Dim page = PagesUser.Ok(u.Session.Get("JourneyManagementRecord.aspx"))
                ' Reads the new record's id in the same way as the test above.
                intRecordID = CInt(Regex.Match(page.Body, "id=""hdnRecordID""[^>]*value=""(\d+)""|value=""(\d+)""[^>]*id=""hdnRecordID""").Value.Split(""""c).First(Function(x) IsNumeric(x)))
                ' The header save with a different vehicle, so this test's search-free checks stay
                ' apart from the other test's rows.
                Dim r = PagesUser.Ok(u.Session.PostBack(page, New Dictionary(Of String, String) From {
                    {"txtCompany", "Acme " & strTag}, {"txtFirstName", "Jo"}, {"txtLastName", "Driver"}, {"txtState", "WA"},
                    {"txtVehicleRego", "2XYZ345"}, {"txtUnitNumber", "U8"}, {"txtDepartureTime", ""}, {"txtArrivalTime", ""},
                    {"lstDepartureLocation", "0"}, {"lstDestinationLocation", "0"}, {"btnSave", "Save"}}))
                ' The record id is also the call's id in tbl_Calls. On failure the message is the
                ' text of the page's lblErrorMsg label.
                Assert.True(1 = CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_Calls WHERE CallID = @p0 AND QueueID = 1 AND FirstName = N'Jo'", intRecordID)), Regex.Match(r.Body, "id=""lblErrorMsg""[^>]*>[^<]*").Value)
                ' The call's first entry (its summary) is the saving user's.
                Assert.Equal(u.UserID, CInt(BelroLorFixture.Scalar("SELECT UserID FROM tbl_CallAudit WHERE CallID = @p0 AND ActionID = 20", intRecordID)))

                ' Leg times are set relative to Now (one to three hours ahead) and formatted
                ' MM/dd/yyyy HH:mm, the form the other test types by hand.
                r = PagesUser.Ok(u.Session.PostBack(r, New Dictionary(Of String, String) From {
                    {"txtCompany", "Acme " & strTag}, {"txtFirstName", "Jo"}, {"txtLastName", "Driver"}, {"txtState", "WA"},
                    {"txtVehicleRego", "2XYZ345"}, {"txtUnitNumber", "U8"},
                    {"lstDepartureLocation", intFrom.ToString}, {"lstDestinationLocation", (intFrom + 1).ToString},
                    {"txtDepartureTime", Now.AddHours(1).ToString("MM/dd/yyyy HH:mm")}, {"txtArrivalTime", Now.AddHours(3).ToString("MM/dd/yyyy HH:mm")}, {"btnTripSave", "Save"}}))
                ' The TripID of the first leg is the key of its task.
                intTripID = CInt(BelroLorFixture.Scalar("SELECT TripID FROM tbl_ST_JourneyManagementRecordTrips WHERE RecordID = @p0 AND SeqNum = 1", intRecordID))
                ' Exactly one action links the trip and the record. On failure the message adds
                ' the page's error text and the count of actions with that TaskID under any
                ' record.
                Assert.True(1 = CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_Actions WHERE TaskID = @p0 AND RecordID = @p1", intTripID, intRecordID)), Regex.Match(r.Body, "id=""lblErrorMsg""[^>]*>[^<]*").Value & " " & CStr(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_Actions WHERE TaskID = @p0", intTripID)))

                ' A second leg is recorded in duress: its task is marked so and the call gets the entry to be mailed.
                r = PagesUser.Ok(u.Session.PostBack(r, New Dictionary(Of String, String) From {
                    {"txtCompany", "Acme " & strTag}, {"txtFirstName", "Jo"}, {"txtLastName", "Driver"}, {"txtState", "WA"},
                    {"txtVehicleRego", "2XYZ345"}, {"txtUnitNumber", "U8"},
                    {"lstDepartureLocation", (intFrom + 1).ToString}, {"lstDestinationLocation", intFrom.ToString},
                    {"txtDepartureTime", Now.AddHours(4).ToString("MM/dd/yyyy HH:mm")}, {"txtArrivalTime", Now.AddHours(6).ToString("MM/dd/yyyy HH:mm")}, {"btnTripSave", "Save"}}))
                ' The second leg, four to six hours ahead, is SeqNum 2.
                Dim intTrip2ID = CInt(BelroLorFixture.Scalar("SELECT TripID FROM tbl_ST_JourneyManagementRecordTrips WHERE RecordID = @p0 AND SeqNum = 2", intRecordID))
                ' Both legs are under way in the trips list, each with its completed / duress commands.
                Dim trips = PagesUser.Ok(u.Session.Get("IncomingTripApproval-New.aspx"))
                ' The incoming-trip list gives each leg its commands with the record id and trip
                ' id as arguments.
                Assert.Contains("cmdMarkAsDuress(&#39;" & intRecordID.ToString & "&#39;, &#39;" & intTrip2ID.ToString & "&#39;)", trips.Body)
                Assert.Contains("cmdMarkAsCompleted(&#39;" & intRecordID.ToString & "&#39;, &#39;" & intTripID.ToString & "&#39;)", trips.Body)
                Dim duress = PagesUser.Ok(u.Session.Get("JourneyManagementTrip_Duress.aspx?recordid=" & intRecordID.ToString & "&tripid=" & intTrip2ID.ToString))
                PagesUser.Ok(u.Session.PostBack(duress, New Dictionary(Of String, String) From {{"txtDuressComments", "Flat tyre " & strTag}}))
                ' After the duress postback, the second leg's task has ActionStatusID 6.
                Assert.Equal(6, CInt(BelroLorFixture.Scalar("SELECT ActionStatusID FROM tbl_Actions WHERE TaskID = @p0", intTrip2ID)))
                ' The audit entry has ActionID 84, is linked to the leg by LinkID, is flagged
                ' SendMail, and holds the typed comments as its notes.
                Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_CallAudit WHERE CallID = @p0 AND LinkID = @p1 AND ActionID = 84 AND SendMail = 1 AND Notes = @p2", intRecordID, intTrip2ID, "Flat tyre " & strTag)))

                ' The trip is marked completed from its page: its task is done and the journey closes.
                Dim done = PagesUser.Ok(u.Session.Get("JourneyManagementTrip_Completed.aspx?recordid=" & intRecordID.ToString & "&tripid=" & intTripID.ToString))
                ' The completion page is posted back with only its own fields; nothing is typed.
                PagesUser.Ok(u.Session.PostBack(done, New Dictionary(Of String, String)))
                ' The first leg's task goes to ActionStatusID 1.
                Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT ActionStatusID FROM tbl_Actions WHERE TaskID = @p0", intTripID)))
                ' The call reaches status 3 after the first leg is completed, while the second
                ' leg's task stays at 6.
                Assert.Equal(3, CInt(BelroLorFixture.Scalar("SELECT CallStatusID FROM tbl_Calls WHERE CallID = @p0", intRecordID)))
                BelroLorFixture.Scalar("DELETE FROM tbl_QueueUsers WHERE UserID = @p0", u.UserID)
            End Using
        Finally
            ' The same cleanup order as the first test, keyed on the record id.
            BelroLorFixture.Scalar("DELETE FROM tbl_Actions WHERE RecordID = @p0", intRecordID)
            BelroLorFixture.Scalar("DELETE FROM tbl_CallAudit WHERE CallID = @p0", intRecordID)
            BelroLorFixture.Scalar("DELETE FROM tbl_Calls WHERE CallID = @p0", intRecordID)
            BelroLorFixture.Scalar("DELETE FROM tbl_ST_JourneyManagementRecordTrips WHERE RecordID = @p0", intRecordID)
            BelroLorFixture.Scalar("DELETE FROM tbl_ST_JourneyManagementRecords WHERE RecordID = @p0", intRecordID)
            BelroLorFixture.Scalar("DELETE FROM tbl_ST_Locations WHERE LocationID IN (@p0, @p1)", intFrom, intFrom + 1)
        End Try
    End Sub
    ' The journey dashboard's navigation lists the journey pages and frames the current journeys.
    <Fact>
    Public Sub JourneyDashboardNav_LinksTheJourneyPages()
        ' Needs no journey of its own; only queue membership is added and removed.
        Using u As New PagesUser
            BelroLorFixture.Scalar("INSERT INTO tbl_QueueUsers (QueueID, SecProfileID, UserID) VALUES (1, 1, @p0)", u.UserID)
            Dim page = PagesUser.Ok(u.Session.Get("JourneyManagementDashboardNav.aspx"))
            ' The dashboard frame ifmJourney opens on the current-journeys list.
            Assert.Matches("id=""ifmJourney""[^>]*src=""JourneyManagementRecords.aspx""", page.Body)
            ' Each journey page is named in the navigation as a call argument ('page') and must
            ' load for the same user.
            For Each strPage In {"JourneyManagementRecords.aspx", "JourneyManagementRecord.aspx", "JourneyManagementSearch.aspx"}
                Assert.Contains("('" & strPage & "')", page.Body)
                PagesUser.Ok(u.Session.Get(strPage))
            Next
            ' The membership row is removed before the user is disposed.
            BelroLorFixture.Scalar("DELETE FROM tbl_QueueUsers WHERE UserID = @p0", u.UserID)
        End Using
    End Sub
End Class
