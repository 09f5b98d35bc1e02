' Mail routing rules: the rule lists (routingrulemain, tagroutingrulemain) list, reorder and remove rules; a rule's
' own page (manage_rule, module 2) stops at its licence gate; a tag routing rule is saved with its call tag and a
' task tag in the XML the mail-in service 011 reads.
Imports System.Text.RegularExpressions

<Collection("belrolor")>
Public Class RoutingTests
    Implements IDisposable
    ''' <summary>
    ''' A unique per-test name: "Zr" plus 9 hex digits of a new GUID. Rule names add a suffix to it.
    ''' </summary>
    Private ReadOnly _strName As String = "Zr" & Guid.NewGuid.ToString("N").Substring(0, 9)

    Public Sub New(fx As BelroLorFixture)
        Assert.True(fx.StartError Is Nothing, fx.StartError)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' LIKE with a trailing "%" removes both the "a" and "b" rules.
        BelroLorFixture.Scalar("DELETE FROM tbl_RoutingRules WHERE RuleName LIKE @p0", _strName & "%")
        ' Both tag rules of the swap test share this exact name, so one delete removes both.
        BelroLorFixture.Scalar("DELETE FROM tbl_TagRoutingRules WHERE TagRoutingName = @p0", _strName)
    End Sub

    <Fact>
    Public Sub RoutingRules_ListedSwappedRemoved_TheRuleBehindItsModuleGate()
        For Each strSuffix In {"a", "b"}
            ' Rule a gets order 9001 and rule b gets 9002.
            BelroLorFixture.Scalar("INSERT INTO tbl_RoutingRules (RuleName, RuleOrder, Status, LastUpdated) VALUES (@p0, @p1, 1, GETDATE())", _strName & strSuffix, If(strSuffix = "a", 9001, 9002))
        Next
        ' IDs are read back by their unique names.
        Dim intA = Int("SELECT RuleID FROM tbl_RoutingRules WHERE RuleName = @p0", _strName & "a"), intB = Int("SELECT RuleID FROM tbl_RoutingRules WHERE RuleName = @p0", _strName & "b")
        ' The orders are read back, not assumed, because the swap and the checks below use the
        ' stored values.
        Dim intOrderA = Int("SELECT RuleOrder FROM tbl_RoutingRules WHERE RuleID = @p0", intA), intOrderB = Int("SELECT RuleOrder FROM tbl_RoutingRules WHERE RuleID = @p0", intB)
        Dim s = SignedIn()
        ' The main page refers to the list page.
        Assert.Contains("routingrule_list.aspx", Open(s, "routingrulemain.aspx").Body)
        Dim r = Open(s, "routingrule_list.aspx?alpha=27")
        ' The body is HTML-decoded first because the page encodes the quotes in its cmdSelect
        ' call.
        Assert.Contains("cmdSelect(this, '" & intB.ToString & "', '" & _strName & "b', '" & intOrderB.ToString & "');", Net.WebUtility.HtmlDecode(r.Body))
        ' Down on rule a: it changes places with b
        Ok(Submit(s, r, New Dictionary(Of String, String) From {{"ruleid", intA.ToString}, {"ruleorder", intOrderA.ToString}, {"swapruleid", intB.ToString}, {"swapruleorder", intOrderB.ToString}}))
        ' Each rule now holds the other's former order.
        Assert.Equal(intOrderB, Int("SELECT RuleOrder FROM tbl_RoutingRules WHERE RuleID = @p0", intA))
        Assert.Equal(intOrderA, Int("SELECT RuleOrder FROM tbl_RoutingRules WHERE RuleID = @p0", intB))
        AssertGate(s, "manage_rule.aspx?ruleid=" & intA.ToString, "Routing", 2)
        ' A GET with del=1 and the rule's ID deletes that rule.
        Open(s, "routingrule_list.aspx?alpha=27&del=1&ruleid=" & intA.ToString)
        Assert.Equal(0, Int("SELECT COUNT(*) FROM tbl_RoutingRules WHERE RuleID = @p0", intA))
        ' Rule b is untouched.
        Assert.Equal(1, Int("SELECT COUNT(*) FROM tbl_RoutingRules WHERE RuleID = @p0", intB))
    End Sub

    <Fact>
    Public Sub TagRoutingRules_Swapped_EachTakesTheOthersPlace()
        ' Two rows with the same name, told apart only by their order.
        For Each intOrder In {9001, 9002}
            BelroLorFixture.Scalar("INSERT INTO tbl_TagRoutingRules (TagRoutingName, TagRoutingOrder, LastUpdated) VALUES (@p0, @p1, GETDATE())", _strName, intOrder)
        Next
        ' Each row's ID is found by its name and its order.
        Dim intA = Int("SELECT TagRoutingID FROM tbl_TagRoutingRules WHERE TagRoutingName = @p0 AND TagRoutingOrder = 9001", _strName), intB = Int("SELECT TagRoutingID FROM tbl_TagRoutingRules WHERE TagRoutingName = @p0 AND TagRoutingOrder = 9002", _strName)
        Dim s = SignedIn()
        ' Down on rule a: it changes places with b
        Ok(Submit(s, Open(s, "tagroutingrule_list.aspx?alpha=27"), New Dictionary(Of String, String) From {{"ruleid", intA.ToString}, {"ruleorder", "9001"}, {"swapruleid", intB.ToString}, {"swapruleorder", "9002"}}))
        ' Each row now holds the other's order.
        Assert.Equal(9002, Int("SELECT TagRoutingOrder FROM tbl_TagRoutingRules WHERE TagRoutingID = @p0", intA))
        Assert.Equal(9001, Int("SELECT TagRoutingOrder FROM tbl_TagRoutingRules WHERE TagRoutingID = @p0", intB))
    End Sub

    <Fact>
    Public Sub TagRoutingRule_SavedWithItsCallTagAndATaskTag()
        Dim s = SignedIn()
        ' The main page refers to the tag rule list page.
        Assert.Contains("tagroutingrule_list.aspx", Open(s, "tagroutingrulemain.aspx").Body)
        Dim r = Open(s, "tagroute_rule.aspx")
        ' a new rule's templates show the placeholder, which sorts before the templates' names as in SQL Server
        For Each strList In {"lstCallTemplate", "lstTaskTemplate"}
            ' The placeholder option, value 0, comes first in each template list, and it may or
            ' may not be marked selected.
            Assert.Matches("name=""" & strList & """[^>]*>\s*<option (selected=""selected"" )?value=""0"">{ Select Below }<", r.Body)
        Next
        ' a task added before the rule is saved is not kept
        r = Ok(Submit(s, r, New Dictionary(Of String, String) From {{"txtName", _strName}, {"btnAddTask", "Add task"}, {"txtTaskTagStart", "[T]"}, {"txtTaskTagEnd", "[/T]"}, {"lstTaskTemplate", "1"}, {"lstTaskRelativeTo", "1"}, {"txtTaskRelativeTime", "3600"}}))
        ' No row exists yet.
        Assert.Equal(0, Int("SELECT COUNT(*) FROM tbl_TagRoutingRules WHERE TagRoutingName = @p0", _strName))
        ' hdnSave 1 saves the rule with its call tag and call template. btnAddTask is passed as
        ' Nothing here, while the earlier post gave it "Add task".
        r = Ok(Submit(s, r, New Dictionary(Of String, String) From {{"txtName", _strName}, {"hdnSave", "1"}, {"cbApplyRule", "on"}, {"txtCallTag", "[VIP]"}, {"lstCallTemplate", "1"}, {"btnAddTask", Nothing}}))
        Dim intID = Int("SELECT TagRoutingID FROM tbl_TagRoutingRules WHERE TagRoutingName = @p0", _strName)
        ' The page now carries the saved rule's ID, and the next post is made from this page.
        Assert.Equal(intID.ToString, Field(r, "hdnRuleID"))
        ' hdnSave is cleared and a task is added to the rule that is now saved.
        r = Ok(Submit(s, r, New Dictionary(Of String, String) From {{"hdnSave", ""}, {"btnAddTask", "Add task"}, {"txtTaskTagStart", "[T]"}, {"txtTaskTagEnd", "[/T]"}, {"lstTaskTemplate", "1"}, {"lstTaskRelativeTo", "2"}, {"txtTaskRelativeTime", "3600"}}))
        ' After the task is added, the task template list is back on the placeholder and selected.
        Assert.Matches("name=""lstTaskTemplate""[^>]*>\s*<option selected=""selected"" value=""0"">{ Select Below }<", r.Body)
        ' The rule's settings are stored as one XML text in TagRoutingData.
        Dim strXml = Str("SELECT TagRoutingData FROM tbl_TagRoutingRules WHERE TagRoutingID = @p0", intID)
        Assert.Contains("<Tag>[VIP]</Tag>", strXml)
        Assert.Contains("<CallTemplate>1</CallTemplate>", strXml)
        ' The task gets id 1, and its due date keeps the posted relative-to value 2 and 3600.
        Assert.Matches("<Task id=""1""><TagStart>\[T\]</TagStart><TagEnd>\[/T\]</TagEnd>.*<TaskTemplate>1</TaskTemplate><TaskDueDate relativeto=""2"" relativetime=""3600""", strXml)
        Assert.Contains("Parent Due Date", r.Body)
        Assert.Contains("cmdSelect(this, '" & intID.ToString & "', '" & _strName & "',", Net.WebUtility.HtmlDecode(Open(s, "tagroutingrule_list.aspx?alpha=26").Body))
        ' Deletion goes through the list page with del=1, the same as for mail routing rules.
        Open(s, "tagroutingrule_list.aspx?alpha=26&del=1&ruleid=" & intID.ToString)
        Assert.Equal(0, Int("SELECT COUNT(*) FROM tbl_TagRoutingRules WHERE TagRoutingID = @p0", intID))
    End Sub
End Class
