' Sends the e-mail and fax notifications queued in tbl_ChangeRequestAudit for change requests, as
' part of the obnoTia Windows service class. CheckChangeRequestAudit reads every audit row with
' SendMail = 1. For each row it loads the change request and its queue through
' ChangeRequestDetails and QueueDetails, stages stored attachments in a temporary folder, and
' builds one message whose sender, recipients and body depend on the row's ActionID. When that
' step reports success, it mails queue, group, record and owner watchers and then calls
' UpdateSendMailFlag for the row. One EmailMessage object is reused for every send, so it is reset
' before each message, and state held outside the method (strConnect, objDataSet, objWDataSet and
' the SMTP, fax and branding settings) must already be set up.
Imports System.ServiceProcess
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Quiksoft.EasyMail.SMTP
Imports AlreRen.belroLor.Library

Partial Public Class obnoTia
    Inherits ServiceBase

#Region "Change Request Audit Log"

    ''' <summary>
    ''' Processes Change Request Audit Logs
    ''' </summary>

    Public Sub CheckChangeRequestAudit()

        ' The two success flags drive the tail of each record. The primary flag gates the watcher
        ' mail and the sent flag. The secondary flag only holds the result of the last watcher
        ' send and affects nothing else.
        Dim blnPrimaryEmailSuccess As Boolean
        Dim blnSecondaryEmailSuccess As Boolean
        Dim blnSendGroupEmail As Boolean
        Dim blnAddRecipientToMessage As Boolean
        Dim blnEmailAttachments As Boolean

        Dim intTotalRecords As Integer
        Dim intTotalWatchers As Integer = 0
        Dim intCtr As Integer
        Dim intChangeRequestID As Integer
        Dim intParentChangeRequestID As Integer
        Dim intWatcherCtr As Integer
        Dim intSkillGroupID As Integer
        Dim intSubType As Integer = 0
        Dim intActionID As Integer
        Dim intActionCount As Integer
        Dim intTotalAttachments As Integer
        Dim intAttachmentCtr As Integer
        Dim intSeqNum As Integer

        Dim strEmailAddress As String = String.Empty
        Dim strEmailAttachmentPath As String = String.Empty
        Dim strEmailSubject As String = String.Empty
        Dim strEmailMessage As String = String.Empty
        Dim strWatcher As String = String.Empty
        Dim strRealFilename As String = String.Empty
        Dim strStoredFilename As String = String.Empty

        Dim strOrigEmailCc As String = String.Empty
        Dim strOrigEmailBcc As String = String.Empty

        ' Replaced for each record by GetAttachmentDetails, so the instance created here only
        ' matters if the audit table yields no rows.
        Dim objDataSetAttachments As New DataSet

        blnEmailAttachments = False

        blnAddRecipientToMessage = False
        blnSendGroupEmail = False

        ' Both detail objects are created once and reused for every audit row. Their IDs are set
        ' and their Get methods called again per row, so values from the previous row are
        ' overwritten before use.
        Dim objChangeRequestDetails As New ChangeRequestDetails
        Dim objQueueDetails As New QueueDetails

        objChangeRequestDetails.ConnectionString = strConnect
        objQueueDetails.ConnectionString = strConnect

        ' Clearing here happens before the first use, so the dataset starts empty even though it
        ' is replaced inside the loop.
        objDataSetAttachments.Clear()

        'Read in the items from the ChangeRequestAudit table 

        Try

            ' ActionCount is ordered first, then ActionDate, so rows are mailed in the order of
            ' their ActionCount values. Only rows still marked SendMail = 1 are picked up; a row
            ' left unflagged by an earlier run is read again here.
            strSQL = "SELECT ActionCount, ChangeRequestID, LinkID, ActionID, ActionDate, PerformedOn, TimeWorked, UserID, Description, Notes, Headers, Subject, ResUserID, SendMail, MailFrom, MailTo, MailCc, MailBcc FROM tbl_ChangeRequestAudit WHERE SendMail = 1 ORDER BY ActionCount, ActionDate"

            Dim db As New SqlDatabase(strConnect)

            ' objDataSet is held outside this method and shared with other code, so it is cleared
            ' before being replaced by the new query result.
            objDataSet.Clear()
            objDataSet = db.ExecuteDataSet(CommandType.Text, strSQL)

            ' Later lookups all address the table as "AuditLog", so this rename must happen before
            ' any row is read.
            objDataSet.Tables(0).TableName = "AuditLog"

            db = Nothing

        Catch ex As Exception

            ' If the audit rows cannot be read, the failure is logged and the method returns
            ' before any license key is set or any mail is sent.
            Call Logging.WriteToLogFile(strDebugLogFileName, DateAndTime.Now & ">> Failed to load Audit Log: " & ex.Source & " - " & ex.Message)

            Exit Sub

        End Try

        intTotalRecords = 0
        ' A count of zero skips the loop entirely and goes straight to the cleanup at the end of
        ' the method.
        intTotalRecords = objDataSet.Tables("AuditLog").Rows.Count

        ' The EasyMail license keys are assigned before the EmailMessage and Recipient objects
        ' below are created.
        Quiksoft.EasyMail.SMTP.License.Key = "EASYMAIL_LICENSE_KEY"
        Quiksoft.EasyMail.POP3.License.Key = "EASYMAIL_LICENSE_KEY"
        Quiksoft.EasyMail.IMAP4.License.Key = "EASYMAIL_LICENSE_KEY"
        Quiksoft.EasyMail.SSL.License.Key = "EASYMAIL_SSL_LICENSE_KEY"

        ' This single message object carries every primary, fax and watcher mail in the loop. Each
        ' use must reset its recipients and body parts first, or addresses from the previous send
        ' would remain.
        Dim objEmailMessageToSend As New EmailMessage
        Dim objRecipient As New Recipient

        'Start processing the email items (records)
        blnPrimaryEmailSuccess = True
        blnSecondaryEmailSuccess = True

        ' Each pass handles one audit row, indexed by intCtr. intCtr is also the row index later
        ' handed to ReplaceAuditTags.
        For intCtr = 0 To intTotalRecords - 1

            ' Reset and the explicit clears run before anything else for the row, so the previous
            ' row's recipients, body and sender do not leak into this one.
            objEmailMessageToSend.Reset()
            objEmailMessageToSend.Recipients.Clear()
            objEmailMessageToSend.BodyParts.Clear()

            blnEmailAttachments = False

            ' Both flags start True for every row. An ActionID that matches no Case below, such as
            ' 241 or 242, therefore sends no primary mail but still counts as a success: watchers
            ' run and the sent flag is updated.
            blnPrimaryEmailSuccess = True
            blnSecondaryEmailSuccess = True

            intChangeRequestID = CInt(objDataSet.Tables("AuditLog").Rows(intCtr).Item("ChangeRequestID"))

            ' A null LinkID becomes 0. The value is only passed on to LogMailDeliveryFailure as
            ' the parent change request.
            If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCtr).Item("LinkID")) Then
                intParentChangeRequestID = CInt(objDataSet.Tables("AuditLog").Rows(intCtr).Item("LinkID"))
            Else
                intParentChangeRequestID = 0
            End If


            ' Loading the change request gives QueueID, which selects the queue whose addresses
            ' and templates are used for sender names and watcher mail.
            objChangeRequestDetails.ChangeRequestID = intChangeRequestID
            objChangeRequestDetails.GetChangeRequestDetails()

            intSkillGroupID = objChangeRequestDetails.QueueID
            objQueueDetails.QueueID = intSkillGroupID
            objQueueDetails.GetQueueDetails()

            ' ActionID selects the branch in the Select Case below and, later, whether watcher
            ' mail goes out.
            intActionID = CInt(objDataSet.Tables("AuditLog").Rows(intCtr).Item("ActionID"))

            ' ActionCount, kept in intActionCount, keys this entry for attachments, failure
            ' logging and the sent flag.
            intActionCount = CInt(objDataSet.Tables("AuditLog").Rows(intCtr).Item("ActionCount"))

            'Get and add attachments
            objDataSetAttachments = GetAttachmentDetails(intActionCount, RecordType.ChangeRequest)
            ' GetAttachmentDetails is keyed by ActionCount, so attachments belong to this audit
            ' entry rather than to the change request as a whole.
            intTotalAttachments = objDataSetAttachments.Tables("Attachments").Rows.Count

            ' Attachments are cleared separately from Reset above, so files from the previous row
            ' are never re-sent.
            objEmailMessageToSend.Attachments.Clear()

            ' Emptied for rows without attachments. The delete at the end of the loop is only
            ' attempted when intTotalAttachments is non-zero.
            strEmailAttachmentPath = ""

            If intTotalAttachments <> 0 Then

                blnEmailAttachments = True

                ' A fresh GUID-named folder under strTempFolder gives each row its own place to
                ' write attachment files, so names from different rows cannot collide.
                strEmailAttachmentPath = strTempFolder & GUIDGen()

                Try

                    System.IO.Directory.CreateDirectory(strEmailAttachmentPath)

                Catch ex As Exception

                    ' If the folder cannot be created, all attachments for this row are dropped,
                    ' but the notification itself still goes out without them.
                    blnEmailAttachments = False

                    Call Logging.WriteToLogFile(strDebugLogFileName, DateAndTime.Now & ">> Igonoring all attachments: " & ex.Message.ToString)

                End Try

                If blnEmailAttachments = True Then

                    For intAttachmentCtr = 0 To intTotalAttachments - 1
                        ' Attachment rows with a null SeqNum are skipped. The others are fetched
                        ' one by one into the temporary folder by sequence number.
                        If Not IsDBNull(objDataSetAttachments.Tables("Attachments").Rows(intAttachmentCtr).Item("SeqNum")) Then

                            intSeqNum = CInt(objDataSetAttachments.Tables("Attachments").Rows(intAttachmentCtr).Item("SeqNum"))

                            ' GetAttachmentFromDB writes the file into strEmailAttachmentPath and
                            ' supplies the two file names checked next.
                            GetAttachmentFromDB(strEmailAttachmentPath, intActionCount, RecordType.ChangeRequest, intSeqNum, strRealFilename, strStoredFilename)

                            ' A file is attached only when both names came back non-empty;
                            ' otherwise that attachment is skipped and the loop continues.
                            If strRealFilename <> "" And strStoredFilename <> "" Then
                                objEmailMessageToSend.Attachments.Add(strRealFilename, strStoredFilename)
                            End If

                        End If
                    Next

                End If

            End If

            'Enforce State Checks From Individual Modules Rather Then From Audit Actions
            Select Case intActionID

                    'Change Request Open
                    'Change Request Resolve
                    'Change Request Close
                    'Change Request Emailed To Requestor (Client)
                    'Change Request Emailed To Recipient(s)

                Case 237, 238, 243, 244, 251

                    'Set the primary email variables
                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCtr).Item("Subject")) Then
                        ' A null Subject or Notes becomes an empty string, and either being empty
                        ' blocks the send in the check below.
                        strEmailSubject = CStr(objDataSet.Tables("AuditLog").Rows(intCtr).Item("Subject"))
                    Else
                        strEmailSubject = ""
                    End If

                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCtr).Item("Notes")) Then
                        strEmailMessage = CStr(objDataSet.Tables("AuditLog").Rows(intCtr).Item("Notes"))
                    Else
                        strEmailMessage = ""
                    End If

                    ' The flag is cleared before the switch, so an intEmailRequestors value other
                    ' than 1, 2 or 3 leaves it False and no requestor mail is sent.
                    blnAddRecipientToMessage = False

                    Select Case intEmailRequestors

                        Case 1
                            'Primary Email Address

                            If objChangeRequestDetails.Email <> "" Then
                                blnAddRecipientToMessage = True
                            End If

                        Case 2
                            'Secondary Email Address

                            If objChangeRequestDetails.ReqEmail <> "" Then
                                blnAddRecipientToMessage = True
                            End If

                        ' Mode 3 needs only one of the two addresses to be present. For example,
                        ' Email filled and ReqEmail empty still sets the flag.
                        Case 3

                            'BOTH Primary and Secondary
                            If objChangeRequestDetails.Email <> "" Then
                                blnAddRecipientToMessage = True
                            End If

                            If objChangeRequestDetails.ReqEmail <> "" Then
                                blnAddRecipientToMessage = True
                            End If

                    End Select

                    ' All four conditions must hold: subject, body, queue primary address and a
                    ' requestor address. If any fails, nothing is sent, yet the row still counts
                    ' as a success.
                    If strEmailSubject <> "" And strEmailMessage <> "" And objQueueDetails.PrimaryAddress <> "" And blnAddRecipientToMessage = True Then

                        ' The queue's PrimaryAddress goes through DecodeEmailAddress with False
                        ' for the address part. The display name comes from GetEmailFromName using
                        ' the assigned user's full name and the queue display name.
                        objEmailMessageToSend.From.Email = oMailOutUtils.DecodeEmailAddress(objQueueDetails.PrimaryAddress, False)
                        objEmailMessageToSend.From.Name = GetEmailFromName(objChangeRequestDetails.HDUserFullName, objQueueDetails.PrimaryDisplayName)

                        ' The logging BCC address is added first, on its own. The requestor and
                        ' the row's stored Cc and Bcc are added in the switch below.
                        oMailOutUtils.AddRecipients(objEmailMessageToSend, "", "", strLoggingBCCAddress)

                        ' MailCc and MailBcc are read only inside the send branch. They are also
                        ' what LogMailDeliveryFailure receives if the send fails.
                        If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCtr).Item("MailCc")) Then
                            strOrigEmailCc = CStr(objDataSet.Tables("AuditLog").Rows(intCtr).Item("MailCc"))
                        Else
                            strOrigEmailCc = ""
                        End If

                        If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCtr).Item("MailBcc")) Then
                            strOrigEmailBcc = CStr(objDataSet.Tables("AuditLog").Rows(intCtr).Item("MailBcc"))
                        Else
                            strOrigEmailBcc = ""
                        End If

                        Select Case intEmailRequestors
                            Case 1
                                'To Primary Email Address

                                strEmailAddress = objChangeRequestDetails.Email                                 'Requestor Email

                                oMailOutUtils.AddRecipients(objEmailMessageToSend, strEmailAddress, strOrigEmailCc, strOrigEmailBcc)

                            Case 2
                                'Secondary Email Address

                                strEmailAddress = objChangeRequestDetails.ReqEmail                                 'Requestor Email

                                oMailOutUtils.AddRecipients(objEmailMessageToSend, strEmailAddress, strOrigEmailCc, strOrigEmailBcc)

                            Case 3
                                'BOTH Primary and Secondary

                                strEmailAddress = objChangeRequestDetails.Email & ";" & objChangeRequestDetails.ReqEmail 'Requestor Email

                                ' Both addresses are joined with a semicolon into one To string.
                                ' For example, Email A and ReqEmail B give "A;B", which
                                ' AddRecipients receives as a single value.
                                oMailOutUtils.AddRecipients(objEmailMessageToSend, strEmailAddress, strOrigEmailCc, strOrigEmailBcc)

                        End Select

                        objEmailMessageToSend.Subject = strEmailSubject

                        ' When blnCheckBodyForHTML is set and the body does not already test as
                        ' HTML, special characters are converted and each vbCr becomes "<br>". For
                        ' example, "Line1" & vbCrLf & "Line2" ends up as "Line1<br>" & vbLf &
                        ' "Line2" after the replace.
                        If blnCheckBodyForHTML = True Then
                            If oUtils1.HTMLCheck(strEmailMessage) = False Then
                                strEmailMessage = Replace(oUtils1.ConvertToSpecialChars(strEmailMessage), vbCr, "<br>")
                            End If
                        End If 'Check Body For HTML

                        ' Branding runs after the HTML conversion, so whatever it adds is not
                        ' passed through ConvertToSpecialChars.
                        strEmailMessage = Branding(strEmailMessage, blnBranding)

                        ' The body is always added as HTML, which is why plain text was converted
                        ' above.
                        objEmailMessageToSend.BodyParts.Add(strEmailMessage, BodyPartFormat.HTML)

                        ' ActionID 238 is sent only when blnEmailResolveAndClose is set. Otherwise
                        ' nothing is sent, the success flag stays True, and the row is still
                        ' marked as sent.
                        If intActionID = 238 Then
                            If blnEmailResolveAndClose = True Then
                                ' The final True argument is the send-from-list option noted at
                                ' the end of the line. Retries are governed by intNumSMTPRetries
                                ' inside SendEmailObject.
                                blnPrimaryEmailSuccess = oMailOutUtils.SendEmailObject(objEmailMessageToSend, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True) 'True=SEND FROM LIST
                                If blnPrimaryEmailSuccess = False Then
                                    ' The Boolean returned by LogMailDeliveryFailure replaces the
                                    ' send result. When it returns True, watchers still run and
                                    ' UpdateSendMailFlag marks the row, just as if the mail had
                                    ' gone out.
                                    blnPrimaryEmailSuccess = LogMailDeliveryFailure(intActionCount, intChangeRequestID, RecordType.ChangeRequest, intParentChangeRequestID, strEmailAddress, strOrigEmailCc, strOrigEmailBcc, strEmailSubject, strEmailMessage, oMailOutUtils.SendMailErrorMessage)
                                End If
                            End If
                        Else
                            blnPrimaryEmailSuccess = oMailOutUtils.SendEmailObject(objEmailMessageToSend, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True) 'True=SEND FROM LIST
                            If blnPrimaryEmailSuccess = False Then
                                blnPrimaryEmailSuccess = LogMailDeliveryFailure(intActionCount, intChangeRequestID, RecordType.ChangeRequest, intParentChangeRequestID, strEmailAddress, strOrigEmailCc, strOrigEmailBcc, strEmailSubject, strEmailMessage, oMailOutUtils.SendMailErrorMessage)
                            End If
                        End If

                    End If 'Send Primary?

                    'Change Request Emailed To Client
                    'Change Request Approver Notification (259), Email Approver (260)

                Case 248, 249, 259, 260

                    'Set the secondary email variables
                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCtr).Item("Subject")) Then
                        ' These actions address whoever is stored in MailTo rather than the
                        ' requestor, so no intEmailRequestors check applies.
                        strEmailSubject = CStr(objDataSet.Tables("AuditLog").Rows(intCtr).Item("Subject"))
                    Else
                        strEmailSubject = ""
                    End If

                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCtr).Item("Notes")) Then
                        strEmailMessage = CStr(objDataSet.Tables("AuditLog").Rows(intCtr).Item("Notes"))
                    Else
                        strEmailMessage = ""
                    End If

                    ' Only subject, body and queue primary address are required. A missing MailTo
                    ' does not stop the send, because the error address is substituted below.
                    If strEmailSubject <> "" And strEmailMessage <> "" And objQueueDetails.PrimaryAddress <> "" Then

                        ' Here PrimaryAddress is assigned without DecodeEmailAddress, unlike the
                        ' requestor branch above.
                        objEmailMessageToSend.From.Email = objQueueDetails.PrimaryAddress
                        objEmailMessageToSend.From.Name = GetEmailFromName(objChangeRequestDetails.HDUserFullName, objQueueDetails.PrimaryDisplayName)

                        oMailOutUtils.AddRecipients(objEmailMessageToSend, "", "", strLoggingBCCAddress)

                        If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCtr).Item("MailCc")) Then
                            strOrigEmailCc = CStr(objDataSet.Tables("AuditLog").Rows(intCtr).Item("MailCc"))
                        Else
                            strOrigEmailCc = ""
                        End If

                        If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCtr).Item("MailBcc")) Then
                            strOrigEmailBcc = CStr(objDataSet.Tables("AuditLog").Rows(intCtr).Item("MailBcc"))
                        Else
                            strOrigEmailBcc = ""
                        End If

                        ' OrElse matters here: the DBNull test short-circuits, so a null MailTo is
                        ' never compared with "". A null or empty MailTo sends to strErrorEmail
                        ' with a marked subject. For example, "Approval needed" becomes "No To:
                        ' Address Specified - Approval needed".
                        If IsDBNull(objDataSet.Tables("AuditLog").Rows(intCtr).Item("MailTo")) OrElse objDataSet.Tables("AuditLog").Rows(intCtr).Item("MailTo") = "" Then
                            strEmailAddress = strErrorEmail
                            strEmailSubject = "No To: Address Specified - " & strEmailSubject
                        Else
                            strEmailAddress = CStr(objDataSet.Tables("AuditLog").Rows(intCtr).Item("MailTo"))
                        End If

                        ' The To address here is either the row's MailTo or the error address,
                        ' with the row's Cc and Bcc alongside the logging BCC added earlier.
                        oMailOutUtils.AddRecipients(objEmailMessageToSend, strEmailAddress, strOrigEmailCc, strOrigEmailBcc)

                        objEmailMessageToSend.Subject = strEmailSubject

                        If blnCheckBodyForHTML = True Then
                            If oUtils1.HTMLCheck(strEmailMessage) = False Then
                                strEmailMessage = Replace(oUtils1.ConvertToSpecialChars(strEmailMessage), vbCr, "<br>")
                            End If
                        End If 'Check Body For HTML

                        strEmailMessage = Branding(strEmailMessage, blnBranding)

                        objEmailMessageToSend.BodyParts.Add(strEmailMessage, BodyPartFormat.HTML)

                        ' Same send-and-log pattern as the primary branch. A True from
                        ' LogMailDeliveryFailure lets the row be flagged as sent.
                        blnPrimaryEmailSuccess = oMailOutUtils.SendEmailObject(objEmailMessageToSend, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True) 'True = SEND FROM LIST
                        If blnPrimaryEmailSuccess = False Then
                            blnPrimaryEmailSuccess = LogMailDeliveryFailure(intActionCount, intChangeRequestID, RecordType.ChangeRequest, intParentChangeRequestID, strEmailAddress, strOrigEmailCc, strOrigEmailBcc, strEmailSubject, strEmailMessage, oMailOutUtils.SendMailErrorMessage)
                        End If

                    End If


                    'Change Request Due Date Notification
                    'Change Request Estimated Solution Date Notification
                    'Change Request Assignment Alert

                Case 245, 246, 247

                    'Set the primary email variables
                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCtr).Item("Subject")) Then
                        ' Due date, estimated solution date and assignment alerts go to the person
                        ' working the change request, not to the requestor or MailTo.
                        strEmailSubject = CStr(objDataSet.Tables("AuditLog").Rows(intCtr).Item("Subject"))
                    Else
                        strEmailSubject = ""
                    End If

                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCtr).Item("Notes")) Then
                        strEmailMessage = CStr(objDataSet.Tables("AuditLog").Rows(intCtr).Item("Notes"))
                    Else
                        strEmailMessage = ""
                    End If

                    If objQueueDetails.PrimaryAddress <> "" And strEmailSubject <> "" And strEmailMessage <> "" Then

                        ' The change request is reloaded by the same ID before the assignee's
                        ' address is read.
                        objChangeRequestDetails.ChangeRequestID = intChangeRequestID
                        objChangeRequestDetails.GetChangeRequestDetails()

                        strEmailAddress = "" 'Always replace the email address to account for errant interface agents introducing a primary Cc or Bcc address that is the same as the assigned user.

                        ' The assigned user's email is preferred. If it is empty, the queue's
                        ' SecondaryAddress is used. If both are empty, the check below skips the
                        ' send and the row still counts as a success.
                        If objChangeRequestDetails.UserEmail <> "" Then
                            strEmailAddress = objChangeRequestDetails.UserEmail
                        Else
                            strEmailAddress = objQueueDetails.SecondaryAddress
                        End If

                        ' Cc and Bcc are blanked instead of read from the row, so only the
                        ' assignee and the logging BCC get this mail, and any failure log shows
                        ' empty Cc and Bcc.
                        strOrigEmailCc = ""
                        strOrigEmailBcc = ""

                        If strEmailAddress <> "" Then

                            ' Each of the three actions writes its own debug line naming the
                            ' recipient, then all three share the same send path.
                            If intActionID = 245 Then
                                Call Logging.WriteToLogFile(strDebugLogFileName, DateAndTime.Now & ">> Due Date notification about to be sent to: " & strEmailAddress)
                            End If

                            If intActionID = 246 Then
                                Call Logging.WriteToLogFile(strDebugLogFileName, DateAndTime.Now & ">> Estimated Solution Date notification about to be sent to: " & strEmailAddress)
                            End If

                            If intActionID = 247 Then
                                Call Logging.WriteToLogFile(strDebugLogFileName, DateAndTime.Now & ">> Change Request Assignment Alert about to be sent to: " & strEmailAddress)
                            End If

                            oMailOutUtils.AddRecipients(objEmailMessageToSend, strEmailAddress, "", "")
                            oMailOutUtils.AddRecipients(objEmailMessageToSend, "", "", strLoggingBCCAddress)

                            objEmailMessageToSend.From.Email = objQueueDetails.PrimaryAddress
                            ' No user name is passed for these alerts, so the sender name comes
                            ' from the queue display name alone.
                            objEmailMessageToSend.From.Name = GetEmailFromName("", objQueueDetails.PrimaryDisplayName)

                            objEmailMessageToSend.Subject = strEmailSubject

                            If blnCheckBodyForHTML = True Then
                                If oUtils1.HTMLCheck(strEmailMessage) = False Then
                                    strEmailMessage = Replace(oUtils1.ConvertToSpecialChars(strEmailMessage), vbCr, "<br>")
                                End If
                            End If 'Check Body For HTML

                            strEmailMessage = Branding(strEmailMessage, blnBranding)
                            objEmailMessageToSend.BodyParts.Add(strEmailMessage, BodyPartFormat.HTML)

                            blnPrimaryEmailSuccess = oMailOutUtils.SendEmailObject(objEmailMessageToSend, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True) 'True=SEND FROM LIST
                            If blnPrimaryEmailSuccess = False Then
                                blnPrimaryEmailSuccess = LogMailDeliveryFailure(intActionCount, intChangeRequestID, RecordType.ChangeRequest, intParentChangeRequestID, strEmailAddress, strOrigEmailCc, strOrigEmailBcc, strEmailSubject, strEmailMessage, oMailOutUtils.SendMailErrorMessage)
                            End If

                        End If

                    End If

                    'Change Request Post Date Notification

                Case 255

                    'Set the email variables
                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCtr).Item("Subject")) Then
                        strEmailSubject = CStr(objDataSet.Tables("AuditLog").Rows(intCtr).Item("Subject"))
                    Else
                        strEmailSubject = ""
                    End If

                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCtr).Item("Notes")) Then
                        strEmailMessage = CStr(objDataSet.Tables("AuditLog").Rows(intCtr).Item("Notes"))
                    Else
                        strEmailMessage = ""
                    End If

                    ' A fax needs only a subject plus a sender. The sender is either
                    ' strFaxSMTPFrom or the queue primary address; an empty Notes does not block
                    ' it.
                    If strEmailSubject <> "" And (objQueueDetails.PrimaryAddress <> "" Or strFaxSMTPFrom <> "") Then

                        ' When strFaxSMTPFrom is set, only the address is assigned and no display
                        ' name is set. The queue sender with a name is used only as the fallback.
                        If strFaxSMTPFrom <> "" Then
                            objEmailMessageToSend.From.Email = strFaxSMTPFrom
                        Else
                            objEmailMessageToSend.From.Email = objQueueDetails.PrimaryAddress
                            objEmailMessageToSend.From.Name = GetEmailFromName(objChangeRequestDetails.HDUserFullName, objQueueDetails.PrimaryDisplayName)
                        End If

                        If IsDBNull(objDataSet.Tables("AuditLog").Rows(intCtr).Item("MailTo")) OrElse objDataSet.Tables("AuditLog").Rows(intCtr).Item("MailTo") = "" Then
                            strEmailAddress = strErrorEmail
                            strEmailSubject = "No To: Address Specified - " & strEmailSubject
                        Else
                            ' Spaces are stripped from MailTo before it is wrapped in the fax
                            ' prefix and suffix. For example, "12 34 56" becomes
                            ' strFaxAddressPrefix & "123456" & strFaxAddressSuffix.
                            strEmailAddress = strFaxAddressPrefix & Replace(CStr(objDataSet.Tables("AuditLog").Rows(intCtr).Item("MailTo")), " ", "") & strFaxAddressSuffix
                        End If

                        If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCtr).Item("MailCc")) Then
                            strOrigEmailCc = CStr(objDataSet.Tables("AuditLog").Rows(intCtr).Item("MailCc"))
                        Else
                            strOrigEmailCc = ""
                        End If

                        If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCtr).Item("MailBcc")) Then
                            strOrigEmailBcc = CStr(objDataSet.Tables("AuditLog").Rows(intCtr).Item("MailBcc"))
                        Else
                            strOrigEmailBcc = ""
                        End If

                        ' Fax rows do not add the logging BCC address that the other branches add;
                        ' only the To, Cc and Bcc built here are used.
                        oMailOutUtils.AddRecipients(objEmailMessageToSend, strEmailAddress, strOrigEmailCc, strOrigEmailBcc)

                        objEmailMessageToSend.Subject = strEmailSubject

                        ' intFaxCodeBase 0 leaves the body unchanged. 1 wraps it in html and head
                        ' tags before it is either saved to a file or sent as the body.
                        Select Case intFaxCodeBase
                            Case 0  'Require fax code to be embedded in email body message - deprecated 

                            Case 1  'Strip fax code from email body message wrap the body message in HTML and embed it in the output file
                                strEmailMessage = "<html><head><title></title></head>" & strEmailMessage & "</html>"

                        End Select

                        Dim strFaxAttachmentPath As String = ""
                        ' In attachment mode the body is written to a file and sent as the first
                        ' attachment, and the message body is left empty.
                        If blnFaxSendAsAttachment = True Then
                            Call Logging.WriteToLogFile(strDebugLogFileName, DateAndTime.Now & ">> Sending Fax As Attachment")

                            ' The fax file gets its own GUID-named folder, separate from the row's
                            ' attachment folder, and is removed after the send.
                            strFaxAttachmentPath = strTempFolder & GUIDGen()

                            Try

                                ' A failure here is only logged. FaxToFile is still called, and
                                ' Fax.htm is attached only if it reports a file name.
                                System.IO.Directory.CreateDirectory(strFaxAttachmentPath)

                            Catch ex As Exception
                                Call Logging.WriteToLogFile(strDebugLogFileName, DateAndTime.Now & ">> Failed to create temporary folder for Fax: " & ex.Source & " - " & ex.Message)
                            End Try

                            'Backup the attachments added above to the temporary email object
                            Dim objEmailMessageBackup As New EmailMessage
                            Dim intBackupCtr As Integer

                            intBackupCtr = 0

                            ' Existing attachments are copied aside so the list can be rebuilt
                            ' with the fax file in first place.
                            For intBackupCtr = 0 To objEmailMessageToSend.Attachments.Count - 1
                                objEmailMessageBackup.Attachments.Add(objEmailMessageToSend.Attachments(intBackupCtr))
                            Next

                            ' The list is emptied before Fax.htm is added, which puts the fax page
                            ' ahead of every other attachment.
                            objEmailMessageToSend.Attachments.Clear()

                            'Save main email as htm file
                            FaxToFile(strEmailMessage, strFaxAttachmentPath, intActionCount, 0, strRealFilename)

                            ' Fax.htm is attached only when FaxToFile has filled strRealFilename.
                            If strRealFilename <> "" Then
                                objEmailMessageToSend.Attachments.Add(strRealFilename, "Fax.htm")
                            End If

                            'Add backup attachments
                            For intBackupCtr = 0 To objEmailMessageBackup.Attachments.Count - 1
                                ' The earlier attachments are put back after Fax.htm, keeping
                                ' their original order.
                                objEmailMessageToSend.Attachments.Add(objEmailMessageBackup.Attachments(intBackupCtr))
                            Next

                            ' The body is emptied because its content now travels in Fax.htm. This
                            ' empty text is what the body part and any failure log receive.
                            strEmailMessage = ""

                            objEmailMessageBackup = Nothing

                        End If

                        ' intFaxFormat decides whether the body part is marked as HTML (0) or
                        ' plain text (1).
                        Select Case intFaxFormat

                            Case 0

                                objEmailMessageToSend.BodyParts.Add(strEmailMessage, BodyPartFormat.HTML)

                            Case 1

                                objEmailMessageToSend.BodyParts.Add(strEmailMessage, BodyPartFormat.Plain)

                        End Select

                        ' The transfer encoding is applied to BodyParts(0), the part added just
                        ' above, according to intFaxEncoding: 0 seven-bit, 1 Base64, 2
                        ' quoted-printable.
                        Select Case intFaxEncoding

                            Case 0

                                objEmailMessageToSend.BodyParts(0).Encoding = BodyPartEncoding.SevenBit

                            Case 1

                                objEmailMessageToSend.BodyParts(0).Encoding = BodyPartEncoding.Base64

                            Case 2

                                objEmailMessageToSend.BodyParts(0).Encoding = BodyPartEncoding.QuotedPrintable

                        End Select

                        ' Faxes go through SendFaxObject with the separate fax SMTP server, port,
                        ' authentication and TLS settings. Only the SMTP log settings are shared
                        ' with ordinary mail.
                        blnPrimaryEmailSuccess = oMailOutUtils.SendFaxObject(objEmailMessageToSend, strFaxSMTPServer, intFaxSMTPPort, intFaxSMTPAuthentication, strFaxSMTPAccount, strFaxSMTPPassword, intFAXSMTPSSLTLS, blnFAXSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, True)

                        If blnPrimaryEmailSuccess = False Then
                            blnPrimaryEmailSuccess = LogMailDeliveryFailure(intActionCount, intChangeRequestID, RecordType.ChangeRequest, intParentChangeRequestID, strEmailAddress, strOrigEmailCc, strOrigEmailBcc, strEmailSubject, strEmailMessage, oMailOutUtils.SendMailErrorMessage)
                        End If

                        ' The fax folder is removed after the send whether or not it succeeded. A
                        ' failed delete is only logged.
                        If strFaxAttachmentPath <> "" Then
                            Try
                                System.IO.Directory.Delete(strFaxAttachmentPath, True)
                            Catch ex As Exception
                                Call Logging.WriteToLogFile(strDebugLogFileName, DateAndTime.Now & ">> Failed to remove temporary folder for Fax: " & ex.Source & " - " & ex.Message)
                            End Try
                        End If

                    End If ' primary address


                ' Any negative ActionID takes this branch. Sender, recipients, subject and body
                ' all come from the audit row instead of the queue.
                Case Is < 0
                    'CUSTOM FEATURES BEGIN

                    'Set the secondary email variables
                    Dim strEmailSentFrom As String = ""

                    ' MailFrom is required here. With no sender the row is only logged as not
                    ' meeting the minimum requirements, and it still counts as a success.
                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCtr).Item("MailFrom")) Then
                        strEmailSentFrom = CStr(objDataSet.Tables("AuditLog").Rows(intCtr).Item("MailFrom"))
                    Else
                        strEmailSentFrom = ""
                    End If

                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCtr).Item("Subject")) Then
                        strEmailSubject = CStr(objDataSet.Tables("AuditLog").Rows(intCtr).Item("Subject"))
                    Else
                        strEmailSubject = ""
                    End If

                    ' As in the other branches, an empty MailTo is replaced by strErrorEmail with
                    ' a marked subject. The To check in the condition below therefore fails only
                    ' if strErrorEmail is itself empty.
                    If IsDBNull(objDataSet.Tables("AuditLog").Rows(intCtr).Item("MailTo")) OrElse objDataSet.Tables("AuditLog").Rows(intCtr).Item("MailTo") = "" Then
                        strEmailAddress = strErrorEmail
                        strEmailSubject = "No To: Address Specified - " & strEmailSubject
                    Else
                        strEmailAddress = CStr(objDataSet.Tables("AuditLog").Rows(intCtr).Item("MailTo"))
                    End If

                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCtr).Item("Notes")) Then
                        strEmailMessage = CStr(objDataSet.Tables("AuditLog").Rows(intCtr).Item("Notes"))
                    Else
                        strEmailMessage = ""
                    End If

                    ' All four values must be non-empty. Otherwise the else branch logs the
                    ' ActionCount and nothing is sent.
                    If strEmailSentFrom <> "" And strEmailAddress <> "" And strEmailSubject <> "" And strEmailMessage <> "" Then
                        Call Logging.WriteToLogFile(strDebugLogFileName, DateAndTime.Now & ">> Special Feature - About To Send Email (Audit Log: " & intActionCount.ToString & ") To: " & strEmailAddress)

                        oMailOutUtils.AddRecipients(objEmailMessageToSend, "", "", strLoggingBCCAddress)

                        If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCtr).Item("MailCc")) Then
                            strOrigEmailCc = CStr(objDataSet.Tables("AuditLog").Rows(intCtr).Item("MailCc"))
                        Else
                            strOrigEmailCc = ""
                        End If

                        If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCtr).Item("MailBcc")) Then
                            strOrigEmailBcc = CStr(objDataSet.Tables("AuditLog").Rows(intCtr).Item("MailBcc"))
                        Else
                            strOrigEmailBcc = ""
                        End If

                        oMailOutUtils.AddRecipients(objEmailMessageToSend, strEmailAddress, strOrigEmailCc, strOrigEmailBcc)

                        ' The same MailFrom string is decoded twice: False for the address part
                        ' and True for the display name.
                        objEmailMessageToSend.From.Email = oMailOutUtils.DecodeEmailAddress(strEmailSentFrom, False)
                        objEmailMessageToSend.From.Name = oMailOutUtils.DecodeEmailAddress(strEmailSentFrom, True)

                        objEmailMessageToSend.Subject = strEmailSubject

                        If blnCheckBodyForHTML = True Then
                            If oUtils1.HTMLCheck(strEmailMessage) = False Then
                                strEmailMessage = Replace(oUtils1.ConvertToSpecialChars(strEmailMessage), vbCr, "<br>")
                            End If
                        End If 'Check Body For HTML
                        strEmailMessage = Branding(strEmailMessage, blnBranding)

                        objEmailMessageToSend.BodyParts.Add(strEmailMessage, BodyPartFormat.HTML)

                        blnPrimaryEmailSuccess = oMailOutUtils.SendEmailObject(objEmailMessageToSend, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True) 'True=SEND FROM LIST
                        If blnPrimaryEmailSuccess = False Then
                            blnPrimaryEmailSuccess = LogMailDeliveryFailure(intActionCount, intChangeRequestID, RecordType.ChangeRequest, intParentChangeRequestID, strEmailAddress, strOrigEmailCc, strOrigEmailBcc, strEmailSubject, strEmailMessage, oMailOutUtils.SendMailErrorMessage)
                        End If

                    Else

                        Call Logging.WriteToLogFile(strDebugLogFileName, DateAndTime.Now & ">> Special Feature - About To Send Email Failed (Audit Log: " & intActionCount.ToString & ") - Minimum Email Requirements Were Not Met")

                    End If


                    'CUSTOM FEATURES END

            End Select

            'Change Request Watchers
            Dim blnSendWatcherEmailFailureMessage As Boolean = False
            ' Declared inside the loop and reset at each watcher stage, so failures are gathered
            ' per watcher list, not across rows.
            Dim strWatcherEmailBody As String = ""

            ' Watcher mail depends only on the primary result. A row whose primary send was
            ' skipped still reaches this point, because the flag started True.
            If blnPrimaryEmailSuccess = True Then
                'It is assumed that the client has received the initial primary email

                objEmailMessageToSend.Reset()
                ' The message is cleared of the primary mail's recipients and body before any
                ' watcher mail is built.
                objEmailMessageToSend.Recipients.Clear()
                objEmailMessageToSend.BodyParts.Clear()

                'NEW CHANGE REQUEST WATCHER QUEUE
                'Note that a watcher queue may be collapsed here and in the interim the pointer to the primary queue id 
                'for this watcher may have been reassigned as WatcherQueueID

                If intActionID = 242 Then

                    ' ActionID 242 goes to the new change request watchers of the queue. It is the
                    ' only watcher stage that does not depend on hshWatcherActions.
                    blnSendWatcherEmailFailureMessage = False
                    strWatcherEmailBody = "New Change Request Watcher Mail Delivery Failure: <br><br>"

                    intSkillGroupID = objChangeRequestDetails.QueueID
                    objWDataSet.Clear()
                    ' objWDataSet is shared outside this method; it is cleared and replaced by the
                    ' watcher list for the change request's current QueueID.
                    objWDataSet = GetNewCallQueueWatchers(intSkillGroupID)

                    ' Watcher mail uses the queue's QW templates, not the audit row's Subject and
                    ' Notes, after audit tags are replaced.
                    strEmailSubject = objQueueDetails.QWSubject
                    strEmailMessage = objQueueDetails.QWMessage

                    ' ReplaceAuditTags gets intCtr, the row index into the AuditLog table, not the
                    ' ActionCount value held in intActionCount.
                    strEmailSubject = ReplaceAuditTags(strEmailSubject, intCtr, RecordType.ChangeRequest)
                    strEmailMessage = ReplaceAuditTags(strEmailMessage, intCtr, RecordType.ChangeRequest)

                    ' The list is expected in a table named "Watchers" with an "Email" column. An
                    ' empty list sends nothing and logs nothing.
                    intTotalWatchers = objWDataSet.Tables("Watchers").Rows.Count

                    For intWatcherCtr = 0 To intTotalWatchers - 1

                        strWatcher = CStr(objWDataSet.Tables("Watchers").Rows(intWatcherCtr).Item("Email"))
                        ' A watcher with an empty address, or a queue with no primary address or
                        ' empty templates, is skipped without logging.
                        If objQueueDetails.PrimaryAddress <> "" And strWatcher <> "" And strEmailSubject <> "" And strEmailMessage <> "" Then

                            ' Each watcher gets a separately built message addressed to that
                            ' watcher plus the logging BCC.
                            objEmailMessageToSend.Reset()
                            objEmailMessageToSend.Recipients.Clear()
                            objEmailMessageToSend.BodyParts.Clear()

                            oMailOutUtils.AddRecipients(objEmailMessageToSend, strWatcher, "", "")
                            oMailOutUtils.AddRecipients(objEmailMessageToSend, "", "", strLoggingBCCAddress)

                            objEmailMessageToSend.From.Email = objQueueDetails.PrimaryAddress
                            objEmailMessageToSend.From.Name = GetEmailFromName("", objQueueDetails.PrimaryDisplayName)

                            objEmailMessageToSend.Subject = strEmailSubject

                            ' The per-watcher copy keeps strEmailMessage unconverted, so each
                            ' watcher in the loop starts from the same template text.
                            Dim strWatcherMessage As String = strEmailMessage
                            If blnCheckBodyForHTML = True Then
                                If oUtils1.HTMLCheck(strEmailMessage) = False Then
                                    ' Watcher mail is never passed through Branding.
                                    strWatcherMessage = Replace(oUtils1.ConvertToSpecialChars(strEmailMessage), vbCr, "<br>")
                                End If
                            End If 'Check Body For HTML

                            objEmailMessageToSend.BodyParts.Add(strWatcherMessage, BodyPartFormat.HTML)

                            Call Logging.WriteToLogFile(strDebugLogFileName, DateAndTime.Now & ">> New Change Request Queue Watcher Message about to be sent to: " & strWatcher)

                            blnSecondaryEmailSuccess = oMailOutUtils.SendEmailObject(objEmailMessageToSend, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True) 'True=SEND FROM LIST
                            If blnSecondaryEmailSuccess = False Then
                                blnSendWatcherEmailFailureMessage = True
                                strWatcherEmailBody = strWatcherEmailBody & "Recipient: " & strWatcher & " - " & oMailOutUtils.SendMailErrorMessage & "<br>"
                            End If
                        End If

                    Next

                    ' Failures in one watcher list are gathered into one body and logged once.
                    ' They never change blnPrimaryEmailSuccess or the sent flag.
                    If blnSendWatcherEmailFailureMessage = True Then
                        LogMailDeliveryFailure(intActionCount, intChangeRequestID, RecordType.ChangeRequest, intParentChangeRequestID, "", "", "", strEmailSubject, strEmailMessage, strWatcherEmailBody)
                    End If

                End If

                ' INITIAL QUEUE WATCHER


                blnSendGroupEmail = False

                ' hshWatcherActions maps an ActionID string to a value. Only a numeric value equal
                ' to 1 turns on queue, group, record and owner watcher mail. For example, an entry
                ' "243" → "1" would enable it for action 243, while "243" → "yes" would not.
                If hshWatcherActions.ContainsKey(intActionID.ToString) Then
                    If IsNumeric(hshWatcherActions.Item(intActionID.ToString)) Then
                        If CInt(hshWatcherActions.Item(intActionID.ToString)) = 1 Then
                            blnSendGroupEmail = True
                        End If
                    End If
                End If

                If blnSendGroupEmail = True Then

                    ' Inside this block, four watcher stages run in order: queue watchers, queue
                    ' group watchers, change request watchers, then the owner. Each stage reloads
                    ' its own template and restarts its failure text.
                    blnSendWatcherEmailFailureMessage = False
                    strWatcherEmailBody = "Queue Watcher Mail Delivery Failure: <br><br>"

                    intSkillGroupID = objChangeRequestDetails.QueueID
                    objWDataSet.Clear()
                    ' GetQueueWatchers is keyed by the change request's QueueID and uses the same
                    ' QW templates as the 242 stage.
                    objWDataSet = GetQueueWatchers(intSkillGroupID)

                    strEmailSubject = objQueueDetails.QWSubject
                    strEmailMessage = objQueueDetails.QWMessage

                    strEmailSubject = ReplaceAuditTags(strEmailSubject, intCtr, RecordType.ChangeRequest)
                    strEmailMessage = ReplaceAuditTags(strEmailMessage, intCtr, RecordType.ChangeRequest)

                    intTotalWatchers = objWDataSet.Tables("Watchers").Rows.Count

                    For intWatcherCtr = 0 To intTotalWatchers - 1

                        strWatcher = CStr(objWDataSet.Tables("Watchers").Rows(intWatcherCtr).Item("Email"))
                        If objQueueDetails.PrimaryAddress <> "" And strWatcher <> "" And strEmailSubject <> "" And strEmailMessage <> "" Then

                            objEmailMessageToSend.Reset()
                            objEmailMessageToSend.Recipients.Clear()
                            objEmailMessageToSend.BodyParts.Clear()

                            oMailOutUtils.AddRecipients(objEmailMessageToSend, strWatcher, "", "")
                            oMailOutUtils.AddRecipients(objEmailMessageToSend, "", "", strLoggingBCCAddress)

                            objEmailMessageToSend.From.Email = objQueueDetails.PrimaryAddress
                            objEmailMessageToSend.From.Name = GetEmailFromName("", objQueueDetails.PrimaryDisplayName)

                            objEmailMessageToSend.Subject = strEmailSubject

                            Dim strWatcherMessage As String = strEmailMessage
                            If blnCheckBodyForHTML = True Then
                                If oUtils1.HTMLCheck(strEmailMessage) = False Then
                                    strWatcherMessage = Replace(oUtils1.ConvertToSpecialChars(strEmailMessage), vbCr, "<br>")
                                End If
                            End If 'Check Body For HTML

                            objEmailMessageToSend.BodyParts.Add(strWatcherMessage, BodyPartFormat.HTML)

                            Call Logging.WriteToLogFile(strDebugLogFileName, DateAndTime.Now & ">> Queue Watcher Message about to be sent to: " & strWatcher)

                            blnSecondaryEmailSuccess = oMailOutUtils.SendEmailObject(objEmailMessageToSend, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True) 'True=SEND FROM LIST
                            If blnSecondaryEmailSuccess = False Then
                                blnSendWatcherEmailFailureMessage = True
                                strWatcherEmailBody = strWatcherEmailBody & "Recipient: " & strWatcher & " - " & oMailOutUtils.SendMailErrorMessage & "<br>"
                            End If
                        End If

                    Next

                    If blnSendWatcherEmailFailureMessage = True Then
                        LogMailDeliveryFailure(intActionCount, intChangeRequestID, RecordType.ChangeRequest, intParentChangeRequestID, "", "", "", strEmailSubject, strEmailMessage, strWatcherEmailBody)
                    End If

                    blnSendWatcherEmailFailureMessage = False
                    strWatcherEmailBody = "Queue Group Watcher Mail Delivery Failure: <br><br>"

                    intSkillGroupID = objChangeRequestDetails.QueueID
                    ' Group watchers are selected by QueueID together with the change request's
                    ' SkillGroupID as the subtype.
                    intSubType = objChangeRequestDetails.SkillGroupID
                    objWDataSet.Clear()

                    objWDataSet = GetQueueGroupWatchers(intSkillGroupID, intSubType)

                    ' Group watchers use the GW templates after tag replacement, so their subject
                    ' and body can differ from queue watchers'.
                    strEmailSubject = objQueueDetails.GWSubject
                    strEmailMessage = objQueueDetails.GWMessage

                    strEmailSubject = ReplaceAuditTags(strEmailSubject, intCtr, RecordType.ChangeRequest)
                    strEmailMessage = ReplaceAuditTags(strEmailMessage, intCtr, RecordType.ChangeRequest)

                    intTotalWatchers = objWDataSet.Tables("Watchers").Rows.Count

                    For intWatcherCtr = 0 To intTotalWatchers - 1

                        strWatcher = CStr(objWDataSet.Tables("Watchers").Rows(intWatcherCtr).Item("Email"))
                        If objQueueDetails.PrimaryAddress <> "" And strWatcher <> "" And strEmailSubject <> "" And strEmailMessage <> "" Then

                            objEmailMessageToSend.Reset()
                            objEmailMessageToSend.Recipients.Clear()
                            objEmailMessageToSend.BodyParts.Clear()

                            oMailOutUtils.AddRecipients(objEmailMessageToSend, strWatcher, "", "")
                            oMailOutUtils.AddRecipients(objEmailMessageToSend, "", "", strLoggingBCCAddress)

                            objEmailMessageToSend.From.Email = objQueueDetails.PrimaryAddress
                            objEmailMessageToSend.From.Name = GetEmailFromName("", objQueueDetails.PrimaryDisplayName)

                            objEmailMessageToSend.Subject = strEmailSubject

                            Dim strWatcherMessage As String = strEmailMessage
                            If blnCheckBodyForHTML = True Then
                                If oUtils1.HTMLCheck(strEmailMessage) = False Then
                                    strWatcherMessage = Replace(oUtils1.ConvertToSpecialChars(strEmailMessage), vbCr, "<br>")
                                End If
                            End If 'Check Body For HTML

                            objEmailMessageToSend.BodyParts.Add(strWatcherMessage, BodyPartFormat.HTML)

                            Call Logging.WriteToLogFile(strDebugLogFileName, DateAndTime.Now & ">> Queue Group Watcher Message about to be sent to: " & strWatcher)

                            blnSecondaryEmailSuccess = oMailOutUtils.SendEmailObject(objEmailMessageToSend, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True) 'True=SEND FROM LIST
                            If blnSecondaryEmailSuccess = False Then
                                blnSendWatcherEmailFailureMessage = True
                                strWatcherEmailBody = strWatcherEmailBody & "Recipient: " & strWatcher & " - " & oMailOutUtils.SendMailErrorMessage & "<br>"
                            End If
                        End If

                    Next

                    If blnSendWatcherEmailFailureMessage = True Then
                        LogMailDeliveryFailure(intActionCount, intChangeRequestID, RecordType.ChangeRequest, intParentChangeRequestID, "", "", "", strEmailSubject, strEmailMessage, strWatcherEmailBody)
                    End If

                    ' From here on, the subject and body are the CW templates. The owner stages
                    ' below reuse them as they stand.
                    blnSendWatcherEmailFailureMessage = False
                    strWatcherEmailBody = "Change Request Watcher Mail Delivery Failure: <br><br>"

                    objWDataSet.Clear()
                    ' GetRecordWatchers is keyed by the change request ID, not the queue, so these
                    ' are watchers of this record alone.
                    objWDataSet = GetRecordWatchers(intChangeRequestID, 4)

                    strEmailSubject = objQueueDetails.CWSubject
                    strEmailMessage = objQueueDetails.CWMessage

                    strEmailSubject = ReplaceAuditTags(strEmailSubject, intCtr, RecordType.ChangeRequest)
                    strEmailMessage = ReplaceAuditTags(strEmailMessage, intCtr, RecordType.ChangeRequest)

                    intTotalWatchers = objWDataSet.Tables("Watchers").Rows.Count

                    For intWatcherCtr = 0 To intTotalWatchers - 1

                        strWatcher = CStr(objWDataSet.Tables("Watchers").Rows(intWatcherCtr).Item("Email"))
                        If objQueueDetails.PrimaryAddress <> "" And strWatcher <> "" And strEmailSubject <> "" And strEmailMessage <> "" Then

                            objEmailMessageToSend.Reset()
                            objEmailMessageToSend.Recipients.Clear()
                            objEmailMessageToSend.BodyParts.Clear()

                            oMailOutUtils.AddRecipients(objEmailMessageToSend, strWatcher, "", "")
                            oMailOutUtils.AddRecipients(objEmailMessageToSend, "", "", strLoggingBCCAddress)

                            objEmailMessageToSend.From.Email = objQueueDetails.PrimaryAddress
                            objEmailMessageToSend.From.Name = GetEmailFromName("", objQueueDetails.PrimaryDisplayName)

                            objEmailMessageToSend.Subject = strEmailSubject

                            Dim strWatcherMessage As String = strEmailMessage
                            If blnCheckBodyForHTML = True Then
                                If oUtils1.HTMLCheck(strEmailMessage) = False Then
                                    strWatcherMessage = Replace(oUtils1.ConvertToSpecialChars(strEmailMessage), vbCr, "<br>")
                                End If
                            End If 'Check Body For HTML

                            objEmailMessageToSend.BodyParts.Add(strWatcherMessage, BodyPartFormat.HTML)

                            Call Logging.WriteToLogFile(strDebugLogFileName, DateAndTime.Now & ">> Change Request Watcher Message about to be sent to: " & strWatcher)

                            blnSecondaryEmailSuccess = oMailOutUtils.SendEmailObject(objEmailMessageToSend, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True) 'True=SEND FROM LIST
                            If blnSecondaryEmailSuccess = False Then
                                blnSendWatcherEmailFailureMessage = True
                                strWatcherEmailBody = strWatcherEmailBody & "Recipient: " & strWatcher & " - " & oMailOutUtils.SendMailErrorMessage & "<br>"
                            End If
                        End If

                    Next

                    If blnSendWatcherEmailFailureMessage = True Then
                        LogMailDeliveryFailure(intActionCount, intChangeRequestID, RecordType.ChangeRequest, intParentChangeRequestID, "", "", "", strEmailSubject, strEmailMessage, strWatcherEmailBody)
                    End If

                    ' OWNER IS CHANGE REQUEST WATCHER
                    blnSendWatcherEmailFailureMessage = False

                    ' The owner stages sit inside the hshWatcherActions check, so the owner is
                    ' notified only for actions enabled there.
                    strWatcherEmailBody = "Change Request Watcher Mail Delivery Failure: <br><br>"

                    ' With blnOwnerIsCallWatcher set, the assigned user gets the change request
                    ' watcher mail. Otherwise only ActionID 241 with
                    ' blnNotifyOwnerOnEmailUpdateFromRequestor reaches the owner.
                    If blnOwnerIsCallWatcher = True Then

                        ' There is no fallback address here: an owner with no email is skipped.
                        strWatcher = objChangeRequestDetails.UserEmail

                        If objQueueDetails.PrimaryAddress <> "" And strWatcher <> "" And strEmailSubject <> "" And strEmailMessage <> "" Then

                            objEmailMessageToSend.Reset()
                            objEmailMessageToSend.Recipients.Clear()
                            objEmailMessageToSend.BodyParts.Clear()

                            oMailOutUtils.AddRecipients(objEmailMessageToSend, strWatcher, "", "")
                            oMailOutUtils.AddRecipients(objEmailMessageToSend, "", "", strLoggingBCCAddress)

                            objEmailMessageToSend.From.Email = objQueueDetails.PrimaryAddress
                            objEmailMessageToSend.From.Name = GetEmailFromName("", objQueueDetails.PrimaryDisplayName)

                            objEmailMessageToSend.Subject = strEmailSubject

                            If blnCheckBodyForHTML = True Then
                                If oUtils1.HTMLCheck(strEmailMessage) = False Then
                                    ' Unlike the watcher loops, this converts strEmailMessage in
                                    ' place, so the converted text is also what
                                    ' LogMailDeliveryFailure receives.
                                    strEmailMessage = Replace(oUtils1.ConvertToSpecialChars(strEmailMessage), vbCr, "<br>")
                                End If
                            End If 'Check Body For HTML

                            objEmailMessageToSend.BodyParts.Add(strEmailMessage, BodyPartFormat.HTML)

                            Call Logging.WriteToLogFile(strDebugLogFileName, DateAndTime.Now & ">> Change Request Watcher (Owner Is Change Request Watcher Enabled) Message about to be sent to: " & strWatcher)

                            blnSecondaryEmailSuccess = oMailOutUtils.SendEmailObject(objEmailMessageToSend, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True) 'True=SEND FROM LIST
                            If blnSecondaryEmailSuccess = False Then
                                blnSendWatcherEmailFailureMessage = True
                                strWatcherEmailBody = strWatcherEmailBody & "Recipient: " & strWatcher & " - " & oMailOutUtils.SendMailErrorMessage & "<br>"
                                ' Owner failures are logged immediately after the single send,
                                ' instead of after a loop as in the watcher lists.
                                LogMailDeliveryFailure(intActionCount, intChangeRequestID, RecordType.ChangeRequest, intParentChangeRequestID, "", "", "", strEmailSubject, strEmailMessage, strWatcherEmailBody)
                            End If
                        End If

                    Else

                        If intActionID = 241 And blnNotifyOwnerOnEmailUpdateFromRequestor = True Then

                            ' OWNER IS PRIMARY WATCHER
                            'Assume that no secondary watcher is currently active and attempt to notify the owner directly
                            strWatcher = objChangeRequestDetails.UserEmail                      'HD USER
                            ' For a requestor email update, an owner without an address falls back
                            ' to the queue's SecondaryAddress, as the assignment alerts do.
                            If strWatcher = "" Then
                                strWatcher = objQueueDetails.SecondaryAddress
                            End If

                            If objQueueDetails.PrimaryAddress <> "" And strWatcher <> "" And strEmailSubject <> "" And strEmailMessage <> "" Then

                                objEmailMessageToSend.Reset()
                                objEmailMessageToSend.Recipients.Clear()
                                objEmailMessageToSend.BodyParts.Clear()

                                oMailOutUtils.AddRecipients(objEmailMessageToSend, strWatcher, "", "")
                                oMailOutUtils.AddRecipients(objEmailMessageToSend, "", "", strLoggingBCCAddress)

                                objEmailMessageToSend.From.Email = objQueueDetails.PrimaryAddress
                                objEmailMessageToSend.From.Name = GetEmailFromName("", objQueueDetails.PrimaryDisplayName)

                                objEmailMessageToSend.Subject = strEmailSubject

                                If blnCheckBodyForHTML = True Then
                                    If oUtils1.HTMLCheck(strEmailMessage) = False Then
                                        strEmailMessage = Replace(oUtils1.ConvertToSpecialChars(strEmailMessage), vbCr, "<br>")
                                    End If
                                End If 'Check Body For HTML

                                objEmailMessageToSend.BodyParts.Add(strEmailMessage, BodyPartFormat.HTML)

                                Call Logging.WriteToLogFile(strDebugLogFileName, DateAndTime.Now & ">> Change Request Watcher Message (Email Update From Requestor) about to be sent to: " & strWatcher)

                                blnSecondaryEmailSuccess = oMailOutUtils.SendEmailObject(objEmailMessageToSend, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True) 'True=SEND FROM LIST
                                If blnSecondaryEmailSuccess = False Then
                                    blnSendWatcherEmailFailureMessage = True
                                    strWatcherEmailBody = strWatcherEmailBody & "Recipient: " & strWatcher & " - " & oMailOutUtils.SendMailErrorMessage & "<br>"
                                    ' As with the other owner send, a failure here is logged but
                                    ' never affects the primary result or the sent flag.
                                    LogMailDeliveryFailure(intActionCount, intChangeRequestID, RecordType.ChangeRequest, intParentChangeRequestID, "", "", "", strEmailSubject, strEmailMessage, strWatcherEmailBody)
                                End If

                            End If

                        End If

                    End If

                End If

            End If 'Primary E-mail Sent Successfully


            ' The attachment folder is removed after all primary and watcher mail for the row. The
            ' removal is keyed on the attachment count, even when the folder could not be created
            ' earlier.
            If intTotalAttachments <> 0 Then
                Try

                    System.IO.Directory.Delete(strEmailAttachmentPath, True)

                Catch ex As Exception
                    ' A failed delete is swallowed. The flag is reset per row anyway, so this
                    ' assignment affects nothing later.
                    blnEmailAttachments = False
                End Try
            End If

            ' Only a primary success, including a True from LogMailDeliveryFailure or a skipped
            ' send, marks the row through UpdateSendMailFlag. A row left unmarked stays as read
            ' and can be picked up again by the SendMail = 1 query.
            If blnPrimaryEmailSuccess = True Then
                UpdateSendMailFlag(intActionCount, RecordType.ChangeRequest)
            End If

        Next ' intCtr = 0 To intTotalRecords - 1

        ' The shared datasets are emptied after the loop, so they no longer hold this run's audit
        ' and watcher rows.
        objDataSet.Clear()
        objWDataSet.Clear()

        ' The detail and message objects are released only after every row is done, since all rows
        ' share them.
        objChangeRequestDetails = Nothing
        objQueueDetails = Nothing

        objEmailMessageToSend = Nothing

    End Sub

#End Region

End Class
