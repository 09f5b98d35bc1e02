' Streams one stored document from tbl_VCRMDocuments to the browser once the security check
' passes. Page_Load takes a numeric documentid from the query string, loads the extension-to-MIME
' table through Load_FileTypes, reads the file bytes, and asks Get_FileTypeProperties for the
' content type before writing headers and the binary body. Load_FileTypes must run first because
' Get_FileTypeProperties filters the DataSet it fills. A failure in either step transfers to
' SystemError.aspx.
Option Compare Text
Imports AlreRen.BelroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Public Class crm_GetDocument
    Inherits System.Web.UI.Page

    Private oGlobalSettings As New GlobalSettings()
    Private strSQL As String
    Private strConnect As String = oGlobalSettings.CRMDSN
    Private intSiteID As Integer = 0
    Dim objSecurityCheck As New SecurityCheck

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(sender As System.Object, e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'get the requested document from the database
        Dim intDocumentID As Integer = 0
        Dim strFileName As String
        Dim intFileSize As Integer
        Dim strContentType As String
        Dim blnSendAsAttachment As Boolean
        Dim objFTDataSet As New DataSet

        objSecurityCheck.ConnectionString = strConnect
        If Not objSecurityCheck.RunCheck Then
            'not allowed, so send the user away
            objSecurityCheck = Nothing
            Response.Redirect("../../crm_denied.aspx")
        End If

        strContentType = ""
        strFileName = ""
        intFileSize = 0
        blnSendAsAttachment = False

        If Not Page.IsPostBack Then

            ' A missing or non-numeric documentid becomes 0, and 0 skips all database work,
            ' leaving an empty response.
            If IsNumeric(Request.QueryString("documentid")) Then
                intDocumentID = Request.QueryString("documentid")
            Else
                intDocumentID = 0
            End If
            If intDocumentID <> 0 Then
                'Get the defined contenttypes and extensions
                If Not Load_FileTypes(objFTDataSet) Then
                    Server.Transfer("~/SystemError.aspx")
                End If
                Dim drReader As SqlClient.SqlDataReader = Nothing
                Try
                    Dim objDB As New SqlDatabase(strConnect)

                    strSQL = "Select Filename, FileSize, FileObject From tbl_VCRMDocuments Where DocumentID=" & intDocumentID.ToString()
                    drReader = objDB.ExecuteReader(CommandType.Text, strSQL)

                    ' When no row matches, nothing is written, and the reader is still closed
                    ' below.
                    If drReader.Read Then
                        If Not IsDBNull(drReader("Filename")) Then
                            strFileName = drReader("Filename")
                        End If
                        If Not IsDBNull(drReader("FileSize")) Then
                            intFileSize = drReader("FileSize")
                        End If

                        ' The array is sized from the stored FileSize column, not from the blob
                        ' itself. FileSize 2048 gives indexes 0 to 2047. A null or zero FileSize
                        ' gives New Byte(-1), an empty array, so GetBytes copies nothing and
                        ' Content-Length is 0.
                        Dim bytFileData As Byte() = New Byte(intFileSize - 1) {}
                        ' Ordinal 2 is FileObject only because of the column order in the SELECT
                        ' above, so reordering that list breaks this read.
                        drReader.GetBytes(2, 0, bytFileData, 0, bytFileData.Length)

                        'get the mimetype and whether the file should be sent as an attachment or not
                        Get_FileTypeProperties(objFTDataSet, strFileName, strContentType, blnSendAsAttachment)

                        'write to the output stream
                        Response.Clear()
                        Response.ContentType = strContentType
                        If blnSendAsAttachment = True Then
                            Response.AddHeader("Content-Disposition", "attachment;filename=" & strFileName)
                        Else
                            Response.AddHeader("Content-Disposition", "filename=" & strFileName)
                        End If
                        Response.AddHeader("Content-Length", intFileSize)
                        Response.BinaryWrite(bytFileData)
                    End If
                    drReader.Close()
                    drReader = Nothing
                Catch objException As Exception
                    If drReader IsNot Nothing AndAlso Not drReader.IsClosed Then drReader.Close()
                    Server.Transfer("~/SystemError.aspx")
                End Try
            End If
        End If
        objSecurityCheck = Nothing
        ' CompleteRequest asks ASP.NET to skip the remaining pipeline events for this request.
        Web.HttpContext.Current.ApplicationInstance.CompleteRequest()

    End Sub

    ''' <summary>
    ''' Replaces the caller's DataSet through ByRef with one table of FileExtension and MimeType
    ''' rows ordered by FileTypeID. Any exception is swallowed and reported only as a False return.
    ''' </summary>
    Public Function Load_FileTypes(ByRef objFTDataSet As DataSet) As Boolean

        Dim blnLoadFileTypes As Boolean = True

        Try
            Dim objDB As New SqlDatabase(strConnect)

            strSQL = "SELECT FileExtension, MimeType FROM tbl_FileTypes Order By FileTypeID"
            objFTDataSet = objDB.ExecuteDataSet(CommandType.Text, strSQL)
            objDB = Nothing

        Catch objException As Exception
            blnLoadFileTypes = False
        End Try

        Return blnLoadFileTypes
    End Function

    Public Sub Get_FileTypeProperties(ByVal objFTDataSet As DataSet, _
                                       ByVal strFileName As String, _
                                       ByRef strContentType As String, _
                                       ByRef blnSendAsAttachment As Boolean)

        Dim strFileExtension As String = ""

        strContentType = ""
        ' Both outputs are reset before the lookup, so an empty filename, a name without a dot or
        ' an unknown extension yields an empty content type. The attachment flag is not changed
        ' after this reset.
        blnSendAsAttachment = False

        If Len(strFileName) Then
            'get the extension
            If InStrRev(strFileName, ".") > 0 Then
                ' For "report.pdf" the last dot is at 7, so Mid starts at 8 with length 10 - 7 + 1
                ' = 4. Mid stops at the end of the string and returns "pdf".
                strFileExtension = Mid(strFileName, InStrRev(strFileName, ".") + 1, strFileName.Length - InStrRev(strFileName, ".") + 1)
            End If
            'get the mimetype
            Dim strFTSelect As String = ""

            ' Single quotes are doubled so that an extension containing one still forms a valid
            ' DataTable.Select filter literal.
            strFTSelect = "FileExtension = '" & Replace(strFileExtension, "'", "''") & "'"
            Dim drFTDataRows() As DataRow = objFTDataSet.Tables(0).Select(strFTSelect)
            Dim drFTDataRow As DataRow
            If drFTDataRows.Length Then
                ' When several rows share the extension, only the first returned row is used.
                ' Column 1 is MimeType, from the SELECT in Load_FileTypes.
                drFTDataRow = drFTDataRows.GetValue(0)
                If Not IsDBNull(drFTDataRow(1)) Then
                    strContentType = drFTDataRow(1)
                Else
                    strContentType = ""
                End If
            End If
            drFTDataRow = Nothing
            drFTDataRows = Nothing
        End If
    End Sub
End Class
