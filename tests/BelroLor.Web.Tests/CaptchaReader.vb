' Reads the code of logon2.aspx's captcha picture (versaCaptcha.Captcha) the way a person reads it: each
' character is drawn in the picture's colour, turned by up to 20 degrees and moved down by up to 7 pixels,
' 28 pixels apart. The pixels wholly in that colour are matched against every character of the control's
' set drawn the same way (same font, same library), for each turn and drop.
Imports System.Drawing
Imports System.Drawing.Drawing2D

Public Class CaptchaReader
    Private Const CAPTCHA_CHARS As String = "ABCDEFGHJKLMNPQRSTUVWXYZ23456789"
    Private Const ORIGIN As Integer = 30
    Private Shared ReadOnly Fore As Color = ColorTranslator.FromHtml("#0a246a")
    Private Shared _templates As List(Of Template)

    Private Class Template
        Public Character As Char
        Public Points As Point()
    End Class

    ''' <summary>The code drawn in a PNG picture of the captcha control.</summary>
    Public Shared Function Read(bytPng As Byte()) As String
        Dim blnFull(,) As Boolean
        Dim intWidth, intHeight As Integer
        Using ms As New MemoryStream(bytPng), bmp As New Bitmap(ms)
            intWidth = bmp.Width : intHeight = bmp.Height
            ReDim blnFull(intWidth - 1, intHeight - 1)
            For x = 0 To intWidth - 1
                For y = 0 To intHeight - 1
                    blnFull(x, y) = bmp.GetPixel(x, y).ToArgb = Fore.ToArgb
                Next
            Next
        End Using

        Dim sb As New System.Text.StringBuilder
        For intChar = 0 To (intWidth - 20) \ 28 - 1
            Dim intBest As Integer = Integer.MinValue
            Dim chrBest As Char = "?"c
            For Each t In Templates()
                For intDrop = 0 To 7
                    Dim intHits As Integer = 0, intMisses As Integer = 0
                    For Each p In t.Points
                        Dim x = 12 + intChar * 28 + p.X, y = 8 + intDrop + p.Y
                        If x >= 0 AndAlso y >= 0 AndAlso x < intWidth AndAlso y < intHeight AndAlso blnFull(x, y) Then
                            intHits += 1
                        Else
                            intMisses += 1
                        End If
                    Next
                    Dim intScore = intHits - 3 * intMisses
                    If intScore > intBest Then intBest = intScore : chrBest = t.Character
                Next
            Next
            sb.Append(chrBest)
        Next
        Return sb.ToString
    End Function

    ' Every character at every turn, as the pixels wholly in the colour relative to where it is drawn.
    Private Shared Function Templates() As List(Of Template)
        If _templates IsNot Nothing Then Return _templates
        Dim lst As New List(Of Template)
        Using fnt As New Font(FontFamily.GenericSansSerif, 22, FontStyle.Bold), br As New SolidBrush(Fore)
            For Each c In CAPTCHA_CHARS
                For intAngle = -20 To 20
                    Using bmp As New Bitmap(ORIGIN * 3, ORIGIN * 3), g As Graphics = Graphics.FromImage(bmp)
                        g.Clear(Color.White)
                        g.SmoothingMode = SmoothingMode.AntiAlias
                        g.TranslateTransform(ORIGIN, ORIGIN)
                        g.RotateTransform(intAngle)
                        g.DrawString(c.ToString, fnt, br, 0, 0)
                        Dim pts As New List(Of Point)
                        For x = 0 To bmp.Width - 1
                            For y = 0 To bmp.Height - 1
                                If bmp.GetPixel(x, y).ToArgb = Fore.ToArgb Then pts.Add(New Point(x - ORIGIN, y - ORIGIN))
                            Next
                        Next
                        lst.Add(New Template With {.Character = c, .Points = pts.ToArray})
                    End Using
                Next
            Next
        End Using
        _templates = lst
        Return lst
    End Function
End Class
