' Lets a user upload a file attachment for a correspondence or a template, and shows the stored
' attachments in an embedded frame. The first request copies CorrespondenceID, TemplateID and
' UpdateGuid from the query string into hidden fields. Each postback reads those values back from
' the hidden fields and stores the posted file through SaveFileAttachment before the frame URL is
' built. A nonzero template ID sends the upload to the template attachment table; otherwise it
' goes to the temporary correspondence attachment table. Both tables are keyed by the update GUID,
' and each new row gets a negative sequence number.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Public Class CorrespondenceAttachmentMgr
    Inherits System.Web.UI.Page

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents hdnCorrespondenceID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnUpdateGuid As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnTemplateID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtFilename As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents AttachmentsFrame As System.Web.UI.HtmlControls.HtmlIframe
    Protected WithEvents DocumentLibraryFrame As System.Web.UI.HtmlControls.HtmlIframe

    Private oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Public strUpdateGUID As String
    Public strCorrespondenceID As String
    Dim strSQL As String
    ''' <summary>
    ''' Region and connection string are read from the global settings once per page instance, when
    ''' the field initialisers run.
    ''' </summary>
    Dim intRegion As Integer = oGlobalSettings.Region
    Dim strConnect As String = oGlobalSettings.CRMDSN
    ''' <summary>
    ''' Zero means no template, and -99 is treated as a template ID like any other nonzero value. On
    ''' a postback this stays zero until SaveFileAttachment reloads it from the hidden field.
    ''' </summary>
    Dim intTemplateID As Integer = 0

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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The first request only records the identifiers; storing a file happens only on a
        ' postback, which the upload form produces.
        If Not Page.IsPostBack Then
            If Request.QueryString("CorrespondenceID") <> "" Then
                strCorrespondenceID = Request.QueryString("CorrespondenceID")
                hdnCorrespondenceID.Value = strCorrespondenceID
            End If

            ' Only a numeric TemplateID is kept. Otherwise the hidden field is left as rendered
            ' and intTemplateID stays 0, so the frame lists correspondence attachments.
            If IsNumeric(Request.QueryString("TemplateID")) Then
                hdnTemplateID.Value = CInt(Request.QueryString("TemplateID"))
                intTemplateID = hdnTemplateID.Value
            End If

            strUpdateGUID = Request.QueryString("UpdateGuid")
            hdnUpdateGuid.Value = strUpdateGUID
        Else

            ' Page fields do not survive between requests, so the IDs come back from the hidden
            ' fields that the first request filled.
            If hdnCorrespondenceID.Value <> "" Then
                strCorrespondenceID = hdnCorrespondenceID.Value
            End If

            strUpdateGUID = hdnUpdateGuid.Value
            ' This must run before the frame URL is built. It is what sets intTemplateID on a
            ' postback, so the frame then lists the row just saved.
            SaveFileAttachment()
        End If

        ' A nonzero template ID selects the template listing; otherwise the correspondence ID is
        ' passed. Each query value is URL-encoded.
        If intTemplateID <> 0 Then
            AttachmentsFrame.Attributes("src") = "CorrespondenceAttachments.aspx?TemplateID=" & intTemplateID.ToString & "&UpdateGuid=" & HttpUtility.UrlEncode(strUpdateGUID)
        Else
            AttachmentsFrame.Attributes("src") = "CorrespondenceAttachments.aspx?CorrespondenceID=" & HttpUtility.UrlEncode(strCorrespondenceID) & "&UpdateGuid=" & HttpUtility.UrlEncode(strUpdateGUID)
        End If

        Page.DataBind()

    End Sub

    Public Sub SaveFileAttachment()

        Dim oDateFormatting As New CRMDateFormatTools

        ' Only the first posted file is read and stored.
        Dim oFile As HttpPostedFile = Request.Files(0)
        Dim intFilesize As Integer = oFile.ContentLength
        ' The upper bound is size minus one, so a zero-length upload gives an empty array and
        ' stores no bytes.
        Dim byteFileBinary(intFilesize - 1) As Byte
        Dim strFilename As String = oFile.Filename

        Dim intLength As Integer = Len(strFilename)
        ' Strips any client path up to the last backslash. For "C:\docs\a.pdf", the position is 8
        ' and the length is 13, so Mid takes 5 characters from 9, giving "a.pdf". With no
        ' backslash the position is 0 and the whole name is kept.
        Dim intPosition As Integer = InStrRev(strFilename, "\")

        strFilename = Mid(strFilename, intPosition + 1, intLength - intPosition)

        oFile.InputStream.Read(byteFileBinary, 0, intFilesize)

        Dim intHigher As Integer = 0

        If IsNumeric(hdnTemplateID.Value) Then intTemplateID = CInt(hdnTemplateID.Value)
        ' The highest sequence number is looked up in the same table, and under the same GUID,
        ' that the insert below will use. For templates the lookup is restricted to TemplateTypeID
        ' 4, the value the insert writes.
        If intTemplateID <> -99 And intTemplateID <> 0 Then
            strSQL = "SELECT MAX(ABS(SeqNum)) AS MaxSeqNum FROM tbl_VCRMTemplateAttachments WHERE TemplateTypeID = 4 AND TemplateID = " & intTemplateID.ToString & " AND UpdateGUID = @UpdateGUID"

        ElseIf intTemplateID = -99 Then
            strSQL = "SELECT MAX(ABS(SeqNum)) AS MaxSeqNum FROM tbl_VCRMTemplateAttachments WHERE TemplateTypeID = 4 AND TemplateID = -99 AND UpdateGUID = @UpdateGUID"

        ElseIf strUpdateGUID <> "" Then
            strSQL = "SELECT MAX(ABS(SeqNum)) AS MaxSeqNum FROM tbl_VCRMCorrespondenceAttachmentTemp WHERE UpdateGUID = @UpdateGUID"
        End If

        Dim dbread As SqlDatabase
        dbread = New SqlDatabase(strConnect)

        Dim selectCommand As System.Data.Common.DbCommand = dbread.GetSqlStringCommand(strSQL)
        dbread.AddInParameter(selectCommand, "UpdateGUID", SqlDbType.NVarChar, If(strUpdateGUID, String.Empty))

        Dim dr As SqlDataReader
        dr = dbread.ExecuteReader(selectCommand)

        If dr.Read() Then
            If Not IsDBNull(dr.Item("MaxSeqNum")) Then intHigher = dr.Item("MaxSeqNum")
        End If
        ' New rows get the negative of one more than the largest absolute sequence number. With
        ' rows -1 and -2 present the result is -3; with no rows, or a NULL max, it is -1.
        intHigher = (intHigher + 1) * -1

        dr.Close()
        dr = Nothing

        Dim strFields As String = String.Empty
        Dim strValues As String = String.Empty
        Dim command As System.Data.Common.DbCommand

        ' Mirrors the lookup's table choice: any nonzero template ID, including -99, inserts into
        ' the template table with type 4. Only zero uses the temporary correspondence table, which
        ' has no template columns.
        If intTemplateID <> 0 Then
            strFields = "(TemplateID, TemplateTypeID, SeqNum, Filename, FileSize, FileObject, UpdateGUID, DateEntered)"
            strValues = "(@TemplateID, @TemplateTypeID, @SeqNum, @Filename, @FileSize, @FileObject, @UpdateGUID, @DateEntered)"
            strSQL = "INSERT INTO tbl_VCRMTemplateAttachments " & strFields & " Values " & strValues

            command = dbread.GetSqlStringCommand(strSQL)
            dbread.AddInParameter(command, "TemplateID", SqlDbType.Int, intTemplateID)
            dbread.AddInParameter(command, "TemplateTypeID", SqlDbType.Int, 4)
            dbread.AddInParameter(command, "SeqNum", SqlDbType.Int, intHigher)
            dbread.AddInParameter(command, "Filename", SqlDbType.NVarChar, strFilename)
            dbread.AddInParameter(command, "FileSize", SqlDbType.Int, intFilesize)
            dbread.AddInParameter(command, "FileObject", SqlDbType.VarBinary, byteFileBinary)
            dbread.AddInParameter(command, "UpdateGUID", SqlDbType.NVarChar, strUpdateGUID)
            ' The current time is passed as a formatted string for a DateTime parameter, to second
            ' precision.
            dbread.AddInParameter(command, "DateEntered", SqlDbType.DateTime, Format(Now(), "yyyy-MM-dd HH:mm:ss"))

        Else

            strFields = "(SeqNum, Filename, FileSize, FileObject, UpdateGUID, DateEntered)"
            strValues = "(@SeqNum, @Filename, @FileSize, @FileObject, @UpdateGUID, @DateEntered)"
            strSQL = "INSERT INTO tbl_VCRMCorrespondenceAttachmentTemp " & strFields & " Values " & strValues

            command = dbread.GetSqlStringCommand(strSQL)
            dbread.AddInParameter(command, "SeqNum", SqlDbType.Int, intHigher)
            dbread.AddInParameter(command, "Filename", SqlDbType.NVarChar, strFilename)
            dbread.AddInParameter(command, "FileSize", SqlDbType.Int, intFilesize)
            dbread.AddInParameter(command, "FileObject", SqlDbType.VarBinary, byteFileBinary)
            dbread.AddInParameter(command, "UpdateGUID", SqlDbType.NVarChar, strUpdateGUID)
            dbread.AddInParameter(command, "DateEntered", SqlDbType.DateTime, Format(Now(), "yyyy-MM-dd HH:mm:ss"))

        End If

        'Execute the Command
        dbread.ExecuteNonQuery(command)

    End Sub

    ''' <summary>
    ''' Wraps the same field that Page_Load fills from the query string or the hidden field.
    ''' </summary>
    Public Property UpdateGUID() As String
        Get
            Return strUpdateGUID
        End Get
        Set(ByVal value As String)
            strUpdateGUID = value
        End Set
    End Property

    Public Property CorrespondenceID() As String
        Get
            Return strCorrespondenceID
        End Get
        Set(ByVal value As String)
            strCorrespondenceID = value
        End Set
    End Property

End Class
