' Serves a stored quote attachment over HTTP: ProcessRequest takes QuoteID and TypeID from the
' query string, reads the matching row from tbl_VCRMQuoteAttachments, and writes its bytes with
' the stored content type, or answers 404 when none exists.
Imports System.Web
Imports System.Web.Services
Imports System.Data.SqlClient

Public Class ixvadorQuoteImageHandler
	Implements System.Web.IHttpHandler

	' Variables
	Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
	Private strSQL As String = String.Empty


	Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest

		Dim objConnect As SqlConnection = New SqlConnection(strConnect)
		Dim objReader As SqlDataReader = Nothing
		Try
			objConnect.Open()

			strSQL = "SELECT ContentType, FileSize, FileObject " & _
			 "FROM tbl_VCRMQuoteAttachments " & _
			 "WHERE QuoteID = @QuoteID AND TypeID = @TypeID"

			Dim objCommand As SqlCommand = New SqlCommand(strSQL, objConnect)
			objCommand.Parameters.Add("@TypeID", SqlDbType.Int).Value = context.Request.QueryString("TypeID")
			objCommand.Parameters.Add("@QuoteID", SqlDbType.Int).Value = context.Request.QueryString("QuoteID")
			objCommand.Prepare()

			objReader = objCommand.ExecuteReader()
			' Only the first matching row is sent; any further rows with the same QuoteID and
			' TypeID are ignored.
			If objReader.Read() Then
				context.Response.ContentType = objReader.Item("ContentType").ToString()
				context.Response.BinaryWrite(CType(objReader.Item("FileObject"), Byte()))
			Else
				context.Response.StatusCode = 404
			End If
		Finally
			' objReader stays Nothing if Open or ExecuteReader threw, so it is checked before
			' closing.
			If objReader IsNot Nothing Then objReader.Close()
			objConnect.Close()
			objConnect.Dispose()
		End Try

	End Sub

	ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
		Get
			' False makes ASP.NET create a fresh handler per request, so the strSQL field is never
			' shared between requests.
			Return False
		End Get
	End Property

End Class
