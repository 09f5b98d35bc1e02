' Turns one received email into either a new call or an update of an existing call, task, problem
' or change request. Recipients, a combined HTML body and the sender are gathered first. Record
' IDs read from the subject are then looked up through shared detail objects; a missing or
' archived record, or a redirect tag, sends the mail down the new-call path. New calls take a
' queue from call XML, custom routing rules, addresses, the mailbox queue or the default queue,
' and get attachments and confirmation audit entries. Updates write an audit entry and may move
' the due date, reopen the record or apply task XML.
#Region " Imports "

Imports System.ServiceProcess
Imports System.Configuration
Imports System.Configuration.Install
Imports System.Threading
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Xml
Imports System.Threading.Thread
Imports Microsoft.Win32
Imports System.IO
Imports System.Net.Mail
Imports Microsoft.VisualBasic
Imports AlreRen.belroLor.Library
Imports AlreRen.belroLor.Library.Global_Objects

Imports Quiksoft.EasyMail
Imports Quiksoft.EasyMail.SSL
Imports Quiksoft.EasyMail.POP3
Imports Quiksoft.EasyMail.Parse

#End Region

Partial Public Class dalvaRia
    Inherits System.ServiceProcess.ServiceBase

#Region " Process Final Email Template "
    ''' <summary>
    ''' strSubject is ByVal, so the archived-tag rewrites, the "Redirect Call" replacement and the
    ''' confirmation subjects built below stay local and never reach the caller. strTempAttFolder is
    ''' only handed on to Process_Attachments. blnUndeliverable matters only on the update path,
    ''' where it sets intNotify to 0 for the email update entry. The sender, recipients and body are
    ''' read from objMail, but the subject used throughout is the parameter, not a value taken from
    ''' objMail.
    ''' </summary>
    Private Sub Process_StandardMail(ByVal objMail As EmailMessage, ByVal strTempAttFolder As String, ByVal strSubject As String, ByVal blnUndeliverable As Boolean)

        ' Set by Get_DueDate before a call is logged on the routing path. On the call XML path it
        ' is computed only when the XML carried no due date; otherwise it keeps its default value
        ' when it is passed to Log_NewCall.
        Dim dteCallDueDate As DateTime
        Dim blnCustomRouteFound, blnCallLogged, blnNewCall, blnOpenConfirmation, blnRedirect, blnRouteOpenConfirmation, blnTaskUpdate As Boolean
        ' Every name ending in QueueIndex holds a row number in objQDataSet.Tables(0), with -1
        ' meaning no row was found. The intRoute values start at zero and are read back only after
        ' ApplyCustomRoutingRules returns True. intRecordID and intRecordTypeID together name the
        ' record that the audit log, embedded objects and attachments are tied to.
        Dim intIndex, intActionID, intActionTypeID, intCallID, intLinkedCallID, intCallTypeID, intChangeRequestID, intDefaultQueueIndex, _
        intQueueIndex, intKey1, intKey2, intKey3, intMailboxQueueIndex, intCount, intPriorityID, intProblemID, intQueueID, intActionCount, _
        intRecordID, intRecordTypeID, intRedirectCallID, intRedirectQueueIndex, intRouteCallTypeID, intRouteGroupID, intRouteKey1, intRouteKey2, intRouteKey3, _
        intRoutePriorityID, intRouteQueueID, intRouteUserID, intNotify, intGroupID, intTaskID, intTimeShift, intUserID, intRow As Integer
        Dim objBP As BodyPartCollection
        Dim intBodyPart As Integer
        Dim strFrom, strFromDisplayName, strCc, strToCc, strMessageID, strFromLastName As String
        ' Each format gets its own variable so that intProcessMailBody can choose between HTML and
        ' text later. The Enriched, RTF, XML, unknown and error variables hold a notice plus raw
        ' text, and they are appended after the chosen body whatever the mode is.
        Dim strBodyHTML, strBodyText, strBody_New, strBodyPlainText, strBodyEnriched, strBodyRTF, strBodyXML As String
        Dim strBodyOER, strBodyUNK As String
        Dim strOverrideAddress, strMailTo, strRouteName, strActionDesc, strStandardOperationalEmailAddress As String

        '------------------------------------------------------------------------------
        ' Determine if the mail is a new call, task, update call
        '------------------------------------------------------------------------------

        ' Initialise variables 
        '---------------------------------

        blnNewCall = False
        blnTaskUpdate = False
        strOverrideAddress = String.Empty
        strStandardOperationalEmailAddress = String.Empty
        strFrom = String.Empty
        strFromDisplayName = String.Empty
        strFromLastName = String.Empty
        strBody_New = String.Empty
        strToCc = String.Empty
        strCc = String.Empty
        strMessageID = String.Empty
        strActionDesc = String.Empty
        intActionCount = 0
        intCallID = 0
        intLinkedCallID = 0
        intTaskID = 0
        intProblemID = 0
        intChangeRequestID = 0
        intRecordID = 0
        intRecordTypeID = 0
        intQueueID = 0
        intGroupID = 0
        intUserID = 0
        intKey1 = 0
        intKey2 = 0
        intKey3 = 0
        intCallTypeID = 0
        intPriorityID = 0
        intTimeShift = 0
        intActionTypeID = 0
        intActionID = 0
        blnCallLogged = False
        blnOpenConfirmation = False
        blnCustomRouteFound = False
        intQueueIndex = 0
        intCount = 0
        intDefaultQueueIndex = 0
        intNotify = 0
        strMailTo = String.Empty
        strRouteName = String.Empty
        ' The route outputs start at zero, so a field that ApplyCustomRoutingRules does not set
        ' reaches the call as 0 rather than as a value left over from earlier processing.
        intRouteQueueID = 0
        intRouteGroupID = 0
        intRouteUserID = 0
        intRouteKey1 = 0
        intRouteKey2 = 0
        intRouteKey3 = 0
        intRouteCallTypeID = 0
        intRoutePriorityID = 0
        blnRouteOpenConfirmation = False
        intIndex = 0
        intRow = 0
        intBodyPart = 0


        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Starting to process Standard Mail")

        ' Clean up task details objects
        oTaskDetails1.Clear()
        ' Both task detail objects are shared fields that are reused for every message. Clearing
        ' them first means a task lookup below starts from empty objects, so data from a previous
        ' email cannot leak into this one. oTaskDetails2 later holds the task as it was, and
        ' oTaskDetails1 holds the copy that task XML may change.
        oTaskDetails2.Clear()

        ' Determine Mail To Addresses
        '--------------------------------------------------
        strToCc = ""
        ' Builds a list separated by "; " with no leading separator. For example, recipients a@x
        ' and b@y give "a@x; b@y". An email with no To entries leaves strToCc empty. The list is
        ' stored with the new call or with the update audit entry, not used for routing.
        intCount = objMail.To.Count()
        If intCount <> 0 Then
            For intIndex = 0 To intCount - 1
                If intIndex = 0 Then
                    strToCc = strToCc & objMail.To(intIndex).EmailAddress
                Else
                    strToCc = strToCc & "; " & objMail.To(intIndex).EmailAddress
                End If
            Next intIndex
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Message is To:" & strToCc)
        Else
            strToCc = ""
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Message has no To Address")
        End If

        ' Determine Mail Cc Addresses
        '---------------------------------------------------
        strCc = ""
        ' Same format as the To list but kept apart in strCc, because Log_NewCall and
        ' Update_AuditLog take the To and Cc lists as separate arguments.
        intCount = objMail.CC.Count
        If intCount <> 0 Then
            For intIndex = 0 To intCount - 1
                If intIndex = 0 Then
                    strCc = strCc & objMail.CC.Item(intIndex).EmailAddress
                Else
                    strCc = strCc & "; " & objMail.CC.Item(intIndex).EmailAddress
                End If
            Next intIndex
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Message Cc Recipients:" & strCc)
        Else
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Message has no Cc Recipients")
        End If

        ' EmessageID
        '----------
        strMessageID = ""

        ' Determine whether the message body is text or html
        '----------------------------------------------------

        objBP = objMail.BodyParts
        strBody_New = ""
        strBodyPlainText = ""
        strBodyHTML = ""
        strBodyText = ""
        strBodyEnriched = ""
        strBodyRTF = ""
        strBodyXML = ""
        strBodyUNK = ""
        strBodyOER = ""
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Message has " & objBP.Count.ToString & " body parts")
        ' Each part is classified by its own Format, but its text is fetched with GetBodyPart for
        ' that format rather than read from objBP(intBodyPart). If two parts share a format, both
        ' passes fetch the text that GetBodyPart returns for that format, and the variable is
        ' simply assigned again.
        For intBodyPart = 0 To objBP.Count - 1
            Select Case objBP(intBodyPart).Format
                Case BodyPartFormat.Html
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">>>> " & "Message part " & (intBodyPart + 1).ToString & " is HTML")
                    strBodyHTML = objMail.BodyParts.GetBodyPart(BodyPartFormat.Html).BodyText
                Case BodyPartFormat.Text
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">>>> " & "Message part " & (intBodyPart + 1).ToString & " is TEXT - Converting to HTML")
                    ' After Utils.ConvertToSpecialChars, each carriage return left in the text
                    ' becomes "<br>". The line feed of a CRLF pair is kept, so "a" CR LF "b"
                    ' becomes "a<br>" LF "b". strBodyPlainText keeps the unconverted text, which
                    ' Process_CallXML receives next to the combined body.
                    strBodyText = Replace(Utils.ConvertToSpecialChars(objMail.BodyParts.GetBodyPart(BodyPartFormat.Text).BodyText), vbCr, "<br>")
                    strBodyPlainText = objMail.BodyParts.GetBodyPart(BodyPartFormat.Text).BodyText
                Case BodyPartFormat.Enriched
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">>>> " & "Message part " & (intBodyPart + 1).ToString & " is ENRICHED")
                    ' Enriched, RTF, XML and unknown parts are not converted. Each is stored as a
                    ' bold notice followed by its raw text, and the result is appended after the
                    ' selected body on the concatenation line further down.
                    strBodyEnriched = "<br><b>Enriched Email Body Format Not Supported:</b><br>Set your mail server to deliver HTML or Plain Text<br>" & objMail.BodyParts.GetBodyPart(BodyPartFormat.Enriched).BodyText
                Case BodyPartFormat.Rtf
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">>>> " & "Message part " & (intBodyPart + 1).ToString & " is RTF")
                    strBodyRTF = "<br><b>RTF Email Body Format Not Supported:</b><br>Set your mail server to deliver HTML or Plain Text<br>" & objMail.BodyParts.GetBodyPart(BodyPartFormat.Rtf).BodyText
                Case BodyPartFormat.Xml
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">>>> " & "Message part " & (intBodyPart + 1).ToString & " is XML")
                    strBodyXML = "<br><b>XML Email Body Format Not Supported:</b><br>Set your mail server to deliver HTML or Plain Text<br>" & objMail.BodyParts.GetBodyPart(BodyPartFormat.Xml).BodyText
                Case BodyPartFormat.Unknown
                    strBodyUNK = "<br><b>Unknown Email Body Format Not Supported:</b><br>Set your mail server to deliver HTML or Plain Text<br>" & objMail.BodyParts.GetBodyPart(BodyPartFormat.Unknown).BodyText
                Case Else
                    ' A format not covered by the cases above adds only the notice, with no body
                    ' text, because there is no known format to pass to GetBodyPart.
                    strBodyOER = "<br><b>Error Determining Email Body Format Not Supported:</b><br>Set your POP3 server to deliver HTML or Plain Text<br>"

            End Select
        Next intBodyPart

        ' Mode 0, and any value outside 0 to 3, gives the HTML part followed by the converted text
        ' part. Mode 1 keeps only HTML, and mode 2 keeps only text. Mode 3 prefers HTML when both
        ' exist. For example, a text-only mail under mode 1 ends up with an empty body apart from
        ' any notices.
        Select Case intProcessMailBody
            Case 0
                strBody_New = strBodyHTML & strBodyText
            Case 1
                strBody_New = strBodyHTML
            Case 2
                strBody_New = strBodyText
            Case 3
                If strBodyHTML <> "" And strBodyText <> "" Then
                    strBody_New = strBodyHTML
                Else
                    ' Reached when at most one of the two is non-empty, so at most one of these
                    ' assignments fires. When both are empty, strBody_New stays empty.
                    If strBodyHTML <> "" Then strBody_New = strBodyHTML
                    If strBodyText <> "" Then strBody_New = strBodyText
                End If
            Case Else
                strBody_New = strBodyHTML & strBodyText
        End Select

        ' The notices always follow the chosen body. For example, an HTML plus RTF mail under mode
        ' 2 gives an empty text body followed by the RTF notice and the raw RTF.
        strBody_New = strBody_New & strBodyEnriched & strBodyRTF & strBodyXML & strBodyUNK & strBodyOER

        ' Determine email address of the person who sent the email
        '---------------------------------------------------------

        Try
            ' Any exception while reading the first From entry leaves strFrom empty, and
            ' processing goes on with an empty sender rather than dropping the message.
            strFrom = objMail.From.Item(0).EmailAddress()
        Catch ex As Exception
            strFrom = ""
        End Try

        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Email From: " & strFrom)

        ' Mid is 1-based, so a 130-character address keeps its first 100 characters. The shortened
        ' value is the one stored, routed on and used as a display-name fallback.
        If (Len(strFrom) > 100) Then
            strFrom = Mid(strFrom, 1, 100)
        End If

        ' Determine the display name of the person who sent the email
        '------------------------------------------------------------------

        Try
            ' An empty display name falls back to the sender address, which has already been cut
            ' to 100 characters. A non-empty name goes to ProcessReqName together with
            ' strFromLastName, and both are passed to Log_NewCall. An exception empties only the
            ' display name; strFromLastName keeps its earlier empty value.
            strFromDisplayName = objMail.From.Item(0).Name()
            strFromLastName = ""
            If strFromDisplayName = "" Then
                strFromDisplayName = strFrom
            Else
                ProcessReqName(strFromDisplayName, strFromLastName)
            End If
        Catch ex As Exception
            strFromDisplayName = ""
        End Try

        ' Determine whether the mail is a new call, task, update call
        '--------------------------------------------------------------------

        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Determine If We Are Dealing With A New Or Existing Call, Task, Problem Or RFC Update")

        ' Starts as a new call. Only a successful lookup of an existing record that is not
        ' archived, in the Select further down, switches it to an update.
        blnNewCall = True
        blnTaskUpdate = False


        ' Identify Call Update
        '-------
        intCallID = Check_Subject(strSubject)
        ' The four checks run on the same subject independently and each returns 0 when its tag is
        ' absent, so one subject can yield several non-zero IDs.
        intTaskID = Check_SubjectForTask(strSubject)
        intProblemID = Check_SubjectForProblem(strSubject)
        intChangeRequestID = Check_SubjectForRFC(strSubject)

        ' With no tag at all, intRecordTypeID stays 0, no case of the validity Select below
        ' matches, and blnNewCall stays True.
        If intCallID = 0 And intTaskID = 0 And intProblemID = 0 And intChangeRequestID = 0 Then
            intRecordID = 0
            intRecordTypeID = 0
            blnNewCall = True
        End If

        ' Each later If overwrites the earlier ones, so the effective priority is change request,
        ' then problem, then task, then call. A subject carrying both a call tag and a problem tag
        ' is treated as a problem update, and intCallID then matters only as the possible redirect
        ' link.
        If intCallID <> 0 And intTaskID = 0 Then
            intRecordID = intCallID
            intRecordTypeID = RecordTypes.ass_call
        End If

        If intCallID <> 0 And intTaskID <> 0 Then
            intRecordID = intTaskID
            intRecordTypeID = RecordTypes.ass_task
        End If

        If intTaskID <> 0 Then
            intRecordID = intTaskID
            intRecordTypeID = RecordTypes.ass_task
        End If

        If intProblemID <> 0 Then
            intRecordID = intProblemID
            intRecordTypeID = RecordTypes.ass_problem
        End If

        If intChangeRequestID <> 0 Then
            intRecordID = intChangeRequestID
            intRecordTypeID = RecordTypes.ass_change
        End If

        ' Determine the validity of the 'Update ID'
        '------------------------------------------
        Select Case intRecordTypeID
            ' oCallDetails is a shared field loaded here, and the update path later reads its
            ' CallStatusID, DueDate, QueueID, PriorityID and CallStatus. It must therefore be
            ' loaded before that path runs. A status of 9 is logged as archived and turns the
            ' email into a new call.
            Case RecordTypes.ass_call
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Checking For Valid Call Update")
                oCallDetails.CallID = intCallID
                If oCallDetails.GetCallDetails Then
                    blnNewCall = False
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Call Already Exists")
                    If oCallDetails.CallStatusID = 9 Then
                        blnNewCall = True
                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Call Has Been Archived. Will Log As New Call")
                        ' The Replace ignores case and replaces every occurrence, starting at
                        ' position 1. With a prefix of "#", the subject "Re: #42 help" becomes
                        ' "Re: # Archived42 help", and the new call is logged with that text.
                        strSubject = Replace(strSubject, oGlobalSettings.CallTagPrefix, oGlobalSettings.CallTagPrefix & " Archived", 1, -1, CompareMethod.Text)
                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Call Subject Modified: " & strSubject)
                    End If
                Else
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Call Does Not Exist. Will Log As New Call")
                    blnNewCall = True
                End If
            ' The same task is loaded twice. oTaskDetails2 stays as the before image and
            ' oTaskDetails1 may later take XML changes, and GenerateAuditLogs compares the two. If
            ' the second load fails, the email falls back to a new call. There is no
            ' archived-status check for tasks, unlike the other three record types.
            Case RecordTypes.ass_task
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Checking For Valid Task Update")
                oTaskDetails2.TaskID = intTaskID
                If oTaskDetails2.GetTaskDetails Then
                    blnTaskUpdate = True
                    blnNewCall = False
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Task Already Exists")
                    ' Get the second set of details to support Audit Log creation
                    oTaskDetails1.TaskID = intTaskID
                    If Not oTaskDetails1.GetTaskDetails Then
                        blnTaskUpdate = False
                        blnNewCall = True
                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Failed to load second set of Task Details to support Audit Log creation.")
                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Will Log As New Call")
                    End If
                Else
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Task Does Not Exist. Will Log As New Call")
                    blnNewCall = True
                End If
            ' Works the same way as the call check, but uses oProblemDetails and ProblemTagPrefix.
            ' An archived problem has its tag rewritten with " Archived Problem" and is logged as
            ' a new call.
            Case RecordTypes.ass_problem
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Checking For Valid Problem Update")
                oProblemDetails.ProblemID = intProblemID
                If oProblemDetails.GetProblemDetails Then
                    blnNewCall = False
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Problem Already Exists")
                    If oProblemDetails.ProblemStatusID = 9 Then
                        blnNewCall = True
                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Problem Has Been Archived. Will Log As New Call")
                        strSubject = Replace(strSubject, oGlobalSettings.ProblemTagPrefix, oGlobalSettings.ProblemTagPrefix & " Archived Problem", 1, -1, CompareMethod.Text)
                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Problem Subject Modified: " & strSubject)
                    End If
                Else
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Problem Does Not Exist. Will Log As New Call")
                    blnNewCall = True
                End If

            ' Works the same way for change requests through oChangeRequestDetails. An archived
            ' record has its tag rewritten with " Archived Change Request" and is logged as a new
            ' call.
            Case RecordTypes.ass_change
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Checking For Valid Change Request Update")
                oChangeRequestDetails.ChangeRequestID = intChangeRequestID
                If oChangeRequestDetails.GetChangeRequestDetails Then
                    blnNewCall = False
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "RFC Already Exists")
                    If oChangeRequestDetails.ChangeRequestStatusID = 9 Then
                        blnNewCall = True
                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Change Request Has Been Archived. Will Log As New Call")
                        strSubject = Replace(strSubject, oGlobalSettings.ChangeRequestTagPrefix, oGlobalSettings.ChangeRequestTagPrefix & " Archived Change Request", 1, -1, CompareMethod.Text)
                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Change Request Subject Modified: " & strSubject)
                    End If
                Else
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Change Request Does Not Exist. Will Log As New Call")
                    blnNewCall = True
                End If
        End Select

        ' Check to see if the email should be redirected
        '-----------------------------------------------

        blnRedirect = False
        ' Both indexes start at -1 (not found) and are filled only by the queue-row scan on the
        ' routing path.
        intRedirectQueueIndex = -1
        intMailboxQueueIndex = -1

        ' A redirect is considered only when the subject has no task tag and a redirect queue is
        ' configured (not -1). A matching redirect tag forces a new call even when the referenced
        ' record exists. intCallID is kept as the link; it is 0 if the subject held no call tag.
        If intTaskID = 0 Then
            If intRedirectQueue <> -1 Then
                If Check_SubjectForRedirectTag(strSubject, strRedirectTag) Then
                    blnNewCall = True
                    blnRedirect = True
                    intRedirectCallID = intCallID
                End If
            End If
        End If

        ' Determine the processing required based on 'Update ID'
        '--------------------------------------------------------

        If blnNewCall Then

            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Message is a new Call")
            blnCallLogged = False

            'Create New Call ID
            '-------------------
            intCallID = New_CallID()
            intRecordID = intCallID
            intRecordTypeID = RecordTypes.ass_call

            ' objCall is filled by Process_CallXML. blnQueueFound marks that the XML path produced
            ' a valid queue. Later it also decides whether SiteID, QueueID and the open and close
            ' notification flags are taken from objCall.
            Dim objCall As New AlreRen.belroLor.Library.CallDetails
            Dim blnQueueFound = False
            If blnCheckEmailXML Then
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Checking message body for Call XML")
                ' The combined HTML body and the raw plain text are both passed in, so XML can be
                ' detected in either form. A False result skips straight to rule and address
                ' routing.
                If Me.Process_CallXML(strBody_New, strBodyPlainText, objCall) Then
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Call XML detected")
                    objCall.CallID = intCallID
                    ' The first queue row whose QueueID equals the XML queue is used. TimeShift
                    ' falls back to 0 and OpenConfirmationOnAutoLog falls back to False when the
                    ' column is DBNull. intQueueIndex keeps pointing at this row for the
                    ' PrimaryAddress reads after logging.
                    For intRow = 0 To objQDataSet.Tables(0).Rows.Count - 1
                        If Not IsDBNull(objQDataSet.Tables(0).Rows(intRow).Item("QueueID")) Then
                            If CInt(objQDataSet.Tables(0).Rows(intRow).Item("QueueID")) = objCall.QueueID Then
                                blnQueueFound = True
                                intQueueIndex = intRow
                                If Not IsDBNull(objQDataSet.Tables(0).Rows(intRow).Item("TimeShift")) Then
                                    intTimeShift = objQDataSet.Tables(0).Rows(intRow).Item("TimeShift")
                                Else
                                    intTimeShift = 0
                                End If
                                blnOpenConfirmation = False
                                If Not IsDBNull(objQDataSet.Tables(0).Rows(intRow).Item("OpenConfirmationOnAutoLog")) Then
                                    blnOpenConfirmation = objQDataSet.Tables(0).Rows(intRow).Item("OpenConfirmationOnAutoLog")
                                End If
                                Exit For
                            End If
                        End If
                    Next
                    If blnQueueFound Then
                        ' The literal is midnight on the DateTime default date, so this detects
                        ' XML that gave no due date. Only then is one computed from the XML queue,
                        ' the priority, the queue's TimeShift and the current time.
                        If objCall.DueDate = #12:00:00 AM# Then
                            dteCallDueDate = Get_DueDate(objCall.QueueID, objCall.PriorityID, intTimeShift, Now)
                            objCall.DueDate = dteCallDueDate
                        End If
                    Else
                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Call XML contains invalid queue - call will be logged as email")
                    End If
                    ' Log the new call
                    '-----------------
                    If blnQueueFound Then
                        ' The separate queue, group, user, key, type and priority arguments still
                        ' hold their initial zeros here; the call's own values travel in objCall
                        ' with the True flag. strMessageID is empty, as it is for every log call
                        ' in this method, and intActionCount is still 0.
                        intActionID = Log_NewCall(intCallID, intLinkedCallID, intSiteID, intQueueID, intGroupID, intUserID, intKey1, intKey2, intKey3, intCallTypeID, intPriorityID, dteCallDueDate, strFrom, _
                                        strToCc, strCc, strMessageID, strSubject, strBody_New, _
                                        strFromDisplayName, strFromLastName, blnOpenConfirmation, intActionCount, True, objCall)
                        ' -99 marks a failed log. Clearing blnQueueFound sends the same call ID
                        ' through the routing block below, so the email is still logged as an
                        ' ordinary call.
                        If intActionID = -99 Then 'Call Failed To Log - Log as email
                            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Failed to log new call based on XML - call will be logged as email")
                            blnQueueFound = False
                        Else
                            blnCallLogged = True
                        End If
                    End If
                End If
            End If
            If Not blnQueueFound Then
                ' Check the mail rules to see if the message should be logged as a call with specific 
                ' parameters (Queue, subject, priority etc). 
                ' This is done by checking the mail To and Subject associated with each Queue
                ' If the To and Subject match then the mail properties are overridden with the saved properties
                ' If more than one queue matches that match the To and Subject then the call is 
                ' logged with the call properties saved for the queue with the lowest QueueID

                If blnApplyCustomRoutingRules Then ' check for custom routing rules
                    ' Build a summary of all address the email is addressed to.
                    strMailTo = ""
                    ' strMailTo uses the same "; " format as strToCc. When blnRouteCcAsTo is set
                    ' it also gets the Cc addresses, so routing rules can match a mailbox that was
                    ' only copied in.
                    For intRow = 0 To objMail.To.Count - 1
                        If strMailTo <> "" Then
                            strMailTo &= "; " & objMail.To.Item(intRow).EmailAddress()
                        Else
                            strMailTo = objMail.To.Item(intRow).EmailAddress()
                        End If
                    Next
                    ' Add any Cc addresses to the TO apply custom mail rules.
                    If blnRouteCcAsTo Then
                        For intRow = 0 To objMail.CC.Count - 1
                            If strMailTo <> "" Then
                                strMailTo &= "; " & objMail.CC.Item(intRow).EmailAddress()
                            Else
                                strMailTo = objMail.CC.Item(intRow).EmailAddress()
                            End If
                        Next
                    End If
                    ' pass the sender, recipients and subject to the function that determines
                    ' the matching custom routing rules
                    blnCustomRouteFound = False ' used to denote that a call route was selected

                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Routing Rules Processing:")
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Message From: " & strFrom)
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Message To: " & strMailTo)
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Message Subject: " & strSubject)


                    ' On True, strRouteName and the intRoute values describe the chosen route. The
                    ' loop below accepts the route only if its queue ID is found among the QueueID
                    ' values in objQDataSet, and intQueueIndex then points at that row for the
                    ' TimeShift, PrimaryAddress and confirmation reads.
                    If ApplyCustomRoutingRules(strFrom, strMailTo, strSubject, strRouteName, _
                                               intRouteQueueID, intRouteGroupID, intRouteUserID, intRouteKey1, intRouteKey2, intRouteKey3, _
                                               intRouteCallTypeID, intRoutePriorityID, blnRouteOpenConfirmation) Then

                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Custom Call Route, " & strRouteName & ", has passed all checks")

                        ' A custom mail rule matches the email properties
                        ' Check to make sure that the mail is not being mapped to a disabled queue
                        ' Set success flag and the queue ID to be used if a result is returned 
                        blnCustomRouteFound = False
                        For intRow = 0 To objQDataSet.Tables(0).Rows.Count - 1
                            If Not IsDBNull(objQDataSet.Tables(0).Rows(intRow).Item("QueueID")) Then
                                If CInt(objQDataSet.Tables(0).Rows(intRow).Item("QueueID")) = intRouteQueueID Then
                                    blnCustomRouteFound = True      'set success flag
                                    intQueueIndex = intRow      'set queue ID
                                    Exit For
                                End If
                            End If
                        Next

                        ' If the custom rule does not reference a valid queue, log an error 
                        ' and proceed to standard email to call processing
                        If blnCustomRouteFound = False Then
                            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Custom Call Route defines invalid Queue - Call will be logged as normal.")
                        End If
                    Else ' no rules match
                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "No Rules Apply")
                    End If
                Else ' custom routing rules are disabled
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Routing Rules Disabled")
                End If

                ' Continue processing the email without custom routing rules
                '----------------------------------------------------------

                ' First find the default queue ID index and the redirect queue index to use 
                ' should custom routing and call mapping validation procedures fail
                '-----------------------------------------------------------------------------
                If Not blnCustomRouteFound Then
                    ' There is no Exit For, so when several rows share a queue ID, the last
                    ' matching row wins for the default, redirect and mailbox indexes. A
                    ' configured ID that is not in the table leaves its index at -1.
                    intDefaultQueueIndex = -1
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Determining The Default Queue DataSet Index Value And The Redirect Queue DataSet Index Value")
                    For intRow = 0 To objQDataSet.Tables(0).Rows.Count - 1
                        If Not IsDBNull(objQDataSet.Tables(0).Rows(intRow).Item("QueueID")) Then
                            If objQDataSet.Tables(0).Rows(intRow).Item("QueueID") = intDefaultQueueID Then intDefaultQueueIndex = intRow
                            If objQDataSet.Tables(0).Rows(intRow).Item("QueueID") = intRedirectQueue Then intRedirectQueueIndex = intRow

                            If objQDataSet.Tables(0).Rows(intRow).Item("QueueID") = intMailboxQueueID Then intMailboxQueueIndex = intRow
                        End If
                    Next

                    ' The search covers To, then Cc, then Bcc, and stops at the first address that
                    ' maps to a queue. strOverrideAddress keeps the last address tried, which is
                    ' the matching one whenever a queue was found, and the ambiguity check below
                    ' relies on that.
                    intQueueIndex = -1
                    For intRow = 0 To objMail.To.Count - 1
                        strOverrideAddress = objMail.To.Item(intRow).EmailAddress()
                        intQueueIndex = Get_QueueIDByAddress(objQDataSet, strOverrideAddress)
                        If intQueueIndex <> -1 Then Exit For
                    Next
                    If intQueueIndex = -1 Then
                        For intRow = 0 To objMail.CC.Count - 1
                            strOverrideAddress = objMail.CC.Item(intRow).EmailAddress()
                            intQueueIndex = Get_QueueIDByAddress(objQDataSet, strOverrideAddress)
                            If intQueueIndex <> -1 Then Exit For
                        Next
                    End If
                    If intQueueIndex = -1 Then
                        For intRow = 0 To objMail.BCC.Count - 1
                            strOverrideAddress = objMail.BCC.Item(intRow).EmailAddress()
                            intQueueIndex = Get_QueueIDByAddress(objQDataSet, strOverrideAddress)
                            If intQueueIndex <> -1 Then Exit For
                        Next
                    End If
                    If intQueueIndex <> -1 Then
                        ' An address listed against more than one queue is treated as unmapped.
                        ' For example, a count of 2 resets the index to -1, so the mailbox or
                        ' default queue decides instead.
                        If Get_CountQueueIDByAddress(objQDataSet, strOverrideAddress) > 1 Then
                            intQueueIndex = -1
                            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "The Call destination address can be mapped to more than one queue. The Call will be logged with the default Queue.")
                        End If
                    End If
                    ' A value of 1 throws away any address mapping, so only the redirect override
                    ' or the default queue can set the queue from here on.
                    If intApplyDefaultQueue = 1 Then
                        intQueueIndex = -1
                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "New Calls Will Be Mapped To Default Queue.")
                    End If

                    ' Determine the queue to be used when logging a new call
                    If blnRedirect And intRedirectQueueIndex <> -1 Then
                        ' This runs after the forced-default reset, so a redirect whose queue row
                        ' exists wins even when intApplyDefaultQueue is 1. The new call is linked
                        ' to the call named in the subject, and its subject becomes "Redirect
                        ' Call".
                        intQueueIndex = intRedirectQueueIndex
                        intLinkedCallID = intRedirectCallID
                        strSubject = "Redirect Call"
                    End If


                    ' Resulting precedence: a redirect with a known queue comes first, then a
                    ' configured mailbox queue found in the table, then address mapping, then the
                    ' default queue. A redirect whose queue row is missing also skips the mailbox
                    ' override and falls through to address mapping or the default.
                    If intApplyDefaultQueue <> 1 And Not blnRedirect Then
                        If intMailboxQueueID <> 0 Then
                            If intMailboxQueueIndex <> -1 Then
                                intQueueIndex = intMailboxQueueIndex
                                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Multi Mailbox Enabled. New Calls Will Be Mapped To The Default Queue Of The Mailbox.")
                            End If
                        End If
                    End If

                    ' Determine if the email properties matched a disabled queue, or if no queue can be determined
                    ' fall back to the default queue.
                    If intQueueIndex = -1 Then
                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Unable To Map Email To Queue. Log The Call With The Default Queue If The Queue Is Enabled.")
                        ' The default queue is used only if its row has QueueStatus True.
                        ' Otherwise blnCallLogged stays False, intQueueIndex stays -1, and no
                        ' call, attachments or confirmation are written for this email.
                        If intDefaultQueueIndex <> -1 Then
                            If objQDataSet.Tables(0).Rows(intDefaultQueueIndex).Item("QueueStatus") = True Then
                                intQueueIndex = intDefaultQueueIndex  ' queue is enabled      'reset queue ID
                                blnCallLogged = True        'set success flag
                            End If
                        End If
                    Else
                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Mapped Email To Queue - " & objQDataSet.Tables(0).Rows(intQueueIndex).Item("QueueName"))
                        ' When the mapped queue's QueueStatus is not True, blnCallLogged stays
                        ' False and the email is not logged as a call; no other queue is tried at
                        ' this point.
                        If objQDataSet.Tables(0).Rows(intQueueIndex).Item("QueueStatus") = True Then
                            blnCallLogged = True        'set success flag
                            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Queue is enabled.")
                        End If
                    End If
                Else
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Call will be logged based on Custom Routing Rule, " & strRouteName)
                    ' A custom route whose queue exists in the table is logged without reading
                    ' QueueStatus for that row.
                    blnCallLogged = True  ' custom call rule correctly defined
                End If

                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Determine if an open confirmation email is to be sent to the requestor(s)")

                ' Determine if a confirmation email is required
                '----------------------------------------------------------------
                blnOpenConfirmation = False
                ' The -1 guard covers the case where no queue was found, because the row cannot be
                ' read then. The value comes from the chosen queue row.
                If intQueueIndex <> -1 AndAlso Not IsDBNull(objQDataSet.Tables(0).Rows(intQueueIndex).Item("OpenConfirmationOnAutoLog")) Then
                    blnOpenConfirmation = objQDataSet.Tables(0).Rows(intQueueIndex).Item("OpenConfirmationOnAutoLog")
                End If
                ' Override call confirmation setting if custom call route file set it.
                If blnCustomRouteFound Then
                    ' The route's own OpenConfirmation value replaces the queue setting
                    ' completely, even when it is False.
                    blnOpenConfirmation = blnRouteOpenConfirmation
                End If

                If blnCallLogged Then
                    '''''If the new call destination queue can be determined from the routing table'''''

                    ' Set the parameters for call logging based on the selected custom routing rule
                    ' or the default queue is custom routing cannot be determined or is not valid

                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Set the Queue ID and Priority ID")

                    ' The keys and call type are set only from a custom route, so calls routed by
                    ' queue are logged with all four at 0.
                    intKey1 = 0 '' key 1 - used with routing
                    intKey2 = 0 '' key 2 - used with routing
                    intKey3 = 0 '' key 3 - used with routing
                    intCallTypeID = 0 '' Call type tag - used with routing

                    If Not blnCustomRouteFound Then ' no custom call route was defined that would be of use
                        ' The queue, priority and optional default group and user come from the
                        ' chosen queue row. A DBNull group or user becomes 0.
                        intQueueID = objQDataSet.Tables(0).Rows(intQueueIndex).Item("QueueID") '' set queue - used
                        intPriorityID = objQDataSet.Tables(0).Rows(intQueueIndex).Item("PriorityStart") '' set call priority - used
                        If Not IsDBNull(objQDataSet.Tables(0).Rows(intQueueIndex).Item("DefaultGroupID")) Then
                            intGroupID = objQDataSet.Tables(0).Rows(intQueueIndex).Item("DefaultGroupID") '' set default group - used
                        Else
                            intGroupID = 0
                        End If
                        If Not IsDBNull(objQDataSet.Tables(0).Rows(intQueueIndex).Item("DefaultUserID")) Then
                            intUserID = objQDataSet.Tables(0).Rows(intQueueIndex).Item("DefaultUserID") '' set default user 
                        Else
                            intUserID = 0
                        End If
                    Else ' set routing parameters based on the selected custom call route
                        ' Group, user, keys and call type are taken from the route as they are.
                        ' Zeros from the route therefore reach the call unchanged, unlike the
                        ' priority, which is range-checked below.
                        intQueueID = intRouteQueueID
                        intGroupID = intRouteGroupID  ' set group from custom route
                        intUserID = intRouteUserID   ' set user from custom route
                        intKey1 = intRouteKey1  ' set key1 from custom route
                        intKey2 = intRouteKey2  ' set key2 from custom route
                        intKey3 = intRouteKey3  ' set key3 from custom route
                        intCallTypeID = intRouteCallTypeID  ' set call type from custom route
                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Custom Route Data: " & "QueueID(" & intQueueID.ToString & "); " & "GroupID(" & intGroupID.ToString & "); " & "UserID(" & intUserID.ToString & "); " & _
                                                "Key1(" & intKey1.ToString & "); " & "Key2(" & intKey2.ToString & "); " & "Key3(" & intKey3.ToString & "); " &
                                                 "PriorityID(" & intPriorityID.ToString & "); " & "CallTypeID(" & intCallTypeID.ToString & ")")

                        ' Check for valid priority from custom call route rule and
                        ' use the default priority if the priority is undefined (0) or outside range
                        If intRoutePriorityID <= 0 Or intRoutePriorityID > 10 Then
                            ' reset default priority ID from DataSet
                            intPriorityID = objQDataSet.Tables(0).Rows(intQueueIndex).Item("PriorityStart") '' set call priority - used
                            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Custom Call Route defines invalid or default Priority. Default Priority, " & intPriorityID.ToString & " will be applied.")
                        Else
                            ' Only priorities from 1 to 10 from the route are kept. For example, 4
                            ' is used as it stands, while 0 or 11 took the queue row's
                            ' PriorityStart in the branch above.
                            intPriorityID = intRoutePriorityID
                        End If
                    End If


                    ' The queue row's TimeShift, or 0 when it is DBNull, feeds the due-date
                    ' calculation for this new call only. The update path passes 0 instead.
                    If IsDBNull(objQDataSet.Tables(0).Rows(intQueueIndex).Item("TimeShift")) Then
                        intTimeShift = 0
                    Else
                        intTimeShift = objQDataSet.Tables(0).Rows(intQueueIndex).Item("TimeShift")
                    End If

                    '' calculate due date
                    dteCallDueDate = Get_DueDate(intQueueID, intPriorityID, intTimeShift, Now)

                    ' Cut the requestor's name to be imported to a maximum of 100 characters
                    If (Len(strFromDisplayName) > 100) Then
                        ' This cut happens after the XML path has already logged its call, so it
                        ' affects only calls logged through routing. For example, a 140-character
                        ' name keeps its first 100 characters.
                        strFromDisplayName = Mid(strFromDisplayName, 1, 100)

                    End If

                    ' Process embedded objects
                    '-------------------------
                    If blnEmailEmbeddedObjects Then
                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Checking for embedded email objects")
                        Dim strEmbedObjectText As String = ""

                        ' The new call ID and type are passed in. A non-empty result replaces the
                        ' whole body text that will be logged; an empty result leaves the body as
                        ' it was.
                        strEmbedObjectText = Process_EmbeddedObjects(intSiteID, intRecordID, intRecordTypeID, objMail)

                        If strEmbedObjectText <> "" Then
                            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Embedded email objects detected")
                            strBody_New = strEmbedObjectText
                        End If
                    End If

                    ' Log the new call
                    '-----------------
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Log the call - Determine The Action Count")
                    ' The False flag tells Log_NewCall to use the separate arguments set above
                    ' rather than the XML values. objCall is still passed along.
                    intActionCount = 2
                    intActionID = Log_NewCall(intCallID, intLinkedCallID, intSiteID, intQueueID, intGroupID, intUserID, intKey1, intKey2, intKey3, intCallTypeID, intPriorityID, dteCallDueDate, strFrom, _
                                    strToCc, strCc, strMessageID, strSubject, strBody_New, _
                                    strFromDisplayName, strFromLastName, blnOpenConfirmation, intActionCount, False, objCall)

                End If
            End If

            If blnCallLogged Then ' if call success then call the attachment procedure
                ' For an XML-logged call, the site and queue come from objCall. intSiteID is not a
                ' local variable, so this assignment also changes its value for any code that
                ' reads it later.
                If blnQueueFound Then
                    intSiteID = objCall.SiteID
                    intQueueID = objCall.QueueID
                End If
                ' Attachments are tied to the action ID returned by Log_NewCall, so they belong to
                ' the logged call's first audit entry.
                Process_Attachments(objMail, intSiteID, intCallID, RecordTypes.ass_call, intActionID, strTempAttFolder)
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Determine the open confirmation template for the queue, provide the requestor with email confirmation")
                Dim objQDetails = New AlreRen.belroLor.Library.QueueDetails
                objQDetails.ConnectionString = strConnect
                objQDetails.QueueID = intQueueID
                ' A failed lookup is only logged. OpenSubject and OpenMessage are then read from
                ' an object that was never filled, and the confirmation still goes ahead.
                If objQDetails.GetQueueDetails Then
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Determined Queue Details")
                Else
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Unable To Determine Queue Details")
                End If

                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Determine the primary email address for the queue")

                If Not IsDBNull(objQDataSet.Tables(0).Rows(intQueueIndex).Item("PrimaryAddress")) Then
                    strStandardOperationalEmailAddress = objQDataSet.Tables(0).Rows(intQueueIndex).Item("PrimaryAddress")
                Else
                    strStandardOperationalEmailAddress = ""
                End If

                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Append the ticket number to the message")
                ' For example, OpenSubject "Received", prefix "[#", suffix "]" and call 1234 give
                ' "Received [#1234]". An empty OpenSubject gives an empty subject. From here on
                ' the body is the queue's OpenMessage, not the email text, which has already been
                ' logged.
                If objQDetails.OpenSubject <> "" Then
                    strSubject = objQDetails.OpenSubject & " " & oGlobalSettings.CallTagPrefix & intCallID.ToString & oGlobalSettings.CallTagSuffix
                Else
                    strSubject = ""
                End If
                strBody_New = objQDetails.OpenMessage
                objQDetails = Nothing

                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Append the queue signature to the message body")

                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Parse the subject and body replacing tags with call properties")
                ' Tags are replaced with call values only if the new call can be read back.
                ' Otherwise the template text is stored unparsed.
                If oMailUtil.GetCallDetails(intCallID) Then
                    strSubject = oMailUtil.ParseMailText(strSubject, intRegionID)
                    strBody_New = oMailUtil.ParseMailText(strBody_New, intRegionID)
                End If

                ' Update the audit log
                '--------------------------------------------
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Update the audit log - Open confirmation")

                ' The open confirmation audit entry is written for every logged call. intNotify
                ' controls only the notify argument. It is 1 when the queue or route asked for
                ' confirmation, except when an XML-logged call has OpenNotificationOnLog set to
                ' False.
                intActionTypeID = 21
                strActionDesc = oGlobalSettings.SysLabels("SysLabel1") & " open confirmation"
                If blnOpenConfirmation Then
                    intNotify = 1
                    If blnQueueFound Then
                        If objCall.OpenNotificationOnLog = False Then
                            intNotify = 0
                        End If
                    End If
                Else
                    intNotify = 0
                End If
                oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intActionTypeID, 1, strActionDesc, "", "", "", "", _
                                                      strSubject, strBody_New, "", 0, 0, intNotify, 1)


                ' Process Auto-Resolve and Close requests if the necessary flags are set
                '-------------------------------------------------------------------------
                If blnQueueFound AndAlso objCall.CallStatusID = 3 Then
                    If objCall.SolutionTypeID = 3 Then
                        'Add audit log
                        intActionTypeID = 16
                        strActionDesc = CStr(oGlobalSettings.SysLabels("SysLabel1")) & " resolved and closed"
                        oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intActionTypeID, 1, strActionDesc, "", "", "", "", _
                                                       "", "", "", 0, objCall.ResUserID, 1, 1)

                    End If
                    ' The close template is loaded with the global connection string, not
                    ' strConnect, and its subject gets the same tag suffix as the open
                    ' confirmation. A survey checksum is added to the body when VersaSurveys is
                    ' set, before the closed confirmation entry is written with notify 1.
                    If objCall.CloseNotificationOnLog Then
                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Determine the close confirmation template for the queue, provide the requestor with email confirmation")
                        Dim objCloseConfirmation As New AlreRen.belroLor.Library.CloseConfirmation
                        objCloseConfirmation.ConnectionString = oGlobalSettings.ConnectionString
                        objCloseConfirmation.QueueID = objCall.QueueID
                        objCloseConfirmation.SetCloseConfirmation()

                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Determine the primary email address for the queue")

                        If Not IsDBNull(objQDataSet.Tables(0).Rows(intQueueIndex).Item("PrimaryAddress")) Then
                            strStandardOperationalEmailAddress = objQDataSet.Tables(0).Rows(intQueueIndex).Item("PrimaryAddress")
                        Else
                            strStandardOperationalEmailAddress = ""
                        End If

                        If objCloseConfirmation.Subject <> "" Then
                            strSubject = objCloseConfirmation.Subject & " " & oGlobalSettings.CallTagPrefix & intCallID.ToString & oGlobalSettings.CallTagSuffix
                        Else
                            strSubject = ""
                        End If
                        strBody_New = objCloseConfirmation.Message
                        If oMailUtil.GetCallDetails(intCallID) Then
                            strSubject = oMailUtil.ParseMailText(strSubject, intRegionID)
                            strBody_New = oMailUtil.ParseMailText(strBody_New, intRegionID)
                        End If

                        If oGlobalSettings.VersaSurveys Then
                            strBody_New = oMailUtil.ApplySurveyCheckSum(strBody_New, oGlobalSettings.VersaSurveyURL, intCallID)
                        End If

                        intActionTypeID = 22
                        strActionDesc = CStr(oGlobalSettings.SysLabels("SysLabel1")) & " closed confirmation"
                        oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intActionTypeID, 1, strActionDesc, "", "", "", "", _
                                                       strSubject, strBody_New, "", 0, 0, 1, 1)
                        objCloseConfirmation = Nothing
                    End If
                End If

            End If

            ' Clear the call objects.
            objCall = Nothing

        Else ' end processing as a new call
            '------------------------------------------------------------------------------------------------------
            ' Determine the validity of the call, task, iniciative, RFC update
            ' Add Update Notes to the Call Action Log
            ' Determine the effect of the update and update the record accordingly
            '------------------------------------------------------------------------------------------------------

            Dim lngStatusID As Integer = 0
            ' Assigning Nothing gives DateTime its default value. The comparisons with Nothing
            ' below therefore test against that default date, not against a null.
            Dim dteDueDate As DateTime = Nothing
            Dim strDueDateText As String = String.Empty
            Dim blnRecStatusReOpen As Boolean = False
            Dim dteNewDueDate As DateTime = Nothing

            ' Only the email update audit entry uses this flag. The due-date and status entries
            ' written later always pass 1.
            If blnUndeliverable Then
                intNotify = 0
            Else
                intNotify = 1
            End If

            ' blnTaskUpdate is True only when both task loads succeeded. The record branch
            ' therefore handles calls, problems and change requests.
            If Not blnTaskUpdate Then     ' Process a Record Update
                Select Case intRecordTypeID
                    Case RecordTypes.ass_call ' Call Update
                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Existing Call: " & intCallID.ToString)
                    Case RecordTypes.ass_problem ' Problem Record Update
                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Existing Problem: " & intProblemID.ToString)
                    Case RecordTypes.ass_change ' Change Request Update
                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Existing Change Request: " & intChangeRequestID.ToString)
                End Select

                ' Remove all NULL Characters from the body of the email.
                '--------------------------------------------------------
                strBody_New = Utils.RemoveNulls(strBody_New)

                ' Process embedded objects
                '-------------------------
                If blnEmailEmbeddedObjects Then
                    ' Embedded objects are stored against the existing record here. A non-empty
                    ' result replaces the body before it is written to the audit log.
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Checking for embedded email objects")
                    Dim strEmbedObjectText As String = ""

                    strEmbedObjectText = Process_EmbeddedObjects(intSiteID, intRecordID, intRecordTypeID, objMail)

                    If strEmbedObjectText <> "" Then
                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Embedded email objects detected")
                        strBody_New = strEmbedObjectText
                    End If
                End If

                ' Each record type has its own action-details object and incoming-email action
                ' type. The returned intActionID is the entry that the attachments below are tied
                ' to.
                Select Case intRecordTypeID
                    Case RecordTypes.ass_call ' Call Update
                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Update the Call audit log - Email Update")
                        intRecordID = intCallID
                        intActionTypeID = MailActionIDs.Incoming_Email
                        strActionDesc = "Email update"

                        intActionID = oActionDetails.Update_AuditLog(intRecordID, 0, intSiteID, intActionTypeID, 1, strActionDesc, strFrom, strToCc, strCc, strMessageID, _
                                              strSubject, strBody_New, "", 0, 0, intNotify, 1)

                    Case RecordTypes.ass_problem
                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Update the Problem audit log - Email Update")
                        intRecordID = intProblemID
                        intActionTypeID = MailActionIDs.ProblemIncoming_Email
                        strActionDesc = "Email update"

                        intActionID = oProblemActionDetails.Update_AuditLog(intRecordID, 0, intSiteID, intActionTypeID, 1, strActionDesc, strFrom, strToCc, strCc, strMessageID, _
                                                strSubject, strBody_New, "", 0, 0, intNotify, 1)

                    Case RecordTypes.ass_change ' Change Request Update
                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Update the Change Request audit log - Email Update")
                        intRecordID = intChangeRequestID
                        intActionTypeID = MailActionIDs.ChangeRequestIncoming_Email
                        strActionDesc = "Email update"

                        intActionID = oChangeRequestActionDetails.Update_AuditLog(intRecordID, 0, intSiteID, intActionTypeID, 1, strActionDesc, strFrom, strToCc, strCc, strMessageID, _
                                                         strSubject, strBody_New, "", 0, 0, intNotify, 1)

                End Select

                Process_Attachments(objMail, intSiteID, intRecordID, intRecordTypeID, intActionID, strTempAttFolder)

                ' Get details from the record required for checking on whether 
                ' the record status and due date need to be updated
                Select Case intRecordTypeID
                    ' These values come from the detail objects loaded during the validity check,
                    ' so they describe the record before this email.
                    Case RecordTypes.ass_call
                        lngStatusID = oCallDetails.CallStatusID
                        dteDueDate = oCallDetails.DueDate
                        intQueueID = oCallDetails.QueueID
                        intPriorityID = oCallDetails.PriorityID
                    Case RecordTypes.ass_problem
                        lngStatusID = oProblemDetails.ProblemStatusID
                        dteDueDate = oProblemDetails.DueDate
                        intQueueID = oProblemDetails.QueueID
                        intPriorityID = oProblemDetails.PriorityID
                    Case RecordTypes.ass_change
                        lngStatusID = oChangeRequestDetails.ChangeRequestStatusID
                        dteDueDate = oChangeRequestDetails.DueDate
                        intQueueID = oChangeRequestDetails.QueueID
                        intPriorityID = oChangeRequestDetails.PriorityID
                End Select


                ' Determine whether the Record Status needs to be re-opened.
                ' A closed record is only re-opened if the ReOpenClosed flag is set.
                '-----------------------------------------------------------------------

                Select Case lngStatusID
                    ' Status 3 reopens only when blnReOpenClosed is set. Every status above 3
                    ' reopens, and statuses below 3 are left alone. For example, status 5 gets its
                    ' due date moved below and is then reopened as well, and status 7 is set to 7
                    ' again.
                    Case Is = 3
                        If blnReOpenClosed Then
                            blnRecStatusReOpen = True
                        End If
                    Case Is > 3
                        blnRecStatusReOpen = True
                End Select

                ' Determine whether the Due Date needs to be reset if it is stalled
                ' Resume the Call if it is stalled by updating the Date Due
                '-------------------------------------------------------------------

                If lngStatusID = 5 Then 'pending state
                    ' ReCalcDueDateFromStalledDate supplies the new date. A result equal to the
                    ' DateTime default means no change, so no update and no audit entry are made.
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Status of Record is currently Stalled - About to recalculate Due Date")
                    dteNewDueDate = ReCalcDueDateFromStalledDate(intRecordID, intRecordTypeID, dteDueDate)
                    If dteNewDueDate <> Nothing Then
                        UpdateRecordDueDate(intRecordID, intRecordTypeID, intSiteID, dteNewDueDate)
                        Select Case intRecordTypeID
                            Case RecordTypes.ass_call
                                strActionDesc = "Due Date updated from " & oCallDetails.DueDate.ToString & " to " & dteNewDueDate.ToString
                                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Update the audit log for Stalled Call - Due Date Change")
                                oActionDetails.Update_AuditLog(intRecordID, 0, intSiteID, 5, 1, strActionDesc, "", "", "", "", _
                                                                                    "", "", "", 0, 0, 1, 1)
                            Case RecordTypes.ass_problem
                                strActionDesc = "Due Date updated from " & oProblemDetails.DueDate.ToString & " to " & dteNewDueDate.ToString
                                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Update the audit log for Stalled Problem - Due Date Change")
                                oProblemActionDetails.Update_AuditLog(intRecordID, 0, intSiteID, 5, 1, strActionDesc, "", "", "", "", _
                                                                                    "", "", "", 0, 0, 1, 1)
                            Case RecordTypes.ass_change
                                strActionDesc = "Due Date updated from " & oChangeRequestDetails.DueDate.ToString & " to " & dteNewDueDate.ToString
                                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Update the audit log for Stalled Change Request - Due Date Change")
                                oChangeRequestActionDetails.Update_AuditLog(intRecordID, 0, intSiteID, 5, 1, strActionDesc, "", "", "", "", _
                                                                                    "", "", "", 0, 0, 1, 1)
                        End Select
                    End If
                ElseIf blnUpdateDueDateOnEmailUpdate And lngStatusID <> 3 Then ' only check if not stalled and not closed
                    ' Reached only when the status is not 5. Closed records (status 3) are skipped
                    ' even if they are about to be reopened. The new date uses a time shift of 0
                    ' rather than the queue's TimeShift.
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Checking for Due Date Change due to Global Setting - UpdateDueDateOnEmailUpdate")
                    ' Update the due date only if the Call Status has NOT been set to Stalled - See above Else.
                    ' If the call is stalling the due date is not changed to a new on that is calculated.
                    ' The due date is calculated based on the working days left before the call was stalled and 
                    ' when it would become working again.

                    ' recalculate the DueDate
                    dteNewDueDate = Get_DueDate(intQueueID, intPriorityID, 0, Now)

                    ' has the due date changed
                    If dteDueDate <> dteNewDueDate Then
                        ' Any difference from the stored due date, however small, triggers the
                        ' update and the audit entry. Each record type writes the entry with its
                        ' own action type.
                        strDueDateText = "The Due Date has been updated from " & dteDueDate.ToString & " to " & dteNewDueDate.ToString & " due to Email Update Received"
                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Update Record Due Date")
                        UpdateRecordDueDate(intRecordID, intRecordTypeID, intSiteID, dteNewDueDate)
                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Update the audit log - Due Date Change")
                        Select Case intRecordTypeID
                            Case RecordTypes.ass_call
                                oActionDetails.Update_AuditLog(intRecordID, 0, intSiteID, 5, 1, strDueDateText, "", "", "", "", _
                                                                    "", "", "", 0, 0, 1, 1)
                            Case RecordTypes.ass_problem
                                oProblemActionDetails.Update_AuditLog(intRecordID, 0, intSiteID, 103, 1, strDueDateText, "", "", "", "", _
                                                                  "", "", "", 0, 0, 1, 1)
                            Case RecordTypes.ass_change
                                oChangeRequestActionDetails.Update_AuditLog(intRecordID, 0, intSiteID, 209, 1, strDueDateText, "", "", "", "", _
                                                                   "", "", "", 0, 0, 1, 1)
                        End Select
                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Updated the audit log - Due Date Change")
                    Else
                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Existing Record - Email Update did not trigger Due Date Change")
                    End If
                Else ' setting disabled or record closed
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Not Checking for Due Date Change due to Global Setting - UpdateDueDateOnEmailUpdate")
                End If

                ' Update the record status if it is to be re-opened
                '-------------------------------------------------------------------------------------------------

                If blnRecStatusReOpen = True Then
                    ' The status is set to 7 first. The audit text then takes the old status name
                    ' from the detail object loaded before this update and the new name from
                    ' Get_RecordStatus(2, intRecordTypeID).
                    Update_RecordStatus(intRecordID, intRecordTypeID, intSiteID, 7)      'Re-Open
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Updated the Record Status to Re-Opened")

                    Select Case intRecordTypeID
                        Case RecordTypes.ass_call
                            strActionDesc = oGlobalSettings.SysLabels("SysLabel1") & " Status changed from " & _
                                         oCallDetails.CallStatus & " to " & _
                                         Get_RecordStatus(2, intRecordTypeID) & " Due to Email Update Received"
                            intActionTypeID = 17
                            intActionID = oActionDetails.Update_AuditLog(intRecordID, 0, intSiteID, intActionTypeID, 1, strActionDesc, "", "", "", "", _
                                                  "", "", "", 0, 0, 1, 1)
                        Case RecordTypes.ass_problem
                            strActionDesc = oGlobalSettings.SysLabels("SysLabel33") & " Status changed from " & _
                                         oProblemDetails.ProblemStatus & " to " & _
                                         Get_RecordStatus(2, intRecordTypeID) & " Due to Email Update Received"
                            intActionTypeID = 130
                            intActionID = oProblemActionDetails.Update_AuditLog(intRecordID, 0, intSiteID, intActionTypeID, 1, strActionDesc, "", "", "", "", _
                                                  "", "", "", 0, 0, 1, 1)
                        Case RecordTypes.ass_change
                            strActionDesc = oGlobalSettings.SysLabels("SysLabel41") & " Status changed from " & _
                                         oChangeRequestDetails.ChangeRequestStatus & " to " & _
                                         Get_RecordStatus(2, intRecordTypeID) & " Due to Email Update Received"
                            intActionTypeID = 130
                            intActionID = oChangeRequestActionDetails.Update_AuditLog(intRecordID, 0, intSiteID, intActionTypeID, 1, strActionDesc, "", "", "", "", _
                                                  "", "", "", 0, 0, 1, 1)

                    End Select

                End If

            Else ' Process Task Update
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Task Update for Task # " & intTaskID.ToString)

                ' Update the task audit log - parent task update in this case
                '-------------------------------------------------------------

                ' Remove all NULL Characters from the body of the email.
                '--------------------------------------------------------
                strBody_New = Utils.RemoveNulls(strBody_New)

                intActionTypeID = 76 ' comment added as a result of an email update
                strActionDesc = "Task Email Update"

                ' The entry is written against the task, and the parent record ID and type are
                ' taken from oTaskDetails1. The returned action ID links the attachments below to
                ' this entry.
                intActionID = oTaskDetails1.Update_TaskAuditLog(intTaskID, oTaskDetails1.RecordID, oTaskDetails1.RecordTypeID, intSiteID, intActionTypeID, 1, strActionDesc, strFrom, strToCc, strCc, strMessageID, _
                                                        strSubject, strBody_New, "", 0, 0, intNotify, 1)

                Process_Attachments(objMail, intSiteID, intTaskID, RecordTypes.ass_task, intActionID, strTempAttFolder)
                ' Look for tasks and task updates in the email body if tasks via email
                ' has been enabled

                If Process_TaskUpdateXML(strBody_New, oTaskDetails1) Then
                    ' Process_TaskUpdateXML applies changes from the body, after null removal, to
                    ' oTaskDetails1, and SetTaskDetails saves them. GenerateAuditLogs gets the
                    ' untouched oTaskDetails2 first and the changed oTaskDetails1 second, which is
                    ' why both were loaded during the validity check.
                    If oTaskDetails1.SetTaskDetails() Then
                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Updated Task Details")
                    Else
                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Failed to update Task Details")
                    End If

                    ' Generate Audit Log
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Task Email Update Resulted In Changes To Task Details - Now Generating Appropriate Audit Logs")
                    oTaskDetails1.GenerateAuditLogs(oTaskDetails2, oTaskDetails1, oGlobalSettings)
                Else
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Invalid XML Or Nothing To Process For Task Update")
                End If
            End If
            ' Clear the variables used during record status update processing
            lngStatusID = Nothing
            dteDueDate = Nothing
            strDueDateText = Nothing
            blnRecStatusReOpen = Nothing
            dteNewDueDate = Nothing
        End If

        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Finished processing standard mail")

    End Sub
#End Region


End Class
