' Page_Load runs the session check, rejects a missing or non-numeric ImageID with 404, and reads
' the picture bytes with a parameterised query. It decodes the bytes with GDI+ to pick the content
' type and, when a smaller width is asked for, encodes a scaled copy. It then writes either the
' copy or the stored bytes and completes the request.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

'*********************************************************************
'
' getimagestream Page
'
' Streams a picture of the image library (tbl_Images.ImageFile) for the
' rich-text editor's image list and preview: ?ImageID=N[&iWidth=W].
' A picture wider than W is scaled down to W, keeping its proportions.
'
'*********************************************************************
Public Class getimagestream
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The image library lives in the main database.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim oSecurityCheck As New SecurityCheck
        oSecurityCheck.ConnectionString = strConnect
        If oSecurityCheck.RunCheck = False Then
            Response.Redirect("denied.aspx")
        End If

        ' A non-numeric ImageID gets a 404 with an empty body.
        If Not IsNumeric(Request.QueryString("ImageID")) Then
            Response.StatusCode = 404
            Return
        End If

        Dim bytImage As Byte() = Nothing
        Dim db As New SqlDatabase(strConnect)
        Dim cmd As System.Data.Common.DbCommand = db.GetSqlStringCommand("SELECT ImageFile FROM tbl_Images WHERE ImageID = @ImageID")
        db.AddInParameter(cmd, "@ImageID", DbType.Int32, CInt(Request.QueryString("ImageID")))
        Using dr As System.Data.IDataReader = db.ExecuteReader(cmd)
            If dr.Read() AndAlso Not dr.IsDBNull(0) Then
                bytImage = CType(dr(0), Byte())
            End If
        End Using
        ' No row, a NULL value or zero bytes all give 404.
        If bytImage Is Nothing OrElse bytImage.Length = 0 Then
            Response.StatusCode = 404
            Return
        End If

        Using msIn As New MemoryStream(bytImage), bmp As New Bitmap(msIn)
            Dim oFormat As ImageFormat = bmp.RawFormat
            ' Any format other than PNG, GIF or BMP is served as image/jpeg.
            Dim strMimeType As String = "image/jpeg"
            If oFormat.Guid = ImageFormat.Png.Guid Then
                strMimeType = "image/png"
            ElseIf oFormat.Guid = ImageFormat.Gif.Guid Then
                strMimeType = "image/gif"
            ElseIf oFormat.Guid = ImageFormat.Bmp.Guid Then
                strMimeType = "image/bmp"
            End If

            Response.Clear()
            Response.ContentType = strMimeType
            ' Scales only when iWidth is numeric, positive and smaller than the picture's width;
            ' otherwise the stored bytes go out unchanged.
            If IsNumeric(Request.QueryString("iWidth")) AndAlso CInt(Request.QueryString("iWidth")) > 0 AndAlso bmp.Width > CInt(Request.QueryString("iWidth")) Then
                '-- scale down to the requested width
                Dim intWidth As Integer = CInt(Request.QueryString("iWidth"))
                ' Example: 800x600 at iWidth 200 gives 600*200/800 = 150; Max keeps the height at
                ' least 1 for very wide pictures.
                Dim intHeight As Integer = Math.Max(1, CInt(bmp.Height * intWidth / bmp.Width))
                Using bmpSmall As New Bitmap(bmp, intWidth, intHeight), msOut As New MemoryStream
                    ' PNG and GIF are re-encoded as PNG and everything else as JPEG, and the
                    ' content type is overwritten to match the new encoding.
                    If oFormat.Guid = ImageFormat.Png.Guid OrElse oFormat.Guid = ImageFormat.Gif.Guid Then
                        bmpSmall.Save(msOut, ImageFormat.Png)
                        Response.ContentType = "image/png"
                    Else
                        bmpSmall.Save(msOut, ImageFormat.Jpeg)
                        Response.ContentType = "image/jpeg"
                    End If
                    Response.BinaryWrite(msOut.ToArray())
                End Using
            Else
                Response.BinaryWrite(bytImage)
            End If
        End Using
        ' CompleteRequest skips the remaining pipeline events without throwing, as Response.End
        ' would.
        HttpContext.Current.ApplicationInstance.CompleteRequest()
    End Sub

End Class
