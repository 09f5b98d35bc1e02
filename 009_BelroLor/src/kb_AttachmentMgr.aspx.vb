Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Microsoft.VisualBasic
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Partial Public Class kb_AttachmentMgr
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

    Private intArticleID As Integer
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Private intSiteID As Integer = 0

    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        intSiteID = oGlobalSettings.SiteID

        If (Not Page.IsPostBack) Then
            If (IsNumeric(Request.QueryString("articleid"))) Then _
                intArticleID = CInt(Request.QueryString("articleid"))
        Else
            If (IsNumeric(hdnArticleID.value)) Then intArticleID = CInt(hdnArticleID.value)
            If Not kb_attachments.CanManageArticle(strConnect, intArticleID) Then Response.Redirect("../../denied.aspx")
            Dim strFileName As String
            Dim intFileSize As Integer
            Dim bytFileData() As Byte

            'We should be iterating through files posted using
            'Request.Files, but this application demonstrates handling
            '1 uploaded file at a time From client, so we know that
            'Request.Files(0) refers To the only file. Note that
            'Request.Files(0).FileName returns a fully qualified
            'client-side file, so you may want To use Path object
            'To strip out any path information.
            Dim rqfFileToUpload As HttpPostedFile = Request.Files(0)

            'Get the size of the file in bytes
            intFileSize = rqfFileToUpload.ContentLength
            'Allocate space for raw binary file data
            ReDim bytFileData(intFileSize - 1)

            'Get the name of the file, stripping the path

            strFileName = rqfFileToUpload.FileName
            Dim intNameEnd As Integer = Len(strFileName)
            Dim intSep As Integer = InStrRev(strFileName, "\")
            strFileName = Mid(strFileName, intSep + 1, intNameEnd - intSep)

            'Read in the file from the stream
            rqfFileToUpload.InputStream.Read(bytFileData, 0, intFileSize)

            'Insert the file into database using a sqlCommand
            Dim db As New SqlDatabase(strConnect)

            Dim intSeqNum As Integer = 0
            Dim strSQL As String = "SELECT MAX(SeqNum) AS MaxSeqNum FROM tbl_kbarticlesattach WHERE ArticleID = " + intArticleID.ToString
            Dim objDR As SqlClient.SqlDataReader = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)
            If objDR.Read() Then
                If (Not (IsDBNull(objDR("MaxSeqNum")))) Then _
                    intSeqNum = CInt(objDR("MaxSeqNum"))
            End If
            intSeqNum = intSeqNum + 1
            objDR.Close()
            objDR = Nothing

            Dim intSysReplication As Integer = CInt(2 ^ intSiteID)

            Dim objCommand As System.Data.Common.DbCommand
            Dim strFields As String = "(ArticleID, SeqNum, DateEntered, LastUpdated, FileName, FileSize, FileObject, SiteID, SysReplication)"
            Dim strValues As String = "(@ArticleID, @SeqNum, @DateEntered, @LastUpdated, @FileName, @FileSize, @FileObject, @SiteID, @SysReplication)"
            strSQL = "Insert Into tbl_kbarticlesattach " & strFields & " Values " & strValues
            objCommand = db.GetSqlStringCommand(strSQL)
            db.AddInParameter(objCommand, "ArticleID", SqlDbType.Int, intArticleID)
            db.AddInParameter(objCommand, "SeqNum", SqlDbType.Int, intSeqNum)
            db.AddInParameter(objCommand, "DateEntered", SqlDbType.DateTime, Format(Now, "yyyy/MM/dd HH:mm:ss"))
            db.AddInParameter(objCommand, "LastUpdated", SqlDbType.DateTime, Format(Now, "yyyy/MM/dd HH:mm:ss"))
            db.AddInParameter(objCommand, "Filename", SqlDbType.NVarChar, strFileName)
            db.AddInParameter(objCommand, "FileSize", SqlDbType.Int, intFileSize)
            db.AddInParameter(objCommand, "FileObject", SqlDbType.VarBinary, bytFileData)
            db.AddInParameter(objCommand, "SiteID", SqlDbType.Int, intSiteID)
            db.AddInParameter(objCommand, "SysReplication", SqlDbType.Int, intSysReplication)
            db.ExecuteNonQuery(objCommand)
            objCommand.Dispose()
            objCommand = Nothing
        End If
        hdnArticleID.Value = CStr(intArticleID)
        Page.DataBind()
    End Sub
End Class
