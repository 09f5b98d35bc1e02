' 009's surveys (module 10) over HTTP: the module's frames (survey_main, versasurvey-list, versasurveymain) stop at
' the licence gate with no key; the survey designer (manage-survey), its service (survey_service.asmx) and the
' responses (survey_responses) are open to the administrator and tested through them.
Imports System.Text.RegularExpressions

Partial Public Class RecordsTests

    <Fact>
    Public Sub Surveys_DesignedWithQuestionsReorderedAndReported()
        Dim s = SignedIn()
        For Each strPage In {"survey_main.aspx", "versasurvey-list.aspx?alpha=27", "versasurveymain.aspx"}
            AssertGate(s, strPage, "VERSAtrak")
        Next
        For Each strName In {Unique("After the visit"), Unique("Helpdesk rating")}
            Dim edit = s.Get("manage-survey.aspx")
            Assert.True(edit.Status = 200, edit.Body)
            edit = Submit(s, edit, New Dictionary(Of String, String) From {{"txtName", strName}, {"txtHeaderTemplate", "<p>Thank you.</p>"}, {"chkPublish", "on"}})
            Assert.True(edit.Status = 200, edit.Body)
            Dim intFormID = CInt(BelroLorFixture.Scalar("SELECT FormID FROM tbl_VSCTForms WHERE FormName = @p0", strName))
            Assert.Equal(intFormID.ToString, Field(edit, "hdnFormID"))
            edit = Submit(s, edit, New Dictionary(Of String, String) From {{"hdnCancelQ", "1"}, {"txtQuestion", "How was it?"}, {"selResponseType", "4"}, {"txtChoices4", "Good" & vbLf & "Poor"}, {"radChoice", "radRadio"}})
            edit = Submit(s, edit, New Dictionary(Of String, String) From {{"hdnCancelQ", "1"}, {"txtQuestion", "Comments"}, {"selResponseType", "2"}})
            Dim ids = Regex.Matches(edit.Body, "CmdEditRecord\((\d+)\)").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToList
            Assert.Equal(2, ids.Count)
            Dim moved = s.Send("survey_service.asmx/ChangeQuestionOrder", New Dictionary(Of String, String) From {{"FormID", intFormID.ToString}, {"SeqOrder", ids(1) & "," & ids(0)}})
            Assert.True(moved.Status = 200, moved.Body)
            Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT SeqOrder FROM tbl_VSCTQuestions WHERE QuestionID = @p0", CInt(ids(1)))))
            Assert.Contains("How was it?", s.Send("survey_service.asmx/GetQuestionDetails", New Dictionary(Of String, String) From {{"FormID", intFormID.ToString}, {"QuestionID", ids(0)}}).Body)
            Dim report = s.Send("survey_service.asmx/GenerateReport", New Dictionary(Of String, String) From {{"FormID", intFormID.ToString}, {"FormName", strName}})
            Assert.True(report.Status = 200, report.Body)
            Assert.Contains("How was it?", report.Body)
            Dim responses = s.Get("survey_responses.aspx?formid=" & intFormID)
            Assert.True(responses.Status = 200, responses.Body)
            Assert.Contains("No responses yet.", responses.Body)
        Next
    End Sub

End Class
