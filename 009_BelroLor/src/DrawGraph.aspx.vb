' Renders a pie chart with a legend as a GIF written straight to the response, from a
' comma-separated Values query string. Each item has the form Name-Number: text before the first
' hyphen is the legend label, and the number after the last hyphen is an angle. Page_Load splits
' the string into strSplitQuery, and GenerateGraph then walks the items in order, drawing one
' slice and one legend row for each.
Option Strict Off
Option Explicit On

Imports System
Imports System.Drawing

Public Class DrawGraph
    Inherits System.Web.UI.Page

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region
    ''' <summary>
    ''' These fields are shared between Page_Load and GenerateGraph, and GenerateGraph relies on the
    ''' split having filled strSplitQuery first.
    ''' </summary>
    Dim strQueryString As String
    Dim strSplitQuery() As String
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        strQueryString = Request.QueryString("Values")

        ' With an empty or missing Values parameter nothing is drawn and no image is written.
        If strQueryString <> "" Then
            strSplitQuery = Split(strQueryString, ",")
            GenerateGraph()
        End If

    End Sub

    Public Sub GenerateGraph()

        ' There are 21 brushes, picked by item position, so each slice and its legend square share
        ' a colour set by item order.
        Dim oBrush(20) As System.Drawing.Brush
        oBrush(0) = System.Drawing.Brushes.Blue
        oBrush(1) = System.Drawing.Brushes.Red
        oBrush(2) = System.Drawing.Brushes.Lime
        oBrush(3) = System.Drawing.Brushes.DeepPink
        oBrush(4) = System.Drawing.Brushes.Yellow
        oBrush(5) = System.Drawing.Brushes.SlateBlue
        oBrush(6) = System.Drawing.Brushes.Firebrick
        oBrush(7) = System.Drawing.Brushes.DarkSeaGreen
        oBrush(8) = System.Drawing.Brushes.MistyRose
        oBrush(9) = System.Drawing.Brushes.LightYellow
        oBrush(10) = System.Drawing.Brushes.Aquamarine
        oBrush(11) = System.Drawing.Brushes.DarkMagenta
        oBrush(12) = System.Drawing.Brushes.SpringGreen
        oBrush(13) = System.Drawing.Brushes.Purple
        oBrush(14) = System.Drawing.Brushes.PeachPuff
        oBrush(15) = System.Drawing.Brushes.RoyalBlue
        oBrush(16) = System.Drawing.Brushes.Silver
        oBrush(17) = System.Drawing.Brushes.LimeGreen
        oBrush(18) = System.Drawing.Brushes.DarkSlateGray
        oBrush(19) = System.Drawing.Brushes.Gold
        oBrush(20) = System.Drawing.Brushes.CornflowerBlue

        Dim objBitmap As Bitmap
        objBitmap = New Bitmap(440, 220)

        Dim objGraphics As Graphics
        objGraphics = Graphics.FromImage(objBitmap)
        objGraphics.FillRectangle(Brushes.White, 0, 0, 440, 220)

        Dim intLoopCounter As Integer
        Dim intLegendX As Integer
        Dim intLegendY As Integer
        Dim strLegendName As String
        Dim strValue As String

        Dim intStartAngle As Integer
        Dim intSweepAngle As Integer

        Dim objFont As New System.Drawing.Font("Tahoma", 10, Drawing.FontStyle.Bold)
        Try

            For intLoopCounter = 0 To UBound(strSplitQuery)

                strLegendName = Left(strSplitQuery(intLoopCounter), InStr(strSplitQuery(intLoopCounter), "-") - 1)

                ' Each later slice starts at its own angle and sweeps up to the previous item's
                ' angle, so the numbers act as descending cumulative angles. For A-360,B-240,C-90,
                ' A fills 0-360, B paints 240-360 and C paints 90-240 over it, leaving A visible
                ' from 0 to 90.
                If intLoopCounter > 0 Then
                    Dim strStartAngle As String = Right(strSplitQuery(intLoopCounter - 1), Len(strSplitQuery(intLoopCounter - 1)) - InStrRev(strSplitQuery(intLoopCounter - 1), "-"))
                    strValue = Right(strSplitQuery(intLoopCounter), Len(strSplitQuery(intLoopCounter)) - InStrRev(strSplitQuery(intLoopCounter), "-"))
                    intSweepAngle = CInt(strStartAngle) - CInt(strValue)
                    intStartAngle = CInt(strValue)
                Else
                    strValue = Right(strSplitQuery(intLoopCounter), Len(strSplitQuery(intLoopCounter)) - InStrRev(strSplitQuery(intLoopCounter), "-"))
                    intSweepAngle = CInt(strValue)
                    intStartAngle = 0
                End If

                intLegendX = 220
                ' Legend rows sit 20 pixels apart from y = 10, to the right of the 200-pixel pie.
                intLegendY = 10 + (intLoopCounter * 20)

                objGraphics.FillPie(oBrush(intLoopCounter), 10, 10, 200, 200, intStartAngle, intSweepAngle)

                objGraphics.FillRectangle(oBrush(intLoopCounter), intLegendX, intLegendY, 15, 15)

                ' The percentage is the sweep's share of 360. A sweep of 120 gives 33.3, shown as
                ' 33%, while the first item's sweep is its whole value, so A-360 reads 100%.
                objGraphics.DrawString(strLegendName & ": " & CInt(System.Math.Abs(intSweepAngle) / 360 * 100) & "%", objFont, SystemBrushes.WindowText, New PointF(intLegendX + 20, intLegendY))

            Next

            objGraphics.SmoothingMode = Drawing2D.SmoothingMode.HighSpeed
            ' The image goes into the response stream as GIF.
            objBitmap.Save(Response.OutputStream, System.Drawing.Imaging.ImageFormat.Gif)
        Finally
            ' The bitmap, graphics and font are released even when parsing an item throws.
            objGraphics.Dispose()
            objBitmap.Dispose()
            objFont.Dispose()
        End Try

    End Sub

End Class
