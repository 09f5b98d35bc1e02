' Loads one board's settings from SQL Server into this object, writes them back, and converts the
' object to and from JSON. GetVersaBoardDetails fills the private fields using the connection
' string given to the constructor. SetVersaBoardDetails writes them back through a connection
' string passed in. The board ID, whether loaded by the read or set through versaBoardID, keys
' every later write. Only data members travel through JSON, so the connection string never does.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Json
Imports System.IO
Imports System.Text
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

<DataContractAttribute()>
Public Class versaBoardDetails

#Region "Routines"
	''' <summary>
	''' Returns a new object rather than filling this one. The serializer does not run the
	''' constructor, so the result has no connection string for GetVersaBoardDetails, while
	''' SetVersaBoardDetails, which takes its own, still works.
	''' </summary>
	Public Function DeserializeFromJsonObject(ByVal jsonString As String) As versaBoardDetails
		Dim ds As versaBoardDetails
		Using stream As New MemoryStream(Encoding.Unicode.GetBytes(jsonString))
			Dim serializer = New DataContractJsonSerializer(GetType(versaBoardDetails))
			ds = CType(serializer.ReadObject(stream), versaBoardDetails)
		End Using
		Return ds
	End Function
	Public Function SerializeToJsonString(ByVal objectToSerialize) As String
		Dim jsonString As String
		Using stream As New MemoryStream()
			Dim serializer = New DataContractJsonSerializer(objectToSerialize.GetType())
			serializer.WriteObject(stream, objectToSerialize)
			stream.Position = 0
			Using reader As New StreamReader(stream)
				jsonString = reader.ReadToEnd()
			End Using
		End Using
		Return jsonString
	End Function

	Public Function GetVersaBoardDetails(ByVal versaBoardID As Integer) As Boolean
		' Assigning to the function name sets the result, which stays False unless a row is found.
		GetVersaBoardDetails = False
		Dim strSQL As String = String.Empty
		Dim objFormats As New DateFormatTools(_strConnectionString)
		Dim SqlDB As Database = New SqlDatabase(_strConnectionString)
		' Each user name is built as first name, space, last name. QueueList uses FOR XML PATH
		' with the data() column to join each queue ID, suffixed by a comma, with spaces between
		' them, so queues 3 and 7 come back as "3, 7,".
		strSQL = "SELECT versaBoardID, BoardName, DateEntered, LastUpdated, CreatedBy, LastUpdatedBy, " &
		"(SELECT FirstName + ' ' + LastName FROM tbl_Users WHERE tbl_Users.UserID = tbl_versaBoard.CreatedBy) As CreatedByName, " &
		"(SELECT FirstName + ' ' + LastName FROM tbl_Users WHERE tbl_Users.UserID = tbl_versaBoard.LastUpdatedBy) As LastUpdatedByName, " &
		" Status, AllowPublic, " &
		"(SELECT CAST(QueueID As varchar) + ',' As 'data()' FROM tbl_versaBoardQueues WHERE versaBoardID = " & versaBoardID.ToString & " FOR XML PATH('')) As QueueList " &
		"FROM tbl_versaBoard WHERE versaBoardID = " & versaBoardID.ToString
		Dim rdr As SqlDataReader = SqlDB.ExecuteReader(CommandType.Text, strSQL)
		Try
			' Only the first row is read; with no matching board the result stays False and every
			' field keeps its previous value.
			If rdr.Read Then
				GetVersaBoardDetails = True
				_intBoardID = versaBoardID
				If Not IsDBNull(rdr("BoardName")) Then
					_strBoardName = rdr("BoardName")
				Else
					_strBoardName = ""
				End If
				If Not IsDBNull(rdr("DateEntered")) Then
					_strDisplayDateEntered = objFormats.DisplayFormat(rdr("DateEntered"), True)
				Else
					_strDisplayDateEntered = ""
				End If
				If Not IsDBNull(rdr("LastUpdated")) Then
					_strDisplayLastUpdated = objFormats.DisplayFormat(rdr("LastUpdated"), True)
				Else
					_strDisplayLastUpdated = ""
				End If
				If Not IsDBNull(rdr("CreatedBy")) Then
					_intCreatedBy = rdr("CreatedBy")
				Else
					_intCreatedBy = 0
				End If
				If Not IsDBNull(rdr("LastUpdatedBy")) Then
					_intLastUpdatedBy = rdr("LastUpdatedBy")
				Else
					_intLastUpdatedBy = 0
				End If
				If Not IsDBNull(rdr("CreatedByName")) Then
					_strCreatedByName = rdr("CreatedByName")
				Else
					_strCreatedByName = ""
				End If
				If Not IsDBNull(rdr("LastUpdatedByName")) Then
					_strLastUpdatedByName = rdr("LastUpdatedByName")
				Else
					_strLastUpdatedByName = ""
				End If
				If Not IsDBNull(rdr("Status")) Then
					_blnActive = rdr("Status")
				Else
					_blnActive = False
				End If
				If Not IsDBNull(rdr("AllowPublic")) Then
					_blnPublic = rdr("AllowPublic")
				Else
					_blnPublic = False
				End If
				' No queue rows give NULL and hence an empty list, while a non-empty value drops
				' its trailing comma, turning "3, 7," into "3, 7". An empty but non-NULL string
				' leaves the previous list untouched.
				If Not IsDBNull(rdr("QueueList")) Then
					If CType(rdr("QueueList"), String) <> "" Then
						_strQueueList = rdr("QueueList")
						_strQueueList = Left(_strQueueList, Len(_strQueueList) - 1)
					End If
				Else
					_strQueueList = ""
				End If
			End If
		Finally
			' Runs even when a conversion above throws, so the reader is closed on every path
			' after ExecuteReader returns.
			rdr.Close()
			rdr = Nothing
		End Try
		Return GetVersaBoardDetails
	End Function

	Public Function SetVersaBoardDetails(ByVal connectionString As String) As Boolean
		Dim strSQL As String = String.Empty
		Dim SqlDB As SqlDatabase = New SqlDatabase(connectionString)
		Dim cmdSB As DbCommand
		' The update runs on its own before the queue work below, so it stays committed even if
		' that later transaction rolls back. CreatedBy and the entry date are not written.
		strSQL = "UPDATE tbl_versaBoard SET BoardName = @BoardName, LastUpdatedBy = @LastUpdatedBy, LastUpdated = @LastUpdated, Status = @Status, AllowPublic = @AllowPublic WHERE versaBoardID = " & _intBoardID.ToString
		cmdSB = SqlDB.GetSqlStringCommand(strSQL)

		SqlDB.AddInParameter(cmdSB, "BoardName", SqlDbType.NVarChar, _strBoardName)
		SqlDB.AddInParameter(cmdSB, "LastUpdatedBy", SqlDbType.Int, _intLastUpdatedBy)
		' The timestamp comes from this server's clock at the moment of saving, not from any field
		' of the object.
		SqlDB.AddInParameter(cmdSB, "LastUpdated", SqlDbType.DateTime, System.DateTime.Now)
		SqlDB.AddInParameter(cmdSB, "Status", SqlDbType.Bit, _blnActive)
		SqlDB.AddInParameter(cmdSB, "AllowPublic", SqlDbType.Bit, _blnPublic)
		SqlDB.ExecuteNonQuery(cmdSB)
		' Nothing and an empty string both compare equal to "" here, so either one skips the queue
		' step and leaves the board's existing queue rows as they are.
		If _strQueueList <> "" Then
			strSQL = "DELETE FROM tbl_versaBoardQueues WHERE versaBoardID = " & _intBoardID.ToString
			Using conn As DbConnection = SqlDB.CreateConnection()
				conn.Open()
				' Deleting and reinserting share one transaction, so a failure restores the old
				' queue rows instead of leaving the board with none.
				Dim trans As DbTransaction = conn.BeginTransaction()
				Try
					Dim cmdDelete As DbCommand = SqlDB.GetSqlStringCommand(strSQL)
					cmdDelete.Connection = conn
					cmdDelete.Transaction = trans
					cmdDelete.ExecuteNonQuery()
					Dim aryQueueList() As String
					' The saved list "3, 7" splits into "3" and " 7", giving two inserts; each
					' piece is sent unchanged as an NVarChar parameter, leading space included.
					aryQueueList = Split(_strQueueList, ",")
					For intQueue As Integer = 0 To UBound(aryQueueList)
						strSQL = "INSERT INTO tbl_versaBoardQueues (versaBoardID, QueueID) VALUES (" & _intBoardID.ToString & ", @QueueID)"
						Dim cmdQueue As DbCommand = SqlDB.GetSqlStringCommand(strSQL)
						SqlDB.AddInParameter(cmdQueue, "QueueID", SqlDbType.NVarChar, aryQueueList(intQueue))
						cmdQueue.Connection = conn
						cmdQueue.Transaction = trans
						cmdQueue.ExecuteNonQuery()
					Next
					trans.Commit()
				Catch
					trans.Rollback()
					' Rethrowing after rollback means the caller sees the failure as an exception;
					' otherwise the method returns True.
					Throw
				End Try
			End Using
		End If

		Return True
	End Function

#End Region

#Region "Properties"

	Private _intBoardID As Integer
	<DataMemberAttribute()>
	Public Property versaBoardID() As Integer
		Get
			Return _intBoardID
		End Get
		Set(ByVal value As Integer)
			_intBoardID = value
		End Set
	End Property

	''' <summary>
	''' Comma-separated queue IDs: filled from the database by GetVersaBoardDetails and used by
	''' SetVersaBoardDetails to drive the delete-and-reinsert.
	''' </summary>
	Private _strQueueList As String
	<DataMemberAttribute()>
	Public Property QueueList() As String
		Get
			Return _strQueueList
		End Get
		Set(ByVal value As String)
			_strQueueList = value
		End Set
	End Property

	Private _strBoardName As String
	<DataMemberAttribute()>
	Public Property BoardName() As String
		Get
			Return _strBoardName
		End Get
		Set(ByVal value As String)
			_strBoardName = value
		End Set
	End Property

	Private _strDisplayLastUpdated As String
	<DataMemberAttribute()>
	Public Property DisplayLastUpdated() As String
		Get
			Return _strDisplayLastUpdated
		End Get
		Set(ByVal value As String)
			_strDisplayLastUpdated = value
		End Set
	End Property

	Private _strDisplayDateEntered As String
	<DataMemberAttribute()>
	Public Property DisplayDateEntered() As String
		Get
			Return _strDisplayDateEntered
		End Get
		Set(ByVal value As String)
			_strDisplayDateEntered = value
		End Set
	End Property

	Private _intCreatedBy As Integer
	<DataMemberAttribute()>
	Public Property CreatedBy() As Integer
		Get
			Return _intCreatedBy
		End Get
		Set(ByVal value As Integer)
			_intCreatedBy = value
		End Set
	End Property

	Private _intLastUpdatedBy As Integer
	<DataMemberAttribute()>
	Public Property LastUpdatedBy() As Integer
		Get
			Return _intLastUpdatedBy
		End Get
		Set(ByVal value As Integer)
			_intLastUpdatedBy = value
		End Set
	End Property

	Private _strCreatedByName As String
	<DataMemberAttribute()>
	Public Property CreatedByName() As String
		Get
			Return _strCreatedByName
		End Get
		Set(ByVal value As String)
			_strCreatedByName = value
		End Set
	End Property

	Private _strLastUpdatedByName As String
	<DataMemberAttribute()>
	Public Property LastUpdatedByName() As String
		Get
			Return _strLastUpdatedByName
		End Get
		Set(ByVal value As String)
			_strLastUpdatedByName = value
		End Set
	End Property

	Private _blnActive As Boolean
	<DataMemberAttribute()>
	Public Property Active() As Boolean
		Get
			Return _blnActive
		End Get
		Set(ByVal value As Boolean)
			_blnActive = value
		End Set
	End Property

	Private _blnPublic As Boolean
	<DataMemberAttribute()>
	Public Property AllowPublic() As Boolean
		Get
			Return _blnPublic
		End Get
		Set(ByVal value As Boolean)
			_blnPublic = value
		End Set
	End Property


	''' <summary>
	''' Used only by GetVersaBoardDetails; it is not a data member, so it is absent after
	''' deserialisation.
	''' </summary>
	Private _strConnectionString As String


	Public Sub New(ByVal connectionString As String)
		_strConnectionString = connectionString
	End Sub

#End Region

End Class
