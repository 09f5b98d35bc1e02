' Holds one chart label with a numeric value and converts such points to and from JSON with the
' data-contract JSON serializer. The three methods use no instance state, so any instance, even a
' blank one, can call them. Each deserializer builds a new point or list from the text rather than
' filling the caller.
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Json
Imports System.IO
Imports System.Text

<DataContractAttribute()>
Public Class ChartingDataPoint
	Private _strLabel As String = String.Empty
	<DataMemberAttribute()>
	Public Property Label() As String
		Get
			Return _strLabel
		End Get
		Set(ByVal value As String)
			_strLabel = value
		End Set
	End Property

	Private _dblValue As Double
	<DataMemberAttribute()>
	Public Property Value() As Double
		Get
			Return _dblValue
		End Get
		Set(ByVal value As Double)
			_dblValue = value
		End Set
	End Property

	Public Function DeserializeToPieChartData(ByVal jsonString As String) As ChartingDataPoint
		Dim PieCHart As ChartingDataPoint
		Using stream As New MemoryStream(Encoding.Unicode.GetBytes(jsonString))
			Dim serializer = New DataContractJsonSerializer(GetType(ChartingDataPoint))
			PieCHart = CType(serializer.ReadObject(stream), ChartingDataPoint)
		End Using
		Return PieCHart
	End Function
	Public Function DeserializeToListOfPieChartData(ByVal jsonString As String) As List(Of ChartingDataPoint)
		Dim lstData As List(Of ChartingDataPoint)
		Using stream As New MemoryStream(Encoding.Unicode.GetBytes(jsonString))
			Dim serializer = New DataContractJsonSerializer(GetType(List(Of ChartingDataPoint)))
			lstData = CType(serializer.ReadObject(stream), List(Of ChartingDataPoint))
		End Using
		Return lstData
	End Function
	''' <summary>
	''' The untyped parameter is serialised as its runtime type, so a single point, a list of points
	''' or another data contract all work; Nothing fails at GetType.
	''' </summary>
	Public Function SerializeToJsonString(ByVal objectToSerialize) As String
		Dim jsonString As String
		Using stream As New MemoryStream()
			Dim serializer = New DataContractJsonSerializer(objectToSerialize.GetType())
			serializer.WriteObject(stream, objectToSerialize)
			' Rewinds to the start, because writing left the position at the end and reading from
			' there would return an empty string.
			stream.Position = 0
			Using reader As New StreamReader(stream)
				jsonString = reader.ReadToEnd()
			End Using
		End Using
		Return jsonString
	End Function
End Class
