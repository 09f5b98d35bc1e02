' Streams one stored knowledge-base attachment to the browser. Page_Load reads the article and
' sequence numbers from the query string, loads the whole file-type table through Load_FileTypes,
' then reads the attachment's name, size and bytes from the database. Get_FileTypeProperties
' matches the file's extension against that table to choose the MIME type and whether the browser
' is told to download the file, and Page_Load writes the bytes with those headers.
' strConnectionString must be set before either helper runs, since each opens its own database
' from it.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System
Imports System.Web
Imports System.Web.Configuration
Imports System.Configuration
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient

Public Class kb_getattachment
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Set from the KBDSN connection string at the start of each Page_Load and read by both
    ''' helpers.
    ''' </summary>
    Dim strConnectionString As String = ""

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim intSiteID As Integer = 0
        Dim intArticleID As Integer = 0
        Dim intDefaultSiteID As Integer = 1
        Dim iSeqNum As Integer = 0
        Dim intFileLength As Integer = 0

        Dim iFoundFileType As Integer = 0
        Dim sContentType As String = ""
        Dim sFileName As String = ""
        Dim sSQL As String = ""

        Dim objDSFileTypes As New DataSet
        Dim blnSendAsAttachment As Boolean = False

        Dim connStringSettings As ConnectionStringSettingsCollection
        connStringSettings = WebConfigurationManager.ConnectionStrings
        strConnectionString = connStringSettings.Item("KBDSN").ConnectionString

        sFileName = ""
        sSQL = ""
        intFileLength = 0
        blnSendAsAttachment = False

        If Not Page.IsPostBack Then
            ' A missing or non-numeric value falls back: siteid to 1, articleid and seqnum to 0.
            If IsNumeric(Request.QueryString("siteid")) Then
                intSiteID = CType(Request.QueryString("siteid"), Integer)
            Else
                intSiteID = intDefaultSiteID
            End If
            If IsNumeric(Request.QueryString("articleid")) Then
                intArticleID = CType(Request.QueryString("articleid"), Integer)
            Else
                intArticleID = 0
            End If
            If IsNumeric(Request.QueryString("seqnum")) Then
                iSeqNum = CType(Request.QueryString("seqnum"), Integer)
            Else
                iSeqNum = 0
            End If

            ' If articleid or seqnum is still 0, nothing is queried and no file is written.
            If intArticleID <> 0 And iSeqNum <> 0 And intDefaultSiteID <> 0 Then
                ' A failed load becomes an exception here, so no file is ever sent without the
                ' type table having been read.
                If Not Load_FileTypes(objDSFileTypes) Then
                    Throw New InvalidOperationException("File types could not be loaded.")
                End If

                Try
                    Dim dbkbAttach As New SqlDatabase(strConnectionString)
                    ' Both values are Integers turned into text with ToString, so only their
                    ' digits and sign enter the SQL.
                    sSQL = "Select FileName, FileSize, FileObject From tbl_kbarticlesattach Where ArticleID=" & intArticleID.ToString & " AND SeqNum=" & iSeqNum.ToString

                    ' Execute the SQL command as text
                    Using dr As SqlDataReader = dbkbAttach.ExecuteReader(System.Data.CommandType.Text, sSQL)

                        ' Read the Data into the Reader object
                        If dr.Read() Then
                            ' From the Reader object read the column value
                            If Not IsDBNull(dr("FileName")) Then
                                sFileName = CType(dr("FileName"), String)
                            End If
                            If Not IsDBNull(dr("FileSize")) Then
                                ' Declare a Byte[] to read the info from the Reader
                                intFileLength = CType(dr("FileSize"), Integer)
                            End If
                            ' The array has intFileLength elements: a FileSize of 2048 gives
                            ' binTypeData(2047), which is 2048 bytes. A null FileSize leaves 0 and
                            ' an empty array.
                            Dim binTypeData(intFileLength - 1) As Byte
                            ' Column 2 is FileObject in the SELECT order; this copies exactly
                            ' FileSize bytes from the start of the stored value.
                            dr.GetBytes(2, 0, binTypeData, 0, binTypeData.Length)

                            ' With no matching extension the content type comes back empty and the
                            ' flag False.
                            Get_FileTypeProperties(objDSFileTypes, sFileName, sContentType, blnSendAsAttachment)

                            Response.Clear()
                            Response.ContentType = sContentType
                            If blnSendAsAttachment Then
                                ' "attachment" asks the browser to save the file under sFileName
                                ' rather than display it.
                                Response.AddHeader("Content-Disposition", "attachment;filename=" & sFileName)
                            Else
                                Response.AddHeader("Content-Disposition", "filename=" & sFileName)
                            End If


                            Response.BinaryWrite(binTypeData)
                            Response.Flush()
                            ' Close ends the connection right after the flush, so no page output
                            ' follows the file bytes.
                            Response.Close()
                        End If

                        ' Close the Reader object after use
                    End Using
                    dbkbAttach = Nothing
                Catch ex As Exception
                    System.Diagnostics.Trace.TraceError(ex.ToString())
                    ' Logs the full exception, then rethrows it with its original stack trace.
                    Throw
                End Try

            End If
        End If

    End Sub

    Private Function Load_FileTypes(ByRef objFTDataSet As DataSet) As Boolean
        Dim blnGood As Boolean = True
        Dim dbkbAttach As SqlDatabase
        Dim sSQL As String = ""

        dbkbAttach = New SqlDatabase(strConnectionString)
        ' Fill the data set with the values
        Try
            sSQL = "SELECT FileExtension, MimeType, SendAsAttachment FROM tbl_FileTypes Order By FileTypeID"
            ' The ByRef argument is replaced by the returned DataSet, whose columns 0, 1 and 2 are
            ' extension, MIME type and flag; Get_FileTypeProperties reads them by these positions.
            objFTDataSet = dbkbAttach.ExecuteDataSet(System.Data.CommandType.Text, sSQL)
        Catch ex As Exception
            ' The exception itself is discarded; the caller only sees False.
            blnGood = False
        End Try

        dbkbAttach = Nothing

        Return blnGood
    End Function

    Private Sub Get_FileTypeProperties(ByVal objFTDataSet As DataSet, ByVal strFileName As String, ByRef strContentType As String, ByRef blnSendAsAttachment As Boolean)
        Dim sFileExtension As String = ""

        ' Outputs are reset first, so an empty name or an unmatched extension leaves "" and False.
        strContentType = ""
        blnSendAsAttachment = False

        If Len(strFileName) = 0 Then
            Exit Sub
        End If

        If InStrRev(strFileName, ".", , vbTextCompare) > 0 Then
            ' For "report.pdf" the last dot is at 7, so Mid starts at 8 with length 10 - 7 + 1 =
            ' 4. Mid stops at the end of the string, giving "pdf". A name with no dot leaves the
            ' extension empty.
            sFileExtension = Mid(strFileName, InStrRev(strFileName, ".", , vbTextCompare) + 1, strFileName.Length - InStrRev(strFileName, ".", , vbTextCompare) + 1)
        End If

        Dim sResult() As DataRow
        Dim sFilterString As String = ""

        Dim drResultRow As DataRow
        ' Apostrophes are doubled so an extension such as o'x cannot end the filter's quoted
        ' literal.
        sFilterString = "FileExtension = '" & Replace(sFileExtension, "'", "''") & "'"
        sResult = objFTDataSet.Tables(0).Select(sFilterString)
        If sResult.Length <> 0 Then
            ' Only the first matching row is used when several rows share an extension.
            drResultRow = sResult.GetValue(0)

            ' Process the row 
            If Not IsDBNull(drResultRow(1)) Then
                strContentType = CType(drResultRow(1), String)
            Else
                strContentType = ""
            End If
            If Not IsDBNull(drResultRow(2)) Then
                blnSendAsAttachment = CType(drResultRow(2), Boolean)
            Else
                blnSendAsAttachment = False
            End If
        End If

        drResultRow = Nothing
        sResult = Nothing
    End Sub

End Class
