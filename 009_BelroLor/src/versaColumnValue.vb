''' <summary>
''' Wraps a list of column name and value pairs, both kept as text and defaulting to empty strings.
''' </summary>
Public Class versaColumnValue

	Public Class ColumnValue
		Public Sub New()

		End Sub

		Private _strColumnName As String = String.Empty
		Public Property ColumnName() As String
			Get
				Return _strColumnName
			End Get
			Set(ByVal value As String)
				_strColumnName = value
			End Set
		End Property

		Private _strColumnData As String = String.Empty
		Public Property ColumnData() As String
			Get
				Return _strColumnData
			End Get
			Set(ByVal value As String)
				_strColumnData = value
			End Set
		End Property

	End Class

	''' <summary>
	''' Initialised at declaration so the list is ready before any add. Replacing it through
	''' ColumnValues also changes what aw returns, since both read this one field.
	''' </summary>
	Private m_ColumnValue As List(Of ColumnValue) = New List(Of ColumnValue)()
	Public Property ColumnValues() As List(Of ColumnValue)
		Get
			Return m_ColumnValue
		End Get
		Set(ByVal value As List(Of ColumnValue))
			m_ColumnValue = value
		End Set
	End Property

	' The same list under the name the report controller adds to; serialised once, as ColumnValues.
	<Newtonsoft.Json.JsonIgnore()> _
	Public ReadOnly Property aw() As List(Of ColumnValue)
		Get
			Return m_ColumnValue
		End Get
	End Property

End Class
