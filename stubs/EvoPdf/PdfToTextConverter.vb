' Stand-in for EvoPdf.PdfToText.PdfToTextConverter and TextLayout (EVO PDF to Text Converter). Not the original
' library: ConvertToText reads each page's content stream with PDFsharp and returns the text of its string operators
' (Tj, TJ, ', "), a new line where the text position moves to another line, and a form feed between pages when
' MarkPageBreaks is set. It reads text written with a simple (single-byte) font encoding, as HtmlToPdfConverter
' writes it; glyph-coded (Identity-H) text is not decoded.

Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.Content
Imports PdfSharp.Pdf.Content.Objects
Imports PdfSharp.Pdf.IO

Namespace EvoPdf.PdfToText

    Public Enum TextLayout
        ''' <summary>The text in the order it is drawn, one line per text line.</summary>
        OriginalLayout = 0
        ''' <summary>The text in reading order.</summary>
        ReadingLayout = 1
    End Enum

    Public Class PdfToTextConverter

        Public Property LicenseKey As String = ""
        Public Property Layout As TextLayout = TextLayout.OriginalLayout
        Public Property MarkPageBreaks As Boolean

        ''' <summary>FOR TESTS ONLY: switches the EvoPdf converters to licensed (True) or back to evaluation mode (False).</summary>
        Public Shared Sub SetLicensedForTests(Optional ByVal licensed As Boolean = True)
            EvoPdf.Licensing.LicensedForTests = licensed
        End Sub

        Public Function ConvertToText(ByVal pdfBytes As Byte()) As String
            Dim sb As New StringBuilder()
            Using ms As New MemoryStream(pdfBytes)
                Using doc As PdfDocument = PdfReader.Open(ms, PdfDocumentOpenMode.Import)
                    For intPage As Integer = 0 To doc.PageCount - 1
                        If intPage > 0 Then
                            If MarkPageBreaks Then sb.Append(vbFormFeed)
                            sb.Append(vbLf)
                        End If
                        Dim page As New StringBuilder()
                        ReadText(ContentReader.ReadContent(doc.Pages(intPage)), page)
                        sb.Append(page.ToString().TrimEnd(ChrW(10)))
                    Next
                End Using
            End Using
            If EvoPdf.Licensing.IsEvaluation(LicenseKey) Then sb.Append(vbLf).Append(EvoPdf.Licensing.EvaluationMark)
            Return sb.ToString()
        End Function

        Private Shared Sub ReadText(ByVal content As CSequence, ByVal sb As StringBuilder)
            For Each item As CObject In content
                If TypeOf item Is CSequence Then
                    ReadText(CType(item, CSequence), sb)
                ElseIf TypeOf item Is COperator Then
                    Dim op As COperator = CType(item, COperator)
                    Select Case op.OpCode.Name
                        Case "Tj"
                            AddStrings(op.Operands, sb)
                        Case "'", """"
                            NewLine(sb)
                            AddStrings(op.Operands, sb)
                        Case "TJ"
                            AddStrings(op.Operands, sb)
                        Case "Td", "TD", "T*", "Tm", "BT"
                            If Not IsSameLine(op) Then NewLine(sb)
                    End Select
                End If
            Next
        End Sub

        ''' <summary>A Td that only moves along the line (no vertical move) keeps the line.</summary>
        Private Shared Function IsSameLine(ByVal op As COperator) As Boolean
            If op.OpCode.Name <> "Td" AndAlso op.OpCode.Name <> "TD" Then Return False
            If op.Operands.Count < 2 Then Return False
            Dim ty As CObject = op.Operands(1)
            If TypeOf ty Is CInteger Then Return CType(ty, CInteger).Value = 0
            If TypeOf ty Is CReal Then Return Math.Abs(CType(ty, CReal).Value) < 0.001
            Return False
        End Function

        Private Shared Sub NewLine(ByVal sb As StringBuilder)
            If sb.Length > 0 AndAlso sb(sb.Length - 1) <> ChrW(10) Then sb.Append(vbLf)
        End Sub

        Private Shared Sub AddStrings(ByVal operands As CSequence, ByVal sb As StringBuilder)
            For Each item As CObject In operands
                If TypeOf item Is CString Then
                    sb.Append(CType(item, CString).Value)
                ElseIf TypeOf item Is CArray Then
                    AddStrings(CType(item, CArray), sb)
                End If
            Next
        End Sub

    End Class

End Namespace
