' Receives multipart file uploads through two Web API POST actions and stores each file's bytes as
' a row in SQL Server attachment tables, using Enterprise Library's SqlDatabase. Both actions
' first validate the SecurityToken with SecurityCheck and require a positive user ID. They then
' loop over every posted file, pass its stream and name to a save helper, and count the results
' into a single message string. SaveAttachment picks a table from the RecordTypeID form value,
' numbers the row from MAX(SeqNum) + 1 and inserts it. SaveCorrespondenceAttachment does the same
' for correspondence templates, but with negative sequence numbers. Both helpers use the
' connection string held in the controller's fields and turn any exception into a False result.
Imports System.Web
Imports System.Web.Mvc
Imports System.Web.Http
Imports System.Web.Optimization
Imports System.Web.Routing
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Namespace Controllers
    ''' <summary>
    ''' Web API controller whose two actions share the save helpers below; all database access goes
    ''' through strConnect.
    ''' </summary>
    Public Class versaUploadAttachmentController
        Inherits System.Web.Http.ApiController

        ''' <summary>
        ''' Built once per controller instance; SaveAttachment also reads SiteID from it, which sets
        ''' the SiteID column and the SysReplication bit.
        ''' </summary>
        Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
        ''' <summary>
        ''' Field initializers run in declaration order, so oGlobalSettings already exists when
        ''' ConnectionString is read here; moving this line above the previous one would fail at
        ''' construction.
        ''' </summary>
        Dim strConnect As String = oGlobalSettings.ConnectionString

#Region "File Upload Service"
        ''' <summary>
        ''' Saves uploaded files
        ''' </summary>
        ''' <param name="SecurityToken"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Http.HttpPost()> _
        <Http.ActionName("FileUploadService")> _
        Public Function FileUploadService(ByVal SecurityToken As String) As System.Web.Http.IHttpActionResult
            ' Holds one message string, serialized as the response body in both the permitted and
            ' denied cases.
            Dim response As New List(Of String)
            Dim request As System.Web.HttpRequest = HttpContext.Current.Request
            'Should be something like RecordTypeID, RecordID, ActionCount
            Dim intRecordTypeID As Integer = If(IsNumeric(request.Form("RecordTypeID")), CInt(request.Form("RecordTypeID")), 0)
            ' Missing or non-numeric form values fall back to 0, so an absent RecordTypeID selects
            ' the Files branch (type 0) in SaveAttachment rather than being rejected.
            Dim intRecordID As Integer = If(IsNumeric(request.Form("RecordID")), CInt(request.Form("RecordID")), 0)
            Dim intAttActionCount As Integer = If(IsNumeric(request.Form("ActionCount")), CInt(request.Form("ActionCount")), 0)
            ' May be Nothing when the form omits it; SaveAttachment substitutes an empty string
            ' only for its sequence-number query, not for the insert.
            Dim strUpdateGUID As String = request.Form("UpdateGUID")
            Dim boolSuccess As Boolean = False
            ' Stays -1 unless the token resolves to a user; it is later written as EnteredUserID
            ' and UpdatedUserID for type 0 documents.
            Dim intRequestingUserID As Integer = -1

            ' An empty token skips the check entirely, leaving boolSuccess False and producing
            ' "Permission denied!".
            If SecurityToken <> "" Then
                Dim oSecurityCheck As New SecurityCheck
                oSecurityCheck.ConnectionString = strConnect
                ' A token is accepted only if CheckSecurityToken returns True and the resolved
                ' UserID is above zero; a valid token tied to user 0 or a negative ID is still
                ' refused.
                If oSecurityCheck.CheckSecurityToken(SecurityToken) Then
                    intRequestingUserID = oSecurityCheck.UserID
                    If intRequestingUserID > 0 Then boolSuccess = True
                End If
                oSecurityCheck = Nothing
            End If

            ' Every file in the request is saved with the same record type, record ID, action
            ' count and UpdateGUID taken from the form.
            If boolSuccess Then
                Dim intFileCount As Integer = 0
                Dim intSuccessCount As Integer = 0
                Dim intFailCount As Integer = 0
                Dim strFileName As String = String.Empty
                Dim strm As System.IO.Stream = Nothing
                ' Each file is saved independently: a failed save only increments intFailCount and
                ' the loop goes on to the next file. With no files, the loop body never runs and
                ' the message reports 0 and 0.
                For intFileCount = 0 To request.Files.Count - 1
                    strFileName = request.Files(intFileCount).FileName
                    strm = request.Files(intFileCount).InputStream
                    ' SaveAttachment returns False instead of throwing, so every failure,
                    ' including a database error, ends up in the failure count.
                    If SaveAttachment(strm, strFileName, intRecordTypeID, intRecordID, intAttActionCount, strUpdateGUID, intRequestingUserID) Then
                        intSuccessCount += 1
                    Else
                        intFailCount += 1
                    End If
                Next
                ' The counts are joined with HTML line breaks for display. For example, 3 files
                ' with one failure give "Upload Complete<br />Success: 2<br />Failed: 1".
                response.Add("Upload Complete<br />Success: " & intSuccessCount & "<br />Failed: " & intFailCount)
            Else
                response.Add("Permission denied!")
            End If
            ' Ok is returned even for "Permission denied!", so callers must read the message text
            ' rather than the HTTP status to tell the outcomes apart.
            Return Ok(response)
        End Function
#End Region

#Region "Correspondence File Upload Service"
        ''' <summary>
        ''' Same flow as FileUploadService, but it targets correspondence template attachments and
        ''' does not keep the requesting user's ID, because SaveCorrespondenceAttachment does not
        ''' record it.
        ''' </summary>
        <Http.HttpPost()> _
        <Http.ActionName("CorrespondenceFileUploadService")> _
        Public Function CorrespondenceFileUploadService(ByVal SecurityToken As String) As System.Web.Http.IHttpActionResult
            Dim response As New List(Of String)
            Dim request As System.Web.HttpRequest = HttpContext.Current.Request
            ' A missing or non-numeric TemplateID becomes 0, which sends the files to
            ' tbl_VCRMCorrespondenceAttachmentTemp instead of the template table.
            Dim intTemplateID As Integer = If(IsNumeric(request.Form("TemplateID")), CInt(request.Form("TemplateID")), 0)
            Dim strUpdateGUID As String = request.Form("UpdateGUID")
            Dim boolSuccess As Boolean = False

            ' The token rules match FileUploadService: the token must be non-empty, must pass
            ' CheckSecurityToken and must map to a UserID above zero.
            If SecurityToken <> "" Then
                Dim oSecurityCheck As New SecurityCheck
                oSecurityCheck.ConnectionString = strConnect
                If oSecurityCheck.CheckSecurityToken(SecurityToken) Then
                    If oSecurityCheck.UserID > 0 Then boolSuccess = True
                End If
                oSecurityCheck = Nothing
            End If

            If boolSuccess Then
                Dim intFileCount As Integer = 0
                Dim intSuccessCount As Integer = 0
                Dim intFailCount As Integer = 0
                Dim strFileName As String = String.Empty
                Dim strm As System.IO.Stream = Nothing
                For intFileCount = 0 To request.Files.Count - 1
                    strFileName = request.Files(intFileCount).FileName
                    strm = request.Files(intFileCount).InputStream
                    ' Each file gets its own sequence query and insert, so files posted together
                    ' receive consecutive negative SeqNum values.
                    If SaveCorrespondenceAttachment(strm, strFileName, intTemplateID, strUpdateGUID) Then
                        intSuccessCount += 1
                    Else
                        intFailCount += 1
                    End If
                Next
                response.Add("Upload Complete<br />Success: " & intSuccessCount & "<br />Failed: " & intFailCount)
            Else
                response.Add("Permission denied!")
            End If
            ' As in the other action, a permission failure still returns Ok with a text message.
            Return Ok(response)
        End Function
#End Region

#Region "Functions"
        ''' <summary>
        ''' Saves an uploaded file to the selected record
        ''' </summary>
        ''' <param name="inStream"></param>
        ''' <param name="strFileName"></param>
        ''' <param name="intRecordTypeID"></param>
        ''' <param name="intRecordID"></param>
        ''' <param name="intAttActionCount"></param>
        ''' <param name="strUpdateGUID"></param>
        ''' <param name="intReqUserID"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function SaveAttachment(ByVal inStream As System.IO.Stream, ByVal strFileName As String, ByVal intRecordTypeID As Integer, ByVal intRecordID As Integer, ByVal intAttActionCount As Integer, ByVal strUpdateGUID As String, ByVal intReqUserID As Integer) As Boolean
            ' Turns to True only after the chosen insert has run and the command has been
            ' disposed; any exception on the way leaves the result False.
            Dim boolSuccess As Boolean = False
            Dim oCmd As Common.DbCommand
            Try
                Dim oSystemTools As New AlreRen.belroLor.Library.SystemTools
                oSystemTools.ConnectionString = strConnect
                ' Declared without a type, so it holds the stream's Length as an Object. That
                ' value is used as the upper bound of the buffer, as the Read count and as the
                ' FileSize parameter.
                Dim lngLength
                lngLength = inStream.Length
                ' The upper bound is Length - 1, so the array holds exactly Length bytes. A
                ' zero-length upload gives an empty array and a FileSize of 0.
                Dim outBuffer(lngLength - 1) As Byte
                Dim intFileNameLength As Integer = Len(strFileName)
                ' Keeps only the part after the last backslash, so browsers that send full client
                ' paths still store a bare name. "C:\docs\a.txt" has length 13 and its last
                ' backslash at 8, so Mid(…, 9, 5) gives "a.txt". A name with no backslash gets 0
                ' here and is kept whole.
                Dim intFileNameSpot As Integer = InStrRev(strFileName, "\")
                strFileName = Mid(strFileName, intFileNameSpot + 1, intFileNameLength - intFileNameSpot)
                ' The whole upload is read into memory in a single Read call, and the buffer is
                ' then bound as the FileObject varbinary parameter.
                inStream.Read(outBuffer, 0, lngLength)

                ' SiteID comes from the global settings, not from the request, so every row
                ' written by this controller carries the same site.
                Dim intSiteID As Integer = oGlobalSettings.SiteID
                Dim intSiteBit As Integer = 0
                Dim dsSeqData As New DataSet
                Dim intSeqNum As Integer = 0
                Dim strSQL As String = String.Empty
                Dim readerMaxSeqNum As SqlClient.SqlDataReader
                Dim boolUseTempTableSeqNum As Boolean = False

                ' Action uploads that carry a non-zero ActionCount use temp-table mode: the
                ' sequence number is scoped to that ActionCount, and the insert stores the form's
                ' ActionCount instead of asking SystemTools for a new one.
                If intRecordTypeID = 2 And intAttActionCount <> 0 Then boolUseTempTableSeqNum = True

                ' Builds the query that finds the current highest SeqNum for the target table.
                ' Types 3, 5, 6, 7 and 0 leave strSQL empty, so no lookup runs and intSeqNum stays
                ' 0.
                If boolUseTempTableSeqNum = False Then
                    Select Case intRecordTypeID
                        Case 3
                            'Documents
                        Case 5
                            'Knowledge Base
                        Case 6
                            'Releases
                        Case 7
                            'Ideas
                        Case 0
                            'Files
                            strSQL = ""
                        ' Types 1, 2, 4 and 8 number attachments within the UpdateGUID batch,
                        ' bound as a parameter.
                        Case 1
                            'Calls
                            strSQL = "SELECT MAX(SeqNum) AS MaxSeqNum FROM tbl_CallAuditAttach WHERE UpdateGUID = @UpdateGUID"
                        Case 2
                            'Actions
                            strSQL = "SELECT MAX(SeqNum) AS MaxSeqNum FROM tbl_ActionAuditAttach WHERE UpdateGUID = @UpdateGUID"
                        Case 4
                            'Problems
                            strSQL = "SELECT MAX(SeqNum) AS MaxSeqNum FROM tbl_ProblemAuditAttach WHERE UpdateGUID = @UpdateGUID"
                        Case 8
                            'Change Requests
                            strSQL = "SELECT MAX(SeqNum) AS MaxSeqNum FROM tbl_ChangeRequestAuditAttach WHERE UpdateGUID = @UpdateGUID"
                        ' Types 9 and 13 number attachments within the record itself by putting
                        ' intRecordID into the SQL text. The UpdateGUID parameter added below goes
                        ' unused for these queries.
                        Case 9
                            'Knowledge Base Articles
                            strSQL = "SELECT MAX(SeqNum) AS MaxSeqNum FROM tbl_kbarticlesattach WHERE ArticleID = " & intRecordID.ToString
                        Case 13
                            'Templates
                            strSQL = "SELECT MAX(SeqNum) AS MaxSeqNum FROM tbl_TemplateAttachments WHERE TemplateID = " & intRecordID.ToString & " AND TemplateTypeID = 13"
                    End Select
                Else
                    'Use Actions Temp Table SeqNum for ALL tables
                    strSQL = "SELECT MAX(SeqNum) AS MaxSeqNum FROM tbl_ActionAuditAttach WHERE UpdateGUID = @UpdateGUID AND ActionCount = " & intAttActionCount.ToString
                End If

                ' One SqlDatabase instance serves both the sequence lookup and the insert, so both
                ' use the same connection string.
                Dim dbDatabase As New SqlDatabase(strConnect)
                ' The UpdateGUID parameter is always supplied, with Nothing replaced by an empty
                ' string, so a query that refers to @UpdateGUID always has a value bound.
                If strSQL <> "" Then
                    Dim oSeqCmd As Common.DbCommand = dbDatabase.GetSqlStringCommand(strSQL)
                    dbDatabase.AddInParameter(oSeqCmd, "UpdateGUID", Data.SqlDbType.NVarChar, If(strUpdateGUID, String.Empty))
                    readerMaxSeqNum = dbDatabase.ExecuteReader(oSeqCmd)
                    ' MAX over no matching rows returns a single NULL row. In that case intSeqNum
                    ' stays 0 and the increment below makes it 1; an existing maximum of 3 gives
                    ' 4.
                    If readerMaxSeqNum.Read() Then
                        If Not IsDBNull(readerMaxSeqNum("MaxSeqNum")) Then intSeqNum = CInt(readerMaxSeqNum("MaxSeqNum"))
                    End If
                    ' The increment runs only when a lookup ran, so type 0 documents keep a SeqNum
                    ' of 0.
                    intSeqNum = intSeqNum + 1
                    readerMaxSeqNum.Close()
                End If
                readerMaxSeqNum = Nothing
                ' Turns the site number into a single bit for the SysReplication column. For
                ' example, SiteID 3 gives 2^3 = 8, and SiteID 0 gives 1.
                intSiteBit = CInt(2 ^ intSiteID)

                Dim strSQLFieldNames As String = String.Empty
                Dim strSQLParamNames As String = String.Empty
                Dim intTempRecordID As Integer = 0
                Dim intTempActionCount As Integer = 0

                ' In temp-table mode every upload goes to tbl_ActionAuditAttach with the caller's
                ' ActionCount, whatever record-type branch would otherwise apply.
                If boolUseTempTableSeqNum = True Then
                    'Actions are being used for everything so that the CloseCallAction embedded actions also work
                    intTempActionCount = intAttActionCount
                    strSQLFieldNames = "(TaskID, ActionCount, SeqNum, FileName, FileSize, FileObject, UpdateGUID, SiteID, SysReplication)"
                    strSQLParamNames = "(@TaskID, @ActionCount, @SeqNum, @FileName, @FileSize, @FileObject, @UpdateGUID, @SiteID, @SysReplication)"
                    strSQL = "Insert Into tbl_ActionAuditAttach " & strSQLFieldNames & " Values " & strSQLParamNames
                    oCmd = dbDatabase.GetSqlStringCommand(strSQL)
                    dbDatabase.AddInParameter(oCmd, "TaskID", Data.SqlDbType.Int, intRecordID)
                    dbDatabase.AddInParameter(oCmd, "ActionCount", Data.SqlDbType.Int, intTempActionCount)
                    dbDatabase.AddInParameter(oCmd, "SeqNum", Data.SqlDbType.Int, intSeqNum)
                    dbDatabase.AddInParameter(oCmd, "Filename", Data.SqlDbType.NVarChar, strFileName)
                    dbDatabase.AddInParameter(oCmd, "FileSize", Data.SqlDbType.Int, lngLength)
                    dbDatabase.AddInParameter(oCmd, "FileObject", Data.SqlDbType.VarBinary, outBuffer)
                    dbDatabase.AddInParameter(oCmd, "UpdateGUID", Data.SqlDbType.NVarChar, strUpdateGUID)
                    dbDatabase.AddInParameter(oCmd, "SiteID", Data.SqlDbType.Int, intSiteID)
                    dbDatabase.AddInParameter(oCmd, "SysReplication", Data.SqlDbType.Int, intSiteBit)
                    ' Only the insert for the chosen branch runs, and each branch creates its own
                    ' command in oCmd, which is disposed after the Select.
                    dbDatabase.ExecuteNonQuery(oCmd)
                Else
                    ' Types 3, 5, 6 and 7 have no insert, and neither does any type not listed
                    ' here. For those, oCmd is never assigned, so the Dispose call after the
                    ' Select throws, the Catch returns False and the file is counted as failed.
                    Select Case intRecordTypeID
                        Case 3
                            'Documents
                        Case 5
                            'Knowledge Base
                        Case 6
                            'Releases
                        Case 7
                            'Ideas
                        Case 0
                            'Files
                            'need our next auto number
                            intTempRecordID = oSystemTools.Get_NextDocumentID()
                            ' Type 0 creates a new document row whose DocumentID comes from
                            ' SystemTools.Get_NextDocumentID and whose ParentID is the posted
                            ' RecordID. TypeID, Version, PrimaryClassificationID and
                            ' PublishingStatus are fixed values, and the requesting user is
                            ' recorded as both creator and updater.
                            strSQLFieldNames = "(DocumentID, ParentID, SiteID, TypeID, Filename, FileSize, FileObject, DateEntered, LastUpdated, EnteredUserID, UpdatedUserID, Version, PrimaryClassificationID, PublishingStatus, SysReplication)"
                            strSQLParamNames = "(@DocumentID, @ParentID, @SiteID, @TypeID, @Filename, @FileSize, @FileObject, @DateEntered, @LastUpdated, @EnteredUserID, @UpdatedUserID, @Version, @PrimaryClassificationID, @PublishingStatus, @SysReplication)"
                            strSQL = "INSERT INTO tbl_Documents " & strSQLFieldNames & " VALUES " & strSQLParamNames
                            oCmd = dbDatabase.GetSqlStringCommand(strSQL)
                            dbDatabase.AddInParameter(oCmd, "DocumentID", Data.SqlDbType.Int, intTempRecordID)
                            dbDatabase.AddInParameter(oCmd, "ParentID", Data.SqlDbType.Int, intRecordID)
                            dbDatabase.AddInParameter(oCmd, "SiteID", Data.SqlDbType.Int, intSiteID)
                            dbDatabase.AddInParameter(oCmd, "TypeID", Data.SqlDbType.Int, 2)
                            dbDatabase.AddInParameter(oCmd, "Filename", Data.SqlDbType.NVarChar, strFileName)
                            dbDatabase.AddInParameter(oCmd, "FileSize", Data.SqlDbType.Int, lngLength)
                            dbDatabase.AddInParameter(oCmd, "FileObject", Data.SqlDbType.VarBinary, outBuffer)
                            dbDatabase.AddInParameter(oCmd, "DateEntered", Data.SqlDbType.DateTime, Now)
                            dbDatabase.AddInParameter(oCmd, "LastUpdated", Data.SqlDbType.DateTime, Now)
                            dbDatabase.AddInParameter(oCmd, "EnteredUserID", Data.SqlDbType.Int, intReqUserID)
                            dbDatabase.AddInParameter(oCmd, "UpdatedUserID", Data.SqlDbType.Int, intReqUserID)
                            dbDatabase.AddInParameter(oCmd, "Version", Data.SqlDbType.Int, 1)
                            dbDatabase.AddInParameter(oCmd, "PrimaryClassificationID", Data.SqlDbType.Int, 0)
                            dbDatabase.AddInParameter(oCmd, "PublishingStatus", Data.SqlDbType.Int, 1)
                            dbDatabase.AddInParameter(oCmd, "SysReplication", Data.SqlDbType.Int, intSiteBit)
                            dbDatabase.ExecuteNonQuery(oCmd)
                        Case 1
                            'Calls
                            intTempActionCount = oSystemTools.Get_TempAttachmentCount()
                            ' Calls, actions (outside temp-table mode), problems, change requests
                            ' and templates all take their ActionCount from
                            ' SystemTools.Get_TempAttachmentCount, fetched once for each file
                            ' saved.
                            strSQLFieldNames = "(CallID, ActionCount, SeqNum, FileName, FileSize, FileObject, UpdateGUID, SiteID, SysReplication)"
                            strSQLParamNames = "(@CallID, @ActionCount, @SeqNum, @FileName, @FileSize, @FileObject, @UpdateGUID, @SiteID, @SysReplication)"
                            strSQL = "Insert Into tbl_CallAuditAttach " & strSQLFieldNames & " Values " & strSQLParamNames
                            oCmd = dbDatabase.GetSqlStringCommand(strSQL)
                            dbDatabase.AddInParameter(oCmd, "CallID", Data.SqlDbType.Int, intRecordID)
                            dbDatabase.AddInParameter(oCmd, "ActionCount", Data.SqlDbType.Int, intTempActionCount)
                            dbDatabase.AddInParameter(oCmd, "SeqNum", Data.SqlDbType.Int, intSeqNum)
                            dbDatabase.AddInParameter(oCmd, "Filename", Data.SqlDbType.NVarChar, strFileName)
                            dbDatabase.AddInParameter(oCmd, "FileSize", Data.SqlDbType.Int, lngLength)
                            dbDatabase.AddInParameter(oCmd, "FileObject", Data.SqlDbType.VarBinary, outBuffer)
                            dbDatabase.AddInParameter(oCmd, "UpdateGUID", Data.SqlDbType.NVarChar, strUpdateGUID)
                            dbDatabase.AddInParameter(oCmd, "SiteID", Data.SqlDbType.Int, intSiteID)
                            dbDatabase.AddInParameter(oCmd, "SysReplication", Data.SqlDbType.Int, intSiteBit)
                            dbDatabase.ExecuteNonQuery(oCmd)
                        Case 2
                            'Actions
                            'need our next temp auto number - this isn't written directly so we need to do this 
                            intTempActionCount = oSystemTools.Get_TempAttachmentCount()
                            ' Matches the temp-table-mode insert into the same table, except that
                            ' ActionCount comes from Get_TempAttachmentCount rather than from the
                            ' form.
                            strSQLFieldNames = "(TaskID, ActionCount, SeqNum, FileName, FileSize, FileObject, UpdateGUID, SiteID, SysReplication)"
                            strSQLParamNames = "(@TaskID, @ActionCount, @SeqNum, @FileName, @FileSize, @FileObject, @UpdateGUID, @SiteID, @SysReplication)"
                            strSQL = "Insert Into tbl_ActionAuditAttach " & strSQLFieldNames & " Values " & strSQLParamNames
                            oCmd = dbDatabase.GetSqlStringCommand(strSQL)
                            dbDatabase.AddInParameter(oCmd, "TaskID", Data.SqlDbType.Int, intRecordID)
                            dbDatabase.AddInParameter(oCmd, "ActionCount", Data.SqlDbType.Int, intTempActionCount)
                            dbDatabase.AddInParameter(oCmd, "SeqNum", Data.SqlDbType.Int, intSeqNum)
                            dbDatabase.AddInParameter(oCmd, "Filename", Data.SqlDbType.NVarChar, strFileName)
                            dbDatabase.AddInParameter(oCmd, "FileSize", Data.SqlDbType.Int, lngLength)
                            dbDatabase.AddInParameter(oCmd, "FileObject", Data.SqlDbType.VarBinary, outBuffer)
                            dbDatabase.AddInParameter(oCmd, "UpdateGUID", Data.SqlDbType.NVarChar, strUpdateGUID)
                            dbDatabase.AddInParameter(oCmd, "SiteID", Data.SqlDbType.Int, intSiteID)
                            dbDatabase.AddInParameter(oCmd, "SysReplication", Data.SqlDbType.Int, intSiteBit)
                            dbDatabase.ExecuteNonQuery(oCmd)
                        Case 4
                            'Problems
                            'need our next temp auto number - this isn't written directly so we need to do this 
                            intTempActionCount = oSystemTools.Get_TempAttachmentCount()
                            strSQLFieldNames = "(ProblemID, ActionCount, SeqNum, FileName, FileSize, FileObject, UpdateGUID, SiteID, SysReplication)"
                            strSQLParamNames = "(@ProblemID, @ActionCount, @SeqNum, @FileName, @FileSize, @FileObject, @UpdateGUID, @SiteID, @SysReplication)"
                            strSQL = "Insert Into tbl_ProblemAuditAttach " & strSQLFieldNames & " Values " & strSQLParamNames
                            oCmd = dbDatabase.GetSqlStringCommand(strSQL)
                            dbDatabase.AddInParameter(oCmd, "ProblemID", Data.SqlDbType.Int, intRecordID)
                            dbDatabase.AddInParameter(oCmd, "ActionCount", Data.SqlDbType.Int, intTempActionCount)
                            dbDatabase.AddInParameter(oCmd, "SeqNum", Data.SqlDbType.Int, intSeqNum)
                            dbDatabase.AddInParameter(oCmd, "Filename", Data.SqlDbType.NVarChar, strFileName)
                            dbDatabase.AddInParameter(oCmd, "FileSize", Data.SqlDbType.Int, lngLength)
                            dbDatabase.AddInParameter(oCmd, "FileObject", Data.SqlDbType.VarBinary, outBuffer)
                            dbDatabase.AddInParameter(oCmd, "UpdateGUID", Data.SqlDbType.NVarChar, strUpdateGUID)
                            dbDatabase.AddInParameter(oCmd, "SiteID", Data.SqlDbType.Int, intSiteID)
                            dbDatabase.AddInParameter(oCmd, "SysReplication", Data.SqlDbType.Int, intSiteBit)
                            dbDatabase.ExecuteNonQuery(oCmd)
                        Case 8
                            'Change Request
                            'need our next temp auto number - this isn't written directly so we need to do this 
                            intTempActionCount = oSystemTools.Get_TempAttachmentCount()
                            strSQLFieldNames = "(ChangeRequestID, ActionCount, SeqNum, FileName, FileSize, FileObject, UpdateGUID, SiteID, SysReplication)"
                            strSQLParamNames = "(@ChangeRequestID, @ActionCount, @SeqNum, @FileName, @FileSize, @FileObject, @UpdateGUID, @SiteID, @SysReplication)"
                            strSQL = "Insert Into tbl_ChangeRequestAuditAttach " & strSQLFieldNames & " Values " & strSQLParamNames
                            oCmd = dbDatabase.GetSqlStringCommand(strSQL)
                            dbDatabase.AddInParameter(oCmd, "ChangeRequestID", Data.SqlDbType.Int, intRecordID)
                            dbDatabase.AddInParameter(oCmd, "ActionCount", Data.SqlDbType.Int, intTempActionCount)
                            dbDatabase.AddInParameter(oCmd, "SeqNum", Data.SqlDbType.Int, intSeqNum)
                            dbDatabase.AddInParameter(oCmd, "Filename", Data.SqlDbType.NVarChar, strFileName)
                            dbDatabase.AddInParameter(oCmd, "FileSize", Data.SqlDbType.Int, lngLength)
                            dbDatabase.AddInParameter(oCmd, "FileObject", Data.SqlDbType.VarBinary, outBuffer)
                            dbDatabase.AddInParameter(oCmd, "UpdateGUID", Data.SqlDbType.NVarChar, strUpdateGUID)
                            dbDatabase.AddInParameter(oCmd, "SiteID", Data.SqlDbType.Int, intSiteID)
                            dbDatabase.AddInParameter(oCmd, "SysReplication", Data.SqlDbType.Int, intSiteBit)
                            dbDatabase.ExecuteNonQuery(oCmd)
                        Case 9
                            'Knowledge Base Article
                            strSQLFieldNames = "(ArticleID, SeqNum, DateEntered, LastUpdated, FileName, FileSize, FileObject, SiteID, SysReplication)"
                            ' Knowledge base article rows carry no UpdateGUID or ActionCount,
                            ' which matches a sequence query scoped only by ArticleID.
                            strSQLParamNames = "(@ArticleID, @SeqNum, @DateEntered, @LastUpdated, @FileName, @FileSize, @FileObject, @SiteID, @SysReplication)"
                            strSQL = "Insert Into tbl_kbarticlesattach " & strSQLFieldNames & " Values " & strSQLParamNames
                            oCmd = dbDatabase.GetSqlStringCommand(strSQL)
                            dbDatabase.AddInParameter(oCmd, "ArticleID", Data.SqlDbType.Int, intRecordID)
                            dbDatabase.AddInParameter(oCmd, "SeqNum", Data.SqlDbType.Int, intSeqNum)
                            ' The timestamps are passed as formatted strings into DateTime
                            ' parameters, so their conversion to dates happens when the parameter
                            ' value is converted.
                            dbDatabase.AddInParameter(oCmd, "DateEntered", Data.SqlDbType.DateTime, Format(Now, "yyyy/MM/dd HH:mm:ss"))
                            dbDatabase.AddInParameter(oCmd, "LastUpdated", Data.SqlDbType.DateTime, Format(Now, "yyyy/MM/dd HH:mm:ss"))
                            dbDatabase.AddInParameter(oCmd, "Filename", Data.SqlDbType.NVarChar, strFileName)
                            dbDatabase.AddInParameter(oCmd, "FileSize", Data.SqlDbType.Int, lngLength)
                            dbDatabase.AddInParameter(oCmd, "FileObject", Data.SqlDbType.VarBinary, outBuffer)
                            dbDatabase.AddInParameter(oCmd, "SiteID", Data.SqlDbType.Int, intSiteID)
                            dbDatabase.AddInParameter(oCmd, "SysReplication", Data.SqlDbType.Int, intSiteBit)
                            dbDatabase.ExecuteNonQuery(oCmd)
                        Case 13
                            'Templates
                            intTempActionCount = oSystemTools.Get_TempAttachmentCount()
                            ' TemplateTypeID is bound from intRecordTypeID, which is always 13 in
                            ' this branch, matching the TemplateTypeID = 13 filter in the sequence
                            ' query.
                            strSQLFieldNames = "(TemplateID, TemplateTypeID, ActionCount, SeqNum, FileName, FileSize, FileObject, UpdateGUID, SiteID, SysReplication)"
                            strSQLParamNames = "(@TemplateID, @TemplateTypeID, @ActionCount, @SeqNum, @FileName, @FileSize, @FileObject, @UpdateGUID, @SiteID, @SysReplication)"
                            strSQL = "Insert Into tbl_TemplateAttachments " & strSQLFieldNames & " Values " & strSQLParamNames
                            oCmd = dbDatabase.GetSqlStringCommand(strSQL)
                            dbDatabase.AddInParameter(oCmd, "TemplateID", Data.SqlDbType.Int, intRecordID)
                            dbDatabase.AddInParameter(oCmd, "TemplateTypeID", Data.SqlDbType.Int, intRecordTypeID)
                            dbDatabase.AddInParameter(oCmd, "ActionCount", Data.SqlDbType.Int, intTempActionCount)
                            dbDatabase.AddInParameter(oCmd, "SeqNum", Data.SqlDbType.Int, intSeqNum)
                            dbDatabase.AddInParameter(oCmd, "Filename", Data.SqlDbType.NVarChar, strFileName)
                            dbDatabase.AddInParameter(oCmd, "FileSize", Data.SqlDbType.Int, lngLength)
                            dbDatabase.AddInParameter(oCmd, "FileObject", Data.SqlDbType.VarBinary, outBuffer)
                            dbDatabase.AddInParameter(oCmd, "UpdateGUID", Data.SqlDbType.NVarChar, strUpdateGUID)
                            dbDatabase.AddInParameter(oCmd, "SiteID", Data.SqlDbType.Int, intSiteID)
                            dbDatabase.AddInParameter(oCmd, "SysReplication", Data.SqlDbType.Int, intSiteBit)
                            dbDatabase.ExecuteNonQuery(oCmd)
                    End Select
                End If
                ' Reached only if a branch assigned oCmd. Setting boolSuccess after this line
                ' means a successful insert is reported only once the cleanup has also completed.
                oCmd.Dispose()
                oCmd = Nothing
                dbDatabase = Nothing
                boolSuccess = True
            Catch ex As Exception
                ' Any exception, whether from reading the stream, the lookup, SystemTools or the
                ' insert, is reported only as False; the caller gets no message.
                boolSuccess = False
            End Try
            Return boolSuccess
        End Function

        ''' <summary>
        ''' Saves a file to the TEMP table or directly to the template table depending on the template ID
        ''' </summary>
        ''' <param name="inStream"></param>
        ''' <param name="strFilename"></param>
        ''' <param name="intTemplateID"></param>
        ''' <param name="strUpdateGUID"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function SaveCorrespondenceAttachment(ByVal inStream As System.IO.Stream, ByVal strFilename As String, ByVal intTemplateID As Integer, ByVal strUpdateGUID As String) As Boolean
            ' Correspondence attachments use negative SeqNum values, built from the largest
            ' absolute value already stored for the same scope.
            Dim boolSuccess As Boolean = False
            Try
                Dim lngLength As Integer
                lngLength = inStream.Length
                ' Same buffer sizing and single Read as SaveAttachment, except that the length is
                ' held as an Integer here.
                Dim outBuffer(lngLength - 1) As Byte
                Dim intFileNameLength As Integer = Len(strFilename)
                Dim intFileNameSpot As Integer = InStrRev(strFilename, "\")
                strFilename = Mid(strFilename, intFileNameSpot + 1, intFileNameLength - intFileNameSpot)
                inStream.Read(outBuffer, 0, lngLength)

                ' The sequence scope depends on TemplateID: any other non-zero ID uses that
                ' template's rows for the GUID, -99 uses the -99 rows for the GUID, and 0 uses the
                ' temp table for the GUID. If TemplateID is 0 and the GUID is empty, no branch
                ' sets strSQL.
                Dim intSeqNum As Integer = 0
                Dim strSQL
                'Always use temp SeqNum RegTask use RegTask DB as we are always updating the reg db in Correspondence
                If intTemplateID <> -99 And intTemplateID <> 0 Then
                    ' TemplateTypeID is fixed at 4 in both this query and the matching insert, so
                    ' numbering only counts rows written by this method's template branch.
                    strSQL = "SELECT MAX(ABS(SeqNum)) AS MaxSeqNum FROM tbl_VCRMTemplateAttachments WHERE TemplateTypeID = 4 AND TemplateID = " & intTemplateID.ToString & " AND UpdateGUID = @UpdateGUID"
                ElseIf intTemplateID = -99 Then
                    strSQL = "SELECT MAX(ABS(SeqNum)) AS MaxSeqNum FROM tbl_VCRMTemplateAttachments WHERE TemplateTypeID = 4 AND TemplateID = -99 AND UpdateGUID = @UpdateGUID"
                ElseIf strUpdateGUID <> "" Then
                    ' This branch runs only for TemplateID 0, and the insert below then also
                    ' targets the temp table.
                    strSQL = "SELECT MAX(ABS(SeqNum)) AS MaxSeqNum FROM tbl_VCRMCorrespondenceAttachmentTemp WHERE UpdateGUID = @UpdateGUID"
                End If
                ' Unlike SaveAttachment, the lookup here always runs; there is no check for an
                ' empty query string before the command is built.
                Dim dbDatabase As New SqlDatabase(strConnect)
                Dim oSeqCmd As Common.DbCommand = dbDatabase.GetSqlStringCommand(strSQL)
                dbDatabase.AddInParameter(oSeqCmd, "UpdateGUID", Data.SqlDbType.NVarChar, If(strUpdateGUID, String.Empty))
                Dim readerMaxSeqNum As SqlClient.SqlDataReader = dbDatabase.ExecuteReader(oSeqCmd)
                ' MAX(ABS(SeqNum)) compares stored values by their size, ignoring sign. If nothing
                ' matches, the NULL leaves intSeqNum at 0.
                If readerMaxSeqNum.Read() Then
                    If Not IsDBNull(readerMaxSeqNum("MaxSeqNum")) Then intSeqNum = CInt(readerMaxSeqNum("MaxSeqNum"))
                End If
                ' Adds one to the largest magnitude found and makes it negative. A stored minimum
                ' of -2 reads back as 2 and yields -3; an empty scope yields -1.
                intSeqNum = (intSeqNum + 1) * -1
                readerMaxSeqNum.Close()
                readerMaxSeqNum = Nothing

                Dim strSQLFieldNames As String = String.Empty
                Dim strSQLParamNames As String = String.Empty
                Dim oCmd As Common.DbCommand
                ' Any non-zero TemplateID, including -99, inserts into the template table with
                ' TemplateTypeID 4; only 0 writes to the correspondence temp table.
                If intTemplateID <> 0 Then
                    strSQLFieldNames = "(TemplateID, TemplateTypeID, SeqNum, Filename, FileSize, FileObject, UpdateGUID, DateEntered)"
                    strSQLParamNames = "(@TemplateID, @TemplateTypeID, @SeqNum, @Filename, @FileSize, @FileObject, @UpdateGUID, @DateEntered)"
                    strSQL = "INSERT INTO tbl_VCRMTemplateAttachments " & strSQLFieldNames & " Values " & strSQLParamNames
                    oCmd = dbDatabase.GetSqlStringCommand(strSQL)
                    dbDatabase.AddInParameter(oCmd, "TemplateID", Data.SqlDbType.Int, intTemplateID)
                    dbDatabase.AddInParameter(oCmd, "TemplateTypeID", Data.SqlDbType.Int, 4)
                    dbDatabase.AddInParameter(oCmd, "SeqNum", Data.SqlDbType.Int, intSeqNum)
                    dbDatabase.AddInParameter(oCmd, "Filename", Data.SqlDbType.NVarChar, strFilename)
                    dbDatabase.AddInParameter(oCmd, "FileSize", Data.SqlDbType.Int, lngLength)
                    dbDatabase.AddInParameter(oCmd, "FileObject", Data.SqlDbType.VarBinary, outBuffer)
                    dbDatabase.AddInParameter(oCmd, "UpdateGUID", Data.SqlDbType.NVarChar, strUpdateGUID)
                    dbDatabase.AddInParameter(oCmd, "DateEntered", Data.SqlDbType.DateTime, Format(Now, "yyyy-MM-dd HH:mm:ss"))
                Else
                    ' Temp rows are tied to their batch only through UpdateGUID, since no template
                    ' ID is stored.
                    strSQLFieldNames = "(SeqNum, Filename, FileSize, FileObject, UpdateGUID, DateEntered)"
                    strSQLParamNames = "(@SeqNum, @Filename, @FileSize, @FileObject, @UpdateGUID, @DateEntered)"
                    strSQL = "INSERT INTO tbl_VCRMCorrespondenceAttachmentTemp " & strSQLFieldNames & " Values " & strSQLParamNames
                    oCmd = dbDatabase.GetSqlStringCommand(strSQL)
                    dbDatabase.AddInParameter(oCmd, "SeqNum", Data.SqlDbType.Int, intSeqNum)
                    dbDatabase.AddInParameter(oCmd, "Filename", Data.SqlDbType.NVarChar, strFilename)
                    dbDatabase.AddInParameter(oCmd, "FileSize", Data.SqlDbType.Int, lngLength)
                    dbDatabase.AddInParameter(oCmd, "FileObject", Data.SqlDbType.VarBinary, outBuffer)
                    dbDatabase.AddInParameter(oCmd, "UpdateGUID", Data.SqlDbType.NVarChar, strUpdateGUID)
                    dbDatabase.AddInParameter(oCmd, "DateEntered", Data.SqlDbType.DateTime, Format(Now, "yyyy-MM-dd HH:mm:ss"))
                End If
                ' A single insert runs for whichever table was chosen, and True is set only after
                ' it succeeds.
                dbDatabase.ExecuteNonQuery(oCmd)
                boolSuccess = True
            Catch ex As Exception
                ' Any failure, including one from the sequence lookup, is returned only as False
                ' and counted by CorrespondenceFileUploadService.
                boolSuccess = False
            End Try
            Return boolSuccess
        End Function
#End Region

    End Class
End Namespace
