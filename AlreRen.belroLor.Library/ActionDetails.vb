''' <summary>
''' One entry of the audit trail of a call (tbl_CallAudit). Update_AuditLog appends an entry; rows written
''' with SendMail = 1 are mailed by obnoTia.
''' </summary>
Public Class ActionDetails

    Private Const TableName As String = "tbl_CallAudit"
    Private Const AttachTableName As String = "tbl_CallAuditAttach"

    Public Property ConnectionString As String = String.Empty
    Public Property ActionCount As Integer
    Public Property ActionDate As Date
    Public Property ActionID As Integer
    Public Property CallID As Integer
    Public Property Description As String = String.Empty
    Public Property Flag As Integer
    Public Property IsForReview As Integer
    Public Property IsUnread As Integer
    Public Property LinkID As Integer
    Public Property MailBcc As String = String.Empty
    Public Property MailCc As String = String.Empty
    Public Property MailFrom As String = String.Empty
    Public Property MailTo As String = String.Empty
    Public Property Message As String = String.Empty
    Public Property Region As Integer
    Public Property Subject As String = String.Empty

    ''' <summary>
    ''' Appends an entry to the audit trail of CallID and returns its ActionCount. strDescription is the
    ''' entry's text, strSubject and strMessage (Notes) the mail obnoTia sends when intSendMail is 1.
    ''' </summary>
    Public Function Update_AuditLog(ByVal intCallID As Integer, ByVal intLinkID As Integer, ByVal intSiteID As Integer, ByVal intActionID As Integer, ByVal intUserID As Integer,
                                    ByVal strDescription As String, ByVal strMailFrom As String, ByVal strMailTo As String, ByVal strMailCc As String, ByVal strMailBcc As String,
                                    ByVal strSubject As String, ByVal strMessage As String, ByVal strHeaders As String, ByVal intTimeWorked As Integer, ByVal intResUserID As Integer,
                                    ByVal intSendMail As Integer, ByVal intIsUnread As Integer, Optional ByVal strGeoLocation As String = "") As Integer
        Dim colRecord As New Dictionary(Of String, Object)
        colRecord("CallID") = intCallID
        Return AuditTrail.WriteEntry(ConnectionString, TableName, colRecord, intLinkID, intSiteID, intActionID, intUserID, strDescription, strMailFrom, strMailTo, strMailCc, strMailBcc,
                                     strSubject, strMessage, strHeaders, intTimeWorked, intResUserID, intSendMail, intIsUnread, strGeoLocation)
    End Function

    ''' <summary>
    ''' Loads the entry with this ActionCount.
    ''' </summary>
    Public Function Get_ActionDetails(ByVal intActionCount As Integer) As Boolean
        Return AuditTrail.LoadEntry(Me, ConnectionString, TableName, intActionCount)
    End Function

    ''' <summary>
    ''' Loads the latest correspondence entry of CallID (see AuditTrail.LoadLastCorrespondence).
    ''' </summary>
    Public Function Get_LastCorrespondence(ByVal intCallID As Integer, ByVal intType As Integer) As Boolean
        Return AuditTrail.LoadLastCorrespondence(Me, ConnectionString, TableName, "CallID", intCallID, intType)
    End Function

    ''' <summary>
    ''' Marks the entry as read.
    ''' </summary>
    Public Sub MarkAsRead(ByVal intActionCount As Integer, ByVal intSiteID As Integer)
        AuditTrail.MarkAsRead(ConnectionString, TableName, intActionCount, intSiteID)
    End Sub

    ''' <summary>
    ''' Attaches the files uploaded under strGUID to the entry; intCallID -1 leaves their record as it is.
    ''' </summary>
    Public Sub CommitAttachments(ByVal strGUID As String, ByVal intActionCount As Integer, ByVal intCallID As Integer)
        AuditTrail.CommitAttachments(ConnectionString, AttachTableName, "CallID", strGUID, intActionCount, intCallID)
    End Sub

End Class
