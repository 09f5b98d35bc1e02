' Shows a preview of one stored image and records a chosen display size for it. On first load,
' Page_Load reads a numeric ImageID from the query string, keeps it in a hidden field and calls
' Show_PreviewImage, which reads the row from tbl_Images, fills the label and size fields, and
' scales the preview to fit a 180-pixel square. On postback, Page_Load calls Save_NewSize instead,
' which writes the width and height fields back to the row named by the hidden field, then adds a
' script alert. The hidden field is what links the two requests, so it must be filled on first
' load for a save to reach a row.
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.IO
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports AlreRen.belroLor.Library

Public Class ImagePreview
    Inherits System.Web.UI.Page

    Private Utils As New AlreRen.belroLor.Library.utils1
    ''' <summary>
    ''' Both methods build their connection from this string, and each call overwrites strSQL before
    ''' using it.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim strSQL As String

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim strID As String
        Dim ImageID As Integer
        If Page.IsPostBack = False Then
            strID = Request.QueryString("ImageID")
            ' If the ID is empty or not numeric, nothing is loaded and the hidden field stays
            ' empty.
            If strID <> "" Then
                If IsNumeric(strID) = True Then
                    ImageID = CInt(strID)
                    hdnImageID.Value = CStr(ImageID)
                    Call Show_PreviewImage(ImageID)
                End If
            End If
        Else
            ' Every postback saves, whatever control caused it, and the alert is shown each time.
            Call Save_NewSize()
            Dim alert As New LiteralControl
            alert.Text = "<script>alert('New size updated successfully');</script>"
            Page.Controls.Add(alert)

        End If

        ' This evaluates any binding expressions in the markup on both the first-load and postback
        ' paths.
        Page.DataBind()

    End Sub

    Sub Save_NewSize()
        Dim db1 As Database
        db1 = New SqlDatabase(strConnect)
        strSQL = "Update tbl_Images Set LastWidth = @LastWidth, LastHeight = @LastHeight Where ImageID = @ImageID"
        Dim cmd As DbCommand = db1.GetSqlStringCommand(strSQL)
        ' The typed width and height text is passed as-is through parameters, so an empty box is
        ' sent as an empty value.
        db1.AddInParameter(cmd, "@LastWidth", DbType.String, txtWidth.Value)
        db1.AddInParameter(cmd, "@LastHeight", DbType.String, txtHeight.Value)
        db1.AddInParameter(cmd, "@ImageID", DbType.String, hdnImageID.Value)
        db1.ExecuteNonQuery(cmd)

    End Sub
    Sub Show_PreviewImage(ByVal ImageID As Integer)
        Dim db1 As Database
        db1 = New SqlDatabase(strConnect)

        Dim ImageSize As Integer
        Dim MaxSide As Integer = 180
        Dim OWidth As Integer
        Dim OHeight As Integer
        Dim rdr1 As SqlDataReader

        strSQL = "Select ImageID, ImageName, ImageFile, ImageWidth, ImageHeight, ImageSize, LastWidth, LastHeight From tbl_Images Where ImageID = " & ImageID
        rdr1 = db1.ExecuteReader(CommandType.Text, strSQL)
        Try
            ' If no row matches, the method fills no controls and only closes the reader.
            If rdr1.Read() = True Then
                If IsDBNull(rdr1!ImageName) = False Then
                    lblPreview.Text = CStr(rdr1!ImageName)
                End If
                If IsDBNull(rdr1!ImageSize) = False Then
                    ImageSize = CInt(rdr1!ImageSize)
                    ' CInt uses banker's rounding, so 1536 bytes gives 1.5, shown as 2 KB, and
                    ' 2560 bytes gives 2.5, also shown as 2 KB.
                    lblPreview.Text = lblPreview.Text & " (" & CInt(ImageSize / 1024) & " KB)"
                End If
                If IsDBNull(rdr1!ImageWidth) = False Then
                    txtOWidth.Value = CStr(rdr1!ImageWidth)
                    OWidth = CInt(txtOWidth.Value)
                End If
                If IsDBNull(rdr1!ImageHeight) = False Then
                    txtOHeight.Value = CStr(rdr1!ImageHeight)
                    OHeight = CInt(txtOHeight.Value)
                End If

                'handle the preview so to display on 180x180 frame
                If OWidth > MaxSide Or OHeight > MaxSide Then
                    ' The longer side becomes 180 and the other keeps the ratio, so 400x200
                    ' becomes 180x90. Equal sides take the second branch, so 300x300 becomes
                    ' 180x180. The shorter side is computed first because it needs the original
                    ' length of the longer one.
                    If OWidth > OHeight Then
                        OHeight = OHeight * (MaxSide / OWidth)
                        OWidth = MaxSide
                    Else
                        OWidth = OWidth * (MaxSide / OHeight)
                        OHeight = MaxSide
                    End If
                End If

                ' These stored sizes fill the editable boxes that Save_NewSize reads on the next
                ' postback.
                If IsDBNull(rdr1!LastWidth) = False Then
                    txtWidth.Value = CStr(rdr1!LastWidth)
                End If
                If IsDBNull(rdr1!LastHeight) = False Then
                    txtHeight.Value = CStr(rdr1!LastHeight)
                End If

                imgPreview.Width = Unit.Pixel(OWidth)
                imgPreview.Height = Unit.Pixel(OHeight)

                imgPreview.ImageAlign = ImageAlign.Middle
                ' The image URL asks for a 180-pixel version, while the Width and Height set above
                ' fix the displayed box.
                imgPreview.ImageUrl = "getimagestream.aspx?ImageID=" & rdr1!ImageID & "&iWidth=" & MaxSide

                'handle the main image
                'get the formatted so the image is shown in gif, jpeg, bmp

                If IsDBNull(rdr1!ImageFile) = False Then

                    ' The bytes are decoded into a Bitmap only to read its RawFormat, and the
                    ' Using block releases the bitmap right away.
                    Dim imageBytes As Byte() = DirectCast(rdr1!ImageFile, Byte())

                    Dim ms As New MemoryStream()
                    ' The whole stored file is copied, then the stream is rewound for reading.
                    ms.Write(imageBytes, 0, imageBytes.Length)
                    ms.Position = 0
                    Dim format As System.Drawing.Imaging.ImageFormat
                    Using bmp As New System.Drawing.Bitmap(ms)
                        format = bmp.RawFormat
                    End Using

                    Select Case format.Guid
                        Case System.Drawing.Imaging.ImageFormat.Bmp.Guid
                            'image is bmp
                        Case System.Drawing.Imaging.ImageFormat.Jpeg.Guid
                            'image is jpeg
                        Case System.Drawing.Imaging.ImageFormat.Gif.Guid
                            'image is gif
                        Case System.Drawing.Imaging.ImageFormat.Png.Guid
                            'image is png
                        Case System.Drawing.Imaging.ImageFormat.Tiff.Guid
                            'image is tiff
                    End Select

                End If
            End If
        Finally
            ' Closing here releases the reader even when a cast or image decode above throws.
            rdr1.Close()
            rdr1 = Nothing
        End Try

    End Sub

End Class
