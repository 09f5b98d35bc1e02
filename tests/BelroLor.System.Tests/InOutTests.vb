' In/out board: a user goes out by a status of the shipped inout_settings.xml (the data script's call
' templates In and Out): the status is logged as a call of the user's, and the board then shows the user away.
<Collection("belrolor")>
Public Class InOutTests
    Public Sub New(fx As BelroLorFixture)
        Assert.True(fx.StartError Is Nothing, fx.StartError)
    End Sub

    <Fact>
    Public Sub InOutBoard_UserGoesOut_ShownAway()
        Using u As New PagesUser
            Dim page = PagesUser.Ok(u.Session.Get("inout.aspx"))
            Assert.Contains(">Out</option>", page.Body)
            PagesUser.Ok(u.Session.PostBack(page, New Dictionary(Of String, String) From {{"lstReason", "3"}, {"lstActionFor", "0"}, {"txtNotes", ""}}))
            Dim intCallID = CInt(BelroLorFixture.Scalar("SELECT ISNULL(MAX(CallID), 0) FROM tbl_Calls WHERE UserID = @p0", u.UserID))
            Try
                Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_UserAvailability WHERE RecordID = @p0 AND TemplateID = 3 AND IsAvailable = 1", intCallID)))
                Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_UserAvailability WHERE RecordID = @p0 AND TemplateID = 3", intCallID)))
                Assert.Matches("Current status: <span[^>]*>Away<", PagesUser.Ok(u.Session.Get("inout.aspx")).Body)
            Finally
                BelroLorFixture.Scalar("DELETE FROM tbl_UserAvailability WHERE RecordID = @p0", intCallID)
                BelroLorFixture.Scalar("DELETE FROM tbl_CallAudit WHERE CallID = @p0", intCallID)
                BelroLorFixture.Scalar("DELETE FROM tbl_Calls WHERE CallID = @p0", intCallID)
            End Try
        End Using
    End Sub
    ' Back in again with the due date unchanged: with the queue's working day a single minute long (00:00-00:01), "back in
    ' 15 minutes" falls on the same due date whichever minute of the day it is asked; the new status is still recorded.
    <Fact>
    Public Sub InOutBoard_StatusChangedWithSameDueDate_Recorded()
        Dim intCallID = 0
        BelroLorFixture.Scalar("UPDATE tbl_Queues SET StartHour = 0, StartMin = 0, EndHour = 0, EndMin = 1 WHERE QueueID = 1")
        Using u As New PagesUser
            Try
                Dim page = PagesUser.Ok(u.Session.Get("inout.aspx"))
                PagesUser.Ok(u.Session.PostBack(page, New Dictionary(Of String, String) From {{"lstReason", "3"}, {"lstActionFor", "0"}, {"lstTime", "15"}, {"txtNotes", ""}}))
                intCallID = CInt(BelroLorFixture.Scalar("SELECT ISNULL(MAX(CallID), 0) FROM tbl_Calls WHERE UserID = @p0", u.UserID))
                page = PagesUser.Ok(u.Session.Get("inout.aspx"))
                Dim r = PagesUser.Ok(u.Session.PostBack(page, New Dictionary(Of String, String) From {{"lstReason", "2"}, {"lstActionFor", "0"}, {"lstTime", "15"}, {"txtNotes", ""}}))
                Assert.DoesNotContain("An error has occured while saving the record", r.Body)
                Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_UserAvailability WHERE RecordID = @p0 AND TemplateID = 2 AND IsAvailable = 1", intCallID)))
                Assert.Matches("Current status: <span[^>]*>Available<", PagesUser.Ok(u.Session.Get("inout.aspx")).Body)
            Finally
                BelroLorFixture.Scalar("UPDATE tbl_Queues SET StartHour = 8, StartMin = 0, EndHour = 17, EndMin = 0 WHERE QueueID = 1")
                BelroLorFixture.Scalar("DELETE FROM tbl_UserAvailability WHERE RecordID = @p0", intCallID)
                BelroLorFixture.Scalar("DELETE FROM tbl_CallAudit WHERE CallID = @p0", intCallID)
                BelroLorFixture.Scalar("DELETE FROM tbl_Calls WHERE CallID = @p0", intCallID)
            End Try
        End Using
    End Sub
    ' A queue whose working day ends before it starts (17:00-08:00) has no working minutes to count "back in 15 minutes"
    ' in: the status is still recorded, due 15 minutes on.
    <Fact>
    Public Sub InOutBoard_QueueDayEndsBeforeItStarts_StatusRecorded()
        Dim intCallID = 0
        BelroLorFixture.Scalar("UPDATE tbl_Queues SET StartHour = 17, StartMin = 0, EndHour = 8, EndMin = 0 WHERE QueueID = 1")
        Using u As New PagesUser
            Try
                Dim page = PagesUser.Ok(u.Session.Get("inout.aspx"))
                PagesUser.Ok(u.Session.PostBack(page, New Dictionary(Of String, String) From {{"lstReason", "3"}, {"lstActionFor", "0"}, {"lstTime", "15"}, {"txtNotes", ""}}))
                intCallID = CInt(BelroLorFixture.Scalar("SELECT ISNULL(MAX(CallID), 0) FROM tbl_Calls WHERE UserID = @p0", u.UserID))
                Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_UserAvailability WHERE RecordID = @p0 AND TemplateID = 3", intCallID)))
            Finally
                BelroLorFixture.Scalar("UPDATE tbl_Queues SET StartHour = 8, StartMin = 0, EndHour = 17, EndMin = 0 WHERE QueueID = 1")
                BelroLorFixture.Scalar("DELETE FROM tbl_UserAvailability WHERE RecordID = @p0", intCallID)
                BelroLorFixture.Scalar("DELETE FROM tbl_CallAudit WHERE CallID = @p0", intCallID)
                BelroLorFixture.Scalar("DELETE FROM tbl_Calls WHERE CallID = @p0", intCallID)
            End Try
        End Using
    End Sub
    ' The administrator adds a call template to the board's settings as an "in" status and removes it again;
    ' a user who is no administrator is sent away.
    <Fact>
    Public Sub InOutSettings_TemplateAddedAndRemoved_AdministratorsOnly()
        Using u As New PagesUser
            Dim page = PagesUser.Ok(u.Session.Get("inout_settings.aspx"))
            Assert.Matches("<td>In</td>\s*<td>\s*In\s*</td>[\s\S]*<td>Out</td>\s*<td>\s*Out\s*</td>", page.Body)
            Assert.DoesNotContain(">In</option>", page.Body)
            Assert.Contains("<option value=""1"">Journey</option>", page.Body)
            page = PagesUser.Ok(u.Session.PostBack(page, New Dictionary(Of String, String) From {{"hdnAction", "1"}, {"lstTemplateName", "1"}, {"lstTemplateType", "1"}}))
            Try
                Assert.Matches("<td>Journey</td>\s*<td>\s*In\s*</td>[\s\S]*cmdRemove\(&#39;1&#39;, &#39;Journey&#39;\)", page.Body)
                Assert.DoesNotContain("<option value=""1"">Journey</option>", page.Body)
            Finally
                page = PagesUser.Ok(u.Session.PostBack(page, New Dictionary(Of String, String) From {{"hdnAction", "2"}, {"hdnTemplateID", "1"}}))
            End Try
            Assert.DoesNotContain("<td>Journey</td>", page.Body)
            Assert.Contains("<option value=""1"">Journey</option>", page.Body)
            Assert.Contains("<td>Out</td>", page.Body)
        End Using
        Using u As New PagesUser(2)
            Assert.Contains("denied.aspx", u.Session.Get("inout_settings.aspx").Location)
        End Using
    End Sub
End Class
