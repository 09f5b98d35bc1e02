''' <summary>
''' Carries one date as text alongside a day name, both marked as data members so the data-contract
''' serializers include them; each defaults to an empty string rather than Nothing.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute()>
Public Class AssetBookingDate
	Public Sub New()

	End Sub

	Private _strDateValue As String = String.Empty
	<System.Runtime.Serialization.DataMemberAttribute()>
	Public Property DateValue() As String
		Get
			Return _strDateValue
		End Get
		Set(ByVal value As String)
			_strDateValue = value
		End Set
	End Property

	Private _strDayName As String = String.Empty
	<System.Runtime.Serialization.DataMemberAttribute()>
	Public Property DayName() As String
		Get
			Return _strDayName
		End Get
		Set(ByVal value As String)
			_strDayName = value
		End Set
	End Property

End Class
