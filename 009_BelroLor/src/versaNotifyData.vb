''' <summary>
''' Carries a list of notification entries plus a message string; the outer class only holds the
''' list and adds no behaviour.
''' </summary>
Public Class versaNotifyData
	Public Sub New()
	End Sub


	''' <summary>
	''' Every field has a default, integers 0 and strings empty, so a new entry serialises without
	''' nulls.
	''' </summary>
	Public Class NotifyData
		''' <summary>
		''' A count held as a plain integer; nothing here relates it to ActionID or to the number of
		''' entries in the list.
		''' </summary>
		Private _intActionCount As Integer = 0
		Public Property ActionCount() As Integer
			Get
				Return _intActionCount
			End Get
			Set(ByVal value As Integer)
				_intActionCount = value
			End Set
		End Property

		Private _intActionID As Integer = 0
		Public Property ActionID() As Integer
			Get
				Return _intActionID
			End Get
			Set(ByVal value As Integer)
				_intActionID = value
			End Set
		End Property

		''' <summary>
		''' Record and record-type IDs are stored side by side and never validated against each
		''' other here.
		''' </summary>
		Private _intRecordID As Integer = 0
		Public Property RecordID() As Integer
			Get
				Return _intRecordID
			End Get
			Set(ByVal value As Integer)
				_intRecordID = value
			End Set
		End Property

		Private _intRecordTypeID As Integer = 0
		Public Property RecordTypeID() As Integer
			Get
				Return _intRecordTypeID
			End Get
			Set(ByVal value As Integer)
				_intRecordTypeID = value
			End Set
		End Property

		Private _strTitle As String = String.Empty
		Public Property Title() As String
			Get
				Return _strTitle
			End Get
			Set(ByVal value As String)
				_strTitle = value
			End Set
		End Property

		Private _strDescription As String = String.Empty
		Public Property Description() As String
			Get
				Return _strDescription
			End Get
			Set(ByVal value As String)
				_strDescription = value
			End Set
		End Property

		''' <summary>
		''' A whole number only; the unit is not fixed by this class.
		''' </summary>
		Private _intDuration As Integer = 0
		Public Property Duration() As Integer
			Get
				Return _intDuration
			End Get
			Set(ByVal value As Integer)
				_intDuration = value
			End Set
		End Property

	End Class
	''' <summary>
	''' Created with the object, so the list is empty rather than Nothing.
	''' </summary>
	Private m_versaNotifyData As List(Of NotifyData) = New List(Of NotifyData)()
	Public Property NotifierData() As List(Of NotifyData)
		Get
			Return m_versaNotifyData
		End Get
		Set(ByVal value As List(Of NotifyData))
			m_versaNotifyData = value
		End Set
	End Property

	Private _SysMsg As String = String.Empty
	Public Property SystemMessage() As String
		Get
			Return _SysMsg
		End Get
		Set(ByVal value As String)
			_SysMsg = value
		End Set
	End Property

End Class
