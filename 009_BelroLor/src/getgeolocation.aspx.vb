' Reads an image attachment of a call, task, problem or change request and extracts its GPS
' position from the image's property items into hidden fields and a label. Page_Load loads the
' connection and map settings and redirects users who fail the security check to denied.aspx. It
' parses three query-string keys and calls GetImageLocation only when all three are positive, then
' data-binds the page. MapAPIMethod and MapAPIKey are public fields filled from GlobalSettings
' before that bind. GetImageLocation reports its outcome only through lblMsg, hdnLatitude and
' hdnLongitude.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Partial Public Class getgeolocation : Inherits System.Web.UI.Page
    Private oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Private strConnect As String = String.Empty
    Public MapAPIMethod As Integer = 0
    Public MapAPIKey As String = ""

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        strConnect = oGlobalSettings.ConnectionString
        MapAPIMethod = oGlobalSettings.MapAPIMethod
        MapAPIKey = oGlobalSettings.MapAPIKey

        ' Response.Redirect ends the request here, so none of the code below runs for a user who
        ' fails the check.
        Dim oSecurity = New SecurityCheck With {.ConnectionString = strConnect}
        If oSecurity.RunCheck = False Then
            Response.Redirect("denied.aspx")
        End If

        ' The -1 defaults make a missing or non-numeric value fail the positive check below.
        Dim intActionCount As Integer = -1
        Dim intRecordTypeID As Integer = -1
        Dim intSeqNum As Integer = -1
        If IsNumeric(Request.QueryString("recordtypeid")) Then
            intRecordTypeID = CInt(Request.QueryString("recordtypeid"))
        End If
        If IsNumeric(Request.QueryString("actioncount")) Then
            intActionCount = CInt(Request.QueryString("actioncount"))
        End If
        If IsNumeric(Request.QueryString("SeqNum")) Then
            intSeqNum = CInt(Request.QueryString("SeqNum"))
        End If

        ' Zero or negative values, such as actioncount=0, skip the lookup, and the page binds with
        ' its fields unchanged.
        If intRecordTypeID > 0 And intActionCount > 0 And intSeqNum > 0 Then
            GetImageLocation(intActionCount, intRecordTypeID, intSeqNum)
        End If
        Me.Page.DataBind()
    End Sub
    ''' <summary>
    ''' Selects the attachment row by record type, ActionCount and SeqNum, keeps the blob only when
    ''' it is not null, and takes the extension from the file name. Only the listed image extensions
    ''' are decoded with Bitmap. Any exception, such as an undecodable image or a property value
    ''' shorter than 24 bytes, lands in the outer catch. That catch shows a generic message, or the
    ''' exception's source, message and stack trace when AppConfiguration.Debug is on.
    ''' </summary>
    Sub GetImageLocation(ActionCount As Integer, RecordTypeID As Integer, SeqNum As Integer)
        Dim myReader As SqlClient.SqlDataReader = Nothing
        Try

            Dim strSQL As String = String.Empty
            Dim oDatabase As Database
            oDatabase = New SqlDatabase(strConnect)
            Select Case RecordTypeID
                Case RecordTypeEnum.Calls
                    strSQL = "Select FileSize, FileName, FileObject From tbl_CallAuditAttach" _
                    & " Where ActionCount=" & ActionCount.ToString _
                    & " AND SeqNum=" & SeqNum.ToString
                Case RecordTypeEnum.Tasks
                    strSQL = "Select FileSize, FileName, FileObject From tbl_ActionAuditAttach" _
                    & " Where ActionCount=" & ActionCount.ToString _
                    & " AND SeqNum=" & SeqNum.ToString
                Case RecordTypeEnum.Problems
                    'problem
                    strSQL = "Select FileSize, FileName, FileObject From tbl_ProblemAuditAttach" _
                    & " Where ActionCount=" & ActionCount.ToString _
                    & " AND SeqNum=" & SeqNum.ToString
                Case RecordTypeEnum.ChangeRequests
                    'change request
                    strSQL = "Select FileSize, FileName, FileObject From tbl_ChangeRequestAuditAttach" _
                    & " Where ActionCount=" & ActionCount.ToString _
                    & " AND SeqNum=" & SeqNum.ToString
                Case RecordTypeEnum.Requests
                    'requests
            End Select

            ' Only the first row is read. With no row, every output is left untouched.
            myReader = CType(oDatabase.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)

            Dim strFileName As String = String.Empty
            Dim FileData As Object = Nothing
            Dim pExt As String = String.Empty
            Dim intSize As Integer = 0
            If myReader.Read() Then
                If Not IsDBNull(myReader.Item("FileObject")) Then
                    FileData = myReader.Item("FileObject")
                End If
                If Not IsNothing(FileData) Then
                    If Not IsDBNull(myReader.Item("FileName")) Then
                        strFileName = CStr(myReader.Item("FileName"))
                    End If
                    If Not IsDBNull(myReader.Item("FileSize")) Then
                        intSize = CInt(myReader.Item("FileSize"))
                    End If
                    Try
                        If strFileName.Length > 0 Then
                            If InStrRev(strFileName, ".", -1, CompareMethod.Text) > 0 Then
                                ' Unlike getattachment, the extension here keeps its dot and is
                                ' lower-cased. For "Site.JPG" the last dot is at position 5,
                                ' Mid(name, 5, 4) gives ".JPG", and LCase turns it into ".jpg".
                                pExt = LCase(Mid(strFileName, InStrRev(strFileName, ".", -1, CompareMethod.Text), strFileName.Length - InStrRev(strFileName, ".", -1, CompareMethod.Text) + 1))
                            End If
                        End If
                    Catch exp As Exception
                        pExt = ""
                    End Try
                    ' The match is exact, so an extension such as ".jpeg" is not in the list and
                    ' is reported as unsupported.
                    If pExt = ".png" Or pExt = ".jpg" Or pExt = ".gif" Or pExt = ".tiff" Or pExt = ".tif" Or pExt = ".bmp" Then
                        'image attachment
                        'image to stream 
                        Dim StreamBytes As Byte() = CType(FileData, Byte())
                        ' The bytes are copied into a MemoryStream that stays open until the
                        ' Bitmap is disposed, because GDI+ needs the source stream for as long as
                        ' the Bitmap is in use.
                        Using stream As New MemoryStream
                            stream.Write(StreamBytes, 0, StreamBytes.Length)
                            Using bitmap1 As Bitmap = New Bitmap(stream)
                                Dim AllExifData As PropertyItem()
                                AllExifData = bitmap1.PropertyItems

                                'loop through the exif data for location tags
                                Dim oProperty As PropertyItem
                                Dim strLatitudeRef As String = String.Empty
                                Dim strLongitudeRef As String = String.Empty
                                Dim dLat As Double = 0
                                Dim dLong As Double = 0
                                Dim dDiv As Double = 0
                                ' Property Ids 1 and 3 give the reference letters. Ids 2 and 4
                                ' each hold three unsigned 32-bit numerator/denominator pairs,
                                ' read at byte offsets 0 to 20 as degrees, minutes and seconds.
                                For Each oProperty In AllExifData
                                    Dim encode As System.Text.ASCIIEncoding = New System.Text.ASCIIEncoding()
                                    Select Case oProperty.Id
                                        Case &H1 '1
                                            ' Len - 1 drops the last byte of the value, which is
                                            ' the string's terminator.
                                            strLatitudeRef = encode.GetString(oProperty.Value, 0, oProperty.Len - 1)
                                        Case &H2 '2
                                            ' For example, the pairs 51/1, 30/1 and 2700/100 give
                                            ' 51 + 30/60 + 27/3600 = 51.5075, which FormatNumber
                                            ' stores as 51.5075000.
                                            dLat = System.BitConverter.ToUInt32(oProperty.Value, 0) / System.BitConverter.ToUInt32(oProperty.Value, 4)
                                            dLat += System.BitConverter.ToUInt32(oProperty.Value, 8) / System.BitConverter.ToUInt32(oProperty.Value, 12) / 60
                                            dDiv = System.BitConverter.ToUInt32(oProperty.Value, 16) / System.BitConverter.ToUInt32(oProperty.Value, 20)
                                            dLat += dDiv / 3600 '3600 is number of seconds in an hour
                                            hdnLatitude.Value = FormatNumber(dLat, 7)
                                        Case &H3 '3
                                            strLongitudeRef = encode.GetString(oProperty.Value, 0, oProperty.Len - 1)
                                        Case &H4 '4
                                            dLong = System.BitConverter.ToUInt32(oProperty.Value, 0) / System.BitConverter.ToUInt32(oProperty.Value, 4)
                                            dLong += System.BitConverter.ToUInt32(oProperty.Value, 8) / System.BitConverter.ToUInt32(oProperty.Value, 12) / 60
                                            dDiv = System.BitConverter.ToUInt32(oProperty.Value, 16) / System.BitConverter.ToUInt32(oProperty.Value, 20)
                                            dLong += dDiv / 3600 '3600 is number of seconds in an hour
                                            hdnLongitude.Value = FormatNumber(dLong, 7)
                                    End Select
                                Next

                                ' Coordinates are shown only when both hidden fields hold numbers,
                                ' which normally means Ids 2 and 4 were both read.
                                If IsNumeric(hdnLongitude.Value) And IsNumeric(hdnLatitude.Value) Then
                                    lblMsg.Text = hdnLatitude.Value & Server.HtmlEncode(strLatitudeRef) & ", " & hdnLongitude.Value & Server.HtmlEncode(strLongitudeRef) & "<br />"
                                    ' The label keeps the unsigned value followed by its letter,
                                    ' such as 51.5075000S. The hidden field gets the signed form,
                                    ' such as -51.5075, for south latitudes and west longitudes.
                                    If strLatitudeRef.ToUpper = "S" Then
                                        hdnLatitude.Value = CStr(0 - CDbl(hdnLatitude.Value))
                                    End If
                                    If strLongitudeRef.ToUpper = "W" Then
                                        hdnLongitude.Value = CStr(0 - CDbl(hdnLongitude.Value))
                                    End If
                                Else
                                    lblMsg.Text = "Cannot find location information in attachment!"
                                End If
                            End Using
                        End Using
                    Else
                        lblMsg.Text = "Unsupported file type!"
                    End If
                End If
            End If
            myReader.Close()
            myReader = Nothing
            oDatabase = Nothing
        Catch ex As Exception
            lblMsg.Text = "Cannot find location information in attachment!"
            If AppConfiguration.Debug = True Then
                lblMsg.CssClass = "comp1"
                lblMsg.Text = ex.Source & "<br />" & ex.Message
                lblMsg.Text &= "<br />" & ex.StackTrace
            End If
        Finally
            ' Closes the reader if an exception skipped the close above. On the normal path it has
            ' already been set to Nothing.
            If myReader IsNot Nothing Then myReader.Close()
        End Try
    End Sub
End Class
