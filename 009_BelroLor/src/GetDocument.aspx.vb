' Streams a stored document's bytes back to the browser. Page_Load takes the numeric documentid
' from the query string and loads the whole file-type table into a DataSet through Load_FileTypes.
' It then reads the document's name, size and blob from tbl_Documents. Get_FileTypeProperties
' matches the file name's extension against that DataSet to choose the content type and whether
' the Content-Disposition header marks the file as an attachment. The DataSet must be filled
' before Get_FileTypeProperties runs, because that method reads its first table directly.
Option Compare Text

Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Imports System.Web
Imports AlreRen.belroLor.Library


'*********************************************************************
'
' GetDocument Page
' (Used to send images and files to the client)
'
' Arguments:
'	 documentid	- ID of the document to be sent in the QS.
'*********************************************************************

Public Class GetDocument
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' strSQL is shared by Page_Load and Load_FileTypes, and each overwrites it before executing.
    ''' strConnect is read once, when the page instance is built.
    ''' </summary>
    Dim strSQL As String
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim intSiteID As Integer = 0

    Dim oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intDocumentID As Integer = 0
        Dim intRecordCount As Integer = 0
        Dim objConnection As System.Data.SqlClient.SqlConnection
        Dim objDataReader As SqlClient.SqlDataReader
        Dim strFileName, strMimeType As String
        Dim intFileSize As Integer
        Dim bArray As Byte()
        Dim strContent As String
        Dim objFTDataSet As New DataSet
        Dim blnSendAsAttachment As Boolean
        intSiteID = oGlobalSettings.SiteID

        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        '---------------------------------------------------------------------
        'Initialize Variables
        '---------------------------------------------------------------------
        strMimeType = ""
        strFileName = ""
        intFileSize = 0
        blnSendAsAttachment = False

        If Not Page.IsPostBack Then
            ' IsNumeric turns a missing or non-numeric documentid into 0, and the next test treats
            ' 0 as no request, so nothing is read or written.
            If IsNumeric(Request.QueryString("documentid")) Then
                ' The implicit string-to-Integer conversion rounds, so a value of "12.7" asks for
                ' document 13.
                intDocumentID = Request.QueryString("documentid")
            Else
                intDocumentID = 0
            End If

            If intDocumentID <> 0 Then

                '---------------------------------------------------------------------
                ' Check the FileTypes table to obtain the Mime Types and whether to
                ' send as an attachment.
                '---------------------------------------------------------------------
                Load_FileTypes(objFTDataSet)

                ' dr is declared outside the Try so that Finally can still close it when any step
                ' inside throws.
                Dim dr As SqlClient.SqlDataReader = Nothing
                Try

                    Dim db As New SqlDatabase(strConnect)
                    ' intDocumentID is an Integer, so the concatenated text can only add digits
                    ' and possibly a minus sign to the query.
                    strSQL = "Select Filename, FileSize, FileObject From tbl_Documents Where DocumentID=" & intDocumentID.ToString()

                    dr = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)

                    ' Only the first row is used. When no row matches, nothing is written to the
                    ' response.
                    If dr.Read() Then

                        If Not IsDBNull(dr("Filename")) Then
                            strFileName = CType(dr("Filename"), String)
                        End If

                        If Not IsDBNull(dr("FileSize")) Then
                            intFileSize = CType(dr("FileSize"), Integer)
                        End If

                        ' The buffer is sized from the stored FileSize column, not from the blob
                        ' itself. FileSize 1024 gives bImage(1023), which holds 1024 bytes. A NULL
                        ' or 0 size gives bImage(-1), an empty array, so an empty body is sent.
                        ' GetBytes ordinal 2 is FileObject in the SELECT.
                        Dim bImage(intFileSize - 1) As Byte
                        dr.GetBytes(2, 0, bImage, 0, bImage.Length)

                        '****************************************************************************
                        'Set Mime Types
                        '****************************************************************************
                        Get_FileTypeProperties(objFTDataSet, strFileName, strMimeType, blnSendAsAttachment)

                        ' Clear discards any buffered page output so that the body holds only the
                        ' file bytes.
                        Response.Clear()
                        Response.ContentType = strMimeType
                        ' With the attachment flag the browser is told to download the file.
                        ' Otherwise only the file name is given, and the browser may display the
                        ' file inline.
                        If blnSendAsAttachment Then
                            Response.AddHeader("Content-Disposition", "attachment;filename=" & strFileName)
                        Else
                            Response.AddHeader("Content-Disposition", "filename=" & strFileName)
                        End If
                        Response.BinaryWrite(bImage)
                    End If

                    dr.Close()
                    dr = Nothing

                Catch ex As Exception
                    ' Any failure in the lookup, the conversions or the output sends the request
                    ' to the shared error page.
                    Server.Transfer("~/SystemError.aspx")
                Finally
                    ' After the normal path dr is already Nothing, so this only closes a reader
                    ' that an exception left open.
                    If dr IsNot Nothing AndAlso Not dr.IsClosed Then
                        dr.Close()
                    End If
                End Try

            End If
        End If
        ' CompleteRequest makes ASP.NET skip the remaining pipeline events and go straight to
        ' EndRequest.
        HttpContext.Current.ApplicationInstance.CompleteRequest()
    End Sub
    ''' <summary>
    ''' Replaces the caller's DataSet with a new one holding every file type, ordered by FileTypeID.
    ''' On any error it returns False and leaves the caller's DataSet empty, and the later Tables(0)
    ''' access in Get_FileTypeProperties then throws into Page_Load's catch.
    ''' </summary>
    Public Function Load_FileTypes(ByRef objFTDataSet As System.Data.DataSet) As Boolean

        Dim blnResult As Boolean = True

        Try

            Dim db As New SqlDatabase(strConnect)
            strSQL = "SELECT FileExtension, MimeType, SendAsAttachment FROM tbl_FileTypes Order By FileTypeID"
            objFTDataSet = db.ExecuteDataSet(CommandType.Text, strSQL)
            db = Nothing

        Catch ex As Exception
            blnResult = False
        End Try
        Return blnResult

    End Function
    ''' <summary>
    ''' The outputs are reset first, so a name without a matching extension gets an empty content
    ''' type and inline disposition.
    ''' </summary>
    Public Sub Get_FileTypeProperties(ByVal objFTDataSet As System.Data.DataSet, ByVal strFileName As String, ByRef strContentType As String, ByRef blnSendAsAttachment As Boolean)
        Dim strExtension As String = ""
        strContentType = ""
        blnSendAsAttachment = False

        If Len(strFileName) <> 0 Then
            If InStrRev(strFileName, ".") > 0 Then
                ' For "report.final.pdf" the length is 16 and the last dot is at 13, so Mid starts
                ' at 14 with length 4 and returns "pdf". Mid stops at the end of the string, so
                ' the surplus length is harmless. A name with no dot leaves the extension "".
                strExtension = Mid(strFileName, InStrRev(strFileName, ".") + 1, strFileName.Length - InStrRev(strFileName, ".") + 1)
            End If

            Dim strFilter As String = ""
            Dim datarows() As DataRow
            Dim datarow As DataRow
            ' Single quotes are doubled so that an extension containing a quote stays one string
            ' literal in the DataTable filter expression.
            strFilter = "FileExtension = '" & Replace(strExtension, "'", "''") & "'"

            datarows = objFTDataSet.Tables(0).Select(strFilter)

            ' The rows are ordered by FileTypeID, so when an extension appears more than once the
            ' row with the lowest FileTypeID decides.
            If datarows.Length <> 0 Then
                datarow = CType(datarows.GetValue(0), DataRow)

                ' Item(1) is MimeType and Item(2) is SendAsAttachment, following the column order
                ' of the SELECT in Load_FileTypes.
                If Not IsDBNull(datarow.Item(1)) Then
                    strContentType = CType(datarow.Item(1), String)
                Else
                    strContentType = ""
                End If

                If Not IsDBNull(datarow.Item(2)) Then
                    blnSendAsAttachment = CType(datarow.Item(2), Boolean)
                Else
                    blnSendAsAttachment = False
                End If

            End If

            datarow = Nothing
            datarows = Nothing

        End If

    End Sub

End Class
