' Takes a file uploaded to the page and stores it as a new row in tbl_VCRMAttachments, then sends
' a script that calls the client function CmdReloadList. The first request saves RecordID and
' RecordTypeID from the query string into hidden fields, and each postback after that saves the
' posted file. Each new row gets the next sequence number for that record and type. When the
' record ID is still "0", Get_Next_RecordID takes a new ID from tbl_VCRMCounters, and this ID is
' written back into the hidden field so later uploads use it. CreatedBy comes from the user object
' held in the session.
Imports System.Data.SqlClient
Imports System.Web.UI
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Public Class ContractDocumentMgr
    Inherits System.Web.UI.Page
    Private oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Private strConnect As String = oGlobalSettings.CRMDSN
    Private strSQL As String
    Private objSecurityCheck As New SecurityCheck
    ''' <summary>
    ''' After a passed check this is replaced by the session's user object, and SaveFileAttachment
    ''' reads UserID from it.
    ''' </summary>
    Private objUserDetails As New AlreRen.belroLor.Library.UserDetails

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        objSecurityCheck.ConnectionString = strConnect

        If Not objSecurityCheck.RunCheck() Then
            objSecurityCheck = Nothing
            Response.Redirect("crm_denied.aspx?errorid=1001")
        Else
            ' If the session key "HD_USER" is empty, this becomes Nothing and the UserID read in
            ' SaveFileAttachment throws.
            objUserDetails = CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails)
        End If

        If Not Page.IsPostBack Then

            If IsNumeric(Request.QueryString.Get("RecordID")) Then
                hdnRecordID.Value = Request.QueryString.Get("RecordID")
            End If

            If IsNumeric(Request.QueryString.Get("RecordTypeID")) Then
                hdnRecordTypeID.Value = Request.QueryString.Get("RecordTypeID")
            End If

        Else

            ' Every postback is handled as an upload, and the script is added only after the save
            ' returns.
            Call SaveFileAttachment()

            Dim litScript As New LiteralControl
            litScript.Text = "<script language=""javascript"" type=""text/javascript"">CmdReloadList();</script>"

            Page.Controls.Add(litScript)


        End If

        ' These are cleared only after SaveFileAttachment has used them, so this order must stay.
        objSecurityCheck = Nothing
        objUserDetails = Nothing
        Page.DataBind()
    End Sub
    Public Sub SaveFileAttachment()

        Dim cDateTools As New AlreRen.belroLor.Library.CRMDateFormatTools

        Dim oFile As System.Web.HttpPostedFile
        Dim intFileSize As Integer
        Dim arrFileData() As Byte
        Dim strFilename As String
        Dim intLenFileName As Integer
        Dim intPosition As Integer

        ' This assumes the post holds at least one file, and only the first one is stored.
        oFile = Request.Files(0)
        intFileSize = oFile.ContentLength

        ' A zero-length file gives ReDim arrFileData(-1), which in VB is an empty array.
        ReDim arrFileData(intFileSize - 1)

        strFilename = oFile.FileName
        intLenFileName = Len(strFilename)
        ' This strips a client path: for "C:\docs\a.pdf", InStrRev returns 8 and Mid gives
        ' "a.pdf". A name with no backslash gives 0 and is kept whole.
        intPosition = InStrRev(strFilename, "\")
        strFilename = Mid(strFilename, intPosition + 1, intLenFileName - intPosition)

        oFile.InputStream.Read(arrFileData, 0, intFileSize)

        Dim intSeqNum As Integer
        Dim sqlRet As SqlDataReader
        Dim db As SqlDatabase
        Dim dbSelect As System.Data.Common.DbCommand



        intSeqNum = 0

        ' This takes the largest absolute sequence number. For existing values 1, 2 and -3 it
        ' returns 3, so the new row gets 4. With no rows it returns NULL, so the first row gets 1.
        strSQL = "SELECT MAX(ABS(SeqNum)) AS MaxSeqNum FROM tbl_VCRMAttachments WHERE RecordID = @RecordID AND RecordTypeID = @RecordTypeID"

        db = New SqlDatabase(strConnect)
        dbSelect = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(dbSelect, "RecordID", SqlDbType.Int, hdnRecordID.Value)
        db.AddInParameter(dbSelect, "RecordTypeID", SqlDbType.Int, hdnRecordTypeID.Value)

        sqlRet = CType(db.ExecuteReader(dbSelect), SqlClient.SqlDataReader)
        If sqlRet.Read Then
            If IsDBNull(sqlRet("MaxSeqNum")) = False Then
                intSeqNum = CType(sqlRet("MaxSeqNum"), Integer)
            End If
        End If
        intSeqNum = intSeqNum + 1

        sqlRet.Close()
        sqlRet = Nothing

        ' A record ID of "0" is replaced before the insert. Storing the new ID in the hidden field
        ' makes later uploads on this page attach to the same record.
        If hdnRecordID.Value = "0" Then
            hdnRecordID.Value = CStr(Get_Next_RecordID())
        End If

        Dim strInsertCols As String
        Dim strInsertVals As String

        strInsertCols = "(RecordID, RecordTypeID, SeqNum, CreatedBy, Filename, FileSize, FileObject, DateEntered)"
        strInsertVals = "(@RecordID, @RecordTypeID, @SeqNum, @CreatedBy, @Filename, @FileSize, @FileObject, @DateEntered)"

        strSQL = "Insert Into tbl_VCRMAttachments " & strInsertCols & " Values " & strInsertVals

        Dim dbComm As System.Data.Common.DbCommand

        ' The insert reuses the SqlDatabase object created for the sequence lookup.
        dbComm = db.GetSqlStringCommand(strSQL)

        db.AddInParameter(dbComm, "RecordID", SqlDbType.Int, hdnRecordID.Value)
        db.AddInParameter(dbComm, "RecordTypeID", SqlDbType.Int, hdnRecordTypeID.Value)
        db.AddInParameter(dbComm, "SeqNum", SqlDbType.Int, intSeqNum)
        db.AddInParameter(dbComm, "CreatedBy", SqlDbType.Int, objUserDetails.UserID)
        db.AddInParameter(dbComm, "Filename", SqlDbType.NVarChar, strFilename)
        db.AddInParameter(dbComm, "FileSize", SqlDbType.Int, intFileSize)
        db.AddInParameter(dbComm, "FileObject", SqlDbType.VarBinary, arrFileData)
        ' The time comes from the server's clock and is sent as a formatted string in a parameter
        ' of type DateTime.
        db.AddInParameter(dbComm, "DateEntered", SqlDbType.DateTime, Format(Now, "yyyy/MM/dd HH:mm:ss"))

        db.ExecuteNonQuery(dbComm)
    End Sub

    Public Function Get_Next_RecordID() As Integer

        ' If the counter row is missing and the SELECT returns nothing, -1000 is what comes back.
        Get_Next_RecordID = -1000

        ' The UPDATE and SELECT run as one batch. The UPDATE returns no result set, so the
        ' reader's first row is the value after the decrement: a counter at -5 gives -6.
        strSQL = "Update tbl_VCRMCounters SET RecordID = RecordID - 1 WHERE RecID = 1; SELECT RecordID From tbl_VCRMCounters WHERE RecID = 1"

        Dim db As Database
        Dim sqlRet As SqlDataReader

        db = New SqlDatabase(strConnect)
        sqlRet = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)
        If sqlRet.Read = True Then
            Get_Next_RecordID = CInt(sqlRet("RecordID"))
        End If

        sqlRet.Close()
        db = Nothing
        sqlRet = Nothing

    End Function

End Class
