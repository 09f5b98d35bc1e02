Imports System.Drawing
Imports System.Drawing.Imaging

Namespace Global.versaCaptcha

    ''' <summary>
    ''' Captcha user control of the logon page. Each time it renders it makes a new code of
    ''' CaptchaLength letters and digits, keeps it in the application cache for ten minutes under a new
    ''' key, puts that key in Session(ID) and draws the code as an inline PNG picture. The page compares
    ''' Cache(Session(ID)) with what the user typed.
    ''' </summary>
    Public Class Captcha
        Inherits System.Web.UI.UserControl

        ' No 0/O or 1/I/l, which read alike.
        Private Const CAPTCHA_CHARS As String = "ABCDEFGHJKLMNPQRSTUVWXYZ23456789"
        Private Shared ReadOnly oRandom As New Random

        Public Property BackgroundColour As String = "#ffffff"
        Public Property ForegroundColour As String = "#000000"
        ''' <summary>Font of the random symbols scattered behind the code.</summary>
        Public Property RandomFont As String = ""
        Public Property CaptchaLength As Integer = 6
        ''' <summary>"None", "Less" or "More" lines drawn across the picture.</summary>
        Public Property DrawBgLines As String = "Less"

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            Dim strCode As String = NewCode()
            Dim strKey As String = Guid.NewGuid.ToString("N")
            Context.Cache.Insert(strKey, strCode, Nothing, Now.AddMinutes(10), System.Web.Caching.Cache.NoSlidingExpiration)
            Session(ID) = strKey

            writer.AddAttribute(HtmlTextWriterAttribute.Src, "data:image/png;base64," & Convert.ToBase64String(DrawCode(strCode)))
            writer.AddAttribute(HtmlTextWriterAttribute.Alt, "captcha")
            writer.AddAttribute(HtmlTextWriterAttribute.Class, "captcha")
            writer.RenderBeginTag(HtmlTextWriterTag.Img)
            writer.RenderEndTag()
        End Sub

        Private Function NewCode() As String
            Dim sbCode As New StringBuilder
            SyncLock oRandom
                For intChar As Integer = 1 To Math.Max(CaptchaLength, 1)
                    sbCode.Append(CAPTCHA_CHARS(oRandom.Next(CAPTCHA_CHARS.Length)))
                Next
            End SyncLock
            Return sbCode.ToString
        End Function

        Private Function DrawCode(ByVal strCode As String) As Byte()
            Dim intWidth As Integer = 28 * strCode.Length + 20
            Dim intHeight As Integer = 50
            Dim clrBack As Color = ColorTranslator.FromHtml(BackgroundColour)
            Dim clrFore As Color = ColorTranslator.FromHtml(ForegroundColour)

            Using bmp As New Bitmap(intWidth, intHeight), g As Graphics = Graphics.FromImage(bmp)
                g.Clear(clrBack)
                g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                SyncLock oRandom
                    ' Symbols behind the code
                    If RandomFont <> "" Then
                        Using fntNoise As New Font(RandomFont, 12), brNoise As New SolidBrush(Color.FromArgb(60, clrFore))
                            For intSymbol As Integer = 1 To strCode.Length * 2
                                g.DrawString(ChrW(33 + oRandom.Next(90)).ToString, fntNoise, brNoise, oRandom.Next(intWidth), oRandom.Next(intHeight))
                            Next
                        End Using
                    End If
                    ' Lines across
                    Dim intLines As Integer = 0
                    Select Case LCase(DrawBgLines)
                        Case "less" : intLines = 4
                        Case "more" : intLines = 12
                    End Select
                    Using penLine As New Pen(Color.FromArgb(120, clrFore), 1)
                        For intLine As Integer = 1 To intLines
                            g.DrawLine(penLine, oRandom.Next(intWidth), oRandom.Next(intHeight), oRandom.Next(intWidth), oRandom.Next(intHeight))
                        Next
                    End Using
                    ' The code, each character a little turned and moved
                    Using fntCode As New Font(FontFamily.GenericSansSerif, 22, FontStyle.Bold), brCode As New SolidBrush(clrFore)
                        For intChar As Integer = 0 To strCode.Length - 1
                            Dim state = g.Save()
                            g.TranslateTransform(12 + intChar * 28, 8 + oRandom.Next(8))
                            g.RotateTransform(oRandom.Next(-20, 21))
                            g.DrawString(strCode(intChar).ToString, fntCode, brCode, 0, 0)
                            g.Restore(state)
                        Next
                    End Using
                End SyncLock
                Using ms As New IO.MemoryStream
                    bmp.Save(ms, ImageFormat.Png)
                    Return ms.ToArray
                End Using
            End Using
        End Function

    End Class

End Namespace
