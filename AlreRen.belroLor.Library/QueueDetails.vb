''' <summary>
''' A queue in tbl_Queues: its mailboxes, mail templates, working hours and SMTP settings; priorities, escalations and visual alerts come from tbl_QueueDueDates, tbl_QueueEscalations and tbl_VisualAlerts.
''' Values set before a save are written to the columns of the same name (or the column named in
''' ColumnAliases); values read after a load come from the row.
''' </summary>
Partial Public Class QueueDetails

    ''' <summary>
    ''' RecordStore concatenates this name into its SQL and caches the table's columns per
    ''' connection string and table after their first read.
    ''' </summary>
    Private Const TableName As String = "tbl_Queues"
    ''' <summary>
    ''' SaveRecord leaves this column out of the SET and VALUES lists, so QueueID is written only as
    ''' the key.
    ''' </summary>
    Private Const KeyColumn As String = "QueueID"
    ''' <summary>
    ''' MapColumns reads this as column QueueDesc feeding property QueueDescription. A column
    ''' actually named QueueDescription would then be skipped, because it matches an alias target.
    ''' </summary>
    Private Const ColumnAliases As String = "QueueDesc=QueueDescription"

    ''' <summary>
    ''' MapColumns and ClearRecord both pass over a property with this name, so no column can
    ''' overwrite it. It must be set before any load or save.
    ''' </summary>
    Public Property ConnectionString As String = String.Empty
    ''' <summary>
    ''' Text properties start as "" rather than Nothing. ToDB therefore writes "" to a text column,
    ''' while an empty string bound for a numeric or date column becomes NULL.
    ''' </summary>
    Public Property AENMessage As String = String.Empty
    Public Property AENSMS As String = String.Empty
    Public Property AENSubject As String = String.Empty
    Public Property ANMessage As String = String.Empty
    Public Property ANSMS As String = String.Empty
    Public Property ANSubject As String = String.Empty
    Public Property AWPNMessage As String = String.Empty
    Public Property AWPNSMS As String = String.Empty
    Public Property AWPNSubject As String = String.Empty
    Public Property AWRPNMessage As String = String.Empty
    Public Property AWRPNSMS As String = String.Empty
    Public Property AWRPNSubject As String = String.Empty
    Public Property CAAMessage As String = String.Empty
    Public Property CAASMS As String = String.Empty
    Public Property CAASubject As String = String.Empty
    ''' <summary>
    ''' ToDB passes an Integer through unchanged for a numeric column, so an unset ID is written as
    ''' 0, not NULL. A text column receives "0".
    ''' </summary>
    Public Property CallCloseTemplateID As Integer
    Public Property CallForwardTemplateID As Integer
    Public Property CallReplyTemplateID As Integer
    Public Property CallUpdateTemplateID As Integer
    Public Property ChangeRequestApproverNotificationMessage As String = String.Empty
    Public Property ChangeRequestApproverNotificationSMS As String = String.Empty
    Public Property ChangeRequestApproverNotificationSubject As String = String.Empty
    Public Property ChangeRequestClosedMessage As String = String.Empty
    Public Property ChangeRequestClosedSMS As String = String.Empty
    Public Property ChangeRequestClosedSubject As String = String.Empty
    Public Property ChangeRequestCRAAMessage As String = String.Empty
    Public Property ChangeRequestCRAASMS As String = String.Empty
    Public Property ChangeRequestCRAASubject As String = String.Empty
    Public Property ChangeRequestCRWMessage As String = String.Empty
    Public Property ChangeRequestCRWSMS As String = String.Empty
    Public Property ChangeRequestCRWSubject As String = String.Empty
    Public Property ChangeRequestDDAlert As Integer
    Public Property ChangeRequestDDMessage As String = String.Empty
    Public Property ChangeRequestDDNMessage As String = String.Empty
    Public Property ChangeRequestDDNSMS As String = String.Empty
    Public Property ChangeRequestDDNSubject As String = String.Empty
    Public Property ChangeRequestDDSMS As String = String.Empty
    Public Property ChangeRequestDDSubject As String = String.Empty
    Public Property ChangeRequestEMessage As String = String.Empty
    Public Property ChangeRequestESDAlert As Integer
    Public Property ChangeRequestESDMessage As String = String.Empty
    Public Property ChangeRequestESDSMS As String = String.Empty
    Public Property ChangeRequestESDSubject As String = String.Empty
    Public Property ChangeRequestESMS As String = String.Empty
    Public Property ChangeRequestESubject As String = String.Empty
    Public Property ChangeRequestGWMessage As String = String.Empty
    Public Property ChangeRequestGWSMS As String = String.Empty
    Public Property ChangeRequestGWSubject As String = String.Empty
    Public Property ChangeRequestOpenMessage As String = String.Empty
    Public Property ChangeRequestOpenSMS As String = String.Empty
    Public Property ChangeRequestOpenSubject As String = String.Empty
    Public Property ChangeRequestQWMessage As String = String.Empty
    Public Property ChangeRequestQWSMS As String = String.Empty
    Public Property ChangeRequestQWSubject As String = String.Empty
    Public Property ClosedMessage As String = String.Empty
    Public Property ClosedSMS As String = String.Empty
    Public Property ClosedSubject As String = String.Empty
    Public Property CWMessage As String = String.Empty
    Public Property CWSMS As String = String.Empty
    Public Property CWSubject As String = String.Empty
    Public Property DDAlert As Integer
    Public Property DDMessage As String = String.Empty
    Public Property DDNMessage As String = String.Empty
    Public Property DDNSMS As String = String.Empty
    Public Property DDNSubject As String = String.Empty
    Public Property DDSMS As String = String.Empty
    Public Property DDSubject As String = String.Empty
    Public Property DefaultGroupID As Integer
    Public Property DefaultUserID As Integer
    Public Property EMessage As String = String.Empty
    ''' <summary>
    ''' For a bit column ToDB sends the Boolean itself, for a numeric column 1 or 0, and for a text
    ''' column "1" or "0". On load FromDB reads "1", "0" or "True" from text.
    ''' </summary>
    Public Property EnableClientAccess As Boolean
    Public Property EndHour As Integer
    Public Property EndMin As Integer
    Public Property ESDAlert As Integer
    Public Property ESDMessage As String = String.Empty
    Public Property ESDSMS As String = String.Empty
    Public Property ESDSubject As String = String.Empty
    Public Property ESMS As String = String.Empty
    Public Property ESubject As String = String.Empty
    Public Property GWMessage As String = String.Empty
    Public Property GWSMS As String = String.Empty
    Public Property GWSubject As String = String.Empty
    Public Property OnlyWeekDays As Boolean
    Public Property OpenConfirmationOnAutoLog As Boolean
    Public Property OpenMessage As String = String.Empty
    Public Property OpenSMS As String = String.Empty
    Public Property OpenSubject As String = String.Empty
    Public Property PrimaryAddress As String = String.Empty
    Public Property PrimaryDisplayName As String = String.Empty
    Public Property PriorityStart As Integer
    Public Property ProblemClosedMessage As String = String.Empty
    Public Property ProblemClosedSMS As String = String.Empty
    Public Property ProblemClosedSubject As String = String.Empty
    Public Property ProblemDDAlert As Integer
    Public Property ProblemDDMessage As String = String.Empty
    Public Property ProblemDDNMessage As String = String.Empty
    Public Property ProblemDDNSMS As String = String.Empty
    Public Property ProblemDDNSubject As String = String.Empty
    Public Property ProblemDDSMS As String = String.Empty
    Public Property ProblemDDSubject As String = String.Empty
    Public Property ProblemEMessage As String = String.Empty
    Public Property ProblemESDAlert As Integer
    Public Property ProblemESDMessage As String = String.Empty
    Public Property ProblemESDSMS As String = String.Empty
    Public Property ProblemESDSubject As String = String.Empty
    Public Property ProblemESMS As String = String.Empty
    Public Property ProblemESubject As String = String.Empty
    Public Property ProblemGWMessage As String = String.Empty
    Public Property ProblemGWSMS As String = String.Empty
    Public Property ProblemGWSubject As String = String.Empty
    Public Property ProblemOpenMessage As String = String.Empty
    Public Property ProblemOpenSMS As String = String.Empty
    Public Property ProblemOpenSubject As String = String.Empty
    Public Property ProblemPAAMessage As String = String.Empty
    Public Property ProblemPAASMS As String = String.Empty
    Public Property ProblemPAASubject As String = String.Empty
    Public Property ProblemPWMessage As String = String.Empty
    Public Property ProblemPWSMS As String = String.Empty
    Public Property ProblemPWSubject As String = String.Empty
    Public Property ProblemQWMessage As String = String.Empty
    Public Property ProblemQWSMS As String = String.Empty
    Public Property ProblemQWSubject As String = String.Empty
    ''' <summary>
    ''' Filled from and saved to the QueueDesc column through ColumnAliases.
    ''' </summary>
    Public Property QueueDescription As String = String.Empty
    ''' <summary>
    ''' This is the key for both load and save. A value of 0 makes SetQueueDetails insert a new row
    ''' and take the identity value produced.
    ''' </summary>
    Public Property QueueID As Integer
    Public Property QueueName As String = String.Empty
    Public Property QueueSignature As String = String.Empty
    Public Property QueueStatus As Boolean
    Public Property QWMessage As String = String.Empty
    Public Property QWSMS As String = String.Empty
    Public Property QWSubject As String = String.Empty
    Public Property SecondaryAddress As String = String.Empty
    Public Property SecondaryDisplayName As String = String.Empty
    Public Property SMTPAccount As String = String.Empty
    Public Property SMTPAuthentication As String = String.Empty
    Public Property SMTPDateHeaderFormat As String = String.Empty
    Public Property SMTPDateHeaderTimezone As String = String.Empty
    Public Property SMTPPassword As String = String.Empty
    Public Property SMTPPort As Integer
    Public Property SMTPProtocol As String = String.Empty
    Public Property SMTPServers As String = String.Empty
    Public Property SMTPSSLTLS As String = String.Empty
    Public Property SMTPStartTLS As Boolean
    Public Property SMTPStatus As Boolean
    Public Property StartHour As Integer
    Public Property StartMin As Integer
    Public Property TertiaryAddress As String = String.Empty
    Public Property TertiaryDisplayName As String = String.Empty
    Public Property TimeShift As String = String.Empty
    Public Property Timezone As String = String.Empty
    Public Property WNMessage As String = String.Empty
    Public Property WNSMS As String = String.Empty
    Public Property WNSubject As String = String.Empty

    ''' <summary>Loads the row named by QueueID. False when there is no such row.</summary>
    Public Function GetQueueDetails() As Boolean
        ' When the row is found, each column with a matching readable, writable property
        ' overwrites it, and properties with no column keep their values. When it is not found,
        ' nothing changes, including the lists.
        If Not RecordStore.LoadRecord(Me, ConnectionString, TableName, KeyColumn, QueueID, ColumnAliases) Then Return False
        ' The lists are read by QueueID, so they follow the row load.
        LoadQueueLists()
        Return True
    End Function

    ''' <summary>Writes the values to the row named by QueueID, inserting it when it is new.</summary>
    Public Sub SetQueueDetails()
        ' For a non-zero QueueID SaveRecord runs an UPDATE first. When that touches no row, for
        ' example QueueID 7 with no such row, it inserts without the key and returns the new
        ' identity, say 12. QueueID then becomes 12 rather than 7, and it becomes 0 when no
        ' identity comes back.
        QueueID = RecordStore.SaveRecord(Me, ConnectionString, TableName, KeyColumn, QueueID, True, ColumnAliases)
        ' The lists are written under QueueID, so they wait until the key is final and are skipped
        ' when it is 0.
        If QueueID <> 0 Then SaveQueueLists()
    End Sub

End Class
