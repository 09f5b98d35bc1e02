' The rest of BrowserTests: the task and record template pages' scripts, the phone dialler and a contact's custom tab, in Chromium.
Imports OpenQA.Selenium

Partial Public Class BrowserTests

    Private Sub SignInTyped()
        Go("default.aspx")
        Dim strSrc = Find("img.captcha").GetAttribute("src")
        Type("txtUsername", "admin")
        Type("txtPassword", "admin")
        Type("txtVerifyCode", CaptchaReader.Read(Convert.FromBase64String(strSrc.Substring(strSrc.IndexOf(","c) + 1))))
        Post(Sub() Find("#btnSubmit").Click())
        Assert.Contains("/License.aspx?error=1", _driver.Url)
    End Sub

    <Fact>
    Public Sub Templates_FillTheCallForm_AndATaskUpdateIsSentFromItsWindow()
        SignInTyped()
        ' A new call from a template (?reqtemplateid): its subject, text and requester filled by calltemplate.asmx.
        BelroLorFixture.Scalar("INSERT INTO tbl_CallTemplates (TemplateName, Subject, Description, QueueID, PriorityID, FirstName) VALUES (@p0, N'Scanner fault', N'Scanner shows E3.', 1, 2, N'Ann')", _strName)
        Go("manage_call_rich.aspx?reqtemplateid=" & Int("SELECT TemplateID FROM tbl_CallTemplates WHERE TemplateName = @p0", _strName))
        WaitFor(Function() Value("txtProblem") = "Scanner fault", "the template's subject")
        Assert.Equal("Scanner shows E3.", Value("edtDetails"))
        Assert.Equal("Ann", Value("txtFirstName"))
        NoScriptErrors()

        ' A task on a call, its update sent from its own window: the window closes, the comment is in the task's history.
        Dim intTaskID = 800000 + New Random().Next(99999)
        BelroLorFixture.Scalar("INSERT INTO tbl_Calls (CallID, Subject, QueueID, CallStatusID) VALUES (@p0, N'Scanner', 1, 1)", intTaskID)
        BelroLorFixture.Scalar("INSERT INTO tbl_Actions (TaskID, RecordID, RecordTypeID, ActionTitle, ActionStatusID, DateEntered) VALUES (@p0, @p0, 1, N'Clean scanner', 1, GETDATE())", intTaskID)
        Dim strMain = _driver.CurrentWindowHandle
        _driver.ExecuteScript("window.open('update_action_rich.aspx?taskid=" & intTaskID & "', 'upd');")
        WaitFor(Function() _driver.WindowHandles.Count = 2, "the update window")
        SwitchToOpened(_driver.WindowHandles.First(Function(h) h <> strMain))
        Assert.Equal("RE: Clean scanner", Value("txtSubject"))
        Type("edtUpdate", "Glass cleaned.")
        Find("#btnSubmit").Click()
        WaitFor(Function() _driver.WindowHandles.Count = 1, "the update window to close")
        _driver.SwitchTo().Window(strMain)
        Assert.Equal(1, Int("SELECT COUNT(*) FROM tbl_ActionAudit WHERE TaskID = @p0 AND ActionID = 84 AND Notes = @p1", intTaskID, "Glass cleaned."))
        NoScriptErrors()
    End Sub
    ' Click to dial: with 3CX integration off (web.config) the dialler says so; on, the web server sends the
    ' make-call request of the user's extension (the txt3CX fields of the contact under the user's e-mail) to the
    ' 3CX server web.config names, here a listener on this machine; a number without digits is refused.
    <Fact>
    Public Sub PhoneDialer_SendsTheDialRequestToThe3CXServerOfTheSettings()
        SignInTyped()
        Go("phone_dialer.aspx?telephone=0891234567")
        Assert.Equal("3CX Integration is not enabled.", Find("#lblMessage").Text)

        Dim intTabID = 900000 + New Random().Next(99999)
        Dim gContact = Guid.NewGuid
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Try
            BelroLorFixture.Scalar("INSERT INTO tbl_CustomControls (ParentTypeID, TabID, TabName, Status) VALUES (2, @p0, N'3CX', 1)", intTabID)
            BelroLorFixture.Scalar("INSERT INTO tbl_CustomControlFields (ParentTypeID, CustomTabID, FieldName) VALUES (2, @p0, N'txt3CXExtension'), (2, @p0, N'txt3CXPassword')", intTabID)
            BelroLorFixture.Scalar("INSERT INTO tbl_VCRMAddresses (AddressID, ParentID, ParentTypeID, AddressNumber, EmailAddress1) SELECT NEWID(), @p0, 2, 1, Email FROM tbl_Users WHERE UserID = @p1", gContact, _intAdminID)
            BelroLorFixture.Scalar("INSERT INTO tbl_CustomControlData (ParentID, ParentTypeID, CustomTabID, CustomFieldID, CustomData) SELECT @p0, 2, @p1, FieldID, CASE FieldName WHEN N'txt3CXExtension' THEN N'101' ELSE N'4321' END FROM tbl_CustomControlFields WHERE CustomTabID = @p1", gContact, intTabID)
            Restart009("Enable3CXIntegration=true;ServerPort3CX=" & CType(listener.LocalEndpoint, Net.IPEndPoint).Port)
            _driver.Manage().Cookies.DeleteAllCookies()
            SignInTyped()
            ' The 3CX server: answers the one request it gets (the page waits for it) and keeps its request line.
            Dim request = Task.Run(Function()
                                       Using client = listener.AcceptTcpClient(), reader As New StreamReader(client.GetStream())
                                           Dim strLine = reader.ReadLine()
                                           Dim reply = Text.Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf & "Content-Length: 0" & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                                           client.GetStream().Write(reply, 0, reply.Length)
                                           Return strLine
                                       End Using
                                   End Function)
            Go("phone_dialer.aspx?telephone=" & Uri.EscapeDataString("(08) 9123 4567"))
            Assert.Equal("Dialing (08) 9123 4567...", Find("#lblMessage").Text)
            Assert.True(request.Wait(30000), "no dial request came")
            Assert.Equal("GET /ivr/PbxAPI.aspx?func=make_call&from=101&to=90891234567&pin=4321 HTTP/1.1", request.Result)
            Go("phone_dialer.aspx?telephone=abc")
            Assert.Equal("Invalid telephone number to dial. Please check the number and try again.", Find("#lblMessage").Text)
            NoScriptErrors()
        Finally
            listener.Stop()
            Restart009("")
            BelroLorFixture.Scalar("DELETE FROM tbl_CustomControlData WHERE CustomTabID = @p0", intTabID)
            BelroLorFixture.Scalar("DELETE FROM tbl_CustomControlFields WHERE CustomTabID = @p0", intTabID)
            BelroLorFixture.Scalar("DELETE FROM tbl_CustomControls WHERE TabID = @p0", intTabID)
            BelroLorFixture.Scalar("DELETE FROM tbl_VCRMAddresses WHERE ParentID = @p0", gContact)
        End Try
    End Sub

    ' A contact with a custom tab of CustomContact1 (its fields added by strFields, given the tab's id and the name),
    ' custom controls on and reloaded, signed in; body runs on the contact's id, then all of it is removed again.
    Private Sub WithContactCustomTab(strFields As String, body As Action(Of Guid))
        Dim intTabID = 900000 + New Random().Next(99999)
        Dim gContact = Guid.NewGuid
        Dim strOld = CStr(BelroLorFixture.Scalar("SELECT Value1 FROM tbl_ApplicationSettings WHERE Name = N'EnableCustomControls'"))
        Try
            BelroLorFixture.Scalar("INSERT INTO tbl_CustomControls (ControlPath, ParentTypeID, Status, TabID, TabName) VALUES (N'~/Controls/CustomControls/CustomContact1.ascx', 2, 1, @p0, @p1)", intTabID, _strName)
            BelroLorFixture.Scalar(strFields, intTabID, _strName)
            BelroLorFixture.Scalar("INSERT INTO tbl_VCRMContact (ContactID, CreatedBy, FirstName, LastName, IsDisabled, ToBeDeleted) VALUES (@p0, @p1, N'Cora', @p2, 0, 0)", gContact, _intAdminID, _strName)
            BelroLorFixture.Scalar("INSERT INTO tbl_VCRMRecordSecurity (ParentTypeID, ParentID, SecProfileID) VALUES (2, @p0, 1)", gContact)
            BelroLorFixture.Scalar("UPDATE tbl_ApplicationSettings SET Value1 = N'1' WHERE Name = N'EnableCustomControls'")
            SignInTyped()
            Go("sysinfo.aspx")
            Post(Sub() Find("a[href='javascript:cmdReload(1);']").Click())
            body(gContact)
        Finally
            For Each strSql In {"DELETE FROM tbl_CustomControlData WHERE ParentID = @p1", "DELETE FROM tbl_CustomControlFields WHERE CustomTabID = @p0", "DELETE FROM tbl_CustomControls WHERE TabID = @p0",
                                "DELETE FROM tbl_VCRMRecordSecurity WHERE ParentID = @p1", "DELETE FROM tbl_VCRMContact WHERE ContactID = @p1"}
                BelroLorFixture.Scalar(strSql, intTabID, gContact)
            Next
            BelroLorFixture.Scalar("UPDATE tbl_ApplicationSettings SET Value1 = @p0 WHERE Name = N'EnableCustomControls'", If(strOld, "0"))
            Go("sysinfo.aspx")
            Post(Sub() Find("a[href='javascript:cmdReload(1);']").Click())
        End Try
    End Sub

    ' A contact's custom tab (007's CustomContact1 on ManageContact): the page opens on its Details tab, the custom
    ' tab's fields hidden until its tab is chosen.
    <Fact>
    Public Sub ContactsCustomTab_HiddenUntilItsTabIsChosen()
        WithContactCustomTab("INSERT INTO tbl_CustomControlFields (ControlID, ParentTypeID, CustomTabID, FieldType, FieldName, FieldLabel, FieldSeqOrder, FieldStatus) " &
                "SELECT ControlID, 2, @p0, 1, @p1, N'Licence no.', 1, 1 FROM tbl_CustomControls WHERE TabID = @p0",
            Sub(gContact)
                Go("ManageContact.aspx?ContactID=" & gContact.ToString)
                Assert.True(Find("#txtFirstName").Displayed)
                Assert.False(Find("input[id$='txt" & _strName & "']").Displayed)
                Find("td[title='" & _strName & "']").Click()
                Assert.True(Find("input[id$='txt" & _strName & "']").Displayed)
                Assert.False(Find("#txtFirstName").Displayed)
                NoScriptErrors()
            End Sub)
    End Sub

    ' A check-box field of a contact's custom tab (typed choices "Email;Phone"): its ticked choice is saved with the
    ' text field and shown ticked when the contact is opened again; unticked and saved, no box is ticked.
    <Fact>
    Public Sub ContactsCustomTab_CheckBoxChoice_SavedAndUnticked()
        CheckBoxFieldSavedAndUnticked("N'Email;Phone', N'', N'', N''", "chkVia" & _strName & "_Phone", "chkVia" & _strName & "_Email")
    End Sub

    ' Two check-box fields of a contact's custom tab with the same typed choices: each box is its own, its label ticks
    ' it, and the choice ticked in the one field is saved to that field alone.
    <Fact>
    Public Sub ContactsCustomTab_TwoCheckBoxFieldsWithTheSameChoices_KeepTheirOwnTicks()
        WithContactCustomTab("INSERT INTO tbl_CustomControlFields (ControlID, ParentTypeID, CustomTabID, FieldType, FieldName, FieldLabel, FieldSeqOrder, FieldStatus, TableLookup, FieldChoices, LookupTable, LookupFieldID, LookupFieldName) " &
                "SELECT ControlID, 2, @p0, 5, N'Via' + @p1, N'Contact by', 1, 1, 1, N'Email;Phone', N'', N'', N'' FROM tbl_CustomControls WHERE TabID = @p0 UNION ALL " &
                "SELECT ControlID, 2, @p0, 5, N'Bill' + @p1, N'Bill by', 2, 1, 1, N'Email;Phone', N'', N'', N'' FROM tbl_CustomControls WHERE TabID = @p0",
            Sub(gContact)
                Dim openTab = Sub()
                                  Go("ManageContact.aspx?ContactID=" & gContact.ToString)
                                  Find("td[title='" & _strName & "']").Click()
                              End Sub
                openTab()
                Find("label[for$='chkVia" & _strName & "_Phone']").Click()
                Post(Sub() Find("input[value='Save']").Click())
                openTab()
                Assert.True(Find("input[id$='chkVia" & _strName & "_Phone']").Selected)
                Assert.False(Find("input[id$='chkBill" & _strName & "_Phone']").Selected)
                NoScriptErrors()
            End Sub)
    End Sub

    ' The same with the field's choices from the list tbl_Urgency (a box per urgency, its value the row's id).
    <Fact>
    Public Sub ContactsCustomTab_LookupCheckBox_SavedAndUnticked()
        Dim urgencyBox = Function(strUrgency As String) "chktbl_Urgency_" & BelroLorFixture.Scalar("SELECT UrgencyID FROM tbl_Urgency WHERE Urgency = @p0", strUrgency).ToString
        CheckBoxFieldSavedAndUnticked("N'', N'tbl_Urgency', N'UrgencyID', N'Urgency'", urgencyBox("Medium"), urgencyBox("Low"))
    End Sub

    ' A contact tab with a text field and a check-box field (strChoices: its FieldChoices, LookupTable, LookupFieldID and
    ' LookupFieldName): the box strTicked, ticked and saved, is ticked again with the text kept, strOther not; unticked
    ' and saved, neither is.
    Private Sub CheckBoxFieldSavedAndUnticked(strChoices As String, strTicked As String, strOther As String)
        WithContactCustomTab("INSERT INTO tbl_CustomControlFields (ControlID, ParentTypeID, CustomTabID, FieldType, FieldName, FieldLabel, FieldSeqOrder, FieldStatus, TableLookup, FieldChoices, LookupTable, LookupFieldID, LookupFieldName) " &
                "SELECT ControlID, 2, @p0, 1, @p1, N'Licence no.', 1, 1, 0, N'', N'', N'', N'' FROM tbl_CustomControls WHERE TabID = @p0 UNION ALL " &
                "SELECT ControlID, 2, @p0, 5, N'Via' + @p1, N'Contact by', 2, 1, 1, " & strChoices & " FROM tbl_CustomControls WHERE TabID = @p0",
            Sub(gContact)
                Dim openTab = Sub()
                                  Go("ManageContact.aspx?ContactID=" & gContact.ToString)
                                  Find("td[title='" & _strName & "']").Click()
                              End Sub
                openTab()
                Find("input[id$='txt" & _strName & "']").SendKeys("L-123")
                Find("input[id$='" & strTicked & "']").Click()
                Post(Sub() Find("input[value='Save']").Click())
                openTab()
                Assert.True(Find("input[id$='" & strTicked & "']").Selected)
                Assert.False(Find("input[id$='" & strOther & "']").Selected)
                Assert.Equal("L-123", Find("input[id$='txt" & _strName & "']").GetAttribute("value"))
                Find("input[id$='" & strTicked & "']").Click()
                Post(Sub() Find("input[value='Save']").Click())
                openTab()
                Assert.False(Find("input[id$='" & strTicked & "']").Selected)
                Assert.False(Find("input[id$='" & strOther & "']").Selected)
                NoScriptErrors()
            End Sub)
    End Sub

    ' 009 started again on its port, its web.config's appSettings given in strSettings (web-start.sh's BELROLOR_APPSETTINGS).
    Private Shared Sub Restart009(strSettings As String)
        Dim psi As New ProcessStartInfo("bash", """" & Path.Combine(BelroLorFixture.Root, "scripts", "web-start.sh") & """ 009 " & BelroLorFixture.Port) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        psi.EnvironmentVariables("BELROLOR_APPSETTINGS") = strSettings
        Using p = Process.Start(psi)
            Dim strOutput = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Assert.True(p.ExitCode = 0, strOutput)
        End Using
    End Sub
End Class
