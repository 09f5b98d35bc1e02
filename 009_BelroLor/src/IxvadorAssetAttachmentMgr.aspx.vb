Imports AlreRen.belroLor.Library
Public Class IxvadorAssetAttachmentMgr
    Inherits System.Web.UI.Page

    Private intAssetID As Integer
    Private intRegion As Integer = 0
    Private intSiteID As Integer = 0
    Private strConnect As String = ""
    Public oGlobalSettings As New GlobalSettings
    Private oSecurityCheck As New SecurityCheck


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
        Dim blnSaved As Boolean

        ' *** Retrieve Database Connection String ***
        strConnect = oGlobalSettings.IxvadorAssetsDSN

        ' *** Get Locale and SiteID ***
        intRegion = oGlobalSettings.Region
        intSiteID = oGlobalSettings.SiteID

        ' *** Make Sure User Has IxvadorAssets Access ***
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        ' Response.Redirect ends the response here, so nothing below runs for a user without
        ' access or without asset management rights.
        If Not oSecurityCheck.RunCheck Then
            Response.Redirect("../../denied.aspx")
        Else
            If Not oSecurityCheck.UserDetails.CanManageAssets Then
                Response.Redirect("../../denied.aspx")
            End If
        End If

        ' The asset id comes from the query string on first load and from the hidden field on
        ' postback. It is written back to the field below so the next postback keeps it.
        If Not Page.IsPostBack Then
            ' *** Get AssetID ***
            If IsNumeric(Request.QueryString("assetid")) Then intAssetID = CInt(Request.QueryString("assetid"))
        Else
            ' *** Get Asset ID ***
            If IsNumeric(hdnassetid.Value) Then intAssetID = CInt(hdnassetid.Value)
            ' Every postback is taken as an upload, so the post must carry the file field.
            blnSaved = SaveFileAttachment()
        End If

        ' *** Reset AssetID ***
        hdnassetid.Value = intAssetID.ToString

        ' *** Databind - VERY IMPORTANT!!! ***
        Page.DataBind()

    End Sub

    ''' <summary>
    ''' Stores the first posted file as a new attachment of intAssetID, with the next sequence
    ''' number for that asset. Returns True when a row was inserted.
    ''' </summary>
    Public Function SaveFileAttachment() As Boolean
        Dim field As System.Web.HttpPostedFile
        Dim BaseStream As System.IO.Stream
        Dim intFileLen As Integer = 0
        Dim strFilename As String = ""
        Dim strSQLCommand As String = ""
        Dim oDateFormatTools As New DateFormatTools(strConnect)
        oDateFormatTools.Region = intRegion
        ' Holds 2 ^ SiteID, one set bit per site; SiteID 3 gives 8.
        Dim lngSysCode As Integer = 0
        Dim intRowCnt As Integer = 0
        Dim strInsertColumnList As String
        Dim strInsertValueList As String

        ' *** Convert SiteID to SysReplicationCode ***
        lngSysCode = Math.Pow(2, intSiteID)

        ' *** File attachment ***
        field = Request.Files.Item(0)

        ' *** get length of attachment ***
        intFileLen = field.ContentLength

        ' *** Create new byte array, the file's own length ***
        Dim barrImageData(intFileLen - 1) As Byte

        ' *** Get Filename ***
        strFilename = field.FileName

        ' *** Strip out path and leave filename only ***
        Dim pathLength As Integer
        Dim sepPosition As Integer
        pathLength = Len(strFilename)
        sepPosition = InStrRev(strFilename, "\")
        ' Keeps the part after the last backslash. "C:\docs\a.txt" has its last "\" at 8 and a
        ' length of 13, so Mid(…, 9, 5) gives "a.txt". With no backslash InStrRev gives 0 and the
        ' whole name is kept.
        strFilename = Mid(strFilename, sepPosition + 1, pathLength - sepPosition)

        ' *** Initialize and generate a stream for the binary file ***
        BaseStream = (field.InputStream)

        ' *** Read the stream into the byte array ***
        BaseStream.Read(barrImageData, 0, intFileLen)

        ' *** Get next sequence number for attachments ***
        Dim intSeqNum As Integer = 0
        Dim drDataRead As SqlClient.SqlDataReader
        Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        strSQLCommand = "SELECT MAX(ABS(SeqNum)) AS MaxSeqNum FROM tbl_IxvadorAssetAttachments " & _
                        "WHERE AssetID = " & intAssetID.ToString
        drDataRead = db.ExecuteReader(CommandType.Text, strSQLCommand)
        ' MAX over no rows returns one NULL row, so the first attachment of an asset gets 1. ABS
        ' counts negative numbers by size: -5 and 3 give 6.
        If drDataRead.Read Then
            If Not IsDBNull(drDataRead.Item("MaxSeqNum")) Then intSeqNum = CInt(drDataRead.Item("MaxSeqNum"))
        End If
        intSeqNum = intSeqNum + 1
        ' The reader is closed before the insert runs on the same database object.
        drDataRead.Close()
        drDataRead = Nothing

        ' *** Insert attachment ***
        Dim Insert As System.Data.Common.DbCommand

        ' *** Set Common Insert Parameters ***
        strInsertColumnList = "(AssetID, SiteID, DateEntered, LastUpdated, AttachmentTypeID, " & _
                              "SeqNum, Filename, FileSize, FileObject, SysReplication)"
        strInsertValueList = "(@AssetID, @SiteID, @DateEntered, @LastUpdated, @AttachmentTypeID, " & _
                              "@SeqNum, @Filename, @FileSize, @FileObject, @SysReplication)"

        ' The column list and the parameter list must stay in the same order.
        strSQLCommand = "Insert Into tbl_IxvadorAssetAttachments " & strInsertColumnList & " Values " & strInsertValueList
        Insert = db.GetSqlStringCommand(strSQLCommand)

        ' *** Insert Command Parameters ***
        db.AddInParameter(Insert, "@AssetID", SqlDbType.Int, intAssetID)
        db.AddInParameter(Insert, "@SiteID", SqlDbType.Int, intSiteID)
        db.AddInParameter(Insert, "@DateEntered", SqlDbType.DateTime, Now)
        db.AddInParameter(Insert, "@LastUpdated", SqlDbType.DateTime, Now)
        ' Uploads from this page always get attachment type 1.
        db.AddInParameter(Insert, "@AttachmentTypeID", SqlDbType.Int, 1)
        db.AddInParameter(Insert, "@SeqNum", SqlDbType.Int, intSeqNum)
        db.AddInParameter(Insert, "@Filename", SqlDbType.NVarChar, strFilename)
        db.AddInParameter(Insert, "@FileSize", SqlDbType.Int, intFileLen)
        db.AddInParameter(Insert, "@FileObject", SqlDbType.VarBinary, barrImageData)
        db.AddInParameter(Insert, "@SysReplication", SqlDbType.Int, lngSysCode)

        ' *** Execute the command ***
        intRowCnt = db.ExecuteNonQuery(Insert)

        Insert.Dispose()
        Insert = Nothing

        ' *** Test result from db UPDATE ***
        If intRowCnt > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
