' EvoPdf stand-in (stubs/EvoPdf) in the call shapes of 009's print pages (printaction, printcall, printproblem) and
' SystemController.ReadPDFToText: HTML to a PDF, and its text read back.
Imports EvoPdf

Public Class EvoPdfTests
    Implements IDisposable

    Private Const Html As String = "<html><head><title>Task 42</title><style>td { color: red }</style><script>var x = 1;</script></head>" &
        "<body><h1>Task 42 &amp; its audit</h1><p>Printer on level 3 is jammed.</p><table><tr><td>Assigned To</td><td>Jane Smith</td></tr></table></body></html>"

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The licensed switch lives on the type, not on a converter, so it is reset after each
        ' test; otherwise one test's licence would hide the evaluation mark in the next.
        HtmlToPdfConverter.SetLicensedForTests(False)
    End Sub

    ''' <summary>
    ''' Each call builds a fresh converter with the print pages' settings and returns the PDF as
    ''' bytes.
    ''' </summary>
    Private Shared Function Convert(ByVal html As String) As Byte()
        Dim oConverter As New HtmlToPdfConverter
        oConverter.LicenseKey = "YOUR_EVOPDF_LICENSE_KEY"
        oConverter.PdfDocumentOptions.EmbedFonts = True
        oConverter.PdfDocumentOptions.LiveUrlsEnabled = True
        oConverter.JavaScriptEnabled = False
        oConverter.PdfDocumentInfo.AuthorName = "AlreRen Pty Ltd"
        oConverter.PdfDocumentInfo.CreatedDate = Now()
        oConverter.PdfDocumentInfo.Title = "Task 42"
        oConverter.PdfDocumentOptions.TopMargin = 20
        oConverter.PdfDocumentOptions.RightMargin = 20
        oConverter.PdfDocumentOptions.BottomMargin = 20
        oConverter.PdfDocumentOptions.LeftMargin = 20
        Return oConverter.ConvertHtml(html, "http://127.0.0.1/printaction.aspx")
    End Function

    Private Shared Function ReadBack(ByVal pdf As Byte()) As String
        Dim pdfDoc As EvoPdf.PdfToText.PdfToTextConverter = New EvoPdf.PdfToText.PdfToTextConverter()
        pdfDoc.LicenseKey = "YOUR_EVOPDF_LICENSE_KEY"
        Return pdfDoc.ConvertToText(pdf)
    End Function

    <Fact>
    Public Sub Html_becomes_a_pdf_whose_text_reads_back()
        HtmlToPdfConverter.SetLicensedForTests()
        Dim pdf As Byte() = Convert(Html)

        ' A PDF file starts with the ASCII bytes %PDF.
        Assert.Equal("%PDF", Text.Encoding.ASCII.GetString(pdf, 0, 4))
        Dim strText As String = ReadBack(pdf)
        ' The text is expected to have the entity decoded, to separate the two cells of a table
        ' row with two spaces, and to leave out script and style content.
        Assert.Contains("Task 42 & its audit", strText)
        Assert.Contains("Printer on level 3 is jammed.", strText)
        Assert.Contains("Assigned To  Jane Smith", strText)
        Assert.DoesNotContain("var x", strText)
        Assert.DoesNotContain("color: red", strText)
        Assert.DoesNotContain("EVALUATION", strText)
    End Sub

    <Fact>
    Public Sub Placeholder_key_gives_evaluation_mark_on_every_page()
        ' This test never calls SetLicensedForTests, so only the key set in Convert is in force,
        ' and each page must carry the evaluation mark.
        Dim sb As New Text.StringBuilder("<p>first</p>")
        For i As Integer = 1 To 120
            sb.Append("<p>line ").Append(i).Append("</p>")
        Next
        Dim pdfDoc As New EvoPdf.PdfToText.PdfToTextConverter()
        pdfDoc.MarkPageBreaks = True
        Dim strText As String = pdfDoc.ConvertToText(Convert(sb.ToString()))

        ' MarkPageBreaks puts a form feed between pages, so splitting on character 12 gives one
        ' entry per page.
        Dim pages As String() = strText.Split(ChrW(12))
        Assert.True(pages.Length >= 2, "120 paragraphs fill more than one A4 page")
        For Each strPage As String In pages
            Assert.Contains("EVALUATION", strPage)
        Next
        ' The last paragraph must land on the last entry, which shows that page order is kept.
        Assert.Contains("line 120", pages(pages.Length - 1))
    End Sub

    <Fact>
    Public Sub Long_line_is_wrapped_within_the_margins()
        HtmlToPdfConverter.SetLicensedForTests()
        ' Sixty words, word1 to word60, in one paragraph are too long for one line between the
        ' margins.
        Dim strWords As String = String.Join(" ", Enumerable.Range(1, 60).Select(Function(i) "word" & i))
        Dim lines As String() = ReadBack(Convert("<p>" & strWords & "</p>")).Split(ChrW(10))

        Assert.True(lines.Length > 1)
        ' Joining the trimmed lines with single spaces must give the original text back, so
        ' wrapping breaks only between words and loses none.
        Assert.Equal(strWords, String.Join(" ", lines.Select(Function(l) l.Trim())))
    End Sub

End Class
