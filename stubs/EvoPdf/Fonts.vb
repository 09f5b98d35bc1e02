' Part of the EvoPdf stand-in (not the original library): the font PDFsharp draws with. PDFsharp finds no system
' fonts by itself, so this resolver hands it DejaVu Sans from Debian's fonts-dejavu-core
' (/usr/share/fonts/truetype/dejavu; EVOPDF_FONT_FILE names another TrueType file). Text is written WinAnsi-encoded,
' so PdfToTextConverter can read it back.

Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf

Namespace EvoPdf

    Friend NotInheritable Class Fonts
        Implements IFontResolver

        Private Const FaceName As String = "EvoPdfStandInText"
        Private Shared ReadOnly _lock As New Object()
        Private Shared _installed As Boolean

        Private Sub New()
        End Sub

        Friend Shared Function TextFont(ByVal size As Double) As XFont
            SyncLock _lock
                If Not _installed Then
                    If GlobalFontSettings.FontResolver Is Nothing Then GlobalFontSettings.FontResolver = New Fonts()
                    _installed = True
                End If
            End SyncLock
            Return New XFont(FaceName, size, XFontStyleEx.Regular, New XPdfFontOptions(PdfFontEncoding.WinAnsi))
        End Function

        Private Shared Function FontFile() As String
            Dim strFile As String = Environment.GetEnvironmentVariable("EVOPDF_FONT_FILE")
            If Not String.IsNullOrEmpty(strFile) Then Return strFile
            For Each strPath As String In {"/usr/share/fonts/truetype/dejavu/DejaVuSans.ttf", _
                                          Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Fonts), "arial.ttf")}
                If File.Exists(strPath) Then Return strPath
            Next
            Throw New FileNotFoundException("No TrueType font for the PDF: install fonts-dejavu-core or set EVOPDF_FONT_FILE.")
        End Function

        Public Function ResolveTypeface(ByVal familyName As String, ByVal isBold As Boolean, ByVal isItalic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
            Return New FontResolverInfo(FaceName)
        End Function

        Public Function GetFont(ByVal faceName As String) As Byte() Implements IFontResolver.GetFont
            Return File.ReadAllBytes(FontFile())
        End Function

    End Class

End Namespace
