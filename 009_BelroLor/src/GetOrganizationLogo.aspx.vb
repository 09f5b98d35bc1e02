' Serves an organization's stored logo as the HTTP response, scaled down when needed. Page_Load
' passes the OrganizationID query value to Get_LogoDB. That method reads the logo columns of
' tbl_VCRMOrganization and takes a MIME type from SetContentType. It then writes the raw bytes, or
' a resized copy bounded by the stored width or a numeric iWidth. Response.End runs only when logo
' bytes exist, so a row without them falls through to Page.DataBind after the response was cleared
' and its headers were set.
Imports System.Data
Imports System.IO
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class GetOrganizationLogo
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

            If Request.QueryString("OrganizationID") <> "" Then
                Dim strOrganizationID As String = Request.QueryString("OrganizationID")
                Get_LogoDB(strOrganizationID)
            End If

        End If

        ' Reached when there is no OrganizationID, no row, or a null LogoImage; in each case
        ' Response.End was not called.
        Page.DataBind()

    End Sub

    Sub Get_LogoDB(ByVal OrganizationID As String)
        Dim strLogoFileName As String = ""
        Dim strContentType As String = ""
        Dim LogoData As System.Object = Nothing
        Dim LogoLength As Integer = 0
        Dim Resize As Integer = 0
        Dim LogoWidth As Integer = 0
        Dim LogoHeight As Integer = 0

        strSQL = "Select LogoFilename, LogoWidth, LogoHeight, LogoImage, LogoSize From tbl_VCRMOrganization Where OrganizationID = @OrganizationID"

        Dim objDB As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim objCommand As System.Data.Common.DbCommand = objDB.GetSqlStringCommand(strSQL)
        objDB.AddInParameter(objCommand, "@OrganizationID", DbType.String, OrganizationID)

        ' The Finally below closes this reader even when Response.End aborts the thread.
        Dim readerImage As SqlDataReader = CType(objDB.ExecuteReader(objCommand), SqlDataReader)

        Try
            If readerImage.Read Then
                If Not IsDBNull(readerImage("LogoFilename")) Then
                    strLogoFileName = CType(readerImage("LogoFilename"), String)
                End If

                strContentType = SetContentType(strLogoFileName)

                Response.Clear()
                Response.ContentType = strContentType
                ' Without the attachment keyword, browsers are left to show the logo inline.
                Response.AddHeader("Content-Disposition", "filename=" & strLogoFileName)

                If Not IsDBNull(readerImage("LogoWidth")) Then
                    LogoWidth = CType(readerImage("LogoWidth"), Integer)
                    Resize = LogoWidth
                End If

                If IsNumeric(Request.QueryString("iWidth")) Then
                    Resize = CType(Request.QueryString("iWidth"), Integer)
                End If

                If Not IsDBNull(readerImage("LogoHeight")) Then
                    LogoHeight = CType(readerImage("LogoHeight"), Integer)
                End If

                If Not IsDBNull(readerImage("LogoImage")) Then

                    ' Scales so the longer side equals Resize and keeps the aspect ratio, using
                    ' floating-point '/'. For 1000x250 with iWidth=400, the height becomes
                    ' Round(250*0.4)=100 and the width 400. With no iWidth, a 200x300 logo still
                    ' becomes 133x200, because Resize starts as the width. When neither side
                    ' exceeds Resize, Resize becomes 0 and the stored bytes go out untouched.
                    If LogoWidth > Resize Or LogoHeight > Resize Then
                        If LogoWidth > LogoHeight Then
                            LogoHeight = CInt(Math.Round(LogoHeight * (Resize / LogoWidth)))
                            LogoWidth = Resize
                        Else
                            LogoWidth = CInt(Math.Round(LogoWidth * (Resize / LogoHeight)))
                            LogoHeight = Resize
                        End If
                    Else
                        Resize = 0
                    End If

                    LogoData = readerImage("LogoImage")

                    ' LogoSize sets how many bytes are copied, so it must not exceed the stored
                    ' array's length.
                    LogoLength = CType(readerImage("LogoSize"), Integer)

                    If Resize <> 0 Then

                        Dim arrTemp As Byte() = CType(LogoData, Byte())
                        Dim stmBLOBData As New MemoryStream()
                        stmBLOBData.Write(arrTemp, 0, LogoLength)

                        ' The source MemoryStream has to stay open while img is in use, so it is
                        ' disposed after img.
                        Dim img As System.Drawing.Image = System.Drawing.Image.FromStream(stmBLOBData)

                        Dim bmpTmp As System.Drawing.Bitmap = New System.Drawing.Bitmap(img, LogoWidth, LogoHeight)

                        ' Only GIF is converted to PNG here. PNG, JPEG and BMP are re-encoded in
                        ' their own RawFormat.
                        If strContentType = "image/gif" Then
                            Dim stmResized As New MemoryStream()
                            bmpTmp.Save(stmResized, System.Drawing.Imaging.ImageFormat.Png)
                            Response.ContentType = "image/png"
                            stmResized.WriteTo(Response.OutputStream)
                            stmResized.Dispose()
                        Else
                            ' Every re-encoded result is staged in memory first, because encoders
                            ' such as PNG need a seekable stream and the response stream is not
                            ' one.
                            Dim stmOut As New MemoryStream()
                            bmpTmp.Save(stmOut, img.RawFormat)
                            stmOut.WriteTo(Response.OutputStream)
                            stmOut.Dispose()
                        End If
                        bmpTmp.Dispose()
                        img.Dispose()
                        stmBLOBData.Dispose()

                    Else

                        Response.BinaryWrite(CType(LogoData, Byte()))

                    End If
                    Response.End()

                End If
            End If

        Finally
            readerImage.Close()
        End Try

        readerImage = Nothing
    End Sub

    Function SetContentType(ByVal strFileName As String) As String
        SetContentType = ""

        If Len(strFileName) <> 0 Then

            ' Compares only the last three characters, case-insensitively: 'logo.gif' gives
            ' image/gif, while 'logo.jpeg' yields an empty string, as does an empty name.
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
