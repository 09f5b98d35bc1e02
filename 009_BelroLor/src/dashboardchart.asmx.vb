' Serves dashboard chart data to client script as JSON. Each WebMethod is a thin wrapper that
' forwards to a public Get method. That method opens its own SqlConnection, runs a stored
' procedure or inline SQL, and maps each result row by column position into one of the small
' field-only classes at the end of the file. The only shared state is the connection string and a
' GlobalSettings instance, both created per service instance; the latter supplies display labels
' for record types 1, 4 and 8. No call order is needed between the methods.
Imports System.ComponentModel
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.Script.Services
Imports System.Web.UI
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient

''' <summary>
''' ScriptService lets ASP.NET AJAX call these methods and serialize the returned lists as JSON;
''' GenerateScriptType also emits a client-side UserAllocation type that scripts can construct.
''' </summary>
<System.Web.Script.Services.ScriptService()> _
<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<ToolboxItem(False)> _
<GenerateScriptType(GetType(UserAllocation))>
Public Class dashboardchart
    Inherits System.Web.Services.WebService
    ''' <summary>
    ''' Read once per service instance; each Get method opens and closes its own connection from
    ''' this string rather than sharing one.
    ''' </summary>
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Source of SysLabels, looked up by key to attach singular and plural display names to record
    ''' types 1, 4 and 8.
    ''' </summary>
    Private oGlobalSettings As New GlobalSettings

    ''' <summary>
    ''' The exposed web entry points only forward to the matching Get method; the Get methods are
    ''' Public but not WebMethods, so server code can call them directly without going through the
    ''' service.
    ''' </summary>
    <WebMethod()>
    Public Function UserAllocation(QueueID As String, RecordTypeID As String) As List(Of UserAllocation)
        Return GetUserAllocation(QueueID, RecordTypeID)
    End Function

    <WebMethod()>
    Public Function QueueList(UserID As Integer) As List(Of versaQueue)
        Return GetQueue(UserID)
    End Function

    ''' <summary>
    ''' Runs the assignee-count procedure for one queue and record type and returns one Label/Value
    ''' pair per row, in the order the procedure returns them; no rows gives an empty list, not
    ''' Nothing.
    ''' </summary>
    Public Function GetUserAllocation(QueueID As String, RecordTypeID As String) As List(Of UserAllocation)

        Dim info As New List(Of UserAllocation)
        Using conn As New SqlConnection(strConnect)
            Dim cmd As New SqlCommand

            cmd.Connection = conn
            cmd.CommandText = "sp_Chart_GetCurrentAssignee_By_Queue"
            cmd.CommandType = CommandType.StoredProcedure
            ' Both IDs arrive as strings and are bound as text parameters, so any conversion to
            ' numbers happens in the database.
            cmd.Parameters.AddWithValue("QueueID", QueueID)
            cmd.Parameters.AddWithValue("RecordTypeID", RecordTypeID)

            conn.Open()
            Dim reader As SqlDataReader = cmd.ExecuteReader
            While reader.Read()
                Dim item As New UserAllocation
                ' Columns are read by position: column 0 must be the label and column 1 an integer
                ' count; a NULL in the count column fails the implicit conversion to Integer and
                ' aborts the whole request.
                item.Label = reader(0)
                item.Value = reader(1)
                info.Add(item)
            End While
            reader.Close()
            cmd.Dispose()

            Return info
        End Using
    End Function

    ''' <summary>
    ''' Lists the queues the given user belongs to through tbl_QueueUsers, sorted by queue name; a
    ''' user with no memberships gets an empty list.
    ''' </summary>
    Public Function GetQueue(intUserID As Integer) As List(Of versaQueue)
        Dim info As New List(Of versaQueue)
        Using conn As New SqlConnection(strConnect)
            Dim cmd As New SqlCommand
            Dim strSQLQuery As String

            cmd.Connection = conn
            strSQLQuery = "SELECT tbl_Queues.QueueID, tbl_Queues.QueueName " & _
                "FROM tbl_Queues " & _
                "INNER JOIN tbl_QueueUsers ON tbl_QueueUsers.QueueID = tbl_Queues.QueueID " & _
                "WHERE tbl_QueueUsers.UserID = @UserID " & _
                "ORDER BY tbl_Queues.QueueName"
            cmd.CommandText = strSQLQuery
            cmd.CommandType = CommandType.Text
            ' UserID is bound as a parameter rather than concatenated into the SQL text.
            cmd.Parameters.AddWithValue("@UserID", intUserID)

            conn.Open()
            Dim reader As SqlDataReader = cmd.ExecuteReader
            While reader.Read()
                Dim item As New versaQueue
                ' Ordinals follow the SELECT list, so QueueID is ordinal 0 and QueueName ordinal
                ' 1, even though they are assigned in the opposite order here.
                item.QueueName = reader(1)
                item.QueueID = reader(0)
                info.Add(item)
            End While
            reader.Close()
            cmd.Dispose()

            Return info
        End Using
    End Function

    <WebMethod()>
    Public Function RecordStatistics(QueueID As Integer, RecordTypeID As Integer, DateType As Integer, StartDate As String, EndDate As String) As List(Of RecordStatistics)
        Return GetRecordStatistics(QueueID, RecordTypeID, DateType, StartDate, EndDate)
    End Function

    ''' <summary>
    ''' Returns one row per date bucket from the record history procedure, each with new, updated
    ''' and closed counts; how DateType, StartDate and EndDate shape the buckets is decided by the
    ''' procedure, and the two dates are passed through as unparsed strings.
    ''' </summary>
    Public Function GetRecordStatistics(QueueID As Integer, RecordTypeID As Integer, DateType As Integer, StartDate As String, EndDate As String) As List(Of RecordStatistics)

        Dim stats As New List(Of RecordStatistics)
        Using conn As New SqlConnection(strConnect)
            Dim cmd As New SqlCommand

            cmd.Connection = conn
            cmd.CommandText = "sp_Chart_RecordHistoryCount"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.AddWithValue("QueueID", QueueID)
            cmd.Parameters.AddWithValue("RecordTypeID", RecordTypeID)
            cmd.Parameters.AddWithValue("DateType", DateType)
            cmd.Parameters.AddWithValue("StartDate", StartDate)
            cmd.Parameters.AddWithValue("EndDate", EndDate)

            conn.Open()
            Dim reader As SqlDataReader = cmd.ExecuteReader
            While reader.Read()
                Dim stat As New RecordStatistics
                stat.RecordTypeID = reader(0)
                ' TheDate is kept as a string, so whatever date text the procedure returns reaches
                ' the chart unchanged.
                stat.TheDate = reader(1)
                stat.NewCalls = reader(2)
                stat.UpdatedCalls = reader(3)
                stat.ClosedCalls = reader(4)

                ' Chooses labels from the requested RecordTypeID, not the row's own column 0, so
                ' every row gets the same pair; for example RecordTypeID 4 gives SysLabel33 and
                ' SysLabel36, while an ID outside 1, 4 and 8 leaves both labels Nothing.
                Select Case RecordTypeID
                    Case 1
                        stat.SingleRecordLabel = oGlobalSettings.SysLabels("SysLabel1")
                        stat.MultiRecordLabel = oGlobalSettings.SysLabels("SysLabel21")
                    Case 4
                        stat.SingleRecordLabel = oGlobalSettings.SysLabels("SysLabel33")
                        stat.MultiRecordLabel = oGlobalSettings.SysLabels("SysLabel36")
                    Case 8
                        stat.SingleRecordLabel = oGlobalSettings.SysLabels("SysLabel41")
                        stat.MultiRecordLabel = oGlobalSettings.SysLabels("SysLabel44")
                End Select

                stats.Add(stat)
            End While
            reader.Close()
            cmd.Dispose()

            Return stats
        End Using
    End Function

    <WebMethod()>
    Public Function GlobalSummaryCount() As List(Of GlobalSummaryCount)
        Return GetGlobalSummaryCount()
    End Function

    ''' <summary>
    ''' Builds one summary row per record type in a single round trip: three SELECTs of COUNT
    ''' subqueries joined by UNION, with record types 1, 4 and 8 drawn from calls, problems and
    ''' change requests respectively.
    ''' </summary>
    Private Function GetGlobalSummaryCount() As List(Of GlobalSummaryCount)

        Dim records As List(Of belroLor.GlobalSummaryCount)
        Dim sqlStatement As String = String.Empty
        Dim info As New List(Of belroLor.GlobalSummaryCount)

        ' Every subquery joins tbl_Queues with QueueStatus = 1, so records in other queues are
        ' left out of all counts. Current is statuses 1, 2, 7 and 4, so New (1) and Pending (4)
        ' are subsets of it. Overdue compares in seconds: a DueDate 30 seconds ago gives DATEDIFF
        ' 30 and counts, while one due exactly now gives 0 and does not. DueToday needs DueDate on
        ' today's calendar day, earlier or later, so a record can count as both Overdue and
        ' DueToday. IsUnread counts audit rows, so one record can add several.
        sqlStatement = "" & _
            "SELECT 1 As RecordTypeID, " & _
            "(SELECT COUNT(dbo.tbl_Calls.CallID) FROM dbo.tbl_Calls INNER JOIN tbl_Queues ON (tbl_Queues.QueueID = tbl_Calls.QueueID AND tbl_Queues.QueueStatus = 1) WHERE (dbo.tbl_Calls.CallStatusID = 1)) As [New], " & _
            "(SELECT COUNT(dbo.tbl_Calls.CallID) FROM dbo.tbl_Calls INNER JOIN tbl_Queues ON (tbl_Queues.QueueID = tbl_Calls.QueueID AND tbl_Queues.QueueStatus = 1) WHERE (dbo.tbl_Calls.CallStatusID IN (1, 2, 7, 4))) As [Current], " & _
            "(SELECT COUNT(dbo.tbl_Calls.CallID) FROM dbo.tbl_Calls INNER JOIN tbl_Queues ON (tbl_Queues.QueueID = tbl_Calls.QueueID AND tbl_Queues.QueueStatus = 1) WHERE (dbo.tbl_Calls.CallStatusID IN (1, 2, 7, 4)) AND (DATEDIFF(ss, dbo.tbl_Calls.DueDate, GETDATE()) > 0)) As [Overdue], " & _
            "(SELECT COUNT(dbo.tbl_Calls.CallID) FROM dbo.tbl_Calls INNER JOIN tbl_Queues ON (tbl_Queues.QueueID = tbl_Calls.QueueID AND tbl_Queues.QueueStatus = 1) WHERE (dbo.tbl_Calls.CallStatusID IN (1, 2, 7, 4)) AND (DATEDIFF(dd, dbo.tbl_Calls.DueDate, GETDATE()) = 0) AND (DATEDIFF(MM, dbo.tbl_Calls.DueDate, GETDATE()) = 0) AND (DATEDIFF(yy, dbo.tbl_Calls.DueDate, GETDATE()) = 0)) As [DueToday], " & _
            "(SELECT COUNT(dbo.tbl_Calls.CallID) FROM dbo.tbl_Calls INNER JOIN tbl_Queues ON (tbl_Queues.QueueID = tbl_Calls.QueueID AND tbl_Queues.QueueStatus = 1) WHERE (dbo.tbl_Calls.CallStatusID = 4)) As [Pending], " & _
            "(SELECT COUNT(dbo.tbl_Calls.CallID) FROM dbo.tbl_Calls INNER JOIN tbl_Queues ON (tbl_Queues.QueueID = tbl_Calls.QueueID AND tbl_Queues.QueueStatus = 1) WHERE (dbo.tbl_Calls.CallStatusID = 5)) As [Stalled], " & _
            "(SELECT COUNT(dbo.tbl_CallAudit.CallID) FROM dbo.tbl_CallAudit INNER JOIN dbo.tbl_Calls ON dbo.tbl_CallAudit.CallID = dbo.tbl_Calls.CallID INNER JOIN tbl_Queues ON (tbl_Queues.QueueID = tbl_Calls.QueueID AND tbl_Queues.QueueStatus = 1) WHERE (dbo.tbl_CallAudit.ActionID IN (19, 76, 32, 263)) AND (dbo.tbl_CallAudit.IsUnRead = 1)) As [IsUnread] " & _
            "UNION SELECT 4 As RecordTypeID, " & _
            "(SELECT COUNT(dbo.tbl_Problems.ProblemID) FROM dbo.tbl_Problems INNER JOIN tbl_Queues ON (tbl_Queues.QueueID = tbl_Problems.QueueID AND tbl_Queues.QueueStatus = 1) WHERE (dbo.tbl_Problems.ProblemStatusID = 1)) As [New], " & _
            "(SELECT COUNT(dbo.tbl_Problems.ProblemID) FROM dbo.tbl_Problems INNER JOIN tbl_Queues ON (tbl_Queues.QueueID = tbl_Problems.QueueID AND tbl_Queues.QueueStatus = 1) WHERE (dbo.tbl_Problems.ProblemStatusID IN (1, 2, 7, 4))) As [Current], " & _
            "(SELECT COUNT(dbo.tbl_Problems.ProblemID) FROM dbo.tbl_Problems INNER JOIN tbl_Queues ON (tbl_Queues.QueueID = tbl_Problems.QueueID AND tbl_Queues.QueueStatus = 1) WHERE (dbo.tbl_Problems.ProblemStatusID IN (1, 2, 7, 4)) AND (DATEDIFF(ss, dbo.tbl_Problems.DueDate, GETDATE()) > 0)) As [Overdue], " & _
            "(SELECT COUNT(dbo.tbl_Problems.ProblemID) FROM dbo.tbl_Problems INNER JOIN tbl_Queues ON (tbl_Queues.QueueID = tbl_Problems.QueueID AND tbl_Queues.QueueStatus = 1) WHERE (dbo.tbl_Problems.ProblemStatusID IN (1, 2, 7, 4)) AND (DATEDIFF(dd, dbo.tbl_Problems.DueDate, GETDATE()) = 0) AND (DATEDIFF(MM, dbo.tbl_Problems.DueDate, GETDATE()) = 0) AND (DATEDIFF(yy, dbo.tbl_Problems.DueDate, GETDATE()) = 0)) As [DueToday], " & _
            "(SELECT COUNT(dbo.tbl_Problems.ProblemID) FROM dbo.tbl_Problems INNER JOIN tbl_Queues ON (tbl_Queues.QueueID = tbl_Problems.QueueID AND tbl_Queues.QueueStatus = 1) WHERE (dbo.tbl_Problems.ProblemStatusID = 4)) As [Pending], " & _
            "(SELECT COUNT(dbo.tbl_Problems.ProblemID) FROM dbo.tbl_Problems INNER JOIN tbl_Queues ON (tbl_Queues.QueueID = tbl_Problems.QueueID AND tbl_Queues.QueueStatus = 1) WHERE (dbo.tbl_Problems.ProblemStatusID = 5)) As [Stalled], " & _
            "(SELECT COUNT(dbo.tbl_ProblemAudit.ProblemID) FROM dbo.tbl_ProblemAudit INNER JOIN dbo.tbl_Problems ON dbo.tbl_ProblemAudit.ProblemID = dbo.tbl_Problems.ProblemID INNER JOIN tbl_Queues ON (tbl_Queues.QueueID = tbl_Problems.QueueID AND tbl_Queues.QueueStatus = 1) WHERE (dbo.tbl_ProblemAudit.ActionID IN (76, 132, 264)) AND (dbo.tbl_ProblemAudit.IsUnRead = 1)) As [IsUnread] " & _
            "UNION SELECT 8 As RecordTypeID, " & _
            "(SELECT COUNT(dbo.tbl_ChangeRequests.ChangeRequestID) FROM dbo.tbl_ChangeRequests INNER JOIN tbl_Queues ON (tbl_Queues.QueueID = tbl_ChangeRequests.QueueID AND tbl_Queues.QueueStatus = 1) WHERE (dbo.tbl_ChangeRequests.ChangeRequestStatusID = 1)) As [New], " & _
            "(SELECT COUNT(dbo.tbl_ChangeRequests.ChangeRequestID) FROM dbo.tbl_ChangeRequests INNER JOIN tbl_Queues ON (tbl_Queues.QueueID = tbl_ChangeRequests.QueueID AND tbl_Queues.QueueStatus = 1) WHERE (dbo.tbl_ChangeRequests.ChangeRequestStatusID IN (1, 2, 7, 4))) As [Current], " & _
            "(SELECT COUNT(dbo.tbl_ChangeRequests.ChangeRequestID) FROM dbo.tbl_ChangeRequests INNER JOIN tbl_Queues ON (tbl_Queues.QueueID = tbl_ChangeRequests.QueueID AND tbl_Queues.QueueStatus = 1) WHERE (dbo.tbl_ChangeRequests.ChangeRequestStatusID IN (1, 2, 7, 4)) AND (DATEDIFF(ss, dbo.tbl_ChangeRequests.DueDate, GETDATE()) > 0)) As [Overdue], " & _
            "(SELECT COUNT(dbo.tbl_ChangeRequests.ChangeRequestID) FROM dbo.tbl_ChangeRequests INNER JOIN tbl_Queues ON (tbl_Queues.QueueID = tbl_ChangeRequests.QueueID AND tbl_Queues.QueueStatus = 1) WHERE (dbo.tbl_ChangeRequests.ChangeRequestStatusID IN (1, 2, 7, 4)) AND (DATEDIFF(dd, dbo.tbl_ChangeRequests.DueDate, GETDATE()) = 0) AND (DATEDIFF(MM, dbo.tbl_ChangeRequests.DueDate, GETDATE()) = 0) AND (DATEDIFF(yy, dbo.tbl_ChangeRequests.DueDate, GETDATE()) = 0)) As [DueToday], " & _
            "(SELECT COUNT(dbo.tbl_ChangeRequests.ChangeRequestID) FROM dbo.tbl_ChangeRequests INNER JOIN tbl_Queues ON (tbl_Queues.QueueID = tbl_ChangeRequests.QueueID AND tbl_Queues.QueueStatus = 1) WHERE (dbo.tbl_ChangeRequests.ChangeRequestStatusID = 4)) As [Pending], " & _
            "(SELECT COUNT(dbo.tbl_ChangeRequests.ChangeRequestID) FROM dbo.tbl_ChangeRequests INNER JOIN tbl_Queues ON (tbl_Queues.QueueID = tbl_ChangeRequests.QueueID AND tbl_Queues.QueueStatus = 1) WHERE (dbo.tbl_ChangeRequests.ChangeRequestStatusID = 5)) As [Stalled], " & _
            "(SELECT COUNT(dbo.tbl_ChangeRequestAudit.ChangeRequestID) FROM dbo.tbl_ChangeRequestAudit INNER JOIN dbo.tbl_ChangeRequests ON dbo.tbl_ChangeRequestAudit.ChangeRequestID = dbo.tbl_ChangeRequests.ChangeRequestID INNER JOIN tbl_Queues ON (tbl_Queues.QueueID = tbl_ChangeRequests.QueueID AND tbl_Queues.QueueStatus = 1) WHERE (dbo.tbl_ChangeRequestAudit.ActionID IN (76, 241, 265)) AND (dbo.tbl_ChangeRequestAudit.IsUnRead = 1)) As [IsUnread] " & _
            ""

        If sqlStatement <> "" Then
            Dim db As Database
            db = New SqlDatabase(strConnect)
            ' ExecuteReader returns an IDataReader, which is cast to SqlDataReader; with
            ' SqlDatabase the reader comes from SqlClient, so the cast holds.
            Dim reader As SqlDataReader = CType(db.ExecuteReader(CommandType.Text, sqlStatement), SqlDataReader)

            While reader.Read()
                Dim stat As New belroLor.GlobalSummaryCount
                ' Ordinals follow the SELECT list: RecordTypeID, New, Current, Overdue, DueToday,
                ' Pending, Stalled, IsUnread. The query has no ORDER BY, so callers should
                ' identify rows by RecordTypeID rather than by position.
                stat.RecordTypeID = reader(0)
                stat.NewRecs = reader(1)
                stat.Current = reader(2)
                stat.Overdue = reader(3)
                stat.DueToday = reader(4)
                stat.Pending = reader(5)
                stat.Stalled = reader(6)
                stat.UnreadEmails = reader(7)
                ' Here the label choice uses each row's own RecordTypeID, so the three rows get
                ' three different label pairs.
                Select Case stat.RecordTypeID
                    Case 1
                        stat.SingleRecordLabel = oGlobalSettings.SysLabels("SysLabel1")
                        stat.MultiRecordLabel = oGlobalSettings.SysLabels("SysLabel21")
                    Case 4
                        stat.SingleRecordLabel = oGlobalSettings.SysLabels("SysLabel33")
                        stat.MultiRecordLabel = oGlobalSettings.SysLabels("SysLabel36")
                    Case 8
                        stat.SingleRecordLabel = oGlobalSettings.SysLabels("SysLabel41")
                        stat.MultiRecordLabel = oGlobalSettings.SysLabels("SysLabel44")
                End Select

                info.Add(stat)
            End While

            reader.Close()

            records = info
        Else
            records = info
        End If

        Return records
    End Function

End Class

''' <summary>
''' Label/Value pair for one chart slice; the public fields are what the JSON serializer emits.
''' </summary>
Public Class UserAllocation
    Public Label As String
    Public Value As Integer
End Class

''' <summary>
''' Queue entry for a selection list, filled by GetQueue.
''' </summary>
Public Class versaQueue
    Public QueueName As String
    Public QueueID As Integer
End Class

''' <summary>
''' One date bucket of record activity; the two label fields carry the same values on every row of a
''' result.
''' </summary>
Public Class RecordStatistics
    Public RecordTypeID As Integer
    Public TheDate As String
    Public NewCalls As Integer
    Public UpdatedCalls As Integer
    Public ClosedCalls As Integer
    Public SingleRecordLabel As String
    Public MultiRecordLabel As String
End Class

''' <summary>
''' Dashboard totals for one record type; NewRecs holds the query's New column and UnreadEmails its
''' IsUnread column.
''' </summary>
Public Class GlobalSummaryCount
    Public SingleRecordLabel As String
    Public MultiRecordLabel As String
    Public RecordTypeID As Integer
    Public NewRecs As Integer
    Public Current As Integer
    Public Overdue As Integer
    Public DueToday As Integer
    Public Pending As Integer
    Public Stalled As Integer
    Public UnreadEmails As Integer
End Class
