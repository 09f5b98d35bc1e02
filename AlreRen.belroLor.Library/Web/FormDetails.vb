Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

''' <summary>
''' Forms (tbl_VFCTForms) attached to records: GetNextInstanceID gives the instance number the next
''' copy of a form on a record takes (tbl_RecordForms), one more than the highest so far.
''' </summary>
Public Class FormDetails

    Public Property ConnectionString As String

    Public Function GetNextInstanceID(ByVal intFormID As Integer) As Integer
        Dim oDB As New SqlDatabase(ConnectionString)
        Dim oCmd As DbCommand = oDB.GetSqlStringCommand("SELECT ISNULL(MAX(InstanceID), 0) + 1 AS NextID FROM tbl_RecordForms WHERE FormID = @FormID")
        oDB.AddInParameter(oCmd, "@FormID", DbType.Int32, intFormID)
        Using dr As IDataReader = oDB.ExecuteReader(oCmd)
            If dr.Read AndAlso Not IsDBNull(dr(0)) Then Return CInt(dr(0))
        End Using
        Return 1
    End Function

End Class
