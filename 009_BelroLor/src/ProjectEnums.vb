' Numbers the pages and controllers pass by name; the values are the record type ids the rest of the
' suite uses (1 call, 4 problem, 8 change request, -102 contacts) and the access audit codes the
' other pages write as numbers (7 search).

''' <summary>Objects a report controller action is asked about (its RecordTypeID).</summary>
Public Enum enumObjectType
    [Call] = 1
    Problem = 4
    ChangeRequest = 8
    ' the next record type bit after action templates (16); no table keys assets by record type
    ConfigurationItem = 32
    Contact = -102
End Enum

''' <summary>RecordTypeID of a tbl_UserAccessAudit row written through SecurityCheck.SetUserAccessAudit.</summary>
Public Enum UserAccessTypes
    Search = 7
End Enum
