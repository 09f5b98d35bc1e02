' Serves a contact's stored photo as the HTTP response, scaled down when needed. Page_Load passes
' the ContactID query value to Get_PhotoFromDB. That method reads the first matching row of
' tbl_VCRMContactPhoto and gets a MIME type from the file name through SetContentType. It then
' writes the stored bytes unchanged, or decodes, resizes and re-encodes them. A numeric iWidth
' query value replaces the stored width as the size limit, and Response.End finishes the request
' once a row is found.
Imports System.Data
Imports System.IO
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class GetContactPhoto
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Must stay declared before strConnect, because field initializers run in order and strConnect
    ''' reads CRMDSN from this instance.
    ''' </summary>
    Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Dim strConnect As String = oGlobalSettings.CRMDSN
    Dim strSQL As String

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load

        If Page.IsPostBack = False Then

            If Request.QueryString("ContactID") <> "" Then
                Dim strContactID As String = Request.QueryString("ContactID")
                Get_PhotoFromDB(strContactID)
            End If

        End If

        ' Reached only when no ContactID was given or no row was found, because Response.End in
        ' Get_PhotoFromDB stops execution otherwise.
        Page.DataBind()

    End Sub

    Sub Get_PhotoFromDB(ByVal ContactID As String)
        Dim strFileName As String = ""
        Dim strContentType As String = ""
        Dim BinaryData As System.Object = Nothing
        Dim BinaryLength As Integer = 0
        Dim Resize As Integer = 0
        Dim ImageWidth As Integer = 0
        Dim ImageHeight As Integer = 0


        strSQL = "Select * From tbl_VCRMContactPhoto Where ContactID = @ContactID"

        Dim objDB As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim objCommand As System.Data.Common.DbCommand = objDB.GetSqlStringCommand(strSQL)
        objDB.AddInParameter(objCommand, "@ContactID", DbType.String, ContactID)

        ' The Finally below closes this reader even when Response.End aborts the thread.
        Dim readerImage As SqlDataReader = CType(objDB.ExecuteReader(objCommand), SqlDataReader)

        Try
            If readerImage.Read Then
                If Not IsDBNull(readerImage("ImageFileName1")) Then
                    strFileName = CType(readerImage("ImageFileName1"), String)
                End If

                strContentType = SetContentType(strFileName)

                Response.Clear()
                Response.ContentType = strContentType
                ' Without the attachment keyword, browsers are left to show the image inline.
                Response.AddHeader("Content-Disposition", "filename=" & strFileName)

                If Not IsDBNull(readerImage("ImageWidth1")) Then
                    ImageWidth = CType(readerImage("ImageWidth1"), Integer)
                    Resize = ImageWidth
                End If

                ' A numeric iWidth replaces the stored width as the bound for both sides.
                If IsNumeric(Request.QueryString("iWidth")) Then
                    Resize = CType(Request.QueryString("iWidth"), Integer)
                End If

                If Not IsDBNull(readerImage("ImageHeight1")) Then
                    ImageHeight = CType(readerImage("ImageHeight1"), Integer)
                End If

                If Not IsDBNull(readerImage("ImageBinary1")) Then

                    ' Scales so the longer side equals Resize and keeps the aspect ratio; VB '/'
                    ' divides in floating point, so the ratio is not truncated. For 800x600 with
                    ' iWidth=200, the height becomes Round(600*0.25)=150 and the width 200.
                    ' Without iWidth, a 300x400 portrait still becomes 225x300, because Resize
                    ' starts as the width. When neither side exceeds Resize, Resize becomes 0 and
                    ' the original bytes are sent.
                    If ImageWidth > Resize Or ImageHeight > Resize Then
                        If ImageWidth > ImageHeight Then
                            ImageHeight = CInt(Math.Round(ImageHeight * (Resize / ImageWidth)))
                            ImageWidth = Resize
                        Else
                            ImageWidth = CInt(Math.Round(ImageWidth * (Resize / ImageHeight)))
                            ImageHeight = Resize
                        End If
                    Else
                        Resize = 0
                    End If

                    BinaryData = readerImage("ImageBinary1")

                    ' ImageSize1 sets how many bytes are copied into the stream, so it must not
                    ' exceed the stored array's length.
                    BinaryLength = CType(readerImage("ImageSize1"), Integer)

                    If Resize <> 0 Then

                        Dim arrTemp As Byte() = CType(BinaryData, Byte())
                        Dim stmBLOBData As New MemoryStream()
                        stmBLOBData.Write(arrTemp, 0, BinaryLength)

                        ' The MemoryStream has to stay open while img is in use, which is why it
                        ' is disposed last.
                        Dim img As System.Drawing.Image = System.Drawing.Image.FromStream(stmBLOBData)

                        Dim bmpTmp As System.Drawing.Bitmap = New System.Drawing.Bitmap(img, ImageWidth, ImageHeight)

                        ' Resized GIF and PNG output is encoded as PNG and staged in a
                        ' MemoryStream, because the PNG encoder needs a seekable stream. The
                        ' content type is switched to match.
                        If strContentType = "image/gif" Or strContentType = "image/png" Then
                            Dim stmResized As New MemoryStream()
                            bmpTmp.Save(stmResized, System.Drawing.Imaging.ImageFormat.Png)
                            Response.ContentType = "image/png"
                            stmResized.WriteTo(Response.OutputStream)
                            stmResized.Dispose()
                        Else
                            bmpTmp.Save(Response.OutputStream, img.RawFormat)
                        End If
                        bmpTmp.Dispose()
                        img.Dispose()
                        stmBLOBData.Dispose()

                    Else

                        Response.BinaryWrite(CType(BinaryData, Byte()))

                    End If

                End If
                ' Runs whenever a row was read, even if ImageBinary1 is null, which leaves an
                ' empty body with the headers set above.
                Response.End()
            End If
        Finally
            readerImage.Close()
        End Try

        readerImage = Nothing
    End Sub

    Function SetContentType(ByVal strFileName As String) As String
        SetContentType = ""

        If Len(strFileName) <> 0 Then

            ' Compares only the last three characters, case-insensitively: 'pic.JPG' gives
            ' image/jpeg, while 'pic.jpeg' ends in 'PEG' and yields an empty string, as does an
            ' empty name.
            If UCase(Mid(strFileName, Len(strFileName) - 2, 3)) = "GIF" Then
                SetContentType = "image/gif"

            End If

            If UCase(Mid(strFileName, Len(strFileName) - 2, 3)) = "JPG" Then
                SetContentType = "image/jpeg"
            End If

            If UCase(Mid(strFileName, Len(strFileName) - 2, 3)) = "PNG" Then
                SetContentType = "image/png"
            End If

            If UCase(Mid(strFileName, Len(strFileName) - 2, 3)) = "BMP" Then
                SetContentType = "image/bmp"
            End If

        End If

    End Function

End Class
