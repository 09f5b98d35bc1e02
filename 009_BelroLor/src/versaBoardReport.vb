''' <summary>
''' Packages a list of per-report settings for a board together with a message string, as plain
''' properties with no logic. Each entry holds IDs, layout and chart settings, a date range, display
''' flags and text for one report, all stored exactly as given.
''' </summary>
Public Class versaBoardReport
	''' <summary>
	''' No field has an initialiser, so every string property returns Nothing and every integer 0
	''' until set. Callers reading a fresh entry must allow for Nothing rather than an empty string,
	''' unlike the other data classes here.
	''' </summary>
	Public Class ReportData
		Public Sub New()
		End Sub

		Private _ActionType As String
		Public Property ActionType() As String
			Get
				Return _ActionType
			End Get
			Set(ByVal value As String)
				_ActionType = value
			End Set
		End Property

		Private _BoardID As Integer
		Public Property BoardID() As Integer
			Get
				Return _BoardID
			End Get
			Set(ByVal value As Integer)
				_BoardID = value
			End Set
		End Property

		Private _PageID As Integer
		Public Property PageID() As Integer
			Get
				Return _PageID
			End Get
			Set(ByVal value As Integer)
				_PageID = value
			End Set
		End Property

		Private _ReportID As Integer
		Public Property ReportID() As Integer
			Get
				Return _ReportID
			End Get
			Set(ByVal value As Integer)
				_ReportID = value
			End Set
		End Property

		''' <summary>
		''' Positions are strings recorded without checking, so old and new values may hold any text
		''' the caller sends.
		''' </summary>
		Private _OldPosition As String
		Public Property OldPosition() As String
			Get
				Return _OldPosition
			End Get
			Set(ByVal value As String)
				_OldPosition = value
			End Set
		End Property

		Private _NewPosition As String
		Public Property NewPosition() As String
			Get
				Return _NewPosition
			End Get
			Set(ByVal value As String)
				_NewPosition = value
			End Set
		End Property

		Private _BorderStyle As String
		Public Property BorderStyle() As String
			Get
				Return _BorderStyle
			End Get
			Set(ByVal value As String)
				_BorderStyle = value
			End Set
		End Property

		''' <summary>
		''' Width and height are text, so units or percentages are kept exactly as supplied, and
		''' nothing here parses them.
		''' </summary>
		Private _ChartWidth As String
		Public Property ChartWidth() As String
			Get
				Return _ChartWidth
			End Get
			Set(ByVal value As String)
				_ChartWidth = value
			End Set
		End Property

		Private _ChartHeight As String
		Public Property ChartHeight() As String
			Get
				Return _ChartHeight
			End Get
			Set(ByVal value As String)
				_ChartHeight = value
			End Set
		End Property

		''' <summary>
		''' The numbers this accepts are not restricted or checked here.
		''' </summary>
		Private _ChartEngine As Integer
		Public Property ChartEngine() As Integer
			Get
				Return _ChartEngine
			End Get
			Set(ByVal value As Integer)
				_ChartEngine = value
			End Set
		End Property

		Private _ChartType As String
		Public Property ChartType() As String
			Get
				Return _ChartType
			End Get
			Set(ByVal value As String)
				_ChartType = value
			End Set
		End Property

		Private _ChartSeriesColours As String
		Public Property ChartSeriesColours() As String
			Get
				Return _ChartSeriesColours
			End Get
			Set(ByVal value As String)
				_ChartSeriesColours = value
			End Set
		End Property

		Private _ChartSettings As String
		Public Property ChartSettings() As String
			Get
				Return _ChartSettings
			End Get
			Set(ByVal value As String)
				_ChartSettings = value
			End Set
		End Property

		Private _Enable3D As String
		Public Property Enable3D() As String
			Get
				Return _Enable3D
			End Get
			Set(ByVal value As String)
				_Enable3D = value
			End Set
		End Property

		''' <summary>
		''' The date range is kept as two strings, so nothing here checks their format or that the
		''' start precedes the end.
		''' </summary>
		Private _StartDate As String
		Public Property StartDate() As String
			Get
				Return _StartDate
			End Get
			Set(ByVal value As String)
				_StartDate = value
			End Set
		End Property

		Private _EndDate As String
		Public Property EndDate() As String
			Get
				Return _EndDate
			End Get
			Set(ByVal value As String)
				_EndDate = value
			End Set
		End Property

		''' <summary>
		''' These display switches are strings, not Booleans, so values such as "true", "1" or an
		''' empty string pass through unchanged, and the reader of the entry decides how to
		''' interpret them.
		''' </summary>
		Private _ShowTable As String
		Public Property ShowTable() As String
			Get
				Return _ShowTable
			End Get
			Set(ByVal value As String)
				_ShowTable = value
			End Set
		End Property

		Private _ShowHeader As String
		Public Property ShowHeader() As String
			Get
				Return _ShowHeader
			End Get
			Set(ByVal value As String)
				_ShowHeader = value
			End Set
		End Property

		Private _ShowFooter As String
		Public Property ShowFooter() As String
			Get
				Return _ShowFooter
			End Get
			Set(ByVal value As String)
				_ShowFooter = value
			End Set
		End Property

		Private _ShowTitle As String
		Public Property ShowTitle() As String
			Get
				Return _ShowTitle
			End Get
			Set(ByVal value As String)
				_ShowTitle = value
			End Set
		End Property

		Private _ShowHeading As String
		Public Property ShowHeading() As String
			Get
				Return _ShowHeading
			End Get
			Set(ByVal value As String)
				_ShowHeading = value
			End Set
		End Property

		Private _ShowDescription As String
		Public Property ShowDescription() As String
			Get
				Return _ShowDescription
			End Get
			Set(ByVal value As String)
				_ShowDescription = value
			End Set
		End Property

		''' <summary>
		''' Free-form text, with no structure enforced here.
		''' </summary>
		Private _Parameters As String
		Public Property Parameters() As String
			Get
				Return _Parameters
			End Get
			Set(ByVal value As String)
				_Parameters = value
			End Set
		End Property

		Private _strPageHeader As String
		Public Property PageHeader() As String
			Get
				Return _strPageHeader
			End Get
			Set(ByVal value As String)
				_strPageHeader = value
			End Set
		End Property

		Private _strPageFooter As String
		Public Property PageFooter() As String
			Get
				Return _strPageFooter
			End Get
			Set(ByVal value As String)
				_strPageFooter = value
			End Set
		End Property

	End Class

	''' <summary>
	''' Created in the constructor so a new report has an empty list ready; the setter may replace
	''' it, including with Nothing.
	''' </summary>
	Private m_versaBoardReport As List(Of ReportData)
	Public Property BoardReports() As List(Of ReportData)
		Get
			Return m_versaBoardReport
		End Get
		Set(ByVal value As List(Of ReportData))
			m_versaBoardReport = value
		End Set
	End Property

	''' <summary>
	''' Starts as an empty string, so it is never Nothing unless assigned.
	''' </summary>
	Private _SysMsg As String = String.Empty
	Public Property SystemMessage() As String
		Get
			Return _SysMsg
		End Get
		Set(ByVal value As String)
			_SysMsg = value
		End Set
	End Property
	Public Sub New()
		m_versaBoardReport = New List(Of ReportData)()
	End Sub
End Class
