' Sends one correspondence attachment to the browser. Page_Load requires a numeric, nonzero SeqNum
' and otherwise transfers to crm_denied.aspx. With a valid SeqNum, it looks the file up by
' updateGuid when one is given, or else by CorrespondenceID. Load_FileTypes first fills a DataSet
' from tbl_FileTypes, and Get_FileTypeProperties uses it to map the file's extension to a MIME
' type and a flag choosing download or inline display. The file bytes are copied into an array
' sized by the stored FileSize and written in one call.
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Public Class getcrmattachment
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Must stay declared before strConnect, because field initializers run in order and strConnect
    ''' reads CRMDSN from this instance.
    ''' </summary>
    Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Dim strSQL As String

    Dim strConnect As String = oGlobalSettings.CRMDSN


    Dim hshFileTypes As New Hashtable

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load

        Dim intSeqNum As Integer = 0
        Dim strCorrespondenceID As String = ""
        Dim strUpdateGuid As String = ""
        Dim strFileName As String = ""
        Dim intFileSize As Integer = 0
        Dim dstFileTypes As New DataSet
        Dim blnSendAsAttachment As Boolean = False

        Dim strContentType As String = ""

        If Page.IsPostBack = False Then
            ' A missing or non-numeric SeqNum leaves intSeqNum at 0, which leads to the denied
            ' page below.
            If IsNumeric(Request.QueryString("SeqNum")) Then
                intSeqNum = CType(Request.QueryString("SeqNum"), Integer)
            End If

            If Request.QueryString("CorrespondenceID") <> "" Then
                strCorrespondenceID = Request.QueryString("CorrespondenceID")
            End If

            If Request.QueryString("updateGuid") <> "" Then
                strUpdateGuid = Request.QueryString("updateGuid")
            End If

            If intSeqNum <> 0 Then
                Load_FileTypes(dstFileTypes)

                Dim objDB As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
                Dim objCommand As System.Data.Common.DbCommand

                ' updateGuid takes precedence: CorrespondenceID is ignored whenever updateGuid is
                ' present.
                If strUpdateGuid <> "" Then

                    ' SeqNum is concatenated, but only as the text of an Integer; the GUID itself
                    ' is passed as a parameter.
                    strSQL = "Select FileName, FileSize, FileObject From tbl_VCRMCorrespondenceAttachments Where UpdateGUID = @UpdateGUID And SeqNum = " & intSeqNum.ToString
                    objCommand = objDB.GetSqlStringCommand(strSQL)
                    objDB.AddInParameter(objCommand, "@UpdateGUID", DbType.String, strUpdateGuid)

                Else
                    strSQL = "Select FileName, FileSize, FileObject From tbl_VCRMCorrespondenceAttachments Where CorrespondenceID = @CorrespondenceID And SeqNum = " & intSeqNum.ToString
                    objCommand = objDB.GetSqlStringCommand(strSQL)
                    objDB.AddInParameter(objCommand, "@CorrespondenceID", DbType.String, strCorrespondenceID)

                End If

                Dim objReader As SqlDataReader = CType(objDB.ExecuteReader(objCommand), SqlDataReader)
                Try

                    If objReader.Read Then
                        If Not IsDBNull(objReader("FileName")) Then
                            strFileName = CType(objReader("FileName"), String)
                        End If

                        If Not IsDBNull(objReader("FileSize")) Then
                            intFileSize = CType(objReader("FileSize"), Integer)
                        End If

                        ' Sized from FileSize: a null FileSize leaves 0, giving an empty array
                        ' (upper bound -1), so nothing is read or written.
                        Dim fData(intFileSize - 1) As Byte

                        'Retrieve the actual binary data
                        objReader.GetBytes(2, 0, fData, 0, fData.Length)

                        ' Ordinal 2 above is FileObject only because of the column order in the
                        ' SELECT.
                        Get_FileTypeProperties(dstFileTypes, strFileName, strContentType, blnSendAsAttachment)

                        Response.Clear()
                        Response.ContentType = strContentType

                        If blnSendAsAttachment = True Then
                            ' The quotes keep names containing spaces or semicolons intact; the
                            ' attachment keyword makes the browser download rather than display.
                            Response.AddHeader("Content-Disposition", "attachment;filename=""" & strFileName & """")
                        Else
                            Response.AddHeader("Content-Disposition", "filename=""" & strFileName & """")

                        End If

                        Response.BinaryWrite(fData)

                    End If

                Finally
                    objReader.Close()
                End Try

                objReader = Nothing

            Else
                Server.Transfer("crm_denied.aspx")
            End If

        End If

        ' Ends the request pipeline after this handler without the thread abort that Response.End
        ' raises.
        System.Web.HttpContext.Current.ApplicationInstance.CompleteRequest()


    End Sub
    Sub Get_FileTypeProperties(ByVal objFTDataSet As DataSet, ByVal strFileName As String, ByRef strContentType As String, ByRef blnSendAsAttachment As Boolean)

        Dim strExtension As String = String.Empty

        strContentType = ""
        blnSendAsAttachment = False
        If Len(strFileName) Then                                            'If a file name is present...


            'First extract the file extension from the file name
            'Each file will have an extension (such as .pdf or .xlsx).  This information
            'is stored in our file type table
            If InStrRev(strFileName, ".", , vbTextCompare) > 0 Then
                ' Takes the text after the last dot: for 'report.v2.pdf' the last dot is at 10, so
                ' Mid starts at 11 and gives 'pdf'. The over-long length argument is harmless
                ' because Mid stops at the end of the string. A name with no dot leaves the
                ' extension empty.
                strExtension = Mid(strFileName, InStrRev(strFileName, ".", , vbTextCompare) + 1, strFileName.Length - InStrRev(strFileName, ".", , vbTextCompare) + 1)

            End If

            'Next we read in data from our file type table to get properties concerning how we should
            'handle each file type
            Dim strRowFilter As String = ""
            Dim drsFiles() As DataRow
            Dim dr As DataRow

            ' Doubles single quotes so an extension cannot break out of the filter literal.
            strRowFilter = "FileExtension = '" & strExtension.Replace("'", "''") & "'"

            drsFiles = objFTDataSet.Tables(0).Select(strRowFilter)

            If drsFiles.Length Then

                ' The first matching row wins. Columns 1 and 2 are MimeType and SendAsAttachment
                ' by the SELECT order in Load_FileTypes, and a null in either falls back to an
                ' empty type or inline display.
                dr = CType(drsFiles.GetValue(0), DataRow)

                If Not IsDBNull(dr(1)) Then
                    strContentType = CType(dr(1), String)
                Else
                    strContentType = ""
                End If

                If Not IsDBNull(dr(2)) Then
                    blnSendAsAttachment = CType(dr(2), Boolean)
                Else
                    blnSendAsAttachment = False
                End If

            End If

            dr = Nothing
            drsFiles = Nothing

        End If

    End Sub

    ''' <summary>
    ''' Replaces the caller's DataSet with the query result and returns False instead of throwing
    ''' when the query fails.
    ''' </summary>
    Public Function Load_FileTypes(ByRef objFTDataSet As DataSet) As Boolean

        Load_FileTypes = True

        Try

            Dim objDB As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

            strSQL = "SELECT FileExtension, MimeType, SendAsAttachment FROM tbl_FileTypes Order By FileTypeID"
            objFTDataSet = objDB.ExecuteDataSet(CommandType.Text, strSQL)
            objDB = Nothing

        Catch ex As Exception
            Load_FileTypes = False
        End Try

    End Function


End Class
