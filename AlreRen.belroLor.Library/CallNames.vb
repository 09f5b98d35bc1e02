' Sets the text name properties of any record object by reflection, so one lookup table serves
' call templates, change requests and other record types with matching property names. FillRecord
' walks arrLookups, reads each ID the record has and stores the text RecordStore.LookupText finds
' for it. A second pass builds "first last" names for three user ID properties through
' UserFullName. The IDs must already be set, which is why the Get methods call FillRecord right
' after RecordStore.LoadRecord succeeds.
Imports System.Reflection

''' <summary>
''' Fills the display names of a call-like record (call, call template, problem, change request)
''' from the lookup tables its IDs point at: status, type, queue, skill group, users, keys,
''' urgency, risk, impact, product, product type, service area, symptom, cause and solution type.
''' Only the names the record has are set; a name whose lookup row is missing stays empty.
''' </summary>
Friend Module CallNames

    ' Name property, ID property, lookup table, text column, key column.
    Private ReadOnly arrLookups(,) As String = {
        {"CallStatus", "CallStatusID", "tbl_CallStatus", "CallStatusTitle", "CallStatusID"},
        {"CallType", "CallTypeID", "tbl_CallType", "CallTypeTitle", "CallTypeID"},
        {"QueueName", "QueueID", "tbl_Queues", "QueueName", "QueueID"},
        {"SkillGroupName", "SkillGroupID", "tbl_Groups", "GroupName", "GroupID"},
        {"Key1Text", "Key1", "tbl_PrimaryKeys", "PrimaryKey", "PrimaryKeyID"},
        {"Key2Text", "Key2", "tbl_SecondaryKeys", "SecondaryKey", "SecondaryKeyID"},
        {"Key3Text", "Key3", "tbl_TertiaryKeys", "TertiaryKey", "TertiaryKeyID"},
        {"Urgency", "UrgencyID", "tbl_Urgency", "Urgency", "UrgencyID"},
        {"Risk", "RiskID", "tbl_Risk", "Risk", "RiskID"},
        {"Impact", "ImpactID", "tbl_Impact", "Impact", "ImpactID"},
        {"Product", "ProductID", "tbl_Product", "Product", "ProductID"},
        {"ProductType", "ProductTypeID", "tbl_ProductType", "ProductType", "ProductTypeID"},
        {"ServiceArea", "ServiceAreaID", "tbl_ServiceArea", "ServiceArea", "ServiceAreaID"},
        {"SymptomCode", "SymptomCodeID", "tbl_SymptomCode", "SymptomCode", "SymptomCodeID"},
        {"CauseCode", "CauseCodeID", "tbl_CauseCode", "CauseCode", "CauseCodeID"},
        {"SolutionType", "SolutionTypeID", "tbl_SolutionTypes", "SolutionTypeText", "SolutionTypeID"},
        {"UserFirstName", "UserID", "tbl_Users", "FirstName", "UserID"},
        {"UserLastName", "UserID", "tbl_Users", "LastName", "UserID"},
        {"UserEmail", "UserID", "tbl_Users", "Email", "UserID"},
        {"HDUserFirstName", "HDUserID", "tbl_Users", "FirstName", "UserID"},
        {"HDUserLastName", "HDUserID", "tbl_Users", "LastName", "UserID"}}

    ''' <summary>
    ''' Matches only public instance properties by exact, case-sensitive name; Nothing means the
    ''' record type lacks that property, and FillRecord then skips the lookup.
    ''' </summary>
    Private Function GetProperty(ByVal oRecord As Object, ByVal strName As String) As PropertyInfo
        Return oRecord.GetType().GetProperty(strName, BindingFlags.Public Or BindingFlags.Instance)
    End Function

    Private Function UserFullName(ByVal strConnect As String, ByVal intUserID As Integer) As String
        ' Two separate LookupText queries joined by a space; Trim drops the space when a part is
        ' empty, e.g. first "Ann" with last "" gives "Ann", and both empty give "".
        Return Trim(RecordStore.LookupText(strConnect, "tbl_Users", "FirstName", "UserID", intUserID) & " " & RecordStore.LookupText(strConnect, "tbl_Users", "LastName", "UserID", intUserID))
    End Function

    Friend Sub FillRecord(ByVal strConnect As String, ByVal oRecord As Object)
        ' GetUpperBound(0) is the last row index, 20 for the 21 rows; several rows share an ID
        ' property, e.g. UserID feeds three names at one query each.
        For i As Integer = 0 To arrLookups.GetUpperBound(0)
            Dim oName As PropertyInfo = GetProperty(oRecord, arrLookups(i, 0))
            Dim oID As PropertyInfo = GetProperty(oRecord, arrLookups(i, 1))
            ' Rows the record cannot take are skipped: CallTemplateDetails has Key2 but no
            ' Key2Text, so its Key2 row does nothing.
            If oName IsNot Nothing AndAlso oID IsNot Nothing AndAlso oName.CanWrite Then
                Dim intID As Integer = RecordStore.FromDB(oID.GetValue(oRecord, Nothing), GetType(Integer))
                ' Columns 2, 3 and 4 give table, text column and key column; the result replaces
                ' whatever the name property held.
                oName.SetValue(oRecord, RecordStore.LookupText(strConnect, arrLookups(i, 2), arrLookups(i, 3), arrLookups(i, 4), intID), Nothing)
            End If
        Next
        ' Each full name needs both FirstName and LastName, so these pairs get their own loop;
        ' ReceivedBy gets the full name of ReceivedByID.
        For Each arrUser() As String In {New String() {"UserFullName", "UserID"}, New String() {"HDUserFullName", "HDUserID"}, New String() {"ReceivedBy", "ReceivedByID"}}
            Dim oName As PropertyInfo = GetProperty(oRecord, arrUser(0))
            Dim oID As PropertyInfo = GetProperty(oRecord, arrUser(1))
            ' Unlike the first loop this also requires a String property, so a same-named property
            ' of another type is left alone.
            If oName IsNot Nothing AndAlso oID IsNot Nothing AndAlso oName.CanWrite AndAlso oName.PropertyType Is GetType(String) Then
                oName.SetValue(oRecord, UserFullName(strConnect, RecordStore.FromDB(oID.GetValue(oRecord, Nothing), GetType(Integer))), Nothing)
            End If
        Next
    End Sub

End Module
