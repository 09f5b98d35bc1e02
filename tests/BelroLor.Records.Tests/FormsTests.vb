' 009's forms (module 4) over HTTP: the designer's frame (FormMain) and a record's forms (record_forms) stop at
' the module's gate with no licence key; the form designer (formedit), its service (FormServices.asmx), the forms'
' list (CreatedForms) and responses (FormResponses) are open to the administrator and tested through them.
Imports System.Text.RegularExpressions

Partial Public Class RecordsTests

    <Fact>
    Public Sub Forms_DesignedWithQuestionsReorderedClonedAndDeleted()
        Dim s = SignedIn()
        AssertGate(s, "FormMain.aspx", "Form Builder")
        AssertGate(s, "record_forms.aspx?recordtypeid=1&recordid=1", "Forms")
        ' The names from Unique are looked up by FormName below, so each run's forms must not
        ' clash. The whole flow repeats for two forms.
        For Each strName In {Unique("Intake"), Unique("Handover")}
            ' A new form saved, then two questions added to it.
            Dim edit = s.Get("formedit.aspx")
            Assert.True(edit.Status = 200, edit.Body)
            ' The first save of a new form answers 200 instead of redirecting, and the page
            ' returned carries the new FormID in hdnFormID.
            edit = Submit(s, edit, New Dictionary(Of String, String) From {{"txtName", strName}, {"txtDescription", "Asked at intake."}, {"chkPublish", "on"}})
            Assert.True(edit.Status = 200, edit.Body)
            Dim intFormID = CInt(BelroLorFixture.Scalar("SELECT FormID FROM tbl_VFCTForms WHERE FormName = @p0", strName))
            Assert.Equal(intFormID.ToString, Field(edit, "hdnFormID"))
            ' hdnCancelQ 1 adds a question: response type 2 with a maximum of 20 characters.
            edit = Submit(s, edit, New Dictionary(Of String, String) From {{"hdnCancelQ", "1"}, {"txtQuestion", "Asset tag?"}, {"selResponseType", "2"}, {"txtMaxChars2", "20"}})
            ' Response type 4 takes its choices one per line, and the radio choice is stored as
            ' ChoiceFormat RADIO, checked below.
            edit = Submit(s, edit, New Dictionary(Of String, String) From {{"hdnCancelQ", "1"}, {"txtQuestion", "Colour?"}, {"selResponseType", "4"}, {"txtChoices4", "Red" & vbLf & "Blue"}, {"radChoice", "radRadio"}})
            ' Question ids are taken from the CmdEditRecord(id) calls in page order, so ids(0) is
            ' the first question added and ids(1) the second.
            Dim ids = Regex.Matches(edit.Body, "CmdEditRecord\((\d+)\)").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToList
            Assert.Equal(2, ids.Count)
            Assert.Equal("RADIO", CStr(BelroLorFixture.Scalar("SELECT ChoiceFormat FROM tbl_VFCTQuestions WHERE QuestionID = @p0", CInt(ids(1)))))
            ' Reordered through the service, and read back by it as the editor loads a question.
            Dim moved = s.Send("FormServices.asmx/ChangeQuestionOrder", New Dictionary(Of String, String) From {{"FormID", intFormID.ToString}, {"SeqOrder", ids(1) & "," & ids(0)}})
            Assert.True(moved.Status = 200, moved.Body)
            Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT SeqOrder FROM tbl_VFCTQuestions WHERE QuestionID = @p0", CInt(ids(1)))))
            ' GetQuestionDetails answers XML that holds the question text of ids(0).
            Dim details = s.Send("FormServices.asmx/GetQuestionDetails", New Dictionary(Of String, String) From {{"FormID", intFormID.ToString}, {"QuestionID", ids(0)}})
            Assert.Contains("<Question>Asset tag?</Question>", details.Body)
            ' Cloned from the forms' list with its questions; the first question deleted in the designer.
            Dim list = s.Get("CreatedForms.aspx")
            Assert.True(list.Status = 200, list.Body)
            Assert.Contains("cmdClone(" & intFormID & ",", list.Body)
            ' The clone redirects and keeps the form's name under a new FormID.
            Assert.Equal(302, s.PostBack(list, New Dictionary(Of String, String) From {{"hdnClone", "1"}, {"hdnFormID", intFormID.ToString}}).Status)
            ' Two questions under another FormID with the same name show that the questions were
            ' copied.
            Assert.Equal(2, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_VFCTQuestions q JOIN tbl_VFCTForms f ON f.FormID = q.FormID WHERE f.FormName = @p0 AND f.FormID <> @p1", strName, intFormID)))
            ' hdnCancelQ 2 with hdnQuestionID deletes a question. After the reorder ids(1) was at
            ' 1 and ids(0) at 2, so deleting ids(1) must renumber ids(0) to 1.
            Submit(s, s.Get("formedit.aspx?FormID=" & intFormID), New Dictionary(Of String, String) From {{"hdnCancelQ", "2"}, {"hdnQuestionID", ids(1)}})
            Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT SeqOrder FROM tbl_VFCTQuestions WHERE QuestionID = @p0", CInt(ids(0)))))
            Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_VFCTQuestions WHERE FormID = @p0", intFormID)))
            ' Its responses: none yet.
            Dim responses = s.Get("FormResponses.aspx?formid=" & intFormID)
            Assert.True(responses.Status = 200, responses.Body)
            Assert.Contains("No Records To Display", responses.Body)
            ' One response: its page posted back with the page number box cleared shows again.
            BelroLorFixture.Scalar("INSERT INTO tbl_VFCTFormStatus (DateEntered, FormID, InstanceID, LastUpdated, ResponseID) VALUES (GETDATE(), @p0, 1, GETDATE(), 1)", intFormID)
            responses = s.Get("FormResponses.aspx?formid=" & intFormID)
            Assert.True(responses.Status = 200, responses.Body)
            ' Posting with the page number box cleared must still list the response, not show the
            ' empty message.
            Dim paged = s.PostBack(responses, New Dictionary(Of String, String) From {{"txtPageNum", ""}})
            Assert.True(paged.Status = 200, paged.Body)
            Assert.DoesNotContain("No Records To Display", paged.Body)
        Next
        ' A form that is not there says so.
        Assert.Contains("Error retrieving form details", s.Get("formedit.aspx?FormID=999999").Body)
    End Sub

    ' A question whose number and flag columns are empty (NULL) is cloned with its form.
    <Fact>
    Public Sub Forms_ClonedWithAQuestionOfEmptyNumberAndFlagColumns()
        Dim s = SignedIn()
        Dim strName = Unique("Sparse")
        Try
            ' Saved without chkPublish, and only the name is needed to find it.
            Submit(s, s.Get("formedit.aspx"), New Dictionary(Of String, String) From {{"txtName", strName}, {"txtDescription", "Few settings."}})
            Dim intFormID = CInt(BelroLorFixture.Scalar("SELECT FormID FROM tbl_VFCTForms WHERE FormName = @p0", strName))
            ' Only four columns are given, so the other number and flag columns are left to the
            ' table, which the clone must copy.
            BelroLorFixture.Scalar("INSERT INTO tbl_VFCTQuestions (FormID, SeqOrder, Question, ResponseTypeID) VALUES (@p0, 1, N'Anything to add?', 2)", intFormID)
            Dim list = s.Get("CreatedForms.aspx")
            Assert.True(list.Status = 200, list.Body)
            Dim cloned = s.PostBack(list, New Dictionary(Of String, String) From {{"hdnClone", "1"}, {"hdnFormID", intFormID.ToString}})
            ' A 302 means the clone went through; any other status fails with the page body as the
            ' message.
            Assert.True(cloned.Status = 302, cloned.Body)
            Assert.Equal("Anything to add?", CStr(BelroLorFixture.Scalar("SELECT q.Question FROM tbl_VFCTQuestions q JOIN tbl_VFCTForms f ON f.FormID = q.FormID WHERE f.FormName = @p0 AND f.FormID <> @p1", strName, intFormID)))
        Finally
            ' Questions are deleted before forms, the clone's included, because both forms share
            ' the name.
            BelroLorFixture.Scalar("DELETE FROM tbl_VFCTQuestions WHERE FormID IN (SELECT FormID FROM tbl_VFCTForms WHERE FormName = @p0)", strName)
            BelroLorFixture.Scalar("DELETE FROM tbl_VFCTForms WHERE FormName = @p0", strName)
        End Try
    End Sub

    ' A new form is recorded as created and updated by the administrator who saves it.
    <Fact>
    Public Sub Forms_SavedUnderTheAdministratorWhoSavesIt()
        Dim strUser = "fa" & Guid.NewGuid.ToString("N").Substring(0, 10)
        Dim strName = Unique("Owned")
        ' A separate user, not the fixture's administrator, so CreatedBy and UpdatedBy match only
        ' when the save records the signed-in user.
        BelroLorFixture.Scalar("INSERT INTO tbl_Users (Username, Password, UserCode, FirstName, LastName, Email, UserType, LogonStatus, Archived, LoggedIn, " &
            "CanBeAssignedJobs, CanManageAssets, CanManageLibrary, CanRunReports, CanRunAdminReports, MustChangePassword, PasswordNeverExpires, " &
            "CannotChangePassword, DefaultQueueID, UserTimezone, UserRegion, PasswordLastUpdated) " &
            "VALUES (@p0, @p1, N'', N'Form', N'Owner', @p2, 1, 1, 0, 0, 1, 0, 0, 0, 0, 0, 1, 0, 1, N'UTC', N'en-US', GETDATE())",
            strUser, "pw-" & strUser, strUser & "@localhost")
        Dim intUserID = CInt(BelroLorFixture.Scalar("SELECT UserID FROM tbl_Users WHERE Username = @p0", strUser))
        Try
            ' A fresh session instead of SignedIn, so the requests are made as the new user.
            Dim s As New BelroLorSession
            ' A 302 from SignIn is taken as a successful sign-in.
            Assert.Equal(302, s.SignIn(strUser, "pw-" & strUser).Status)
            Submit(s, s.Get("formedit.aspx"), New Dictionary(Of String, String) From {{"txtName", strName}, {"txtDescription", "Whose it is."}})
            Assert.Equal(intUserID, CInt(BelroLorFixture.Scalar("SELECT CreatedBy FROM tbl_VFCTForms WHERE FormName = @p0", strName)))
            Assert.Equal(intUserID, CInt(BelroLorFixture.Scalar("SELECT UpdatedBy FROM tbl_VFCTForms WHERE FormName = @p0", strName)))
        Finally
            ' Cleanup runs even on failure: the form first, then the user's lockout rows, then the
            ' user row.
            BelroLorFixture.Scalar("DELETE FROM tbl_VFCTForms WHERE FormName = @p0", strName)
            BelroLorFixture.Scalar("DELETE FROM tbl_UserLockout WHERE UserID = @p0", intUserID)
            BelroLorFixture.Scalar("DELETE FROM tbl_Users WHERE UserID = @p0", intUserID)
        End Try
    End Sub
End Class
