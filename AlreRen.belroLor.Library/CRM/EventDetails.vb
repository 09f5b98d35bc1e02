''' <summary>
''' A calendar event of a queue, a row of tbl_Events keyed by EventID. SetEvent adds the event when
''' EventID is 0 (the database numbers it) or else updates it, and returns its EventID.
''' </summary>
Public Class EventDetails

    Public Property ConnectionString As String = ""
    Public Property EventID As Integer
    Public Property EventTitle As String = ""
    Public Property EventItem As String = ""
    Public Property EventStartDate As Date
    Public Property EventEndDate As Date
    Public Property EventPublish As Boolean
    Public Property CategoryID As Integer
    Public Property QueueID As Integer

    ''' <summary>
    ''' Filled only by GetEvent through the backing fields; SetEvent does not change them on the
    ''' object.
    ''' </summary>
    Public ReadOnly Property DateEntered As Date
    Public ReadOnly Property LastUpdated As Date

    ''' <summary>Reads the event with EventID; False when there is none.</summary>
    Public Function GetEvent() As Boolean
        Using cn As SqlConnection = CRMConnect(ConnectionString)
            Using cmd As SqlCommand = CRMNewCommand(cn, "SELECT * FROM tbl_Events WHERE EventID = @EventID", "@EventID", EventID)
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    If Not dr.Read() Then Return False
                    EventTitle = CRMStr(dr("EventTitle"))
                    EventItem = CRMStr(dr("EventItem"))
                    EventStartDate = CRMDate(dr("EventStartDate"))
                    EventEndDate = CRMDate(dr("EventEndDate"))
                    EventPublish = CRMBool(dr("EventPublish"))
                    CategoryID = CRMInt(dr("CategoryID"))
                    QueueID = CRMInt(dr("QueueID"))
                    _DateEntered = CRMDate(dr("DateEntered"))
                    _LastUpdated = CRMDate(dr("LastUpdated"))
                End Using
            End Using
        End Using
        Return True
    End Function

    Public Function SetEvent() As Integer
        Using cn As SqlConnection = CRMConnect(ConnectionString)
            ' @EventID is only needed by the existence check and the UPDATE. The INSERT leaves it
            ' unused, because the database numbers the new row.
            Dim arrValues() As Object = {"@EventTitle", EventTitle, "@EventItem", EventItem, "@EventStartDate", EventStartDate,
                "@EventEndDate", EventEndDate, "@EventPublish", EventPublish, "@CategoryID", CategoryID, "@QueueID", QueueID,
                "@LastUpdated", Now, "@EventID", EventID}
            ' EventID 0 skips the lookup. A nonzero EventID with no stored row also falls through
            ' to the insert.
            If EventID <> 0 AndAlso CRMExists(cn, "SELECT EventID FROM tbl_Events WHERE EventID = @EventID", "@EventID", EventID) Then
                CRMExecute(cn, "UPDATE tbl_Events SET EventTitle = @EventTitle, EventItem = @EventItem, EventStartDate = @EventStartDate, " &
                    "EventEndDate = @EventEndDate, EventPublish = @EventPublish, CategoryID = @CategoryID, QueueID = @QueueID, " &
                    "LastUpdated = @LastUpdated WHERE EventID = @EventID", arrValues)
            Else
                ' The batch inserts, then selects SCOPE_IDENTITY(), the identity made by this
                ' insert in this scope. An unknown nonzero EventID therefore gets a new number
                ' instead of its own. DateEntered and LastUpdated share the @LastUpdated value.
                Using cmd As SqlCommand = CRMNewCommand(cn, "INSERT INTO tbl_Events (EventTitle, EventItem, EventStartDate, EventEndDate, EventPublish, " &
                        "CategoryID, QueueID, DateEntered, LastUpdated) VALUES (@EventTitle, @EventItem, @EventStartDate, @EventEndDate, @EventPublish, " &
                        "@CategoryID, @QueueID, @LastUpdated, @LastUpdated); SELECT CAST(SCOPE_IDENTITY() AS int)", arrValues)
                    ' SCOPE_IDENTITY() yields a decimal, so the SQL casts it to int before CInt
                    ' converts the returned Object.
                    EventID = CInt(cmd.ExecuteScalar())
                End Using
            End If
        End Using
        ' Returns the unchanged EventID after an update, or the identity the database just
        ' assigned after an insert.
        Return EventID
    End Function

End Class
