' Maps one tbl_Reports row, keyed by ReportID, onto the public properties through the Enterprise
' Library SqlDatabase. GetReportDetails copies the columns in (ReportName to Name, ReportTypeID to
' TypeID). SetReportDetails writes the same properties back, inserting or updating by ID and
' reading the key from the statement's final SELECT into ID. ConnectionString must be set before
' either call.
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

''' <summary>
''' One saved report definition (tbl_Reports): GetReportDetails loads ID, SetReportDetails saves it,
''' an ID of 0 making a new report (its new number is left in ID). tbl_Reports keeps no creation date,
''' so DateEntered stays Nothing; LastUpdated is stamped on every save.
''' </summary>
Public Class ReportDetails

    Public Property ConnectionString As String
    Public Property ID As Integer
    Public Property Name As String = ""
    Public Property Description As String = ""
    Public Property Report As String = ""
    Public Property TypeID As Integer
    Public Property Security As Integer
    Public Property Status As Boolean

    Public ReadOnly Property DateEntered As Date
        Get
            Return Nothing
        End Get
    End Property

    Private datLastUpdated As Date
    Public ReadOnly Property LastUpdated As Date
        Get
            Return datLastUpdated
        End Get
    End Property

    Public Function GetReportDetails() As Boolean
        Dim oDB As New SqlDatabase(ConnectionString)
        Dim oCmd As DbCommand = oDB.GetSqlStringCommand( _
            "SELECT ReportName, Description, Report, ReportTypeID, Security, Status, LastUpdated FROM tbl_Reports WHERE ReportID = @ReportID")
        oDB.AddInParameter(oCmd, "@ReportID", DbType.Int32, ID)
        Using dr As IDataReader = oDB.ExecuteReader(oCmd)
            ' No row returns False and leaves the properties untouched.
            If Not dr.Read Then Return False
            Name = If(IsDBNull(dr("ReportName")), "", CStr(dr("ReportName")))
            Description = If(IsDBNull(dr("Description")), "", CStr(dr("Description")))
            Report = If(IsDBNull(dr("Report")), "", CStr(dr("Report")))
            TypeID = If(IsDBNull(dr("ReportTypeID")), 0, CInt(dr("ReportTypeID")))
            Security = If(IsDBNull(dr("Security")), 0, CInt(dr("Security")))
            ' Status is stored as an integer: any non-zero value reads as True, and a save writes
            ' 1 or 0.
            Status = Not IsDBNull(dr("Status")) AndAlso CInt(dr("Status")) <> 0
            datLastUpdated = If(IsDBNull(dr("LastUpdated")), Nothing, CDate(dr("LastUpdated")))
        End Using
        Return True
    End Function

    Public Sub SetReportDetails()
        Dim oDB As New SqlDatabase(ConnectionString)
        Dim oCmd As DbCommand
        If ID = 0 Then
            ' SCOPE_IDENTITY() returns the identity made by this INSERT as a decimal, which the
            ' reader below turns into an Integer.
            oCmd = oDB.GetSqlStringCommand( _
                "INSERT INTO tbl_Reports (ReportName, Description, Report, ReportTypeID, Security, Status, LastUpdated) " & _
                "VALUES (@ReportName, @Description, @Report, @ReportTypeID, @Security, @Status, GETDATE()); SELECT SCOPE_IDENTITY()")
        Else
            ' The trailing SELECT returns the ID whether or not a row matched, so ID stays the
            ' same after an update.
            oCmd = oDB.GetSqlStringCommand( _
                "UPDATE tbl_Reports SET ReportName = @ReportName, Description = @Description, Report = @Report, ReportTypeID = @ReportTypeID, " & _
                "Security = @Security, Status = @Status, LastUpdated = GETDATE() WHERE ReportID = @ReportID; SELECT @ReportID")
            oDB.AddInParameter(oCmd, "@ReportID", DbType.Int32, ID)
        End If
        oDB.AddInParameter(oCmd, "@ReportName", DbType.String, If(Name, ""))
        oDB.AddInParameter(oCmd, "@Description", DbType.String, If(Description, ""))
        oDB.AddInParameter(oCmd, "@Report", DbType.String, If(Report, ""))
        oDB.AddInParameter(oCmd, "@ReportTypeID", DbType.Int32, TypeID)
        oDB.AddInParameter(oCmd, "@Security", DbType.Int32, Security)
        oDB.AddInParameter(oCmd, "@Status", DbType.Int32, If(Status, 1, 0))
        Using dr As IDataReader = oDB.ExecuteReader(oCmd)
            ' The IsDBNull check keeps ID at 0 if the SELECT yields NULL; e.g. a new report whose
            ' identity is 17 leaves ID at 17.
            If dr.Read AndAlso Not IsDBNull(dr(0)) Then ID = CInt(dr(0))
        End Using
        ' Uses the web server's clock, while the stored column takes the database server's
        ' GETDATE(), so the two can differ slightly until the next load.
        datLastUpdated = Now
    End Sub

End Class
