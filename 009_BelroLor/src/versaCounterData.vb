''' <summary>
''' Holds a list of counters, each with a mode, label and value kept as strings, plus a message.
''' </summary>
Public Class versaCounterData
	Public Class CounterData
		Public Sub New()

		End Sub

		Private _strCounterMode As String = String.Empty
		Public Property CounterMode() As String
			Get
				Return _strCounterMode
			End Get
			Set(ByVal value As String)
				_strCounterMode = value
			End Set
		End Property

		Private _strCounterLabel As String = String.Empty
		Public Property CounterLabel() As String
			Get
				Return _strCounterLabel
			End Get
			Set(ByVal value As String)
				_strCounterLabel = value
			End Set
		End Property

		''' <summary>
		''' The value is text, so numbers arrive already formatted and are not summed or compared
		''' here.
		''' </summary>
		Private _strCounterValue As String = String.Empty
		Public Property CounterValue() As String
			Get
				Return _strCounterValue
			End Get
			Set(ByVal value As String)
				_strCounterValue = value
			End Set
		End Property
	End Class

	''' <summary>
	''' An empty list from construction, so items can be added without a null check.
	''' </summary>
	Private m_CounterData As List(Of CounterData) = New List(Of CounterData)()
	Public Property versaCounters() As List(Of CounterData)
		Get
			Return m_CounterData
		End Get
		Set(ByVal value As List(Of CounterData))
			m_CounterData = value
		End Set
	End Property

	Private _strSystemMessage As String = String.Empty
	Public Property SystemMessage() As String
		Get
			Return _strSystemMessage
		End Get
		Set(ByVal value As String)
			_strSystemMessage = value
		End Set
	End Property
	Public Sub New()

		' Repeats the empty-string default already set on the field, so the message is never
		' Nothing after construction.
		_strSystemMessage = ""
	End Sub
End Class
