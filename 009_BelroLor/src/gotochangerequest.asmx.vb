' Checks a change request before a client opens it and reports its time worked, using the same
' two-step pattern as the call service. CheckChangeRequest reads the change request row. Only when
' that row exists does it test whether the user has a row in tbl_QueueUsers for the request's
' queue. It returns the request's validity, status, lock holder and membership, plus the echoed
' fmode. GetChangeRequestAuditLogCumulative totals one day's seconds worked and splits them into
' hours and minutes.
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
Public Class gotochangerequest
    Inherits System.Web.Services.WebService
    ''' <summary>
    ''' Captured once per service instance; both methods create a fresh SqlDatabase from it on every
    ''' request.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString

    <WebMethod()> _
    Public Function CheckChangeRequest(ByVal intChangeRequestID As Integer, ByVal intUserID As Integer, ByVal intFMode As Integer) As XmlDocument

        Dim objXmlDoc As New XmlDocument
        Dim strPayLoad As String = String.Empty
        Dim strSQL As String = String.Empty
        Dim strChangeRequestValid As String = String.Empty
        Dim strUserValid As String = String.Empty
        Dim strLockedBy As String = String.Empty

        Dim intQueueID As Integer = 0
        Dim intGroupID As Integer = 0
        Dim intChangeRequestStatusID As Integer = 0
        Dim intChangeRequestLocked As Integer = 0

        strChangeRequestValid = "False"
        strUserValid = "False"
        strLockedBy = "Unknown"
        intChangeRequestLocked = 0

        Dim db As Database = New SqlDatabase(strConnect)

        ' LockedBy is null when ChangeRequestLocked is null or no user matches, which leaves
        ' "Unknown" in place.
        strSQL = "SELECT QueueID, GroupID, ChangeRequestStatusID, ChangeRequestLocked, (Select (FirstName + ' ' + LastName) From tbl_Users Where UserID = ChangeRequestLocked) AS LockedBy FROM tbl_ChangeRequests WHERE ChangeRequestID = " & intChangeRequestID.ToString
        Dim dtrChangeRequest As SqlDataReader = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        ' A missing ID leaves all defaults, so both validity flags read false and status and lock
        ' read 0.
        If dtrChangeRequest.Read Then
            strChangeRequestValid = "True"
            intQueueID = CType(dtrChangeRequest("QueueID"), Integer)
            If Not IsDBNull(dtrChangeRequest("GroupID")) Then intGroupID = CType(dtrChangeRequest("GroupID"), Integer)
            If Not IsDBNull(dtrChangeRequest("ChangeRequestStatusID")) Then intChangeRequestStatusID = CType(dtrChangeRequest("ChangeRequestStatusID"), Integer)
            If Not IsDBNull(dtrChangeRequest("ChangeRequestLocked")) Then
                intChangeRequestLocked = CType(dtrChangeRequest("ChangeRequestLocked"), Integer)
            Else
                intChangeRequestLocked = 0
            End If
            If Not IsDBNull(dtrChangeRequest("LockedBy")) Then
                ' Unlike the other two services, the name is escaped here when it is read rather
                ' than when the payload is built. The "Unknown" default therefore goes into the
                ' XML unescaped, which is harmless because it contains no markup characters.
                strLockedBy = System.Security.SecurityElement.Escape(CType(dtrChangeRequest("LockedBy"), String))
            End If
        Else
            strChangeRequestValid = "False"
        End If

        ' The first reader must be closed before the variable takes the second query's reader.
        dtrChangeRequest.Close()

        If strChangeRequestValid = "True" Then
            strSQL = "SELECT QueueID, UserID, SecProfileID FROM tbl_QueueUsers WHERE QueueID = " & intQueueID.ToString & " AND UserID = " & intUserID.ToString
            dtrChangeRequest = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

            ' Any matching row marks the user valid. The values read below only repeat the keys
            ' from the WHERE clause.
            If dtrChangeRequest.Read Then
                'We have a UserID
                strUserValid = "True"
                intQueueID = CType(dtrChangeRequest("QueueID"), Integer)
                intUserID = CType(dtrChangeRequest("UserID"), Integer)
                Dim intSecProfileID As Integer = CType(dtrChangeRequest("SecProfileID"), Integer)
            Else
                'We have no UserID
                strUserValid = "False"
            End If

            dtrChangeRequest.Close()
        End If
        dtrChangeRequest = Nothing
        db = Nothing

        ' The "True" and "False" strings are lowercased into the XML. LoadXml throws if the
        ' assembled text is not well-formed.
        strPayLoad = "<checkchangerequest><changerequestdata><changerequestid>" & intChangeRequestID.ToString & "</changerequestid><changerequeststatusid>" & intChangeRequestStatusID.ToString & "</changerequeststatusid><changerequestvalid>" & strChangeRequestValid.ToLower & "</changerequestvalid><uservalid>" & strUserValid.ToLower & "</uservalid><fmode>" & intFMode.ToString & "</fmode><changerequestlocked>" & intChangeRequestLocked.ToString & "</changerequestlocked><lockedby>" & strLockedBy & "</lockedby></changerequestdata></checkchangerequest>"

        objXmlDoc.LoadXml(strPayLoad)
        Return objXmlDoc
    End Function

    <WebMethod()> _
    Public Function GetChangeRequestAuditLogCumulative(ByVal intChangeRequestID As Integer, ByVal intTaskID As Integer, ByVal strCurrentDay As String) As XmlDocument

        Dim strXML As String = ""

        Dim db As Database = New SqlDatabase(strConnect)

        Dim strSQL As String = ""

        'Get audit log cumulative time for a change request
        strSQL = "SELECT SUM(TimeWorked) As TotalTimeWorked FROM tbl_ChangeRequestAudit WHERE ChangeRequestID = " & intChangeRequestID & " AND ActionDate BETWEEN @DayStart AND @DayEnd"
        ' With a task ID, the total comes from tbl_ActionAudit using the fixed RecordTypeID 8 and
        ' the change request as RecordID. Without one, it comes from tbl_ChangeRequestAudit.
        If intTaskID <> 0 Then
            strSQL = "SELECT SUM(TimeWorked) As TotalTimeWorked FROM tbl_ActionAudit WHERE RecordTypeID = 8 AND RecordID = " & intChangeRequestID & " AND TaskID = " & intTaskID & " AND ActionDate BETWEEN @DayStart AND @DayEnd"
        End If

        Dim cmdAudit As DbCommand = db.GetSqlStringCommand(strSQL)
        ' The day range runs from 00:00:00 to 23:59:59 on strCurrentDay, passed as strings that
        ' the server converts for the BETWEEN.
        db.AddInParameter(cmdAudit, "@DayStart", DbType.String, strCurrentDay & " 00:00:00")
        db.AddInParameter(cmdAudit, "@DayEnd", DbType.String, strCurrentDay & " 23:59:59")

        Dim intHours As Integer = 0
        Dim intMinutes As Integer = 0
        Dim dtrCall As SqlDataReader = CType(db.ExecuteReader(cmdAudit), SqlDataReader)
        If dtrCall.Read Then
            ' A NULL sum, which occurs when no rows fall in the day, keeps the reply at 00 hours
            ' and 00 minutes.
            If IsDBNull(dtrCall("TotalTimeWorked")) Then
            Else
                Dim intTimeSeconds As Integer = CType(dtrCall("TotalTimeWorked"), Integer)

                ' For example, 7325 seconds gives Int(2.03) = 2 hours and Int(125 / 60) = 2
                ' minutes, and the remaining 5 seconds are dropped.
                intHours = Int(intTimeSeconds / 3600)
                intMinutes = Int((intTimeSeconds - (intHours * 3600)) / 60)
            End If
        End If
        dtrCall.Close()
        db = Nothing

        strXML = "<AuditLogCumulative>" & _
                                "<Hours>" & intHours.ToString("00") & "</Hours>" & _
                                "<Minutes>" & intMinutes.ToString("00") & "</Minutes>" & _
                                "</AuditLogCumulative>"

        Dim objXMLDoc As New XmlDocument
        objXMLDoc.LoadXml(strXML)
        Return objXMLDoc

    End Function

End Class
