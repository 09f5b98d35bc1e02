' Turns an HTML fragment posted from the reporting page into a downloadable PDF, Word, Excel or
' raw file. Page_Load first runs the security check, then derives the site's base address from the
' current URL. It fetches the reporting stylesheet from that address to inline it, and wraps the
' fragment in a full HTML document with the styles and script tags. Root-relative src attributes
' are rewritten to absolute URLs, and the requested extension decides how the document becomes
' bytes and which content type is sent.
Imports System.Data
Imports System.Data.OleDb
Imports System.IO
Imports EvoPdf
Imports System.Web
Imports System.Net
Imports System.Text

Public Class report_download
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Supplies the connection string for the security check and the optional service account used
    ''' to fetch the stylesheet.
    ''' </summary>
    Public oGlobalSettings As AlreRen.belroLor.Library.GlobalSettings
    Private oSecurityCheck As New SecurityCheck

    Sub New()
        oGlobalSettings = New AlreRen.belroLor.Library.GlobalSettings()
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        ' Response.Redirect ends the response by default, so nothing below runs when the check
        ' fails.
        If Not oSecurityCheck.RunCheck Then
            Response.Redirect("denied.aspx")
        End If

        ' Nothing compared with an Integer means zero, so a request with no body, such as a plain
        ' GET, exits without producing a file.
        If Request.TotalBytes = Nothing Then
            Exit Sub
        End If

        Dim sFileName As String
        Dim sReportFormat As String
        Dim sHTML As String
        Dim oExcel As Object
        Dim oPdf As Object
        Dim vHostUri As String
        Dim sHostAddress As String

        vHostUri = HttpContext.Current.Request.Url.AbsoluteUri
        sHostAddress = Mid(vHostUri, 1, InStr(vHostUri, "/report_download.aspx", vbTextCompare) - 1)
        sReportFormat = Request.Form("Extension")
        sFileName = Request.Form("FileName")
        sHTML = Request.Form("HtmlContent")

        Dim sStyles As String = String.Empty

        Try
            Dim oStyleRequest As System.Net.WebRequest = System.Net.WebRequest.Create(sHostAddress & "/css/reporting.css")
            oStyleRequest.Method = "GET"
            oStyleRequest.PreAuthenticate = True

            ' setup the credentials.........
            If oGlobalSettings.SysServiceUserName <> "" And oGlobalSettings.SysServicePassword <> "" Then
                oStyleRequest.UseDefaultCredentials = False
                If oGlobalSettings.SysServiceDomain <> "" Then
                    oStyleRequest.Credentials = New System.Net.NetworkCredential(oGlobalSettings.SysServiceUserName, oGlobalSettings.SysServicePassword, oGlobalSettings.SysServiceDomain)
                Else
                    oStyleRequest.Credentials = New System.Net.NetworkCredential(oGlobalSettings.SysServiceUserName, oGlobalSettings.SysServicePassword)
                End If
            Else
                oStyleRequest.UseDefaultCredentials = True
                oStyleRequest.Credentials = System.Net.CredentialCache.DefaultNetworkCredentials
            End If

            Using oStyleResponse As System.Net.WebResponse = oStyleRequest.GetResponse()
                Using sr As New System.IO.StreamReader(oStyleResponse.GetResponseStream())

                    sStyles = sr.ReadToEnd()

                End Using
            End Using
        Catch ex As Exception
            ' Any failure while fetching leaves sStyles empty, which selects the link fallback
            ' below.
            sStyles = ""
        End Try


        ' Inlined styles travel inside the file, while the link fallback works only where the
        ' reader can reach the host.
        If sStyles = "" Then
            sStyles = vbNewLine & "<link rel=""stylesheet"" type=""text/css"" href=""" & sHostAddress & "/css/reporting.css"" />" & vbNewLine
        Else
            sStyles = vbNewLine & "<style type=""text/css"">" & vbNewLine & sStyles & vbNewLine & "</style>" & vbNewLine
        End If

        oExcel = "<script type=""text/javascript"" src=""scripts/library1.js""></script>" & vbNewLine & "<script type=""text/javascript"" src=""scripts/jquery-3.2.0.min.js""></script>" & vbNewLine

        If oExcel <> "" Then
            sHTML = "<html><head><title>belroLor - Reporting Dashboard (" & sFileName & ")</title>" & sStyles & oExcel & "</head>" & vbNewLine & "<body>" & sHTML & "</body></html>"
        Else
            sHTML = "<html><head><title>belroLor - Reporting Dashboard (" & sFileName & ")</title>" & sStyles & "</head>" & vbNewLine & "<body>" & sHTML & "</body></html>"
        End If

        Dim sServer As String
        Dim sProtocol As String

        sServer = HttpContext.Current.Request.Url.Host
        sProtocol = Mid(sHostAddress, 1, InStr(sHostAddress, sServer, vbTextCompare) - 1)
        ' Only double-quoted src values starting with a slash are rewritten, matched
        ' case-insensitively; relative paths and href links stay as posted.
        sHTML = Replace(sHTML, "src=""/", "src=""" & sProtocol & sServer & "/", 1, -1, vbTextCompare)


        Dim PDF As Byte()
        ' Extensions other than pdf, doc and xls fall to Case Else, which sends the raw HTML.
        Select Case sReportFormat.ToLower
            Case "pdf"
                Dim pdfConverter As HtmlToPdfConverter = New HtmlToPdfConverter()
                pdfConverter.LicenseKey = "YOUR-EVOPDF-LICENSE-KEY"
                pdfConverter.PdfDocumentOptions.EmbedFonts = True
                pdfConverter.PdfDocumentOptions.LiveUrlsEnabled = True
                pdfConverter.JavaScriptEnabled = False

                pdfConverter.PdfDocumentInfo.AuthorName = "AlreRen Pty Ltd"
                pdfConverter.PdfDocumentInfo.CreatedDate = Now()
                pdfConverter.PdfDocumentInfo.Keywords = "belroLor, Reporting Dashboard, ixvadorBoard, belroLor Report Scheduler, AlreRen"
                oPdf = sFileName
                pdfConverter.PdfDocumentInfo.Subject = oPdf
                pdfConverter.PdfDocumentInfo.Title = oPdf

                pdfConverter.PdfDocumentOptions.TopMargin = 10
                pdfConverter.PdfDocumentOptions.RightMargin = 10
                pdfConverter.PdfDocumentOptions.BottomMargin = 10
                pdfConverter.PdfDocumentOptions.LeftMargin = 10
                pdfConverter.PdfDocumentOptions.AutoSizePdfPage = True
                pdfConverter.PdfDocumentOptions.AvoidImageBreak = True
                pdfConverter.PdfDocumentOptions.EnhancedGraphicsQuality = True
                pdfConverter.PdfDocumentOptions.TransparencyEnabled = True
                pdfConverter.PdfDocumentOptions.TransparentImagesEnabled = True

                ' sHostAddress is the base URL for any links still relative. With JavaScript
                ' disabled, the included script tags do not run during conversion.
                PDF = pdfConverter.ConvertHtml(sHTML, sHostAddress)

                Response.ContentType = "application/pdf"
                Response.AddHeader("content-disposition", "filename=" & sFileName & "." & sReportFormat.ToLower)
            Case "doc"
                ' The UTF-8 byte order mark is placed ahead of the HTML text to mark its encoding
                ' for the application that opens the .doc file.
                PDF = Encoding.UTF8.GetPreamble().Concat(Encoding.UTF8.GetBytes(sHTML)).ToArray()

                Response.ContentType = "application/msword"
                Response.AddHeader("content-disposition", "filename=" & sFileName & "." & sReportFormat.ToLower)

            Case "xls"
                PDF = Encoding.UTF8.GetPreamble().Concat(Encoding.UTF8.GetBytes(sHTML)).ToArray()

                Response.ContentType = "application/vnd.ms-excel"
                Response.AddHeader("content-disposition", "filename=" & sFileName & "." & sReportFormat.ToLower)
            Case Else
                ' ASCII encoding replaces every non-ASCII character with a question mark.
                PDF = Encoding.ASCII.GetBytes(sHTML)

                Response.ContentType = "application/octet-stream"
                ' Only this branch marks the download as an attachment; the others give just a
                ' filename, leaving the browser to decide whether to show or save it.
                Response.AddHeader("content-disposition", "attachment; filename=" & sFileName & "." & sReportFormat.ToLower)
        End Select

        ' Clear drops any buffered page output so only the file bytes are sent, and End stops the
        ' page so no markup follows them.
        Response.Clear()
        Response.Buffer = False
        Response.BinaryWrite(PDF)
        Response.End()
    End Sub
End Class
