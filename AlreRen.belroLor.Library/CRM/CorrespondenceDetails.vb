''' <summary>
''' A piece of CRM correspondence (a mail, call or letter logged against a contact and organisation), a
''' row of tbl_VCRMCorrespondence keyed by CorrespondenceID. CorrespondenceActionID is its ActionID: with
''' SendMail set, 008 briteLio mails actions 1, 3 and 4. SetCorrepondenceDetails adds the row when it is not
''' stored yet (with a new CorrespondenceID when it is empty).
''' </summary>
Public Class CorrespondenceDetails

    Public Property ConnectionString As String = ""
    ''' <summary>
    ''' Guid.Empty means no CorrespondenceID has been assigned yet; SetCorrepondenceDetails replaces
    ''' it with a new Guid.
    ''' </summary>
    Public Property CorrespondenceID As Guid = Guid.Empty
    Public Property ContactID As Guid = Guid.Empty
    Public Property OrganizationID As Guid = Guid.Empty
    Public Property CorrespondenceActionID As Integer
    Public Property CorrespondenceCategoryID As Integer
    Public Property Subject As String = ""
    Public Property Message As String = ""
    Public Property MailFrom As String = ""
    Public Property MailTo As String = ""
    Public Property MailCc As String = ""
    Public Property MailBcc As String = ""
    Public Property PerformedOn As Date
    Public Property Duration As Integer
    Public Property Flag As Integer
    Public Property IsUnread As Boolean
    Public Property SendMail As Boolean
    Public Property UpdateGUID As String = ""
    Public Property CreatedBy As Integer
    Public Property LastUpdatedBy As Integer

    ''' <summary>
    ''' These read-only values come from the joined category and user rows and the audit columns.
    ''' Only GetCorrespondenceDetails fills them, through their backing fields, and no save writes
    ''' them back.
    ''' </summary>
    Public ReadOnly Property CorrespondenceCategory As String = ""
    Public ReadOnly Property CorrespondenceCategoryCssStyle As String = ""
    Public ReadOnly Property DateEntered As Date
    Public ReadOnly Property LastUpdated As Date
    Public ReadOnly Property CreatedByFirstName As String = ""
    Public ReadOnly Property CreatedByLastName As String = ""
    Public ReadOnly Property LastUpdatedByFirstName As String = ""
    Public ReadOnly Property LastUpdatedByLastName As String = ""

    ''' <summary>
    ''' Looks the row up by CorrespondenceID and fills both the editable and the read-only
    ''' properties from one joined query.
    ''' </summary>
    Public Function GetCorrespondenceDetails() As Boolean
        Using cn As SqlConnection = CRMConnect(ConnectionString)
            ' The LEFT OUTER JOINs keep the correspondence row even when its category or either
            ' user row is missing; those joined columns then come back NULL. The aliases
            ' CFirst/CLast and UFirst/ULast tell the two tbl_Users joins apart in the reader.
            Using cmd As SqlCommand = CRMNewCommand(cn, "SELECT R.*, C.CategoryName, C.CssStyleClass, U1.FirstName AS CFirst, U1.LastName AS CLast, " &
                    "U2.FirstName AS UFirst, U2.LastName AS ULast FROM tbl_VCRMCorrespondence R " &
                    "LEFT OUTER JOIN tbl_VCRMCorrespondenceCategory C ON C.CategoryID = R.CorrespondenceCategoryID " &
                    "LEFT OUTER JOIN tbl_Users U1 ON U1.UserID = R.CreatedBy LEFT OUTER JOIN tbl_Users U2 ON U2.UserID = R.LastUpdatedBy " &
                    "WHERE R.CorrespondenceID = @CorrespondenceID", "@CorrespondenceID", CorrespondenceID)
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    ' No row means False, and the properties keep whatever they held before the
                    ' call.
                    If Not dr.Read() Then Return False
                    ContactID = CRMGuid(dr("ContactID"))
                    OrganizationID = CRMGuid(dr("OrganizationID"))
                    ' The table column is ActionID; the class exposes it as
                    ' CorrespondenceActionID.
                    CorrespondenceActionID = CRMInt(dr("ActionID"))
                    CorrespondenceCategoryID = CRMInt(dr("CorrespondenceCategoryID"))
                    Subject = CRMStr(dr("Subject"))
                    Message = CRMStr(dr("Message"))
                    MailFrom = CRMStr(dr("MailFrom"))
                    MailTo = CRMStr(dr("MailTo"))
                    MailCc = CRMStr(dr("MailCc"))
                    MailBcc = CRMStr(dr("MailBcc"))
                    PerformedOn = CRMDate(dr("PerformedOn"))
                    Duration = CRMInt(dr("Duration"))
                    Flag = CRMInt(dr("Flag"))
                    IsUnread = CRMBool(dr("IsUnread"))
                    SendMail = CRMBool(dr("SendMail"))
                    UpdateGUID = CRMStr(dr("UpdateGUID"))
                    CreatedBy = CRMInt(dr("CreatedBy"))
                    LastUpdatedBy = CRMInt(dr("LastUpdatedBy"))
                    ' Read-only properties can only be assigned through their underscore backing
                    ' fields.
                    _CorrespondenceCategory = CRMStr(dr("CategoryName"))
                    _CorrespondenceCategoryCssStyle = CRMStr(dr("CssStyleClass"))
                    _DateEntered = CRMDate(dr("DateEntered"))
                    _LastUpdated = CRMDate(dr("LastUpdated"))
                    _CreatedByFirstName = CRMStr(dr("CFirst"))
                    _CreatedByLastName = CRMStr(dr("CLast"))
                    _LastUpdatedByFirstName = CRMStr(dr("UFirst"))
                    _LastUpdatedByLastName = CRMStr(dr("ULast"))
                End Using
            End Using
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Saves the object as an update or an insert, depending on whether CorrespondenceID is empty
    ''' or already stored.
    ''' </summary>
    Public Sub SetCorrepondenceDetails()
        Using cn As SqlConnection = CRMConnect(ConnectionString)
            Dim blnExists As Boolean = False
            ' An empty ID is taken as new: it gets a fresh Guid, the existence check is skipped
            ' and blnExists stays False, so an INSERT follows.
            If CorrespondenceID.Equals(Guid.Empty) Then
                CorrespondenceID = Guid.NewGuid()
            Else
                ' A non-empty ID that is not found is inserted under that same ID rather than
                ' replaced.
                blnExists = CRMExists(cn, "SELECT CorrespondenceID FROM tbl_VCRMCorrespondence WHERE CorrespondenceID = @CorrespondenceID", "@CorrespondenceID", CorrespondenceID)
            End If
            Dim strSQL As String
            If blnExists Then
                ' CreatedBy and DateEntered are not in the SET list, so an update keeps the
                ' original creator and creation time.
                strSQL = "UPDATE tbl_VCRMCorrespondence SET ContactID = @ContactID, OrganizationID = @OrganizationID, ActionID = @ActionID, " &
                    "CorrespondenceCategoryID = @CorrespondenceCategoryID, Subject = @Subject, Message = @Message, MailFrom = @MailFrom, MailTo = @MailTo, " &
                    "MailCc = @MailCc, MailBcc = @MailBcc, PerformedOn = @PerformedOn, Duration = @Duration, Flag = @Flag, IsUnread = @IsUnread, " &
                    "SendMail = @SendMail, UpdateGUID = @UpdateGUID, LastUpdatedBy = @LastUpdatedBy, LastUpdated = @LastUpdated " &
                    "WHERE CorrespondenceID = @CorrespondenceID"
            Else
                ' DateEntered is filled from @LastUpdated, so both timestamps match when the row
                ' is created.
                strSQL = "INSERT INTO tbl_VCRMCorrespondence (CorrespondenceID, ContactID, OrganizationID, ActionID, CorrespondenceCategoryID, Subject, " &
                    "Message, MailFrom, MailTo, MailCc, MailBcc, PerformedOn, Duration, Flag, IsUnread, SendMail, UpdateGUID, CreatedBy, DateEntered, " &
                    "LastUpdatedBy, LastUpdated) VALUES (@CorrespondenceID, @ContactID, @OrganizationID, @ActionID, @CorrespondenceCategoryID, @Subject, " &
                    "@Message, @MailFrom, @MailTo, @MailCc, @MailBcc, @PerformedOn, @Duration, @Flag, @IsUnread, @SendMail, @UpdateGUID, @CreatedBy, " &
                    "@LastUpdated, @LastUpdatedBy, @LastUpdated)"
            End If
            ' One parameter list serves either statement; the UPDATE ignores @CreatedBy. Now is
            ' taken once here as @LastUpdated.
            CRMExecute(cn, strSQL, "@CorrespondenceID", CorrespondenceID, "@ContactID", ContactID, "@OrganizationID", OrganizationID,
                       "@ActionID", CorrespondenceActionID, "@CorrespondenceCategoryID", CorrespondenceCategoryID, "@Subject", Subject,
                       "@Message", Message, "@MailFrom", MailFrom, "@MailTo", MailTo, "@MailCc", MailCc, "@MailBcc", MailBcc,
                       "@PerformedOn", PerformedOn, "@Duration", Duration, "@Flag", Flag, "@IsUnread", IsUnread, "@SendMail", SendMail,
                       "@UpdateGUID", UpdateGUID, "@CreatedBy", CreatedBy, "@LastUpdatedBy", LastUpdatedBy, "@LastUpdated", Now)
        End Using
    End Sub

    ''' <summary>Sets the follow-up flag (0 clears it).</summary>
    Public Sub SetCorrespondenceFlag(ByVal intFlag As Integer)
        ' The property changes before the database write, so Flag already holds intFlag even if
        ' the UPDATE throws.
        Flag = intFlag
        Using cn As SqlConnection = CRMConnect(ConnectionString)
            ' Only the Flag column changes; LastUpdated and LastUpdatedBy stay as they were. An ID
            ' with no row updates nothing.
            CRMExecute(cn, "UPDATE tbl_VCRMCorrespondence SET Flag = @Flag WHERE CorrespondenceID = @CorrespondenceID", "@Flag", intFlag, "@CorrespondenceID", CorrespondenceID)
        End Using
    End Sub

    ''' <summary>Stores IsUnread.</summary>
    Public Sub SetCorrespondenceReadStatus()
        Using cn As SqlConnection = CRMConnect(ConnectionString)
            ' Writes the IsUnread value already on the object, so the caller sets IsUnread first.
            ' Like the flag update, it leaves the audit columns alone.
            CRMExecute(cn, "UPDATE tbl_VCRMCorrespondence SET IsUnread = @IsUnread WHERE CorrespondenceID = @CorrespondenceID", "@IsUnread", IsUnread, "@CorrespondenceID", CorrespondenceID)
        End Using
    End Sub

    ''' <summary>Stores SendMail (True queues the mail for 008).</summary>
    Public Sub SetCorrespondenceSendStatus()
        Using cn As SqlConnection = CRMConnect(ConnectionString)
            ' Writes the current SendMail property only, without touching LastUpdated or
            ' LastUpdatedBy.
            CRMExecute(cn, "UPDATE tbl_VCRMCorrespondence SET SendMail = @SendMail WHERE CorrespondenceID = @CorrespondenceID", "@SendMail", SendMail, "@CorrespondenceID", CorrespondenceID)
        End Using
    End Sub

End Class
