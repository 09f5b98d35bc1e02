''' <summary>
''' Holds a list of chart entries together with a message string. The constructor starts the list
''' empty so callers can add entries without a null check, and the message starts as an empty
''' string.
''' </summary>
Public Class ReportChartData
    Private m_ReportChartData As List(Of ChartData)

    Public Property ChartingData() As List(Of ChartData)
        Get
            Return m_ReportChartData
        End Get
        Set(ByVal value As List(Of ChartData))
            m_ReportChartData = value
        End Set
    End Property
    Private _SysMsg As String = String.Empty
    Public Sub New()
        m_ReportChartData = New List(Of ChartData)
    End Sub
    Public Property SystemMessage() As String
        Get
            Return _SysMsg
        End Get
        Set(ByVal value As String)
            _SysMsg = value
        End Set
    End Property

    Public Class ChartData

        ''' <summary>
        ''' Each entry starts with zero IDs, empty strings and Nothing for both string arrays until
        ''' assigned.
        ''' </summary>
        Private _intReportID As Integer = 0
        Private _intReportTypeID As Integer = 0
        Private _strReportName As String = String.Empty
        Private _intChartTypeID As Integer = 0
        Private _strFreeText As String = String.Empty
        Private _strStartDate As String = String.Empty
        Private _strEndDate As String = String.Empty
        Private _aryParams As String() = Nothing
        Private _aryChartingDataPoints As String() = Nothing

    End Class
End Class
