' Part of the System.Web.DataVisualization stand-in (not the original library): the enumerations 009 sets, with the
' numbers of the original (009's reporting_dashboard reads them from its chart settings as numbers).

Namespace System.Web.UI.DataVisualization.Charting

    ''' <summary>
    ''' Only some of the library's chart types are defined here; the library also has types such as
    ''' Stock, Candlestick, Range, Radar and Polar, so a stored number for one of those converts to
    ''' a value with no name in this stub.
    ''' </summary>
    Public Enum SeriesChartType
        Point = 0
        FastPoint = 1
        Bubble = 2
        Line = 3
        Spline = 4
        StepLine = 5
        FastLine = 6
        Bar = 7
        StackedBar = 8
        StackedBar100 = 9
        Column = 10
        StackedColumn = 11
        StackedColumn100 = 12
        Area = 13
        SplineArea = 14
        StackedArea = 15
        StackedArea100 = 16
        Pie = 17
        Doughnut = 18
        Funnel = 33
    End Enum

    Public Enum AxisType
        Primary = 0
        Secondary = 1
    End Enum

    Public Enum ChartImageType
        Bmp = 0
        Jpeg = 1
        Png = 2
        Emf = 3
    End Enum

    Public Enum ImageStorageMode
        UseHttpHandler = 0
        UseImageLocation = 1
    End Enum

    Public Enum BorderSkinStyle
        None = 0
        Emboss = 1
        Raised = 2
        Sunken = 3
        FrameThin1 = 4
        FrameThin2 = 5
        FrameThin3 = 6
        FrameThin4 = 7
        FrameThin5 = 8
        FrameThin6 = 9
        FrameTitle1 = 10
        FrameTitle2 = 11
        FrameTitle3 = 12
        FrameTitle4 = 13
        FrameTitle5 = 14
        FrameTitle6 = 15
        FrameTitle7 = 16
        FrameTitle8 = 17
    End Enum

    Public Enum ChartDashStyle
        NotSet = 0
        Dash = 1
        DashDot = 2
        DashDotDot = 3
        Dot = 4
        Solid = 5
    End Enum

    Public Enum GradientStyle
        None = 0
        LeftRight = 1
        TopBottom = 2
        Center = 3
        DiagonalLeft = 4
        DiagonalRight = 5
        HorizontalCenter = 6
        VerticalCenter = 7
    End Enum

    Public Enum Docking
        Top = 0
        Right = 1
        Bottom = 2
        Left = 3
    End Enum

End Namespace
