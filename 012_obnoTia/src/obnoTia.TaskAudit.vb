' Sends the outgoing mail queued in the action audit table for tasks and marks each row as done.
' CheckTaskAudit loads every row with SendMail = 1 and, for each row, looks up the owning call,
' problem or change request to find its queue. It copies the task's stored attachments into a
' temporary folder and then sends one of three kinds of message, chosen by ActionID: a normal
' email, a fax sent over SMTP, or an escalation email. If that send succeeds, or its failure is
' logged, it mails the queue watchers and the queue group watchers. The row is flagged as
' processed only after that. objDataSet, objWDataSet and strSQL are shared class fields. One
' EmailMessage object is reused for every send, so each send must reset it first.
Imports AlreRen.belroLor.Library

Partial Public Class obnoTia
    Inherits System.ServiceProcess.ServiceBase

#Region "Tasks"

    ''' <summary>
    ''' Handles every pending row in one pass. It returns early, before any mail object exists, only
    ''' when the audit query fails. A row is marked processed when blnEmailSent is still True at the
    ''' end of its iteration. After a failed send, blnEmailSent takes the result of
    ''' LogMailDeliveryFailure. So a row whose send failed and whose failure could not be recorded
    ''' keeps SendMail = 1 and is picked up again on the next call.
    ''' </summary>
    Public Sub CheckTaskAudit()

        ' Holds one row's attachment list. GetAttachmentDetails replaces it for each audit row,
        ' keyed by that row's ActionCount.
        Dim objAttachDataSet As New DataSet
        Dim intNumRecs As Integer = 0
        Dim intNumWatchRecs As Integer = 0
        Dim intCount As Integer = 0
        Dim strMailContent As String = String.Empty
        Dim strSubject As String = String.Empty
        Dim strEmailTo As String = String.Empty
        Dim strTempFolderName As String
        Dim strFileName As String = String.Empty
        Dim strEmailCc As String = String.Empty
        Dim strEmailBCC As String = String.Empty
        Dim intNumAtts As Integer = 0
        Dim intAttCount As Integer = 0
        Dim intActionCode As Integer = 0
        Dim intActionCount As Integer = 0
        Dim intTaskID As Integer = 0
        Dim blnGoodToSend As Boolean = False
        Dim blnHasNoErrors As Boolean = False
        ' Decides two things for the current row: whether watcher mail is sent and whether the row
        ' is marked processed. It is set to True at the start of each row. Because of this, a row
        ' whose ActionID matches none of the mail paths, or that fails a path's required-field
        ' check, is still marked processed.
        Dim blnEmailSent As Boolean
        Dim objCallDetail As New AlreRen.belroLor.Library.CallDetails
        Dim objProblemDetail As New AlreRen.belroLor.Library.ProblemDetails
        Dim objChangeRequestDetail As New AlreRen.belroLor.Library.ChangeRequestDetails
        Dim objQueueDetail As New AlreRen.belroLor.Library.QueueDetails
        Dim intRecordID As Integer = 0
        Dim intRecordTypeID As Integer = 0
        Dim intQueueID As Integer = 0
        Dim intSkillGroupID As Integer = 0
        Dim intQueueWatchers As Integer = 0
        Dim intSeqNum As Integer = 0
        Dim blnSendWatcherMessage As Boolean = False
        ' Set to True when any single send fails during the current watcher pass. One failure
        ' report is then logged for the whole pass.
        Dim blnHasWatcherErrors As Boolean
        Dim strQueueUserName As String = String.Empty
        ' Builds the watcher failure report. It starts with a header line, and each failed
        ' recipient adds a "Recipient: address - error<br>" line.
        Dim strWMailContent As String
        Dim strAttachmentFileName As String = String.Empty
        Dim strTempWFolderName As String = String.Empty
        Dim strEmailWTo As String = String.Empty
        ' Holds the result of the latest watcher send only. It never affects blnEmailSent, so a
        ' failed watcher send does not stop the row from being marked processed.
        Dim blnWEmailSent As Boolean

        ' The raw MailFrom value for escalation rows. DecodeEmailAddress later splits it into an
        ' address and a display name.
        Dim strEscalationEmailFrom As String

        'Set connection strings
        objCallDetail.ConnectionString = strConnect
        ' The detail objects are created once and reused for every row. Each row overwrites the ID
        ' property before calling the matching Get...Details method.
        objProblemDetail.ConnectionString = strConnect
        objChangeRequestDetail.ConnectionString = strConnect
        objQueueDetail.ConnectionString = strConnect

        'Clear dataset
        objAttachDataSet.Clear()

        'Load Task Audit Log
        Try

            ' SendMail = 1 selects only the rows that still need sending. The ORDER BY makes rows
            ' go out in ActionCount order, with ActionDate breaking ties.
            strSQL = "SELECT ActionCount, TaskID, RecordID, RecordTypeID, ActionID, ActionDate, PerformedOn, TimeWorked, UserID, Description, Notes, Headers, Subject, ResUserID, SendMail, MailFrom, MailTo, MailCc, MailBcc FROM tbl_ActionAudit WHERE SendMail = 1 ORDER BY ActionCount, ActionDate"

            ' A new Enterprise Library SqlDatabase is built from the same connection string on
            ' every call.
            Dim dbTaskAuditLogDB As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

            ' objDataSet is a class field, so it is cleared before the new query result replaces
            ' it.
            objDataSet.Clear()

            ' ExecuteDataSet returns the query result as table 0. Naming it "AuditLog" is required
            ' because every later lookup reads the table by that name.
            objDataSet = dbTaskAuditLogDB.ExecuteDataSet(CommandType.Text, strSQL)

            objDataSet.Tables(0).TableName = "AuditLog"

            dbTaskAuditLogDB = Nothing

        Catch ex1 As Exception

            ' The source and message of the error are logged. The method then returns before any
            ' mail object is created, so no row is sent or marked.
            AlreRen.belroLor.Library.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to load Task Audit Log: " & ex1.Source & " - " & ex1.Message)

            Return

        End Try

        'Get number of records
        intNumRecs = 0

        ' When the count is 0 the loop below does not run, and control goes straight to the
        ' cleanup at the end.
        intNumRecs = objDataSet.Tables("AuditLog").Rows.Count

        'Set License details
        Quiksoft.EasyMail.SMTP.License.Key = "YOUR-EASYMAIL-LICENSE-KEY"
        Quiksoft.EasyMail.POP3.License.Key = "YOUR-EASYMAIL-LICENSE-KEY"
        Quiksoft.EasyMail.IMAP4.License.Key = "YOUR-EASYMAIL-LICENSE-KEY"
        Quiksoft.EasyMail.SSL.License.Key = "YOUR-EASYMAIL-SSL-LICENSE-KEY"

        ' A single message object is used for every row and every watcher send. That is why each
        ' use begins with Reset and clears Recipients and BodyParts.
        Dim objMessage As New Quiksoft.EasyMail.SMTP.EmailMessage
        Dim objRecip As New Quiksoft.EasyMail.SMTP.Recipient

        blnEmailSent = True
        blnWEmailSent = True

        ' Each pass handles one audit row, indexed by intCount. The same index is later passed to
        ' ReplaceAuditTags when watcher text is built.
        For intCount = 0 To intNumRecs - 1

            'Clear old settings
            objMessage.Reset()
            ' Recipients and body parts are cleared here for each row. Attachments are cleared
            ' separately, after the row's attachment list has been loaded.
            objMessage.Recipients.Clear()
            objMessage.BodyParts.Clear()
            ' These values are reset for each row. A row whose RecordTypeID matches none of the
            ' cases below therefore gets queue 0, skill group 0 and an empty owner name, instead
            ' of the previous row's values.
            intQueueID = 0
            intSkillGroupID = 0
            strQueueUserName = String.Empty
            blnGoodToSend = False
            blnEmailSent = True
            blnWEmailSent = True

            'Get Details
            intTaskID = CInt(objDataSet.Tables("AuditLog").Rows(intCount).Item("TaskID"))

            ' A NULL RecordID becomes 0 before it is passed to a detail lookup.
            If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("RecordID")) Then
                intRecordID = CInt(objDataSet.Tables("AuditLog").Rows(intCount).Item("RecordID"))
            Else
                intRecordID = 0
            End If

            ' A NULL RecordTypeID becomes 0. The Select below then chooses among the three record
            ' types. A value that matches none of them leaves the queue values as they were reset
            ' above.
            If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("RecordTypeID")) Then
                intRecordTypeID = CInt(objDataSet.Tables("AuditLog").Rows(intCount).Item("RecordTypeID"))
            Else
                intRecordTypeID = 0
            End If

            'Based on Event Type set Record ID
            Select Case intRecordTypeID

                ' Every branch follows the same pattern. For example, a call row with RecordID 42
                ' sets CallID to 42, loads that call, and copies its queue, skill group and owner
                ' full name. These feed the From address, the From name and the watcher lookups.
                Case RecordType.Call

                    'Extract call details
                    objCallDetail.CallID = intRecordID
                    objCallDetail.GetCallDetails()

                    'Set QueueID property
                    intQueueID = objCallDetail.QueueID

                    'Set Owner property
                    intSkillGroupID = objCallDetail.SkillGroupID

                    'Set Owner Full name Property
                    strQueueUserName = objCallDetail.HDUserFullName

                ' Does the same as the call branch, using the problem identified by RecordID.
                Case RecordType.Problem

                    'Extract problem details
                    objProblemDetail.ProblemID = intRecordID
                    objProblemDetail.GetProblemDetails()

                    'Set QueueID property
                    intQueueID = objProblemDetail.QueueID

                    'Set Owner property
                    intSkillGroupID = objProblemDetail.SkillGroupID

                    'Set Owner Full name Property
                    strQueueUserName = objProblemDetail.HDUserFullName

                ' Does the same as the call branch, using the change request identified by
                ' RecordID.
                Case RecordType.ChangeRequest

                    'Extract change request details
                    objChangeRequestDetail.ChangeRequestID = intRecordID
                    objChangeRequestDetail.GetChangeRequestDetails()

                    'Set QueueID property
                    intQueueID = objChangeRequestDetail.QueueID

                    'Set Owner property
                    intSkillGroupID = objChangeRequestDetail.SkillGroupID

                    'Set Owner Full name Property
                    strQueueUserName = objChangeRequestDetail.HDUserFullName

            End Select

            'Extract Queue Details
            objQueueDetail.QueueID = intQueueID
            ' Loads the queue used by every path below. It supplies PrimaryAddress,
            ' PrimaryDisplayName and the QW and GW subject and message templates used for watcher
            ' mail. The lookup also runs when intQueueID is 0.
            objQueueDetail.GetQueueDetails()

#Region "Event Mail"

            'Set Record Action
            intActionCode = CInt(objDataSet.Tables("AuditLog").Rows(intCount).Item("ActionID"))

            'Set Action Count
            intActionCount = CInt(objDataSet.Tables("AuditLog").Rows(intCount).Item("ActionCount"))

            'Set Attachment Dataset
            objAttachDataSet = GetAttachmentDetails(intActionCount, RecordType.Task)

            'Check if there are any attachments
            intNumAtts = objAttachDataSet.Tables("Attachments").Rows.Count

            'Clear attachments from EasyMail object
            objMessage.Attachments.Clear()

            ' The folder name is reset for each row. The cleanup at the end of the row is keyed on
            ' intNumAtts, not on this name.
            strTempWFolderName = ""

            'Check number of attachments (if any), and save attachments to temporary folder (if any)
            If intNumAtts <> 0 Then

                'Set flag to indicate attachments
                blnGoodToSend = True

                'Set Up Temp FolderS
                strTempWFolderName = strTempFolder & GUIDGen()

                ' If the folder cannot be created, the error is logged and blnGoodToSend is set to
                ' False. All attachments for this row are then skipped, but its mail is still sent
                ' without them.
                Try

                    ' The folder name is strTempFolder followed by a fresh GUIDGen value, so rows
                    ' never share a folder.
                    IO.Directory.CreateDirectory(strTempWFolderName)

                Catch ex As Exception

                    'Set flag to false
                    blnGoodToSend = False

                    'Log error
                    AlreRen.belroLor.Library.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Igonoring all Task attachments: " & ex.Message.ToString)

                End Try

                'Check flag
                If blnGoodToSend = True Then

                    ' Attachments are saved and added in the order the attachment rows come back.
                    ' Rows with a NULL SeqNum are skipped.
                    For intAttCount = 0 To intNumAtts - 1

                        If Not IsDBNull(objAttachDataSet.Tables("Attachments").Rows(intAttCount).Item("SeqNum")) Then

                            ' SeqNum, together with ActionCount and the Task record type,
                            ' identifies which stored attachment GetAttachmentFromDB writes into
                            ' the temp folder.
                            intSeqNum = CInt(objAttachDataSet.Tables("Attachments").Rows(intAttCount).Item("SeqNum"))

                            'Save attachment object
                            GetAttachmentFromDB(strTempWFolderName, intActionCount, RecordType.Task, intSeqNum, strAttachmentFileName, strFileName)

                            'Add file to EasyMail component
                            If strAttachmentFileName <> "" And strFileName <> "" Then
                                ' Adds the saved file using its path and its display name. This
                                ' happens only when both names are non-empty after
                                ' GetAttachmentFromDB has run.
                                objMessage.Attachments.Add(strAttachmentFileName, strFileName)

                            End If

                        End If

                    Next

                End If


            End If

            ' ActionID 86, 74 or 75 takes the normal email path. 87 takes the fax path and
            ' negative codes take the escalation path. Any other code sends nothing here but can
            ' still trigger watcher mail.
            If intActionCode = 86 Or intActionCode = 74 Or intActionCode = 75 Then

#Region "Normal Mail"

                'Set Subject Line
                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("Subject")) Then
                    ' A NULL Subject is treated as an empty string, which fails the required-field
                    ' check below.
                    strSubject = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("Subject"))
                Else
                    strSubject = ""
                End If

                'Set Mail Content
                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("Notes")) Then
                    ' Notes holds the mail body. A NULL value becomes empty and blocks sending.
                    strMailContent = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("Notes"))
                Else
                    strMailContent = ""
                End If

                ' Normal mail needs a subject, a body and a queue primary address. If any is
                ' missing, nothing is sent, blnEmailSent stays True, and the row is still marked
                ' processed.
                If Not strSubject = "" And Not strMailContent = "" And Not objQueueDetail.PrimaryAddress = "" Then

                    'Set From & From Name
                    objMessage.From.Email = objQueueDetail.PrimaryAddress
                    ' GetEmailFromName builds the sender name from the record owner's full name
                    ' and the queue display name.
                    objMessage.From.Name = GetEmailFromName(strQueueUserName, objQueueDetail.PrimaryDisplayName)

                    'Create to & bcc for task logging
                    oMailOutUtils.AddRecipients(objMessage, "", "", strLoggingBCCAddress)

                    'Check Mail Cc:
                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailCc")) Then
                        ' A NULL Cc becomes empty, and AddRecipients receives it as an empty
                        ' string.
                        strEmailCc = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailCc"))
                    Else
                        strEmailCc = ""
                    End If

                    'Check Mail BCC:
                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailBcc")) Then
                        strEmailBCC = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailBcc"))
                    Else
                        strEmailBCC = ""
                    End If

                    'Check Mail To:
                    If IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailTo")) OrElse objDataSet.Tables("AuditLog").Rows(intCount).Item("MailTo") = "" Then
                        ' A missing or empty MailTo sends the mail to the error mailbox and marks
                        ' the subject. For example, "Update" becomes "No To: Address Specified -
                        ' Update". OrElse makes sure a DBNull value is never compared with "".
                        strEmailTo = strErrorEmail
                        strSubject = "No To: Address Specified - " & strSubject
                    Else
                        ' The stored MailTo string is passed to AddRecipients unchanged.
                        strEmailTo = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailTo"))
                    End If

                    'Create Recipient
                    oMailOutUtils.AddRecipients(objMessage, strEmailTo, strEmailCc, strEmailBCC)

                    'Set Subject Line
                    objMessage.Subject = strSubject

                    'Convert body to HTML if necessary
                    If blnCheckBodyForHTML = True Then
                        ' Plain text is made HTML-safe by ConvertToSpecialChars. Any carriage
                        ' returns left after that become <br>. Line feeds are kept as they are, so
                        ' "a" & vbCrLf & "b" becomes "a<br>" & vbLf & "b".
                        If oUtils1.HTMLCheck(strMailContent) = False Then
                            strMailContent = Replace(oUtils1.ConvertToSpecialChars(strMailContent), vbCr, "<br>")
                        End If
                    End If

                    'Branding
                    strMailContent = Branding(strMailContent, blnBranding)

                    'Set Body
                    objMessage.BodyParts.Add(strMailContent, Quiksoft.EasyMail.SMTP.BodyPartFormat.HTML)

                    'Send mail 
                    blnEmailSent = oMailOutUtils.SendEmailObject(objMessage, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True)

                    'Check if mail was sent successfully
                    If blnEmailSent = False Then
                        'Log failure
                        blnEmailSent = LogMailDeliveryFailure(intActionCount, intTaskID, RecordType.Task, intRecordID, strEmailTo, strEmailCc, strEmailBCC, strSubject, strMailContent, oMailOutUtils.SendMailErrorMessage)
                    End If

                End If

#End Region

            End If

            ' ActionID 87 sends the row as a fax through the separate fax SMTP settings.
            If intActionCode = 87 Then

#Region "Fax Mail"

                'Set Subject Line
                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("Subject")) Then
                    strSubject = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("Subject"))
                Else
                    strSubject = ""
                End If

                'Set Mail Content
                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("Notes")) Then
                    strMailContent = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("Notes"))
                Else
                    strMailContent = ""
                End If

                'Has mandatory details for SMTP FAX been provided?
                If Not strSubject = "" And (Not objQueueDetail.PrimaryAddress = "" Or Not strFaxSMTPFrom = "") Then

                    'Set From & From Name
                    If Not strFaxSMTPFrom = "" Then
                        ' When the configured fax sender is used, only the address is set and no
                        ' display name is added.
                        objMessage.From.Email = strFaxSMTPFrom
                    Else
                        objMessage.From.Email = objQueueDetail.PrimaryAddress
                        objMessage.From.Name = GetEmailFromName(strQueueUserName, objQueueDetail.PrimaryDisplayName)
                    End If

                    'Check if fax number has (or no) been specified
                    If IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailTo")) OrElse objDataSet.Tables("AuditLog").Rows(intCount).Item("MailTo") = "" Then
                        ' A missing fax number sends the fax to the error mailbox, with the same
                        ' subject prefix that normal mail uses.
                        strEmailTo = strErrorEmail
                        strSubject = "No To: Address Specified - " & strSubject
                    Else 'Fix Fax Recipient
                        ' Spaces are removed from the number, and the number is wrapped in the
                        ' configured prefix and suffix. For example, "01 234 567" becomes prefix &
                        ' "01234567" & suffix.
                        strEmailTo = strFaxAddressPrefix & Replace(CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailTo")), " ", "") & strFaxAddressSuffix
                    End If

                    'Check Mail Cc:
                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailCc")) Then
                        strEmailCc = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailCc"))
                    Else
                        strEmailCc = ""
                    End If

                    'Check Mail BCC:
                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailBcc")) Then
                        strEmailBCC = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailBcc"))
                    Else
                        strEmailBCC = ""
                    End If

                    'Create Recipient
                    oMailOutUtils.AddRecipients(objMessage, strEmailTo, strEmailCc, strEmailBCC)

                    'Set Subject Line
                    objMessage.Subject = strSubject

                    ' When intFaxCodeBase is 1, the body is wrapped in an html, head and title
                    ' skeleton before it is sent or written to file. Any other value leaves the
                    ' body unchanged.
                    Select Case intFaxCodeBase

                        Case 1

                            strMailContent = "<html>" & "<head>" & "<title>" & "</title>" & "</head>" & strMailContent & "</html>"

                    End Select

                    ' In attachment mode, the body goes out as a file named Fax.htm, placed ahead
                    ' of the task attachments, and the message body is left empty.
                    If blnFaxSendAsAttachment = True Then 'Fax will be attached (most fax systems choke if they see more than one part)

                        ' Logged so the log shows which fax mode was used for this row.
                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Sending Task Fax As Attachment")

                        'Create temporary folder
                        strTempFolderName = ""

                        'Set Up Temp FolderS
                        strTempFolderName = strTempFolder & GUIDGen()

                        ' A failure to create the folder is logged but does not stop the send.
                        ' FaxToFile is still called with this folder name.
                        Try

                            ' The fax folder is separate from the attachment folder, so each can
                            ' be deleted without affecting the other.
                            IO.Directory.CreateDirectory(strTempFolderName)

                        Catch ex As Exception

                            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to create temporary folder for Task Fax: " & ex.Source & " - " & ex.Message)

                        End Try

                        ' The existing attachments are held here while the list is cleared. This
                        ' lets the fax file be added first and the task attachments re-added after
                        ' it.
                        Dim objOldAttachmentMessage As New Quiksoft.EasyMail.SMTP.EmailMessage
                        Dim j As Integer = 0

                        ' Copies each attachment object as it is, so its file path and name are
                        ' kept.
                        For j = 0 To objMessage.Attachments.Count - 1

                            ' Attachments(j) comes from objMessage, which is not cleared until
                            ' this loop has finished.
                            objOldAttachmentMessage.Attachments.Add(objMessage.Attachments(j))

                        Next

                        'Delete file attachment from Email component
                        objMessage.Attachments.Clear()

                        'File the Task Audit Log Fax
                        FaxToFile(strMailContent, strTempFolderName, intActionCount, 0, strAttachmentFileName)

                        ' Fax.htm is added only when FaxToFile returned a file name. Otherwise
                        ' only the task attachments are re-added.
                        If strAttachmentFileName <> "" Then
                            objMessage.Attachments.Add(strAttachmentFileName, "Fax.htm")
                        End If

                        ' Puts the task attachments back after the fax file, in their original
                        ' order.
                        For j = 0 To objOldAttachmentMessage.Attachments.Count - 1

                            objMessage.Attachments.Add(objOldAttachmentMessage.Attachments(j))

                        Next

                        'Set Task Fax Body
                        strMailContent = ""

                        ' Releases the holding message once its attachments have been copied back.
                        objOldAttachmentMessage = Nothing

                    End If

                    ' intFaxFormat 0 adds the body as HTML and 1 adds it as plain text. Any other
                    ' value adds no body part here.
                    Select Case intFaxFormat

                        Case 0

                            'Set Body
                            objMessage.BodyParts.Add(strMailContent, Quiksoft.EasyMail.SMTP.BodyPartFormat.HTML)

                        Case 1

                            'Set Body
                            objMessage.BodyParts.Add(strMailContent, Quiksoft.EasyMail.SMTP.BodyPartFormat.Plain)

                    End Select

                    'Set specified fax encoding
                    Select Case intFaxEncoding

                        ' The encoding is applied to the first body part, which is the one added
                        ' just above.
                        Case 0
                            objMessage.BodyParts(0).Encoding = Quiksoft.EasyMail.SMTP.BodyPartEncoding.NoEncoding
                        Case 1
                            objMessage.BodyParts(0).Encoding = Quiksoft.EasyMail.SMTP.BodyPartEncoding.Quote
                        Case 2
                            objMessage.BodyParts(0).Encoding = Quiksoft.EasyMail.SMTP.BodyPartEncoding.Base64
                    End Select

                    'Send mail 
                    blnEmailSent = oMailOutUtils.SendFaxObject(objMessage, strFaxSMTPServer, intFaxSMTPPort, intFaxSMTPAuthentication, strFaxSMTPAccount, strFaxSMTPPassword, intFAXSMTPSSLTLS, blnFAXSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, True)

                    'Check if mail was sent successfully
                    If blnEmailSent = False Then
                        'Log failure
                        blnEmailSent = LogMailDeliveryFailure(intActionCount, intTaskID, RecordType.Task, intRecordID, strEmailTo, strEmailCc, strEmailBCC, strSubject, strMailContent, oMailOutUtils.SendMailErrorMessage)
                    End If

                    'Delete fax temporary folder and files within
                    If blnFaxSendAsAttachment = True Then
                        ' Deletes the fax folder and its files once the send has finished. Any
                        ' error from the delete is ignored.
                        Try
                            IO.Directory.Delete(strTempFolderName, True)
                        Catch ex As Exception
                        End Try
                    End If

                End If

#End Region

            End If

            'Check if it is an Escalation record
            If intActionCode < 0 Then

                ' A negative ActionID marks an escalation row. Its sender comes from the row's own
                ' MailFrom instead of from the queue.
                strEscalationEmailFrom = ""

                'Set From Address
                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailFrom")) Then
                    ' A NULL MailFrom becomes empty, which fails the check below.
                    strEscalationEmailFrom = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailFrom"))
                Else
                    strEscalationEmailFrom = ""
                End If

                'Set Subject Line
                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("Subject")) Then
                    strSubject = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("Subject"))
                Else
                    strSubject = ""
                End If

                'Check Mail To:
                If IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailTo")) OrElse objDataSet.Tables("AuditLog").Rows(intCount).Item("MailTo") = "" Then
                    ' The same error-mailbox redirect and subject prefix as normal mail. Because
                    ' it always gives a non-empty To, the check below never fails on the To
                    ' address alone.
                    strEmailTo = strErrorEmail
                    strSubject = "No To: Address Specified - " & strSubject
                Else
                    strEmailTo = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailTo"))
                End If

                'Set Mail Content
                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("Notes")) Then
                    strMailContent = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("Notes"))
                Else
                    strMailContent = ""
                End If

                ' An escalation needs a sender, a recipient, a subject and a body. If any is
                ' missing, only a log line is written, blnEmailSent stays True, and the row is
                ' still marked processed.
                If Not strEscalationEmailFrom = "" And Not strEmailTo = "" And Not strSubject = "" And Not strMailContent = "" Then

                    'Write message to Log File
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Special Feature - About To Send Email (Task Audit Log: " & intActionCount.ToString & ") To: " & strEmailTo)

                    'Create to & bcc for task logging
                    oMailOutUtils.AddRecipients(objMessage, "", "", strLoggingBCCAddress)

                    'Check Mail Cc:
                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailCc")) Then
                        strEmailCc = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailCc"))
                    Else
                        strEmailCc = ""
                    End If

                    'Check Mail BCC:
                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailBcc")) Then
                        strEmailBCC = CStr(objDataSet.Tables("AuditLog").Rows(intCount).Item("MailBcc"))
                    Else
                        strEmailBCC = ""
                    End If

                    'Create Recipient
                    oMailOutUtils.AddRecipients(objMessage, strEmailTo, strEmailCc, strEmailBCC)

                    'Set From & From Name
                    objMessage.From.Email = oMailOutUtils.DecodeEmailAddress(strEscalationEmailFrom, False)
                    ' The same MailFrom value is decoded twice. With False it gives the address
                    ' and with True the display name.
                    objMessage.From.Name = oMailOutUtils.DecodeEmailAddress(strEscalationEmailFrom, True)

                    'Set Subject Line
                    objMessage.Subject = strSubject

                    'Convert body to HTML if necessary
                    If blnCheckBodyForHTML = True Then
                        ' The same plain-text-to-HTML conversion as normal mail, applied to the
                        ' escalation body.
                        If oUtils1.HTMLCheck(strMailContent) = False Then
                            strMailContent = Replace(oUtils1.ConvertToSpecialChars(strMailContent), vbCr, "<br>")
                        End If
                    End If

                    'Branding
                    strMailContent = Branding(strMailContent, blnBranding)

                    'Set Body
                    objMessage.BodyParts.Add(strMailContent, Quiksoft.EasyMail.SMTP.BodyPartFormat.HTML)

                    'Send mail 
                    blnEmailSent = oMailOutUtils.SendEmailObject(objMessage, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True)

                    'Check if mail was sent successfully
                    If blnEmailSent = False Then
                        'Log failure
                        blnEmailSent = LogMailDeliveryFailure(intActionCount, intTaskID, RecordType.Task, intRecordID, strEmailTo, strEmailCc, strEmailBCC, strSubject, strMailContent, oMailOutUtils.SendMailErrorMessage)
                    End If

                Else

                    'Write message to Log File
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Special Feature - About To Send Email Failed (Task Audit Log: " & intActionCount.ToString & ") - Minimum Email Requirements Were Not Met")


                End If

            End If

#End Region

#Region "Watcher E-mail"

            ' The watcher state is reset for each row before any watcher mail is considered.
            blnHasWatcherErrors = False
            strWMailContent = ""

            ' Watcher mail is sent only when the row's main send succeeded or its failure was
            ' logged.
            If blnEmailSent = True Then

                'Set Email Properties
                'Clear old settings
                objMessage.Reset()
                ' The row mail has already gone, so the message is stripped down before it is
                ' reused for watcher sends.
                objMessage.Recipients.Clear()
                objMessage.BodyParts.Clear()
                ' Defaults to no watcher mail unless the action is configured for it below.
                blnSendWatcherMessage = False

                'Has the Task Queue Watcher action been selected?
                If hshWatcherActions.ContainsKey(intActionCode.ToString) = True Then
                    'Check if action code previously has been configured under Watcher Actions
                    If IsNumeric(hshWatcherActions.Item(intActionCode.ToString)) Then
                        ' Watcher mail is enabled only when hshWatcherActions has an entry keyed
                        ' by the action code as a string, and its value is numerically 1. For
                        ' example, key "86" with value "1" sends. A value of "0" or a non-numeric
                        ' value does not.
                        If CInt(hshWatcherActions.Item(intActionCode.ToString)) = 1 Then
                            blnSendWatcherMessage = True
                        End If
                    End If
                End If

                'Deliver Watcher Message
                If blnSendWatcherMessage = True Then
                    ' Resets the error flag so the queue watcher pass starts clean.
                    blnHasWatcherErrors = False
                    ' Header line for the queue watcher failure report. Failed recipients are
                    ' appended below it.
                    strWMailContent = "Task Queue Watcher Mail Delivery Failure: <br><br>"

                    'QUEUE WATCHER EMAIL
                    'Clear recordset variable
                    objWDataSet.Clear()

                    'Get Queue Watchers
                    objWDataSet = GetQueueWatchers(intQueueID)

                    ' The subject and body come from the queue's QW templates, not from the audit
                    ' row.
                    strSubject = objQueueDetail.QWSubject
                    strMailContent = objQueueDetail.QWMessage

                    ' ReplaceAuditTags receives the current row index and 1. It is applied to both
                    ' the subject and the body before any watcher send.
                    strSubject = ReplaceAuditTags(strSubject, intCount, 1)
                    strMailContent = ReplaceAuditTags(strMailContent, intCount, 1)

                    ' Watcher addresses are read from the "Watchers" table that GetQueueWatchers
                    ' returned.
                    intNumWatchRecs = objWDataSet.Tables("Watchers").Rows.Count

                    ' Each watcher is mailed separately, so one failure does not stop the others.
                    For intQueueWatchers = 0 To intNumWatchRecs - 1

                        ' Each watcher's address is read from the Email column.
                        strEmailWTo = CStr(objWDataSet.Tables("Watchers").Rows(intQueueWatchers).Item("Email"))

                        'Send mail
                        If Not objQueueDetail.PrimaryAddress = "" And Not strEmailWTo = "" And Not strSubject = "" And Not strMailContent = "" Then

                            'Set Email Properties
                            'Clear old settings
                            objMessage.Reset()
                            ' Clears the message so each watcher receives exactly one To recipient
                            ' plus the logging Bcc.
                            objMessage.Recipients.Clear()
                            objMessage.BodyParts.Clear()

                            'Create Recipient
                            oMailOutUtils.AddRecipients(objMessage, strEmailWTo, "", "")

                            'Create bcc for task queue watchers
                            oMailOutUtils.AddRecipients(objMessage, "", "", strLoggingBCCAddress)

                            'Set From & From Name
                            objMessage.From.Email = objQueueDetail.PrimaryAddress
                            ' An empty owner name is passed, so the From name comes only from the
                            ' queue display name.
                            objMessage.From.Name = GetEmailFromName("", objQueueDetail.PrimaryDisplayName)

                            'Set Subject Line
                            objMessage.Subject = strSubject

                            'Convert body to HTML if necessary
                            Dim strWBody As String = strMailContent
                            ' The conversion is done on a per-watcher copy. strMailContent stays
                            ' unconverted for the next watcher and for the failure log.
                            If blnCheckBodyForHTML = True Then
                                If oUtils1.HTMLCheck(strWBody) = False Then
                                    strWBody = Replace(oUtils1.ConvertToSpecialChars(strWBody), vbCr, "<br>")
                                End If
                            End If

                            'Set Body
                            objMessage.BodyParts.Add(strWBody, Quiksoft.EasyMail.SMTP.BodyPartFormat.HTML)

                            ' Logs each watcher recipient before the send.
                            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Task Queue Watcher Message about to be sent to: " & strEmailWTo)

                            'Send watcher mail 
                            blnWEmailSent = oMailOutUtils.SendEmailObject(objMessage, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True)

                            ' A failed send adds the recipient and the SMTP error message to the
                            ' report.
                            If blnWEmailSent = False Then

                                blnHasWatcherErrors = True
                                ' Each failure adds one line, so the report lists every failed
                                ' recipient in this pass.
                                strWMailContent = strWMailContent & "Recipient: " & strEmailWTo & " - " & oMailOutUtils.SendMailErrorMessage & "<br>"

                            End If

                        End If

                    Next

                    If blnHasWatcherErrors = True Then
                        ' One failure record is logged for the whole pass, with empty To, Cc and
                        ' Bcc. The report is passed as the error text. Its result is ignored and
                        ' does not change blnEmailSent.
                        LogMailDeliveryFailure(intActionCount, intTaskID, RecordType.Task, intRecordID, "", "", "", strSubject, strMailContent, strWMailContent)
                    End If

                    '// NEXT WATCH EMAIL /////////////////////////////////////////////////////////////////////

                    blnHasWatcherErrors = False
                    ' The group watcher pass starts a new report, so its failures are logged
                    ' separately from the queue watcher pass.
                    strWMailContent = "Task Queue Group Watcher Mail Delivery Failure: <br><br>"

                    'QUEUE GROUP WATCHER EMAIL
                    '/////////////////////////////////////////////////////////////////////////////////////////////////

                    'Clear recordset variable
                    objWDataSet.Clear()

                    'Get Queue Group Watchers
                    objWDataSet = GetQueueGroupWatchers(intQueueID, intSkillGroupID)

                    ' The GW templates from the same queue are used, again with the audit tags
                    ' replaced.
                    strSubject = objQueueDetail.GWSubject
                    strMailContent = objQueueDetail.GWMessage

                    strSubject = ReplaceAuditTags(strSubject, intCount, 1)
                    strMailContent = ReplaceAuditTags(strMailContent, intCount, 1)

                    ' The group watchers come from GetQueueGroupWatchers, keyed by both the queue
                    ' and the owner skill group.
                    intNumWatchRecs = objWDataSet.Tables("Watchers").Rows.Count

                    For intQueueWatchers = 0 To intNumWatchRecs - 1

                        ' Each group watcher's address is read from the Email column of the
                        ' "Watchers" table.
                        strEmailWTo = CStr(objWDataSet.Tables("Watchers").Rows(intQueueWatchers).Item("Email"))

                        'Send mail
                        If Not objQueueDetail.PrimaryAddress = "" And Not strEmailWTo = "" And Not strSubject = "" And Not strMailContent = "" Then

                            'Set Email Properties
                            'Clear old settings
                            objMessage.Reset()
                            objMessage.Recipients.Clear()
                            objMessage.BodyParts.Clear()

                            'Create Recipient
                            oMailOutUtils.AddRecipients(objMessage, strEmailWTo, "", "")

                            'Create bcc for queue group watcher
                            oMailOutUtils.AddRecipients(objMessage, "", "", strLoggingBCCAddress)

                            'Set From & From Name
                            objMessage.From.Email = objQueueDetail.PrimaryAddress
                            ' The From name comes from the queue display name only.
                            objMessage.From.Name = GetEmailFromName("", objQueueDetail.PrimaryDisplayName)

                            'Set Subject Line
                            objMessage.Subject = strSubject

                            'Convert body to HTML if necessary
                            Dim strWBody As String = strMailContent
                            If blnCheckBodyForHTML = True Then
                                If oUtils1.HTMLCheck(strWBody) = False Then
                                    strWBody = Replace(oUtils1.ConvertToSpecialChars(strWBody), vbCr, "<br>")
                                End If
                            End If

                            'Set Body
                            objMessage.BodyParts.Add(strWBody, Quiksoft.EasyMail.SMTP.BodyPartFormat.HTML)

                            ' Logs each group watcher recipient before the send.
                            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Task Queue Group Watcher Message about to be sent to: " & strEmailWTo)

                            'Send watcher mail 
                            blnWEmailSent = oMailOutUtils.SendEmailObject(objMessage, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True)

                            If blnWEmailSent = False Then

                                blnHasWatcherErrors = True
                                strWMailContent = strWMailContent & "Recipient: " & strEmailWTo & " - " & oMailOutUtils.SendMailErrorMessage & "<br>"

                            End If

                        End If

                    Next

                    If blnHasWatcherErrors = True Then
                        ' Logs one failure record for the group pass, in the same way as the queue
                        ' watcher pass.
                        LogMailDeliveryFailure(intActionCount, intTaskID, RecordType.Task, intRecordID, "", "", "", strSubject, strMailContent, strWMailContent)
                    End If

                End If

            End If


            ' Deletion is keyed on intNumAtts, so it is also tried when the folder was never
            ' created. Any error is caught and only clears blnGoodToSend.
            If intNumAtts <> 0 Then

                'Delete directory and files within
                Try

                    ' The recursive delete removes the saved attachment files together with the
                    ' folder.
                    IO.Directory.Delete(strTempWFolderName, True)

                Catch ex As Exception

                    'Set flag to false
                    blnGoodToSend = False

                End Try

            End If

#End Region

            'Mark record as processed
            If blnEmailSent = True Then
                ' UpdateSendMailFlag is given the row's ActionCount and the Task record type to
                ' mark the row as processed.
                UpdateSendMailFlag(intActionCount, RecordType.Task)
            End If

        Next

        'Clear recordset
        objDataSet.Clear()
        ' objWDataSet is a class field. Clearing it here stops watcher rows from lingering between
        ' calls.
        objWDataSet.Clear()

        ' Releases the per-call helper objects.
        objCallDetail = Nothing
        objProblemDetail = Nothing
        objChangeRequestDetail = Nothing
        objQueueDetail = Nothing
        ' The shared message object was created for this call only and is released here.
        objMessage = Nothing

    End Sub

#End Region


End Class
