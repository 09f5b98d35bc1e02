''' <summary>
''' Fills the display names of a call-like record (call, call template) from the lookup tables its
''' IDs point at: status, type, queue, skill group, users, keys, urgency, risk, impact, product,
''' product type, service area, symptom, cause and solution type. A name whose lookup row is missing
''' stays empty.
''' </summary>
Friend Module CallNames

    Private Function UserName(ByVal strConnect As String, ByVal intUserID As Integer, ByRef strFirstName As String, ByRef strLastName As String, ByRef strEmail As String) As String
        strFirstName = RecordStore.LookupText(strConnect, "tbl_Users", "FirstName", "UserID", intUserID)
        strLastName = RecordStore.LookupText(strConnect, "tbl_Users", "LastName", "UserID", intUserID)
        strEmail = RecordStore.LookupText(strConnect, "tbl_Users", "Email", "UserID", intUserID)
        Return Trim(strFirstName & " " & strLastName)
    End Function

    Friend Sub Fill(ByVal strConnect As String, ByVal oCall As Object)
        Dim strFirst As String = String.Empty
        Dim strLast As String = String.Empty
        Dim strEmail As String = String.Empty

        oCall.CallStatus = RecordStore.LookupText(strConnect, "tbl_CallStatus", "CallStatusTitle", "CallStatusID", oCall.CallStatusID)
        oCall.CallType = RecordStore.LookupText(strConnect, "tbl_CallType", "CallTypeTitle", "CallTypeID", oCall.CallTypeID)
        oCall.QueueName = RecordStore.LookupText(strConnect, "tbl_Queues", "QueueName", "QueueID", oCall.QueueID)
        oCall.SkillGroupName = RecordStore.LookupText(strConnect, "tbl_Groups", "GroupName", "GroupID", oCall.SkillGroupID)
        oCall.Key1Text = RecordStore.LookupText(strConnect, "tbl_PrimaryKeys", "PrimaryKey", "PrimaryKeyID", oCall.Key1)
        oCall.Key3Text = RecordStore.LookupText(strConnect, "tbl_TertiaryKeys", "TertiaryKey", "TertiaryKeyID", oCall.Key3)
        oCall.Urgency = RecordStore.LookupText(strConnect, "tbl_Urgency", "Urgency", "UrgencyID", oCall.UrgencyID)
        oCall.Risk = RecordStore.LookupText(strConnect, "tbl_Risk", "Risk", "RiskID", oCall.RiskID)
        oCall.Impact = RecordStore.LookupText(strConnect, "tbl_Impact", "Impact", "ImpactID", oCall.ImpactID)
        oCall.Product = RecordStore.LookupText(strConnect, "tbl_Product", "Product", "ProductID", oCall.ProductID)
        oCall.ProductType = RecordStore.LookupText(strConnect, "tbl_ProductType", "ProductType", "ProductTypeID", oCall.ProductTypeID)
        oCall.ServiceArea = RecordStore.LookupText(strConnect, "tbl_ServiceArea", "ServiceArea", "ServiceAreaID", oCall.ServiceAreaID)
        oCall.SymptomCode = RecordStore.LookupText(strConnect, "tbl_SymptomCode", "SymptomCode", "SymptomCodeID", oCall.SymptomCodeID)
        oCall.CauseCode = RecordStore.LookupText(strConnect, "tbl_CauseCode", "CauseCode", "CauseCodeID", oCall.CauseCodeID)
        oCall.SolutionType = RecordStore.LookupText(strConnect, "tbl_SolutionTypes", "SolutionTypeText", "SolutionTypeID", oCall.SolutionTypeID)

        oCall.UserFullName = UserName(strConnect, oCall.UserID, strFirst, strLast, strEmail)
        oCall.UserFirstName = strFirst
        oCall.UserLastName = strLast
        oCall.HDUserFullName = UserName(strConnect, oCall.HDUserID, strFirst, strLast, strEmail)
        oCall.HDUserFirstName = strFirst
        oCall.HDUserLastName = strLast
        oCall.ReceivedBy = UserName(strConnect, oCall.ReceivedByID, strFirst, strLast, strEmail)
    End Sub

End Module
