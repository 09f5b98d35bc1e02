' The rest of BrowserTests: the CRM record pages' tabs, documents, quote items and pickers in Chromium; the records
' are named after the test (_strName) and removed with what was made under them.
Imports OpenQA.Selenium

Partial Public Class BrowserTests

    ' The window a click opened besides the windows strOpen, switched to.
    Private Sub SwitchToNew(ParamArray strOpen As String())
        ' Waits until more windows are open than the handles in strOpen, then switches to the
        ' first handle not among them. strOpen must list every window open before the click: with
        ' the main and a pop-up window open, the wait ends only when a third window appears.
        WaitFor(Function() _driver.WindowHandles.Count > strOpen.Length, "a window to open")
        SwitchToOpened(_driver.WindowHandles.First(Function(h) Not strOpen.Contains(h)))
    End Sub

    ''' <summary>
    ''' Clicks the tab, looks for the text inside the tab's frame, and returns to the top document
    ''' so that the caller's next Find searches the page and not the frame.
    ''' </summary>
    Private Sub AssertTab(strTab As String, strFrame As String, strText As String)
        Find("#" & strTab).Click()
        _driver.SwitchTo().Frame(strFrame)
        ' The frame loads after the click, so its body is polled until the text appears rather
        ' than read once.
        WaitFor(Function() Find("body").Text.Contains(strText), strText & " on the tab's page")
        _driver.SwitchTo().DefaultContent()
    End Sub

    ''' <summary>
    ''' Deletes everything the CRM tests make, matched by _strName. Statements that match nothing
    ''' delete nothing, so this can run from Finally whatever point a test reached.
    ''' </summary>
    Private Sub RemoveCrmRecords()
        ' Rows keyed through a subquery on the contact or organisation are deleted before
        ' tbl_VCRMContact and tbl_VCRMOrganization, because those subqueries stop matching once
        ' the parents are gone.
        For Each strSql In {"DELETE FROM tbl_Calls WHERE LastName = @p0", "DELETE FROM tbl_VCRMCorrespondence WHERE Subject = @p0",
                            "DELETE FROM tbl_VCRMNotes WHERE Subject = @p0",
                            "DELETE FROM tbl_VCRMDocuments WHERE ContactID IN (SELECT ContactID FROM tbl_VCRMContact WHERE LastName = @p0) OR OrganizationID IN (SELECT OrganizationID FROM tbl_VCRMOrganization WHERE Name1 = @p0)",
                            "DELETE FROM tbl_VCRMQuoteItems WHERE QuoteID IN (SELECT QuoteID FROM tbl_VCRMQuotes WHERE Name = @p0)",
                            "DELETE FROM tbl_VCRMQuoteAddresses WHERE QuoteID IN (SELECT QuoteID FROM tbl_VCRMQuotes WHERE Name = @p0)",
                            "DELETE FROM tbl_VCRMQuoteSettings WHERE QuoteID IN (SELECT QuoteID FROM tbl_VCRMQuotes WHERE Name = @p0)", "DELETE FROM tbl_VCRMQuotes WHERE Name = @p0",
                            "DELETE FROM tbl_VCRMRecordSecurity WHERE ParentID IN (SELECT ContactID FROM tbl_VCRMContact WHERE LastName = @p0) OR ParentID IN (SELECT OrganizationID FROM tbl_VCRMOrganization WHERE Name1 = @p0)",
                            "DELETE FROM tbl_VCRMAddresses WHERE ParentID IN (SELECT ContactID FROM tbl_VCRMContact WHERE LastName = @p0) OR ParentID IN (SELECT OrganizationID FROM tbl_VCRMOrganization WHERE Name1 = @p0)",
                            "DELETE FROM tbl_VCRMContactOrganization WHERE ContactID IN (SELECT ContactID FROM tbl_VCRMContact WHERE LastName = @p0)",
                            "DELETE FROM tbl_VCRMContact WHERE LastName = @p0", "DELETE FROM tbl_VCRMOrganization WHERE Name1 = @p0", "DELETE FROM tbl_VCRMSecurityProfiles WHERE ProfileName = @p0"}
            ' Each statement takes _strName as @p0, the only parameter every statement uses.
            BelroLorFixture.Scalar(strSql, _strName)
        Next
    End Sub

    <Fact>
    Public Sub Crm_TabsOfAnOrganisationAndItsContact_ShowTheirRecords()
        SignInTyped()
        ' The Finally cleanup runs even when an assertion fails part way, so the next run starts
        ' without this run's records.
        Try
            ' An organisation made on its page, and a contact of it made from its Contacts tab's New (a window of its own).
            Go("ManageOrganization.aspx")
            Type("txtOrganization", _strName)
            Post(Sub() Find("#btnApply").Click())
            ' The organisation's ID is only in the hidden field once Apply has saved it; the
            ' inserts below use it as a Guid.
            Dim strOrgID = Value("hdnOrganizationID")
            Dim strMain = _driver.CurrentWindowHandle
            Find("#tabs1_2").Click()
            _driver.SwitchTo().Frame("fraContacts")
            ' New is inside the Contacts tab's frame and opens a window of its own, so the test
            ' leaves the frame before switching windows.
            Find("input[value='New']").Click()
            _driver.SwitchTo().DefaultContent()
            ' Only the main window was open before New, so the contact's window is the one new
            ' handle.
            SwitchToNew(strMain)
            Type("txtFirstName", "Cora")
            Type("txtLastName", _strName)
            Post(Sub() Find("input[value='Save']").Click())
            Dim strContactID = Value("hdnContactID")

            ' The contact's correspondence and calls, the organisation's further address, note and document.
            BelroLorFixture.Scalar("INSERT INTO tbl_VCRMCorrespondence (CorrespondenceID, ContactID, Subject, ActionID, DateEntered, PerformedOn, SendMail, IsUnread, Flag) " &
                "VALUES (NEWID(), @p0, @p1, 1, GETDATE(), GETDATE(), 0, 0, 0)", New Guid(strContactID), _strName)
            ' The next CallID is computed in the same statement as MAX + 1: with 41 as the highest
            ' it is 42, and an empty table gives 1.
            BelroLorFixture.Scalar("INSERT INTO tbl_Calls (CallID, Subject, CallStatusID, QueueID, GroupID, UserID, PriorityID, ContactIDGUID, FirstName, LastName, DateEntered, DueDate) " &
                "SELECT ISNULL(MAX(CallID), 0) + 1, N'Printer jams', 1, 1, 1, 0, 2, @p0, N'Cora', @p1, GETDATE(), GETDATE() FROM tbl_Calls", strContactID, _strName)
            ' AddressNumber 2 makes this a further address of the organisation, alongside the one
            ' its page already shows.
            BelroLorFixture.Scalar("INSERT INTO tbl_VCRMAddresses (AddressID, ParentID, ParentTypeID, AddressNumber, AddressTypeID, AddressName, Address1, City) " &
                "VALUES (NEWID(), @p0, 1, 2, 1, N'Depot', N'9 Mill Lane', N'Leeds')", New Guid(strOrgID))
            BelroLorFixture.Scalar("INSERT INTO tbl_VCRMNotes (NoteID, ParentID, ParentTypeID, Subject, Body, CreatedBy, DateEntered, LastUpdated) VALUES (NEWID(), @p0, 1, @p1, N'Rang.', 1, GETDATE(), GETDATE())", New Guid(strOrgID), _strName)
            ' The document points to the organisation through OrganizationID, which
            ' RemoveCrmRecords also uses to find it.
            BelroLorFixture.Scalar("INSERT INTO tbl_VCRMDocuments (TypeID, ParentID, OrganizationID, Title, Filename, FileSize) VALUES (2, 0, @p0, @p1, N'terms.txt', 0)", New Guid(strOrgID), _strName)
            ' The contact's window was loaded before these inserts, so it is reloaded for its tabs
            ' to show them.
            _driver.Navigate().Refresh()
            ' The same tab IDs lead to different frames on the contact's page and the
            ' organisation's page: tabs1_4 is correspondence here and notes below.
            AssertTab("tabs1_4", "fraCorrespondence", _strName)
            AssertTab("tabs1_5", "fraCalls", "Printer jams")
            ' Closing the contact's window leaves the driver without a current window, so it
            ' switches back to the main one.
            _driver.Close()
            _driver.SwitchTo().Window(strMain)
            _driver.Navigate().Refresh()
            AssertTab("tabs1_2", "fraContacts", _strName)
            AssertTab("tabs1_3", "fraAddresses", "9 Mill Lane")
            AssertTab("tabs1_4", "fraNotes", _strName)
            ' The organisation's documents are in a layer of the page, not a frame, so their text
            ' is read without switching frames.
            Find("#tabs1_5").Click()
            Assert.Contains("terms.txt", Find("#Layer1_5").Text)
            NoScriptErrors()
        Finally
            RemoveCrmRecords()
        End Try
    End Sub

    <Fact>
    Public Sub Crm_DocumentsTab_AFileUploadedIntoANewFolder()
        SignInTyped()
        ' The file lives in a folder beside the browser profile, which Finally deletes as a whole.
        Dim strFile = Path.Combine(_strProfile & "-files", "march.txt")
        Directory.CreateDirectory(Path.GetDirectoryName(strFile))
        File.WriteAllText(strFile, "Invoice 42: paid")
        Try
            ' A contact made on its page; its Documents tab's New folder (a name required) in the folder's pop-up.
            Go("ManageContact.aspx")
            Type("txtFirstName", "Cora")
            Type("txtLastName", _strName)
            Post(Sub() Find("input[value='Save']").Click())
            Dim strMain = _driver.CurrentWindowHandle
            Find("#tabs1_6").Click()
            Find("#Layer1_6 input[value='New folder']").Click()
            SwitchToNew(strMain)
            ' The alert is replaced with a function that records its text, so the empty-name
            ' message can be read without a dialog blocking the driver.
            _driver.ExecuteScript("window.alert = function (t) { window.lastAlert = t; };")
            Find("#btnUpdate").Click()
            Assert.Equal("Enter a folder name.", CStr(_driver.ExecuteScript("return window.lastAlert;")))
            Type("txtFolderName", "Invoices")
            Find("#btnUpdate").Click()
            ' The pop-up closes and reloads the contact's page, which lists the folder (the contact not made again).
            WaitFor(Function() _driver.WindowHandles.Count = 1, "the folder's window to close")
            _driver.SwitchTo().Window(strMain)
            ' The pop-up reloads the contact's page, so the test waits for the folder row's Upload
            ' button rather than reading the list straight away.
            WaitFor(Function() _driver.FindElements(By.CssSelector("#gvDocuments input[value='Upload']")).Count = 1, "the folder in the list")
            ' A count of 1 shows that the reload did not save the contact a second time.
            Assert.Equal(1, Int("SELECT COUNT(*) FROM tbl_VCRMContact WHERE LastName = @p0", _strName))

            ' A file uploaded into the folder from its row, listed in it and opened from there.
            Find("#tabs1_6").Click()
            Find("#gvDocuments input[value='Upload']").Click()
            SwitchToNew(strMain)
            Type("txtTitle", "March invoice")
            ' SendKeys with a full path fills the file input without the browser's file dialog.
            Find("#txtFilename").SendKeys(strFile)
            Find("input[value='Save']").Click()
            WaitFor(Function() _driver.WindowHandles.Count = 1, "the upload's window to close")
            _driver.SwitchTo().Window(strMain)
            WaitFor(Function() _driver.FindElements(By.CssSelector("#gvDocuments input[value='Open']")).Count = 1, "the file in the list")
            Find("#tabs1_6").Click()
            ' The list's text joins the folder, the title and the file name in that order.
            Assert.Contains("Invoices March invoice march.txt", Find("#gvDocuments").Text)
            Find("#gvDocuments input[value='Open']").Click()
            SwitchToNew(strMain)
            ' Open shows the file's content in a window of its own, which must equal exactly what
            ' was written above.
            WaitFor(Function() Find("body").Text = "Invoice 42: paid", "the file")
            NoScriptErrors()
        Finally
            RemoveCrmRecords()
            ' Removed after the records, recursively, so the file goes with its folder.
            Directory.Delete(Path.GetDirectoryName(strFile), True)
        End Try
    End Sub

    ' The items frame's Add or Edit (a row chosen first) in ManageItemCatalog's pop-up, which reloads the frame; the quote's
    ' total follows.
    Private Sub QuoteItem(strButton As String, strCode As String, strQuantity As String, strCost As String, strTotal As String)
        ' The pop-up is found relative to the main window's handle. The items list is the page's
        ' first frame (index 0).
        Dim strMain = _driver.CurrentWindowHandle
        _driver.SwitchTo().Frame(0)
        ' Edit needs a chosen row; the first item row is chosen, so the edit applies to whichever
        ' item is listed first.
        If strButton = "Edit item" Then Find("#gvQuoteItems tr[onclick] td:nth-child(2)").Click()
        Find("input[value='" & strButton & "']").Click()
        _driver.SwitchTo().DefaultContent()
        SwitchToNew(strMain)
        Type("txtCode", strCode)
        Type("txtQuantity", strQuantity)
        Type("txtUnitCost", strCost)
        Find("#btnUpdate").Click()
        WaitFor(Function() _driver.WindowHandles.Count = 1, "the item's window to close")
        _driver.SwitchTo().Window(strMain)
        ' The total is compared as the page's text with two decimals, polled until the reloaded
        ' frame has updated it.
        WaitFor(Function() Value("txtTotal") = strTotal, "the total " & strTotal)
    End Sub

    <Fact>
    Public Sub Crm_QuoteItems_AddedAndEdited_TheTotalFollows()
        SignInTyped()
        Try
            ' The contact is inserted directly; its ID is read back as a 36-character string to
            ' put in the quote page's query string.
            BelroLorFixture.Scalar("INSERT INTO tbl_VCRMContact (ContactID, CreatedBy, FirstName, LastName, IsDisabled, ToBeDeleted) VALUES (NEWID(), 1, N'Cora', @p0, 0, 0)", _strName)
            Go("QuoteInterface.aspx?QuoteID=0&ContactIDGUID=" & CStr(BelroLorFixture.Scalar("SELECT CONVERT(nvarchar(36), ContactID) FROM tbl_VCRMContact WHERE LastName = @p0", _strName)))
            Type("txtName", _strName)
            Post(Sub() Find("input[value='Save']").Click())
            ' Totals traced: 2 × 10 = 20.00; adding 1 × 5 gives 25.00; editing A1 to 3 × 10 gives
            ' 30 + 5 = 35.00.
            QuoteItem("Add item", "A1", "2", "10", "20.00")
            QuoteItem("Add item", "B2", "1", "5", "25.00")
            QuoteItem("Edit item", "A1", "3", "10", "35.00")
            ' Two items, not three: the edit changed A1's row rather than adding one.
            Assert.Equal(2, Int("SELECT COUNT(*) FROM tbl_VCRMQuoteItems i JOIN tbl_VCRMQuotes q ON q.QuoteID = i.QuoteID WHERE q.Name = @p0", _strName))
            Assert.Equal(35, Int("SELECT QuoteTotal FROM tbl_VCRMQuotes WHERE Name = @p0", _strName))
            NoScriptErrors()
        Finally
            RemoveCrmRecords()
        End Try
    End Sub

    <Fact>
    Public Sub Crm_Pickers_OwnerGroupsOfAnOrganisation_AFurtherOrganisationOfAContact()
        SignInTyped()
        Try
            ' The organisation's owner groups chosen in crm_security_groups, a second group added, and saved.
            BelroLorFixture.Scalar("INSERT INTO tbl_VCRMSecurityProfiles (ProfileName, CanViewRecords, CanEditRecords) VALUES (@p0, 1, 1)", _strName)
            Go("ManageOrganization.aspx")
            Type("txtOrganization", _strName)
            Post(Sub() Find("#btnApply").Click())
            Dim strMain = _driver.CurrentWindowHandle
            Find("input[value='...']").Click()
            SwitchToNew(strMain)
            ' Find clicks the first available profile; > moves it into the chosen list before OK.
            Find("#lstAvailableProfiles option").Click()
            Find("input[value='>']").Click()
            Find("#btnOK").Click()
            _driver.SwitchTo().Window(strMain)
            Post(Sub() Find("#btnApply").Click())
            ' Two security rows for the organisation: the group it already had plus the profile
            ' added here.
            Assert.Equal(2, Int("SELECT COUNT(*) FROM tbl_VCRMRecordSecurity WHERE ParentTypeID = 1 AND ParentID = (SELECT OrganizationID FROM tbl_VCRMOrganization WHERE Name1 = @p0)", _strName))

            ' A contact's further organisation (ManageContactOrganization), that organisation chosen in OrganizationSelection.
            Go("ManageContact.aspx")
            Type("txtFirstName", "Cora")
            Type("txtLastName", _strName)
            Post(Sub() Find("input[value='Save']").Click())
            strMain = _driver.CurrentWindowHandle
            Find("input[value='Further organisation']").Click()
            SwitchToNew(strMain)
            ' The pop-up's handle is kept so that the selection window opened from it can be told
            ' apart and returned from.
            Dim strOrganisation = _driver.CurrentWindowHandle
            Find("#btnSelectOrganization").Click()
            ' Two windows were open before the click, so SwitchToNew waits for a third.
            SwitchToNew(strMain, strOrganisation)
            Type("txtName", _strName)
            ' The GUID is lowercased to match the option's value as the list writes it.
            Find("#selOrganizations option[value='" & CStr(BelroLorFixture.Scalar("SELECT CONVERT(nvarchar(36), OrganizationID) FROM tbl_VCRMOrganization WHERE Name1 = @p0", _strName)).ToLower & "']").Click()
            Find("#btnOK").Click()
            _driver.SwitchTo().Window(strOrganisation)
            Type("txtJobTitle", "Adviser")
            Find("[onclick='CmdSave(2);']").Click()
            WaitFor(Function() _driver.WindowHandles.Count = 1, "the further organisation's window to close")
            ' The contact and the organisation both carry _strName, and OrganizationNumber 2 picks
            ' the further organisation rather than the contact's first one.
            Assert.Equal("Adviser", CStr(BelroLorFixture.Scalar("SELECT co.JobTitle FROM tbl_VCRMContactOrganization co JOIN tbl_VCRMContact c ON c.ContactID = co.ContactID " &
                "JOIN tbl_VCRMOrganization o ON o.OrganizationID = co.OrganizationID WHERE c.LastName = @p0 AND o.Name1 = @p0 AND co.OrganizationNumber = 2", _strName)))
            _driver.SwitchTo().Window(strMain)
            NoScriptErrors()
        Finally
            RemoveCrmRecords()
        End Try
    End Sub
End Class
