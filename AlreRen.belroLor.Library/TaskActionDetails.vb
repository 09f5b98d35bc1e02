''' <summary>
''' One entry of the audit trail of a task (tbl_ActionAudit), with the record (call, problem or change
''' request) the task belongs to. Rows written with SendMail = 1 are mailed by obnoTia.
''' </summary>
Public Class TaskActionDetails

    Private Const TableName As String = "tbl_ActionAudit"
    Private Const AttachTableName As String = "tbl_ActionAuditAttach"

    Public Property ConnectionString As String = String.Empty
    Public Property ActionCount As Integer
    Public Property ActionDate As Date
    Public Property ActionID As Integer
    Public Property Description As String = String.Empty
    Public Property Flag As Integer
    Public Property IsForReview As Integer
    Public Property IsUnread As Integer
    Public Property MailBcc As String = String.Empty
    Public Property MailCc As String = String.Empty
    Public Property MailFrom As String = String.Empty
    Public Property MailTo As String = String.Empty
    Public Property Message As String = String.Empty
    Public Property RecordID As Integer
    Public Property RecordTypeID As Integer
    Public Property Region As Integer
    Public Property Subject As String = String.Empty
    Public Property TaskID As Integer

    ''' <summary>
    ''' Appends an entry to the audit trail of a task and returns its ActionCount. strDescription is
    ''' the entry's text, strSubject and strMessage (Notes) the mail obnoTia sends when intSendMail is 1.
    ''' </summary>
    Public Function Update_AuditLog(ByVal intTaskID As Integer, ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer, ByVal intSiteID As Integer, ByVal intActionID As Integer,
                                    ByVal intUserID As Integer, ByVal strDescription As String, ByVal strMailFrom As String, ByVal strMailTo As String, ByVal strMailCc As String,
                                    ByVal strMailBcc As String, ByVal strSubject As String, ByVal strMessage As String, ByVal strHeaders As String, ByVal intTimeWorked As Integer,
                                    ByVal intResUserID As Integer, ByVal intSendMail As Integer, ByVal intIsUnread As Integer, Optional ByVal strGeoLocation As String = "") As Integer
        Dim colRecord As New Dictionary(Of String, Object)
        colRecord("TaskID") = intTaskID
        colRecord("RecordID") = intRecordID
        colRecord("RecordTypeID") = intRecordTypeID
        Return AuditTrail.WriteEntry(ConnectionString, TableName, colRecord, 0, intSiteID, intActionID, intUserID, strDescription, strMailFrom, strMailTo, strMailCc, strMailBcc,
                                     strSubject, strMessage, strHeaders, intTimeWorked, intResUserID, intSendMail, intIsUnread, strGeoLocation)
    End Function

    ''' <summary>
    ''' Loads the entry with this ActionCount.
    ''' </summary>
    Public Function Get_ActionDetails(ByVal intActionCount As Integer) As Boolean
        Return AuditTrail.LoadEntry(Me, ConnectionString, TableName, intActionCount)
    End Function

    ''' <summary>
    ''' Marks the entry as read.
    ''' </summary>
    Public Sub MarkAsRead(ByVal intActionCount As Integer, ByVal intSiteID As Integer)
        AuditTrail.MarkAsRead(ConnectionString, TableName, intActionCount, intSiteID)
    End Sub

    ''' <summary>
    ''' Flags the entry to be mailed (again) by obnoTia.
    ''' </summary>
    Public Sub MarkForResend(ByVal intActionCount As Integer, ByVal intSiteID As Integer)
        AuditTrail.MarkForResend(ConnectionString, TableName, intActionCount, intSiteID)
    End Sub

    ''' <summary>
    ''' Attaches the files uploaded under strGUID to the entry; intTaskID -1 leaves their task as it is.
    ''' </summary>
    Public Sub CommitAttachments(ByVal strGUID As String, ByVal intActionCount As Integer, ByVal intTaskID As Integer)
        AuditTrail.CommitAttachments(ConnectionString, AttachTableName, "TaskID", strGUID, intActionCount, intTaskID)
    End Sub

End Class
