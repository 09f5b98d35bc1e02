''' <summary>
''' The heartbeat row of the Windows services (tbl_ServiceState, RecID 1): the last time each service reported
''' and whether a restart was asked for. A column the database does not hold reads as never reported.
''' </summary>
Public Class ServiceState

    Private _strConnectionString As String = ""
    ''' <summary>
    ''' Maps column name to last report time, filled by ReadState from every non-NULL Date column of
    ''' the row. The comparer ignores case, so a lookup key matches the column however it is
    ''' capitalised.
    ''' </summary>
    Protected _htTimes As New Hashtable(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Maps column name to value for every non-NULL Boolean column, keyed by the full column name,
    ''' e.g. "ObnoTiaRestart".
    ''' </summary>
    Protected _htRestart As New Hashtable(StringComparer.OrdinalIgnoreCase)

    Public WriteOnly Property ConnectionString() As String
        Set(ByVal value As String)
            _strConnectionString = value
        End Set
    End Property

    ''' <summary>Reads the row; False when there is none.</summary>
    Public Function GetServiceState() As Boolean
        Return ReadState("tbl_ServiceState")
    End Function

    Protected Function ReadState(ByVal strTable As String) As Boolean
        Dim blnFound As Boolean = False
        ' Cleared before each read, so a column that has since become NULL reads as unset instead
        ' of keeping its old value.
        _htTimes.Clear()
        _htRestart.Clear()
        Dim objDB As New SqlDatabase(_strConnectionString)
        ' strTable is pasted into the SQL text; only RecID is passed as a parameter.
        Dim objCommand As DbCommand = objDB.GetSqlStringCommand("SELECT * FROM " & strTable & " WHERE RecID = @RecID")
        objDB.AddInParameter(objCommand, "@RecID", DbType.Int32, 1)
        Using objReader As IDataReader = objDB.ExecuteReader(objCommand)
            If objReader.Read Then
                ' Columns are sorted by their runtime type alone: Date values go to _htTimes,
                ' Boolean values to _htRestart, and all others, such as RecID, are skipped.
                For i As Integer = 0 To objReader.FieldCount - 1
                    If Not IsDBNull(objReader(i)) Then
                        If TypeOf objReader(i) Is Date Then
                            _htTimes(objReader.GetName(i)) = CDate(objReader(i))
                        ElseIf TypeOf objReader(i) Is Boolean Then
                            _htRestart(objReader.GetName(i)) = CBool(objReader(i))
                        End If
                    End If
                Next
                ' The row counts as found even when every column in it is NULL.
                blnFound = True
            End If
        End Using
        objCommand.Dispose()
        Return blnFound
    End Function

    Protected Function LastReport(ByVal strService As String) As Date
        ' A Hashtable returns Nothing for a missing key, so an absent, NULL or non-Date column, or
        ' a read that has not happened yet, gives Date.MinValue.
        If _htTimes(strService) Is Nothing Then Return Date.MinValue
        Return CDate(_htTimes(strService))
    End Function

    Protected Function RestartPending(ByVal strService As String) As Boolean
        ' The column name is the service name plus "Restart", e.g. "BriteLio" becomes
        ' "BriteLioRestart"; when that entry is missing, the result is False.
        If _htRestart(strService & "Restart") Is Nothing Then Return False
        Return CBool(_htRestart(strService & "Restart"))
    End Function

    ''' <summary>
    ''' These properties read only the cached tables, so GetServiceState must be called first.
    ''' </summary>
    Public ReadOnly Property DalvaRia() As Date
        Get
            Return LastReport("DalvaRia")
        End Get
    End Property

    Public ReadOnly Property ObnoTia() As Date
        Get
            Return LastReport("ObnoTia")
        End Get
    End Property

    Public ReadOnly Property BelroLorScheduler() As Date
        Get
            Return LastReport("BelroLorScheduler")
        End Get
    End Property

    Public ReadOnly Property BelroLorReplication() As Date
        Get
            Return LastReport("BelroLorReplication")
        End Get
    End Property

    Public ReadOnly Property BelroLorServiceMonitor() As Date
        Get
            Return LastReport("BelroLorServiceMonitor")
        End Get
    End Property

    Public ReadOnly Property DalvaRiaRestart() As Boolean
        Get
            Return RestartPending("DalvaRia")
        End Get
    End Property

    Public ReadOnly Property ObnoTiaRestart() As Boolean
        Get
            Return RestartPending("ObnoTia")
        End Get
    End Property

    Public ReadOnly Property BelroLorSchedulerRestart() As Boolean
        Get
            Return RestartPending("BelroLorScheduler")
        End Get
    End Property

End Class

''' <summary>The heartbeat row of the CRM services (tbl_VCRMServiceState, RecID 1, in the CRM database).</summary>
Public Class CRMServiceState
    Inherits ServiceState

    ''' <summary>
    ''' Shadows, not Overrides: through a ServiceState-typed reference, GetServiceState still reads
    ''' tbl_ServiceState, even on a CRMServiceState object.
    ''' </summary>
    Public Shadows Function GetServiceState() As Boolean
        Return ReadState("tbl_VCRMServiceState")
    End Function

    Public ReadOnly Property BriteLio() As Date
        Get
            Return LastReport("BriteLio")
        End Get
    End Property

    Public ReadOnly Property velveRexMailIn() As Date
        Get
            ' The key's capitals differ from the property name, but the case-insensitive tables
            ' match the column either way.
            Return LastReport("VelveRexMailIn")
        End Get
    End Property

    Public ReadOnly Property BriteLioRestart() As Boolean
        Get
            Return RestartPending("BriteLio")
        End Get
    End Property

    Public ReadOnly Property velveRexMailInRestart() As Boolean
        Get
            Return RestartPending("VelveRexMailIn")
        End Get
    End Property

End Class
