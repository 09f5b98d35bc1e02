''' <summary>
''' A note on a CRM record, a row of tbl_VCRMNotes keyed by NoteID; ParentID and ParentTypeID name
''' the record (1 organisation, 2 contact). SetNoteDetails adds it with a new NoteID when it is not stored yet.
''' </summary>
Public Class NotesDetails

    Public Property ConnectionString As String = ""
    Public Property NoteID As Guid = Guid.Empty
    Public Property ParentID As Guid = Guid.Empty
    Public Property ParentTypeID As Integer
    Public Property Subject As String = ""
    Public Property Body As String = ""
    Public Property IsDisabled As Boolean
    Public Property CreatedBy As Integer
    Public Property LastUpdatedBy As Integer

    Public ReadOnly Property DateEntered As Date
    Public ReadOnly Property LastUpdated As Date
    Public ReadOnly Property CreatedByName As String = ""
    Public ReadOnly Property LastUpdatedByName As String = ""

    ''' <summary>
    ''' Reads the note by NoteID. The creator and updater names are looked up only when the row
    ''' exists.
    ''' </summary>
    Public Function GetNoteDetails() As Boolean
        Dim blnFound As Boolean = False
        Using cn As SqlConnection = CRMConnect(ConnectionString)
            Using cmd As SqlCommand = CRMNewCommand(cn, "SELECT * FROM tbl_VCRMNotes WHERE NoteID = @NoteID", "@NoteID", NoteID)
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    ' Without a row, blnFound stays False and no property changes.
                    If dr.Read() Then
                        blnFound = True
                        ParentID = CRMGuid(dr("ParentID"))
                        ParentTypeID = CRMInt(dr("ParentTypeID"))
                        Subject = CRMStr(dr("Subject"))
                        Body = CRMStr(dr("Body"))
                        IsDisabled = CRMBool(dr("IsDisabled"))
                        CreatedBy = CRMInt(dr("CreatedBy"))
                        LastUpdatedBy = CRMInt(dr("LastUpdatedBy"))
                        _DateEntered = CRMDate(dr("DateEntered"))
                        _LastUpdated = CRMDate(dr("LastUpdated"))
                    End If
                End Using
            End Using
            ' Runs after the reader is disposed, so the same connection is free for the name
            ' lookups. These use the CreatedBy and LastUpdatedBy values just read.
            If blnFound Then
                _CreatedByName = CRMUserName(cn, CreatedBy)
                _LastUpdatedByName = CRMUserName(cn, LastUpdatedBy)
            End If
        End Using
        Return blnFound
    End Function

    Public Sub SetNoteDetails()
        Using cn As SqlConnection = CRMConnect(ConnectionString)
            Dim blnExists As Boolean = False
            ' An empty NoteID makes a new Guid and skips the lookup, so the note is inserted.
            If NoteID.Equals(Guid.Empty) Then
                NoteID = Guid.NewGuid()
            Else
                ' A given NoteID that is not stored is inserted under that ID.
                blnExists = CRMExists(cn, "SELECT NoteID FROM tbl_VCRMNotes WHERE NoteID = @NoteID", "@NoteID", NoteID)
            End If
            If blnExists Then
                ' The update leaves CreatedBy and DateEntered unchanged.
                CRMExecute(cn, "UPDATE tbl_VCRMNotes SET ParentID = @ParentID, ParentTypeID = @ParentTypeID, Subject = @Subject, Body = @Body, " &
                    "IsDisabled = @IsDisabled, LastUpdatedBy = @LastUpdatedBy, LastUpdated = @LastUpdated WHERE NoteID = @NoteID",
                    "@ParentID", ParentID, "@ParentTypeID", ParentTypeID, "@Subject", Subject, "@Body", Body, "@IsDisabled", IsDisabled,
                    "@LastUpdatedBy", LastUpdatedBy, "@LastUpdated", Now, "@NoteID", NoteID)
            Else
                ' DateEntered is filled from @LastUpdated, so both times are equal on a new note.
                CRMExecute(cn, "INSERT INTO tbl_VCRMNotes (NoteID, ParentID, ParentTypeID, Subject, Body, IsDisabled, CreatedBy, DateEntered, LastUpdatedBy, LastUpdated) " &
                    "VALUES (@NoteID, @ParentID, @ParentTypeID, @Subject, @Body, @IsDisabled, @CreatedBy, @LastUpdated, @LastUpdatedBy, @LastUpdated)",
                    "@NoteID", NoteID, "@ParentID", ParentID, "@ParentTypeID", ParentTypeID, "@Subject", Subject, "@Body", Body, "@IsDisabled", IsDisabled,
                    "@CreatedBy", CreatedBy, "@LastUpdatedBy", LastUpdatedBy, "@LastUpdated", Now)
            End If
        End Using
    End Sub

End Class
