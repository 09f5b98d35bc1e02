' 009's surveys (module 10) over HTTP: the module's frames (survey_main, versasurvey-list, versasurveymain) stop at
' the licence gate with no key; the survey designer (manage-survey), its service (survey_service.asmx) and the
' responses (survey_responses) are open to the administrator and tested through them.
Imports System.Text.RegularExpressions

Partial Public Class RecordsTests

    <Fact>
    Public Sub Surveys_DesignedWithQuestionsReorderedAndReported()
        ' Two uniquely named surveys go through the same path, so each run works on fresh rows and
        ' never reuses a survey from earlier.
        Dim s = SignedIn()
        For Each strPage In {"survey_main.aspx", "versasurvey-list.aspx?alpha=27", "versasurveymain.aspx"}
            AssertGate(s, strPage, "VERSAtrak")
        Next
        For Each strName In {Unique("After the visit"), Unique("Helpdesk rating")}
            ' The designer page is fetched first, and that response is what the first Submit posts
            ' back from.
            Dim edit = s.Get("manage-survey.aspx")
            Assert.True(edit.Status = 200, edit.Body)
            edit = Submit(s, edit, New Dictionary(Of String, String) From {{"txtName", strName}, {"txtHeaderTemplate", "<p>Thank you.</p>"}, {"chkPublish", "on"}})
            Assert.True(edit.Status = 200, edit.Body)
            ' The new form is found in tbl_VSCTForms by its unique name. Its ID must match
            ' hdnFormID on the returned page, so later posts and service calls reach the same
            ' survey.
            Dim intFormID = CInt(BelroLorFixture.Scalar("SELECT FormID FROM tbl_VSCTForms WHERE FormName = @p0", strName))
            Assert.Equal(intFormID.ToString, Field(edit, "hdnFormID"))
            ' hdnCancelQ is 1 and a question text is set. Response type 4 reads its choices from
            ' txtChoices4 as one choice per line, so "Good" and "Poor" are sent split by a line
            ' feed.
            edit = Submit(s, edit, New Dictionary(Of String, String) From {{"hdnCancelQ", "1"}, {"txtQuestion", "How was it?"}, {"selResponseType", "4"}, {"txtChoices4", "Good" & vbLf & "Poor"}, {"radChoice", "radRadio"}})
            edit = Submit(s, edit, New Dictionary(Of String, String) From {{"hdnCancelQ", "1"}, {"txtQuestion", "Comments"}, {"selResponseType", "2"}})
            ' IDs are taken from the CmdEditRecord(...) calls in the order they appear on the
            ' page. ids(0) should be the first question added and ids(1) the second.
            Dim ids = Regex.Matches(edit.Body, "CmdEditRecord\((\d+)\)").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToList
            Assert.Equal(2, ids.Count)
            ' SeqOrder lists the IDs in their new order, second question first; with IDs 41 and 42
            ' it sends "42,41". The next assert checks that the second question now has SeqOrder
            ' 1.
            Dim moved = s.Send("survey_service.asmx/ChangeQuestionOrder", New Dictionary(Of String, String) From {{"FormID", intFormID.ToString}, {"SeqOrder", ids(1) & "," & ids(0)}})
            Assert.True(moved.Status = 200, moved.Body)
            Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT SeqOrder FROM tbl_VSCTQuestions WHERE QuestionID = @p0", CInt(ids(1)))))
            ' The details for ids(0) still carry the first question's text, which shows the
            ' reorder changed only the order, not which ID holds which question.
            Assert.Contains("How was it?", s.Send("survey_service.asmx/GetQuestionDetails", New Dictionary(Of String, String) From {{"FormID", intFormID.ToString}, {"QuestionID", ids(0)}}).Body)
            Dim report = s.Send("survey_service.asmx/GenerateReport", New Dictionary(Of String, String) From {{"FormID", intFormID.ToString}, {"FormName", strName}})
            Assert.True(report.Status = 200, report.Body)
            Assert.Contains("How was it?", report.Body)
            ' A name with an ampersand must come back as &amp; inside the report's Title element,
            ' not as a raw ampersand.
            Assert.Contains("<Title>Q&amp;A", s.Send("survey_service.asmx/GenerateReport", New Dictionary(Of String, String) From {{"FormID", intFormID.ToString}, {"FormName", "Q&A " & strName}}).Body)
            Dim responses = s.Get("survey_responses.aspx?formid=" & intFormID)
            Assert.True(responses.Status = 200, responses.Body)
            Assert.Contains("No responses yet.", responses.Body)
            Dim strGuid = Guid.NewGuid.ToString
            ' A response row is written straight into the table with a fresh GUID. Finding that
            ' GUID on the reloaded page ties the match to this run only.
            BelroLorFixture.Scalar("INSERT INTO tbl_VSCTFormStatus (FormID, InstanceID, ResponseGUID, ResponseID, DateEntered, LastUpdated) VALUES (@p0, 1, @p1, 1, GETDATE(), GETDATE())", intFormID, strGuid)
            Assert.Contains(strGuid, Ok(s.Get("survey_responses.aspx?formid=" & intFormID)).Body)
            ' an empty page number posts back as page 1
            Assert.True(s.PostBack(responses, New Dictionary(Of String, String) From {{"txtPageNum", ""}}).Status = 200)
        Next
    End Sub

    ' A text question whose maximum is typed in words is saved without one (0); a choice question's layout and
    ' other text are cleared once it is added, not carried into the next question.
    <Fact>
    Public Sub Survey_TextMaximumInWords_SavedWithNone_ChoiceLayoutCleared()
        Dim s = SignedIn()
        Dim strName = Unique("Floor survey")
        ' Only a name is posted here, with no header template or publish flag.
        Dim edit = Submit(s, Open(s, "manage-survey.aspx"), New Dictionary(Of String, String) From {{"txtName", strName}})
        Dim intFormID = CInt(BelroLorFixture.Scalar("SELECT FormID FROM tbl_VSCTForms WHERE FormName = @p0", strName))
        edit = Ok(Submit(s, edit, New Dictionary(Of String, String) From {{"hdnCancelQ", "1"}, {"txtQuestion", "Which floor?"}, {"selResponseType", "4"},
            {"txtChoices4", "One" & vbLf & "Two"}, {"radChoice", "radRadio"}, {"chkOptional4", "on"}, {"txtOtherText4", "Another floor"}}))
        ' Once the choice question is added, its other-text box comes back empty.
        Assert.Equal("", Field(edit, "txtOtherText4"))
        Dim strRadio = Regex.Match(edit.Body, "<input[^>]*id=""radRadio""[^>]*>").Value
        ' This guards the next check, since an empty match would pass DoesNotContain without
        ' testing anything.
        Assert.NotEqual("", strRadio)
        Assert.DoesNotContain("checked", strRadio)
        ' "ten" is not a number, so MaxCharacters is read straight from the row and must be 0.
        Ok(Submit(s, edit, New Dictionary(Of String, String) From {{"hdnCancelQ", "1"}, {"txtQuestion", "Anything else?"}, {"selResponseType", "2"}, {"txtMaxChars2", "ten"}}))
        Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT MaxCharacters FROM tbl_VSCTQuestions WHERE FormID = @p0 AND Question = N'Anything else?'", intFormID)))
    End Sub

    ' With the responses in a survey database of their own (IxvadorSurveyDSN), the administrator's rights are still
    ' read from the application's database and the page lists that database's responses.
    <Fact>
    Public Sub SurveyResponses_InASurveyDatabaseOfTheirOwn_OpenToTheAdministrator()
        Dim s = SignedIn()
        ' Eight hex characters from a GUID keep repeated runs from clashing on the database name.
        ' The old setting is saved so Finally can put it back.
        Dim strDb = "belroLorSurveys" & Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim strOld = CStr(BelroLorFixture.Scalar("SELECT Value2 FROM tbl_ApplicationSettings WHERE Name = N'IxvadorSurveyDSN'"))
        BelroLorFixture.Scalar("CREATE DATABASE [" & strDb & "]")
        Try
            ' The connection is pointed at the new database by replacing the catalog text, which
            ' needs the fixture's string to contain "Catalog=belroLor".
            Using c As New SqlClient.SqlConnection(BelroLorFixture.ConnectionString.Replace("Catalog=belroLor", "Catalog=" & strDb))
                c.Open()
                ' The procedure takes no notice of its criteria and paging arguments. It returns
                ' every row and puts the row count in @TotalRecords.
                For Each strSQL In {"CREATE TABLE tbl_VSCTFormStatus (FormID int NULL, InstanceID int NULL, ResponseGUID uniqueidentifier NULL, ResponseID int NULL, DateEntered datetime NULL, LastUpdated datetime NULL)",
                    "CREATE PROCEDURE sp_VSCT_Get_FormResponses_By_Page @ReqCriterias nvarchar(4000) = NULL, @SortBy int = NULL, @SortOrder int = NULL, @CurrentPage int = NULL, @PageSize int = NULL, @TotalRecords int = NULL OUTPUT AS " &
                    "BEGIN SET @TotalRecords = (SELECT COUNT(*) FROM tbl_VSCTFormStatus); SELECT ResponseID, FormID, InstanceID, ResponseGUID, DateEntered, LastUpdated FROM tbl_VSCTFormStatus END"}
                    Using cmd As New SqlClient.SqlCommand(strSQL, c)
                        cmd.ExecuteNonQuery()
                    End Using
                Next
            End Using
            ' Each change to IxvadorSurveyDSN, here and in Finally, is followed by an hdnReload
            ' post on the global settings page.
            BelroLorFixture.Scalar("UPDATE tbl_ApplicationSettings SET Value2 = @p0 WHERE Name = N'IxvadorSurveyDSN'", strDb)
            Ok(Submit(s, Open(s, "manage_global_settings.aspx?typeid=1"), New Dictionary(Of String, String) From {{"hdnReload", "1"}}))
            ' The new table is empty, so the page must open for the administrator and show no
            ' responses.
            Assert.Contains("No responses yet.", Open(s, "survey_responses.aspx?formid=1").Body)
        Finally
            ' The setting is restored and reloaded before the database is dropped, so the site no
            ' longer names that database when it goes.
            BelroLorFixture.Scalar("UPDATE tbl_ApplicationSettings SET Value2 = @p0 WHERE Name = N'IxvadorSurveyDSN'", strOld)
            Submit(s, Open(s, "manage_global_settings.aspx?typeid=1"), New Dictionary(Of String, String) From {{"hdnReload", "1"}})
            BelroLorFixture.Scalar("DROP DATABASE [" & strDb & "]")
        End Try
    End Sub

End Class
