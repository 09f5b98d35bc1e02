' The mail routing rule manage_rule.aspx saves past its module 2 gate (RoutingRule), against a belroLor
' database created from 002's script set; 011 reads the rule and its conditions from these rows.
<Collection("WebDatabase")>
Public Class RoutingRuleTests

    <Fact>
    Public Sub SetRouteDetails_SavesANewRuleWithItsConditions_GetRouteDetailsReadsItBack_ASecondSaveUpdatesIt()
        Dim oRule As New BelroLor.RoutingRule With {.ConnectionString = WebDatabase.ConnectionString, .RuleID = 0, .RuleName = "Billing mail",
            .QueueID = 1, .GroupID = 2, .PriorityID = 3, .RouteStatus = True, .Rule2Data = "@billing.example", .Rule3Data = "invoice,receipt"}
        Dim intRuleID = oRule.Set_RouteDetails()
        Assert.NotEqual(0, intRuleID)
        Assert.Equal("invoice,receipt", CStr(WebDatabase.Scalar("SELECT RuleData FROM tbl_RoutingRuleTypeData WHERE RuleID = @p0 AND RuleTypeID = 3", intRuleID)))
        Assert.Equal(0, CInt(WebDatabase.Scalar("SELECT COUNT(*) FROM tbl_RoutingRuleTypeData WHERE RuleID = @p0 AND RuleTypeID = 1", intRuleID)))

        Dim oStored As New BelroLor.RoutingRule With {.ConnectionString = WebDatabase.ConnectionString, .RuleID = intRuleID}
        Assert.True(oStored.Get_RouteDetails())
        Assert.Equal("Billing mail", oStored.RuleName)
        Assert.Equal(1, oStored.QueueID)
        Assert.Equal(2, oStored.GroupID)
        Assert.True(oStored.RouteStatus)
        Assert.Equal("@billing.example", oStored.Rule2Data)
        Assert.NotEqual(0, oStored.Rule2RecID)
        Assert.Equal(0, oStored.Rule1RecID)

        ' edited: another queue, the subject words dropped
        oStored.QueueID = 5
        oStored.Rule3Data = ""
        Assert.Equal(intRuleID, oStored.Set_RouteDetails())
        Assert.Equal(1, CInt(WebDatabase.Scalar("SELECT COUNT(*) FROM tbl_RoutingRules WHERE RuleName = N'Billing mail'")))
        Assert.Equal(5, CInt(WebDatabase.Scalar("SELECT QueueID FROM tbl_RoutingRules WHERE RuleID = @p0", intRuleID)))
        Assert.Equal(0, CInt(WebDatabase.Scalar("SELECT COUNT(*) FROM tbl_RoutingRuleTypeData WHERE RuleID = @p0 AND RuleTypeID = 3", intRuleID)))

        ' a rule without any condition is kept, but not applied
        Dim oBare As New BelroLor.RoutingRule With {.ConnectionString = WebDatabase.ConnectionString, .RuleID = 0, .RuleName = "No conditions", .QueueID = 1, .RouteStatus = True}
        Dim intBareID = oBare.Set_RouteDetails()
        Assert.False(CBool(WebDatabase.Scalar("SELECT Status FROM tbl_RoutingRules WHERE RuleID = @p0", intBareID)))
        ' read into the object that held the first rule: none of its conditions is left
        oStored.RuleID = intBareID
        Assert.True(oStored.Get_RouteDetails())
        Assert.Equal("", oStored.Rule2Data)
        Assert.Equal(0, oStored.Rule2RecID)
    End Sub

End Class
