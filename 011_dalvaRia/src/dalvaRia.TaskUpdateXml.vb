' Handles parts of an incoming email once it has been matched to a record: reading a brace-tagged
' update block from the body into a TaskDetails object, saving HTML-embedded objects as audit
' attachments, pushing a due date forward, finding queue rows by recipient address and choosing a
' custom routing rule. Embedded objects flow from Process_EmbeddedObjects, which writes one audit
' entry to get an action count, through ExtractEmbeddedObjects to Add_EmbeddedAttachment. The same
' site, record type, action count and sequence number end up both in the saved row and in the
' rewritten body links. The database methods read the class's strConnect and log to
' strDebugLogFileName, and Add_EmbeddedAttachment and ReCalcDueDateFromStalledDate both write the
' class-level strSQL field. Four of the methods catch and log their own errors and return a
' neutral value instead of throwing.
Imports AlreRen.belroLor.Library
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.IO
Imports System.Xml
Imports System.Text.RegularExpressions

Imports Quiksoft.EasyMail.Parse

Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Partial Public Class dalvaRia
    Inherits System.ServiceProcess.ServiceBase


    ''' <summary>
    ''' Returns True only when a complete block was found and loaded, and only then copies its
    ''' values into oTaskDetails1. False means there was no block, or the block failed to parse, and
    ''' oTaskDetails1 is left unchanged. Fields missing from the block leave the matching task
    ''' fields as they were.
    ''' </summary>
    Public Function Process_TaskUpdateXML(ByVal strBody As String, ByRef oTaskDetails1 As TaskDetails) As Boolean
        'Check to see if an XML statement is in the Body of the email
        'Check for Change Status
        'Should be in format:
        '{ActionUpdate}
        '   {StatusID}2{/StatusID]
        '   {PercentComplete}50{/PercentComplete}
        '   {RiskID}1{/RiskID}
        '   {Notes}Mail re-allocated to another analyst{/Notes}
        '   {Resolution}Call is being processed by the new analyst{/Resolution}
        '{/ActionUpdate}

        Process_TaskUpdateXML = True

        Dim intStartPos As Integer, intEndPos As Integer
        Dim strXML As String = String.Empty

        Dim tmpStatusID As Integer, tmpPercentComplete As Integer, tmpRiskID As Integer
        Dim tmpNotes As String, tmpResolution As String

        intStartPos = 0
        intEndPos = 0
        tmpStatusID = 0
        tmpPercentComplete = 0
        tmpRiskID = 0
        tmpNotes = String.Empty
        tmpResolution = String.Empty

        Dim oXmlD As XmlDocument = New XmlDocument()
        Dim oDateTools As DateFormatTools = New DateFormatTools()

        ' -99 marks a numeric field as not supplied, so a field whose body value is -99 is ignored
        ' too. Empty Notes or Resolution are likewise ignored.
        tmpStatusID = -99
        tmpPercentComplete = -99
        tmpRiskID = -99
        tmpNotes = ""
        tmpResolution = ""

        ' intRegionID sets the region DisplayFormat uses for the timestamps put in front of
        ' appended notes.
        oDateTools.Region = intRegionID

        Try
            ' InStr is 1-based and case-insensitive here. It returns 0 when the marker is absent
            ' and finds only the first occurrence.
            intStartPos = InStr(strBody, "{ActionUpdate}", CompareMethod.Text)
            intEndPos = InStr(strBody, "{/ActionUpdate}", CompareMethod.Text)

            strXML = ""
            If intStartPos <> 0 And intEndPos <> 0 Then
                ' The length adds the 15 characters of {/ActionUpdate} so the closing marker is
                ' included. For "ab{ActionUpdate}x{/ActionUpdate}" the start is 3 and the end is
                ' 18, so the length is 18+15-3 = 30, ending at character 32, the last brace. If
                ' the closing marker comes before the opening one, the length is negative and Mid
                ' raises an error, which the outer Catch handles.
                strXML = Mid(strBody, intStartPos, (intEndPos + 15) - intStartPos)
            End If
            If strXML <> "" Then
                ' Only brace pairs shaped like a tag name are converted. Such a pair inside the
                ' Notes or Resolution text still becomes a tag. An "&" that starts an XML entity
                ' is kept, as the body arrives HTML-escaped (a text body too).
                strXML = Regex.Replace(strXML, "&(?!(amp|lt|gt|quot|apos|#[0-9]+|#x[0-9A-Fa-f]+);)", "&amp;")
                ' Ampersands are escaped first so the &lt; and &gt; produced here are not escaped
                ' again. Angle brackets are escaped before braces become tags, so only converted
                ' braces form markup.
                strXML = Replace(strXML, "<", "&lt;")
                strXML = Replace(strXML, ">", "&gt;")
                ' {StatusID} becomes <StatusID> and {/StatusID} becomes </StatusID>.
                strXML = Regex.Replace(strXML, "\{(/?[A-Za-z][A-Za-z0-9]*)\}", "<$1>")
                ' LoadXml needs well-formed XML with a single root, so an unmatched tag throws and
                ' the outer Catch returns False.
                oXmlD.LoadXml(strXML)

                Try
                    ' When the element is absent, Item(0) returns Nothing and reading InnerText
                    ' throws; the Catch turns that into -99, and a value too large for Integer
                    ' ends there as well. A non-numeric value also leaves -99. CInt rounds
                    ' decimals, so 49.6 gives 50.
                    If IsNumeric(oXmlD.GetElementsByTagName("StatusID").Item(0).InnerText) = True Then
                        tmpStatusID = CInt(oXmlD.GetElementsByTagName("StatusID").Item(0).InnerText)
                    End If
                Catch
                    tmpStatusID = -99
                End Try

                Try
                    If IsNumeric(oXmlD.GetElementsByTagName("PercentComplete").Item(0).InnerText) = True Then
                        tmpPercentComplete = CInt(oXmlD.GetElementsByTagName("PercentComplete").Item(0).InnerText)
                    End If
                Catch
                    tmpPercentComplete = -99
                End Try

                Try
                    If IsNumeric(oXmlD.GetElementsByTagName("RiskID").Item(0).InnerText) = True Then
                        tmpRiskID = CInt(oXmlD.GetElementsByTagName("RiskID").Item(0).InnerText)
                    End If
                Catch
                    tmpRiskID = -99
                End Try

                Try
                    ' Only the first Notes element is read, and InnerText joins the text of any
                    ' tags nested inside it.
                    tmpNotes = oXmlD.GetElementsByTagName("Notes").Item(0).InnerText
                Catch
                    tmpNotes = ""
                End Try

                Try
                    tmpResolution = oXmlD.GetElementsByTagName("Resolution").Item(0).InnerText
                Catch
                    tmpResolution = ""
                End Try

            Else
                ' Reached when either marker is missing; nothing is logged in that case.
                Process_TaskUpdateXML = False
            End If
        Catch ex As Exception
            'Still set the incoming message to Processed but log the error
            Process_TaskUpdateXML = False
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Error Processing Task XML: " & ex.Source & " - " & ex.Message)
        End Try

        If Process_TaskUpdateXML = True Then
            If tmpStatusID <> -99 Then
                oTaskDetails1.ActionStatusID = tmpStatusID
            End If

            If tmpPercentComplete <> -99 Then
                oTaskDetails1.PercentComplete = tmpPercentComplete
            End If

            If tmpRiskID <> -99 Then
                oTaskDetails1.RiskID = tmpRiskID
            End If

            If tmpNotes = "" Then
            Else
                ' With blnAppendAction set, the new text goes on top, with a timestamp and a blank
                ' line before the older notes, so the newest entry reads first. Otherwise the new
                ' text replaces the old.
                If blnAppendAction Then
                    oTaskDetails1.Notes = oDateTools.DisplayFormat(Now()) & ": " & tmpNotes & vbCrLf & vbCrLf & oTaskDetails1.Notes
                Else
                    oTaskDetails1.Notes = tmpNotes
                End If
            End If

            If tmpResolution = "" Then
            Else
                If blnAppendAction Then
                    ' Resolution follows the same append-or-replace rule as Notes.
                    oTaskDetails1.Resolution = oDateTools.DisplayFormat(Now()) & ": " & tmpResolution & vbCrLf & vbCrLf & oTaskDetails1.Resolution
                Else
                    oTaskDetails1.Resolution = tmpResolution
                End If
            End If

        End If


    End Function

    ''' <summary>
    ''' Saves each object embedded in the message's HTML part against the record and returns the
    ''' HTML body with its object links rewritten to point at the saved copies. Returns an empty
    ''' string when there is no HTML part, when there are no embedded objects, or on any error,
    ''' including a failed insert in Add_EmbeddedAttachment.
    ''' </summary>
    Public Function Process_EmbeddedObjects(ByVal intSiteID As Integer, ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer, ByVal msg As Quiksoft.EasyMail.Parse.EmailMessage) As String
        Dim strNewBody As String = ""
        Dim intActionCount As Integer = 0
        Dim strURL As String
        Dim oHTMLStreams As Quiksoft.EasyMail.Parse.HTMLStreamView
        Dim intCnt As Integer
        Dim oStreams() As System.IO.Stream

        Try
            If msg.BodyParts.GetBodyPart(Quiksoft.EasyMail.Parse.BodyPartFormat.HTML) Is Nothing Then
                'Do Nothing - Leave the Body as is and blank out the action count

            Else
                'Only process emails with HTML parts
                strURL = ""

                ' The view's body refers to objects as getstream.aspx?index=N, the prefix given
                ' here. strURL is empty, so the links are relative.
                oHTMLStreams = New Quiksoft.EasyMail.Parse.HTMLStreamView(msg, strURL & "getstream.aspx?index=")

                oStreams = oHTMLStreams.Streams

                ' Both loops below skip stream 0, so more than one stream means at least one
                ' embedded object.
                If oStreams.Length > 1 Then
                    'Insert Audit Record and store the Version ID
                    Select Case intRecordTypeID
                        Case RecordTypes.ass_call
                            intActionCount = oActionDetails.Update_AuditLog(intRecordID, 0, intSiteID, MailActionIDs.Incoming_Email, 1, "Email Embeded Objects", "", "", "", "", "", "", "", 0, 0, 0, 1)
                        Case RecordTypes.ass_task
                            Dim oTaskActionDetails As AlreRen.belroLor.Library.TaskActionDetails
                            oTaskActionDetails = New AlreRen.belroLor.Library.TaskActionDetails
                            oTaskActionDetails.ConnectionString = strConnect
                            intActionCount = oTaskActionDetails.Update_AuditLog(intRecordID, 0, 0, intSiteID, MailActionIDs.Incoming_Email, 1, "Email Embeded Objects", "", "", "", "", "", "", "", 0, 0, 0, 1)
                            oTaskActionDetails = Nothing
                        Case RecordTypes.ass_problem
                            Dim oProblemDetails As AlreRen.belroLor.Library.ProblemActionDetails
                            oProblemDetails = New AlreRen.belroLor.Library.ProblemActionDetails
                            oProblemDetails.ConnectionString = strConnect
                            intActionCount = oProblemDetails.Update_AuditLog(intRecordID, 0, intSiteID, MailActionIDs.ProblemIncoming_Email, 1, "Email Embeded Objects", "", "", "", "", "", "", "", 0, 0, 0, 1)
                            oProblemDetails = Nothing
                        Case RecordTypes.ass_change
                            Dim oChangeDetails As AlreRen.belroLor.Library.ChangeRequestActionDetails
                            oChangeDetails = New AlreRen.belroLor.Library.ChangeRequestActionDetails
                            oChangeDetails.ConnectionString = strConnect
                            intActionCount = oChangeDetails.Update_AuditLog(intRecordID, 0, intSiteID, MailActionIDs.ChangeRequestIncoming_Email, 1, "Email Embeded Objects", "", "", "", "", "", "", "", 0, 0, 0, 1)
                            oChangeDetails = Nothing
                    End Select

                    ' Sequence numbers start at 1 and equal the stream index, so each saved row
                    ' lines up with the index in its body link. A stream that is not a
                    ' MemoryStream fails the conversion and ends in the Catch.
                    For intCnt = 1 To oStreams.Length - 1
                        Dim myms As MemoryStream
                        myms = oStreams(intCnt)
                        ExtractEmbeddedObjects(intSiteID, intRecordID, intRecordTypeID, intActionCount, intCnt, myms)
                    Next
                    strNewBody = oHTMLStreams.Body

                    Dim strOld As String, strNew As String
                    ' Replacement runs from index 1 upward. A link with index=10 also matches the
                    ' index=1 text; the leftover 0 stays after seqnum=1, giving seqnum=10, so the
                    ' link still names the right object.
                    For intCnt = 1 To oStreams.Length - 1
                        strOld = strURL & "getstream.aspx?index=" & intCnt.ToString
                        strNew = strURL & "getstream.aspx?siteid=" & intSiteID.ToString & "&actioncount=" & intActionCount.ToString & "&recordtypeid=" & intRecordTypeID.ToString & "&seqnum=" & intCnt.ToString
                        strNewBody = Replace(strNewBody, strOld, strNew)
                    Next
                End If

                oStreams = Nothing
            End If

        Catch ex As Exception
            'Still set the incoming message to Processed but log the error
            strNewBody = ""
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Error Processing Embedded Objects For Record # " & intRecordID.ToString & " RecordTypeID = " & intRecordTypeID.ToString & ": " & ex.Source & " - " & ex.Message)
        End Try

        Process_EmbeddedObjects = strNewBody
    End Function

    ''' <summary>
    ''' Picks an extension from the object's leading bytes and saves the object. The name is
    ''' RecordID_RecordTypeID_ActionCount_SeqNum plus the extension when one is recognised; for
    ''' example, record 42, type 2, action count 7 and sequence 1 give 42_2_7_1. Always returns
    ''' True. A Nothing stream is skipped, and insert errors pass to the caller.
    ''' </summary>
    Public Function ExtractEmbeddedObjects(ByVal intSiteID As Integer, ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer, ByVal intActionCount As Integer, ByVal intEmbeddedSeqNum As Integer, ByVal ms As MemoryStream) As Boolean
        Dim strEmbeddedFileName As String = ""
        Dim strExt As String = ""
        Dim intFileLen As Integer = 0

        If Not (ms Is Nothing) Then
            ' GetBuffer exposes the stream's underlying array, so these checks read the leading
            ' bytes directly. The jpg test looks at offsets 6 to 8 rather than 0.
            If ms.GetBuffer(0) = 70 And ms.GetBuffer(1) = 87 And ms.GetBuffer(2) = 83 Then
                'swf files
                strExt = "swf"
            ElseIf ms.GetBuffer(6) = 74 And ms.GetBuffer(7) = 70 And ms.GetBuffer(8) = 73 Then
                'jpgs files J F I F
                strExt = "jpg"
            ElseIf ms.GetBuffer(0) = 71 And ms.GetBuffer(1) = 73 And ms.GetBuffer(2) = 70 Then
                'gifs G I F
                strExt = "gif"
            ElseIf ms.GetBuffer(0) = 66 And ms.GetBuffer(1) = 77 Then
                'bmps  B M
                strExt = "bmp"
            Else
                ' Content that is not recognised is saved with no extension.
                strExt = ""
            End If

            strEmbeddedFileName = intRecordID.ToString & "_" & intRecordTypeID.ToString & "_" & intActionCount.ToString & "_" & intEmbeddedSeqNum.ToString
            If strExt <> "" Then
                strEmbeddedFileName = strEmbeddedFileName & "." & strExt
            End If
            ' Length is the written byte count. ToArray below copies just those bytes, whereas
            ' GetBuffer can include unused capacity.
            intFileLen = ms.Length

            'Unclear how the image was embedded in the email - only HTML formats apply
            'Save the embedded object to the database
            Add_EmbeddedAttachment(intSiteID, strEmbeddedFileName, intFileLen, ms.ToArray, intRecordID, intRecordTypeID, intActionCount, intEmbeddedSeqNum)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Inserts one row into the attachment table for the record type and returns the rows affected.
    ''' There is no error handling here, so database failures propagate to ExtractEmbeddedObjects
    ''' and on to Process_EmbeddedObjects.
    ''' </summary>
    Public Function Add_EmbeddedAttachment(ByVal intSiteID As Integer, ByVal strFilename As String, ByVal intFileLen As Integer, ByVal bytearray As Array, ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer, ByVal intActionCount As Integer, ByVal intSeqNum As Integer) As Integer
        Dim intRecordsAffected As Integer = 0
        Dim intSysReplicationID As Integer = 0
        'Insert the file stream into the db
        Dim strUpdateGUID As String = "DalvaRia"
        ' One bit per site: site 3 gives 2^3 = 8. Math.Pow returns a Double, which is converted to
        ' Integer on assignment.
        intSysReplicationID = Math.Pow(2, intSiteID)
        Dim CustomDatabase As Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase

        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Proceed to add the embedded attachment")
        CustomDatabase = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

        Dim dbCmd As DbCommand

        Dim strValues As String

        ' Each case builds the INSERT into the class-level strSQL. Only the record key column
        ' differs per type; the other eight columns are shared.
        Select Case intRecordTypeID
            Case RecordTypes.ass_call
                Dim strCols As String = "(CallID, ActionCount, SeqNum, FileName, FileSize, FileObject, UpdateGUID, SiteID, SysReplication)"
                strValues = "(@CallID, @ActionCount, @SeqNum, @FileName, @FileSize, @FileObject, @UpdateGUID, @SiteID, @SysReplication)"
                strSQL = "INSERT INTO tbl_CallAuditAttach " & strCols & " VALUES " & strValues
            Case RecordTypes.ass_task
                Dim strCols As String = "(TaskID, ActionCount, SeqNum, FileName, FileSize, FileObject, UpdateGUID, SiteID, SysReplication)"
                strValues = "(@TaskID, @ActionCount, @SeqNum, @FileName, @FileSize, @FileObject, @UpdateGUID, @SiteID, @SysReplication)"
                strSQL = "INSERT INTO tbl_ActionAuditAttach " & strCols & " VALUES " & strValues
            Case RecordTypes.ass_problem
                Dim strCols As String = "(ProblemID, ActionCount, SeqNum, FileName, FileSize, FileObject, UpdateGUID, SiteID, SysReplication)"
                strValues = "(@ProblemID, @ActionCount, @SeqNum, @FileName, @FileSize, @FileObject, @UpdateGUID, @SiteID, @SysReplication)"
                strSQL = "INSERT INTO tbl_ProblemAuditAttach " & strCols & " VALUES " & strValues
            Case RecordTypes.ass_change
                Dim strCols As String = "(ChangeRequestID, ActionCount, SeqNum, FileName, FileSize, FileObject, UpdateGUID, SiteID, SysReplication)"
                strValues = "(@ChangeRequestID, @ActionCount, @SeqNum, @FileName, @FileSize, @FileObject, @UpdateGUID, @SiteID, @SysReplication)"
                strSQL = "INSERT INTO tbl_ChangeRequestAuditAttach " & strCols & " VALUES " & strValues
        End Select
        dbCmd = CustomDatabase.GetSqlStringCommand(strSQL)

        ' The key parameter name must match the placeholder chosen above, so both Select blocks
        ' must list the same record types.
        Select Case intRecordTypeID
            Case RecordTypes.ass_call
                CustomDatabase.AddInParameter(dbCmd, "@CallID", SqlDbType.Int, intRecordID)
            Case RecordTypes.ass_task
                CustomDatabase.AddInParameter(dbCmd, "@TaskID", SqlDbType.Int, intRecordID)
            Case RecordTypes.ass_problem
                CustomDatabase.AddInParameter(dbCmd, "@ProblemID", SqlDbType.Int, intRecordID)
            Case RecordTypes.ass_change
                CustomDatabase.AddInParameter(dbCmd, "@ChangeRequestID", SqlDbType.Int, intRecordID)
        End Select
        CustomDatabase.AddInParameter(dbCmd, "@ActionCount", SqlDbType.Int, intActionCount)
        CustomDatabase.AddInParameter(dbCmd, "@SeqNum", SqlDbType.Int, intSeqNum)
        CustomDatabase.AddInParameter(dbCmd, "@FileName", SqlDbType.NVarChar, strFilename)
        CustomDatabase.AddInParameter(dbCmd, "@FileSize", SqlDbType.Int, intFileLen)
        ' Image is the SQL Server binary type used here for the raw file bytes.
        CustomDatabase.AddInParameter(dbCmd, "@FileObject", SqlDbType.Image, bytearray)
        CustomDatabase.AddInParameter(dbCmd, "@UpdateGUID", SqlDbType.NVarChar, strUpdateGUID)
        CustomDatabase.AddInParameter(dbCmd, "@SiteID", SqlDbType.Int, intSiteID)
        CustomDatabase.AddInParameter(dbCmd, "@SysReplication", SqlDbType.Int, intSysReplicationID)

        intRecordsAffected = CustomDatabase.ExecuteNonQuery(dbCmd)
        dbCmd.Dispose()
        dbCmd = Nothing
        CustomDatabase = Nothing
        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Finished adding the embedded attachment")
        Add_EmbeddedAttachment = intRecordsAffected
    End Function

    ''' <summary>
    ''' Moves a due date later by the time elapsed since the record's most recent audit row with the
    ''' listed ActionID; for example, if that row is two hours old, 7200 seconds are added to
    ''' datDueDate. Returns the default Date value (Date.MinValue) when no such row exists, its date
    ''' is null or the query fails, so callers need to test for it.
    ''' </summary>
    Public Function ReCalcDueDateFromStalledDate(ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer, ByVal datDueDate As Date) As Date
        Dim datNewDueDate As Date
        datNewDueDate = New Date
        Dim datStalledDate As Date
        datStalledDate = New Date

        Dim intQueueID As Integer = 0
        strSQL = String.Empty
        Select Case intRecordTypeID
            Case RecordTypes.ass_call
                ' Task records have no case here, so for them the empty query fails and Nothing
                ' is returned.
                strSQL = "SELECT TOP 1 ActionDate FROM tbl_CallAudit WHERE CallID = " & intRecordID.ToString & " AND ActionID = 17 ORDER BY ActionDate DESC"
            Case RecordTypes.ass_problem
                strSQL = "SELECT TOP 1 ActionDate FROM tbl_ProblemAudit WHERE ProblemID = " & intRecordID.ToString & " AND ActionID = 130 ORDER BY ActionDate DESC"
            Case RecordTypes.ass_change
                strSQL = "SELECT TOP 1 ActionDate FROM tbl_ChangeRequestAudit WHERE ChangeRequestID = " & intRecordID.ToString & " AND ActionID = 239 ORDER BY ActionDate DESC"
        End Select

        Dim oDB As Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase
        Try
            oDB = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
            Dim oDR As SqlDataReader
            oDR = oDB.ExecuteReader(CommandType.Text, strSQL)


            ' Reset to Nothing so that every path without a usable row returns the default Date.
            datNewDueDate = Nothing
            If oDR.Read Then
                If IsDBNull(oDR.Item("ActionDate")) = True Then
                Else
                    datStalledDate = oDR.Item("ActionDate")
                    'Calculate the difference between the stalled date and now
                    datNewDueDate = DateAdd(DateInterval.Second, DateDiff(DateInterval.Second, datStalledDate, Now), datDueDate)
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Stalled Date: " & datStalledDate.ToString)
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> New Due Date: " & datNewDueDate.ToString)
                End If
            End If
            oDR.Close()
            oDR = Nothing
            oDB = Nothing
        Catch ex As Exception
            'Still set the incoming message to Processed but log the error
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to Recalculate Due Date From Stalled Date: " & ex.Source & " - " & ex.Message)
        End Try

        Return datNewDueDate
    End Function

    ''' <summary>
    ''' Returns the zero-based position of the first row in the first table whose PrimaryAddress
    ''' equals strRecipientEmail, ignoring case, or -1 when no row does. The result is a row
    ''' position, not a QueueID column value.
    ''' </summary>
    Public Function Get_QueueIDByAddress(ByVal dsQueueDetails As DataSet, ByVal strRecipientEmail As String) As Integer

        Dim intCnt As Integer
        Dim intQueueIndex As Integer = -1

        'Searching the record set of all possible QueueID
        For intCnt = 0 To dsQueueDetails.Tables(0).Rows.Count - 1
            If IsDBNull(dsQueueDetails.Tables(0).Rows(intCnt).Item("PrimaryAddress")) = False Then
                'Copied and pasted from a similar function in belroLorMailCont - but for both cases, the query does not seems to use the Department 2nd email address
                Dim strEmail As String = CStr(dsQueueDetails.Tables(0).Rows(intCnt).Item("PrimaryAddress"))

                Dim intStartPos As Integer
                Dim intStartIndex As Integer
                intStartPos = InStr(strEmail, "<")    'Search for an opening chevron
                intStartIndex = InStr(strEmail, ">")
                If intStartPos = 0 Or intStartIndex = 0 Then
                    'Monitor any email address that does not comply to normal Internet standards
                Else
                    ' For a value like "AB <xyz>", < is at 4 and > is at 8, so the length is
                    ' 8-(4+1) = 3 and Mid from 5 takes "xyz". Values lacking either bracket are
                    ' compared whole.
                    intStartIndex = intStartIndex - (intStartPos + 1)
                    strEmail = Trim(Mid(strEmail, intStartPos + 1, intStartIndex))
                End If

                'Checking against the recipient
                If strEmail.ToLower = strRecipientEmail.ToLower Then
                    intQueueIndex = intCnt
                    Exit For
                End If
            End If
        Next

        Return intQueueIndex
    End Function

    ''' <summary>
    ''' Uses the same address extraction and case-insensitive comparison as Get_QueueIDByAddress but
    ''' counts every matching row. A result above 1 shows several rows share the recipient address,
    ''' and 0 shows none do.
    ''' </summary>
    Public Function Get_CountQueueIDByAddress(ByVal dsQueueDetails As DataSet, ByVal strRecipientEmail As String) As Integer

        Dim intCnt As Integer
        Dim intTotalCount As Integer = 0

        'Searching the record set of all possible QueueID
        For intCnt = 0 To dsQueueDetails.Tables(0).Rows.Count - 1
            If IsDBNull(dsQueueDetails.Tables(0).Rows(intCnt).Item("PrimaryAddress")) = False Then
                'Copied and pasted from a similar function in belroLorMailCont - but for both cases, the query does not seems to use the Department 2nd email address
                Dim strEmail As String = CStr(dsQueueDetails.Tables(0).Rows(intCnt).Item("PrimaryAddress"))

                Dim intStartPos As Integer
                Dim intStartIndex As Integer
                intStartPos = InStr(strEmail, "<")    'Search for an opening chevron
                intStartIndex = InStr(strEmail, ">")
                If intStartPos = 0 Or intStartIndex = 0 Then
                    'Monitor any email address that does not comply to normal Internet standards
                Else
                    intStartIndex = intStartIndex - (intStartPos + 1)
                    strEmail = Trim(Mid(strEmail, intStartPos + 1, intStartIndex))
                End If

                'Checking against the recipient
                If strEmail.ToLower = strRecipientEmail.ToLower Then
                    intTotalCount = intTotalCount + 1
                End If
            End If
        Next

        Return intTotalCount
    End Function

    ''' <summary>
    ''' Finds the first enabled rule, in RuleOrder, whose conditions pass for this email, fills the
    ''' ByRef routing outputs from it through RoutingRuleRoute and returns True. When no rule
    ''' passes, the outputs are left as passed in. Errors are logged and return False.
    ''' </summary>
    Public Function ApplyCustomRoutingRules(ByVal strFrom As String, ByVal strAvailableTo As String, ByVal strSubject As String, _
        ByRef strRuleName As String, ByRef intRouteQueueID As Integer, ByRef intRouteGroupID As Integer, ByRef intRouteUserID As Integer, _
        ByRef intRouteKey1 As Integer, ByRef intRouteKey2 As Integer, ByRef intRouteKey3 As Integer, ByRef intRouteCallTypeID As Integer, _
        ByRef intRoutePriorityID As Integer, ByRef blnRouteOpenConfirmation As Boolean) As Boolean
        'get all enabled rules
        'for each rule
        'get the rule data and rule types
        'are the rule conditions met?

        ApplyCustomRoutingRules = False
        Dim ds As New DataSet
        Dim intCnt As Integer = 0
        Dim intCheck As Integer
        Dim intRuleID As Integer = 0
        Dim intLastRow As Integer = 0
        Dim intRuleTypeID As Integer = 0
        Dim strRuleData As String = String.Empty
        Dim strAddress As String = String.Empty
        Dim intRulesCount As Integer = 0
        Dim intConditionCount As Integer = 0
        Dim strSql As String = String.Empty

        Try
            ' The query returns one row per condition: each enabled rule joined to its condition
            ' data, kept only when the condition type is also enabled. The rule's routing columns
            ' repeat on every row of that rule.
            strSql = "SELECT dbo.tbl_RoutingRules.RuleID, dbo.tbl_RoutingRules.RuleName, dbo.tbl_RoutingRules.TemplateID, "
            strSql = strSql & "dbo.tbl_RoutingRules.QueueID, dbo.tbl_RoutingRules.GroupID, dbo.tbl_RoutingRules.UserID, "
            strSql = strSql & "dbo.tbl_RoutingRules.Key1, dbo.tbl_RoutingRules.Key2, dbo.tbl_RoutingRules.Key3, dbo.tbl_RoutingRules.CallTypeID, "
            strSql = strSql & "dbo.tbl_RoutingRules.PriorityID, dbo.tbl_RoutingRules.UrgencyID, dbo.tbl_RoutingRules.RiskID, "
            strSql = strSql & "dbo.tbl_RoutingRules.ProductTypeID, dbo.tbl_RoutingRules.ProductID, dbo.tbl_RoutingRules.ImpactID, "
            strSql = strSql & "dbo.tbl_RoutingRules.ServiceAreaID, dbo.tbl_RoutingRules.SymptomCodeID, dbo.tbl_RoutingRules.CauseCodeID, "
            strSql = strSql & "dbo.tbl_RoutingRules.OpenConfirmation, dbo.tbl_RoutingRuleTypeData.RuleTypeID, dbo.tbl_RoutingRuleTypeData.RuleData "
            strSql = strSql & "FROM dbo.tbl_RoutingRules INNER JOIN dbo.tbl_RoutingRuleTypeData "
            strSql = strSql & "ON dbo.tbl_RoutingRules.RuleID = dbo.tbl_RoutingRuleTypeData.RuleID "
            strSql = strSql & "INNER JOIN dbo.tbl_RoutingRuleTypes ON dbo.tbl_RoutingRuleTypeData.RuleTypeID = dbo.tbl_RoutingRuleTypes.RuleTypeID "
            strSql = strSql & "WHERE (dbo.tbl_RoutingRules.Status = 1) AND (dbo.tbl_RoutingRuleTypes.Status = 1) "
            ' The loop treats each change of RuleID as a new rule. It relies on this ordering to
            ' keep a rule's rows together and to test rules in RuleOrder.
            strSql = strSql & "ORDER BY dbo.tbl_RoutingRules.RuleOrder, dbo.tbl_RoutingRuleTypeData.RuleTypeID"
            Dim oDB As Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase
            oDB = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
            ds = oDB.ExecuteDataSet(CommandType.Text, strSql)

            ds.Tables(0).TableName = "RoutingRules"

            For intCnt = 0 To ds.Tables(0).Rows.Count - 1

                If IsDBNull(ds.Tables(0).Rows(intCnt).Item("RuleID")) = False Then
                    intRuleID = ds.Tables(0).Rows(intCnt).Item("RuleID")

                    ' intCheck starts at 0, so the first row only opens a group. A rule is judged
                    ' when the first row of the next rule arrives, using counts gathered from all
                    ' of its rows.
                    If intRuleID <> intCheck Then
                        'process data

                        'if the previous rule is met then stop processing
                        If intCheck <> 0 AndAlso RoutingRuleConditionStatus(intConditionCount, intRulesCount) = True Then
                            'rule is met - all conditions met
                            intLastRow = intCnt - 1
                            ' The row before the current one is the last row of the rule that
                            ' passed. intLastRow keeps it so RoutingRuleRoute can read that rule's
                            ' columns.
                            ApplyCustomRoutingRules = True
                            Exit For
                        End If

                        intCheck = intRuleID    'Reset the rule groups compilation accumulator
                        intConditionCount = 0
                        intRulesCount = 0
                    End If

                    ' Every row counts as a condition, even one with a null RuleTypeID, which can
                    ' never add a match. For example, three rows with two matches give counts of 3
                    ' and 2 for RoutingRuleConditionStatus.
                    intConditionCount = intConditionCount + 1       '..for each rule group compile
                    If IsDBNull(ds.Tables(0).Rows(intCnt).Item("RuleTypeID")) = False Then
                        intRuleTypeID = CInt(ds.Tables(0).Rows(intCnt).Item("RuleTypeID"))
                    Else
                        intRuleTypeID = 0
                    End If

                    If IsDBNull(ds.Tables(0).Rows(intCnt).Item("RuleData")) = False Then
                        strRuleData = CStr(ds.Tables(0).Rows(intCnt).Item("RuleData"))
                    Else
                        strRuleData = ""
                    End If

                    If intRuleTypeID <> 0 Then
                        'Check to see if we can test the condition
                        strAddress = ""
                        ' Condition types not listed here are tested against an empty string.
                        Select Case intRuleTypeID
                            Case RoutingRuleTypes.ToAddress
                                strAddress = strAvailableTo
                            Case RoutingRuleTypes.FromAddress
                                strAddress = strFrom
                            Case RoutingRuleTypes.Subject
                                strAddress = strSubject
                        End Select

                        If CheckRoutingCondition(intRuleTypeID, strAddress, strRuleData) = 1 Then
                            intRulesCount = intRulesCount + 1           '1 means that the there is a match
                        End If
                    End If

                    'Last Row
                    If intCnt = ds.Tables(0).Rows.Count - 1 AndAlso RoutingRuleConditionStatus(intConditionCount, intRulesCount) = True Then
                        ' The final rule has no following row to trigger its check, so it is
                        ' judged on its own last row.
                        intLastRow = intCnt
                        ApplyCustomRoutingRules = True
                    End If
                End If
            Next

            If ApplyCustomRoutingRules = True Then
                ' Called once, outside the loop, with the row of the chosen rule.
                RoutingRuleRoute(ds, intLastRow, strRuleName, intRouteQueueID, intRouteGroupID, intRouteUserID, intRouteKey1, intRouteKey2, intRouteKey3, intRouteCallTypeID, intRoutePriorityID, blnRouteOpenConfirmation)
            End If

            oDB = Nothing
        Catch ex As Exception
            ApplyCustomRoutingRules = False
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Error in ApplyCustomRoutingRules: " & ex.Source & " - " & ex.Message)
        End Try

        ' Runs after the Try, so the dataset is disposed on both success and error.
        ds.Dispose()
        ds = Nothing

    End Function



End Class
