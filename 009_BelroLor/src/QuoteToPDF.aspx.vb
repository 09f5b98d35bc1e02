Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports EvoPdf

Public Class QuoteToPDF
    Inherits System.Web.UI.Page
	Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
	'set QuoteID global parameter
	Dim intQuoteID As Integer = 0
	'set RenderTypeID
	Dim intRenderTypeID As Integer = 0
	Private strUpdateGUID As String = String.Empty

	Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		Dim oSecurityCheck As New SecurityCheck With {
			.ConnectionString = oGlobalSettings.ConnectionString
		}
		If (Not oSecurityCheck.RunCheck()) Then
			Response.Redirect("../../crm_denied.aspx")
		End If

		'check for form data
		If (Request.TotalBytes > 0) Then
			'Check for QuoteID
			If (IsNumeric(Request.Form("QuoteID"))) Then
				intQuoteID = CType(Request.Form("QuoteID"), Integer)
			End If
			'if QuoteID > 0 convert to PDF
			If intQuoteID > 0 Then
				'RenderTypeID 0 = Screen, 1 = Print
				If (IsNumeric(Request.Form("RenderTypeID"))) Then
					intRenderTypeID = CType(Request.Form("RenderTypeID"), Integer)
				Else
					intRenderTypeID = 0
				End If
				ConvertToPDF()
			Else
				'show an error to the user
				Dim ltMsg As New Literal
				ltMsg.Text = "<p class=""style1"">Invalid Quote</p>"
				Page.Controls.Add(ltMsg)
				Page.DataBind()
			End If
		End If
	End Sub

	Sub ConvertToPDF()
		'get the html that was posted
		Dim htmlString As String = Request.Form("HtmlDoc")

		Dim converter As New HtmlToPdfConverter()

		'license id
		converter.LicenseKey = "YOUR_EVOPDF_LICENSE_KEY"

		'the webpage to convert
		Dim url As String = HttpContext.Current.Request.Url.AbsoluteUri

		Dim outPdfBuffer As Byte() = Nothing

		converter.PdfDocumentOptions.AutoSizePdfPage = True
		converter.PdfDocumentOptions.EmbedFonts = True
		'Specify the output type
		converter.MediaType = "print"

		' Invoke the conversion
		outPdfBuffer = converter.ConvertHtml(htmlString, url)

		'set response
		Select Case intRenderTypeID
			Case -1
				Response.AddHeader("Content-Type", "application/pdf")
				Response.AddHeader("Content-Disposition", String.Format("filename=ixvadorQuote_" + intQuoteID.ToString() + ".pdf; size={0}", outPdfBuffer.Length.ToString()))
				Response.BinaryWrite(outPdfBuffer)
			Case Else
				Response.AddHeader("Content-Type", "application/pdf")
				Response.AddHeader("Content-Disposition", String.Format("attachment; filename=ixvadorQuote_" + intQuoteID.ToString() + ".pdf; size={0}", outPdfBuffer.Length.ToString()))
				Response.BinaryWrite(outPdfBuffer)
		End Select

		Response.Flush()
		Response.SuppressContent = True
		HttpContext.Current.ApplicationInstance.CompleteRequest()
	End Sub

End Class
