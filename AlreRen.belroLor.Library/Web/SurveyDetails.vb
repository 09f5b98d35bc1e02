' Loads one row of tbl_VSCTForms by FormID into read-only properties. Callers set ConnectionString
' and FormID first, then call GetFormDetails. It returns False and leaves the properties untouched
' when no row matches. Otherwise it copies the row and returns True, turning SQL NULLs into "",
' False or the default Date.
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

''' <summary>
''' One survey form (tbl_VSCTForms) as 009's survey page shows it: GetFormDetails loads FormID and is
''' False when there is no such form.
''' </summary>
Public Class SurveyDetails

    Public Property ConnectionString As String
    Public Property FormID As Integer

    ''' <summary>
    ''' These are ReadOnly auto-properties, which GetFormDetails fills through their hidden backing
    ''' fields (_FormName and so on). The string properties read "" until a load succeeds.
    ''' </summary>
    Public ReadOnly Property FormName As String = ""
    Public ReadOnly Property FormDescription As String = ""
    Public ReadOnly Property Notes As String = ""
    Public ReadOnly Property HeaderTemplate As String = ""
    Public ReadOnly Property FooterTemplate As String = ""
    Public ReadOnly Property Publish As Boolean
    Public ReadOnly Property Secure As Boolean
    Public ReadOnly Property ShowUsernameInResults As Boolean
    Public ReadOnly Property AllowMultipleResponses As Boolean
    Public ReadOnly Property DateEntered As Date
    Public ReadOnly Property LastUpdated As Date

    Public Function GetFormDetails() As Boolean
        Dim oDB As New SqlDatabase(ConnectionString)
        Dim oCmd As DbCommand = oDB.GetSqlStringCommand( _
            "SELECT FormName, FormDescription, Notes, HeaderTemplate, FooterTemplate, Publish, Secure, ShowUser, MultipleResponse, DateEntered, LastUpdated " & _
            "FROM tbl_VSCTForms WHERE FormID = @FormID")
        ' FormID is passed as a typed parameter rather than joined into the SQL text.
        oDB.AddInParameter(oCmd, "@FormID", DbType.Int32, FormID)
        Using dr As IDataReader = oDB.ExecuteReader(oCmd)
            ' Only the first matching row is read. When there is no row, every property keeps the
            ' value it held before the call.
            If Not dr.Read Then Return False
            _FormName = If(IsDBNull(dr("FormName")), "", CStr(dr("FormName")))
            _FormDescription = If(IsDBNull(dr("FormDescription")), "", CStr(dr("FormDescription")))
            _Notes = If(IsDBNull(dr("Notes")), "", CStr(dr("Notes")))
            _HeaderTemplate = If(IsDBNull(dr("HeaderTemplate")), "", CStr(dr("HeaderTemplate")))
            _FooterTemplate = If(IsDBNull(dr("FooterTemplate")), "", CStr(dr("FooterTemplate")))
            _Publish = Not IsDBNull(dr("Publish")) AndAlso CBool(dr("Publish"))
            _Secure = Not IsDBNull(dr("Secure")) AndAlso CBool(dr("Secure"))
            _ShowUsernameInResults = Not IsDBNull(dr("ShowUser")) AndAlso CBool(dr("ShowUser"))
            _AllowMultipleResponses = Not IsDBNull(dr("MultipleResponse")) AndAlso CBool(dr("MultipleResponse"))
            ' A NULL date becomes Nothing, which for Date is Date.MinValue.
            _DateEntered = If(IsDBNull(dr("DateEntered")), Nothing, CDate(dr("DateEntered")))
            _LastUpdated = If(IsDBNull(dr("LastUpdated")), Nothing, CDate(dr("LastUpdated")))
        End Using
        Return True
    End Function

End Class
