' Calls, their audit trail and call templates, through the SQL Server stand-in.
<Collection("CallsDatabase")>
Public Class CallsTests
    Private ReadOnly db As CallsDatabase

    ''' <summary>
    ''' xUnit passes in the shared collection fixture, so all tests here use one database and can
    ''' see each other's rows.
    ''' </summary>
    Public Sub New(db As CallsDatabase)
        Me.db = db
    End Sub

    ''' <summary>
    ''' The call ID comes from SystemTools.Get_NewCall, not a literal, and each test treats that ID
    ''' as its own, which the single-row count in Call_SavedAgainIsUpdatedNotAddedTwice relies on.
    ''' </summary>
    Private Function NewCallID() As Integer
        Dim oSystemTools As New SystemTools With {.ConnectionString = db.ConnectionString}
        Return oSystemTools.Get_NewCall(False)
    End Function

    ''' <summary>
    ''' Fills every field the tests read back with fixed values and fails the test at once if
    ''' SetCallDetails returns False. It returns the object so a caller can change it and save it
    ''' again.
    ''' </summary>
    Private Function SaveCall(intCallID As Integer, strProblem As String) As CallDetails
        Dim oCall As New CallDetails With {.ConnectionString = db.ConnectionString}
        oCall.CallID = intCallID
        oCall.CallStatusID = 1
        oCall.QueueID = 1
        oCall.PriorityID = 2
        oCall.UserID = 1
        oCall.HDUserID = 1
        oCall.Problem = strProblem
        oCall.Description = "The printer on floor 2 jams on every page."
        oCall.FirstName = "Ann"
        oCall.LastName = "Smith"
        oCall.Email = "ann.smith@example.com"
        oCall.DateEntered = New Date(2026, 3, 2, 9, 30, 0)
        ' Due exactly one day after entry; the reload test compares this value unchanged.
        oCall.DueDate = New Date(2026, 3, 3, 9, 30, 0)
        oCall.OpenNotificationOnLog = True
        Assert.True(oCall.SetCallDetails())
        Return oCall
    End Function

    <Fact>
    Public Sub Call_SavedIsReadBackWithItsNames()
        Dim intCallID = NewCallID()
        SaveCall(intCallID, "Printer jams")

        ' A second object loaded by ID makes sure the values come from the database, not from the
        ' instance that saved them.
        Dim oCall As New CallDetails With {.ConnectionString = db.ConnectionString, .CallID = intCallID}
        Assert.True(oCall.GetCallDetails())
        Assert.Equal("Printer jams", oCall.Problem)
        Assert.Equal("The printer on floor 2 jams on every page.", oCall.Description)
        Assert.Equal("ann.smith@example.com", oCall.Email)
        Assert.Equal(New Date(2026, 3, 3, 9, 30, 0), oCall.DueDate)
        Assert.True(oCall.OpenNotificationOnLog)
        ' EstSolDate was never set, so an empty date reads back as Date.MinValue.
        Assert.Equal(Date.MinValue, oCall.EstSolDate)
        ' Status 1 and queue 1 come back as names, so the suite's scripts must seed those lookup
        ' rows as Open and Service Desk.
        Assert.Equal("Open", oCall.CallStatus)
        Assert.Equal("Service Desk", oCall.QueueName)
        ' Problem is stored in the Subject column of tbl_Calls.
        Assert.Equal("Printer jams", db.Scalar("SELECT Subject FROM tbl_Calls WHERE CallID = @id", New SqlParameter("@id", intCallID)))
    End Sub

    <Fact>
    Public Sub Call_SavedAgainIsUpdatedNotAddedTwice()
        Dim intCallID = NewCallID()
        Dim oCall = SaveCall(intCallID, "Mail down")
        oCall.CallStatusID = 2
        oCall.Solution = "Restarted the mail server."
        ' This is a second save of the same CallID; the count below shows that it updated the
        ' existing row, and status 2 reads back as In Progress.
        Assert.True(oCall.SetCallDetails())

        Assert.Equal(1, CInt(db.Scalar("SELECT COUNT(*) FROM tbl_Calls WHERE CallID = @id", New SqlParameter("@id", intCallID))))
        Dim oReloaded As New CallDetails With {.ConnectionString = db.ConnectionString, .CallID = intCallID}
        Assert.True(oReloaded.GetCallDetails())
        Assert.Equal(2, oReloaded.CallStatusID)
        Assert.Equal("In Progress", oReloaded.CallStatus)
        Assert.Equal("Restarted the mail server.", oReloaded.Solution)
    End Sub

    <Fact>
    Public Sub Call_MissingIsNotLoaded()
        ' 987654 is assumed to have no row, and the load then returns False instead of throwing.
        Dim oCall As New CallDetails With {.ConnectionString = db.ConnectionString, .CallID = 987654}
        Assert.False(oCall.GetCallDetails())
    End Sub

    <Fact>
    Public Sub Action_AddedToTheCallIsAnAuditRowForTheMailer()
        Dim intCallID = NewCallID()
        SaveCall(intCallID, "VPN drops")
        Dim oAction As New ActionDetails With {.ConnectionString = db.ConnectionString}

        ' This action uses ActionID 21 with the trailing flags set; the stored row below shows
        ' SendMail 1, and the loaded action shows IsUnread 1.
        Dim intFirst = oAction.Update_AuditLog(intCallID, 0, 0, 21, 1, "Open confirmation", "desk@example.com", "ann.smith@example.com", "", "", "Your call", "We have your call.", "", 0, 0, 1, 1)
        ' Same call, with the trailing flags cleared and 15 in the position before them; this row
        ' must come out with SendMail 0.
        Dim intSecond = oAction.Update_AuditLog(intCallID, 0, 0, 5, 1, "Comment", "", "", "", "", "", "Looked at the logs.", "", 15, 0, 0, 0)

        Assert.True(intFirst > 0)
        ' The two ActionCount values are consecutive because no other test of this collection can
        ' run, and so insert, between these two calls.
        Assert.Equal(intFirst + 1, intSecond)
        ' Rows(0) throws if the first insert left no row under that ActionCount.
        Dim oRow = db.Table("SELECT * FROM tbl_CallAudit WHERE ActionCount = @a", New SqlParameter("@a", intFirst)).Rows(0)
        Assert.Equal(intCallID, CInt(oRow("CallID")))
        Assert.Equal(21, CInt(oRow("ActionID")))
        Assert.Equal(1, CInt(oRow("SendMail")))
        Assert.Equal("ann.smith@example.com", oRow("MailTo"))
        Assert.Equal("Your call", oRow("Subject"))
        Assert.Equal("We have your call.", oRow("Notes"))
        Assert.Equal(0, CInt(db.Scalar("SELECT SendMail FROM tbl_CallAudit WHERE ActionCount = @a", New SqlParameter("@a", intSecond))))

        Dim oLoaded As New ActionDetails With {.ConnectionString = db.ConnectionString}
        Assert.True(oLoaded.Get_ActionDetails(intFirst))
        Assert.Equal("We have your call.", oLoaded.Message)
        Assert.Equal("desk@example.com", oLoaded.MailFrom)
        Assert.Equal(1, oLoaded.IsUnread)
    End Sub

    <Fact>
    Public Sub Action_MarkedAsReadIsTheLastCorrespondence()
        Dim intCallID = NewCallID()
        SaveCall(intCallID, "Laptop slow")
        Dim oAction As New ActionDetails With {.ConnectionString = db.ConnectionString}
        Dim intActionCount = oAction.Update_AuditLog(intCallID, 0, 0, 19, 1, "Email update", "ann.smith@example.com", "", "", "", "Re: Laptop slow", "Still slow.", "", 0, 0, 0, 1)

        ' After MarkAsRead, the row's IsUnRead reads False, and Get_LastCorrespondence for this
        ' call finds this same action.
        oAction.MarkAsRead(intActionCount, 0)

        Assert.False(CBool(db.Scalar("SELECT IsUnRead FROM tbl_CallAudit WHERE ActionCount = @a", New SqlParameter("@a", intActionCount))))
        Assert.True(oAction.Get_LastCorrespondence(intCallID, 1))
        Assert.Equal(intActionCount, oAction.ActionCount)
    End Sub

    <Fact>
    Public Sub Template_GivesTheValuesOfANewCall()
        Dim oTemplate As New CallTemplateDetails With {.ConnectionString = db.ConnectionString}
        oTemplate.TemplateName = "Monthly backup check"
        oTemplate.QueueID = 1
        oTemplate.CallStatusID = 1
        oTemplate.PriorityID = 3
        oTemplate.Problem = "Check the backups"
        oTemplate.Description = "Restore one file from last night's backup."
        oTemplate.UserID = 1
        ' SetCallTemplateDetails returns the new TemplateID rather than a Boolean.
        Dim intTemplateID = oTemplate.SetCallTemplateDetails()
        Assert.True(intTemplateID > 0)

        Dim oLoaded As New CallTemplateDetails With {.ConnectionString = db.ConnectionString, .TemplateID = intTemplateID}
        Assert.True(oLoaded.GetCallTemplateDetails())
        Assert.Equal("Service Desk", oLoaded.QueueName)
        Assert.Equal("Open", oLoaded.CallStatus)

        Dim intCallID = NewCallID()
        Dim oCall As New CallDetails With {.ConnectionString = db.ConnectionString, .CallID = intCallID}
        ' The template's values are copied onto the new call field by field; the reload below
        ' checks that they survive a save.
        oCall.QueueID = oLoaded.QueueID
        oCall.CallStatusID = oLoaded.CallStatusID
        oCall.PriorityID = oLoaded.PriorityID
        oCall.Problem = oLoaded.Problem
        oCall.Description = oLoaded.Description
        oCall.UserID = oLoaded.UserID
        oCall.DateEntered = Now
        Assert.True(oCall.SetCallDetails())

        Dim oReloaded As New CallDetails With {.ConnectionString = db.ConnectionString, .CallID = intCallID}
        Assert.True(oReloaded.GetCallDetails())
        Assert.Equal("Check the backups", oReloaded.Problem)
        Assert.Equal("Restore one file from last night's backup.", oReloaded.Description)
        Assert.Equal(3, oReloaded.PriorityID)
    End Sub
End Class
