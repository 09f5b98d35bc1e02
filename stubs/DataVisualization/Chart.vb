' Stand-in for System.Web.UI.DataVisualization.Charting.Chart, the ASP.NET chart control (not the original library).
' When the page renders it, the chart is drawn with System.Drawing: background and border, titles, legend, and the
' first chart area with its series as columns, bars, lines, points, areas, or (first series only) a pie, doughnut or
' funnel; values shown as labels when asked. 3D, shadows and skins are kept but drawn flat. With
' ImageStorageMode.UseImageLocation the image is written to ImageLocation ("~/..." mapped on the server; #SEQ(max,
' minutes) becomes a running number below max) and an <img> points at it; otherwise the <img> carries the image itself.

Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Text
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Web.UI.WebControls

Namespace System.Web.UI.DataVisualization.Charting

    ''' <summary>
    ''' Derives from WebControl, where the library's Chart is a DataBoundControl. This stub has no
    ''' DataSource, so a chart is filled only through Series and their Points.
    ''' </summary>
    Public Class Chart
        Inherits WebControl

        Private Shared ReadOnly Palette As Color() = {
            ColorTranslator.FromHtml("#418CF0"), ColorTranslator.FromHtml("#FCB441"), ColorTranslator.FromHtml("#E0400A"),
            ColorTranslator.FromHtml("#056492"), ColorTranslator.FromHtml("#BFBFBF"), ColorTranslator.FromHtml("#1A3B69"),
            ColorTranslator.FromHtml("#FFE382"), ColorTranslator.FromHtml("#129CDD"), ColorTranslator.FromHtml("#CA6B4B"),
            ColorTranslator.FromHtml("#005CDB"), ColorTranslator.FromHtml("#F3D288"), ColorTranslator.FromHtml("#506381")}
        Private Shared _sequence As Integer

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Img)
        End Sub

        Public ReadOnly Property Series As New SeriesCollection()
        Public ReadOnly Property ChartAreas As New ChartAreaCollection()
        Public ReadOnly Property Titles As New TitleCollection()
        Public ReadOnly Property Legends As New LegendCollection()
        Public ReadOnly Property BorderSkin As New BorderSkin()
        Public Property ImageLocation As String = "~/TempImages/ChartPic_#SEQ(300,3)"
        Public Property ImageStorageMode As ImageStorageMode = ImageStorageMode.UseHttpHandler
        Public Property ImageType As ChartImageType = ChartImageType.Png
        Public Property BackSecondaryColor As Color = Color.Empty
        Public Property BackGradientStyle As GradientStyle = GradientStyle.None
        Public Property BorderlineColor As Color = Color.Empty
        Public Property BorderlineDashStyle As ChartDashStyle = ChartDashStyle.NotSet
        Public Property BorderlineWidth As Integer = 1
        Public Property IsSoftShadows As Boolean = True

        ' ---- rendering ----

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            Dim bytes As Byte() = DrawImage()
            Dim strSrc As String
            If ImageStorageMode = ImageStorageMode.UseImageLocation Then
                Dim strVirtual As String = NextImagePath()
                Dim strFile As String = MapImagePath(strVirtual)
                Directory.CreateDirectory(Path.GetDirectoryName(strFile))
                File.WriteAllBytes(strFile, bytes)
                strSrc = If(HttpContext.Current IsNot Nothing, VirtualPathUtility.ToAbsolute(strVirtual), strVirtual.TrimStart("~"c, "/"c))
            Else
                ' Every mode other than UseImageLocation, the default UseHttpHandler included,
                ' puts the image inline as a base64 data URI. The library would serve it through
                ' its ChartImg.axd handler instead.
                strSrc = "data:" & MimeType() & ";base64," & Convert.ToBase64String(bytes)
            End If
            writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID)
            writer.AddAttribute(HtmlTextWriterAttribute.Src, strSrc)
            writer.AddAttribute(HtmlTextWriterAttribute.Alt, ToolTip)
            If ToolTip <> "" Then writer.AddAttribute(HtmlTextWriterAttribute.Title, ToolTip)
            If CssClass <> "" Then writer.AddAttribute(HtmlTextWriterAttribute.Class, CssClass)
            writer.AddAttribute(HtmlTextWriterAttribute.Width, ImageWidth().ToString())
            writer.AddAttribute(HtmlTextWriterAttribute.Height, ImageHeight().ToString())
            writer.AddStyleAttribute(HtmlTextWriterStyle.BorderWidth, "0px")
            writer.RenderBeginTag(HtmlTextWriterTag.Img)
            writer.RenderEndTag()
        End Sub

        ''' <summary>The file of the next image: ImageLocation with #SEQ(max,minutes) numbered and the type's extension.</summary>
        Private Function NextImagePath() As String
            ' Only the first number of #SEQ(max,minutes) is used; the minutes part is matched and
            ' dropped. The shared counter is per process and wraps after max, so #SEQ(300,3)
            ' yields 000001 up to 000300 and then 000001 again. The library uses the minutes as
            ' the time before a file number may be reused.
            Dim strPath As String = Regex.Replace(ImageLocation, "#SEQ\((\d+),\d+\)",
                Function(m) ((Threading.Interlocked.Increment(_sequence) - 1) Mod Math.Max(CInt(m.Groups(1).Value), 1) + 1).ToString("000000"))
            Return strPath & Extension()
        End Function

        Private Shared Function MapImagePath(ByVal virtualPath As String) As String
            If HttpContext.Current IsNot Nothing Then Return HttpContext.Current.Server.MapPath(virtualPath)
            Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, virtualPath.TrimStart("~"c, "/"c).Replace("/"c, Path.DirectorySeparatorChar))
        End Function

        Private Function Extension() As String
            Select Case ImageType
                Case ChartImageType.Jpeg : Return ".jpg"
                Case ChartImageType.Bmp : Return ".bmp"
                Case Else : Return ".png"
            End Select
        End Function

        Private Function MimeType() As String
            Select Case ImageType
                Case ChartImageType.Jpeg : Return "image/jpeg"
                Case ChartImageType.Bmp : Return "image/bmp"
                Case Else : Return "image/png"
            End Select
        End Function

        Private Function ImageWidth() As Integer
            Return If(Width.IsEmpty OrElse Width.Type <> UnitType.Pixel OrElse Width.Value < 1, 300, CInt(Width.Value))
        End Function

        Private Function ImageHeight() As Integer
            Return If(Height.IsEmpty OrElse Height.Type <> UnitType.Pixel OrElse Height.Value < 1, 300, CInt(Height.Value))
        End Function

        ''' <summary>The chart as image bytes of ImageType (EMF is written as PNG).</summary>
        Friend Function DrawImage() As Byte()
            Using bmp As New Bitmap(ImageWidth(), ImageHeight())
                Using g As Graphics = Graphics.FromImage(bmp)
                    g.SmoothingMode = SmoothingMode.AntiAlias
                    g.TextRenderingHint = TextRenderingHint.AntiAlias
                    Draw(g, New Rectangle(0, 0, bmp.Width, bmp.Height))
                End Using
                Using ms As New MemoryStream()
                    Dim format As ImageFormat = ImageFormat.Png
                    If ImageType = ChartImageType.Jpeg Then format = ImageFormat.Jpeg
                    If ImageType = ChartImageType.Bmp Then format = ImageFormat.Bmp
                    bmp.Save(ms, format)
                    Return ms.ToArray()
                End Using
            End Using
        End Function

        Private Sub Draw(ByVal g As Graphics, ByVal bounds As Rectangle)
            FillBackground(g, bounds, If(BackColor.IsEmpty, Color.White, BackColor), BackSecondaryColor, BackGradientStyle)
            If Not BorderlineColor.IsEmpty AndAlso BorderlineWidth > 0 AndAlso BorderlineDashStyle <> ChartDashStyle.NotSet Then
                Using pen As New Pen(BorderlineColor, BorderlineWidth)
                    pen.DashStyle = ToDashStyle(BorderlineDashStyle)
                    g.DrawRectangle(pen, bounds.X + BorderlineWidth \ 2, bounds.Y + BorderlineWidth \ 2, bounds.Width - BorderlineWidth, bounds.Height - BorderlineWidth)
                End Using
            End If
            Dim area As Rectangle = Rectangle.Inflate(bounds, -6, -6)

            For Each t As Title In Titles.Where(Function(x) x.Visible AndAlso x.Text <> "")
                Using font As Font = CloneFont(t.Font, 11, FontStyle.Bold), brush As New SolidBrush(t.ForeColor)
                    Dim size As SizeF = g.MeasureString(t.Text, font, area.Width)
                    Dim h As Integer = CInt(Math.Ceiling(size.Height))
                    Dim rect As Rectangle
                    If t.Docking = Docking.Bottom Then
                        rect = New Rectangle(area.X, area.Bottom - h, area.Width, h)
                        area.Height -= h + 4
                    Else
                        rect = New Rectangle(area.X, area.Y, area.Width, h)
                        area.Y += h + 4
                        area.Height -= h + 4
                    End If
                    g.DrawString(t.Text, font, brush, rect, AlignFormat(t.Alignment))
                End Using
            Next

            Dim legend As Legend = Legends.FirstOrDefault(Function(l) l.Enabled)
            If legend IsNot Nothing AndAlso Series.Count > 0 Then area = DrawLegend(g, legend, area)

            Dim chartArea As ChartArea = ChartAreas.FirstOrDefault()
            If chartArea Is Nothing Then chartArea = New ChartArea()
            If Not chartArea.BackColor.IsEmpty Then FillBackground(g, area, chartArea.BackColor, chartArea.BackSecondaryColor, chartArea.BackGradientStyle)
            If Series.Count = 0 Then Exit Sub

            Select Case Series(0).ChartType
                Case SeriesChartType.Pie, SeriesChartType.Doughnut
                    DrawPie(g, area, Series(0))
                Case SeriesChartType.Funnel
                    DrawFunnel(g, area, Series(0))
                Case Else
                    DrawXY(g, area, chartArea)
            End Select
            If chartArea.BorderDashStyle <> ChartDashStyle.NotSet AndAlso Not chartArea.BorderColor.IsEmpty Then
                Using pen As New Pen(chartArea.BorderColor)
                    pen.DashStyle = ToDashStyle(chartArea.BorderDashStyle)
                    g.DrawRectangle(pen, area)
                End Using
            End If
        End Sub

        ''' <summary>Legend entries: the series, or for a pie/doughnut/funnel the points of the first series.</summary>
        Private Function DrawLegend(ByVal g As Graphics, ByVal legend As Legend, ByVal area As Rectangle) As Rectangle
            Dim entries As New List(Of KeyValuePair(Of String, Color))
            If IsWhole(Series(0).ChartType) Then
                For i As Integer = 0 To Series(0).Points.Count - 1
                    entries.Add(New KeyValuePair(Of String, Color)(PointLabel(Series(0).Points(i)), Palette(i Mod Palette.Length)))
                Next
            Else
                For i As Integer = 0 To Series.Count - 1
                    entries.Add(New KeyValuePair(Of String, Color)(Series(i).Name, SeriesColor(i)))
                Next
            End If
            Using font As Font = CloneFont(legend.Font, 8, FontStyle.Regular), brush As New SolidBrush(legend.ForeColor)
                Dim intLine As Integer = CInt(Math.Ceiling(font.GetHeight(g))) + 2
                Dim intWidth As Integer = Math.Min(area.Width \ 3, CInt(Math.Max(entries.Select(Function(e) g.MeasureString(e.Key, font).Width).DefaultIfEmpty(0).Max() + intLine, g.MeasureString(legend.Title, font).Width)) + 12)
                Dim intHeight As Integer = intLine * (entries.Count + If(legend.Title <> "", 1, 0)) + 6
                Dim box As Rectangle
                Select Case legend.Docking
                    Case Docking.Top
                        box = New Rectangle(area.X, area.Y, area.Width, intHeight) : area.Y += intHeight + 4 : area.Height -= intHeight + 4
                    Case Docking.Bottom
                        box = New Rectangle(area.X, area.Bottom - intHeight, area.Width, intHeight) : area.Height -= intHeight + 4
                    Case Docking.Left
                        box = New Rectangle(area.X, area.Y, intWidth, intHeight) : area.X += intWidth + 4 : area.Width -= intWidth + 4
                    Case Else
                        box = New Rectangle(area.Right - intWidth, area.Y, intWidth, intHeight) : area.Width -= intWidth + 4
                End Select
                If Not legend.BackColor.IsEmpty AndAlso legend.BackColor.A > 0 Then
                    Using back As New SolidBrush(legend.BackColor)
                        g.FillRectangle(back, box)
                    End Using
                End If
                Dim y As Integer = box.Y + 3
                If legend.Title <> "" Then
                    Using titleFont As Font = CloneFont(legend.TitleFont, 8, FontStyle.Bold), titleBrush As New SolidBrush(legend.TitleForeColor)
                        g.DrawString(legend.Title, titleFont, titleBrush, New RectangleF(box.X + 3, y, box.Width - 6, intLine))
                    End Using
                    y += intLine
                End If
                For Each e In entries
                    Using swatch As New SolidBrush(e.Value)
                        g.FillRectangle(swatch, box.X + 4, y + 2, intLine - 4, intLine - 4)
                    End Using
                    g.DrawString(e.Key, font, brush, New RectangleF(box.X + intLine + 4, y, box.Width - intLine - 6, intLine))
                    y += intLine
                Next
            End Using
            Return area
        End Function

        Private Sub DrawPie(ByVal g As Graphics, ByVal area As Rectangle, ByVal s As Series)
            Dim dblTotal As Double = s.Points.Sum(Function(p) Math.Abs(FirstY(p)))
            If dblTotal <= 0 Then Exit Sub
            Dim intSize As Integer = Math.Max(Math.Min(area.Width, area.Height) - 10, 10)
            Dim rect As New Rectangle(area.X + (area.Width - intSize) \ 2, area.Y + (area.Height - intSize) \ 2, intSize, intSize)
            Dim sngStart As Single = -90
            Using font As Font = CloneFont(s.Font, 8, FontStyle.Regular), brush As New SolidBrush(s.LabelForeColor)
                For i As Integer = 0 To s.Points.Count - 1
                    Dim sngSweep As Single = CSng(360 * Math.Abs(FirstY(s.Points(i))) / dblTotal)
                    Using fill As New SolidBrush(Palette(i Mod Palette.Length))
                        g.FillPie(fill, rect, sngStart, sngSweep)
                    End Using
                    If s.IsValueShownAsLabel Then
                        Dim dblMid As Double = (sngStart + sngSweep / 2) * Math.PI / 180
                        Dim pt As New PointF(CSng(rect.X + rect.Width / 2 + Math.Cos(dblMid) * rect.Width / 3), CSng(rect.Y + rect.Height / 2 + Math.Sin(dblMid) * rect.Height / 3))
                        DrawCentred(g, FormatValue(FirstY(s.Points(i))), font, brush, pt)
                    End If
                    sngStart += sngSweep
                Next
            End Using
            If s.ChartType = SeriesChartType.Doughnut Then
                Dim intHole As Integer = intSize \ 2
                Using hole As New SolidBrush(If(BackColor.IsEmpty, Color.White, BackColor))
                    g.FillEllipse(hole, rect.X + (intSize - intHole) \ 2, rect.Y + (intSize - intHole) \ 2, intHole, intHole)
                End Using
            End If
        End Sub

        ''' <summary>A funnel: one band per point, top to bottom, as wide as its share of the largest value.</summary>
        Private Sub DrawFunnel(ByVal g As Graphics, ByVal area As Rectangle, ByVal s As Series)
            If s.Points.Count = 0 Then Exit Sub
            Dim dblMax As Double = s.Points.Max(Function(p) Math.Abs(FirstY(p)))
            If dblMax <= 0 Then dblMax = 1
            Dim dblBand As Double = area.Height / s.Points.Count
            Using font As Font = CloneFont(s.Font, 8, FontStyle.Regular), brush As New SolidBrush(s.LabelForeColor)
                For i As Integer = 0 To s.Points.Count - 1
                    Dim w As Double = area.Width * Math.Abs(FirstY(s.Points(i))) / dblMax
                    Dim rect As New RectangleF(CSng(area.X + (area.Width - w) / 2), CSng(area.Y + i * dblBand + 1), CSng(w), CSng(dblBand - 2))
                    Using fill As New SolidBrush(Palette(i Mod Palette.Length))
                        g.FillRectangle(fill, rect)
                    End Using
                    If s.IsValueShownAsLabel Then DrawCentred(g, FormatValue(FirstY(s.Points(i))), font, brush, New PointF(area.X + area.Width / 2.0F, rect.Y + rect.Height / 2))
                Next
            End Using
        End Sub

        ''' <summary>Columns, bars, lines, points and areas on one pair of axes.</summary>
        Private Sub DrawXY(ByVal g As Graphics, ByVal area As Rectangle, ByVal chartArea As ChartArea)
            Dim blnBars As Boolean = Series.Any(Function(x) IsBar(x.ChartType))
            Dim categories As List(Of String) = CategoryLabels()
            Dim values As IEnumerable(Of Double) = Series.SelectMany(Function(x) x.Points.Select(Function(p) FirstY(p)))
            Dim dblMin As Double = Math.Min(0, values.DefaultIfEmpty(0).Min())
            Dim dblMax As Double = Math.Max(0, values.DefaultIfEmpty(0).Max())
            If dblMax = dblMin Then dblMax = dblMin + 1
            Dim dblStep As Double = NiceStep((dblMax - dblMin) / 5)
            dblMin = Math.Floor(dblMin / dblStep) * dblStep
            dblMax = Math.Ceiling(dblMax / dblStep) * dblStep

            Dim valueAxis As Axis = If(blnBars, chartArea.AxisX, chartArea.AxisY)
            Dim categoryAxis As Axis = If(blnBars, chartArea.AxisY, chartArea.AxisX)
            Using labelFont As Font = CloneFont(chartArea.AxisY.LabelStyle.Font, 8, FontStyle.Regular),
                  titleFont As Font = CloneFont(chartArea.AxisY.TitleFont, 8, FontStyle.Bold)
                ' room for labels and axis titles
                Dim intLabelH As Integer = CInt(Math.Ceiling(labelFont.GetHeight(g))) + 2
                Dim intValueW As Integer = CInt(Enumerable.Range(0, CInt((dblMax - dblMin) / dblStep) + 1).Select(Function(i) g.MeasureString(FormatValue(dblMin + i * dblStep), labelFont).Width).Max()) + 6
                Dim intCatW As Integer = CInt(categories.Select(Function(c) g.MeasureString(c, labelFont).Width).DefaultIfEmpty(0).Max()) + 6
                Dim plot As Rectangle = area
                Dim intLeft As Integer = If(blnBars, Math.Min(intCatW, area.Width \ 3), intValueW) + If(chartArea.AxisY.Title <> "", intLabelH, 0)
                Dim intBottom As Integer = intLabelH + If(chartArea.AxisX.Title <> "", intLabelH, 0)
                Dim intTop As Integer = If(Series.Any(Function(x) x.IsValueShownAsLabel), intLabelH + 4, 4)
                plot = New Rectangle(area.X + intLeft, area.Y + intTop, Math.Max(area.Width - intLeft - 8, 10), Math.Max(area.Height - intBottom - intTop - 4, 10))

                Dim toPos = Function(v As Double) As Single
                                Dim f As Double = (v - dblMin) / (dblMax - dblMin)
                                Return If(blnBars, CSng(plot.X + f * plot.Width), CSng(plot.Bottom - f * plot.Height))
                            End Function
                ' value grid and labels
                Using gridPen As New Pen(valueAxis.MajorGrid.LineColor), labelBrush As New SolidBrush(chartArea.AxisY.LabelStyle.ForeColor)
                    Dim v As Double = dblMin
                    While v <= dblMax + dblStep / 2
                        Dim pos As Single = toPos(v)
                        If blnBars Then
                            g.DrawLine(gridPen, pos, plot.Y, pos, plot.Bottom)
                            DrawCentred(g, FormatValue(v), labelFont, labelBrush, New PointF(pos, plot.Bottom + intLabelH / 2.0F))
                        Else
                            g.DrawLine(gridPen, plot.X, pos, plot.Right, pos)
                            Dim strLabel As String = FormatValue(v)
                            g.DrawString(strLabel, labelFont, labelBrush, plot.X - g.MeasureString(strLabel, labelFont).Width - 3, pos - intLabelH / 2.0F)
                        End If
                        v += dblStep
                    End While
                End Using
                ' category labels
                Dim n As Integer = Math.Max(categories.Count, 1)
                Dim dblSlot As Double = If(blnBars, plot.Height, plot.Width) / n
                Dim intEvery As Integer = If(categoryAxis.Interval >= 1, CInt(categoryAxis.Interval), 1)
                Using labelBrush As New SolidBrush(chartArea.AxisX.LabelStyle.ForeColor)
                    For i As Integer = 0 To categories.Count - 1 Step intEvery
                        If blnBars Then
                            Dim y As Single = CSng(plot.Bottom - (i + 0.5) * dblSlot)
                            g.DrawString(categories(i), labelFont, labelBrush, New RectangleF(area.X, y - intLabelH / 2.0F, plot.X - area.X - 3, intLabelH), New StringFormat() With {.Alignment = StringAlignment.Far})
                        Else
                            DrawCentred(g, categories(i), labelFont, labelBrush, New PointF(CSng(plot.X + (i + 0.5) * dblSlot), plot.Bottom + intLabelH / 2.0F))
                        End If
                    Next
                End Using
                ' axis titles
                Using brushX As New SolidBrush(chartArea.AxisX.TitleForeColor), brushY As New SolidBrush(chartArea.AxisY.TitleForeColor)
                    If chartArea.AxisX.Title <> "" Then DrawCentred(g, chartArea.AxisX.Title, titleFont, brushX, New PointF(plot.X + plot.Width / 2.0F, plot.Bottom + intLabelH * 1.5F))
                    If chartArea.AxisY.Title <> "" Then
                        Dim state As Drawing2D.GraphicsState = g.Save()
                        g.TranslateTransform(area.X + intLabelH / 2.0F, plot.Y + plot.Height / 2.0F)
                        g.RotateTransform(-90)
                        DrawCentred(g, chartArea.AxisY.Title, titleFont, brushY, PointF.Empty)
                        g.Restore(state)
                    End If
                End Using

                ' series
                Dim barSeries As List(Of Series) = Series.Where(Function(x) IsBar(x.ChartType) OrElse x.ChartType = SeriesChartType.Column OrElse IsStackedColumn(x.ChartType)).ToList()
                Using valueFont As Font = CloneFont(Nothing, 7, FontStyle.Regular)
                    For si As Integer = 0 To Series.Count - 1
                        Dim s As Series = Series(si)
                        Dim color As Color = SeriesColor(si)
                        Dim pts As New List(Of PointF)
                        For Each p As DataPoint In s.Points
                            Dim intCat As Integer = CategoryIndex(categories, p)
                            Dim dblY As Double = FirstY(p)
                            Dim intBar As Integer = barSeries.IndexOf(s)
                            If intBar >= 0 Then
                                Dim dblWidth As Double = dblSlot * PointWidth(s) / barSeries.Count
                                Dim dblStart As Double = intCat * dblSlot + (dblSlot - dblWidth * barSeries.Count) / 2 + intBar * dblWidth
                                Dim sngZero As Single = toPos(0), sngVal As Single = toPos(dblY)
                                Dim rect As RectangleF
                                If blnBars Then
                                    rect = New RectangleF(Math.Min(sngZero, sngVal), CSng(plot.Bottom - dblStart - dblWidth), Math.Abs(sngVal - sngZero), CSng(dblWidth))
                                Else
                                    rect = New RectangleF(CSng(plot.X + dblStart), Math.Min(sngZero, sngVal), CSng(dblWidth), Math.Abs(sngVal - sngZero))
                                End If
                                Using fill As New SolidBrush(color)
                                    g.FillRectangle(fill, rect)
                                End Using
                                If s.IsValueShownAsLabel Then
                                    Using brush As New SolidBrush(s.LabelForeColor)
                                        DrawCentred(g, FormatValue(dblY), valueFont, brush, If(blnBars, New PointF(rect.Right + 12, rect.Y + rect.Height / 2), New PointF(rect.X + rect.Width / 2, rect.Y - 7)))
                                    End Using
                                End If
                            Else
                                pts.Add(New PointF(CSng(plot.X + (intCat + 0.5) * dblSlot), toPos(dblY)))
                            End If
                        Next
                        If pts.Count > 0 Then DrawLineSeries(g, s, color, pts, toPos(0), valueFont)
                    Next
                End Using
                ' axes
                Using penX As New Pen(chartArea.AxisX.LineColor), penY As New Pen(chartArea.AxisY.LineColor)
                    g.DrawLine(penX, plot.X, plot.Bottom, plot.Right, plot.Bottom)
                    g.DrawLine(penY, plot.X, plot.Y, plot.X, plot.Bottom)
                End Using
            End Using
        End Sub

        Private Sub DrawLineSeries(ByVal g As Graphics, ByVal s As Series, ByVal color As Color, ByVal pts As List(Of PointF), ByVal sngZero As Single, ByVal font As Font)
            Select Case s.ChartType
                ' StackedArea and StackedArea100 are filled as separate overlapping areas from the
                ' zero line, not stacked on each other as in the library.
                Case SeriesChartType.Area, SeriesChartType.SplineArea, SeriesChartType.StackedArea, SeriesChartType.StackedArea100
                    Dim poly As New List(Of PointF)(pts)
                    poly.Add(New PointF(pts(pts.Count - 1).X, sngZero))
                    poly.Add(New PointF(pts(0).X, sngZero))
                    Using fill As New SolidBrush(Color.FromArgb(200, color))
                        g.FillPolygon(fill, poly.ToArray())
                    End Using
                Case SeriesChartType.Point, SeriesChartType.FastPoint, SeriesChartType.Bubble
                Case Else
                    If pts.Count > 1 Then
                        Using pen As New Pen(color, Math.Max(s.BorderWidth, 1))
                            If s.ChartType = SeriesChartType.Spline Then g.DrawCurve(pen, pts.ToArray()) Else g.DrawLines(pen, pts.ToArray())
                        End Using
                    End If
            End Select
            ' Every point of a line, spline, area or point series gets a 6-pixel dot. In the
            ' library, a line series shows markers only when a MarkerStyle is set.
            Using fill As New SolidBrush(color)
                For Each pt As PointF In pts
                    g.FillEllipse(fill, pt.X - 3, pt.Y - 3, 6, 6)
                Next
            End Using
            If s.IsValueShownAsLabel Then
                Using brush As New SolidBrush(s.LabelForeColor)
                    For i As Integer = 0 To pts.Count - 1
                        DrawCentred(g, FormatValue(FirstY(s.Points(i))), font, brush, New PointF(pts(i).X, pts(i).Y - 9))
                    Next
                End Using
            End If
        End Sub

        ' ---- helpers ----

        Private Function CategoryLabels() As List(Of String)
            Dim list As New List(Of String)
            For Each s As Series In Series
                For Each p As DataPoint In s.Points
                    Dim strLabel As String = PointLabel(p)
                    If Not list.Contains(strLabel) Then list.Add(strLabel)
                Next
            Next
            Return list
        End Function

        Private Shared Function CategoryIndex(ByVal categories As List(Of String), ByVal p As DataPoint) As Integer
            Return categories.IndexOf(PointLabel(p))
        End Function

        Private Shared Function PointLabel(ByVal p As DataPoint) As String
            Return If(p.AxisLabel <> "", p.AxisLabel, FormatValue(p.XValue))
        End Function

        ''' <summary>
        ''' Only the first Y value of a point is used, so the bubble size and the other Y values of
        ''' range and stock points are ignored, where the library reads them. A point with no Y
        ''' values counts as 0.
        ''' </summary>
        Private Shared Function FirstY(ByVal p As DataPoint) As Double
            Return If(p.YValues IsNot Nothing AndAlso p.YValues.Length > 0, p.YValues(0), 0)
        End Function

        Private Function SeriesColor(ByVal index As Integer) As Color
            Return If(Series(index).Color.IsEmpty, Palette(index Mod Palette.Length), Series(index).Color)
        End Function

        ''' <summary>The "PointWidth" custom property (share of the slot a column or bar takes), 0.8 when unset.</summary>
        Private Shared Function PointWidth(ByVal s As Series) As Double
            Dim dbl As Double
            ' Values above 1 and up to 2 are cut to 1, so a column never spreads past its slot.
            ' The library accepts up to 2 and lets neighbouring columns overlap.
            If Double.TryParse(s("PointWidth"), NumberStyles.Any, CultureInfo.InvariantCulture, dbl) AndAlso dbl > 0 AndAlso dbl <= 2 Then Return Math.Min(dbl, 1)
            Return 0.8
        End Function

        Private Shared Function IsBar(ByVal t As SeriesChartType) As Boolean
            Return t = SeriesChartType.Bar OrElse t = SeriesChartType.StackedBar OrElse t = SeriesChartType.StackedBar100
        End Function

        Private Shared Function IsStackedColumn(ByVal t As SeriesChartType) As Boolean
            Return t = SeriesChartType.StackedColumn OrElse t = SeriesChartType.StackedColumn100
        End Function

        Private Shared Function IsWhole(ByVal t As SeriesChartType) As Boolean
            Return t = SeriesChartType.Pie OrElse t = SeriesChartType.Doughnut OrElse t = SeriesChartType.Funnel
        End Function

        Private Shared Function NiceStep(ByVal raw As Double) As Double
            Dim dblPow As Double = Math.Pow(10, Math.Floor(Math.Log10(raw)))
            For Each m As Double In {1, 2, 2.5, 5, 10}
                If raw <= m * dblPow Then Return m * dblPow
            Next
            Return 10 * dblPow
        End Function

        Private Shared Function FormatValue(ByVal value As Double) As String
            Return value.ToString("0.##", CultureInfo.CurrentCulture)
        End Function

        Private Shared Sub DrawCentred(ByVal g As Graphics, ByVal text As String, ByVal font As Font, ByVal brush As Brush, ByVal centre As PointF)
            Dim size As SizeF = g.MeasureString(text, font)
            g.DrawString(text, font, brush, centre.X - size.Width / 2, centre.Y - size.Height / 2)
        End Sub

        Private Shared Function CloneFont(ByVal font As Font, ByVal defaultSize As Single, ByVal defaultStyle As FontStyle) As Font
            If font IsNot Nothing Then Return CType(font.Clone(), Font)
            Return New Font(FontFamily.GenericSansSerif, defaultSize, defaultStyle)
        End Function

        Private Shared Function AlignFormat(ByVal alignment As ContentAlignment) As StringFormat
            Dim sf As New StringFormat()
            Select Case alignment
                Case ContentAlignment.TopLeft, ContentAlignment.MiddleLeft, ContentAlignment.BottomLeft
                    sf.Alignment = StringAlignment.Near
                Case ContentAlignment.TopRight, ContentAlignment.MiddleRight, ContentAlignment.BottomRight
                    sf.Alignment = StringAlignment.Far
                Case Else
                    sf.Alignment = StringAlignment.Center
            End Select
            Return sf
        End Function

        Private Shared Function ToDashStyle(ByVal style As ChartDashStyle) As DashStyle
            Select Case style
                Case ChartDashStyle.Dash : Return DashStyle.Dash
                Case ChartDashStyle.DashDot : Return DashStyle.DashDot
                Case ChartDashStyle.DashDotDot : Return DashStyle.DashDotDot
                Case ChartDashStyle.Dot : Return DashStyle.Dot
                Case Else : Return DashStyle.Solid
            End Select
        End Function

        Private Shared Sub FillBackground(ByVal g As Graphics, ByVal rect As Rectangle, ByVal back As Color, ByVal second As Color, ByVal style As GradientStyle)
            If rect.Width < 1 OrElse rect.Height < 1 Then Exit Sub
            Dim mode As LinearGradientMode
            Select Case style
                Case GradientStyle.LeftRight, GradientStyle.VerticalCenter : mode = LinearGradientMode.Horizontal
                Case GradientStyle.TopBottom, GradientStyle.HorizontalCenter : mode = LinearGradientMode.Vertical
                Case GradientStyle.DiagonalLeft : mode = LinearGradientMode.ForwardDiagonal
                Case GradientStyle.DiagonalRight : mode = LinearGradientMode.BackwardDiagonal
                Case Else
                    Using brush As New SolidBrush(back)
                        g.FillRectangle(brush, rect)
                    End Using
                    Exit Sub
            End Select
            Using brush As New LinearGradientBrush(rect, back, If(second.IsEmpty, Color.White, second), mode)
                g.FillRectangle(brush, rect)
            End Using
        End Sub

    End Class

End Namespace
