' The rest of BrowserTests: pages of windows of their own, opened by the frame's menu (menus/main_Menu.xml, its item's
' script run as main.aspx's menu runs it) or by the queues' page; each one's OK saves and closes its window. The Default
' theme's menu (main_Menu_Default.xml): its CRM tools in the frame.
Imports OpenQA.Selenium

Partial Public Class BrowserTests

    Private Sub RunMenuItem(strText As String, Optional strMenu As String = "main_Menu.xml")
        Dim menu = Xml.Linq.XDocument.Load(Path.Combine(BelroLorFixture.Root, "009_BelroLor", "src", "menus", strMenu))
        _driver.ExecuteScript(menu.Descendants("MenuItem").First(Function(x) CStr(x.Attribute("Text")) = strText).Attribute("OnClick").Value)
    End Sub

    ' Does what opens a window, then works in it.
    Private Sub OpenedBy(action As Action)
        Dim before = _driver.WindowHandles.ToList
        action()
        WaitFor(Function() _driver.WindowHandles.Count > before.Count, "the window")
        SwitchToOpened(_driver.WindowHandles.First(Function(h) Not before.Contains(h)))
    End Sub

    ' Does what closes this window, then works in strBack.
    Private Sub ClosedBy(action As Action, strBack As String)
        Dim intCount = _driver.WindowHandles.Count
        action()
        WaitFor(Function() _driver.WindowHandles.Count < intCount, "the window to close")
        _driver.SwitchTo().Window(strBack)
    End Sub

    <Fact>
    Public Sub Windows_SessionSettingsClientContactAndMemberProfile_SavedByTheirOK()
        SignInTyped()
        Dim strMain = _driver.CurrentWindowHandle
        ' Session settings: terminal services mode, kept for the session
        OpenedBy(Sub() RunMenuItem("Session Settings"))
        Find("#cboxTS").Click()
        ClosedBy(Sub() Find("input[value='OK']").Click(), strMain)
        Go("session_settings.aspx")
        Assert.True(Find("#cboxTS").Selected)

        ' Client access contacts: New contact, its portal account saved
        OpenedBy(Sub() RunMenuItem("Client Access Contacts"))
        Dim strSearch = _driver.CurrentWindowHandle
        OpenedBy(Sub() Find("#btnAdd").Click())
        Type("txtUsername", _strName)
        Type("txtLastName", "Client")
        ClosedBy(Sub() Find("#btnOK").Click(), strSearch)
        Assert.Equal(1, Int("SELECT COUNT(*) FROM tbl_ClientAccess WHERE Username = @p0 AND Surname = N'Client'", _strName))
        ClosedBy(Sub() Find("#btnClose").Click(), strMain)

        ' A queue member's security profile: the queue chosen on the queues' page, then Member profiles
        BelroLorFixture.Scalar("INSERT INTO tbl_Queues (QueueName, QueueDesc, QueueStatus, PriorityStart, StartHour, StartMin, EndHour, EndMin, OnlyWeekdays, DefaultGroupID, DefaultUserID) " &
            "VALUES (@p0, N'Test queue', 1, 2, 8, 0, 17, 0, 1, 0, 0)", _strName)
        Dim intQueueID = Int("SELECT QueueID FROM tbl_Queues WHERE QueueName = @p0", _strName)
        Dim intProfileID = Int("SELECT MAX(SecProfileID) FROM tbl_SecurityProfiles")
        BelroLorFixture.Scalar("INSERT INTO tbl_QueueUsers (QueueID, UserID, SecProfileID) VALUES (@p0, @p1, 0)", intQueueID, _intAdminID)
        Go("queuemain.aspx")
        _driver.SwitchTo().Frame("frmList")
        Find("tr[onclick*=""'" & intQueueID.ToString & "'""]").Click()
        _driver.SwitchTo().DefaultContent()
        OpenedBy(Sub() Find("input[value='Member profiles']").Click())
        Post(Sub() Find("#lstUsers option[value='" & _intAdminID.ToString & "']").Click())
        Find("#lstSecProfiles option[value='" & intProfileID.ToString & "']").Click()
        ClosedBy(Sub() Find("#btnOK").Click(), strMain)
        Assert.Equal(intProfileID, Int("SELECT SecProfileID FROM tbl_QueueUsers WHERE QueueID = @p0 AND UserID = @p1", intQueueID, _intAdminID))
        NoScriptErrors()
    End Sub

    ' The Default theme's menu (main_Menu_Default.xml, from which BuildBootstrapMenu builds the frame's menu
    ' on a new database) opens the CRM tools in the frame, main.aspx's script run on a page of the site (the frame is
    ' behind the licence check); Custom Tabs' designer saves a new tab of contacts.
    <Fact>
    Public Sub DefaultMenu_CrmToolsOpenInTheFrame_CustomTabsSavesAContactTab()
        SignInTyped()
        Dim strScript = Text.RegularExpressions.Regex.Match(File.ReadAllText(Path.Combine(BelroLorFixture.Root, "009_BelroLor", "src", "main.aspx")),
            "<script type=""text/javascript"">(.*?)</script>", Text.RegularExpressions.RegexOptions.Singleline).Groups(1).Value
        For Each strItem In {"Distribution Group=Manage Distribution Group - New", "Events=Events", "Manage Event Venues=Venues", "Quotes=Quotes",
                             "CRM Security Profiles=CRM security profiles", "CRM Labels=CRM system labels", "Custom Tabs=belroLor - Custom tabs"}
            Go("License.aspx")
            _driver.ExecuteScript("var s = document.createElement('script'); s.text = arguments[0]; document.head.appendChild(s);" &
                "document.body.innerHTML = '<iframe id=""ifmMain""></iframe>';", strScript)
            RunMenuItem(strItem.Split("="c)(0), "main_Menu_Default.xml")
            _driver.SwitchTo().Frame("ifmMain")
            WaitFor(Function() CStr(_driver.ExecuteScript("return document.title;")) = strItem.Split("="c)(1), strItem)
        Next
        Try
            Find("#lstTabType option[value='2']").Click()
            Type("txtTabLabel", _strName)
            Type("txtTabTitle", "Licences")
            Find("#chkTabStatus").Click()
            Post(Sub() Find("input[value='Save tab']").Click())
            Assert.Equal(1, Int("SELECT COUNT(*) FROM tbl_CustomControls WHERE TabName = @p0 AND ParentTypeID = 2 AND TabBodyName = N'Licences' AND Status = 1", _strName))
            NoScriptErrors()
        Finally
            BelroLorFixture.Scalar("DELETE FROM tbl_CustomControls WHERE TabName = @p0", _strName)
        End Try
    End Sub
End Class
