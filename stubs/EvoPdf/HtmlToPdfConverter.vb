' Stand-in for EvoPdf.HtmlToPdfConverter, PdfDocumentOptions and PdfDocumentInfo (EVO HTML to PDF Converter). Not
' the original library, and not a browser: ConvertHtml takes the page's text (scripts, styles and tags dropped; block
' tags, <br> and table rows start new lines), lays it out on A4 pages within the margins and returns a real PDF made
' with PDFsharp, with the document information set. Options the callers set that a text renderer has no use for are
' kept but change nothing (JavaScriptEnabled, EmbedFonts, LiveUrlsEnabled, MediaType, image and graphics settings).

Imports System.Net
Imports System.Text.RegularExpressions
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf

Namespace EvoPdf

    Public Class PdfDocumentOptions
        Public Property TopMargin As Single
        Public Property RightMargin As Single
        Public Property BottomMargin As Single
        Public Property LeftMargin As Single
        Public Property EmbedFonts As Boolean
        Public Property LiveUrlsEnabled As Boolean = True
        Public Property AutoSizePdfPage As Boolean = True
        Public Property AvoidImageBreak As Boolean
        Public Property EnhancedGraphicsQuality As Boolean
        Public Property TransparencyEnabled As Boolean = True
        Public Property TransparentImagesEnabled As Boolean
    End Class

    Public Class PdfDocumentInfo
        Public Property AuthorName As String = ""
        Public Property Title As String = ""
        Public Property Subject As String = ""
        Public Property Keywords As String = ""
        Public Property CreatedDate As Date = Date.Now
    End Class

    Public Class HtmlToPdfConverter

        Private Const PageWidth As Double = 595.28   ' A4, points
        Private Const PageHeight As Double = 841.89
        Private Const FontSize As Double = 10

        Public Property LicenseKey As String = ""
        Public Property JavaScriptEnabled As Boolean = True
        Public Property MediaType As String = "screen"
        Public ReadOnly Property PdfDocumentOptions As New PdfDocumentOptions()
        Public ReadOnly Property PdfDocumentInfo As New PdfDocumentInfo()

        ''' <summary>FOR TESTS ONLY: switches the EvoPdf converters to licensed (True) or back to evaluation mode (False).</summary>
        Public Shared Sub SetLicensedForTests(Optional ByVal licensed As Boolean = True)
            Licensing.LicensedForTests = licensed
        End Sub

        ''' <summary>Converts an HTML string to PDF bytes; baseUrl resolves relative links (not used by a text renderer).</summary>
        Public Function ConvertHtml(ByVal htmlString As String, ByVal baseUrl As String) As Byte()
            Dim lines As List(Of String) = HtmlText.ToLines(htmlString)
            Dim blnEvaluation As Boolean = Licensing.IsEvaluation(LicenseKey)

            Using doc As New PdfDocument()
                doc.Info.Author = PdfDocumentInfo.AuthorName
                doc.Info.Title = PdfDocumentInfo.Title
                doc.Info.Subject = PdfDocumentInfo.Subject
                doc.Info.Keywords = PdfDocumentInfo.Keywords
                doc.Info.CreationDate = PdfDocumentInfo.CreatedDate
                doc.Info.Creator = "EvoPdf stand-in"

                Dim font As XFont = Fonts.TextFont(FontSize)
                Dim dblLine As Double = font.GetHeight() * 1.2
                Dim dblLeft As Double = Math.Max(PdfDocumentOptions.LeftMargin, 0)
                Dim dblTop As Double = Math.Max(PdfDocumentOptions.TopMargin, 0)
                Dim dblWidth As Double = PageWidth - dblLeft - Math.Max(PdfDocumentOptions.RightMargin, 0)
                Dim dblBottom As Double = PageHeight - Math.Max(PdfDocumentOptions.BottomMargin, 0)
                If dblWidth < 72 Then dblWidth = 72

                Dim gfx As XGraphics = Nothing
                Dim dblY As Double = 0
                Dim newPage = Sub()
                                  If gfx IsNot Nothing Then gfx.Dispose()
                                  Dim page As PdfPage = doc.AddPage()
                                  page.Width = XUnit.FromPoint(PageWidth)
                                  page.Height = XUnit.FromPoint(PageHeight)
                                  gfx = XGraphics.FromPdfPage(page)
                                  dblY = dblTop
                                  If blnEvaluation Then
                                      gfx.DrawString(Licensing.EvaluationMark, font, XBrushes.Red, New XPoint(dblLeft, dblY + font.GetHeight()))
                                      dblY += dblLine * 2
                                  End If
                              End Sub
                newPage()
                For Each strLine As String In lines
                    For Each strPart As String In Wrap(gfx, font, strLine, dblWidth)
                        If dblY + dblLine > dblBottom Then newPage()
                        If strPart <> "" Then gfx.DrawString(strPart, font, XBrushes.Black, New XPoint(dblLeft, dblY + font.GetHeight()))
                        dblY += dblLine
                    Next
                Next
                gfx.Dispose()

                Using ms As New MemoryStream()
                    doc.Save(ms, False)
                    Return ms.ToArray()
                End Using
            End Using
        End Function

        ''' <summary>Breaks a line at spaces (or anywhere, for a word wider than the line) to fit the width.</summary>
        Private Shared Function Wrap(ByVal gfx As XGraphics, ByVal font As XFont, ByVal line As String, ByVal width As Double) As List(Of String)
            Dim parts As New List(Of String)
            Dim strRest As String = line
            Do While gfx.MeasureString(strRest, font).Width > width
                Dim intCut As Integer = strRest.Length
                Do While intCut > 1 AndAlso gfx.MeasureString(strRest.Substring(0, intCut), font).Width > width
                    intCut -= 1
                Loop
                Dim intSpace As Integer = strRest.LastIndexOf(" "c, intCut - 1, intCut)
                If intSpace > 0 Then intCut = intSpace
                parts.Add(strRest.Substring(0, intCut).TrimEnd())
                strRest = strRest.Substring(intCut).TrimStart()
            Loop
            parts.Add(strRest)
            Return parts
        End Function

    End Class

    ''' <summary>The text of an HTML page, line by line.</summary>
    Friend Module HtmlText

        Friend Function ToLines(ByVal html As String) As List(Of String)
            Dim s As String = If(html, "")
            s = Regex.Replace(s, "<!--.*?-->", "", RegexOptions.Singleline)
            s = Regex.Replace(s, "<(script|style|head|title|noscript)\b[^>]*>.*?</\1\s*>", "", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "[\r\n\t]+", " ")
            s = Regex.Replace(s, "<br\s*/?>", vbLf, RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "</?(p|div|tr|li|ul|ol|table|h[1-6]|blockquote|pre|hr|section|article|header|footer|form|fieldset|dl|dt|dd)\b[^>]*>", vbLf, RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "</t[dh]\s*>", "  ", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "<[^>]+>", "")
            s = WebUtility.HtmlDecode(s).Replace(ChrW(160), " "c)
            Dim lines As New List(Of String)
            Dim blnBlank As Boolean = True
            For Each strLine As String In s.Split(ChrW(10))
                Dim strText As String = Regex.Replace(strLine, " {2,}", "  ").Trim()
                If strText = "" Then
                    If Not blnBlank Then lines.Add("")
                    blnBlank = True
                Else
                    lines.Add(strText)
                    blnBlank = False
                End If
            Next
            If lines.Count > 0 AndAlso lines(lines.Count - 1) = "" Then lines.RemoveAt(lines.Count - 1)
            Return lines
        End Function

    End Module

End Namespace
