' Opens SQL Server connections, builds parameterized commands for the CRM classes and turns reader
' values back into plain .NET values. A class opens a connection with CRMConnect, then passes
' alternating names and values to a command helper. The helper hands each pair to CRMAddParam,
' which picks the SQL type and maps blank values to NULL. The reader converters undo that mapping,
' so a value saved blank reads back blank.
Imports System.Configuration

''' <summary>
''' Database helpers shared by the CRM classes (tbl_VCRM* tables). Every value goes in as a
''' SqlParameter. A NULL column reads as "", 0, False, Date.MinValue or Guid.Empty.
''' </summary>
Friend Module CRMData

    ''' <summary>
    ''' The connection string a class was given, or else the DSN connection string of the
    ''' application's config file.
    ''' </summary>
    Friend Function CRMConnect(ByVal strConnectionString As String) As SqlConnection
        ' Only an empty string falls back to the config entry. When there is no DSN entry either,
        ' the empty string is used as it is.
        If strConnectionString = "" AndAlso ConfigurationManager.ConnectionStrings("DSN") IsNot Nothing Then
            strConnectionString = ConfigurationManager.ConnectionStrings("DSN").ConnectionString
        End If
        Dim cn As New SqlConnection(strConnectionString)
        ' The connection is returned already open. The caller owns it and closes it; the CRM
        ' classes here wrap it in Using.
        cn.Open()
        Return cn
    End Function

    Friend Function CRMNewCommand(ByVal cn As SqlConnection, ByVal strSQL As String, ByVal ParamArray NamesAndValues() As Object) As SqlCommand
        Dim cmd As New SqlCommand(strSQL, cn)
        ' Names sit at even indexes, each followed by its value. Stopping at Length - 2 drops an
        ' unpaired last name; for example, three items give only the pair at indexes 0 and 1.
        For i As Integer = 0 To NamesAndValues.Length - 2 Step 2
            CRMAddParam(cmd, CStr(NamesAndValues(i)), NamesAndValues(i + 1))
        Next
        Return cmd
    End Function

    ''' <summary>Nothing, an empty Guid as a key of nothing and Date.MinValue are written as NULL.</summary>
    Friend Sub CRMAddParam(ByVal cmd As SqlCommand, ByVal strName As String, ByVal Value As Object)
        Dim p As SqlParameter
        If Value Is Nothing Then
            p = New SqlParameter(strName, SqlDbType.NVarChar)
            p.Value = DBNull.Value
        ElseIf TypeOf Value Is Date Then
            p = New SqlParameter(strName, SqlDbType.DateTime)
            If CDate(Value) = Date.MinValue Then p.Value = DBNull.Value Else p.Value = Value
        ElseIf TypeOf Value Is Guid Then
            p = New SqlParameter(strName, SqlDbType.UniqueIdentifier)
            If CType(Value, Guid).Equals(Guid.Empty) Then p.Value = DBNull.Value Else p.Value = Value
        ElseIf TypeOf Value Is Boolean Then
            p = New SqlParameter(strName, SqlDbType.Bit)
            p.Value = Value
        ElseIf TypeOf Value Is Integer Then
            p = New SqlParameter(strName, SqlDbType.Int)
            p.Value = Value
        ElseIf TypeOf Value Is Double OrElse TypeOf Value Is Decimal Then
            p = New SqlParameter(strName, SqlDbType.Float)
            p.Value = CDbl(Value)
        Else
            ' Any other type, Long or Short among them, is sent as text through CStr.
            p = New SqlParameter(strName, SqlDbType.NVarChar)
            p.Value = CStr(Value)
        End If
        cmd.Parameters.Add(p)
    End Sub

    Friend Function CRMExists(ByVal cn As SqlConnection, ByVal strSQL As String, ByVal ParamArray NamesAndValues() As Object) As Boolean
        Using cmd As SqlCommand = CRMNewCommand(cn, strSQL, NamesAndValues)
            Using dr As SqlDataReader = cmd.ExecuteReader()
                ' True as soon as the query returns one row; the columns themselves are never
                ' read.
                Return dr.Read()
            End Using
        End Using
    End Function

    Friend Function CRMExecute(ByVal cn As SqlConnection, ByVal strSQL As String, ByVal ParamArray NamesAndValues() As Object) As Integer
        Using cmd As SqlCommand = CRMNewCommand(cn, strSQL, NamesAndValues)
            ' Returns the number of rows affected.
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>True when the reader has the column; queries set up by users may leave some out.</summary>
    Friend Function CRMHasColumn(ByVal dr As IDataRecord, ByVal strName As String) As Boolean
        For i As Integer = 0 To dr.FieldCount - 1
            ' The name comparison ignores case.
            If String.Compare(dr.GetName(i), strName, True) = 0 Then Return True
        Next
        Return False
    End Function

    Friend Function CRMStr(ByVal Value As Object) As String
        If Value Is Nothing OrElse IsDBNull(Value) Then Return ""
        Return Value.ToString()
    End Function

    Friend Function CRMInt(ByVal Value As Object) As Integer
        If Value Is Nothing OrElse IsDBNull(Value) Then Return 0
        Return CInt(Value)
    End Function

    Friend Function CRMDbl(ByVal Value As Object) As Double
        If Value Is Nothing OrElse IsDBNull(Value) Then Return 0
        Return CDbl(Value)
    End Function

    Friend Function CRMBool(ByVal Value As Object) As Boolean
        If Value Is Nothing OrElse IsDBNull(Value) Then Return False
        ' Text counts as true only for "1" or "True" in any case. Any other text, "yes" included,
        ' is False.
        If TypeOf Value Is String Then Return (CStr(Value) = "1" OrElse String.Compare(CStr(Value), "True", True) = 0)
        Return CBool(Value)
    End Function

    Friend Function CRMDate(ByVal Value As Object) As Date
        If Value Is Nothing OrElse IsDBNull(Value) Then Return Date.MinValue
        If TypeOf Value Is String Then
            ' Text that does not parse as a date becomes Date.MinValue, which CRMAddParam would
            ' write back as NULL.
            If IsDate(Value) Then Return CDate(Value)
            Return Date.MinValue
        End If
        Return CDate(Value)
    End Function

    Friend Function CRMGuid(ByVal Value As Object) As Guid
        If Value Is Nothing OrElse IsDBNull(Value) Then Return Guid.Empty
        If TypeOf Value Is Guid Then Return CType(Value, Guid)
        Dim g As Guid
        ' Text that is not a valid Guid becomes Guid.Empty.
        If Guid.TryParse(CStr(Value), g) Then Return g
        Return Guid.Empty
    End Function

    ''' <summary>First and last name of a belroLor user (tbl_Users), "" for none.</summary>
    Friend Function CRMUserName(ByVal cn As SqlConnection, ByVal intUserID As Integer) As String
        ' User 0 means none and skips the query. Trim removes the space when one name is blank, so
        ' "Ann" and "" give "Ann".
        If intUserID = 0 Then Return ""
        Using cmd As SqlCommand = CRMNewCommand(cn, "SELECT FirstName, LastName FROM tbl_Users WHERE UserID = @UserID", "@UserID", intUserID)
            Using dr As SqlDataReader = cmd.ExecuteReader()
                If dr.Read() Then Return Trim(CRMStr(dr("FirstName")) & " " & CRMStr(dr("LastName")))
            End Using
        End Using
        Return ""
    End Function

End Module
