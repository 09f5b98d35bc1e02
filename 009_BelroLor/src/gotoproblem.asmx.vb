' Validates a problem record for a client and reports its daily time worked, following the same
' sequence as the call and change request services. CheckProblem reads the problem row, then
' checks queue membership for the user only if that row was found. It returns validity, status,
' lock holder, membership and the echoed fmode as XML. GetProblemAuditLogCumulative sums a day's
' seconds from the problem audit table, or from the task-level table when a task is given, and
' formats the total as hours and minutes.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Xml

<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<ToolboxItem(False)> _
Public Class gotoproblem
    Inherits System.Web.Services.WebService
    ''' <summary>
    ''' Evaluated per service instance; each web method opens its own SqlDatabase from this string.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString

    <WebMethod()> _
    Public Function CheckProblem(ByVal intProblemID As Integer, ByVal intUserID As Integer, ByVal intFMode As Integer) As XmlDocument

        Dim objXmlDoc As New XmlDocument
        Dim strPayLoad As String = String.Empty
        Dim strSQL As String = String.Empty
        Dim strProblemValid As String = String.Empty
        Dim strUserValid As String = String.Empty
        Dim strLockedBy As String = String.Empty

        Dim intQueueID As Integer = 0
        Dim intGroupID As Integer = 0
        Dim intProblemStatusID As Integer = 0
        Dim intProblemLocked As Integer = 0

        strProblemValid = "False"
        strUserValid = "False"
        strLockedBy = "Unknown"
        intProblemLocked = 0

        Dim db As Database = New SqlDatabase(strConnect)

        ' The subquery yields the lock holder's full name, or null when ProblemLocked is null or
        ' matches no user, in which case "Unknown" is kept.
        strSQL = "SELECT QueueID, GroupID, ProblemStatusID, ProblemLocked, (Select (FirstName + ' ' + LastName) From tbl_Users Where UserID = ProblemLocked) AS LockedBy FROM tbl_Problems WHERE ProblemID = " & intProblemID.ToString
        Dim dtrProblem As SqlDataReader = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        ' When no row exists, the defaults stand: problemvalid and uservalid are false, and status
        ' and lock are 0.
        If dtrProblem.Read Then
            strProblemValid = "True"
            intQueueID = CType(dtrProblem("QueueID"), Integer)
            If Not IsDBNull(dtrProblem("GroupID")) Then intGroupID = CType(dtrProblem("GroupID"), Integer)
            If Not IsDBNull(dtrProblem("ProblemStatusID")) Then intProblemStatusID = CType(dtrProblem("ProblemStatusID"), Integer)
            If Not IsDBNull(dtrProblem("ProblemLocked")) Then
                intProblemLocked = CType(dtrProblem("ProblemLocked"), Integer)
            Else
                intProblemLocked = 0
            End If
            If Not IsDBNull(dtrProblem("LockedBy")) Then
                strLockedBy = CType(dtrProblem("LockedBy"), String)
            End If
        Else
            strProblemValid = "False"
        End If

        dtrProblem.Close()

        ' The queue used for the membership check comes from the problem row, so this runs only
        ' for a found problem.
        If strProblemValid = "True" Then
            strSQL = "SELECT QueueID, UserID, SecProfileID FROM tbl_QueueUsers WHERE QueueID = " & intQueueID.ToString & " AND UserID = " & intUserID.ToString
            dtrProblem = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

            If dtrProblem.Read Then
                'We have a UserID
                strUserValid = "True"
                intQueueID = CType(dtrProblem("QueueID"), Integer)
                intUserID = CType(dtrProblem("UserID"), Integer)
                Dim intSecProfileID As Integer = CType(dtrProblem("SecProfileID"), Integer)
            Else
                'We have no UserID
                strUserValid = "False"
            End If

            ' Closing each reader frees its connection before the next query or the end of the
            ' method.
            dtrProblem.Close()
        End If
        dtrProblem = Nothing
        db = Nothing

        ' The name is escaped here, just before the XML is assembled, so & or < in a user's name
        ' cannot break LoadXml.
        strPayLoad = "<checkproblem><problemdata><problemid>" & intProblemID.ToString & "</problemid><problemstatusid>" & intProblemStatusID.ToString & "</problemstatusid><problemvalid>" & strProblemValid.ToLower & "</problemvalid><uservalid>" & strUserValid.ToLower & "</uservalid><fmode>" & intFMode.ToString & "</fmode><problemlocked>" & intProblemLocked.ToString & "</problemlocked><lockedby>" & System.Security.SecurityElement.Escape(strLockedBy) & "</lockedby></problemdata></checkproblem>"

        objXmlDoc.LoadXml(strPayLoad)
        Return objXmlDoc
    End Function

    <WebMethod()> _
    Public Function GetProblemAuditLogCumulative(ByVal intProblemID As Integer, ByVal intTaskID As Integer, ByVal strCurrentDay As String) As XmlDocument

        Dim strXML As String = ""

        Dim db As Database = New SqlDatabase(strConnect)

        Dim strSQL As String = ""

        'Get audit log cumulative time for a problem
        strSQL = "SELECT SUM(TimeWorked) As TotalTimeWorked FROM tbl_ProblemAudit WHERE ProblemID = " & intProblemID & " AND ActionDate BETWEEN @DayStart AND @DayEnd"
        ' A non-zero task ID moves the sum to tbl_ActionAudit, filtered by the fixed RecordTypeID
        ' 4, the problem as RecordID, and the task. Zero keeps it on tbl_ProblemAudit.
        If intTaskID <> 0 Then
            strSQL = "SELECT SUM(TimeWorked) As TotalTimeWorked FROM tbl_ActionAudit WHERE RecordTypeID = 4 AND RecordID = " & intProblemID & " AND TaskID = " & intTaskID & " AND ActionDate BETWEEN @DayStart AND @DayEnd"
        End If

        Dim cmdAudit As DbCommand = db.GetSqlStringCommand(strSQL)
        ' Both bounds depend on strCurrentDay being a date text the server can convert, and
        ' BETWEEN includes both endpoints.
        db.AddInParameter(cmdAudit, "@DayStart", DbType.String, strCurrentDay & " 00:00:00")
        db.AddInParameter(cmdAudit, "@DayEnd", DbType.String, strCurrentDay & " 23:59:59")

        Dim intHours As Integer = 0
        Dim intMinutes As Integer = 0
        Dim dtrCall As SqlDataReader = CType(db.ExecuteReader(cmdAudit), SqlDataReader)
        If dtrCall.Read Then
            If IsDBNull(dtrCall("TotalTimeWorked")) Then
            Else
                Dim intTimeSeconds As Integer = CType(dtrCall("TotalTimeWorked"), Integer)

                ' For example, 3599 seconds gives 0 hours and Int(59.98) = 59 minutes, so the
                ' reply reads 00:59.
                intHours = Int(intTimeSeconds / 3600)
                intMinutes = Int((intTimeSeconds - (intHours * 3600)) / 60)
            End If
        End If
        dtrCall.Close()
        db = Nothing

        ' Hours and minutes are padded to at least two digits by the "00" format.
        strXML = "<AuditLogCumulative>" & _
                                "<Hours>" & intHours.ToString("00") & "</Hours>" & _
                                "<Minutes>" & intMinutes.ToString("00") & "</Minutes>" & _
                                "</AuditLogCumulative>"

        Dim objXMLDoc As New XmlDocument
        objXMLDoc.LoadXml(strXML)
        Return objXMLDoc

    End Function

End Class
