' Chart control stand-in (stubs/DataVisualization) in the call shapes of 009's reporting_dashboard_generic.aspx.vb
' (chart control case) and reporting_dashboard.aspx.vb: the chart rendered as an <img> whose image shows the data.
Imports System.Drawing
Imports System.Text.RegularExpressions
Imports System.Web.UI
Imports System.Web.UI.DataVisualization.Charting

Public Class ChartTests
    Implements IDisposable

    ''' <summary>
    ''' Each instance gets its own folder name, so images from different tests never mix, and
    ''' Dispose removes the folder after the test.
    ''' </summary>
    Private ReadOnly _folder As String = "TempImages-" & Guid.NewGuid().ToString("N")

    Public Sub Dispose() Implements IDisposable.Dispose
        Dim strFolder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, _folder)
        If Directory.Exists(strFolder) Then Directory.Delete(strFolder, True)
    End Sub

    ''' <summary>
    ''' values may hold at most three entries, one per name in strQueues; a fourth would index past
    ''' that array.
    ''' </summary>
    Private Function NewChart(ByVal chartType As SeriesChartType, ByVal values As Double()) As Chart
        Dim imgReportChart As New Chart
        imgReportChart.ID = "chart_1"
        imgReportChart.Height = System.Web.UI.WebControls.Unit.Pixel(240)
        imgReportChart.Width = System.Web.UI.WebControls.Unit.Pixel(320)
        ' The #SEQ token is expected to be replaced by a six-digit number, with .png appended,
        ' when the image is written; the column test's pattern checks this.
        imgReportChart.ImageLocation = "~/" & _folder & "/ChartPic_#SEQ(300,3)_1"
        imgReportChart.ImageStorageMode = ImageStorageMode.UseImageLocation
        imgReportChart.ImageType = ChartImageType.Png
        With imgReportChart
            .BorderSkin.SkinStyle = BorderSkinStyle.Emboss
            .BorderlineDashStyle = ChartDashStyle.Solid
            .BackSecondaryColor = Color.White
            .BackGradientStyle = GradientStyle.TopBottom
            .BorderlineWidth = 2
            .BackColor = ColorTranslator.FromHtml("#CBD9EE")
            .ToolTip = "Calls by queue"
            .CssClass = "imgReportChart"
        End With
        Dim aLegend As New Legend
        aLegend.Name = "Default_1"
        aLegend.Title = "Calls by queue"
        imgReportChart.Legends.Add(aLegend)
        Dim aSeries As New Series
        aSeries.Name = "Calls"
        aSeries.ChartType = chartType
        ' Pure red is exactly what CountRed looks for, so the drawn column area can be measured in
        ' pixels.
        aSeries.Color = Color.FromArgb(255, 0, 0)
        Dim strQueues As String() = {"Desk", "Network", "Email"}
        For intRowCount As Integer = 0 To values.Length - 1
            aSeries.Points.AddXY(strQueues(intRowCount), values(intRowCount))
        Next
        imgReportChart.Series.Add(aSeries)
        imgReportChart.Series(0)("PointWidth") = "0.6"
        imgReportChart.Series(0).IsValueShownAsLabel = True
        Dim objChartArea As New ChartArea()
        objChartArea.Name = "ChartArea_1"
        objChartArea.BackColor = Color.Beige
        imgReportChart.ChartAreas.Add(objChartArea)
        Return imgReportChart
    End Function

    ''' <summary>Renders the control as a page would and returns the &lt;img&gt; tag and the image it points at.</summary>
    Private Function Render(ByVal chart As Chart, ByRef image As Bitmap) As String
        Dim sw As New StringWriter()
        chart.RenderControl(New HtmlTextWriter(sw))
        Dim strHtml As String = sw.ToString()
        ' This takes the first src attribute in the HTML. With ImageLocation storage it is a path
        ' relative to the application base folder.
        Dim strSrc As String = Regex.Match(strHtml, "src=""([^""]+)""").Groups(1).Value
        ' The bytes are read first and the bitmap is built from a memory stream, so the image file
        ' is not held open and Dispose can delete the folder.
        image = New Bitmap(New MemoryStream(File.ReadAllBytes(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, strSrc))))
        Return strHtml
    End Function

    Private Shared Function CountRed(ByVal image As Bitmap) As Integer
        Dim n As Integer = 0
        For x As Integer = 0 To image.Width - 1
            For y As Integer = 0 To image.Height - 1
                Dim c As Color = image.GetPixel(x, y)
                ' The thresholds allow for antialiased edges around the series colour: (250, 10,
                ' 5) counts, but (200, 0, 0) and (250, 20, 0) do not.
                If c.R > 240 AndAlso c.G < 15 AndAlso c.B < 15 Then n += 1
            Next
        Next
        Return n
    End Function

    <Fact>
    Public Sub Column_chart_is_written_to_the_image_location_with_its_bars()
        Dim image As Bitmap = Nothing
        Dim strHtml As String = Render(NewChart(SeriesChartType.Column, {4, 10, 6}), image)

        Assert.Contains("<img", strHtml)
        ' The stored file name must carry the six-digit sequence and the extension, and the
        ' CssClass and the pixel Width and Height must carry through.
        Assert.Matches(_folder & "/ChartPic_\d{6}_1\.png", strHtml)
        Assert.Contains("class=""imgReportChart""", strHtml)
        Assert.Equal(320, image.Width)
        Assert.Equal(240, image.Height)
        Dim intSmall As Integer = CountRed(image)
        Assert.True(intSmall > 500, "the red columns are drawn")

        Dim bigger As Bitmap = Nothing
        ' Raising the first value from 4 to 10 makes its column taller while the others stay the
        ' same, so the red count must grow.
        Render(NewChart(SeriesChartType.Column, {10, 10, 6}), bigger)
        Assert.True(CountRed(bigger) > intSmall, "a larger value gives a larger column")
    End Sub

    <Fact>
    Public Sub Pie_chart_without_image_location_carries_the_image_itself()
        Dim chart As Chart = NewChart(SeriesChartType.Pie, {1, 1, 2})
        ' With UseHttpHandler the image is expected inline as a base64 PNG data URI, not as a file
        ' in the folder.
        chart.ImageStorageMode = ImageStorageMode.UseHttpHandler
        Dim sw As New StringWriter()
        chart.RenderControl(New HtmlTextWriter(sw))

        Dim strSrc As String = Regex.Match(sw.ToString(), "src=""data:image/png;base64,([^""]+)""").Groups(1).Value
        Dim image As New Bitmap(New MemoryStream(Convert.FromBase64String(strSrc)))
        Assert.Equal(320, image.Width)
        ' pie slices take the palette's colours, not the series colour
        Assert.Equal(0, CountRed(image))
    End Sub

    <Fact>
    Public Sub Custom_properties_and_lookup_by_name()
        Dim chart As Chart = NewChart(SeriesChartType.Bar, {1, 2, 3})
        chart.Series(0)("DrawingStyle") = "Cylinder"

        Assert.Equal("Cylinder", chart.Series("Calls")("DrawingStyle"))
        ' A custom property that was never set reads back as an empty string, not Nothing.
        Assert.Equal("", chart.Series(0)("BarLabelStyle"))
        ' AddXY keeps the string X value as the point's axis label and the number as its first Y
        ' value.
        Assert.Equal("Network", chart.Series(0).Points(1).AxisLabel)
        Assert.Equal(2.0, chart.Series(0).Points(1).YValues(0))
        ' Looking up a chart area by a name that was never added must throw ArgumentException
        ' rather than return Nothing.
        Assert.Throws(Of ArgumentException)(Function() chart.ChartAreas("nope"))
    End Sub

End Class
