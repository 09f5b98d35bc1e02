' Sends the mail queued in the problem audit log, then marks each audit row as sent once it has
' been handled. CheckProblemAudit reads every tbl_ProblemAudit row flagged SendMail = 1 into the
' class-level objDataSet. For each row it loads the problem and its queue, stages the row's
' attachments in a temporary folder, and picks a send path by ActionID: requester mail, direct
' mail to MailTo, owner alerts, fax, or a free-form message for negative IDs. When that main step
' reports success, watcher notifications follow for the same row. A single EmailMessage is reused
' for every send, so it is reset and its collections cleared before each message is built.
' UpdateSendMailFlag runs last, so a row stays queued when its send fails and
' LogMailDeliveryFailure also returns False.
Imports AlreRen.belroLor.Library
Imports System.IO

Imports Quiksoft.EasyMail

Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Partial Public Class obnoTia
    Inherits System.ServiceProcess.ServiceBase

#Region "Methods"

    ''' <summary>
    ''' Handles the whole pending audit log in one pass, in ascending ActionCount with ActionDate
    ''' only breaking ties. It returns early, sending nothing, only when the audit query throws.
    ''' </summary>
    Public Sub CheckProblemAudit()
        Dim drCheckPredicate As Boolean
        Dim intCount As Integer = 0
        Dim intIndex As Integer = 0
        Dim eMail As SMTP.EmailMessage
        Dim recEmail As SMTP.Recipient
        Dim objProblem As New ProblemDetails
        Dim objQueue As New QueueDetails
        Dim strMsgBody As String = String.Empty
        Dim strMsgSubject As String = String.Empty
        Dim strMsgCc As String = String.Empty
        Dim strMsgBcc As String = String.Empty
        ' Carries the outcome of the row's main send. It restarts at True for each row, so a row
        ' whose ActionID matches no branch, or whose branch skips sending, still gets watcher mail
        ' and has its sent flag cleared.
        Dim blnResult As Boolean
        Dim blnHasAttachments As Boolean = False
        ' Number of attachment records for the current audit row. A non-zero value also decides
        ' whether the temporary folder is deleted at the end of the row.
        Dim lngAttachmentCount As Integer = 0
        Dim strAttachFolder As String = String.Empty
        Dim strAttachFileName As String = String.Empty
        Dim strAttachFileAlias As String = String.Empty
        Dim intQueueID As Integer = 0
        Dim intLinkID As Integer = 0
        Dim intActionID As Integer = 0
        Dim intProblemID As Integer = 0
        Dim intAttachSeqNum As Integer = 0
        Dim blnSend As Boolean = False
        Dim intActionCount As Integer = 0
        Dim intSkillGroupID As Integer = 0
        Dim intIndex2 As Integer = 0

        Dim intAllWatchersCount As Integer = 0
        Dim intWatcherIndex As Integer = 0
        Dim strWatcherEmail As String = ""
        ' blnFailed and strNotificationBody gather watcher send failures per watcher group, so
        ' each group yields at most one failure log entry. The two owner paths are the exception:
        ' they log on the failing send itself.
        Dim blnFailed As Boolean
        Dim strNotificationBody As String
        ' Holds first whether the action is enabled in hshWatcherActions and then, reused, the
        ' result of each individual watcher send.
        Dim blnSendWatcherReminders As Boolean = False

        ' The To list of the message being built; LogMailDeliveryFailure also records it as the
        ' recipient when a send fails.
        Dim sReqEmail As String = String.Empty

        ' Both detail objects are reused for every row. Their connection strings are set once
        ' here, and each row only changes ProblemID or QueueID before reloading.
        objProblem.ConnectionString = strConnect
        objQueue.ConnectionString = strConnect

        '<-- Get a list of audit records that have not been processed
        Dim objAuditAttach As New DataSet
        ' This empty DataSet is replaced for each row by the result of GetAttachmentDetails.
        objAuditAttach.Clear()
        Try
            ' Only rows still flagged SendMail = 1 are read, so a row leaves this query only after
            ' UpdateSendMailFlag has run for it.
            strSQL = "SELECT ActionCount, ProblemID, LinkID, ActionID, ActionDate, PerformedOn, " & _
                     "TimeWorked, UserID, Description, Notes, Headers, Subject, ResUserID, SendMail, MailFrom, MailTo, MailCc, MailBcc " & _
                     "FROM tbl_ProblemAudit " & _
                     "WHERE SendMail = 1 " & _
                     "ORDER BY ActionCount, ActionDate"
            ' A new SqlDatabase on the class connection string runs the text query, and the
            ' returned DataSet replaces the class-level objDataSet.
            Dim db As New SqlDatabase(strConnect)
            objDataSet.Clear()
            objDataSet = db.ExecuteDataSet(System.Data.CommandType.Text, strSQL)
            ' Every later lookup addresses the table by the name AuditLog, so the rename has to
            ' happen before the loop starts.
            objDataSet.Tables(0).TableName = "AuditLog"
            db = Nothing
        Catch ex As Exception
            ' On a load failure only the reason is logged and nothing is sent; the rows keep their
            ' flag and are picked up by the next call.
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to load Audit Log: " & ex.Source & " - " & ex.Message)
            Exit Sub
        End Try

        intCount = 0

        ' Fixes the loop bound. An empty result makes the loop run zero times, and the method then
        ' only clears its data sets.
        intCount = objDataSet.Tables("AuditLog").Rows.Count

        ' Each mail library component gets its key before the message and recipient objects are
        ' created below.
        SMTP.License.Key = "YOUR-EASYMAIL-LICENSE-KEY"
        POP3.License.Key = "YOUR-EASYMAIL-LICENSE-KEY"
        IMAP4.License.Key = "YOUR-EASYMAIL-LICENSE-KEY"
        SSL.License.Key = "YOUR-EASYMAIL-SSL-LICENSE-KEY"

        ' One message object serves every send in this method, watcher mail included. That is why
        ' each new message starts with Reset and cleared collections.
        eMail = New SMTP.EmailMessage
        recEmail = New SMTP.Recipient

        blnResult = True
        drCheckPredicate = True

        ' Rows are addressed by their position in AuditLog; the same position is later passed to
        ' ReplaceAuditTags.
        For intIndex = 0 To intCount - 1

            ' Clearing recipients and body parts keeps the previous row's addresses and body text
            ' out of this row's message.
            eMail.Reset()
            CType(eMail.Recipients, SMTP.Collection).Clear()
            CType(eMail.BodyParts, SMTP.Collection).Clear()

            blnHasAttachments = False
            blnResult = True
            drCheckPredicate = True

            ' A DBNull LinkID is treated as 0. The link id is used only when a failure is passed
            ' to LogMailDeliveryFailure.
            intProblemID = CInt(objDataSet.Tables("AuditLog").Rows(intIndex).Item("ProblemID"))
            If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intIndex).Item("LinkID")) Then
                intLinkID = CInt(objDataSet.Tables("AuditLog").Rows(intIndex).Item("LinkID"))
            Else
                intLinkID = 0
            End If

            ' Loading the problem supplies the queue, the owner and requester addresses, and the
            ' skill group that the branches below read.
            objProblem.ProblemID = intProblemID
            objProblem.GetProblemDetails()

            ' The queue supplies the From address and display name, plus the subject and message
            ' templates for each watcher kind.
            intQueueID = objProblem.QueueID
            objQueue.QueueID = intQueueID
            objQueue.GetQueueDetails()


            ' ActionID selects the send path below. ActionCount acts as the audit row's key for
            ' attachments, failure logging and the final UpdateSendMailFlag.
            intActionID = CInt(objDataSet.Tables("AuditLog").Rows(intIndex).Item("ActionID"))
            intActionCount = CInt(objDataSet.Tables("AuditLog").Rows(intIndex).Item("ActionCount"))

            ' Attachments are looked up per audit row rather than per problem, so only files
            ' stored with this action are sent.
            objAuditAttach = GetAttachmentDetails(intActionCount, RecordType.Problem)
            lngAttachmentCount = objAuditAttach.Tables("Attachments").Rows.Count

            ' Attachments are cleared on their own here because they are filled before any branch
            ' runs and must not carry over from the previous row.
            CType(eMail.Attachments, SMTP.Collection).Clear()
            strAttachFolder = ""
            If lngAttachmentCount <> 0 Then
                blnHasAttachments = True
                ' A new GUID-named folder per row keeps the extracted files of different rows
                ' apart. strTempFolder is concatenated directly, so it has to end with a path
                ' separator already.
                strAttachFolder = strTempFolder & GUIDGen()
                Try
                    Directory.CreateDirectory(strAttachFolder)
                Catch ex As Exception
                    ' If the folder cannot be created, the row is still processed, just without
                    ' attachments; the later delete attempt then fails quietly.
                    blnHasAttachments = False
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Igonoring all attachments: " & ex.Message.ToString())
                End Try

                If blnHasAttachments = True Then
                    For intIndex2 = 0 To lngAttachmentCount - 1
                        ' Attachment rows with a null SeqNum are skipped. Otherwise the file is
                        ' written into the folder and attached under its alias, but only when both
                        ' returned names are non-empty.
                        If Not IsDBNull(objAuditAttach.Tables("Attachments").Rows(intIndex2).Item("SeqNum")) Then
                            intAttachSeqNum = CInt(objAuditAttach.Tables("Attachments").Rows(intIndex2).Item("SeqNum"))
                            GetAttachmentFromDB(strAttachFolder, intActionCount, RecordType.Problem, intAttachSeqNum, strAttachFileName, strAttachFileAlias)
                            If (strAttachFileName <> "") And (strAttachFileAlias <> "") Then
                                eMail.Attachments.Add(strAttachFileName, strAttachFileAlias)
                            End If
                        End If
                    Next
                End If
            End If


            ' Requester mail goes to the problem's Email, its ReqEmail, or both, depending on
            ' intEmailRequestors.
            If intActionID = 128 Or intActionID = 129 Or intActionID = 134 Or intActionID = 135 Or intActionID = 142 Then

                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intIndex).Item("Subject")) Then
                    strMsgSubject = CStr(objDataSet.Tables("AuditLog").Rows(intIndex).Item("Subject"))
                Else
                    strMsgSubject = ""
                End If
                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intIndex).Item("Notes")) Then
                    strMsgBody = CStr(objDataSet.Tables("AuditLog").Rows(intIndex).Item("Notes"))
                Else
                    strMsgBody = ""
                End If
                ' blnSend only checks that the chosen address source is non-empty. With
                ' intEmailRequestors at any value other than 1, 2 or 3, nothing is sent for these
                ' actions and the row is still marked as processed.
                blnSend = False
                Select Case intEmailRequestors
                    Case 1
                        If objProblem.Email <> "" Then
                            blnSend = True
                        End If
                    Case 2
                        If objProblem.ReqEmail <> "" Then
                            blnSend = True
                        End If
                    Case 3
                        If objProblem.Email <> "" Then
                            blnSend = True
                        End If
                        If objProblem.ReqEmail <> "" Then
                            blnSend = True
                        End If
                End Select
                ' All four conditions must hold. A missing subject, body or queue address means no
                ' mail, yet blnResult stays True, so the row is marked sent anyway.
                If (strMsgSubject <> "") And (strMsgBody <> "") And (objQueue.PrimaryAddress <> "") And blnSend Then

                    ' The queue's primary address is decoded to its bare address part. The display
                    ' name comes from GetEmailFromName, which combines the owner's full name with
                    ' the queue display name.
                    eMail.From.Email = oMailOutUtils.DecodeEmailAddress(objQueue.PrimaryAddress, False)
                    eMail.From.Name = GetEmailFromName(objProblem.HDUserFullName, objQueue.PrimaryDisplayName)
                    ' The logging BCC address is added as a blind copy before the real recipients.
                    oMailOutUtils.AddRecipients(eMail, "", "", strLoggingBCCAddress)

                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intIndex).Item("MailCc")) Then
                        strMsgCc = CStr(objDataSet.Tables("AuditLog").Rows(intIndex).Item("MailCc"))
                    Else
                        strMsgCc = ""
                    End If
                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intIndex).Item("MailBcc")) Then
                        strMsgBcc = CStr(objDataSet.Tables("AuditLog").Rows(intIndex).Item("MailBcc"))
                    Else
                        strMsgBcc = ""
                    End If

                    Select Case intEmailRequestors
                        Case 1
                            sReqEmail = objProblem.Email
                            oMailOutUtils.AddRecipients(eMail, sReqEmail, strMsgCc, strMsgBcc)
                        Case 2
                            sReqEmail = objProblem.ReqEmail
                            oMailOutUtils.AddRecipients(eMail, sReqEmail, strMsgCc, strMsgBcc)
                        Case 3
                            ' With both sources set, the list becomes A;B. If one of them is
                            ' empty, the separator is still included, giving for example ;B.
                            sReqEmail = objProblem.Email & ";" & objProblem.ReqEmail
                            oMailOutUtils.AddRecipients(eMail, sReqEmail, strMsgCc, strMsgBcc)
                    End Select

                    eMail.Subject = strMsgSubject

                    ' With HTML checking on, a body that HTMLCheck does not recognise as HTML is
                    ' escaped by ConvertToSpecialChars. Each remaining carriage return then
                    ' becomes <br>, so a plain text note keeps its line breaks inside the HTML
                    ' body part.
                    If blnCheckBodyForHTML = True Then
                        If oUtils1.HTMLCheck(strMsgBody) = False Then
                            strMsgBody = Replace(oUtils1.ConvertToSpecialChars(strMsgBody), vbCr, "<br>")
                        End If
                    End If

                    ' Branding runs after the HTML conversion, so whatever it adds is not escaped.
                    strMsgBody = Branding(strMsgBody, blnBranding)

                    eMail.BodyParts.Add(strMsgBody, SMTP.BodyPartFormat.HTML)

                    ' Action 129 is sent only when blnEmailResolveAndClose is on. Otherwise
                    ' blnResult stays True and the row is marked without any message.
                    If intActionID = 129 Then
                        If blnEmailResolveAndClose Then
                            blnResult = oMailOutUtils.SendEmailObject(eMail, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True)
                            If blnResult = False Then
                                ' A failed send is passed to LogMailDeliveryFailure, and its
                                ' return value replaces blnResult. The row's sent flag is
                                ' therefore cleared only when that call returns True.
                                blnResult = LogMailDeliveryFailure(CStr(intActionCount), intProblemID, RecordType.Problem, intLinkID, sReqEmail, strMsgCc, strMsgBcc, strMsgSubject, strMsgBody, oMailOutUtils.SendMailErrorMessage)
                            End If
                        End If
                    Else
                        blnResult = oMailOutUtils.SendEmailObject(eMail, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True)
                        If blnResult = False Then
                            blnResult = LogMailDeliveryFailure(CStr(intActionCount), intProblemID, RecordType.Problem, intLinkID, sReqEmail, strMsgCc, strMsgBcc, strMsgSubject, strMsgBody, oMailOutUtils.SendMailErrorMessage)
                        End If
                    End If

                End If

            End If


            ' Direct mail to the addresses stored in the row's MailTo, with the row's MailCc and
            ' MailBcc as copies.
            If intActionID = 139 Or intActionID = 140 Then

                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intIndex).Item("Subject")) Then
                    strMsgSubject = CStr(objDataSet.Tables("AuditLog").Rows(intIndex).Item("Subject"))
                Else
                    strMsgSubject = ""
                End If
                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intIndex).Item("Notes")) Then
                    strMsgBody = CStr(objDataSet.Tables("AuditLog").Rows(intIndex).Item("Notes"))
                Else
                    strMsgBody = ""
                End If
                If (strMsgSubject <> "") And (strMsgBody <> "") And (objQueue.PrimaryAddress <> "") Then

                    ' Unlike the requester branch, the queue address is used as stored, without
                    ' DecodeEmailAddress.
                    eMail.From.Email = objQueue.PrimaryAddress
                    eMail.From.Name = GetEmailFromName(objProblem.HDUserFullName, objQueue.PrimaryDisplayName)
                    oMailOutUtils.AddRecipients(eMail, "", "", strLoggingBCCAddress)
                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intIndex).Item("MailCc")) Then
                        strMsgCc = CStr(objDataSet.Tables("AuditLog").Rows(intIndex).Item("MailCc"))
                    Else
                        strMsgCc = ""
                    End If
                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intIndex).Item("MailBcc")) Then
                        strMsgBcc = CStr(objDataSet.Tables("AuditLog").Rows(intIndex).Item("MailBcc"))
                    Else
                        strMsgBcc = ""
                    End If
                    ' A null or empty MailTo reroutes the message to strErrorEmail and flags the
                    ' subject. For example, the subject Reply becomes No To: Address Specified -
                    ' Reply.
                    If IsDBNull(objDataSet.Tables("AuditLog").Rows(intIndex).Item("MailTo")) OrElse (objDataSet.Tables("AuditLog").Rows(intIndex).Item("MailTo") = "") Then
                        sReqEmail = strErrorEmail
                        strMsgSubject = "No To: Address Specified - " & strMsgSubject
                    Else
                        sReqEmail = CStr(objDataSet.Tables("AuditLog").Rows(intIndex).Item("MailTo"))
                    End If

                    ' The row's Cc and Bcc lists are kept even when the To address has fallen back
                    ' to strErrorEmail.
                    oMailOutUtils.AddRecipients(eMail, sReqEmail, strMsgCc, strMsgBcc)


                    eMail.Subject = strMsgSubject

                    If blnCheckBodyForHTML = True Then
                        If oUtils1.HTMLCheck(strMsgBody) = False Then
                            strMsgBody = Replace(oUtils1.ConvertToSpecialChars(strMsgBody), vbCr, "<br>")
                        End If
                    End If

                    strMsgBody = Branding(strMsgBody, blnBranding)

                    eMail.BodyParts.Add(strMsgBody, SMTP.BodyPartFormat.HTML)

                    blnResult = oMailOutUtils.SendEmailObject(eMail, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True)
                    If blnResult = False Then
                        blnResult = LogMailDeliveryFailure(CStr(intActionCount), intProblemID, RecordType.Problem, intLinkID, sReqEmail, strMsgCc, strMsgBcc, strMsgSubject, strMsgBody, oMailOutUtils.SendMailErrorMessage)
                    End If

                End If

            End If

            ' Owner alerts go to a single address, with no Cc or Bcc taken from the audit row.
            If intActionID = 136 Or intActionID = 137 Or intActionID = 138 Then

                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intIndex).Item("Subject")) Then
                    strMsgSubject = CStr(objDataSet.Tables("AuditLog").Rows(intIndex).Item("Subject"))
                Else
                    strMsgSubject = ""
                End If
                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intIndex).Item("Notes")) Then
                    strMsgBody = CStr(objDataSet.Tables("AuditLog").Rows(intIndex).Item("Notes"))
                Else
                    strMsgBody = ""
                End If
                If (objQueue.PrimaryAddress <> "") And (strMsgSubject <> "") And (strMsgBody <> "") Then

                    ' The problem is reloaded before UserEmail is read; the ID is the same one
                    ' loaded at the top of the row.
                    objProblem.ProblemID = intProblemID
                    objProblem.GetProblemDetails()

                    sReqEmail = ""
                    ' Falls back to the queue's secondary address when the owner has none. If both
                    ' are empty, nothing is sent and the row is still marked.
                    If objProblem.UserEmail <> "" Then
                        sReqEmail = objProblem.UserEmail
                    Else
                        sReqEmail = objQueue.SecondaryAddress
                    End If
                    strMsgCc = ""
                    strMsgBcc = ""

                    If sReqEmail <> "" Then

                        ' The alert kind is logged before sending, so the debug log shows each
                        ' attempt even if the send then fails.
                        Select Case intActionID
                            Case 136
                                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Due Date notification about to be sent to: " & sReqEmail)
                            Case 137
                                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Estimated Solution Date notification about to be sent to: " & sReqEmail)
                            Case 138
                                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Problem Assignment Alert about to be sent to: " & sReqEmail)
                        End Select

                        oMailOutUtils.AddRecipients(eMail, sReqEmail, "", "")
                        oMailOutUtils.AddRecipients(eMail, "", "", strLoggingBCCAddress)

                        eMail.From.Email = objQueue.PrimaryAddress
                        ' An empty owner name is passed, so only the queue display name feeds
                        ' GetEmailFromName for these alerts.
                        eMail.From.Name = GetEmailFromName("", objQueue.PrimaryDisplayName)

                        eMail.Subject = strMsgSubject

                        If blnCheckBodyForHTML = True Then
                            If oUtils1.HTMLCheck(strMsgBody) = False Then
                                strMsgBody = Replace(oUtils1.ConvertToSpecialChars(strMsgBody), vbCr, "<br>")
                            End If
                        End If

                        strMsgBody = Branding(strMsgBody, blnBranding)

                        eMail.BodyParts.Add(strMsgBody, SMTP.BodyPartFormat.HTML)

                        blnResult = oMailOutUtils.SendEmailObject(eMail, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True)
                        If blnResult = False Then
                            blnResult = LogMailDeliveryFailure(CStr(intActionCount), intProblemID, RecordType.Problem, intLinkID, sReqEmail, strMsgCc, strMsgBcc, strMsgSubject, strMsgBody, oMailOutUtils.SendMailErrorMessage)
                        End If
                    End If
                End If

            End If


            ' Fax branch. Unlike the others it does not require a body, and it accepts either a
            ' dedicated fax sender or the queue address.
            If intActionID = 146 Then

                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intIndex).Item("Subject")) Then
                    strMsgSubject = CStr(objDataSet.Tables("AuditLog").Rows(intIndex).Item("Subject"))
                Else
                    strMsgSubject = ""
                End If
                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intIndex).Item("Notes")) Then
                    strMsgBody = CStr(objDataSet.Tables("AuditLog").Rows(intIndex).Item("Notes"))
                Else
                    strMsgBody = ""
                End If
                If (strMsgSubject <> "") And ((objQueue.PrimaryAddress <> "") Or (strFaxSMTPFrom <> "")) Then

                    ' When strFaxSMTPFrom is set, it is used alone without a display name.
                    ' Otherwise From is built from the queue as in the other branches.
                    If strFaxSMTPFrom <> "" Then
                        eMail.From.Email = strFaxSMTPFrom
                    Else
                        eMail.From.Email = objQueue.PrimaryAddress
                        eMail.From.Name = GetEmailFromName(objProblem.HDUserFullName, objQueue.PrimaryDisplayName)
                    End If
                    If IsDBNull(objDataSet.Tables("AuditLog").Rows(intIndex).Item("MailTo")) OrElse (objDataSet.Tables("AuditLog").Rows(intIndex).Item("MailTo") = "") Then
                        sReqEmail = strErrorEmail
                        strMsgSubject = "No To: Address Specified - " & strMsgSubject
                    Else
                        ' The fax number has its spaces removed and is wrapped in the configured
                        ' prefix and suffix. For example, MailTo 555 0100 becomes
                        ' strFaxAddressPrefix followed by 5550100 followed by strFaxAddressSuffix.
                        sReqEmail = strFaxAddressPrefix & Replace(CStr(objDataSet.Tables("AuditLog").Rows(intIndex).Item("MailTo")), " ", "") & strFaxAddressSuffix
                    End If
                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intIndex).Item("MailCc")) Then
                        strMsgCc = CStr(objDataSet.Tables("AuditLog").Rows(intIndex).Item("MailCc"))
                    Else
                        strMsgCc = ""
                    End If
                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intIndex).Item("MailBcc")) Then
                        strMsgBcc = CStr(objDataSet.Tables("AuditLog").Rows(intIndex).Item("MailBcc"))
                    Else
                        strMsgBcc = ""
                    End If

                    ' The row's MailCc and MailBcc are added alongside the fax address or the
                    ' strErrorEmail fallback.
                    oMailOutUtils.AddRecipients(eMail, sReqEmail, strMsgCc, strMsgBcc)

                    eMail.Subject = strMsgSubject


                    ' With intFaxCodeBase 1, the body is wrapped in an html element with an empty
                    ' head; any other value leaves it unchanged.
                    Select Case intFaxCodeBase
                        Case 1
                            strMsgBody = "<html><head><title></title></head>" & strMsgBody & "</html>"
                    End Select

                    Dim strFaxFolder As String = ""
                    ' In attachment mode, the fax content travels as a file named Fax.htm and the
                    ' message body is emptied.
                    If blnFaxSendAsAttachment = True Then
                        Dim eMail2 As SMTP.EmailMessage
                        Dim intIndex3 As Integer

                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Sending Fax As Attachment")
                        strFaxFolder = ""

                        strFaxFolder = strTempFolder & GUIDGen()
                        Try
                            Directory.CreateDirectory(strFaxFolder)
                        Catch ex As Exception
                            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to create temporary folder for Fax: " & ex.Source & " - " & ex.Message)
                        End Try

                        ' eMail2 only holds the row's existing attachments temporarily, so that
                        ' the fax file can be added ahead of them.
                        eMail2 = New SMTP.EmailMessage
                        intIndex3 = 0
                        For intIndex3 = 0 To eMail.Attachments.Count - 1
                            eMail2.Attachments.Add(eMail.Attachments(intIndex3))
                        Next
                        CType(eMail.Attachments, SMTP.Collection).Clear()

                        ' FaxToFile writes the body into the fax folder using ActionCount.
                        ' strAttachFileName is checked afterwards and, when non-empty, attached as
                        ' Fax.htm.
                        FaxToFile(strMsgBody, strFaxFolder, intActionCount, 0, strAttachFileName)
                        If strAttachFileName <> "" Then
                            eMail.Attachments.Add(strAttachFileName, "Fax.htm")
                        End If

                        ' The held attachments are re-added after the fax file. With two stored
                        ' files, the order becomes Fax.htm, first file, second file.
                        For intIndex3 = 0 To eMail2.Attachments.Count - 1
                            eMail.Attachments.Add(eMail2.Attachments(intIndex3))
                        Next
                        strMsgBody = ""

                        eMail2 = Nothing

                    End If

                    ' intFaxFormat 0 adds an HTML body part and 1 a plain one; in attachment mode
                    ' that part is empty.
                    Select Case intFaxFormat
                        Case 0
                            eMail.BodyParts.Add(strMsgBody, SMTP.BodyPartFormat.HTML)
                        Case 1
                            eMail.BodyParts.Add(strMsgBody, SMTP.BodyPartFormat.Plain)
                    End Select

                    ' The encoding is set on BodyParts(0), which is the part added just above,
                    ' because body parts were cleared at the start of the row.
                    Select Case intFaxEncoding
                        Case 0
                            eMail.BodyParts(0).Encoding = SMTP.BodyPartEncoding.SevenBit
                        Case 1
                            eMail.BodyParts(0).Encoding = SMTP.BodyPartEncoding.QuotedPrintable
                        Case 2
                            eMail.BodyParts(0).Encoding = SMTP.BodyPartEncoding.Base64
                    End Select

                    ' Fax mail uses its own SMTP server, port, account and TLS settings, sharing
                    ' only the SMTP log settings with normal mail.
                    blnResult = oMailOutUtils.SendFaxObject(eMail, strFaxSMTPServer, intFaxSMTPPort, intFaxSMTPAuthentication, strFaxSMTPAccount, strFaxSMTPPassword, intFAXSMTPSSLTLS, blnFAXSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, True)
                    If blnResult = False Then
                        blnResult = LogMailDeliveryFailure(CStr(intActionCount), intProblemID, RecordType.Problem, intLinkID, sReqEmail, strMsgCc, strMsgBcc, strMsgSubject, strMsgBody, oMailOutUtils.SendMailErrorMessage)
                    End If
                    ' The fax folder is removed whatever the send result. Delete errors are
                    ' swallowed, so cleanup does not stop the loop.
                    If strFaxFolder <> "" Then
                        Try
                            Directory.Delete(strFaxFolder, True)
                        Catch SysEx As Exception
                        End Try
                    End If

                End If

            End If

            ' Negative ActionIDs carry a complete message in the audit row itself, including its
            ' sender in MailFrom.
            If intActionID < 0 Then
                Dim sFromEmail As String = ""

                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intIndex).Item("MailFrom")) Then
                    sFromEmail = CStr(objDataSet.Tables("AuditLog").Rows(intIndex).Item("MailFrom"))
                Else
                    sFromEmail = ""
                End If

                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intIndex).Item("Subject")) Then
                    strMsgSubject = CStr(objDataSet.Tables("AuditLog").Rows(intIndex).Item("Subject"))
                Else
                    strMsgSubject = ""
                End If

                ' As in the other branches, an empty MailTo falls back to strErrorEmail. The
                ' prefixed subject is then non-empty even when Subject was null.
                If IsDBNull(objDataSet.Tables("AuditLog").Rows(intIndex).Item("MailTo")) OrElse (objDataSet.Tables("AuditLog").Rows(intIndex).Item("MailTo") = "") Then
                    sReqEmail = strErrorEmail
                    strMsgSubject = "No To: Address Specified - " & strMsgSubject
                Else
                    sReqEmail = CStr(objDataSet.Tables("AuditLog").Rows(intIndex).Item("MailTo"))
                End If

                If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intIndex).Item("Notes")) Then
                    strMsgBody = CStr(objDataSet.Tables("AuditLog").Rows(intIndex).Item("Notes"))
                Else
                    strMsgBody = ""
                End If

                ' Sender, recipient, subject and body must all be present. Otherwise only a log
                ' line is written, and the row is still marked because blnResult stays True.
                If (sFromEmail <> "") And (sReqEmail <> "") And (strMsgSubject <> "") And (strMsgBody <> "") Then

                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Special Feature - About To Send Email (Audit Log: " & intActionCount.ToString & ") To: " & sReqEmail)
                    oMailOutUtils.AddRecipients(eMail, "", "", strLoggingBCCAddress)
                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intIndex).Item("MailCc")) Then
                        strMsgCc = CStr(objDataSet.Tables("AuditLog").Rows(intIndex).Item("MailCc"))
                    Else
                        strMsgCc = ""
                    End If

                    If Not IsDBNull(objDataSet.Tables("AuditLog").Rows(intIndex).Item("MailBcc")) Then
                        strMsgBcc = CStr(objDataSet.Tables("AuditLog").Rows(intIndex).Item("MailBcc"))
                    Else
                        strMsgBcc = ""
                    End If

                    oMailOutUtils.AddRecipients(eMail, sReqEmail, strMsgCc, strMsgBcc)

                    ' MailFrom is decoded twice from the same value: with False for the address
                    ' and with True for the display name.
                    eMail.From.Email = oMailOutUtils.DecodeEmailAddress(sFromEmail, False)
                    eMail.From.Name = oMailOutUtils.DecodeEmailAddress(sFromEmail, True)

                    eMail.Subject = strMsgSubject

                    If blnCheckBodyForHTML = True Then
                        If oUtils1.HTMLCheck(strMsgBody) = False Then
                            strMsgBody = Replace(oUtils1.ConvertToSpecialChars(strMsgBody), vbCr, "<br>")
                        End If
                    End If

                    strMsgBody = Branding(strMsgBody, blnBranding)

                    eMail.BodyParts.Add(strMsgBody, SMTP.BodyPartFormat.HTML)

                    blnResult = oMailOutUtils.SendEmailObject(eMail, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True)
                    If blnResult = False Then
                        blnResult = LogMailDeliveryFailure(CStr(intActionCount), intProblemID, RecordType.Problem, intLinkID, sReqEmail, strMsgCc, strMsgBcc, strMsgSubject, strMsgBody, oMailOutUtils.SendMailErrorMessage)
                    End If
                Else
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Special Feature - About To Send Email Failed (Audit Log: " & intActionCount.ToString & ") - Minimum Email Requirements Were Not Met")
                End If

            End If
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            '-  Evaluate Watcher Actions                                  -
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

            blnFailed = False
            strNotificationBody = ""
            ' Watcher mail depends only on the main send outcome. Watcher send failures are logged
            ' but never change blnResult, so they do not keep the row queued.
            If blnResult = True Then

                ' The main message is discarded before any watcher mail; each watcher send below
                ' resets it again.
                eMail.Reset()
                CType(eMail.Recipients, SMTP.Collection).Clear()
                CType(eMail.BodyParts, SMTP.Collection).Clear()

                If intActionID = 133 Then   ' New Queue Record
                    blnFailed = False
                    ' Each watcher group starts a fresh failure report. Failing recipients are
                    ' appended to it, and the whole report is logged once after the group.
                    strNotificationBody = "New Problem Watcher Mail Delivery Failure: " & "<br><br>"

                    intQueueID = objProblem.QueueID
                    objWDataSet.Clear()
                    ' The new-call watchers for the problem's queue come back in a table named
                    ' Watchers, which the loop below reads.
                    objWDataSet = GetNewCallQueueWatchers(intQueueID)

                    strMsgSubject = objQueue.QWSubject
                    strMsgBody = objQueue.QWMessage

                    ' ReplaceAuditTags receives intIndex, the row's position in AuditLog, rather
                    ' than its ActionCount.
                    strMsgSubject = ReplaceAuditTags(strMsgSubject, intIndex, RecordType.Problem)
                    strMsgBody = ReplaceAuditTags(strMsgBody, intIndex, RecordType.Problem)

                    intAllWatchersCount = objWDataSet.Tables("Watchers").Rows.Count

                    For intWatcherIndex = 0 To intAllWatchersCount - 1

                        ' Each watcher row needs a non-null Email for CStr; an empty string is
                        ' simply skipped by the test below.
                        strWatcherEmail = CStr(objWDataSet.Tables("Watchers").Rows(intWatcherIndex).Item("Email"))

                        If (objQueue.PrimaryAddress <> "") And (strWatcherEmail <> "") And (strMsgSubject <> "") And (strMsgBody <> "") Then

                            eMail.Reset()
                            CType(eMail.Recipients, SMTP.Collection).Clear()
                            CType(eMail.BodyParts, SMTP.Collection).Clear()

                            oMailOutUtils.AddRecipients(eMail, strWatcherEmail, "", "")
                            oMailOutUtils.AddRecipients(eMail, "", "", strLoggingBCCAddress)


                            eMail.From.Email = objQueue.PrimaryAddress
                            eMail.From.Name = GetEmailFromName("", objQueue.PrimaryDisplayName)
                            eMail.Subject = strMsgSubject

                            ' The conversion works on a copy, so every watcher's conversion starts
                            ' from the unconverted template. Converting strMsgBody in place would
                            ' escape it again for the next watcher.
                            Dim strWatcherBody As String = strMsgBody
                            If blnCheckBodyForHTML = True Then
                                If oUtils1.HTMLCheck(strMsgBody) = False Then
                                    strWatcherBody = Replace(oUtils1.ConvertToSpecialChars(strMsgBody), vbCr, "<br>")
                                End If
                            End If

                            eMail.BodyParts.Add(strWatcherBody, SMTP.BodyPartFormat.HTML)
                            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> New Problem Queue Watcher Message about to be sent to: " & strWatcherEmail)
                            ' Watcher messages are not branded, unlike the main messages above.
                            blnSendWatcherReminders = oMailOutUtils.SendEmailObject(eMail, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True)
                            If blnSendWatcherReminders = False Then
                                blnFailed = True
                                strNotificationBody &= "Recipient: " & strWatcherEmail & " - " & oMailOutUtils.SendMailErrorMessage & "<br>"
                            End If
                        End If
                    Next

                    If blnFailed = True Then
                        ' Logged with empty recipient fields, with the accumulated report (for
                        ' example Recipient: A - error<br>Recipient: B - error<br>) as the error
                        ' text. The return value is ignored.
                        LogMailDeliveryFailure(CStr(intActionCount), intProblemID, RecordType.Problem, intLinkID, "", "", "", strMsgSubject, strMsgBody, strNotificationBody)
                    End If

                End If


                blnSendWatcherReminders = False
                ' Watcher mail is enabled per ActionID through hshWatcherActions. The key is the
                ' ID as text and the value must be numeric and equal to 1, so 1 enables it while
                ' 0, a missing key or non-numeric text do not.
                If hshWatcherActions.ContainsKey(intActionID.ToString) AndAlso IsNumeric(hshWatcherActions.Item(intActionID.ToString)) AndAlso CInt(hshWatcherActions.Item(intActionID.ToString)) = 1 Then
                    blnSendWatcherReminders = True
                End If
                If blnSendWatcherReminders = True Then

                    blnFailed = False
                    strNotificationBody = "Queue Watcher Mail Delivery Failure: " & "<br><br>"

                    intQueueID = objProblem.QueueID
                    objWDataSet.Clear()
                    ' Queue watchers get the queue's QW templates, the same ones used for action
                    ' 133 above.
                    objWDataSet = GetQueueWatchers(intQueueID)
                    strMsgSubject = objQueue.QWSubject
                    strMsgBody = objQueue.QWMessage

                    strMsgSubject = ReplaceAuditTags(strMsgSubject, intIndex, RecordType.Problem)
                    strMsgBody = ReplaceAuditTags(strMsgBody, intIndex, RecordType.Problem)

                    intAllWatchersCount = objWDataSet.Tables("Watchers").Rows.Count
                    For intWatcherIndex = 0 To intAllWatchersCount - 1

                        strWatcherEmail = CStr(objWDataSet.Tables("Watchers").Rows(intWatcherIndex).Item("Email"))

                        If (objQueue.PrimaryAddress <> "") And (strWatcherEmail <> "") And (strMsgSubject <> "") And (strMsgBody <> "") Then

                            eMail.Reset()
                            CType(eMail.Recipients, SMTP.Collection).Clear()
                            CType(eMail.BodyParts, SMTP.Collection).Clear()

                            oMailOutUtils.AddRecipients(eMail, strWatcherEmail, "", "")
                            oMailOutUtils.AddRecipients(eMail, "", "", strLoggingBCCAddress)

                            eMail.From.Email = objQueue.PrimaryAddress
                            eMail.From.Name = GetEmailFromName("", objQueue.PrimaryDisplayName)
                            eMail.Subject = strMsgSubject

                            Dim strWatcherBody As String = strMsgBody
                            If blnCheckBodyForHTML = True Then
                                If oUtils1.HTMLCheck(strMsgBody) = False Then
                                    strWatcherBody = Replace(oUtils1.ConvertToSpecialChars(strMsgBody), vbCr, "<br>")
                                End If
                            End If

                            eMail.BodyParts.Add(strWatcherBody, SMTP.BodyPartFormat.HTML)
                            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Queue Watcher Message about to be sent to: " & strWatcherEmail)
                            blnSendWatcherReminders = oMailOutUtils.SendEmailObject(eMail, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True)
                            If blnSendWatcherReminders = False Then
                                blnFailed = True
                                strNotificationBody &= "Recipient: " & strWatcherEmail & " - " & oMailOutUtils.SendMailErrorMessage & "<br>"
                            End If
                        End If
                    Next

                    If blnFailed = True Then
                        LogMailDeliveryFailure(CStr(intActionCount), intProblemID, RecordType.Problem, intLinkID, "", "", "", strMsgSubject, strMsgBody, strNotificationBody)
                    End If
                    blnFailed = False
                    strNotificationBody = "Queue Group Watcher Mail Delivery Failure: " & "<br><br>"

                    intQueueID = objProblem.QueueID
                    ' Group watchers are selected by both the queue and the problem's skill group,
                    ' and they get the GW templates.
                    intSkillGroupID = objProblem.SkillGroupID
                    objWDataSet.Clear()
                    objWDataSet = GetQueueGroupWatchers(intQueueID, intSkillGroupID)
                    strMsgSubject = objQueue.GWSubject
                    strMsgBody = objQueue.GWMessage

                    strMsgSubject = ReplaceAuditTags(strMsgSubject, intIndex, RecordType.Problem)
                    strMsgBody = ReplaceAuditTags(strMsgBody, intIndex, RecordType.Problem)

                    intAllWatchersCount = objWDataSet.Tables("Watchers").Rows.Count
                    For intWatcherIndex = 0 To intAllWatchersCount - 1

                        strWatcherEmail = CStr(objWDataSet.Tables("Watchers").Rows(intWatcherIndex).Item("Email"))

                        If (objQueue.PrimaryAddress <> "") And (strWatcherEmail <> "") And (strMsgSubject <> "") And (strMsgBody <> "") Then

                            eMail.Reset()
                            CType(eMail.Recipients, SMTP.Collection).Clear()
                            CType(eMail.BodyParts, SMTP.Collection).Clear()

                            oMailOutUtils.AddRecipients(eMail, strWatcherEmail, "", "")
                            oMailOutUtils.AddRecipients(eMail, "", "", strLoggingBCCAddress)

                            eMail.From.Email = objQueue.PrimaryAddress
                            eMail.From.Name = GetEmailFromName("", objQueue.PrimaryDisplayName)
                            eMail.Subject = strMsgSubject

                            Dim strWatcherBody As String = strMsgBody
                            If blnCheckBodyForHTML = True Then
                                If oUtils1.HTMLCheck(strMsgBody) = False Then
                                    strWatcherBody = Replace(oUtils1.ConvertToSpecialChars(strMsgBody), vbCr, "<br>")
                                End If
                            End If

                            eMail.BodyParts.Add(strWatcherBody, SMTP.BodyPartFormat.HTML)
                            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Queue Group Watcher Message about to be sent to: " & strWatcherEmail)
                            blnSendWatcherReminders = oMailOutUtils.SendEmailObject(eMail, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True)
                            If blnSendWatcherReminders = False Then
                                blnFailed = True
                                strNotificationBody &= "Recipient: " & strWatcherEmail & " - " & oMailOutUtils.SendMailErrorMessage & "<br>"
                            End If
                        End If
                    Next

                    If blnFailed = True Then
                        LogMailDeliveryFailure(CStr(intActionCount), intProblemID, RecordType.Problem, intLinkID, "", "", "", strMsgSubject, strMsgBody, strNotificationBody)
                    End If

                    blnFailed = False
                    strNotificationBody = "Problem Watcher Mail Delivery Failure: " & "<br><br>"

                    objWDataSet.Clear()
                    ' Record watchers are those attached to this problem, and they get the CW
                    ' templates.
                    objWDataSet = GetRecordWatchers(intProblemID, RecordType.Problem)

                    strMsgSubject = objQueue.CWSubject
                    strMsgBody = objQueue.CWMessage

                    strMsgSubject = ReplaceAuditTags(strMsgSubject, intIndex, RecordType.Problem)
                    strMsgBody = ReplaceAuditTags(strMsgBody, intIndex, RecordType.Problem)

                    intAllWatchersCount = objWDataSet.Tables("Watchers").Rows.Count
                    For intWatcherIndex = 0 To intAllWatchersCount - 1

                        strWatcherEmail = CStr(objWDataSet.Tables("Watchers").Rows(intWatcherIndex).Item("Email"))

                        If (objQueue.PrimaryAddress <> "") And (strWatcherEmail <> "") And (strMsgSubject <> "") And (strMsgBody <> "") Then

                            eMail.Reset()
                            CType(eMail.Recipients, SMTP.Collection).Clear()
                            CType(eMail.BodyParts, SMTP.Collection).Clear()

                            oMailOutUtils.AddRecipients(eMail, strWatcherEmail, "", "")
                            oMailOutUtils.AddRecipients(eMail, "", "", strLoggingBCCAddress)

                            eMail.From.Email = objQueue.PrimaryAddress
                            eMail.From.Name = GetEmailFromName("", objQueue.PrimaryDisplayName)
                            eMail.Subject = strMsgSubject

                            Dim strWatcherBody As String = strMsgBody
                            If blnCheckBodyForHTML = True Then
                                If oUtils1.HTMLCheck(strMsgBody) = False Then
                                    strWatcherBody = Replace(oUtils1.ConvertToSpecialChars(strMsgBody), vbCr, "<br>")
                                End If
                            End If

                            eMail.BodyParts.Add(strWatcherBody, SMTP.BodyPartFormat.HTML)
                            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Problem Watcher Message about to be sent to: " & strWatcherEmail)
                            blnSendWatcherReminders = oMailOutUtils.SendEmailObject(eMail, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True)
                            If blnSendWatcherReminders = False Then
                                blnFailed = True
                                strNotificationBody &= "Recipient: " & strWatcherEmail & " - " & oMailOutUtils.SendMailErrorMessage & "<br>"
                            End If
                        End If
                    Next

                    If blnFailed = True Then
                        LogMailDeliveryFailure(CStr(intActionCount), intProblemID, RecordType.Problem, intLinkID, "", "", "", strMsgSubject, strMsgBody, strNotificationBody)
                    End If

                    blnFailed = False
                    strNotificationBody = "Problem Watcher Mail Delivery Failure: " & "<br><br>"
                    ' The owner branch reuses the CW subject and body that the record watcher
                    ' group left in strMsgSubject and strMsgBody.
                    If blnOwnerIsCallWatcher = True Then

                        strWatcherEmail = objProblem.UserEmail

                        If (objQueue.PrimaryAddress <> "") And (strWatcherEmail <> "") And (strMsgSubject <> "") And (strMsgBody <> "") Then

                            eMail.Reset()
                            CType(eMail.Recipients, SMTP.Collection).Clear()
                            CType(eMail.BodyParts, SMTP.Collection).Clear()

                            oMailOutUtils.AddRecipients(eMail, strWatcherEmail, "", "")
                            oMailOutUtils.AddRecipients(eMail, "", "", strLoggingBCCAddress)

                            eMail.From.Email = objQueue.PrimaryAddress
                            eMail.From.Name = GetEmailFromName("", objQueue.PrimaryDisplayName)
                            eMail.Subject = strMsgSubject

                            If blnCheckBodyForHTML = True Then
                                If oUtils1.HTMLCheck(strMsgBody) = False Then
                                    ' Here the body is converted in place, so the failure log
                                    ' below receives the converted text.
                                    strMsgBody = Replace(oUtils1.ConvertToSpecialChars(strMsgBody), vbCr, "<br>")
                                End If
                            End If

                            eMail.BodyParts.Add(strMsgBody, SMTP.BodyPartFormat.HTML)
                            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Problem Watcher (Owner Is Problem Watcher Enabled) Message about to be sent to: " & strWatcherEmail)
                            blnSendWatcherReminders = oMailOutUtils.SendEmailObject(eMail, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True)
                            If blnSendWatcherReminders = False Then
                                blnFailed = True
                                strNotificationBody &= "Recipient: " & strWatcherEmail & " - " & oMailOutUtils.SendMailErrorMessage & "<br>"
                                ' With a single recipient, the failure is logged immediately
                                ' rather than after a loop.
                                LogMailDeliveryFailure(CStr(intActionCount), intProblemID, RecordType.Problem, intLinkID, "", "", "", strMsgSubject, strMsgBody, strNotificationBody)
                            End If
                        End If
                    Else
                        If intActionID = 132 Then   ' Update from Requestor
                            ' Without the owner-as-watcher setting, only action 132 notifies the
                            ' owner, and only when this option is on. The queue's secondary
                            ' address stands in when the owner has no address.
                            If blnNotifyOwnerOnEmailUpdateFromRequestor = True Then
                                strWatcherEmail = objProblem.UserEmail
                                If strWatcherEmail = "" Then
                                    strWatcherEmail = objQueue.SecondaryAddress
                                End If

                                If (objQueue.PrimaryAddress <> "") And (strWatcherEmail <> "") And (strMsgSubject <> "") And (strMsgBody <> "") Then

                                    eMail.Reset()
                                    CType(eMail.Recipients, SMTP.Collection).Clear()
                                    CType(eMail.BodyParts, SMTP.Collection).Clear()

                                    oMailOutUtils.AddRecipients(eMail, strWatcherEmail, "", "")
                                    oMailOutUtils.AddRecipients(eMail, "", "", strLoggingBCCAddress)

                                    eMail.From.Email = objQueue.PrimaryAddress
                                    eMail.From.Name = GetEmailFromName("", objQueue.PrimaryDisplayName)
                                    eMail.Subject = strMsgSubject

                                    If blnCheckBodyForHTML = True Then
                                        If oUtils1.HTMLCheck(strMsgBody) = False Then
                                            strMsgBody = Replace(oUtils1.ConvertToSpecialChars(strMsgBody), vbCr, "<br>")
                                        End If
                                    End If

                                    eMail.BodyParts.Add(strMsgBody, SMTP.BodyPartFormat.HTML)
                                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Problem Watcher Message (Email Update From Requestor) about to be sent to: " & strWatcherEmail)
                                    blnSendWatcherReminders = oMailOutUtils.SendEmailObject(eMail, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True)
                                    If blnSendWatcherReminders = False Then
                                        blnFailed = True
                                        strNotificationBody &= "Recipient: " & strWatcherEmail & " - " & oMailOutUtils.SendMailErrorMessage & "<br>"
                                        LogMailDeliveryFailure(CStr(intActionCount), intProblemID, RecordType.Problem, intLinkID, "", "", "", strMsgSubject, strMsgBody, strNotificationBody)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' The attachment folder is deleted recursively whenever the row had attachment
            ' records, even if creating it failed; any error is swallowed.
            If lngAttachmentCount <> 0 Then
                Try
                    Directory.Delete(strAttachFolder, True)
                Catch SysEx As Exception
                    blnHasAttachments = False
                End Try
            End If

            ' Only here does the row leave the SendMail queue, after all of its mail has been
            ' attempted. A False result leaves it for the next call, which repeats the main send
            ' before any watcher mail.
            If blnResult = True Then UpdateSendMailFlag(intActionCount, RecordType.Problem)

        Next intIndex

        ' After the last row, the class-level data sets are emptied and the per-call objects
        ' released.
        objDataSet.Clear()
        objWDataSet.Clear()

        objProblem = Nothing
        objQueue = Nothing

        eMail = Nothing

    End Sub

#End Region

End Class
