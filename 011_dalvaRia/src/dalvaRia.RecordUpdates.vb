' Stores incoming mail attachments and updates ticket-style records (call, problem, change
' request, and for attachments also task) in a SQL Server database through the Enterprise Library
' SqlDatabase wrapper. Each database method builds its own SqlDatabase from the class's
' strConnect, picks the table and key column from the record type with a Select Case, and writes
' progress to strDebugLogFileName. Every write also sets SysReplication to the bit mask 2 ^
' siteID. Add_Attachment and UpdateRecordDueDate build their statements in the class-level strSQL
' field rather than a local. Correct_Filename and ProcessReqName only reshape strings and never
' touch the database.
Imports Microsoft.VisualBasic.Strings
Imports System.Data.Common
Imports System.Data.SqlClient
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Partial Public Class dalvaRia
    Inherits System.ServiceProcess.ServiceBase


#Region " Component Designer generated code "

#End Region

#Region " Declarations "

#End Region

#Region " Methods "
    ''' <summary>
    ''' Inserts one attachment row into the audit-attach table matching intRecordTypeID and returns
    ''' the row count from ExecuteNonQuery, normally 1. No Try block is present, so database errors
    ''' reach the caller.
    ''' </summary>
    Public Function Add_Attachment(ByVal intSiteID As Integer, _
                 ByVal strFilename As String, _
                 ByVal intFileLen As Integer, _
                 ByVal bytearray As Array, _
                 ByVal intRecordID As Integer, _
                 ByVal intRecordTypeID As Integer, _
                 ByVal intActionCount As Integer, _
                 ByVal intSeqNum As Integer) As Integer
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Proceed to add the attachment")
        Dim db As Sql.SqlDatabase
        Dim dbCommand As DbCommand
        Dim ReturnCode As Integer = 0
        Dim intSysReplication As Integer = 0
        ' Every attachment row gets this fixed text as its UpdateGUID, so rows written here are
        ' marked as coming from this service.
        Dim strGUIDField As String = "DalvaRia"

        'Perform Site Replication
        intSysReplication = 2 ^ intSiteID
        db = New SqlDatabase(strConnect)
        ' Only the column list and the name of the key column change between cases. The key
        ' parameter added in the second Select below must use the same placeholder name as the
        ' statement chosen here, so the two Select blocks have to be kept in step.
        Select Case intRecordTypeID
            Case RecordTypes.ass_call
                Dim strFields As String = "(CallID, ActionCount, SeqNum, FileName, FileSize, FileObject, UpdateGUID, SiteID, SysReplication)"
                Dim strValues As String = "(@CallID, @ActionCount, @SeqNum, @FileName, @FileSize, @FileObject, @UpdateGUID, @SiteID, @SysReplication)"
                strSQL = "INSERT INTO tbl_CallAuditAttach " & strFields & " VALUES " & strValues
            Case RecordTypes.ass_task
                Dim strFields As String = "(TaskID, ActionCount, SeqNum, FileName, FileSize, FileObject, UpdateGUID, SiteID, SysReplication)"
                Dim strValues As String = "(@TaskID, @ActionCount, @SeqNum, @FileName, @FileSize, @FileObject, @UpdateGUID, @SiteID, @SysReplication)"
                strSQL = "INSERT INTO tbl_ActionAuditAttach " & strFields & " VALUES " & strValues
            Case RecordTypes.ass_problem
                Dim strFields As String = "(ProblemID, ActionCount, SeqNum, FileName, FileSize, FileObject, UpdateGUID, SiteID, SysReplication)"
                Dim strValues As String = "(@ProblemID, @ActionCount, @SeqNum, @FileName, @FileSize, @FileObject, @UpdateGUID, @SiteID, @SysReplication)"
                strSQL = "INSERT INTO tbl_ProblemAuditAttach " & strFields & " VALUES " & strValues
            Case RecordTypes.ass_change
                Dim strFields As String = "(ChangeRequestID, ActionCount, SeqNum, FileName, FileSize, FileObject, UpdateGUID, SiteID, SysReplication)"
                Dim strValues As String = "(@ChangeRequestID, @ActionCount, @SeqNum, @FileName, @FileSize, @FileObject, @UpdateGUID, @SiteID, @SysReplication)"
                strSQL = "INSERT INTO tbl_ChangeRequestAuditAttach " & strFields & " VALUES " & strValues
        End Select
        ' The statement is parameterised, so the file name and the binary content reach SQL Server
        ' as values and are not concatenated into the text.
        dbCommand = db.GetSqlStringCommand(strSQL)
        Select Case intRecordTypeID
            Case RecordTypes.ass_call
                db.AddInParameter(dbCommand, "@CallID", SqlDbType.Int, intRecordID)
            Case RecordTypes.ass_task
                db.AddInParameter(dbCommand, "@TaskID", SqlDbType.Int, intRecordID)
            Case RecordTypes.ass_problem
                db.AddInParameter(dbCommand, "@ProblemID", SqlDbType.Int, intRecordID)
            Case RecordTypes.ass_change
                db.AddInParameter(dbCommand, "@ChangeRequestID", SqlDbType.Int, intRecordID)
        End Select
        db.AddInParameter(dbCommand, "@ActionCount", SqlDbType.Int, intActionCount)
        db.AddInParameter(dbCommand, "@SeqNum", SqlDbType.Int, intSeqNum)
        db.AddInParameter(dbCommand, "@FileName", SqlDbType.NVarChar, strFilename)
        db.AddInParameter(dbCommand, "@FileSize", SqlDbType.Int, intFileLen)
        ' The raw file bytes are passed as an Image parameter, and intFileLen is stored alongside
        ' them in FileSize.
        db.AddInParameter(dbCommand, "@FileObject", SqlDbType.Image, bytearray)
        db.AddInParameter(dbCommand, "@UpdateGUID", SqlDbType.NVarChar, strGUIDField)
        db.AddInParameter(dbCommand, "@SiteID", SqlDbType.Int, intSiteID)
        db.AddInParameter(dbCommand, "@SysReplication", SqlDbType.Int, intSysReplication)
        ReturnCode = db.ExecuteNonQuery(dbCommand)     'Return the number of records affected
        dbCommand.Dispose()
        dbCommand = Nothing
        db = Nothing
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Finished adding the attachment")
        Return ReturnCode
    End Function

    ''' <summary>
    ''' Strips the nine characters that Windows does not allow in file names. For example, "Re:
    ''' Out?.msg" becomes "Re Out.msg". Each character is removed wherever it occurs, and nothing is
    ''' put in its place.
    ''' </summary>
    Function Correct_Filename(ByVal strFilename As String) As String
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Remove special characters from the filename")
        'Remove any special characters from the filename that may impact the ability to save the attachment
        'Meant to resolve an issue with one customer where we started recieving the out of office assistant as an attachment that had a special character in the name
        strFilename = Replace(strFilename, "/", "")
        strFilename = Replace(strFilename, "\", "")
        strFilename = Replace(strFilename, ":", "")
        strFilename = Replace(strFilename, "*", "")
        strFilename = Replace(strFilename, "?", "")
        strFilename = Replace(strFilename, Chr(34), "")
        strFilename = Replace(strFilename, "<", "")
        strFilename = Replace(strFilename, ">", "")
        strFilename = Replace(strFilename, "|", "")
        Return strFilename
    End Function

    ''' <summary>
    ''' Sets the status column of a call, problem or change request and returns True when at least
    ''' one row changed. A failed statement is logged and gives False instead of throwing.
    ''' </summary>
    Function Update_RecordStatus(ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer, ByVal intSiteID As Integer, ByVal intCallStatusID As Integer) As Boolean
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Update the Record Status")
        Dim result As Boolean = False
        Dim intSysReplication As Integer = 0
        Dim strSQL As String = String.Empty
        Dim ReturnCode As Integer = 0

        'Perform Site Replication
        intSysReplication = 2 ^ intSiteID

        'Update Record Status
        Select Case intRecordTypeID
            Case RecordTypes.ass_call      ' Update Call Status
                ' Values are concatenated straight into the SQL text. This works here because
                ' every value is an Integer or a date formatted by DBTools.DBDateWriteFormat. The
                ' write also refreshes LastUpdated and the site's replication bit.
                strSQL = "UPDATE tbl_Calls SET CallStatusID = " & intCallStatusID.ToString & ", SysReplication = " & intSysReplication.ToString & ", LastUpdated = '" & DBTools.DBDateWriteFormat(Now) & "' WHERE CallID = " & intRecordID.ToString
            Case RecordTypes.ass_problem      ' Update Problem Status
                strSQL = "UPDATE tbl_Problems SET ProblemStatusID = " & intCallStatusID.ToString & ", SysReplication = " & intSysReplication.ToString & ", LastUpdated = '" & DBTools.DBDateWriteFormat(Now) & "' WHERE ProblemID = " & intRecordID.ToString
            Case RecordTypes.ass_change      ' Update Change Request Status
                strSQL = "UPDATE tbl_ChangeRequests SET ChangeRequestStatusID = " & intCallStatusID.ToString & ", SysReplication = " & intSysReplication.ToString & ", LastUpdated = '" & DBTools.DBDateWriteFormat(Now) & "' WHERE ChangeRequestID = " & intRecordID.ToString
        End Select


        Try
            Dim db As New SqlDatabase(strConnect)
            ReturnCode = db.ExecuteNonQuery(CommandType.Text, strSQL)
            db = Nothing
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Update_RecordStatus Failed: " & ex.Source & " - " & ex.Message)
        End Try

        ' ReturnCode stays 0 when the statement throws or matches no row, so either case returns
        ' False.
        If ReturnCode > 0 Then result = True

        Return result
    End Function

    ''' <summary>
    ''' Looks up the display title for a status ID and returns an empty string when the record type
    ''' has no status table here or when no row matches.
    ''' </summary>
    Function Get_RecordStatus(ByVal intRecordStatusID As Integer, ByVal intRecordTypeID As Integer) As String
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Determining the Record Status Title")
        Dim db As SqlDatabase
        Dim strSQL As String = String.Empty
        Dim objRead As SqlDataReader
        Dim strRecordStatus As String = String.Empty
        Dim intResult As Integer = 0

        Select Case intRecordTypeID
            Case RecordTypes.ass_call
                strSQL = "SELECT CallStatusTitle AS RecordStatusTitle FROM tbl_CallStatus WHERE CallStatusID = " & intRecordStatusID.ToString
            Case RecordTypes.ass_problem
                strSQL = "SELECT ProblemStatusTitle AS RecordStatusTitle FROM tbl_ProblemStatus WHERE ProblemStatusID = " & intRecordStatusID.ToString
            Case RecordTypes.ass_change
                strSQL = "SELECT ChangeRequestStatusTitle AS RecordStatusTitle FROM tbl_ChangeRequestStatus WHERE ChangeRequestStatusID = " & intRecordStatusID.ToString
        End Select

        ' Any other record type leaves strSQL empty and returns before a connection is opened.
        If strSQL = String.Empty Then Return strRecordStatus
        db = New SqlDatabase(strConnect)
        objRead = db.ExecuteReader(CommandType.Text, strSQL)
        If objRead.Read Then
            ' Prefixing "" turns the column value into a String, and a database NULL ends up as an
            ' empty string. Only the first row is read.
            strRecordStatus = "" & objRead("RecordStatusTitle")
        End If
        objRead.Close()
        objRead = Nothing
        db = Nothing
        Return strRecordStatus
    End Function

    ''' <summary>
    ''' Splits a sender's display name held in strFirstName into first and last names, writing both
    ''' back through ByRef. Example: "Doe, John (Sales)" is cut at "(" to "Doe, John ", trimmed,
    ''' then split at the comma, giving first "John" and last "Doe".
    ''' </summary>
    Sub ProcessReqName(ByRef strFirstName As String, ByRef strLastName As String)
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Process the requestor's name appropriately")
        'process the requestor name
        Dim strName As String
        Dim intPos As Integer

        strName = strFirstName

        ' Len returns a number, and any non-zero length counts as True, so an empty name leaves
        ' both arguments untouched.
        If Len(strName) Then
            'strip out the Fullname sub-string (generally (Doe,John) or email notation <User@domain.com> )
            intPos = InStr(strName, "(")
            ' InStr is 1-based and returns 0 when the character is absent. A "(" in position 1
            ' gives Mid(..., 1, 0), which is an empty string.
            If intPos Then strName = Mid(strName, 1, intPos - 1)
            intPos = InStr(strName, "[")
            If intPos Then strName = Mid(strName, 1, intPos - 1)


            'strip any domain prefixes
            intPos = InStr(strName, "\")
            ' Only the text before the first backslash is kept, so "DOMAIN\jsmith" becomes
            ' "DOMAIN".
            If intPos Then strName = Mid(strName, 1, intPos - 1)

            'real name trim
            strName = Trim(strName)

            intPos = InStr(strName, ",")
            If intPos Then
                strFirstName = Trim(Mid(strName, intPos + 1, Len(strName) - intPos))
                strLastName = Trim(Mid(strName, 1, intPos - 1))
            Else
                'strip the First and Last names to feed the customer table findings back to the ticket
                intPos = InStr(strName, " ")
                ' When there is no comma and no space (a single word), neither argument is
                ' reassigned, so strFirstName keeps its original value, including any bracketed
                ' part.
                If intPos Then
                    strLastName = Trim(Mid(strName, intPos + 1, Len(strName) - intPos))
                    strFirstName = Trim(Mid(strName, 1, intPos - 1))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets a new due date, clears DueDateNotification and resets all ten escalation triggers for
    ''' the record. It runs two statements on the same SqlDatabase and returns True only when each
    ''' changed exactly one row.
    ''' </summary>
    Function UpdateRecordDueDate(ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer, ByVal intSiteID As Integer, ByVal datDueDate As Date) As Boolean
        Dim db As SqlDatabase
        Dim ReturnCode As Integer = 0
        Dim intSysReplication As Integer = 0
        Dim result As Boolean = False

        'Perform Site Replication
        intSysReplication = 2 ^ intSiteID
        ' strSQL is the shared class field, so it is cleared before being reused, and on failure
        ' the log shows the statement that was just tried.
        strSQL = String.Empty
        Select Case intRecordTypeID
            Case RecordTypes.ass_call      ' Update Call
                strSQL = "UPDATE tbl_Calls SET DueDateNotification = 0, DueDate = '" & DBTools.DBDateWriteFormat(datDueDate) & "', SysReplication = " & intSysReplication.ToString & ", LastUpdated = '" & DBTools.DBDateWriteFormat(Now) & "' WHERE CallID=" & intRecordID.ToString
            Case RecordTypes.ass_problem      ' Update Problem
                strSQL = "UPDATE tbl_Problems SET DueDateNotification = 0, DueDate = '" & DBTools.DBDateWriteFormat(datDueDate) & "', SysReplication = " & intSysReplication.ToString & ", LastUpdated = '" & DBTools.DBDateWriteFormat(Now) & "' WHERE ProblemID=" & intRecordID.ToString
            Case RecordTypes.ass_change      ' Update Change Request
                strSQL = "UPDATE tbl_ChangeRequests SET DueDateNotification = 0, DueDate = '" & DBTools.DBDateWriteFormat(datDueDate) & "', SysReplication = " & intSysReplication.ToString & ", LastUpdated = '" & DBTools.DBDateWriteFormat(Now) & "' WHERE ChangeRequestID=" & intRecordID.ToString
        End Select

        db = New SqlDatabase(strConnect)
        Try
            ReturnCode = db.ExecuteNonQuery(CommandType.Text, strSQL)
            If ReturnCode = 1 Then      ' We changed one record
                result = True
            Else
                result = False
            End If
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to update Record Due Date: " & ex.Source & " - " & ex.Message)
        End Try

        If result = False Then
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to update Record Due Date: SQL = " & strSQL)
        End If

        ' Update the Record Escalations back to zero - so for a Record with 10 escalations set, they will only be triggered once
        Select Case intRecordTypeID
            Case RecordTypes.ass_call      ' Call
                strSQL = "UPDATE tbl_CallEscalations SET Trigger1 = 0, Trigger2 = 0, Trigger3 = 0, Trigger4 = 0, Trigger5 = 0, Trigger6 = 0, Trigger7 = 0, Trigger8 = 0, Trigger9 = 0, Trigger10 = 0, SysReplication = " & intSysReplication.ToString & " WHERE CallID=" & intRecordID.ToString
            Case RecordTypes.ass_problem      ' Problem
                strSQL = "UPDATE tbl_ProblemEscalations SET Trigger1 = 0, Trigger2 = 0, Trigger3 = 0, Trigger4 = 0, Trigger5 = 0, Trigger6 = 0, Trigger7 = 0, Trigger8 = 0, Trigger9 = 0, Trigger10 = 0, SysReplication = " & intSysReplication.ToString & " WHERE ProblemID=" & intRecordID.ToString
            Case RecordTypes.ass_change      ' Change Request
                strSQL = "UPDATE tbl_ChangeRequestEscalations SET Trigger1 = 0, Trigger2 = 0, Trigger3 = 0, Trigger4 = 0, Trigger5 = 0, Trigger6 = 0, Trigger7 = 0, Trigger8 = 0, Trigger9 = 0, Trigger10 = 0, SysReplication = " & intSysReplication.ToString & " WHERE ChangeRequestID=" & intRecordID.ToString
        End Select
        Try
            ' The rows from this statement are added to those from the due-date update. Example: 1
            ' + 1 = 2 gives True, while a record with no escalation row gives 1 + 0 = 1 and
            ' therefore False. Because the first result is overwritten here, the returned value
            ' reflects both statements through this total.
            ReturnCode = ReturnCode + db.ExecuteNonQuery(CommandType.Text, strSQL)
            If ReturnCode = 2 Then      ' We changed one record in each of the lookup tables
                result = True
            Else
                result = False
            End If
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to reset Record Escalations: " & ex.Source & " - " & ex.Message)
        End Try

        If result = False Then
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to reset Record Escalations: SQL = " & strSQL)
        End If

        db = Nothing
        Return result
    End Function

    ''' <summary>
    ''' Writes the current time into the column for one service in the single tbl_ServiceState row
    ''' (RecID 1) and returns the number of rows updated.
    ''' </summary>
    Function UpdateDTStamp(intServiceID As Integer) As Integer
        Dim db As SqlDatabase
        Dim strSQL As String = ""
        Dim intResult As Integer = 0

        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> About To update Date / Time Stamp For Service ID: " & intServiceID.ToString)

        intResult = 0
        Try
            ' Only service IDs 1 to 4 map to a column. Any other ID leaves strSQL empty, skips the
            ' database and returns 0.
            Select Case intServiceID
                Case 1      'DalvaRia
                    strSQL = "UPDATE tbl_ServiceState SET DalvaRia = '" & DBTools.DBDateWriteFormat(Date.Now) & "' WHERE RecID = 1"
                Case 2      'ObnoTia
                    strSQL = "UPDATE tbl_ServiceState SET ObnoTia = '" & DBTools.DBDateWriteFormat(Date.Now) & "' WHERE RecID = 1"
                Case 3      'BelroLorScheduler
                    strSQL = "UPDATE tbl_ServiceState SET BelroLorScheduler = '" & DBTools.DBDateWriteFormat(Date.Now) & "' WHERE RecID = 1"
                Case 4      'BelroLorReplication
                    strSQL = "UPDATE tbl_ServiceState SET BelroLorReplication = '" & DBTools.DBDateWriteFormat(Date.Now) & "' WHERE RecID = 1"
            End Select

            If strSQL <> "" Then
                db = New SqlDatabase(strConnect)
                intResult = db.ExecuteNonQuery(CommandType.Text, strSQL)
                db = Nothing
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Date/Time Stamp Updated")
            End If
        Catch ex As Exception
            ' The exception is swallowed here, so a failed stamp shows up only in the log and as a
            ' return value of 0.
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to update Service Date/Time Stamp")
        End Try

        Return intResult
    End Function

#End Region

End Class
