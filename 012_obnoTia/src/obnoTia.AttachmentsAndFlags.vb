' Database and text helpers for an outbound mail service: tag substitution in message text from an
' audit-log row, listing attachments and extracting them to disk, writing fax text to a file,
' getting a GUID, setting call, task and send-mail flags, loading watcher actions into a lookup
' table, stamping service heartbeat times and appending an HTML footer. Every method builds its
' own SqlDatabase from the shared strConnect, runs one statement and catches its own exceptions,
' writing them to strDebugLogFileName and returning an empty or False result instead of throwing.
' Record-type methods pick one of four parallel table families (Call, Action, Problem,
' ChangeRequest). Most of them write the statement into the shared strSQL field, so only one
' statement should be built at a time.
Imports AlreRen.belroLor
Imports System.ServiceProcess
Imports System.IO
Imports System.Net.Mail
Imports System.Text
Imports Microsoft.VisualBasic
Imports System.Configuration.Install.Installer
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Partial Public Class obnoTia

    Inherits System.ServiceProcess.ServiceBase

    'Environment Variables

#Region "Code"

    ''' <summary>
    ''' Fills tags in strText from row intIndex of the AuditLog table held in objDataSet and returns
    ''' the result. Matching ignores case, so "[callid]" is replaced like "[CALLID]". For example,
    ''' "Ref [CALLID]: [Subject]" with CallID 42 and Subject "Printer" becomes "Ref 42: Printer". A
    ''' DBNull column becomes an empty string through ToString.
    ''' </summary>
    Public Function ReplaceAuditTags(ByVal strText As String, ByVal intIndex As Integer, ByVal intRecordTypeID As Integer) As String
        '########################################################################################################
        'Procedure   : Replace Audit Tags
        'Purpose     : Method to replace tagnames with values from the audit log and return updated text
        '########################################################################################################
        Try

            ' Only the ID tag for the given record type is replaced, so a [TASKID] tag left in a
            ' call template stays in the text unchanged.
            Select Case intRecordTypeID
                Case RecordType.Call  'Calls
                    'Replace tag names with data values from the audit log
                    strText = Replace(strText, "[CALLID]", objDataSet.Tables("AuditLog").Rows(intIndex).Item("CallID").ToString, , , CompareMethod.Text)
                Case RecordType.Task  'Actions
                    'Replace tag names with data values from the audit log
                    strText = Replace(strText, "[TASKID]", objDataSet.Tables("AuditLog").Rows(intIndex).Item("TaskID").ToString, , , CompareMethod.Text)
                Case RecordType.Problem   'Problems
                    'Replace tag names with data values from the audit log
                    strText = Replace(strText, "[PROBLEMID]", objDataSet.Tables("AuditLog").Rows(intIndex).Item("ProblemID").ToString, , , CompareMethod.Text)
                Case RecordType.ChangeRequest   'Change Requests
                    'Replace tag names with data values from the audit log
                    strText = Replace(strText, "[CHANGEREQUESTID]", objDataSet.Tables("AuditLog").Rows(intIndex).Item("ChangeRequestID").ToString, , , CompareMethod.Text)
            End Select
            'Replace tag names with data values from the audit log
            strText = Replace(strText, "[SUBJECT]", objDataSet.Tables("AuditLog").Rows(intIndex).Item("Subject").ToString, , , CompareMethod.Text)
            ' [ACTION] is filled from the Description column and [DETAILS] from Notes, so the tag
            ' names do not match the column names.
            strText = Replace(strText, "[ACTION]", objDataSet.Tables("AuditLog").Rows(intIndex).Item("Description").ToString, , , CompareMethod.Text)
            strText = Replace(strText, "[DETAILS]", objDataSet.Tables("AuditLog").Rows(intIndex).Item("Notes").ToString, , , CompareMethod.Text)
        Catch ex As Exception
            ' strText is reassigned after each Replace, so if a later step fails, for example
            ' because intIndex is past the last row, the tags already replaced stay replaced in
            ' the returned text.
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to replace Audit Tags: " & ex.Source & " - " & ex.Message)
        End Try

        ' The text is returned on both the success path and the failure path, so callers always
        ' get a string back, even if it is only partly filled.
        Return strText

    End Function

    ''' <summary>
    ''' Lists the SeqNum of each attachment stored against one audit entry (ActionCount) in the
    ''' attachment table for the record type. Each SeqNum, paired with the same ActionCount and
    ''' record type, is the key that GetAttachmentFromDB takes to extract that file.
    ''' </summary>
    Public Function GetAttachmentDetails(ByVal intActionCount As Integer, ByVal intRecordTypeID As Integer) As System.Data.DataSet


        ' A new DataSet starts with no tables, so if the query fails the caller gets a DataSet
        ' without an "Attachments" table rather than Nothing.
        Dim dsDetails As New DataSet

        'Build SQL Statement
        Select Case intRecordTypeID

            ' The record type picks the table name. The parameterised ActionCount is the only
            ' value that varies at run time.
            Case RecordType.Call   'Call
                strSQL = "SELECT SeqNum FROM tbl_CallAuditAttach WHERE ActionCount = @ActionCount"
            Case RecordType.Task   'Action
                strSQL = "SELECT SeqNum FROM tbl_ActionAuditAttach WHERE ActionCount = @ActionCount"
            Case RecordType.Problem   'Problem
                strSQL = "SELECT SeqNum FROM tbl_ProblemAuditAttach WHERE ActionCount = @ActionCount"
            Case RecordType.ChangeRequest   'Change Request
                strSQL = "SELECT SeqNum FROM tbl_ChangeRequestAuditAttach WHERE ActionCount = @ActionCount"

        End Select

        Try

            'Connect to the database
            Dim data As New SqlDatabase(strConnect)

            'Retrieve Action Attachments
            Dim cmd As System.Data.Common.DbCommand = data.GetSqlStringCommand(strSQL)
            data.AddInParameter(cmd, "@ActionCount", DbType.Int32, intActionCount)
            dsDetails = data.ExecuteDataSet(cmd)
            ' The first result table is renamed so that callers can find it by the name
            ' "Attachments" rather than by its index.
            dsDetails.Tables(0).TableName = "Attachments"

            'Destroy database object
            data = Nothing

        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to load Attachment DataSet: " & ex.Source & " - " & ex.Message)
        End Try

        ' On success the DataSet holds one "Attachments" table, with one row per stored file. The
        ' table is empty, but still present, when the entry has no attachments.
        Return dsDetails

    End Function

    ''' <summary>
    ''' Reads one attachment (ActionCount plus SeqNum) from the record type's attachment table and
    ''' writes its bytes to a file in strTempAttachFolder. It returns the stored original name in
    ''' strFileName and the full path of the written file in strSafeFileName. Both are reset to ""
    ''' at the start and again on any failure, so an empty strSafeFileName means no file was
    ''' produced.
    ''' </summary>
    Public Sub GetAttachmentFromDB(ByVal strTempAttachFolder As String, ByVal intActionCount As Integer, ByVal intRecordTypeID As Integer, ByVal intSeqNum As Integer, ByRef strSafeFileName As String, ByRef strFileName As String)
        '#################################################################################################################
        'Procedure   : Get Attachment From DB
        'Purpose     : Method to retrieve file from the database and copy to disk
        '#################################################################################################################
        Dim strFileExt As String = ""
        Dim BinaryWriter As BinaryWriter
        Dim FileStreamObject As FileStream
        Dim drAttachment As SqlClient.SqlDataReader = Nothing
        ' The ByRef outputs are cleared first, so a query that returns no row also leaves both
        ' empty.
        strFileName = ""
        strSafeFileName = ""

        'Build SQL Statement
        Select Case intRecordTypeID

            Case RecordType.Call   'Call
                strSQL = "Select FileName, FileObject From tbl_CallAuditAttach Where ActionCount=@ActionCount AND SeqNum=@SeqNum"
            Case RecordType.Task   'Action
                strSQL = "Select FileName, FileObject From tbl_ActionAuditAttach Where ActionCount=@ActionCount AND SeqNum=@SeqNum"
            Case RecordType.Problem   'Problem
                strSQL = "Select FileName, FileObject From tbl_ProblemAuditAttach Where ActionCount=@ActionCount AND SeqNum=@SeqNum"
            Case RecordType.ChangeRequest   'Change Request
                strSQL = "Select FileName, FileObject From tbl_ChangeRequestAuditAttach Where ActionCount=@ActionCount AND SeqNum=@SeqNum"

        End Select

        Try

            'Connect to the database
            Dim data As New SqlDatabase(strConnect)

            'Retrieve Action Attachments
            Dim cmd As System.Data.Common.DbCommand = data.GetSqlStringCommand(strSQL)
            data.AddInParameter(cmd, "@ActionCount", DbType.Int32, intActionCount)
            data.AddInParameter(cmd, "@SeqNum", DbType.Int32, intSeqNum)
            drAttachment = data.ExecuteReader(cmd)
            ' The key pair is expected to match a single row. If it matched more than one, each
            ' row would overwrite the same file name and the last row would win.
            Do While drAttachment.Read()

                strFileName = drAttachment.GetString(0)

                'Get correct extension to use when storing to disk
                strFileExt = ".tmp"

                ' The disk name never uses the stored file name, only the two keys with a fixed
                ' .tmp extension. For example, ActionCount 120 and SeqNum 3 in "C:\Temp" give
                ' "C:\Temp\HD_120_3.tmp". The original name still comes back separately through
                ' strFileName.
                strSafeFileName = "HD_" & intActionCount.ToString & "_" & intSeqNum.ToString & strFileExt

                'Full File Path
                strSafeFileName = strTempAttachFolder & "\" & strSafeFileName

                'Setup stream object and binary writer to saving to disk objects
                FileStreamObject = New FileStream(strSafeFileName, FileMode.Create, FileAccess.Write)
                BinaryWriter = New BinaryWriter(FileStreamObject)

                'Perform operation
                Dim lngReadCount As Long
                Dim bytArray() As Byte
                ' GetBytes with a Nothing buffer returns the total length of the binary column,
                ' which sizes the array before the real read that follows.
                lngReadCount = drAttachment.GetBytes(drAttachment.GetOrdinal("FileObject"), 0, Nothing, 0, 0)  'Get length of file to be read
                ReDim bytArray(lngReadCount)
                drAttachment.GetBytes(drAttachment.GetOrdinal("FileObject"), 0, bytArray, 0, lngReadCount)  'Read file
                ' Only lngReadCount bytes are written, so the file length matches the stored
                ' object length.
                BinaryWriter.Write(bytArray, 0, lngReadCount)  'Write the file to disk
                BinaryWriter.Flush()
                BinaryWriter.Close()
                FileStreamObject.Close()

            Loop

            'Destroy Data Reader
            drAttachment.Close()
            drAttachment = Nothing

            'Destroy database object
            data = Nothing
        Catch ex As Exception

            ' Clearing both outputs here is how callers tell a failed extraction apart from a
            ' success. A partly written file may still remain on disk.
            strFileName = ""
            strSafeFileName = ""
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to retrieve attachment from database: " & ex.Source & " - " & ex.Message)
        Finally
            ' Closing again in Finally covers the path where an exception was raised after the
            ' objects were opened. On the normal path the reader is already Nothing, and a second
            ' Close on these stream types does no harm.
            If BinaryWriter IsNot Nothing Then BinaryWriter.Close()
            If FileStreamObject IsNot Nothing Then FileStreamObject.Close()
            If drAttachment IsNot Nothing Then drAttachment.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Writes fax body text to strTempFaxFolder as HD_&lt;ActionCount&gt;_&lt;SeqNum&gt;.htm and
    ''' returns the full path in strSafeFileName, or "" on failure.
    ''' </summary>
    Public Sub FaxToFile(ByVal strFileText As String, ByVal strTempFaxFolder As String, ByVal intActionCount As Integer, ByVal intSeqNum As Integer, ByRef strSafeFileName As String)
        '#################################################################################################################
        'Procedure   : Write Fax to Disk
        'Purpose     : Method to write the fax text to disk
        '#################################################################################################################
        Dim strFileExt As String = ""
        strSafeFileName = ""
        Try

            '04022013 - Use HTML Extension The fax received by Form Mail is no longer sending the extension of BIN on the end of the filename
            'Get correct extension to use when storing to disk
            strFileExt = ".htm"
            ' This uses the same naming scheme as the extracted attachments but a different
            ' extension. For example, ActionCount 120 and SeqNum 3 give HD_120_3.htm, which sits
            ' next to HD_120_3.tmp without clashing.
            strSafeFileName = "HD_" & intActionCount.ToString & "_" & intSeqNum.ToString & strFileExt

            'Full File Path
            strSafeFileName = strTempFaxFolder & "\" & strSafeFileName
            ' Passing False for append makes StreamWriter overwrite any existing file with the
            ' same name rather than add to it.
            Using oStreamWriter As New StreamWriter(strSafeFileName, False)
                oStreamWriter.Write(strFileText)
                oStreamWriter.Close()
            End Using

        Catch ex As Exception
            strSafeFileName = ""
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> FaxToFile Failed: " & ex.Source & " - " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Asks the database for a new GUID through the stored procedure sp_guidgen1 and returns it as
    ''' a string. It returns String.Empty if the call or the conversion fails.
    ''' </summary>
    Public Function GUIDGen() As String
        '########################################################################################################
        'Procedure   : Generate GUID
        'Purpose     : Method to generate globally unique identifier
        '########################################################################################################
        Dim strReturn As String = String.Empty
        Dim lngRecAffected As Integer = 0

        Try

            Dim data As New SqlDatabase(strConnect)

            Dim cmd As System.Data.Common.DbCommand = data.GetStoredProcCommand("sp_guidgen1")
            ' The procedure's result comes back through the output parameter "myid", declared as a
            ' 16-byte uniqueidentifier, rather than through a result set.
            data.AddOutParameter(cmd, "myid", SqlDbType.UniqueIdentifier, 16)

            lngRecAffected = data.ExecuteNonQuery(cmd)

            ' The output value is only available after ExecuteNonQuery has run. CType to Guid
            ' raises an exception if the procedure leaves the value NULL, and that exception is
            ' handled by the Catch below.
            Dim myGuid As Guid = CType(data.GetParameterValue(cmd, "myid"), Guid)
            strReturn = myGuid.ToString

            cmd.Dispose()
            cmd = Nothing
            data = Nothing

        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to generate GUID: " & ex.Source & " - " & ex.Message)
        End Try

        Return strReturn

    End Function

    ''' <summary>
    ''' Marks a call's due-date notification (intFlagID 1) or estimated-solution-date notification
    ''' (intFlagID 2) as sent. It also stamps SysReplication with this site's value.
    ''' </summary>
    Public Function UpdateCallFlag(ByVal intCallID As Integer, ByVal intFlagID As Integer) As Boolean
        '########################################################################################################
        'Procedure   : Update Call Flag
        'Purpose     : Method to update date escalation flag in tbl_Calls
        '########################################################################################################
        Dim lngRecAffected As Integer = 0
        Dim blnSuccess As Boolean = False
        Dim strFlagName As String = String.Empty

        Dim intSiteVal As Integer = 0
        ' The site value is 2 raised to intSiteID, so each site ID maps to a single bit. For
        ' example, intSiteID 3 gives 8. Math.Pow returns a Double, which is converted into the
        ' Integer here.
        intSiteVal = Math.Pow(2, intSiteID)

        strSQL = ""
        ' Any other flag ID leaves strSQL empty. The method then skips the database and returns
        ' False.
        Select Case intFlagID
            Case 1   'Due Date
                strSQL = "UPDATE tbl_Calls SET DueDateNotification = 1, SysReplication = @SysReplication WHERE CallID=@CallID"
                strFlagName = "Due Date"
            Case 2   'Estimated Solution Date
                strSQL = "UPDATE tbl_Calls SET EstSolDateNotification = 1, SysReplication = @SysReplication WHERE CallID=@CallID"
                strFlagName = "Estimated Solution Date"
        End Select

        ' strSQL is reset to "" just above, so this test reflects only this call's Select and not
        ' a statement left over from another method.
        If strSQL <> "" Then

            Try

                'Connect to the database
                Dim data As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

                Dim cmd As System.Data.Common.DbCommand = data.GetSqlStringCommand(strSQL)
                data.AddInParameter(cmd, "@SysReplication", DbType.Int32, intSiteVal)
                data.AddInParameter(cmd, "@CallID", DbType.Int32, intCallID)
                lngRecAffected = data.ExecuteNonQuery(cmd)
                data = Nothing
                ' Success means the UPDATE ran without an exception. It is still True when no row
                ' matched intCallID, unlike UpdateSendMailFlag, which requires a changed row.
                blnSuccess = True

            Catch ex As Exception
                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to update " & strFlagName & " flag for " & oGlobalSettings.SysLabels("SysLabel2") & " " & intCallID.ToString & ": " & ex.Source & " - " & ex.Message)
            End Try
        End If

        Return blnSuccess

    End Function

    ''' <summary>
    ''' Sets the trigger column for one escalation level on a call's row in tbl_CallEscalations and
    ''' stamps SysReplication with this site's bit value.
    ''' </summary>
    Public Function UpdateCallEscalationStatus(ByVal intCallID As Integer, ByVal intEscalationLevel As Integer) As Boolean
        '########################################################################################################
        'Procedure   : Update Call Escalation Status
        'Purpose     : Method to update records in the tbl_CallEscalations table
        '########################################################################################################
        Dim lngRecAffected As Integer = 0
        Dim blnSuccess As Boolean = False

        Dim intSiteVal As Integer = 0
        intSiteVal = Math.Pow(2, intSiteID)

        ' The column name is built from the level. For example, level 2 gives "SET Trigger2 = 1".
        ' A level with no matching column fails in the database, is logged, and makes the method
        ' return False.
        strSQL = "UPDATE tbl_CallEscalations SET Trigger" & intEscalationLevel.ToString & " = 1, SysReplication = @SysReplication WHERE CallID=@CallID"

        Try

            'Connect to the database
            Dim data As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

            Dim cmd As System.Data.Common.DbCommand = data.GetSqlStringCommand(strSQL)
            data.AddInParameter(cmd, "@SysReplication", DbType.Int32, intSiteVal)
            data.AddInParameter(cmd, "@CallID", DbType.Int32, intCallID)
            lngRecAffected = data.ExecuteNonQuery(cmd)
            data = Nothing
            ' As with UpdateCallFlag, True only means the statement executed. A CallID with no
            ' escalation row still returns True.
            blnSuccess = True

        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to update Escalation Status (level " & intEscalationLevel.ToString & ") for " & oGlobalSettings.SysLabels("SysLabel2") & " " & intCallID.ToString & ": " & ex.Source & " - " & ex.Message)
        End Try

        Return blnSuccess

    End Function

    ''' <summary>
    ''' Does the same job as UpdateCallEscalationStatus, but for tasks. It works on
    ''' tbl_ActionEscalations, keyed by TaskID, and its columns are named TriggerStatus&lt;level&gt;
    ''' rather than Trigger&lt;level&gt;.
    ''' </summary>
    Public Function UpdateTaskEscalationStatus(ByVal intTaskID As Integer, ByVal intEscalationLevel As Integer) As Boolean
        '########################################################################################################
        'Procedure   : Update Task Escalation Status
        'Purpose     : Method to update records in the tbl_ActionEscalations table
        '########################################################################################################
        Dim lngRecAffected As Integer = 0
        Dim blnSuccess As Boolean = False

        Dim intSiteVal As Integer = 0
        intSiteVal = Math.Pow(2, intSiteID)

        ' For example, level 1 updates TriggerStatus1 for the row whose TaskID matches.
        strSQL = "UPDATE tbl_ActionEscalations SET TriggerStatus" & intEscalationLevel.ToString & " = 1, SysReplication = @SysReplication WHERE TaskID=@TaskID"

        Try

            'Connect to the database
            Dim data As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

            Dim cmd As System.Data.Common.DbCommand = data.GetSqlStringCommand(strSQL)
            data.AddInParameter(cmd, "@SysReplication", DbType.Int32, intSiteVal)
            data.AddInParameter(cmd, "@TaskID", DbType.Int32, intTaskID)
            lngRecAffected = data.ExecuteNonQuery(cmd)
            data = Nothing
            blnSuccess = True

        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to update Action Escalation Status (level " & intEscalationLevel.ToString & ") for Task " & intTaskID.ToString & ": " & ex.Source & " - " & ex.Message)
        End Try

        Return blnSuccess

    End Function

    ''' <summary>
    ''' Clears SendMail on one audit row (ActionCount) in the record type's audit table. It returns
    ''' True only when at least one row actually changed.
    ''' </summary>
    Public Function UpdateSendMailFlag(ByVal intActionCount As Integer, ByVal intRecordTypeID As Integer) As Boolean
        '########################################################################################################
        'Procedure   : Update Send Mail Flag
        'Purpose     : Method to update the send mail flag in the audit table
        '########################################################################################################
        Dim lngRecAffected As Integer = 0
        Dim blnSuccess As Boolean = False

        Select Case intRecordTypeID
            Case RecordType.Call   'Calls
                strSQL = "UPDATE tbl_CallAudit SET SendMail = 0 WHERE ActionCount=@ActionCount"
            Case RecordType.Task   'Actions
                strSQL = "UPDATE tbl_ActionAudit SET SendMail = 0 WHERE ActionCount=@ActionCount"
            Case RecordType.Problem   'Problems
                strSQL = "UPDATE tbl_ProblemAudit SET SendMail = 0 WHERE ActionCount=@ActionCount"
            Case RecordType.ChangeRequest   'Change Requests
                strSQL = "UPDATE tbl_ChangeRequestAudit SET SendMail = 0 WHERE ActionCount=@ActionCount"
        End Select

        Try

            'Connect to the database
            Dim data As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

            'Execute Code
            Dim cmd As System.Data.Common.DbCommand = data.GetSqlStringCommand(strSQL)
            data.AddInParameter(cmd, "@ActionCount", DbType.Int32, intActionCount)
            lngRecAffected = data.ExecuteNonQuery(cmd)
            data = Nothing

        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to set Send Mail flag for audit log item: " & ex.Source & " - " & ex.Message)
        End Try

        ' lngRecAffected stays 0 when the statement fails or matches no row, so both cases return
        ' False.
        If lngRecAffected > 0 Then
            'Sucessful
            blnSuccess = True
        End If

        Return blnSuccess

    End Function

    ''' <summary>
    ''' Reads ActionID and Watchers pairs from tbl_SystemActions into hshWatcherActions. It returns
    ''' True only if the whole read completes.
    ''' </summary>
    Public Function Load_WatcherActions() As Boolean
        '########################################################################################################
        'Procedure   : Load the Watcher Actions Hash Table
        'Purpose     : Routine to load the Watcher Actions hash table from the System Actions table
        '########################################################################################################
        Dim blnSuccess As Boolean
        blnSuccess = False

        'Build SQL Statement
        strSQL = "SELECT ActionID, Watchers FROM tbl_SystemActions ORDER BY ActionID"
        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Loading Watcher Actions")
        Dim drActions As SqlClient.SqlDataReader = Nothing

        Try

            'Connect to the database
            Dim data As New SqlDatabase(strConnect)

            'Retrieve Watcher Actions
            drActions = data.ExecuteReader(CommandType.Text, strSQL)
            ' Rows are added to the existing table without clearing it first, so this is meant to
            ' run once against an empty table. Entries added before a failure stay in place.
            Do While drActions.Read()

                'use the accessors to retrieve the column data...
                If Not IsDBNull(drActions("ActionID")) AndAlso Not IsDBNull(drActions("Watchers")) Then
                    ' Rows with NULL in either column are skipped. ActionID is stored upper-cased,
                    ' so lookups must use upper-case keys.
                    hshWatcherActions.Add(UCase(drActions("ActionID")), drActions("Watchers"))
                End If

            Loop

            'Destroy Data Reader
            drActions.Close()
            drActions = Nothing

            'Destroy database object
            data = Nothing

            blnSuccess = True

        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to load Watcher Actions Hash Table: " & ex.Source & " - " & ex.Message)
        Finally
            ' On the normal path drActions is already Nothing here. This Close only matters when
            ' an exception left the reader open.
            If drActions IsNot Nothing Then drActions.Close()
        End Try

        Return blnSuccess

    End Function

    ''' <summary>
    ''' Writes the current time into this service's column of the single tbl_ServiceState row (RecID
    ''' 1). It returns the number of rows updated, which is 0 for an unknown ID or a failure.
    ''' </summary>
    Public Function UpdateDTStamp(ByVal intServiceID As Integer) As Integer
        '########################################################################################################
        'Procedure   : Update Date / Time Stamp
        'Purpose     : Routine to update the current date / time stamp in the database
        '########################################################################################################

        Dim strSQL As String = String.Empty
        Dim lngResult As Integer = 0

        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> About To update Date / Time Stamp For Service ID: " & intServiceID.ToString)
        lngResult = 0

        Try

            'Build SQL Statement
            Select Case intServiceID
                Case 1   'Mail In
                    ' Service IDs 1 to 4 each map to their own column. Any other ID leaves the
                    ' local strSQL empty, so no database call is made.
                    strSQL = "UPDATE tbl_ServiceState SET DalvaRia = @StampDate WHERE RecID = 1"
                Case 2   'Mail Out
                    strSQL = "UPDATE tbl_ServiceState SET ObnoTia = @StampDate WHERE RecID = 1"
                Case 3   'Scheduler
                    strSQL = "UPDATE tbl_ServiceState SET BelroLorScheduler = @StampDate WHERE RecID = 1"
                Case 4   'Replication
                    strSQL = "UPDATE tbl_ServiceState SET BelroLorReplication = @StampDate WHERE RecID = 1"
            End Select

            ' This method declares its own local strSQL, so it neither reads nor overwrites the
            ' shared field used by the other methods.
            If strSQL <> "" Then

                'Connect to the database
                Dim data As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

                'Execute Code
                Dim cmd As System.Data.Common.DbCommand = data.GetSqlStringCommand(strSQL)
                ' The timestamp is sent as a string produced by DBTools.DBDateWriteFormat, not as
                ' a date parameter, so the stored value's format depends on that helper.
                data.AddInParameter(cmd, "@StampDate", DbType.String, DBTools.DBDateWriteFormat(Now()))
                lngResult = data.ExecuteNonQuery(cmd)
                data = Nothing
                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Date/Time Stamp Updated")

            End If

        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to update Service Date/Time Stamp")
        End Try

        ' A normal result is 1, meaning the single RecID 1 row was updated. A result of 0 means no
        ' stamp was written.
        Return lngResult
    End Function

    ''' <summary>
    ''' When blnBranding is True, appends a fixed HTML footer to strMailBody and returns the new
    ''' body. Otherwise it returns the body unchanged.
    ''' </summary>
    Public Function Branding(ByVal strMailBody As String, ByVal blnBranding As Boolean) As String
        '##########################################################################################
        'Procedure   : Branding
        'Purpose     : Function to append branding footer
        '##########################################################################################

        Try

            'Check that we are applying branding to outbound emails
            If blnBranding = True Then
                Dim strFooterText As String = ""
                'Create Footer Text
                strFooterText = "<HR style=`COLOR: rgb(66,66,66)` SIZE=1><span style=`FONT-SIZE: 7pt; COLOR: rgb(66,66,66); FONT-FAMILY: Verdana, Arial`><br>This mail was sent by belroLor (Browser-based Help Desk / Service Request Software System):<br><br>belroLor provides a flexible and scalable solution for managing help desk and service request processes and providing cost effective solutions to end users and customers. Although a browser-based application, belroLor does not look like a traditional Webpage. Instead, it has been designed to work as a desktop application, providing the benefits of an intuitive interface with the latest advancements in browser technology.<br><br>belroLor Key Features: Thin Client Technology (100% Web-based); Searchable Knowledge Database; Full Management Assign Capabilities; File Attachments; Report Writing; Fast Call Logging; Easy Call Re-Assignment to an Individual or SkillGroup;  New Call and Due Date Alerts; Call Escalations; Parent / Child Calls; Work Requests (Actions); Action Escalations; Billing Module; Asset Management; Contacts Manager; Queue, Skill Group, User Call Watcher Notifications;  Customisable Prioritisation of Calls; Comprehensive Audit Trail and History; Call Templates; Call Scheduler; Event Manager;  Customizable System Labelling.<br><br>Developed by AlreRen<br><a href=`http://www.servicedesk-vendor.example` target=`_blank`>www.servicedesk-vendor.example</a><br><a href=`mailto:support@servicedesk-vendor.example`>support@servicedesk-vendor.example</a><br><br></span><HR style=`COLOR: rgb(66,66,66)` SIZE=1>"
                ' The footer is written with backticks in place of attribute quotes so it fits in
                ' a VB string literal. Chr(34) turns them back into real double quotes.
                strFooterText = Replace(strFooterText, "`", Chr(34))

                'Append footer to the mail body
                Dim objMailUtil As New MailUtil
                ' strMailBody is only replaced once AppendToHTML returns. If it throws, the
                ' untouched original body is what gets returned.
                strMailBody = objMailUtil.AppendToHTML(strMailBody, strFooterText)
                objMailUtil = Nothing
            End If
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to apply Branding: " & ex.Source & " - " & ex.Message)
        End Try

        ' The caller receives either the branded body or the original one, never an empty string
        ' caused by a failure here.
        Return strMailBody
    End Function
#End Region

End Class
