' Loads queue rows from a SQL Server table into an in-memory list and converts queue objects to
' and from JSON. Construct with a connection string, then call GetQueueList to append one
' versaQueue per row to QueueCollection. The list is never cleared, so a second call appends the
' same rows again. The JSON helpers use DataContractJsonSerializer and so read and write only the
' three members marked DataMember.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System
Imports System.Runtime.Serialization

Public Class versaQueueList


    ''' <summary>
    ''' DataContract makes serialization opt-in, so the private backing fields stay out of the JSON
    ''' and only the three DataMember properties appear.
    ''' </summary>
    <DataContract()>
    Public Class versaQueue
        Private _intQueueID As Integer      'Queue DB Table ID Number
        <DataMember()>
        Public Property QueueID() As Integer
            Get
                Return Me._intQueueID
            End Get
            Set(value As Integer)
                Me._intQueueID = value
            End Set
        End Property
        Private _strQueueName As String     'Queue Name 
        <DataMember()>
        Public Property QueueName() As String
            Get
                Return Me._strQueueName
            End Get
            Set(value As String)
                Me._strQueueName = value
            End Set
        End Property
        Private _blnQueueStatus As Boolean      'Queue Status 
        <DataMember()>
        Public Property QueueStatus() As Boolean
            Get
                Return Me._blnQueueStatus
            End Get
            Set(value As Boolean)
                Me._blnQueueStatus = value
            End Set
        End Property
    End Class

    Private _strConnectionString As String
    Private _mQueueCollection As New List(Of versaQueue)
    ''' <summary>
    ''' Holds the list of queues
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property QueueCollection() As List(Of versaQueue)
        Get
            Return _mQueueCollection
        End Get
        Set(ByVal value As List(Of versaQueue))
            _mQueueCollection = value
        End Set
    End Property
    Public Shared Function DeserializeToListOfQueues(jsonString As String) As List(Of versaQueue)
        Dim lstQueues As List(Of versaQueue)
        ' The text is encoded as UTF-16 bytes, an encoding the JSON reader detects as readily as
        ' UTF-8.
        Using ms As System.IO.MemoryStream = New System.IO.MemoryStream(System.Text.Encoding.Unicode.GetBytes(jsonString))
            Dim serializer As New System.Runtime.Serialization.Json.DataContractJsonSerializer(GetType(List(Of versaQueue)))
            ' Expects a JSON array such as [{"QueueID":1,"QueueName":"A","QueueStatus":true}]; a
            ' member missing from an object keeps its default value.
            lstQueues = DirectCast(serializer.ReadObject(ms), List(Of versaQueue))
        End Using
        Return lstQueues
    End Function

    Public Function DeserializeFromJsonObject(jsonString As String) As versaQueue
        Dim ds As versaQueue
        Using ms As System.IO.MemoryStream = New System.IO.MemoryStream(System.Text.Encoding.Unicode.GetBytes(jsonString))
            Dim serializer As New System.Runtime.Serialization.Json.DataContractJsonSerializer(GetType(versaQueue))
            ds = DirectCast(serializer.ReadObject(ms), versaQueue)
        End Using
        Return ds
    End Function
    Public Function SerializeToJsonString(objectToSerialize As [Object]) As String
        Dim returnString As String
        Using ms As System.IO.MemoryStream = New System.IO.MemoryStream()
            ' The serializer type comes from the runtime object, so passing Nothing fails here at
            ' GetType.
            Dim serializer As New System.Runtime.Serialization.Json.DataContractJsonSerializer(objectToSerialize.[GetType]())
            serializer.WriteObject(ms, objectToSerialize)
            ' Rewinds after writing; without this the reader would start at the end and return an
            ' empty string.
            ms.Position = 0
            Using sr As System.IO.StreamReader = New System.IO.StreamReader(ms)
                returnString = sr.ReadToEnd()
            End Using
        End Using
        Return returnString
    End Function


    ''' <summary>
    ''' The connection string is only stored here; no database work happens until GetQueueList is
    ''' called.
    ''' </summary>
    Public Sub New(connectionString As String)
        'New contructor
        _strConnectionString = connectionString
    End Sub
    Public Sub GetQueueList()
        Dim db As New Sql.SqlDatabase(_strConnectionString)
        Dim strSQL As String = String.Empty
        Dim reader As System.Data.SqlClient.SqlDataReader
        ' Rows arrive sorted by QueueName, so the collection fills in name order after any items
        ' it already holds.
        strSQL = "SELECT QueueID, QueueName, QueueStatus FROM tbl_Queues ORDER BY QueueName"
        reader = DirectCast(db.ExecuteReader(CommandType.Text, strSQL), System.Data.SqlClient.SqlDataReader)

        Do While reader.Read()
            Dim rowData As New versaQueue

            ' QueueID is converted with no null check, so a NULL ID throws. When the other two
            ' columns are NULL they keep their defaults of Nothing and False.
            rowData.QueueID = CInt(reader("QueueID"))

            If Not IsDBNull(reader("QueueName")) Then
                rowData.QueueName = CStr(reader("QueueName"))
            End If
            If Not IsDBNull(reader("QueueStatus")) Then
                rowData.QueueStatus = CBool(reader("QueueStatus"))
            End If

            'add the class data to the collection
            _mQueueCollection.Add(rowData)
            ' Remove the object reference
            rowData = Nothing
        Loop

        ' Closing the reader ends the result set once every row has been copied into the
        ' collection.
        reader.Close()
        reader = Nothing
    End Sub


End Class
