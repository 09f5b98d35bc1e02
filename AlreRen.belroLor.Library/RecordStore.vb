Imports System.Data.SqlClient
Imports System.Reflection

''' <summary>
''' Reads and writes the rows behind the record classes (calls, problems, change requests, tasks,
''' queues, templates). A row is matched to the public properties of the same name, or to the
''' property named in the class's column aliases ("Column=Property;..."). Only the columns the table
''' has are written, and every value goes in as a parameter.
''' </summary>
Friend Module RecordStore

    ' Column names and .NET types per connection and table, read once from the table itself.
    Private ReadOnly colTableColumns As New Dictionary(Of String, Dictionary(Of String, Type))(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' The columns of a table with their .NET types, from an empty SELECT on it.
    ''' </summary>
    Friend Function GetTableColumns(ByVal strConnect As String, ByVal strTable As String) As Dictionary(Of String, Type)
        Dim strCacheKey As String = strConnect & "|" & strTable
        SyncLock colTableColumns
            If colTableColumns.ContainsKey(strCacheKey) Then
                Return colTableColumns(strCacheKey)
            End If
        End SyncLock

        Dim colColumns As New Dictionary(Of String, Type)(StringComparer.OrdinalIgnoreCase)
        Using oConnection As New SqlConnection(strConnect)
            oConnection.Open()
            Using oCommand As New SqlCommand("SELECT * FROM " & strTable & " WHERE 1 = 0", oConnection)
                Using oReader As SqlDataReader = oCommand.ExecuteReader()
                    For i As Integer = 0 To oReader.FieldCount - 1
                        colColumns(oReader.GetName(i)) = oReader.GetFieldType(i)
                    Next
                End Using
            End Using
        End Using

        SyncLock colTableColumns
            colTableColumns(strCacheKey) = colColumns
        End SyncLock
        Return colColumns
    End Function

    ''' <summary>
    ''' Column name to property, for the columns that have a writable, non-indexed property.
    ''' </summary>
    Friend Function MapColumns(ByVal oRecord As Object, ByVal colColumns As IEnumerable(Of String), ByVal strAliases As String) As Dictionary(Of String, PropertyInfo)
        Dim colMap As New Dictionary(Of String, PropertyInfo)(StringComparer.OrdinalIgnoreCase)
        Dim colAliases As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim oType As Type = oRecord.GetType()

        If strAliases <> "" Then
            For Each strPair As String In strAliases.Split(";"c)
                Dim arrPair() As String = strPair.Split("="c)
                If arrPair.Length = 2 Then
                    colAliases(arrPair(0).Trim) = arrPair(1).Trim
                End If
            Next
        End If

        For Each strColumn As String In colColumns
            Dim strProperty As String = strColumn
            If colAliases.ContainsKey(strColumn) Then
                strProperty = colAliases(strColumn)
            ElseIf colAliases.ContainsValue(strColumn) Then
                ' The property of this name is fed by another column.
                Continue For
            End If
            Dim oProperty As PropertyInfo = oType.GetProperty(strProperty, BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
            If oProperty IsNot Nothing AndAlso oProperty.CanWrite AndAlso oProperty.CanRead AndAlso oProperty.GetIndexParameters().Length = 0 _
               AndAlso oProperty.Name <> "ConnectionString" Then
                colMap(strColumn) = oProperty
            End If
        Next
        Return colMap
    End Function

    ''' <summary>
    ''' Converts a value read from the database to the type of the property it goes into; a null
    ''' gives the type's empty value ("" for strings).
    ''' </summary>
    Friend Function FromDB(ByVal objValue As Object, ByVal oTarget As Type) As Object
        If objValue Is Nothing OrElse IsDBNull(objValue) Then
            If oTarget Is GetType(String) Then Return String.Empty
            If oTarget.IsValueType Then Return Activator.CreateInstance(oTarget)
            Return Nothing
        End If
        If oTarget.IsInstanceOfType(objValue) Then Return objValue
        If oTarget Is GetType(String) Then
            If TypeOf objValue Is Boolean Then Return IIf(CBool(objValue), "1", "0")
            Return objValue.ToString()
        End If
        If oTarget Is GetType(Boolean) Then
            If TypeOf objValue Is String Then
                Dim strValue As String = CStr(objValue).Trim
                If strValue = "" Then Return False
                If IsNumeric(strValue) Then Return CDbl(strValue) <> 0
                Return CBool(strValue)
            End If
            Return Convert.ToDouble(objValue) <> 0
        End If
        If oTarget Is GetType(Date) Then
            If TypeOf objValue Is String AndAlso Not IsDate(objValue) Then Return Date.MinValue
            Return CDate(objValue)
        End If
        If TypeOf objValue Is String AndAlso CStr(objValue).Trim = "" Then
            Return Activator.CreateInstance(oTarget)
        End If
        If TypeOf objValue Is Boolean Then
            objValue = IIf(CBool(objValue), 1, 0)
        End If
        If oTarget Is GetType(Object) Then Return objValue
        Return Convert.ChangeType(objValue, oTarget)
    End Function

    ''' <summary>
    ''' Converts a property value to a parameter value for a column of the given type. An unset
    ''' date, or an empty string for a non-text column, is written as NULL.
    ''' </summary>
    Friend Function ToDB(ByVal objValue As Object, ByVal oColumnType As Type) As Object
        If objValue Is Nothing Then
            Return DBNull.Value
        End If
        If TypeOf objValue Is Date Then
            If CDate(objValue) = Date.MinValue Then Return DBNull.Value
            If oColumnType Is GetType(String) Then Return Format(CDate(objValue), "yyyy-MM-dd HH:mm:ss")
            Return objValue
        End If
        If oColumnType Is GetType(String) Then
            If TypeOf objValue Is Boolean Then Return IIf(CBool(objValue), "1", "0")
            Return objValue.ToString()
        End If
        If TypeOf objValue Is String Then
            Dim strValue As String = CStr(objValue).Trim
            If strValue = "" Then Return DBNull.Value
            If oColumnType Is GetType(Date) Then
                If IsDate(strValue) Then Return CDate(strValue)
                Return DBNull.Value
            End If
            If oColumnType Is GetType(Boolean) Then
                If IsNumeric(strValue) Then Return CDbl(strValue) <> 0
                Return CBool(strValue)
            End If
            If oColumnType Is GetType(Guid) Then Return New Guid(strValue)
            If Not IsNumeric(strValue) Then Return DBNull.Value
            Return Convert.ChangeType(strValue, oColumnType)
        End If
        If oColumnType Is GetType(Boolean) Then
            Return Convert.ToDouble(objValue) <> 0
        End If
        If TypeOf objValue Is Boolean Then
            If oColumnType Is GetType(Object) Then Return objValue
            Return Convert.ChangeType(IIf(CBool(objValue), 1, 0), oColumnType)
        End If
        Return objValue
    End Function

    ''' <summary>
    ''' Sets the properties of a record from a row.
    ''' </summary>
    Friend Sub FillFromRow(ByVal oRecord As Object, ByVal oRow As DataRow, ByVal strAliases As String)
        Dim colNames As New List(Of String)
        For Each oColumn As DataColumn In oRow.Table.Columns
            colNames.Add(oColumn.ColumnName)
        Next
        For Each oPair As KeyValuePair(Of String, PropertyInfo) In MapColumns(oRecord, colNames, strAliases)
            oPair.Value.SetValue(oRecord, FromDB(oRow(oPair.Key), oPair.Value.PropertyType), Nothing)
        Next
    End Sub

    ''' <summary>
    ''' Loads the row of strTable whose strKeyColumn is objKey into the record. False when there is
    ''' no such row.
    ''' </summary>
    Friend Function LoadRecord(ByVal oRecord As Object, ByVal strConnect As String, ByVal strTable As String, ByVal strKeyColumn As String, ByVal objKey As Object, ByVal strAliases As String) As Boolean
        Dim oTable As DataTable = GetTable(strConnect, "SELECT * FROM " & strTable & " WHERE " & strKeyColumn & " = @Key", New SqlParameter("@Key", objKey))
        If oTable.Rows.Count = 0 Then
            Return False
        End If
        FillFromRow(oRecord, oTable.Rows(0), strAliases)
        Return True
    End Function

    ''' <summary>
    ''' Writes the record to the row of strTable named by its key: an UPDATE, then an INSERT when no
    ''' row was there. For an identity key a new row (key 0) is inserted without it, and the new
    ''' key is returned; otherwise the key given is returned.
    ''' </summary>
    Friend Function SaveRecord(ByVal oRecord As Object, ByVal strConnect As String, ByVal strTable As String, ByVal strKeyColumn As String, ByVal intKey As Integer, ByVal blnIdentity As Boolean, ByVal strAliases As String) As Integer
        Dim colColumns As Dictionary(Of String, Type) = GetTableColumns(strConnect, strTable)
        Dim colMap As Dictionary(Of String, PropertyInfo) = MapColumns(oRecord, colColumns.Keys, strAliases)
        Dim colValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        For Each oPair As KeyValuePair(Of String, PropertyInfo) In colMap
            If String.Compare(oPair.Key, strKeyColumn, True) <> 0 Then
                colValues(oPair.Key) = ToDB(oPair.Value.GetValue(oRecord, Nothing), colColumns(oPair.Key))
            End If
        Next

        Using oConnection As New SqlConnection(strConnect)
            oConnection.Open()

            If intKey <> 0 Then
                If colValues.Count > 0 Then
                    Dim strSQL As String = "UPDATE " & strTable & " SET "
                    Dim i As Integer = 0
                    Using oCommand As New SqlCommand()
                        For Each oPair As KeyValuePair(Of String, Object) In colValues
                            strSQL &= IIf(i > 0, ", ", "") & oPair.Key & " = @p" & i.ToString
                            oCommand.Parameters.AddWithValue("@p" & i.ToString, oPair.Value)
                            i += 1
                        Next
                        strSQL &= " WHERE " & strKeyColumn & " = @Key"
                        oCommand.Parameters.AddWithValue("@Key", intKey)
                        oCommand.CommandText = strSQL
                        oCommand.Connection = oConnection
                        If oCommand.ExecuteNonQuery() > 0 Then
                            Return intKey
                        End If
                    End Using
                Else
                    Using oCommand As New SqlCommand("SELECT COUNT(*) FROM " & strTable & " WHERE " & strKeyColumn & " = @Key", oConnection)
                        oCommand.Parameters.AddWithValue("@Key", intKey)
                        If CInt(oCommand.ExecuteScalar()) > 0 Then Return intKey
                    End Using
                End If
            End If

            ' Not there yet: insert it.
            Using oCommand As New SqlCommand()
                Dim strColumns As String = ""
                Dim strValues As String = ""
                Dim i As Integer = 0
                If Not blnIdentity OrElse intKey <> 0 Then
                    If blnIdentity Then
                        ' An identity key given by the caller cannot be inserted; a new one is made.
                    Else
                        strColumns = strKeyColumn
                        strValues = "@Key"
                        oCommand.Parameters.AddWithValue("@Key", intKey)
                    End If
                End If
                For Each oPair As KeyValuePair(Of String, Object) In colValues
                    strColumns &= IIf(strColumns <> "", ", ", "") & oPair.Key
                    strValues &= IIf(strValues <> "", ", ", "") & "@p" & i.ToString
                    oCommand.Parameters.AddWithValue("@p" & i.ToString, oPair.Value)
                    i += 1
                Next
                oCommand.Connection = oConnection
                If blnIdentity Then
                    oCommand.CommandText = "INSERT INTO " & strTable & " (" & strColumns & ") VALUES (" & strValues & "); SELECT CAST(SCOPE_IDENTITY() AS int)"
                    Dim objNew As Object = oCommand.ExecuteScalar()
                    If objNew Is Nothing OrElse IsDBNull(objNew) Then Return 0
                    Return CInt(objNew)
                Else
                    oCommand.CommandText = "INSERT INTO " & strTable & " (" & strColumns & ") VALUES (" & strValues & ")"
                    If oCommand.ExecuteNonQuery() > 0 Then Return intKey
                    Return 0
                End If
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Runs a query with parameters and returns its first table.
    ''' </summary>
    Friend Function GetTable(ByVal strConnect As String, ByVal strSQL As String, ByVal ParamArray arrParameters() As SqlParameter) As DataTable
        Dim oTable As New DataTable
        Using oConnection As New SqlConnection(strConnect)
            Using oCommand As New SqlCommand(strSQL, oConnection)
                oCommand.Parameters.AddRange(arrParameters)
                Using oAdapter As New SqlDataAdapter(oCommand)
                    oAdapter.Fill(oTable)
                End Using
                oCommand.Parameters.Clear()
            End Using
        End Using
        Return oTable
    End Function

    ''' <summary>
    ''' Runs a statement with parameters and returns the number of rows it touched.
    ''' </summary>
    Friend Function Execute(ByVal strConnect As String, ByVal strSQL As String, ByVal ParamArray arrParameters() As SqlParameter) As Integer
        Using oConnection As New SqlConnection(strConnect)
            oConnection.Open()
            Using oCommand As New SqlCommand(strSQL, oConnection)
                oCommand.Parameters.AddRange(arrParameters)
                Dim intResult As Integer = oCommand.ExecuteNonQuery()
                oCommand.Parameters.Clear()
                Return intResult
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Runs a query with parameters and returns its first value (Nothing when there is none).
    ''' </summary>
    Friend Function Scalar(ByVal strConnect As String, ByVal strSQL As String, ByVal ParamArray arrParameters() As SqlParameter) As Object
        Using oConnection As New SqlConnection(strConnect)
            oConnection.Open()
            Using oCommand As New SqlCommand(strSQL, oConnection)
                oCommand.Parameters.AddRange(arrParameters)
                Dim objResult As Object = oCommand.ExecuteScalar()
                oCommand.Parameters.Clear()
                If IsDBNull(objResult) Then Return Nothing
                Return objResult
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The text of a lookup row (e.g. a status title), or "" when the row or the table is missing.
    ''' </summary>
    Friend Function LookupText(ByVal strConnect As String, ByVal strTable As String, ByVal strTextColumn As String, ByVal strKeyColumn As String, ByVal intKey As Integer) As String
        If intKey = 0 Then Return String.Empty
        Try
            Dim objText As Object = Scalar(strConnect, "SELECT " & strTextColumn & " FROM " & strTable & " WHERE " & strKeyColumn & " = @Key", New SqlParameter("@Key", intKey))
            If objText Is Nothing Then Return String.Empty
            Return objText.ToString()
        Catch ex As SqlException
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' A parameter, with Nothing and unset dates sent as NULL.
    ''' </summary>
    Friend Function Param(ByVal strName As String, ByVal objValue As Object) As SqlParameter
        If objValue Is Nothing OrElse (TypeOf objValue Is Date AndAlso CDate(objValue) = Date.MinValue) Then
            objValue = DBNull.Value
        End If
        Return New SqlParameter(strName, objValue)
    End Function

    ''' <summary>
    ''' Sets every writable, non-indexed property of a record back to its empty value, except the
    ''' connection string.
    ''' </summary>
    Friend Sub ClearRecord(ByVal oRecord As Object)
        For Each oProperty As PropertyInfo In oRecord.GetType().GetProperties(BindingFlags.Public Or BindingFlags.Instance)
            If oProperty.CanWrite AndAlso oProperty.GetIndexParameters().Length = 0 AndAlso oProperty.Name <> "ConnectionString" Then
                oProperty.SetValue(oRecord, FromDB(Nothing, oProperty.PropertyType), Nothing)
            End If
        Next
    End Sub

End Module
