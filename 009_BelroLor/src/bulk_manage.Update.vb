' bulk_manage: the update of one selected record, which Page_Load runs for each ID of the bulk list.
Partial Public Class bulk_manage

    ''' <summary>
    ''' Applies the posted form to one record: Get_FormCallDetails builds oRecordDetails2 from the form
    ''' for that ID, Set_RecordDetails writes it.
    ''' </summary>
    Public Sub Update_Click(ByVal intRecordID As Integer)
        Get_FormCallDetails(intRecordID)
        Set_RecordDetails(intRecordID)
    End Sub

End Class
