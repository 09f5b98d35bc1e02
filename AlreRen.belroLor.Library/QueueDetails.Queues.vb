' Keeps a queue's ten priorities, ten escalation levels and ten visual alerts in parallel arrays,
' one array per value. GetQueueDetails calls LoadQueueLists only after the tbl_Queues row has
' loaded. SetQueueDetails calls SaveQueueLists only once SaveRecord has returned a non-zero
' QueueID, so both need ConnectionString and QueueID set first. These are indexed properties, and
' RecordStore.MapColumns skips indexed properties, so they never pass through the generic row
' mapping. Visual alerts are read and written through a VisualAlerts object, by property names
' built at run time.
Imports System.Data.SqlClient

''' <summary>
''' QueueDetails: the ten priorities of a queue (tbl_QueueDueDates: minutes to due, absolute or
''' working time, display label), its ten escalation levels (tbl_QueueEscalations: alert time and
''' recipients) and its ten visual alerts (tbl_VisualAlerts: minutes and colour). Index 1 to 10.
''' </summary>
Partial Public Class QueueDetails

    ''' <summary>
    ''' Each array has upper bound 10 and so 11 slots. The loops here fill only 1 to 10, leaving
    ''' slot 0 unused, and an index outside 0 to 10 throws IndexOutOfRangeException.
    ''' </summary>
    Private Const ListSize As Integer = 10

    Private arrPriorityNumMins(ListSize) As String
    Private arrPriorityAbsolute(ListSize) As Boolean
    Private arrPriorityDisplayLabel(ListSize) As String
    Private arrEscalationAlertTime(ListSize) As String
    Private arrEscalationRecipients(ListSize) As String
    Private arrVisualAlert(ListSize) As String
    Private arrVisualAlertColour(ListSize) As String

    ''' <summary>Minutes from logging to due for a priority; "" when not set.</summary>
    Public Property PriorityNumMins(ByVal intPriority As Integer) As String
        Get
            ' A slot never set holds Nothing, so the getter returns "". The comparisons with "" in
            ' SaveQueueLists rely on this.
            Return IIf(arrPriorityNumMins(intPriority) Is Nothing, "", arrPriorityNumMins(intPriority))
        End Get
        Set(ByVal value As String)
            ' Nothing may be stored here, and the getter turns it back into "".
            arrPriorityNumMins(intPriority) = value
        End Set
    End Property

    ''' <summary>True when the priority's minutes count around the clock rather than in working hours.</summary>
    Public Property PriorityAbsolute(ByVal intPriority As Integer) As Boolean
        Get
            ' A slot that was never loaded or set reads as False.
            Return arrPriorityAbsolute(intPriority)
        End Get
        Set(ByVal value As Boolean)
            arrPriorityAbsolute(intPriority) = value
        End Set
    End Property

    Public Property PriorityDisplayLabel(ByVal intPriority As Integer) As String
        Get
            Return IIf(arrPriorityDisplayLabel(intPriority) Is Nothing, "", arrPriorityDisplayLabel(intPriority))
        End Get
        Set(ByVal value As String)
            arrPriorityDisplayLabel(intPriority) = value
        End Set
    End Property

    Public Property EscalationAlertTime(ByVal intLevel As Integer) As String
        Get
            Return IIf(arrEscalationAlertTime(intLevel) Is Nothing, "", arrEscalationAlertTime(intLevel))
        End Get
        Set(ByVal value As String)
            arrEscalationAlertTime(intLevel) = value
        End Set
    End Property

    Public Property EscalationRecipients(ByVal intLevel As Integer) As String
        Get
            Return IIf(arrEscalationRecipients(intLevel) Is Nothing, "", arrEscalationRecipients(intLevel))
        End Get
        Set(ByVal value As String)
            arrEscalationRecipients(intLevel) = value
        End Set
    End Property

    Public Property VisualAlert(ByVal intLevel As Integer) As String
        Get
            Return IIf(arrVisualAlert(intLevel) Is Nothing, "", arrVisualAlert(intLevel))
        End Get
        Set(ByVal value As String)
            arrVisualAlert(intLevel) = value
        End Set
    End Property

    Public Property VisualAlertColour(ByVal intLevel As Integer) As String
        Get
            Return IIf(arrVisualAlertColour(intLevel) Is Nothing, "", arrVisualAlertColour(intLevel))
        End Get
        Set(ByVal value As String)
            arrVisualAlertColour(intLevel) = value
        End Set
    End Property

    Private Sub LoadQueueLists()
        For i As Integer = 1 To ListSize
            ' Every slot is reset before reading, so a priority or level with no row does not keep
            ' a value from an earlier load.
            arrPriorityNumMins(i) = "" : arrPriorityAbsolute(i) = False : arrPriorityDisplayLabel(i) = ""
            arrEscalationAlertTime(i) = "" : arrEscalationRecipients(i) = ""
            arrVisualAlert(i) = "" : arrVisualAlertColour(i) = ""
        Next

        For Each oRow As DataRow In RecordStore.GetTable(ConnectionString, "SELECT PriorityID, NumMins, AbsoluteMins, DisplayLabel FROM tbl_QueueDueDates WHERE QueueID = @QueueID", New SqlParameter("@QueueID", QueueID)).Rows
            ' FromDB turns a NULL PriorityID into 0, which fails the range check. Rows with IDs
            ' outside 1 to 10 are ignored, and for a duplicate ID the last row read wins.
            Dim i As Integer = RecordStore.FromDB(oRow("PriorityID"), GetType(Integer))
            If i >= 1 And i <= ListSize Then
                ' A numeric NumMins comes back as its ToString text, for example 90 as "90", and
                ' NULL comes back as "".
                arrPriorityNumMins(i) = RecordStore.FromDB(oRow("NumMins"), GetType(String))
                ' NULL gives False. A numeric value is True when non-zero.
                arrPriorityAbsolute(i) = RecordStore.FromDB(oRow("AbsoluteMins"), GetType(Boolean))
                arrPriorityDisplayLabel(i) = RecordStore.FromDB(oRow("DisplayLabel"), GetType(String))
            End If
        Next

        For Each oRow As DataRow In RecordStore.GetTable(ConnectionString, "SELECT EscalationLevel, AlertTime, Recipients FROM tbl_QueueEscalations WHERE QueueID = @QueueID", New SqlParameter("@QueueID", QueueID)).Rows
            Dim i As Integer = RecordStore.FromDB(oRow("EscalationLevel"), GetType(Integer))
            If i >= 1 And i <= ListSize Then
                arrEscalationAlertTime(i) = RecordStore.FromDB(oRow("AlertTime"), GetType(String))
                arrEscalationRecipients(i) = RecordStore.FromDB(oRow("Recipients"), GetType(String))
            End If
        Next

        Dim oAlerts As New VisualAlerts
        oAlerts.ConnectionString = ConnectionString
        oAlerts.QueueID = QueueID
        ' When GetVisualAlerts returns False, every visual alert and colour stays "".
        If oAlerts.GetVisualAlerts() Then
            For i As Integer = 1 To ListSize
                ' CallByName reads properties by their built names, for example i = 3 gives Alert3
                ' and Alert3Colour. A renamed property fails only at run time.
                arrVisualAlert(i) = CallByName(oAlerts, "Alert" & i.ToString, CallType.Get)
                arrVisualAlertColour(i) = CallByName(oAlerts, "Alert" & i.ToString & "Colour", CallType.Get)
            Next
        End If
    End Sub

    Private Sub SaveQueueLists()
        ' The queue's rows are replaced wholesale. Both deletes run first, then only slots with
        ' content are inserted again, so a slot cleared to "" disappears from the table.
        RecordStore.Execute(ConnectionString, "DELETE FROM tbl_QueueDueDates WHERE QueueID = @QueueID", New SqlParameter("@QueueID", QueueID))
        RecordStore.Execute(ConnectionString, "DELETE FROM tbl_QueueEscalations WHERE QueueID = @QueueID", New SqlParameter("@QueueID", QueueID))
        For i As Integer = 1 To ListSize
            ' A slot is written when it has minutes or a label. One that has only PriorityAbsolute
            ' set to True is dropped.
            If PriorityNumMins(i) <> "" Or PriorityDisplayLabel(i) <> "" Then
                ' ToDB with an Integer column type trims the text. "90" goes in as 90, while "" or
                ' non-numeric text such as "abc" goes in as NULL.
                RecordStore.Execute(ConnectionString, "INSERT INTO tbl_QueueDueDates (QueueID, PriorityID, NumMins, AbsoluteMins, DisplayLabel) VALUES (@QueueID, @PriorityID, @NumMins, @AbsoluteMins, @DisplayLabel)",
                                    New SqlParameter("@QueueID", QueueID), New SqlParameter("@PriorityID", i),
                                    New SqlParameter("@NumMins", RecordStore.ToDB(PriorityNumMins(i), GetType(Integer))),
                                    New SqlParameter("@AbsoluteMins", PriorityAbsolute(i)), New SqlParameter("@DisplayLabel", PriorityDisplayLabel(i)))
            End If
            ' An escalation is kept when it has either a time or recipients. AlertTime is sent as
            ' text, unconverted.
            If EscalationAlertTime(i) <> "" Or EscalationRecipients(i) <> "" Then
                RecordStore.Execute(ConnectionString, "INSERT INTO tbl_QueueEscalations (QueueID, EscalationLevel, AlertTime, Recipients) VALUES (@QueueID, @EscalationLevel, @AlertTime, @Recipients)",
                                    New SqlParameter("@QueueID", QueueID), New SqlParameter("@EscalationLevel", i),
                                    New SqlParameter("@AlertTime", EscalationAlertTime(i)), New SqlParameter("@Recipients", EscalationRecipients(i)))
            End If
        Next

        Dim oAlerts As New VisualAlerts
        oAlerts.ConnectionString = ConnectionString
        oAlerts.QueueID = QueueID
        ' All ten alerts and colours are assigned, including empty ones, and are then handed over
        ' in one SetVisualAlerts call.
        For i As Integer = 1 To ListSize
            CallByName(oAlerts, "Alert" & i.ToString, CallType.Let, VisualAlert(i))
            CallByName(oAlerts, "Alert" & i.ToString & "Colour", CallType.Let, VisualAlertColour(i))
        Next
        oAlerts.SetVisualAlerts()
    End Sub

End Class
