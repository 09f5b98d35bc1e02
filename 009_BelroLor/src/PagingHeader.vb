''' <summary>
''' Carries paging figures and a message for one page of results as independent values.
''' </summary>
Public Class PagingHeader
	Public Sub New()
	End Sub

	Private _TotalRecords As Integer
	Public Property TotalRecords() As Integer
		Get
			Return _TotalRecords
		End Get
		Set(ByVal value As Integer)
			_TotalRecords = value
		End Set
	End Property

	''' <summary>
	''' Nothing here derives this from TotalRecords and PageSize, so whoever fills the header must
	''' keep them consistent; for example, 45 records at 20 per page gives 3 pages.
	''' </summary>
	Private _TotalPages As Integer
	Public Property TotalPages() As Integer
		Get
			Return _TotalPages
		End Get
		Set(ByVal value As Integer)
			_TotalPages = value
		End Set
	End Property

	Private _PageSize As Integer
	Public Property PageSize() As Integer
		Get
			Return _PageSize
		End Get
		Set(ByVal value As Integer)
			_PageSize = value
		End Set
	End Property

	Private _PageNumber As Integer
	Public Property PageNumber() As Integer
		Get
			Return _PageNumber
		End Get
		Set(ByVal value As Integer)
			_PageNumber = value
		End Set
	End Property

	Private _CustomView As Boolean
	Public Property CustomView() As Boolean
		Get
			Return _CustomView
		End Get
		Set(ByVal value As Boolean)
			_CustomView = value
		End Set
	End Property


	''' <summary>
	''' Unlike the numeric fields, which default to zero, this starts as Nothing.
	''' </summary>
	Private _SysMsg As String
	Public Property SystemMessage() As String
		Get
			Return _SysMsg
		End Get
		Set(ByVal value As String)
			_SysMsg = value
		End Set
	End Property
End Class
