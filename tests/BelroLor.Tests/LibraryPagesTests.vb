' The library classes 009's news, report, survey, form and knowledge-base pages use, against a belroLor
' database created from 002's script set in the SQL Server stand-in.
<Collection("WebDatabase")>
Public Class HotNewsDetailsTests

    <Fact>
    Public Sub SetHotNewsItem_SavesANewItemUnderTheNextNumber_GetHotNewsItemReadsItBack()
        ' NewsID 0 marks a new item, so SetHotNewsItem must insert a row and return the number it
        ' gave that row.
        Dim oNews As New HotNewsDetails With {.ConnectionString = WebDatabase.ConnectionString, .NewsID = 0,
            .NewsTitle = "Mail server down", .NewsItem = "Outbound mail is queued until 14:00.", .CategoryID = 2,
            .NewsColour = 3, .NewsPublish = True, .EnablePublicAccess = False,
            .NewsStartDate = New Date(2026, 12, 1), .NewsEndDate = New Date(2026, 12, 31)}
        Dim intNewsID As Integer = oNews.SetHotNewsItem()
        ' manage_news.aspx writes the queue the item is published to after the save
        WebDatabase.Scalar("INSERT INTO tbl_HotNewsQueuePublishing (NewsID, QueueID) VALUES (@p0, 5)", intNewsID)

        ' Only the connection and the number are set, so every value asserted below has to come
        ' from the stored row that GetHotNewsItem loads.
        Dim oStored As New HotNewsDetails With {.ConnectionString = WebDatabase.ConnectionString, .NewsID = intNewsID}
        Assert.True(oStored.GetHotNewsItem())
        Assert.Equal("Mail server down", oStored.NewsTitle)
        Assert.Equal("Outbound mail is queued until 14:00.", oStored.NewsItem)
        Assert.Equal(2, oStored.CategoryID)
        Assert.Equal(3, oStored.NewsColour)
        Assert.True(oStored.NewsPublish)
        Assert.False(oStored.EnablePublicAccess)
        Assert.Equal(New Date(2026, 12, 31), oStored.NewsEndDate)
        ' The test wrote QueueID to tbl_HotNewsQueuePublishing after the save, so GetHotNewsItem
        ' is expected to read that table as well as tbl_HotNews.
        Assert.Equal(5, oStored.QueueID)
        ' DateEntered is never set by the test, so the save must stamp it with the current time;
        ' only its date part is compared with Today.
        Assert.Equal(Today, oStored.DateEntered.Date)

        Dim oNext As New HotNewsDetails With {.ConnectionString = WebDatabase.ConnectionString, .NewsTitle = "Second"}
        ' A second new item must get the next number: if the first save returned 12, this one must
        ' return 13.
        Assert.Equal(intNewsID + 1, oNext.SetHotNewsItem())
    End Sub

    <Fact>
    Public Sub SetHotNewsItem_OfAStoredItemUpdatesItInPlace()
        Dim oNews As New HotNewsDetails With {.ConnectionString = WebDatabase.ConnectionString, .NewsTitle = "Draft"}
        Dim intNewsID As Integer = oNews.SetHotNewsItem()
        oNews.NewsTitle = "Published"
        oNews.NewsPublish = True

        ' The second save must reuse the number of the first one. So the result equals intNewsID,
        ' exactly one row holds that NewsID, and that row has the new title.
        Assert.Equal(intNewsID, oNews.SetHotNewsItem())
        Assert.Equal(1, CInt(WebDatabase.Scalar("SELECT COUNT(*) FROM tbl_HotNews WHERE NewsID = @p0", intNewsID)))
        Assert.Equal("Published", CStr(WebDatabase.Scalar("SELECT NewsTitle FROM tbl_HotNews WHERE NewsID = @p0", intNewsID)))
    End Sub

    <Fact>
    Public Sub GetHotNewsItem_IsFalseForAnItemThatIsNotThere()
        Dim oNews As New HotNewsDetails With {.ConnectionString = WebDatabase.ConnectionString, .NewsID = 987654}
        ' A number with no row makes GetHotNewsItem return False rather than throw.
        Assert.False(oNews.GetHotNewsItem())
    End Sub

End Class

<Collection("WebDatabase")>
Public Class ReportDetailsTests

    <Fact>
    Public Sub SetReportDetails_SavesANewReportAndLeavesItsNumberInID_GetReportDetailsReadsItBack()
        ' ID 0 marks a new report. Unlike SetHotNewsItem, SetReportDetails returns nothing and
        ' leaves the new row's number in ID, hence the check that ID became positive.
        Dim oReport As New ReportDetails With {.ConnectionString = WebDatabase.ConnectionString, .ID = 0, .Name = "Open calls by queue",
            .Description = "Calls not closed", .Report = "<Report><SQL>SELECT 1</SQL></Report>", .TypeID = 2, .Security = 1, .Status = True}
        oReport.SetReportDetails()
        Assert.True(oReport.ID > 0)

        Dim oStored As New ReportDetails With {.ConnectionString = WebDatabase.ConnectionString, .ID = oReport.ID}
        Assert.True(oStored.GetReportDetails())
        Assert.Equal("Open calls by queue", oStored.Name)
        Assert.Equal("Calls not closed", oStored.Description)
        Assert.Equal("<Report><SQL>SELECT 1</SQL></Report>", oStored.Report)
        Assert.Equal(2, oStored.TypeID)
        Assert.Equal(1, oStored.Security)
        Assert.True(oStored.Status)
        ' LastUpdated is expected to be stamped by the save, so only its date is compared.
        Assert.Equal(Today, oStored.LastUpdated.Date)
    End Sub

    <Fact>
    Public Sub SetReportDetails_OfAStoredReportChangesIt()
        Dim oReport As New ReportDetails With {.ConnectionString = WebDatabase.ConnectionString, .Name = "Before", .Status = True}
        oReport.SetReportDetails()
        Dim intID As Integer = oReport.ID
        oReport.Name = "After"
        oReport.Status = False
        ' This save runs with the ID the first save left, so it must change that report in place
        ' rather than add one.
        oReport.SetReportDetails()

        Dim oStored As New ReportDetails With {.ConnectionString = WebDatabase.ConnectionString, .ID = intID}
        Assert.True(oStored.GetReportDetails())
        ' ID must be unchanged by the update, while the stored Name and Status take the new
        ' values.
        Assert.Equal(intID, oReport.ID)
        Assert.Equal("After", oStored.Name)
        Assert.False(oStored.Status)
    End Sub

    <Fact>
    Public Sub GetReportDetails_IsFalseForAReportThatIsNotThere()
        ' A missing report makes GetReportDetails return False.
        Assert.False(New ReportDetails With {.ConnectionString = WebDatabase.ConnectionString, .ID = 987654}.GetReportDetails())
    End Sub

End Class

<Collection("WebDatabase")>
Public Class SurveyFormKnowledgeBaseTests

    <Fact>
    Public Sub SurveyDetails_GetFormDetails_ReadsTheSurveyAndItsOptions()
        ' The form row is written directly and SCOPE_IDENTITY returns its new number, so
        ' GetFormDetails is tested without any save method. The flags 1, 0, 1, 0 fill Publish,
        ' Secure, ShowUser and MultipleResponse, which are read back through the properties
        ' asserted below.
        Dim intFormID As Integer = CInt(WebDatabase.Scalar(
            "INSERT INTO tbl_VSCTForms (FormName, FormDescription, Notes, HeaderTemplate, FooterTemplate, Publish, Secure, ShowUser, MultipleResponse, DateEntered, LastUpdated) " &
            "VALUES (@p0, @p1, @p2, @p3, @p4, 1, 0, 1, 0, @p5, @p5); SELECT CAST(SCOPE_IDENTITY() AS int)",
            "Service survey", "After each call", "internal", "<h1>Tell us</h1>", "<p>Thanks</p>", New Date(2026, 11, 2)))

        Dim oSurvey As New SurveyDetails With {.ConnectionString = WebDatabase.ConnectionString, .FormID = intFormID}
        Assert.True(oSurvey.GetFormDetails())
        Assert.Equal("Service survey", oSurvey.FormName)
        Assert.Equal("<h1>Tell us</h1>", oSurvey.HeaderTemplate)
        Assert.True(oSurvey.Publish)
        Assert.False(oSurvey.Secure)
        Assert.True(oSurvey.ShowUsernameInResults)
        Assert.False(oSurvey.AllowMultipleResponses)
        ' @p5 fills both DateEntered and LastUpdated, and DateEntered must come back exactly as
        ' written.
        Assert.Equal(New Date(2026, 11, 2), oSurvey.DateEntered)

        ' A form number with no row gives False.
        Assert.False(New SurveyDetails With {.ConnectionString = WebDatabase.ConnectionString, .FormID = 987654}.GetFormDetails())
    End Sub

    <Fact>
    Public Sub FormDetails_GetNextInstanceID_IsOneMoreThanTheFormsHighestInstance()
        Dim oForms As New FormDetails With {.ConnectionString = WebDatabase.ConnectionString}
        ' With no tbl_RecordForms rows for form 7001, the next instance is 1.
        Assert.Equal(1, oForms.GetNextInstanceID(7001))

        WebDatabase.Scalar("INSERT INTO tbl_RecordForms (RecordID, RecordTypeID, FormID, InstanceID) VALUES (10, 1, 7001, 1), (11, 1, 7001, 3), (12, 1, 7002, 9)")
        ' Form 7001 has instances 1 and 3, so the highest is 3 and the next is 4; instance 9
        ' belongs to form 7002 and must not count.
        Assert.Equal(4, oForms.GetNextInstanceID(7001))
    End Sub

    <Fact>
    Public Sub KnowledgeBase_IsUserAllowed_OnlyForMembersOfTheArticlesQueue()
        ' Article 8001 is posted to queue 41, where only user 501 is listed; article 8002 has no
        ' queue.
        WebDatabase.Scalar("INSERT INTO tbl_kbarticles (ArticleID, ArticleTitle, QueueID) VALUES (8001, 'VPN setup', 41), (8002, 'Printer', NULL)")
        WebDatabase.Scalar("INSERT INTO tbl_QueueUsers (QueueID, SecProfileID, UserID) VALUES (41, 1, 501)")
        Dim oKB As New KnowledgeBase With {.ConnectionString = WebDatabase.ConnectionString}

        Assert.True(oKB.IsUserAllowed(8001, 501))
        ' User 502 is not a member of queue 41, so access to article 8001 is refused.
        Assert.False(oKB.IsUserAllowed(8001, 502))
        ' an article posted to no queue is open to every signed-in user
        Assert.True(oKB.IsUserAllowed(8002, 502))
        ' An article number with no row is refused, even for a user who is a queue member.
        Assert.False(oKB.IsUserAllowed(8999, 501))
    End Sub

End Class
