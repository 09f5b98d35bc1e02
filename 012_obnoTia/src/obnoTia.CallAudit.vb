' Sends the mail and faxes queued in tbl_CallAudit and then notifies watchers. CheckCallAudit
' loads every row with SendMail = 1, looks up the call and then that call's queue, stages any
' stored attachments in a temporary folder, and picks a branch by ActionID: requestor emails,
' assignment emails, date and assignment alerts, faxes, or rows with a negative ActionID that
' carry their own sender. When the branch leaves blnResult True, it goes on to mail new-call,
' queue, queue-group and call watchers, each as a separate single-recipient message. One
' EmailMessage object is reused for every send, so each path resets it before building. The
' class-level objDataSet holds the audit rows and objWDataSet the current watcher list; after each
' row the attachment folder is removed and UpdateSendMailFlag is called if blnResult is still
' True.
Option Explicit On 

Imports System.Data
Imports System.IO
Imports System.ServiceProcess
Imports Microsoft.Win32
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Imports Quiksoft.EasyMail.SMTP

Imports System.Data.SqlClient

Partial Public Class obnoTia
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Returns nothing and reports only through the debug log and LogMailDeliveryFailure. A failed
    ''' initial query ends the run before any row is touched. Within a row, the return value of
    ''' LogMailDeliveryFailure after a failed send decides whether the watcher phase runs and
    ''' whether the row's send flag is updated.
    ''' </summary>
    Public Sub CheckCallAudit()
        ' These working strings are shared by every branch and every row. Each branch assigns the
        ' subject, notes, To, Cc and Bcc it uses before sending, so values from an earlier row are
        ' not relied on.
        Dim strEmailSubject As String = String.Empty
        Dim strNotes As String = String.Empty
        Dim strActiveMailTo As String = String.Empty
        Dim strTempOriginalFile As String = String.Empty
        Dim strTempGUIDFile As String = String.Empty
        Dim strTempEmailAttachmentPath As String = String.Empty
        Dim strEmailTo As String = String.Empty
        Dim strActiveMailCc As String = String.Empty
        Dim strActiveMailBcc As String = String.Empty
        ' blnResult is the per-row outcome: it drives both the watcher phase and the flag update.
        ' blnSendWatcherLoopOK holds only the result of the latest watcher send and never changes
        ' blnResult.
        Dim blnAttachmentsOK As Boolean = False
        Dim blnHasMailSetting As Boolean = False
        Dim blnSendWatcherLoop As Boolean = False
        Dim blnResult As Boolean
        Dim blnSendWatcherLoopOK As Boolean

        ' intCRt is the index of the current audit row. It is also passed to ReplaceAuditTags as
        ' the row to take tag values from.
        Dim intCRtCount As Integer = 0
        Dim intRt As Integer = 0
        Dim intCRt As Integer = 0
        Dim intWRt As Integer = 0
        Dim intART As Integer = 0
        Dim intTempQueueID As Integer = 0
        Dim intTempSkillGroupID As Integer = 0
        Dim intTempCallID As Integer = 0
        Dim intTempLinkID As Integer = 0
        Dim intTempActionID As Integer = 0
        Dim intTempAuditCount As Integer = 0
        ' Holds the attachment count for the current row. It is later tested directly in If
        ' statements, where any nonzero count converts to True.
        Dim intTempEmailAttachments As Integer = 0
        Dim intTempSeqNum As Integer = 0
        Dim objMailTempDataSet As New DataSet

        Dim objMailMessage As EmailMessage
        Dim objMailRecipient As Recipient

        Dim objCallDetails As CallDetails
        Dim objQueueDetails As QueueDetails

        ' Both lookup objects are created once and reused for every row by setting an ID and
        ' calling their Get method, which refills their properties.
        objCallDetails = New CallDetails
        objQueueDetails = New QueueDetails

        objCallDetails.ConnectionString = strConnect
        objQueueDetails.ConnectionString = strConnect

        ' Emptied here and then replaced for each row by the dataset GetAttachmentDetails returns.
        objMailTempDataSet.Clear()

        Try
            ' Only rows still flagged SendMail = 1 are read. Ordering by ActionCount and then
            ' ActionDate fixes the order in which messages go out within one run.
            strSQL = "SELECT ActionCount, CallID, LinkID, ActionID, ActionDate, PerformedOn, TimeWorked, UserID, Description, Notes, Headers, Subject, ResUserID, SendMail, MailFrom, MailTo, MailCc, MailBcc FROM tbl_CallAudit WHERE SendMail = 1 ORDER BY ActionCount, ActionDate"

            Dim objMailSqlDatabase As New SqlDatabase(strConnect)
            ' objDataSet is a class-level dataset that other members of the class also use, so it
            ' is cleared before being replaced with the new result.
            objDataSet.Clear()
            objDataSet = objMailSqlDatabase.ExecuteDataSet(CommandType.Text, strSQL)
            ' Renaming the first table lets every later lookup in this method refer to it as
            ' "AuditLog".
            objDataSet.Tables(0).TableName = "AuditLog"
            objMailSqlDatabase = Nothing
        Catch exMailGroupsSQL As Exception
            ' When the query fails, nothing is sent and no flag is updated. The same rows are
            ' still flagged for the next call.
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to load Audit Log: " & exMailGroupsSQL.Source & " - " & exMailGroupsSQL.Message)
            Exit Sub
        End Try

        intCRtCount = 0
        ' The row count is read once, so the loop covers exactly the rows loaded by the query.
        intCRtCount = objDataSet.Tables("AuditLog").Rows.Count

        ' The mail library's license keys are set on every run, before any message object is
        ' created.
        Quiksoft.EasyMail.SMTP.License.Key = "EASYMAIL_LICENSE_KEY"
        Quiksoft.EasyMail.POP3.License.Key = "EASYMAIL_LICENSE_KEY"
        Quiksoft.EasyMail.IMAP4.License.Key = "EASYMAIL_LICENSE_KEY"
        Quiksoft.EasyMail.SSL.License.Key = "EASYMAIL_SSL_LICENSE_KEY"

        ' A single message object serves every row and every watcher send. Each send path clears
        ' it before reuse so recipients and body parts from a previous send do not carry over.
        objMailMessage = New EmailMessage
        objMailRecipient = New Recipient

        ' Both flags are set again at the start of every row; these first assignments only give
        ' them a defined value before the loop.
        blnResult = True
        blnSendWatcherLoopOK = True

        For intCRt = 0 To intCRtCount - 1
            ' Clears the previous row's content. Attachments are cleared separately below, once
            ' this row's attachment list has been fetched.
            objMailMessage.Reset()
            objMailMessage.Recipients.Clear()
            objMailMessage.BodyParts.Clear()

            blnAttachmentsOK = False

            ' Each row starts as successful. blnResult becomes False only when a send fails and
            ' LogMailDeliveryFailure also returns False. A row for which no branch sends anything
            ' keeps True, so its flag is still updated.
            blnResult = True
            blnSendWatcherLoopOK = True

            ' CallID is converted without a null check, so it must be present. LinkID may be null,
            ' in which case 0 is used for it in failure logs.
            intTempCallID = objDataSet.Tables("AuditLog").Rows(intCRt)("CallID")

            If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCRt)("LinkID")) Then
                intTempLinkID = objDataSet.Tables("AuditLog").Rows(intCRt)("LinkID")
            Else
                intTempLinkID = 0
            End If

            ' The call must be loaded first because the queue to load comes from the call's
            ' QueueID. The queue supplies the sender address, display name, secondary address and
            ' watcher templates used below.
            objCallDetails.CallID = intTempCallID
            objCallDetails.GetCallDetails()

            intTempQueueID = objCallDetails.QueueID

            objQueueDetails.QueueID = intTempQueueID
            objQueueDetails.GetQueueDetails()

            ' ActionID selects which branch below builds the message. ActionCount identifies the
            ' audit row itself and keys the attachments, failure logs and the flag update.
            intTempActionID = objDataSet.Tables("AuditLog").Rows(intCRt)("ActionID")
            intTempAuditCount = objDataSet.Tables("AuditLog").Rows(intCRt)("ActionCount")

            ' Attachments are looked up by the audit row's ActionCount under RecordType.Call.
            objMailTempDataSet = GetAttachmentDetails(intTempAuditCount, RecordType.Call)

            intTempEmailAttachments = objMailTempDataSet.Tables("Attachments").Rows.Count

            ' Attachments are cleared here, after the fetch, so only this row's files are ever
            ' attached.
            objMailMessage.Attachments.Clear()

            strTempEmailAttachmentPath = ""

            ' Any nonzero attachment count counts as True. Each row gets its own folder under
            ' strTempFolder, named with a fresh GUIDGen value, so files from different rows cannot
            ' collide.
            If intTempEmailAttachments Then
                blnAttachmentsOK = True
                strTempEmailAttachmentPath = strTempFolder & GUIDGen()

                Try
                    ' If the folder cannot be created, every attachment for this row is skipped,
                    ' but the message itself is still built and sent without them.
                    System.IO.Directory.CreateDirectory(strTempEmailAttachmentPath)
                Catch exCreateDir As Exception
                    blnAttachmentsOK = False
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Igonoring all attachments: " & exCreateDir.Message.ToString())
                End Try

                If blnAttachmentsOK Then
                    For intART = 0 To intTempEmailAttachments - 1
                        ' Attachment rows with a null SeqNum are skipped entirely.
                        If Not IsDBNull(objMailTempDataSet.Tables("Attachments").Rows(intART)("SeqNum")) Then
                            intTempSeqNum = objMailTempDataSet.Tables("Attachments").Rows(intART)("SeqNum")

                            ' GetAttachmentFromDB is given the row folder and the attachment key
                            ' and hands back two file strings. The following check skips the
                            ' attachment unless both strings came back non-empty.
                            GetAttachmentFromDB(strTempEmailAttachmentPath, intTempAuditCount, RecordType.Call, intTempSeqNum, strTempGUIDFile, strTempOriginalFile)

                            If strTempGUIDFile <> "" And strTempOriginalFile <> "" Then
                                objMailMessage.Attachments.Add(strTempGUIDFile, strTempOriginalFile)
                            End If
                        End If
                    Next

                End If
            End If

            '*** Email Received (16)
            '*** Email Received Closed (15)
            '*** Email Resolve (22)
            '*** Email Resolve And Close (21)
            '*** Email Feed Via MailOut (31)
            If intTempActionID = 15 Or intTempActionID = 16 Or intTempActionID = 21 Or intTempActionID = 22 Or intTempActionID = 31 Then
                ' Requestor-facing emails for actions 15, 16, 21, 22 and 31. A null Subject or
                ' Notes becomes an empty string, which later blocks the send.
                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCRt)("Subject")) Then
                    strEmailSubject = objDataSet.Tables("AuditLog").Rows(intCRt)("Subject")
                Else
                    strEmailSubject = ""
                End If

                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCRt)("Notes")) Then
                    strNotes = objDataSet.Tables("AuditLog").Rows(intCRt)("Notes")
                Else
                    strNotes = ""
                End If

                ' intEmailRequestors picks who receives requestor mail: 1 uses the call's Email, 2
                ' its ReqEmail, and 3 either one. For any other value blnHasMailSetting stays
                ' False and this branch sends nothing.
                blnHasMailSetting = False
                Select Case intEmailRequestors
                    Case 1
                        If objCallDetails.Email <> "" Then
                            blnHasMailSetting = True
                        End If
                    Case 2
                        If objCallDetails.ReqEmail <> "" Then
                            blnHasMailSetting = True
                        End If
                    Case 3
                        If objCallDetails.Email <> "" Then
                            blnHasMailSetting = True
                        End If

                        If objCallDetails.ReqEmail <> "" Then
                            blnHasMailSetting = True
                        End If
                End Select

                ' Subject, notes, the queue's primary address and a usable requestor address are
                ' all required. If any one is missing, nothing is sent and nothing is logged,
                ' blnResult stays True, and the row's flag is still updated.
                If strEmailSubject <> "" And strNotes <> "" And objQueueDetails.PrimaryAddress <> "" And blnHasMailSetting Then
                    ' The sender address is decoded from the queue's primary address with the
                    ' False option. The display name comes from GetEmailFromName, which is given
                    ' both the helpdesk user's full name and the queue's display name.
                    objMailMessage.From.Email = oMailOutUtils.DecodeEmailAddress(objQueueDetails.PrimaryAddress, False)
                    objMailMessage.From.Name = GetEmailFromName(objCallDetails.HDUserFullName, objQueueDetails.PrimaryDisplayName)

                    ' Adds only the logging BCC address, passing empty To and Cc. The row's own
                    ' recipients are added afterwards.
                    oMailOutUtils.AddRecipients(objMailMessage, "", "", strLoggingBCCAddress)

                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCRt)("MailCc")) Then
                        strActiveMailCc = objDataSet.Tables("AuditLog").Rows(intCRt)("MailCc")
                    Else
                        strActiveMailCc = ""
                    End If

                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCRt)("MailBcc")) Then
                        strActiveMailBcc = objDataSet.Tables("AuditLog").Rows(intCRt)("MailBcc")
                    Else
                        strActiveMailBcc = ""
                    End If

                    Select Case intEmailRequestors
                        Case 1
                            strEmailTo = objCallDetails.Email
                            oMailOutUtils.AddRecipients(objMailMessage, strEmailTo, strActiveMailCc, strActiveMailBcc)

                        Case 2
                            strEmailTo = objCallDetails.ReqEmail
                            oMailOutUtils.AddRecipients(objMailMessage, strEmailTo, strActiveMailCc, strActiveMailBcc)

                        Case 3
                            strEmailTo = objCallDetails.Email & ";" & objCallDetails.ReqEmail
                            oMailOutUtils.AddRecipients(objMailMessage, strEmailTo, strActiveMailCc, strActiveMailBcc)

                    End Select

                    objMailMessage.Subject = strEmailSubject

                    ' When body checking is on and the notes are not already HTML, special
                    ' characters are converted and every vbCr left after that becomes "<br>", so
                    ' plain text still breaks lines in the HTML body part.
                    If blnCheckBodyForHTML Then
                        If Not oUtils1.HTMLCheck((strNotes)) Then
                            strNotes = Replace(oUtils1.ConvertToSpecialChars(strNotes), vbCr, "<br>")
                        End If
                    End If

                    ' Branding is applied after the HTML conversion, so any markup it adds is not
                    ' escaped by ConvertToSpecialChars.
                    strNotes = Branding(strNotes, blnBranding)

                    objMailMessage.BodyParts.Add(strNotes, BodyPartFormat.HTML)

                    ' For action 16 the mail goes out only when blnEmailResolveAndClose is set.
                    ' Otherwise the message is built but never sent, and blnResult stays True.
                    If intTempActionID = 16 Then
                        If blnEmailResolveAndClose Then
                            ' The last argument and the retry count are passed through to
                            ' SendEmailObject. On failure, LogMailDeliveryFailure records the full
                            ' message details with the library's error text, and its return value
                            ' becomes blnResult.
                            blnResult = oMailOutUtils.SendEmailObject(objMailMessage, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True)

                            If blnResult = False Then
                                blnResult = LogMailDeliveryFailure(intTempAuditCount, intTempCallID, RecordType.Call, intTempLinkID, strEmailTo, strActiveMailCc, strActiveMailBcc, strEmailSubject, strNotes, oMailOutUtils.SendMailErrorMessage)
                            End If
                        End If
                    Else
                        blnResult = oMailOutUtils.SendEmailObject(objMailMessage, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True)

                        If blnResult = False Then
                            blnResult = LogMailDeliveryFailure(intTempAuditCount, intTempCallID, RecordType.Call, intTempLinkID, strEmailTo, strActiveMailCc, strActiveMailBcc, strEmailSubject, strNotes, oMailOutUtils.SendMailErrorMessage)
                        End If
                    End If
                End If
            End If

            '*** Call Assigned To (26)
            If intTempActionID = 26 Or intTempActionID = 29 Then
                ' Assignment emails for actions 26 and 29. Subject and Notes are read the same way
                ' as in the requestor branch.
                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCRt)("Subject")) Then
                    strEmailSubject = objDataSet.Tables("AuditLog").Rows(intCRt)("Subject")
                Else
                    strEmailSubject = ""
                End If

                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCRt)("Notes")) Then
                    strNotes = objDataSet.Tables("AuditLog").Rows(intCRt)("Notes")
                Else
                    strNotes = ""
                End If

                ' Unlike the requestor branch, no requestor address is needed here because the
                ' recipient comes from the row's MailTo column.
                If strEmailSubject <> "" And strNotes <> "" And objQueueDetails.PrimaryAddress <> "" Then
                    ' The queue's primary address is used as stored here; the requestor branch
                    ' decodes it first.
                    objMailMessage.From.Email = objQueueDetails.PrimaryAddress
                    objMailMessage.From.Name = GetEmailFromName(objCallDetails.HDUserFullName, objQueueDetails.PrimaryDisplayName)

                    oMailOutUtils.AddRecipients(objMailMessage, "", "", strLoggingBCCAddress)

                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCRt)("MailCc")) Then
                        strActiveMailCc = objDataSet.Tables("AuditLog").Rows(intCRt)("MailCc")
                    Else
                        strActiveMailCc = ""
                    End If

                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCRt)("MailBcc")) Then
                        strActiveMailBcc = objDataSet.Tables("AuditLog").Rows(intCRt)("MailBcc")
                    Else
                        strActiveMailBcc = ""
                    End If

                    ' A null or empty MailTo sends the mail to strErrorEmail instead and marks the
                    ' subject, for example "Call assigned" becomes "No To: Address Specified -
                    ' Call assigned".
                    If IsDBNull(objDataSet.Tables("AuditLog").Rows(intCRt)("MailTo")) OrElse objDataSet.Tables("AuditLog").Rows(intCRt)("MailTo") = "" Then
                        strEmailTo = strErrorEmail
                        strEmailSubject = "No To: Address Specified - " & strEmailSubject
                    Else
                        strEmailTo = objDataSet.Tables("AuditLog").Rows(intCRt)("MailTo")
                    End If

                    oMailOutUtils.AddRecipients(objMailMessage, strEmailTo, strActiveMailCc, strActiveMailBcc)

                    objMailMessage.Subject = strEmailSubject

                    If blnCheckBodyForHTML Then
                        If Not oUtils1.HTMLCheck((strNotes)) Then
                            strNotes = Replace(oUtils1.ConvertToSpecialChars(strNotes), vbCr, "<br>")
                        End If
                    End If

                    strNotes = Branding(strNotes, blnBranding)

                    objMailMessage.BodyParts.Add(strNotes, BodyPartFormat.HTML)

                    ' Sent through the same SMTP settings as the requestor mail. A failure is
                    ' logged with the possibly prefixed subject and the final To address.
                    blnResult = oMailOutUtils.SendEmailObject(objMailMessage, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True)

                    If blnResult = False Then
                        blnResult = LogMailDeliveryFailure(intTempAuditCount, intTempCallID, RecordType.Call, intTempLinkID, strEmailTo, strActiveMailCc, strActiveMailBcc, strEmailSubject, strNotes, oMailOutUtils.SendMailErrorMessage)
                    End If
                End If
            End If

            '*** Due Date Alert (23)
            '*** Estimated Solution Date ALert (24)
            '*** Call Assignment Alert (25)
            If intTempActionID = 23 Or intTempActionID = 24 Or intTempActionID = 25 Then
                ' Alerts for actions 23, 24 and 25. They go to the call's owner rather than the
                ' requestor and ignore the row's MailTo, MailCc and MailBcc columns.
                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCRt)("Subject")) Then
                    strEmailSubject = objDataSet.Tables("AuditLog").Rows(intCRt)("Subject")
                Else
                    strEmailSubject = ""
                End If

                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCRt)("Notes")) Then
                    strNotes = objDataSet.Tables("AuditLog").Rows(intCRt)("Notes")
                Else
                    strNotes = ""
                End If

                ' The queue's primary address, the subject and the notes must all be present;
                ' otherwise the alert is skipped without a log entry.
                If objQueueDetails.PrimaryAddress <> "" And strEmailSubject <> "" And strNotes <> "" Then
                    ' The call details are loaded again just before the recipient is chosen.
                    objCallDetails.CallID = intTempCallID
                    objCallDetails.GetCallDetails()

                    strEmailTo = ""

                    ' The call's UserEmail is preferred. If that is empty, the queue's
                    ' SecondaryAddress is used instead.
                    If objCallDetails.UserEmail <> "" Then
                        strEmailTo = objCallDetails.UserEmail
                    Else
                        strEmailTo = objQueueDetails.SecondaryAddress
                    End If

                    ' Cc and Bcc are blanked so that a failure log for an alert records no copy
                    ' recipients.
                    strActiveMailCc = ""
                    strActiveMailBcc = ""

                    ' When neither the owner nor the queue has an address, nothing is sent,
                    ' nothing is logged, and blnResult stays True.
                    If strEmailTo <> "" Then
                        Select Case intTempActionID
                            Case 23
                                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Due Date notification about to be sent to: " & strEmailTo)
                            Case 24
                                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Estimated Solution Date notification about to be sent to: " & strEmailTo)
                            Case 25
                                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Call Assignment Alert about to be sent to: " & strEmailTo)
                        End Select


                        ' The owner is added as the only To recipient, then the logging BCC is
                        ' added on its own.
                        oMailOutUtils.AddRecipients(objMailMessage, strEmailTo, "", "")
                        oMailOutUtils.AddRecipients(objMailMessage, "", "", strLoggingBCCAddress)

                        objMailMessage.From.Email = objQueueDetails.PrimaryAddress
                        ' An empty user name is passed, so the display name is built from the
                        ' queue's display name alone.
                        objMailMessage.From.Name = GetEmailFromName("", objQueueDetails.PrimaryDisplayName)

                        objMailMessage.Subject = strEmailSubject

                        If blnCheckBodyForHTML Then
                            If Not oUtils1.HTMLCheck((strNotes)) Then
                                strNotes = Replace(oUtils1.ConvertToSpecialChars(strNotes), vbCr, "<br>")
                            End If
                        End If

                        strNotes = Branding(strNotes, blnBranding)

                        objMailMessage.BodyParts.Add(strNotes, BodyPartFormat.HTML)

                        ' On failure, the error is recorded with empty Cc and Bcc, and the return
                        ' value of LogMailDeliveryFailure becomes blnResult.
                        blnResult = oMailOutUtils.SendEmailObject(objMailMessage, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True)

                        If blnResult = False Then
                            blnResult = LogMailDeliveryFailure(intTempAuditCount, intTempCallID, RecordType.Call, intTempLinkID, strEmailTo, strActiveMailCc, strActiveMailBcc, strEmailSubject, strNotes, oMailOutUtils.SendMailErrorMessage)
                        End If
                    End If
                End If
            End If

            '*** Send Fax (80)
            If intTempActionID = 80 Then
                ' Fax sends for action 80, which go through the separate fax SMTP settings.
                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCRt)("Subject")) Then
                    strEmailSubject = objDataSet.Tables("AuditLog").Rows(intCRt)("Subject")
                Else
                    strEmailSubject = ""
                End If

                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCRt)("Notes")) Then
                    strNotes = objDataSet.Tables("AuditLog").Rows(intCRt)("Notes")
                Else
                    strNotes = ""
                End If

                ' Only a subject and some sender address are required. Empty notes do not stop a
                ' fax, unlike every email branch.
                If strEmailSubject <> "" And (objQueueDetails.PrimaryAddress <> "" Or strFaxSMTPFrom <> "") Then
                    ' A configured strFaxSMTPFrom always wins as the sender. The display name is
                    ' set only when the queue's primary address is used instead.
                    If strFaxSMTPFrom <> "" Then
                        objMailMessage.From.Email = strFaxSMTPFrom
                    Else
                        objMailMessage.From.Email = objQueueDetails.PrimaryAddress
                        objMailMessage.From.Name = GetEmailFromName(objCallDetails.HDUserFullName, objQueueDetails.PrimaryDisplayName)
                    End If

                    ' The fax address is built from the number with all spaces removed, wrapped in
                    ' the configured prefix and suffix. For example "555 0100" becomes
                    ' strFaxAddressPrefix & "5550100" & strFaxAddressSuffix. An empty MailTo falls
                    ' back to strErrorEmail, with the subject prefixed as in the other branches.
                    If IsDBNull(objDataSet.Tables("AuditLog").Rows(intCRt)("MailTo")) OrElse objDataSet.Tables("AuditLog").Rows(intCRt)("MailTo") = "" Then
                        strEmailTo = strErrorEmail
                        strEmailSubject = "No To: Address Specified - " & strEmailSubject
                    Else
                        strEmailTo = strFaxAddressPrefix & Replace(objDataSet.Tables("AuditLog").Rows(intCRt)("MailTo"), " ", "") & strFaxAddressSuffix
                    End If

                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCRt)("MailCc")) Then
                        strActiveMailCc = objDataSet.Tables("AuditLog").Rows(intCRt)("MailCc")
                    Else
                        strActiveMailCc = ""
                    End If

                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCRt)("MailBcc")) Then
                        strActiveMailBcc = objDataSet.Tables("AuditLog").Rows(intCRt)("MailBcc")
                    Else
                        strActiveMailBcc = ""
                    End If

                    ' Faxes get the row's Cc and Bcc but, unlike the email branches, no logging
                    ' BCC address.
                    oMailOutUtils.AddRecipients(objMailMessage, strEmailTo, strActiveMailCc, strActiveMailBcc)

                    objMailMessage.Subject = strEmailSubject

                    ' With intFaxCodeBase 1, the notes are wrapped in a minimal html document
                    ' before use as the body or the file.
                    Select Case intFaxCodeBase
                        Case 1
                            strNotes = "<html><head><title></title></head>" & strNotes & "</html>"
                    End Select

                    Dim strFaxAttachmentPath As String = ""
                    ' In attachment mode, the fax text is written to a file named "Fax.htm" and
                    ' attached instead of being sent as the body.
                    If blnFaxSendAsAttachment = True Then
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Sending Fax As Attachment")

                        strFaxAttachmentPath = strTempFolder & GUIDGen()

                        Try
                            ' A failed folder creation is only logged. The code still goes on and
                            ' calls FaxToFile with that folder path.
                            System.IO.Directory.CreateDirectory(strFaxAttachmentPath)
                        Catch exCreateDir As Exception
                            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to create temporary folder for Fax: " & exCreateDir.Source & " - " & exCreateDir.Message)
                        End Try

                        ' A temporary message holds the row's existing attachments so the fax file
                        ' can be added ahead of them. For example, attachments [report.pdf] become
                        ' [Fax.htm, report.pdf].
                        Dim objMailMessage1 As New EmailMessage

                        Dim intFaxRt As Integer = 0

                        For intFaxRt = 0 To objMailMessage.Attachments.Count - 1
                            objMailMessage1.Attachments.Add(objMailMessage.Attachments(intFaxRt))
                        Next

                        objMailMessage.Attachments.Clear()

                        ' FaxToFile writes the notes into the folder and returns the file path in
                        ' strTempGUIDFile. If that path comes back empty, the fax file is not
                        ' attached.
                        FaxToFile(strNotes, strFaxAttachmentPath, intTempAuditCount, 0, strTempGUIDFile)
                        If strTempGUIDFile <> "" Then
                            objMailMessage.Attachments.Add(strTempGUIDFile, "Fax.htm")
                        End If

                        For intFaxRt = 0 To objMailMessage1.Attachments.Count - 1
                            objMailMessage.Attachments.Add(objMailMessage1.Attachments(intFaxRt))
                        Next

                        ' The body is emptied because its content now travels in the attached
                        ' file.
                        strNotes = ""

                        objMailMessage1 = Nothing
                    End If

                    ' intFaxFormat 0 adds an HTML body part and 1 a plain text one; for any other
                    ' value no body part is added.
                    Select Case intFaxFormat
                        Case 0
                            objMailMessage.BodyParts.Add(strNotes, BodyPartFormat.HTML)
                        Case 1
                            objMailMessage.BodyParts.Add(strNotes, BodyPartFormat.Plain)
                    End Select

                    ' The encoding is applied to the first body part, which is the one added just
                    ' above.
                    Select Case intFaxEncoding
                        Case 0
                            objMailMessage.BodyParts(0).Encoding = BodyPartEncoding.Automatic
                        Case 1
                            objMailMessage.BodyParts(0).Encoding = BodyPartEncoding.QuotedPrintable
                        Case 2
                            objMailMessage.BodyParts(0).Encoding = BodyPartEncoding.Base64
                    End Select

                    ' SendFaxObject uses the fax server, port, authentication and TLS settings,
                    ' but shares the general SMTP log settings.
                    blnResult = oMailOutUtils.SendFaxObject(objMailMessage, strFaxSMTPServer, intFaxSMTPPort, intFaxSMTPAuthentication, strFaxSMTPAccount, strFaxSMTPPassword, intFAXSMTPSSLTLS, blnFAXSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, True)

                    If blnResult = False Then
                        blnResult = LogMailDeliveryFailure(intTempAuditCount, intTempCallID, RecordType.Call, intTempLinkID, strEmailTo, strActiveMailCc, strActiveMailBcc, strEmailSubject, strNotes, oMailOutUtils.SendMailErrorMessage)
                    End If

                    ' Only attachment mode sets a fax folder path, so only then is there a folder
                    ' to remove. A failed delete is logged and processing continues.
                    If strFaxAttachmentPath <> "" Then
                        Try
                            System.IO.Directory.Delete(strFaxAttachmentPath, True)
                        Catch ex As Exception
                            Call Logging.WriteToLogFile(strDebugLogFileName, DateAndTime.Now & ">> Failed to remove temporary folder for Fax: " & ex.Source & " - " & ex.Message)
                        End Try
                    End If
                End If
            End If

            If intTempActionID < 0 Then
                Dim strFrom As String = ""
                ' Rows with a negative ActionID carry their own sender in MailFrom and do not
                ' depend on the queue's address.
                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCRt)("MailFrom")) Then
                    strFrom = objDataSet.Tables("AuditLog").Rows(intCRt)("MailFrom")
                Else
                    strFrom = ""
                End If

                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCRt)("Subject")) Then
                    strEmailSubject = objDataSet.Tables("AuditLog").Rows(intCRt)("Subject")
                Else
                    strEmailSubject = ""
                End If

                ' The same strErrorEmail fallback and subject prefix as the other branches. As a
                ' result, strEmailTo is empty only when strErrorEmail itself is empty.
                If IsDBNull(objDataSet.Tables("AuditLog").Rows(intCRt)("MailTo")) OrElse objDataSet.Tables("AuditLog").Rows(intCRt)("MailTo") = "" Then
                    strEmailTo = strErrorEmail
                    strEmailSubject = "No To: Address Specified - " & strEmailSubject
                Else
                    strEmailTo = objDataSet.Tables("AuditLog").Rows(intCRt)("MailTo")
                End If

                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCRt)("Notes")) Then
                    strNotes = objDataSet.Tables("AuditLog").Rows(intCRt)("Notes")
                Else
                    strNotes = ""
                End If

                ' Sender, recipient, subject and notes are all required. When any is missing, the
                ' row is logged as not meeting the minimum and no failure record is made.
                If strFrom <> "" And strEmailTo <> "" And strEmailSubject <> "" And strNotes <> "" Then
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Special Feature - About To Send Email (Audit Log: " & intTempAuditCount.ToString & ") To: " & strEmailTo)

                    oMailOutUtils.AddRecipients(objMailMessage, "", "", strLoggingBCCAddress)

                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCRt)("MailCc")) Then
                        strActiveMailCc = objDataSet.Tables("AuditLog").Rows(intCRt)("MailCc")
                    Else
                        strActiveMailCc = ""
                    End If

                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intCRt)("MailBcc")) Then
                        strActiveMailBcc = objDataSet.Tables("AuditLog").Rows(intCRt)("MailBcc")
                    Else
                        strActiveMailBcc = ""
                    End If

                    oMailOutUtils.AddRecipients(objMailMessage, strEmailTo, strActiveMailCc, strActiveMailBcc)

                    ' The same MailFrom string is decoded twice: with False it gives the sender
                    ' address, and with True it gives the display name.
                    objMailMessage.From.Email = oMailOutUtils.DecodeEmailAddress(strFrom, False)
                    objMailMessage.From.Name = oMailOutUtils.DecodeEmailAddress(strFrom, True)

                    objMailMessage.Subject = strEmailSubject

                    If blnCheckBodyForHTML Then
                        If Not oUtils1.HTMLCheck((strNotes)) Then
                            strNotes = Replace(oUtils1.ConvertToSpecialChars(strNotes), vbCr, "<br>")
                        End If
                    End If

                    strNotes = Branding(strNotes, blnBranding)

                    objMailMessage.BodyParts.Add(strNotes, BodyPartFormat.HTML)

                    blnResult = oMailOutUtils.SendEmailObject(objMailMessage, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True)

                    If blnResult = False Then
                        blnResult = LogMailDeliveryFailure(intTempAuditCount, intTempCallID, RecordType.Call, intTempLinkID, strEmailTo, strActiveMailCc, strActiveMailBcc, strEmailSubject, strNotes, oMailOutUtils.SendMailErrorMessage)
                    End If
                Else
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Special Feature - About To Send Email Failed (Audit Log: " & intTempAuditCount.ToString & ") - Minimum Email Requirements Were Not Met")
                End If
            End If

            ' These locals collect watcher failures. Every watcher list resets them before use, so
            ' each list produces at most one combined failure record.
            Dim blnSendWatcherLoopFailed As Boolean = False
            Dim strCustomBody As String = ""

            ' Watchers are notified only if the main send succeeded, or its failure was recorded
            ' successfully. The message is cleared first so the main branch's recipients and body
            ' are not sent again.
            If blnResult = True Then
                objMailMessage.Reset()
                objMailMessage.Recipients.Clear()
                objMailMessage.BodyParts.Clear()

                '*** New Call To TechGroup Notification Enabled (20)
                If intTempActionID = 20 Then
                    ' Action 20 notifies the new-call watchers of the call's queue, using the
                    ' queue's QW subject and message templates.
                    blnSendWatcherLoopFailed = False
                    strCustomBody = "New Call Watcher Mail Delivery Failure: " & "<br><br>"
                    intTempQueueID = objCallDetails.QueueID
                    objWDataSet.Clear()
                    objWDataSet = GetNewCallQueueWatchers(intTempQueueID)

                    strEmailSubject = objQueueDetails.QWSubject
                    strNotes = objQueueDetails.QWMessage
                    ' Tags in the template are replaced by ReplaceAuditTags, using the current
                    ' audit row index and the call record type.
                    strEmailSubject = ReplaceAuditTags(strEmailSubject, intCRt, RecordType.Call)
                    strNotes = ReplaceAuditTags(strNotes, intCRt, RecordType.Call)

                    intRt = objWDataSet.Tables("Watchers").Rows.Count

                    For intWRt = 0 To intRt - 1
                        ' The Email column is converted without a null check. A blank address is
                        ' skipped by the test that follows.
                        strActiveMailTo = objWDataSet.Tables("Watchers").Rows(intWRt)("Email")
                        ' Each watcher gets a separate message, so watchers never see one
                        ' another's addresses.
                        If objQueueDetails.PrimaryAddress <> "" And strActiveMailTo <> "" And strEmailSubject <> "" And strNotes <> "" Then
                            objMailMessage.Reset()
                            objMailMessage.Recipients.Clear()
                            objMailMessage.BodyParts.Clear()

                            oMailOutUtils.AddRecipients(objMailMessage, strActiveMailTo, "", "")
                            oMailOutUtils.AddRecipients(objMailMessage, "", "", strLoggingBCCAddress)

                            objMailMessage.From.Email = objQueueDetails.PrimaryAddress
                            objMailMessage.From.Name = GetEmailFromName("", objQueueDetails.PrimaryDisplayName)

                            objMailMessage.Subject = strEmailSubject

                            ' The converted body is kept in a separate local, so strNotes stays
                            ' unconverted and is not escaped a second time for the next watcher.
                            Dim strWatcherNotes As String = strNotes
                            If blnCheckBodyForHTML Then
                                If Not oUtils1.HTMLCheck((strNotes)) Then
                                    strWatcherNotes = Replace(oUtils1.ConvertToSpecialChars(strNotes), vbCr, "<br>")
                                End If
                            End If

                            objMailMessage.BodyParts.Add(strWatcherNotes, BodyPartFormat.HTML)

                            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> New Call Queue Watcher Message about to be sent to: " & strActiveMailTo)

                            ' A watcher send failure is recorded only in the failure text below
                            ' and never changes blnResult, so the row's flag is still updated.
                            blnSendWatcherLoopOK = oMailOutUtils.SendEmailObject(objMailMessage, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True)

                            If blnSendWatcherLoopOK = False Then
                                blnSendWatcherLoopFailed = True
                                strCustomBody &= "Recipient: " & strActiveMailTo & " - " & oMailOutUtils.SendMailErrorMessage & "<br>"
                            End If
                        End If
                    Next

                    If blnSendWatcherLoopFailed = True Then
                        ' One failure record covers the whole list. Its return value is ignored,
                        ' and empty To, Cc and Bcc are passed because the recipients are named in
                        ' the failure text.
                        LogMailDeliveryFailure(intTempAuditCount, intTempCallID, RecordType.Call, intTempLinkID, "", "", "", strEmailSubject, strNotes, strCustomBody)
                    End If
                End If

                ' An action triggers the general watcher lists only when hshWatcherActions has its
                ' ID as a string key with a numeric value equal to 1. A missing key, a non-numeric
                ' value or any other number leaves the lists unsent.
                blnSendWatcherLoop = False
                If hshWatcherActions.ContainsKey(intTempActionID.ToString) Then
                    If IsNumeric(hshWatcherActions(intTempActionID.ToString)) Then
                        If CType(hshWatcherActions(intTempActionID.ToString), Integer) = 1 Then
                            blnSendWatcherLoop = True
                        End If
                    End If
                End If

                If blnSendWatcherLoop = True Then
                    blnSendWatcherLoopFailed = False
                    strCustomBody = "Queue Watcher Mail Delivery Failure: " & "<br><br>"
                    intTempQueueID = objCallDetails.QueueID
                    objWDataSet.Clear()
                    ' Queue watchers of the call's queue receive the QW template, the same one
                    ' used for new-call watchers.
                    objWDataSet = GetQueueWatchers(intTempQueueID)

                    strEmailSubject = objQueueDetails.QWSubject
                    strNotes = objQueueDetails.QWMessage
                    strEmailSubject = ReplaceAuditTags(strEmailSubject, intCRt, RecordType.Call)
                    strNotes = ReplaceAuditTags(strNotes, intCRt, RecordType.Call)

                    intRt = objWDataSet.Tables("Watchers").Rows.Count

                    For intWRt = 0 To intRt - 1
                        strActiveMailTo = objWDataSet.Tables("Watchers").Rows(intWRt)("Email")
                        If objQueueDetails.PrimaryAddress <> "" And strActiveMailTo <> "" And strEmailSubject <> "" And strNotes <> "" Then
                            objMailMessage.Reset()
                            objMailMessage.Recipients.Clear()
                            objMailMessage.BodyParts.Clear()

                            oMailOutUtils.AddRecipients(objMailMessage, strActiveMailTo, "", "")
                            oMailOutUtils.AddRecipients(objMailMessage, "", "", strLoggingBCCAddress)

                            objMailMessage.From.Email = objQueueDetails.PrimaryAddress
                            objMailMessage.From.Name = GetEmailFromName("", objQueueDetails.PrimaryDisplayName)

                            objMailMessage.Subject = strEmailSubject

                            Dim strWatcherNotes As String = strNotes
                            If blnCheckBodyForHTML Then
                                If Not oUtils1.HTMLCheck((strNotes)) Then
                                    strWatcherNotes = Replace(oUtils1.ConvertToSpecialChars(strNotes), vbCr, "<br>")
                                End If
                            End If

                            objMailMessage.BodyParts.Add(strWatcherNotes, BodyPartFormat.HTML)

                            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Queue Watcher Message about to be sent to: " & strActiveMailTo)

                            blnSendWatcherLoopOK = oMailOutUtils.SendEmailObject(objMailMessage, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True)

                            If blnSendWatcherLoopOK = False Then
                                blnSendWatcherLoopFailed = True
                                strCustomBody &= "Recipient: " & strActiveMailTo & " - " & oMailOutUtils.SendMailErrorMessage & "<br>"
                            End If
                        End If
                    Next

                    If blnSendWatcherLoopFailed = True Then
                        LogMailDeliveryFailure(intTempAuditCount, intTempCallID, RecordType.Call, intTempLinkID, "", "", "", strEmailSubject, strNotes, strCustomBody)
                    End If

                    blnSendWatcherLoopFailed = False
                    strCustomBody = "Queue Group Watcher Mail Delivery Failure: " & "<br><br>"
                    intTempQueueID = objCallDetails.QueueID
                    intTempSkillGroupID = objCallDetails.SkillGroupID
                    objWDataSet.Clear()
                    ' Queue-group watchers are selected by both the call's queue and its skill
                    ' group, and receive the queue's GW template.
                    objWDataSet = GetQueueGroupWatchers(intTempQueueID, intTempSkillGroupID)

                    strEmailSubject = objQueueDetails.GWSubject
                    strNotes = objQueueDetails.GWMessage
                    strEmailSubject = ReplaceAuditTags(strEmailSubject, intCRt, RecordType.Call)
                    strNotes = ReplaceAuditTags(strNotes, intCRt, RecordType.Call)

                    intRt = objWDataSet.Tables("Watchers").Rows.Count

                    For intWRt = 0 To intRt - 1
                        strActiveMailTo = objWDataSet.Tables("Watchers").Rows(intWRt)("Email")
                        If objQueueDetails.PrimaryAddress <> "" And strActiveMailTo <> "" And strEmailSubject <> "" And strNotes <> "" Then
                            objMailMessage.Reset()
                            objMailMessage.Recipients.Clear()
                            objMailMessage.BodyParts.Clear()

                            oMailOutUtils.AddRecipients(objMailMessage, strActiveMailTo, "", "")
                            oMailOutUtils.AddRecipients(objMailMessage, "", "", strLoggingBCCAddress)

                            objMailMessage.From.Email = objQueueDetails.PrimaryAddress
                            objMailMessage.From.Name = GetEmailFromName("", objQueueDetails.PrimaryDisplayName)

                            objMailMessage.Subject = strEmailSubject

                            Dim strWatcherNotes As String = strNotes
                            If blnCheckBodyForHTML Then
                                If Not oUtils1.HTMLCheck((strNotes)) Then
                                    strWatcherNotes = Replace(oUtils1.ConvertToSpecialChars(strNotes), vbCr, "<br>")
                                End If
                            End If

                            objMailMessage.BodyParts.Add(strWatcherNotes, BodyPartFormat.HTML)

                            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Queue Group Watcher Message about to be sent to: " & strActiveMailTo)

                            blnSendWatcherLoopOK = oMailOutUtils.SendEmailObject(objMailMessage, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True)

                            If blnSendWatcherLoopOK = False Then
                                blnSendWatcherLoopFailed = True
                                strCustomBody &= "Recipient: " & strActiveMailTo & " - " & oMailOutUtils.SendMailErrorMessage & "<br>"
                            End If
                        End If
                    Next

                    If blnSendWatcherLoopFailed = True Then
                        LogMailDeliveryFailure(intTempAuditCount, intTempCallID, RecordType.Call, intTempLinkID, "", "", "", strEmailSubject, strNotes, strCustomBody)
                    End If

                    'Call Watcher
                    blnSendWatcherLoopFailed = False

                    strCustomBody = "Call Watcher Mail Delivery Failure: " & "<br><br>"
                    objWDataSet.Clear()
                    ' Call watchers are those recorded against this call ID, and they receive the
                    ' queue's CW template.
                    objWDataSet = GetRecordWatchers(intTempCallID, RecordType.Call)

                    strEmailSubject = objQueueDetails.CWSubject
                    strNotes = objQueueDetails.CWMessage
                    strEmailSubject = ReplaceAuditTags(strEmailSubject, intCRt, RecordType.Call)
                    strNotes = ReplaceAuditTags(strNotes, intCRt, RecordType.Call)

                    intRt = objWDataSet.Tables("Watchers").Rows.Count

                    For intWRt = 0 To intRt - 1
                        strActiveMailTo = objWDataSet.Tables("Watchers").Rows(intWRt)("Email")
                        If objQueueDetails.PrimaryAddress <> "" And strActiveMailTo <> "" And strEmailSubject <> "" And strNotes <> "" Then
                            objMailMessage.Reset()
                            objMailMessage.Recipients.Clear()
                            objMailMessage.BodyParts.Clear()

                            oMailOutUtils.AddRecipients(objMailMessage, strActiveMailTo, "", "")
                            oMailOutUtils.AddRecipients(objMailMessage, "", "", strLoggingBCCAddress)

                            objMailMessage.From.Email = objQueueDetails.PrimaryAddress
                            objMailMessage.From.Name = GetEmailFromName("", objQueueDetails.PrimaryDisplayName)

                            objMailMessage.Subject = strEmailSubject

                            Dim strWatcherNotes As String = strNotes
                            If blnCheckBodyForHTML Then
                                If Not oUtils1.HTMLCheck((strNotes)) Then
                                    strWatcherNotes = Replace(oUtils1.ConvertToSpecialChars(strNotes), vbCr, "<br>")
                                End If
                            End If

                            objMailMessage.BodyParts.Add(strWatcherNotes, BodyPartFormat.HTML)

                            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Call Watcher Message about to be sent to: " & strActiveMailTo)

                            blnSendWatcherLoopOK = oMailOutUtils.SendEmailObject(objMailMessage, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True)

                            If blnSendWatcherLoopOK = False Then
                                blnSendWatcherLoopFailed = True
                                strCustomBody &= "Recipient: " & strActiveMailTo & " - " & oMailOutUtils.SendMailErrorMessage & "<br>"
                            End If
                        End If
                    Next

                    If blnSendWatcherLoopFailed = True Then
                        LogMailDeliveryFailure(intTempAuditCount, intTempCallID, RecordType.Call, intTempLinkID, "", "", "", strEmailSubject, strNotes, strCustomBody)
                    End If

                    'Call Watcher (Special Option)
                    blnSendWatcherLoopFailed = False

                    ' The CW subject and notes prepared above are reused for the owner
                    ' notification that follows.
                    strCustomBody = "Call Watcher Mail Delivery Failure: " & "<br><br>"

                    ' With blnOwnerIsCallWatcher on, the call's owner is always mailed as an extra
                    ' call watcher, provided UserEmail is not empty.
                    If blnOwnerIsCallWatcher Then
                        strActiveMailTo = objCallDetails.UserEmail

                        If objQueueDetails.PrimaryAddress <> "" And strActiveMailTo <> "" And strEmailSubject <> "" And strNotes <> "" Then
                            objMailMessage.Reset()
                            objMailMessage.Recipients.Clear()
                            objMailMessage.BodyParts.Clear()

                            oMailOutUtils.AddRecipients(objMailMessage, strActiveMailTo, "", "")
                            oMailOutUtils.AddRecipients(objMailMessage, "", "", strLoggingBCCAddress)

                            objMailMessage.From.Email = objQueueDetails.PrimaryAddress
                            objMailMessage.From.Name = GetEmailFromName("", objQueueDetails.PrimaryDisplayName)

                            objMailMessage.Subject = strEmailSubject

                            If blnCheckBodyForHTML Then
                                If Not oUtils1.HTMLCheck((strNotes)) Then
                                    ' strNotes is converted in place here because only one message
                                    ' is built from it.
                                    strNotes = Replace(oUtils1.ConvertToSpecialChars(strNotes), vbCr, "<br>")
                                End If
                            End If

                            objMailMessage.BodyParts.Add(strNotes, BodyPartFormat.HTML)

                            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Call Watcher (Owner Is Call Watcher Enabled) Message about to be sent to: " & strActiveMailTo)

                            blnSendWatcherLoopOK = oMailOutUtils.SendEmailObject(objMailMessage, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True)

                            If blnSendWatcherLoopOK = False Then
                                blnSendWatcherLoopFailed = True
                                strCustomBody &= "Recipient: " & strActiveMailTo & " - " & oMailOutUtils.SendMailErrorMessage & "<br>"
                                ' Here the failure is recorded immediately, because at most one
                                ' recipient is involved.
                                LogMailDeliveryFailure(intTempAuditCount, intTempCallID, RecordType.Call, intTempLinkID, "", "", "", strEmailSubject, strNotes, strCustomBody)
                            End If
                        End If
                    Else
                        ' Action 19 can only reach this test when hshWatcherActions enables
                        ' watcher mail for action 19, because the test is nested inside that
                        ' block.
                        If (intTempActionID = 19 And blnNotifyOwnerOnEmailUpdateFromRequestor) Then
                            strActiveMailTo = objCallDetails.UserEmail
                            If strActiveMailTo = "" Then
                                ' As with the alert branch, the queue's secondary address is used
                                ' when the call has no owner email.
                                strActiveMailTo = objQueueDetails.SecondaryAddress
                            End If

                            If objQueueDetails.PrimaryAddress <> "" And strActiveMailTo <> "" And strEmailSubject <> "" And strNotes <> "" Then
                                objMailMessage.Reset()
                                objMailMessage.Recipients.Clear()
                                objMailMessage.BodyParts.Clear()

                                oMailOutUtils.AddRecipients(objMailMessage, strActiveMailTo, "", "")
                                oMailOutUtils.AddRecipients(objMailMessage, "", "", strLoggingBCCAddress)

                                objMailMessage.From.Email = objQueueDetails.PrimaryAddress
                                objMailMessage.From.Name = GetEmailFromName("", objQueueDetails.PrimaryDisplayName)

                                objMailMessage.Subject = strEmailSubject

                                If blnCheckBodyForHTML Then
                                    If Not oUtils1.HTMLCheck((strNotes)) Then
                                        strNotes = Replace(oUtils1.ConvertToSpecialChars(strNotes), vbCr, "<br>")
                                    End If
                                End If

                                objMailMessage.BodyParts.Add(strNotes, BodyPartFormat.HTML)

                                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Call Watcher Message (Email Update From Requestor) about to be sent to: " & strActiveMailTo)

                                blnSendWatcherLoopOK = oMailOutUtils.SendEmailObject(objMailMessage, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True)

                                If blnSendWatcherLoopOK = False Then
                                    blnSendWatcherLoopFailed = True
                                    strCustomBody &= "Recipient: " & strActiveMailTo & " - " & oMailOutUtils.SendMailErrorMessage & "<br>"
                                    LogMailDeliveryFailure(intTempAuditCount, intTempCallID, RecordType.Call, intTempLinkID, "", "", "", strEmailSubject, strNotes, strCustomBody)
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' The row's attachment folder is removed recursively once every send for the row is
            ' done, including the watcher mail.
            If intTempEmailAttachments Then
                Try
                    System.IO.Directory.Delete(strTempEmailAttachmentPath, True)
                Catch exDeleteDir As Exception
                    ' A failed delete is swallowed without a log entry and does not affect
                    ' blnResult.
                    blnAttachmentsOK = False
                End Try
            End If

            ' The flag is updated only when blnResult is True. A row whose failure could not be
            ' recorded keeps its flag, so the SendMail = 1 query would select it again unless
            ' something else changes it.
            If blnResult = True Then
                UpdateSendMailFlag(intTempAuditCount, RecordType.Call)
            End If
        Next

        ' The class-level datasets are emptied when the run ends, so later users of objDataSet and
        ' objWDataSet start from empty tables.
        objDataSet.Clear()
        objWDataSet.Clear()

        objCallDetails = Nothing
        objQueueDetails = Nothing

        objMailMessage = Nothing

    End Sub


End Class
