' Part of the System.Web.DataVisualization stand-in (not the original library): the parts of a chart 009 builds
' (series of data points with their custom properties, chart areas with their axes, titles, legends, border skin)
' and their collections. Chart.vb draws them.

Imports System.Collections.ObjectModel
Imports System.Globalization

Namespace System.Web.UI.DataVisualization.Charting

    ''' <summary>A collection whose items can also be found by Name.</summary>
    Public Class NamedCollection(Of T As ChartNamedElement)
        Inherits Collection(Of T)

        Default Public Overloads ReadOnly Property Item(ByVal name As String) As T
            Get
                Dim found As T = Me.FirstOrDefault(Function(e) e.Name = name)
                If found Is Nothing Then Throw New ArgumentException("No chart element named '" & name & "'.")
                Return found
            End Get
        End Property
    End Class

    Public MustInherit Class ChartNamedElement
        Public Property Name As String = ""
    End Class

    Public Class DataPoint
        Public Property XValue As Double
        Public Property YValues As Double()
        Public Property AxisLabel As String = ""
    End Class

    Public Class DataPointCollection
        Inherits Collection(Of DataPoint)

        ''' <summary>Adds a point; a non-numeric X becomes the point's axis label (and X its position).</summary>
        Public Function AddXY(ByVal xValue As Object, ParamArray yValue As Object()) As Integer
            Dim point As New DataPoint()
            Dim dblX As Double
            If xValue IsNot Nothing AndAlso Not TypeOf xValue Is String AndAlso Double.TryParse(Convert.ToString(xValue, CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, dblX) Then
                point.XValue = dblX
            Else
                point.XValue = Count + 1
                point.AxisLabel = If(Convert.ToString(xValue), "")
            End If
            point.YValues = yValue.Select(Function(y) ToDouble(y)).ToArray()
            Add(point)
            Return Count - 1
        End Function

        Private Shared Function ToDouble(ByVal value As Object) As Double
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return 0
            Dim dbl As Double
            If Double.TryParse(Convert.ToString(value, CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, dbl) Then Return dbl
            Return 0
        End Function
    End Class

    Public Class Series
        Inherits ChartNamedElement

        Private ReadOnly _customProperties As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Public Sub New()
        End Sub

        Public Sub New(ByVal name As String)
            Me.Name = name
        End Sub

        Public Property ChartType As SeriesChartType = SeriesChartType.Column
        Public Property Color As Color = Color.Empty
        Public Property Font As Font
        Public Property LabelForeColor As Color = Color.Black
        Public Property IsValueShownAsLabel As Boolean
        Public Property XAxisType As AxisType = AxisType.Primary
        Public Property BorderWidth As Integer = 1
        Public Property ShadowOffset As Integer
        Public ReadOnly Property Points As New DataPointCollection()

        ''' <summary>A custom property ("PointWidth", "DrawingStyle", ...); "" when unset.</summary>
        Default Public Property Item(ByVal name As String) As String
            Get
                Dim value As String = Nothing
                Return If(_customProperties.TryGetValue(name, value), value, "")
            End Get
            Set(ByVal value As String)
                _customProperties(name) = value
            End Set
        End Property
    End Class

    Public Class SeriesCollection
        Inherits NamedCollection(Of Series)
    End Class

    Public Class LabelStyle
        Public Property ForeColor As Color = Color.Black
        Public Property Font As Font
    End Class

    Public Class Grid
        Public Property LineColor As Color = Color.Black
    End Class

    Public Class TickMark
        Public Property LineColor As Color = Color.Black
    End Class

    Public Class Axis
        Public Property LineColor As Color = Color.Black
        Public ReadOnly Property LabelStyle As New LabelStyle()
        Public ReadOnly Property MajorGrid As New Grid()
        Public ReadOnly Property MajorTickMark As New TickMark()
        Public Property Title As String = ""
        Public Property TitleFont As Font
        Public Property TitleForeColor As Color = Color.Black
        ''' <summary>Distance between labels (0: chosen from the data).</summary>
        Public Property Interval As Double
    End Class

    Public Class ChartArea3DStyle
        ''' <summary>Kept; the stand-in draws flat charts.</summary>
        Public Property Enable3D As Boolean
    End Class

    Public Class ChartArea
        Inherits ChartNamedElement

        Public Property BackColor As Color = Color.Empty
        Public Property BackSecondaryColor As Color = Color.Empty
        Public Property BackGradientStyle As GradientStyle = GradientStyle.None
        Public Property BorderColor As Color = Color.Black
        Public Property BorderDashStyle As ChartDashStyle = ChartDashStyle.NotSet
        Public Property ShadowColor As Color = Color.Transparent
        Public ReadOnly Property AxisX As New Axis()
        Public ReadOnly Property AxisX2 As New Axis()
        Public ReadOnly Property AxisY As New Axis()
        Public ReadOnly Property AxisY2 As New Axis()
        Public ReadOnly Property Area3DStyle As New ChartArea3DStyle()
    End Class

    Public Class ChartAreaCollection
        Inherits NamedCollection(Of ChartArea)
    End Class

    Public Class Title
        Inherits ChartNamedElement

        Public Property Text As String = ""
        Public Property Font As Font
        Public Property ForeColor As Color = Color.Black
        Public Property Docking As Docking = Docking.Top
        Public Property Alignment As ContentAlignment = ContentAlignment.MiddleCenter
        Public Property Visible As Boolean = True
    End Class

    Public Class TitleCollection
        Inherits NamedCollection(Of Title)
    End Class

    Public Class Legend
        Inherits ChartNamedElement

        Public Property Enabled As Boolean = True
        Public Property IsTextAutoFit As Boolean = True
        Public Property Title As String = ""
        Public Property TitleFont As Font
        Public Property TitleForeColor As Color = Color.Black
        Public Property ForeColor As Color = Color.Black
        Public Property BackColor As Color = Color.Empty
        Public Property Font As Font
        Public Property Docking As Docking = Docking.Right
    End Class

    Public Class LegendCollection
        Inherits NamedCollection(Of Legend)
    End Class

    Public Class BorderSkin
        Public Property SkinStyle As BorderSkinStyle = BorderSkinStyle.None
    End Class

End Namespace
