' Answers two client checks about a support call, each returned as a small XmlDocument. CheckCall
' reads the call row and, only when it exists, looks up whether the user belongs to that call's
' queue. It reports existence, status, lock holder and membership, and echoes the client's fmode
' value back unchanged. GetCallAuditLogCumulative sums the seconds worked on one day and returns
' them as hours and minutes. Each method builds its own database object from the shared connection
' string and closes every reader it opens.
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

<System.Web.Services.WebService(Namespace:="http://alreren.com/webservices/")> _
Public Class GotoCall
    Inherits System.Web.Services.WebService
    ''' <summary>
    ''' Read when the service instance is created; each web method then builds a new SqlDatabase
    ''' from it, so no connection is held between calls.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
#Region " Web Services Designer Generated Code "
    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()
        'Add your own initialization code after the InitializeComponent() call
    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

<WebMethod()> _
    Public Function CheckCall(ByVal intCallID As Integer, ByVal intUserID As Integer, ByVal intFMode As Integer) As XmlDocument

        Dim objXMLDoc As New XmlDocument
        Dim strPayLoad As String = ""
        Dim strSQL As String = ""
        Dim strCallValid As String = ""
        Dim strUserValid As String = ""
        Dim strLockedBy As String = ""

        Dim intQueueID As Integer = 0
        Dim intGroupID As Integer = 0
        Dim intCallStatusID As Integer = 0
        Dim intCallLocked As Integer = 0

        strCallValid = "False"
        strUserValid = "False"
        strLockedBy = "Unknown"
        intCallLocked = 0

        Dim db As Database = New SqlDatabase(strConnect)

        ' The subquery resolves the lock holder's name. When CallLocked is null or matches no
        ' user, LockedBy comes back null and strLockedBy keeps "Unknown".
        strSQL = "SELECT QueueID, GroupID, CallStatusID, CallLocked, (Select (FirstName + ' ' + LastName) From tbl_Users Where UserID = CallLocked) AS LockedBy FROM tbl_Calls WHERE CallID = " & intCallID.ToString
        Dim dtrCall As SqlDataReader = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        ' If no row is found, every output keeps its default, so the reply carries callvalid
        ' false, uservalid false, status 0 and lock 0.
        If dtrCall.Read Then
            strCallValid = "True"
            intQueueID = CType(dtrCall("QueueID"), Integer)
            If Not IsDBNull(dtrCall("GroupID")) Then intGroupID = CType(dtrCall("GroupID"), Integer)
            If Not IsDBNull(dtrCall("CallStatusID")) Then intCallStatusID = CType(dtrCall("CallStatusID"), Integer)
            If Not IsDBNull(dtrCall("CallLocked")) Then
                intCallLocked = CType(dtrCall("CallLocked"), Integer)
            Else
                intCallLocked = 0
            End If
            If Not IsDBNull(dtrCall("LockedBy")) Then
                strLockedBy = CType(dtrCall("LockedBy"), String)
            End If
        Else
            strCallValid = "False"
        End If

        ' The reader is closed before the variable is reused for the next ExecuteReader, which
        ' also releases the connection the library opened for it.
        dtrCall.Close()

        ' Membership can only be checked for an existing call, because the queue ID comes from the
        ' call row.
        If strCallValid = "True" Then
            strSQL = "SELECT QueueID, UserID, SecProfileID FROM tbl_QueueUsers WHERE QueueID = " & intQueueID.ToString & " AND UserID = " & intUserID.ToString
            dtrCall = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

            If dtrCall.Read Then
                'We have a UserID
                strUserValid = "True"
                intQueueID = CType(dtrCall("QueueID"), Integer)
                intUserID = CType(dtrCall("UserID"), Integer)
                Dim intSecProfileID As Integer = CType(dtrCall("SecProfileID"), Integer)
            Else
                'We have no UserID
                strUserValid = "False"
            End If

            dtrCall.Close()
        End If
        dtrCall = Nothing

        db = Nothing

        ' The flags are lowercased so the XML carries "true" or "false". The name is escaped so
        ' characters such as & or < cannot make LoadXml throw on malformed XML.
        strPayLoad = "<checkcall><calldata>" & _
                    "<callid>" & intCallID.ToString & "</callid>" & _
                    "<callstatusid>" & intCallStatusID.ToString & "</callstatusid>" & _
                    "<callvalid>" & strCallValid.ToLower & "</callvalid>" & _
                    "<uservalid>" & strUserValid.ToLower & "</uservalid>" & _
                    "<fmode>" & intFMode.ToString & "</fmode>" & _
                    "<calllocked>" & intCallLocked.ToString & "</calllocked>" & _
                    "<lockedby>" & System.Security.SecurityElement.Escape(strLockedBy) & "</lockedby>" & _
                    "</calldata></checkcall>"

        objXMLDoc.LoadXml(strPayLoad)
        Return objXMLDoc
    End Function

    <WebMethod()> _
    Public Function GetCallAuditLogCumulative(ByVal intCallID As Integer, ByVal intTaskID As Integer, ByVal strCurrentDay As String) As XmlDocument

        Dim strXML As String = ""

        Dim db As Database = New SqlDatabase(strConnect)

        Dim strSQL As String = ""

        'Get audit log cumulative time for a call
        strSQL = "SELECT SUM(TimeWorked) As TotalTimeWorked FROM tbl_CallAudit WHERE CallID = " & intCallID & " AND ActionDate BETWEEN @DayStart AND @DayEnd"
        ' A non-zero task ID switches the sum to the shared tbl_ActionAudit, filtered by the fixed
        ' RecordTypeID 1, the call as RecordID, and the task. A task ID of 0 keeps the sum on
        ' tbl_CallAudit.
        If intTaskID <> 0 Then
            strSQL = "SELECT SUM(TimeWorked) As TotalTimeWorked FROM tbl_ActionAudit WHERE RecordTypeID = 1 AND RecordID = " & intCallID & " AND TaskID = " & intTaskID & " AND ActionDate BETWEEN @DayStart AND @DayEnd"
        End If

        Dim cmdAudit As DbCommand = db.GetSqlStringCommand(strSQL)
        ' Both bounds are strings made by appending a time to strCurrentDay, so the caller must
        ' send a date text the server can convert to compare against ActionDate.
        db.AddInParameter(cmdAudit, "@DayStart", DbType.String, strCurrentDay & " 00:00:00")
        db.AddInParameter(cmdAudit, "@DayEnd", DbType.String, strCurrentDay & " 23:59:59")

        Dim intHours As Integer = 0
        Dim intMinutes As Integer = 0
        Dim dtrCall As SqlDataReader = CType(db.ExecuteReader(cmdAudit), SqlDataReader)
        If dtrCall.Read Then
            ' SUM over no matching rows yields NULL, which leaves both values at 0 and produces
            ' 00:00.
            If IsDBNull(dtrCall("TotalTimeWorked")) Then
            Else
                Dim intTimeSeconds As Integer = CType(dtrCall("TotalTimeWorked"), Integer)

                ' Whole hours are taken first and leftover seconds are dropped. For example, 5430
                ' seconds gives Int(1.508) = 1 hour and Int(1830 / 60) = 30 minutes.
                intHours = Int(intTimeSeconds / 3600)
                intMinutes = Int((intTimeSeconds - (intHours * 3600)) / 60)
            End If
        End If
        dtrCall.Close()
        db = Nothing

        ' The "00" format pads to at least two digits, so 1 becomes 01 while 123 stays 123.
        strXML = "<AuditLogCumulative>" & _
                                "<Hours>" & intHours.ToString("00") & "</Hours>" & _
                                "<Minutes>" & intMinutes.ToString("00") & "</Minutes>" & _
                                "</AuditLogCumulative>"

        Dim objXMLDoc As New XmlDocument
        objXMLDoc.LoadXml(strXML)
        Return objXMLDoc

    End Function
End Class
