' Condition types of the mail routing rules (tbl_RoutingRuleTypes / tbl_RoutingRuleTypeData.RuleTypeID), as
' 009's rule page stores them (Rule1 to Rule3) and the mail-in service tests them: 1 the To address contains the
' text, 2 the From address contains the text, 3 the subject holds one of a comma-separated list of words.

''' <summary>Routing rule condition types.</summary>
Public Enum RoutingRuleTypes
    ToAddress = 1
    FromAddress = 2
    Subject = 3
End Enum
