' Watchers, SLAs, record and update templates.
Imports System.Text.RegularExpressions

''' <summary>
''' Shares the "belrolor" fixture and collection with the other admin test classes.
''' </summary>
<Collection("belrolor")>
Public Class NotificationsTests
    Implements IDisposable
    ''' <summary>
    ''' Per-test prefix, "n" plus ten GUID hex digits, put at the start of every email address, SLA,
    ''' company and template name the tests create.
    ''' </summary>
    Private ReadOnly _strName As String = "n" & Guid.NewGuid.ToString("N").Substring(0, 10)

    Public Sub New(fx As BelroLorFixture)
        Assert.True(fx.StartError Is Nothing, fx.StartError)
    End Sub

    ''' <summary>
    ''' SLA mapping rows are removed by either column. The "Other" rows of the SLA tests are caught
    ''' only by their prefixed SLA, and the row Sla_Added creates has company "&lt;Unassigned&gt;",
    ''' so it too is caught only by its SLA. Rows made with a fixed ID (system actions, service
    ''' icons) are removed by their own tests' Finally blocks instead.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        BelroLorFixture.Scalar("DELETE FROM tbl_QueueWatchers WHERE Email LIKE @p0", _strName & "%")
        BelroLorFixture.Scalar("DELETE FROM tbl_QueueGroupWatchers WHERE Email LIKE @p0", _strName & "%")
        BelroLorFixture.Scalar("DELETE FROM tbl_SLAMapping WHERE SLA LIKE @p0", _strName & "%")
        BelroLorFixture.Scalar("DELETE FROM tbl_SLAMapping WHERE Company LIKE @p0", _strName & "%")
        BelroLorFixture.Scalar("DELETE FROM tbl_CallTemplates WHERE TemplateName LIKE @p0", _strName & "%")
        BelroLorFixture.Scalar("DELETE FROM tbl_CallUpdateTemplates WHERE TemplateName LIKE @p0", _strName & "%")
    End Sub

    <Fact>
    Public Sub QueueWatcher_AddedListedRemoved()
        ' The address starts with the prefix, so Dispose's LIKE catches it.
        Dim strEmail = _strName & "@example.com"
        Dim s = SignedIn()
        Dim r = Open(s, "watchers.aspx?watchertype=1&queueid=1")
        Assert.Contains("Watchers", r.Body)
        ' Posting an address to the watchers page of queue 1 adds it as a watcher of that queue.
        r = Ok(Submit(s, r, New Dictionary(Of String, String) From {{"txtEmailAddress", strEmail}}))
        Assert.Equal(1, Int("SELECT COUNT(*) FROM tbl_QueueWatchers WHERE QueueID = 1 AND Email = @p0", strEmail))
        ' the same address again stays one watcher
        Submit(s, r, New Dictionary(Of String, String) From {{"txtEmailAddress", strEmail}})
        ' The second post of the same address must not add a row.
        Assert.Equal(1, Int("SELECT COUNT(*) FROM tbl_QueueWatchers WHERE QueueID = 1 AND Email = @p0", strEmail))

        Dim list = Open(s, "watcherlist.aspx?watchertype=1&queueid=1")
        Assert.Contains(strEmail, list.Body)
        ' The list removes a watcher when its address is posted as "email".
        Ok(Submit(s, list, New Dictionary(Of String, String) From {{"email", strEmail}}))
        Assert.Equal(0, Int("SELECT COUNT(*) FROM tbl_QueueWatchers WHERE QueueID = 1 AND Email = @p0", strEmail))
    End Sub

    <Fact>
    Public Sub SkillGroupWatcher_Added()
        Dim strEmail = _strName & ".group@example.com"
        Dim s = SignedIn()
        ' watchertype=2 with a groupid stores the watcher in tbl_QueueGroupWatchers for that queue
        ' and group.
        Dim r = Open(s, "watchers.aspx?watchertype=2&queueid=1&groupid=1")
        Ok(Submit(s, r, New Dictionary(Of String, String) From {{"txtEmailAddress", strEmail}}))
        Assert.Equal(1, Int("SELECT COUNT(*) FROM tbl_QueueGroupWatchers WHERE QueueID = 1 AND GroupID = 1 AND Email = @p0", strEmail))
    End Sub

    <Fact>
    Public Sub Sla_Added()
        Dim s = SignedIn()
        Dim r = Open(s, "sla.aspx")
        ' The saved reply must start with a script that reaches window.close() before any other
        ' tag; [^<]* forbids a tag in between.
        Dim saved = Ok(Submit(s, r, New Dictionary(Of String, String) From {{"txtSLA", _strName & " Gold"}}))
        Assert.Matches("^<script>[^<]*window\.close\(\);", saved.Body)
        ' An SLA added on this page is mapped to the company "<Unassigned>".
        Assert.Equal("<Unassigned>", Str("SELECT Company FROM tbl_SLAMapping WHERE SLA = @p0", _strName & " Gold"))
    End Sub

    <Fact>
    Public Sub CallTemplate_ListedAndRemoved()
        ' A template row with only a name and a time, enough for it to be listed.
        BelroLorFixture.Scalar("INSERT INTO tbl_CallTemplates (TemplateName, LastUpdated) VALUES (@p0, GETDATE())", _strName & " Password reset")
        Dim intID = Int("SELECT TemplateID FROM tbl_CallTemplates WHERE TemplateName = @p0", _strName & " Password reset")
        Dim s = SignedIn()
        ' the frame opens the list of every template (of any first letter) and offers the letters
        Dim main = Open(s, "templatemain.aspx?recordtypeid=1")
        Assert.Contains("cmdAlpha(", main.Body)
        ' The list's URL is read from the frmList iframe's src and HTML-decoded, so &amp; becomes
        ' & before it is requested.
        Dim r = Open(s, Net.WebUtility.HtmlDecode(Regex.Match(main.Body, "<iframe name=""frmList""[^>]*src=""([^""]*)""").Groups(1).Value))
        Assert.Contains("cmdSelect(this, '" & intID.ToString & "', '" & _strName & " Password reset');", Net.WebUtility.HtmlDecode(r.Body))
        ' a record type the list does not know shows the call templates
        Assert.Contains(_strName & " Password reset", Open(s, "template-list.aspx?recordtypeid=0&alpha=27").Body)
        ' Removal is a GET on the list with del=1 and the template's ID.
        Open(s, "template-list.aspx?recordtypeid=1&alpha=27&del=1&templateid=" & intID.ToString)
        Assert.Equal(0, Int("SELECT COUNT(*) FROM tbl_CallTemplates WHERE TemplateID = @p0", intID))
    End Sub

    <Fact>
    Public Sub UpdateTemplate_ListedByLetterAndRemoved()
        ' An update template whose name begins with the prefix's letter, n.
        BelroLorFixture.Scalar("INSERT INTO tbl_CallUpdateTemplates (TemplateName, LastUpdated) VALUES (@p0, GETDATE())", _strName & " Closing note")
        Dim intID = Int("SELECT TemplateID FROM tbl_CallUpdateTemplates WHERE TemplateName = @p0", _strName & " Closing note")
        Dim s = SignedIn()
        Assert.Contains("updatetemplate_list.aspx", Open(s, "updatetemplatemain.aspx").Body)
        ' the letter N lists it; A does not
        Assert.Contains(_strName & " Closing note", Open(s, "updatetemplate_list.aspx?alpha=14").Body)
        Assert.DoesNotContain(_strName & " Closing note", Open(s, "updatetemplate_list.aspx?alpha=1").Body)
        ' Removal goes through the list of the same letter with del=1.
        Open(s, "updatetemplate_list.aspx?alpha=14&del=1&templateid=" & intID.ToString)
        Assert.Equal(0, Int("SELECT COUNT(*) FROM tbl_CallUpdateTemplates WHERE TemplateID = @p0", intID))
    End Sub
    <Fact>
    Public Sub WatcherTriggers_Saved()
        ' two system actions of this test's own (the data script has none)
        BelroLorFixture.Scalar("INSERT INTO tbl_SystemActions (ActionID, ActionName, Watchers) VALUES (9901, @p0, 0)", _strName & " a")
        ' Fixed IDs 9901 and 9902, one not notifying and one notifying, so the Finally can delete
        ' them by ID; rows with these IDs must not already exist.
        BelroLorFixture.Scalar("INSERT INTO tbl_SystemActions (ActionID, ActionName, Watchers) VALUES (9902, @p0, 1)", _strName & " b")
        ' The Finally removes both actions even on failure; Dispose does not touch
        ' tbl_SystemActions.
        Try
            Dim s = SignedIn()
            Dim r = Open(s, "watcher.triggers.aspx")
            ' Maps each action ID to its checkbox's generated name, found in the row whose first
            ' cell is 9901 or 9902. Singleline lets .*? cross lines, and the optional "checked" is
            ' matched but not captured. ToDictionary throws if an ID appears twice.
            Dim boxes = Regex.Matches(r.Body, "<tr>\s*<td>(990[12])</td>.*?name=""([^""]*chkWatcher)""(?:[^>]*checked)?", RegexOptions.Singleline).Cast(Of Match).ToDictionary(Function(m) m.Groups(1).Value, Function(m) m.Groups(2).Value)
            ' Both rows were found, so the lookups by ID below cannot miss.
            Assert.Equal(2, boxes.Count)
            ' the first now notifies, the second no more
            Dim fields As New Dictionary(Of String, String) From {{boxes("9901"), "on"}, {boxes("9902"), Nothing}}
            ' 9901 is posted as "on" and 9902 as Nothing, the reverse of their starting Watchers
            ' values.
            Ok(Submit(s, r, fields))
            Assert.Equal(1, Int("SELECT Watchers FROM tbl_SystemActions WHERE ActionID = 9901"))
            Assert.Equal(0, Int("SELECT Watchers FROM tbl_SystemActions WHERE ActionID = 9902"))
        Finally
            ' Deletes both actions by their fixed IDs.
            BelroLorFixture.Scalar("DELETE FROM tbl_SystemActions WHERE ActionID IN (9901, 9902)")
        End Try
    End Sub
    <Fact>
    Public Sub SlaSearch_FoundWithTheSlasOnOffer()
        ' The test's company at site HQ with Gold, and a second company with Silver; Silver is
        ' thus an SLA in use that the row's list should offer.
        BelroLorFixture.Scalar("INSERT INTO tbl_SLAMapping (Company, Site, CostCentre, BDivision, BDepartment, SLA) VALUES (@p0, N'HQ', N'', N'', N'', @p1)", _strName & " Ltd", _strName & " Gold")
        BelroLorFixture.Scalar("INSERT INTO tbl_SLAMapping (Company, Site, CostCentre, BDivision, BDepartment, SLA) VALUES (N'Other', N'', N'', N'', N'', @p0)", _strName & " Silver")
        ' The UID of the test's row, whose SLA Set must change.
        Dim intUID = Int("SELECT UID FROM tbl_SLAMapping WHERE Company = @p0", _strName & " Ltd")
        Dim s = SignedIn()
        Dim r = Open(s, "slasearch.aspx")
        ' search the company field for the test's company
        r = Ok(Submit(s, r, New Dictionary(Of String, String) From {{"txtKeywords", _strName & " Ltd"}, {"lstSearchWithin", "1"}, {"txtUpdate", "0"}}))
        Assert.Contains(_strName & " Ltd", r.Body)
        Assert.DoesNotContain(">Other<", r.Body)
        ' The record count label must show exactly one match.
        Assert.Equal("1", Regex.Match(r.Body, "id=""lblNumRecords"">(\d+)<").Groups(1).Value)
        ' any of the words, typed with two spaces between them
        Assert.Equal("1", Regex.Match(Ok(Submit(s, r, New Dictionary(Of String, String) From {{"txtKeywords", _strName & "  Ltd"}, {"lstSearchUsing", "1"}, {"lstSearchWithin", "1"}, {"txtUpdate", "0"}})).Body, "id=""lblNumRecords"">(\d+)<").Groups(1).Value)

        ' the row's list offers the SLAs in use; its Set gives the row the one chosen
        Assert.Contains("<option value=""" & _strName & " Silver"">", r.Body)
        ' The grid generates the names of the row's SLA list and Set button, so both are read from
        ' the search reply.
        Dim strList = Regex.Match(r.Body, "name=""([^""]*lstSLA)""").Groups(1).Value
        Dim strSet = Regex.Match(r.Body, "name=""([^""]*btnSetSLA)""").Groups(1).Value
        ' Posting the button's name with its text "Set" fires it for that row with the chosen SLA.
        Ok(Submit(s, r, New Dictionary(Of String, String) From {{strList, _strName & " Silver"}, {strSet, "Set"}}))
        ' The test's row now holds Silver instead of Gold.
        Assert.Equal(_strName & " Silver", Str("SELECT SLA FROM tbl_SLAMapping WHERE UID = @p0", intUID))
    End Sub
    <Fact>
    Public Sub ServiceCatalogue_ServiceAddedNamedRemoved()
        ' an icon whose name sorts after "{ Select Below }" in any collation (the list is ordered by name)
        BelroLorFixture.Scalar("INSERT INTO tbl_ServiceCatalogueIcons (ServiceIconID, ServiceIcon) VALUES (9901, @p0)", "~" & _strName & " printer")
        ' The Finally removes the icon and any service made, even on failure.
        Try
            Dim s = SignedIn()
            Dim r = Open(s, "manage_service_catalogue.aspx")
            Assert.Contains("cmdAddNew()", r.Body)
            ' Add New: a new service, open for editing
            r = Ok(Submit(s, r, New Dictionary(Of String, String) From {{"hdnAdd", "1"}}))
            ' The new service carries the placeholder name until saved; MAX takes the newest one
            ' if more than one exists.
            Dim intServiceID = Int("SELECT MAX(ServiceID) FROM tbl_ServiceCatalogue WHERE ServiceName = @p0", "*** New Service Name ***")
            Dim strName = Regex.Match(r.Body, "name=""([^""]*txtServiceName)""").Groups(1).Value
            Dim strIcon = Regex.Match(r.Body, "name=""([^""]*lstServiceIcon)""").Groups(1).Value
            ' Save is the btnUpdate link, matched in its HTML-encoded form with &#39; quotes, and
            ' the group captures its event target.
            Dim strSave = Regex.Match(r.Body, "__doPostBack\(&#39;([^&]*btnUpdate)&#39;").Groups(1).Value
            ' Without a target the post below would fire nothing, so the test stops here.
            Assert.True(strSave <> "", "no Save link")
            ' The icon list offers the test's icon by its ID.
            Assert.Contains("<option value=""9901"">~" & _strName & " printer</option>", r.Body)
            ' Save with a name and an icon
            r = Ok(Submit(s, r, New Dictionary(Of String, String) From {
                {strName, _strName & " New printer"}, {strIcon, "9901"}, {"__EVENTTARGET", strSave}, {"__EVENTARGUMENT", ""}}))
            Assert.Equal(_strName & " New printer", Str("SELECT ServiceName FROM tbl_ServiceCatalogue WHERE ServiceID = @p0", intServiceID))
            ' The chosen icon was stored by its ID.
            Assert.Equal(9901, Int("SELECT ServiceIconID FROM tbl_ServiceCatalogue WHERE ServiceID = @p0", intServiceID))

            ' Remove (its row is listed by name)
            Dim row = Regex.Matches(r.Body, "<tr[^>]*>(.*?)</tr>", RegexOptions.Singleline).Cast(Of Match).First(Function(m) m.Value.Contains(_strName & " New printer"))
            ' The row's btnDelete link target, captured from its __doPostBack call the same way as
            ' Save's.
            Dim strRemove = Regex.Match(row.Value, "__doPostBack\(&#39;([^&]*btnDelete)&#39;").Groups(1).Value
            Ok(Submit(s, r, New Dictionary(Of String, String) From {{"__EVENTTARGET", strRemove}, {"__EVENTARGUMENT", ""}}))
            ' The service is gone after Remove.
            Assert.Equal(0, Int("SELECT COUNT(*) FROM tbl_ServiceCatalogue WHERE ServiceID = @p0", intServiceID))
        Finally
            ' Removes the service whether it was saved with the icon or still has the placeholder
            ' name.
            BelroLorFixture.Scalar("DELETE FROM tbl_ServiceCatalogue WHERE ServiceIconID = 9901 OR ServiceName = N'*** New Service Name ***'")
            ' The icon goes after the services, since they refer to it by ServiceIconID.
            BelroLorFixture.Scalar("DELETE FROM tbl_ServiceCatalogueIcons WHERE ServiceIconID = 9901")
        End Try
    End Sub
    <Fact>
    Public Sub SlaSet_LookedUpThenSet()
        BelroLorFixture.Scalar("INSERT INTO tbl_SLAMapping (Company, Site, CostCentre, BDivision, BDepartment, SLA) VALUES (@p0, N'HQ', N'', N'', N'', @p1)", _strName & " Ltd", _strName & " Gold")
        BelroLorFixture.Scalar("INSERT INTO tbl_SLAMapping (Company, Site, CostCentre, BDivision, BDepartment, SLA) VALUES (N'Other', N'', N'', N'', N'', @p0)", _strName & " Silver")
        Dim intUID = Int("SELECT UID FROM tbl_SLAMapping WHERE Company = @p0", _strName & " Ltd")
        ' The lookup keys of the test's row: company, site HQ, and "<EMPTY>" for the three key
        ' lists whose values are blank in the row.
        Dim keys As New Dictionary(Of String, String) From {
            {"lstKey1", _strName & " Ltd"}, {"lstKey2", "HQ"}, {"lstKey3", "<EMPTY>"}, {"lstKey4", "<EMPTY>"}, {"lstKey5", "<EMPTY>"}}
        Dim s = SignedIn()
        Dim r = Open(s, "manage_sla_sets.aspx")
        ' Lookup: the combination's SLA is chosen in the list
        keys("txtMode") = "1"
        ' txtMode "1" asks the page to look up the SLA of the posted combination.
        r = Ok(Submit(s, r, keys))
        ' The reply must show the row's Gold as the selected option; the pattern holds only hex
        ' digits and letters, so no regex character needs escaping.
        Assert.Matches("<option selected=""selected"" value=""" & _strName & " Gold"">", r.Body)
        ' Set: Silver for it
        keys("txtMode") = "2"
        keys("lstSLA") = _strName & " Silver"
        ' txtMode "2" with lstSLA sets the chosen SLA for the same combination.
        Ok(Submit(s, r, keys))
        Assert.Equal(_strName & " Silver", Str("SELECT SLA FROM tbl_SLAMapping WHERE UID = @p0", intUID))
    End Sub

    <Fact>
    Public Sub SlaSet_NotSetByANonAdministrator()
        ' The same two mappings as SlaSet_LookedUpThenSet; here the SLA must not change.
        BelroLorFixture.Scalar("INSERT INTO tbl_SLAMapping (Company, Site, CostCentre, BDivision, BDepartment, SLA) VALUES (@p0, N'HQ', N'', N'', N'', @p1)", _strName & " Ltd", _strName & " Gold")
        BelroLorFixture.Scalar("INSERT INTO tbl_SLAMapping (Company, Site, CostCentre, BDivision, BDepartment, SLA) VALUES (N'Other', N'', N'', N'', N'', @p0)", _strName & " Silver")
        Dim intUID = Int("SELECT UID FROM tbl_SLAMapping WHERE Company = @p0", _strName & " Ltd")
        ' a system user (UserType 2) of the test's own
        BelroLorFixture.Scalar("INSERT INTO tbl_Users (Username, Password, UserCode, FirstName, LastName, UserType, LogonStatus, Archived, PasswordNeverExpires, MustChangePassword) " &
            "VALUES (@p0, N'pw-agent', N'', N'Agent', N'User', 2, 1, 0, 1, 0)", _strName)
        ' The Finally removes the test's user and its lockout rows even on failure.
        Try
            Dim s As New BelroLorSession
            Assert.Equal(302, s.SignIn(_strName, "pw-agent").Status)
            Dim keys As New Dictionary(Of String, String) From {
                {"lstKey1", _strName & " Ltd"}, {"lstKey2", "HQ"}, {"lstKey3", "<EMPTY>"}, {"lstKey4", "<EMPTY>"}, {"lstKey5", "<EMPTY>"}, {"txtMode", "1"}}
            ' Lookup as the agent, with the same keys the administrator posts.
            Dim r = Ok(Submit(s, Open(s, "manage_sla_sets.aspx"), keys))
            keys("txtMode") = "2"
            keys("lstSLA") = _strName & " Silver"
            ' The Set attempt; it is expected to answer, but not to change the row.
            Ok(Submit(s, r, keys))
            ' The row still holds Gold after the agent's Set.
            Assert.Equal(_strName & " Gold", Str("SELECT SLA FROM tbl_SLAMapping WHERE UID = @p0", intUID))
        Finally
            ' Lockout rows go before the user, found by a subquery on the username.
            BelroLorFixture.Scalar("DELETE FROM tbl_UserLockout WHERE UserID = (SELECT UserID FROM tbl_Users WHERE Username = @p0)", _strName)
            BelroLorFixture.Scalar("DELETE FROM tbl_Users WHERE Username = @p0", _strName)
        End Try
    End Sub
End Class
