' Drains one mailbox over POP3 or IMAP, one message per connection, and hands each message to
' Process_StandardMail. Process_Email first reloads the class-level queue, skill group,
' received-by and call type datasets. It then loops: connect and log in, read the message count,
' fetch and download message 1, write it to a temporary .eml file, process it, delete it from the
' server, delete the file and disconnect. The download retry counter and the critical error flag
' and text are class fields, so they carry over between calls. UpdateDTStamp(1) runs once, after
' the loop ends.
Imports System.Data
Imports AlreRen.belroLor.Library
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Data.SqlClient
Imports System.Xml
Imports Quiksoft

Partial Public Class dalvaRia
    Inherits System.ServiceProcess.ServiceBase

#Region " Member Variables "
#End Region
#Region " Mail Processing Sub-Procedures "

    ''' <summary>
    ''' intMailProtocol 1 means POP3 and 2 means IMAP. With any other value no connection is made,
    ''' the count stays 0 and the loop ends after one pass. A port of 0 picks the protocol default.
    ''' strTempFolder is joined to the file name with no separator added, so it must already end
    ''' with one.
    ''' </summary>
    Public Sub Process_Email(ByVal intMailProtocol As Integer, ByVal strMailServer As String, ByVal strMailProfile As String, _
    ByVal strMailPassword As String, ByVal intMailServerTimeOut As Integer, ByVal intMailAuthMode As Integer, _
    ByVal intMailServerPort As Integer, ByVal blnMailServerSSL As Boolean, ByVal intMailProfileQueueID As Integer, _
    ByVal strTempFolder As String, ByVal strErrorEmail As String)

        Dim blnMailRunning As Boolean
        Dim blnConnected As Boolean
        Dim blnConnectFailed As Boolean
        Dim blnProcessMail As Boolean
        ' Set to True before each download attempt and cleared only when the download or file
        ' write throws. This decides whether the message is processed and deleted.
        Dim blnDownloaded As Boolean = False
        Dim blnInvalid As Boolean
        Dim intNoOfMails As Integer = 0
        Dim intNoOfSystemQueues As Integer = 0
        Dim intCurPos As Integer = 0
        Dim newEmail As EasyMail.IMAP4.Envelope 'declare an envelope variable
        Dim allEmailEnvelopes As EasyMail.IMAP4.EnvelopeCollection 'declares a collection of envelopes
        Dim objEmailMessage As EasyMail.Parse.EmailMessage = Nothing
        Dim strFilename As String = String.Empty

        Dim strSubject As String = String.Empty
        Dim strTicketDateStamp As String = String.Empty

        Dim objSSL As New EasyMail.SSL.SSL
        Dim inBoundMail As New EasyMail.POP3.POP3
        Dim imap As New EasyMail.IMAP4.IMAP4

        Dim strNewMail As String = String.Empty
        ' Holds the server id handled in the previous pass. Comparing it with the next id is the
        ' loop's guard against handling one message twice.
        Dim strOldMail As String = String.Empty
        Dim strServerName As String = String.Empty
        Dim strProfileName As String = String.Empty
        Dim strProfilePassword As String = String.Empty
        Dim intServerPort As Integer = 0
        Dim intServerTimeOut As Integer = 0
        Dim strTempPath As String = String.Empty
        Dim strErrorAddress As String = String.Empty

        ' The parameters are copied into locals. Only the port copy is changed later, by the
        ' default-port rule below.
        strServerName = strMailServer
        strProfileName = strMailProfile
        strProfilePassword = strMailPassword
        intServerPort = intMailServerPort
        intServerTimeOut = intMailServerTimeOut
        strTempPath = strTempFolder
        strErrorAddress = strErrorEmail

        blnMailRunning = False
        blnConnected = True

        ' Worked example: protocol 2 with port 0 gives port 143, while protocol 2 with port 993
        ' keeps 993. The numbers 110 and 143 are the standard plain-text POP3 and IMAP ports.
        Select Case intMailProtocol
            Case 1 'pop3
                If intServerPort = 0 Then intServerPort = 110
            Case 2 'imap
                If intServerPort = 0 Then intServerPort = 143
        End Select

        'Reset Datasets
        objQDataSet.Clear()
        objGroupDataSet.Clear()
        objRBDataSet.Clear()
        objCTDataSet.Clear()

        ' These class-level datasets are refreshed on every call, so anything Process_StandardMail
        ' reads from them reflects this run.
        objQDataSet = Get_SystemQueues()
        objGroupDataSet = Get_SkillGroup()
        objRBDataSet = Get_ReceivedBy()
        objCTDataSet = Get_CallType()

        ' Get_SystemQueues must return a dataset with at least one table, or this line throws
        ' before any mail is touched.
        intNoOfSystemQueues = objQDataSet.Tables(0).Rows.Count
        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> There are " & intNoOfSystemQueues.ToString & " system queues available")

        blnConnectFailed = False
        blnMailRunning = True
        ' Each pass connects, logs in, handles only message 1, deletes it and disconnects.
        ' Progress depends on the server removing that message. The loop ends when the count is
        ' zero, the logon or count fails, a download fails, or the previous message id is seen again.
        While blnMailRunning  'loop until no more emails are waiting
            Select Case intMailProtocol
                Case 1 'pop3
                    'Login to the pop3 server
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Logging on to POP3 Server " & strProfileName & ", Port " & intServerPort.ToString)
                    Try
                        ' The timeout is applied on every pass because each pass opens a new
                        ' connection with the same client object.
                        inBoundMail.TimeOut = intMailServerTimeOut
                        If blnMailServerSSL = False Then
                            inBoundMail.Connect(strServerName, intServerPort)
                        Else
                            inBoundMail.Connect(strServerName, intServerPort, objSSL.GetInterface())
                        End If
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> POP3 server connected successfully")
                        Dim pop3Auth As EasyMail.POP3.AuthMode = Nothing
                        ' POP3 mapping: 1 gives Auto, 2 and 3 give Standard, 4 gives APOP, 8 gives
                        ' CRAM-MD5, and any other value falls back to Standard.
                        Select Case intMailAuthMode
                            Case 1
                                pop3Auth = EasyMail.POP3.AuthMode.Auto
                            Case 2
                                pop3Auth = EasyMail.POP3.AuthMode.Standard
                            Case 3
                                pop3Auth = EasyMail.POP3.AuthMode.Standard
                            Case 4
                                pop3Auth = EasyMail.POP3.AuthMode.APOP
                            Case 8
                                pop3Auth = EasyMail.POP3.AuthMode.CRAMMD5
                            Case Else
                                pop3Auth = EasyMail.POP3.AuthMode.Standard
                        End Select

                        ' A failed connect or login lands in the catch. There both flags stop the
                        ' loop, but the disconnect block at the end of the pass still runs.
                        inBoundMail.Login(strProfileName, strProfilePassword, pop3Auth)
                        pop3Auth = Nothing
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> POP3 server logged on successfully")
                    Catch oErr As Exception
                        blnConnectFailed = True
                        blnMailRunning = False
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Unable to logon to POP3 server: " & oErr.Source & " - " & oErr.Message)
                    End Try
                Case 2 'imap
                    'Login to the imap server
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Logging on to IMAP Server " & strProfileName & ", Port " & intServerPort.ToString)
                    Try
                        imap.TimeOut = intMailServerTimeOut
                        If blnMailServerSSL = False Then
                            imap.Connect(strServerName, intServerPort)
                        Else
                            imap.Connect(strServerName, intServerPort, objSSL.GetInterface())
                        End If
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> IMAP server connected successfully")
                        Dim imapAuth As EasyMail.IMAP4.IMAP4AuthMode = Nothing
                        ' IMAP mapping differs from POP3: 4 means CRAM-MD5 here, and any unknown
                        ' value falls back to Auto rather than Standard.
                        Select Case intMailAuthMode
                            Case 1
                                imapAuth = EasyMail.IMAP4.IMAP4AuthMode.Auto
                            Case 2
                                imapAuth = EasyMail.IMAP4.IMAP4AuthMode.Standard
                            Case 4
                                imapAuth = EasyMail.IMAP4.IMAP4AuthMode.CRAMMD5
                            Case Else
                                imapAuth = EasyMail.IMAP4.IMAP4AuthMode.Auto
                        End Select
                        imap.Login(strProfileName, strProfilePassword, imapAuth)
                        imapAuth = Nothing
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> IMAP server logged on successfully")
                    Catch oErr As Exception
                        blnConnectFailed = True
                        blnMailRunning = False
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Unable to logon to IMAP server: " & oErr.Source & " - " & oErr.Message)
                    End Try
            End Select

            If Not blnConnectFailed Then
                ' Reset each pass so a failed count cannot leave the previous pass's number in
                ' place.
                intNoOfMails = 0
                'Check if there are emails to be processed
                Try
                    Select Case intMailProtocol
                        Case 1 'pop3
                            intNoOfMails = inBoundMail.GetMessageCount()
                        Case 2 'imap
                            ' The mailbox must be selected again on every pass, because each pass
                            ' starts a fresh IMAP session.
                            imap.SelectMailbox("Inbox")
                            intNoOfMails = imap.MessageCount
                    End Select
                    ' A count of 0 ends the loop, but only after this pass's disconnect.
                    If intNoOfMails < 1 Then blnMailRunning = False
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> " & intNoOfMails.ToString & " email(s) from server waiting to be processed")
                Catch oError As Exception
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Unable to determine number of emails: " & oError.Source & " - " & oError.Message)
                    blnConnectFailed = True
                    blnMailRunning = False
                End Try
            Else
                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Sleeping...")
            End If

            ' Both flags are needed here. A zero count leaves blnConnectFailed False but clears
            ' blnMailRunning, which skips fetching.
            If Not blnConnectFailed And blnMailRunning Then
                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Process available mail messages")

                blnProcessMail = True
                Select Case intMailProtocol
                    Case 1 'pop3
                        ' Only message number 1 is ever read. Once it is deleted, the next pass
                        ' expects the following message to be in position 1.
                        strNewMail = inBoundMail.GetMessageID(1)
                    Case 2 'imap
                        allEmailEnvelopes = Nothing
                        ' The envelope for sequence 1 is fetched. If the loop saw more than one
                        ' envelope, only the last UniqueID would survive in strNewMail.
                        allEmailEnvelopes = imap.GetEnvelopes("1", 1)
                        For Each newEmail In allEmailEnvelopes
                            newEmail.From.MoveNext()
                            strNewMail = newEmail.UniqueID.ToString
                        Next
                End Select

                ' Worked example: pass 1 handles id "A" but the server delete fails. Pass 2 sees
                ' "A" again as message 1, so the loop stops instead of processing "A" a second
                ' time.
                If strOldMail = strNewMail Then
                    'this is the same email as before
                    blnProcessMail = False
                    blnMailRunning = False
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Detected previous message id: " & strOldMail)
                Else
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Detected new message id: " & strNewMail)
                    strOldMail = strNewMail
                End If

                If blnProcessMail = True Then
                    blnDownloaded = True
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Start processing mail " & strNewMail)
                    ' The raw message is held in memory. It is parsed from this stream and copied
                    ' from it to the temporary file.
                    Dim objMessageStream As New System.IO.MemoryStream
                    Try
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Downloading email")
                        Select Case intMailProtocol
                            Case 1 'pop3
                                inBoundMail.DownloadMessage(1, objMessageStream)
                            Case 2 'imap
                                imap.DownloadMessage(CStr(1), 1, objMessageStream)
                        End Select
                        ' The download leaves the position at the end of the stream. Rewinding
                        ' lets the parser read the whole message.
                        objMessageStream.Position = 0

                        objEmailMessage = New EasyMail.Parse.EmailMessage(objMessageStream)
                        'determine a valid filename
                        strFilename = Correct_Filename("message_" & strNewMail & ".eml")
                        ' Save message to file
                        Dim stream As New System.IO.FileStream(strTempPath & strFilename, System.IO.FileMode.Create, System.IO.FileAccess.ReadWrite)
                        Try
                            ' WriteTo copies the whole buffer no matter where the position is.
                            objMessageStream.WriteTo(stream)
                            stream.Position = 0
                        Finally
                            Try
                                ' A failure to close is only logged. Dispose is still called
                                ' afterwards.
                                stream.Close()
                            Catch oErr As Exception
                                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Error trying to close file: " & oErr.Source & " - " & oErr.Message)
                            End Try
                            stream.Dispose()
                        End Try
                        stream = Nothing
                    Catch oErr As Exception
                        ' A failed download or save ends the loop. The message stays on the
                        ' server, and the class-level retry counter goes up. Because the counter
                        ' is reset only after a successful download, failures on separate calls
                        ' add up. Reaching intMaxDownloadRetries sets the critical flag and
                        ' message.
                        blnDownloaded = False
                        blnMailRunning = False
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Unable to download message " & strNewMail)
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> " & oErr.Source & " - " & oErr.Message)
                        intDownloadRetries += 1 'Increment download retries
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Download Attempt No. " & intDownloadRetries.ToString)
                        If intDownloadRetries >= intMaxDownloadRetries Then
                            blnCriticalError = True
                            strCriticalError = "Reached maximum number of message download retries - Service Will Be Stopped"
                        End If
                    End Try

                    If blnDownloaded Then
                        intDownloadRetries = 0
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Message " & strNewMail & " has been downloaded. Checking fields")

                        ' A missing subject becomes an empty string and tab characters are
                        ' removed. This way the prefix check and logging always have a string to
                        ' work on.
                        strSubject = objEmailMessage.Subject
                        If strSubject Is Nothing Then strSubject = ""
                        strSubject = Replace(strSubject, Chr(9), "")
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Mail Subject: " & strSubject)

                        blnInvalid = False

                        strTicketDateStamp = ""
                        Try
                            ' "Undeliverable:" is exactly 14 characters, so the first 14
                            ' characters are taken and trimmed. Worked example: "Undeliverable:
                            ' Re: help" gives "Undeliverable:". A subject under 14 characters
                            ' leaves the stamp empty and goes the standard route.
                            If strSubject.Length >= 14 Then
                                strTicketDateStamp = Trim(Mid(strSubject, 1, 14))
                            End If
                        Catch oErr As Exception
                            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Error when determining length of subject: " & oErr.Source & " - " & oErr.Message)
                            ' If the check throws, the subject is replaced by
                            ' strDefaultInvalidSubject before the prefix test.
                            strSubject = strDefaultInvalidSubject
                        End Try

                        If strTicketDateStamp = "Undeliverable:" Then
                            blnInvalid = True
                            ' A bounce is only processed, with blnInvalid True, when its subject
                            ' contains CallTagPrefix. Otherwise it is just logged. Either way it
                            ' is still deleted from the server below.
                            intCurPos = InStr(strSubject, oGlobalSettings.CallTagPrefix)
                            If intCurPos = 0 Then
                                intCurPos = InStr(strSubject, oGlobalSettings.CallTagPrefix)
                            End If
                            If intCurPos <> 0 Then
                                Process_StandardMail(objEmailMessage, strTempPath, strSubject, blnInvalid)
                            Else
                                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> This is junk mail and does not need processing!")
                            End If
                        Else
                            ' Neither call to Process_StandardMail is wrapped in a Try. An
                            ' exception from it leaves Process_Email before the delete and
                            ' disconnect steps.
                            Process_StandardMail(objEmailMessage, strTempPath, strSubject, blnInvalid)
                        End If

                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> About to delete the email from the mail server")
                        Select Case intMailProtocol
                            Case 1 'pop3
                                Try
                                    ' POP3 deletes by message number 1, the same message that was
                                    ' downloaded. A failure is only logged, and the repeated-id
                                    ' check on the next pass then stops the loop.
                                    inBoundMail.DeleteMessage(1)
                                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Current email has been processed and deleted from the POP3 server")
                                Catch oErr As Exception
                                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to delete the email from the POP3 server: " & oErr.Source & " - " & oErr.Message)
                                End Try
                            Case 2 'imap
                                Try
                                    ' IMAP deletes using the UniqueID string read from the
                                    ' envelope. Expunge then removes the flagged message so it is
                                    ' not seen as message 1 again.
                                    imap.DeleteMessages(strNewMail, 0)
                                    imap.Expunge()
                                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Current email has been processed and deleted from the IMAP server")
                                Catch oErr As Exception
                                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to delete the email from the IMAP server: " & oErr.Source & " - " & oErr.Message)
                                End Try
                        End Select
                    End If

                    ' The cleanup runs whether or not the download succeeded. The loop repeats
                    ' until File.Exists reports the file gone. A failing Delete throws out of the
                    ' loop into the catch, which only logs it.
                    Try
                        'delete attachment(s) if still exists
                        While (System.IO.File.Exists(strTempPath & strFilename))
                            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> File " & strTempPath & strFilename & " still exists")
                            System.IO.File.Delete(strTempPath & strFilename)
                        End While
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Temporary file has been deleted")
                    Catch oErr As Exception
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to delete temporary file: " & oErr.Source & " - " & oErr.Message)
                    End Try

                    ' The stream is created once per processed message and disposed here at the
                    ' end of that message's pass.
                    objMessageStream.Dispose()
                    objMessageStream = Nothing
                End If
            End If

            ' Disconnecting happens on every pass, including after a failed logon or a zero count.
            ' Errors here are only logged and do not stop the loop.
            Select Case intMailProtocol
                Case 1 'pop3
                    Try
                        inBoundMail.Disconnect()
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Disconnect from the POP3 server")
                    Catch oErr As Exception
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Error disconnecting from POP3 server: " & oErr.Source & " - " & oErr.Message)
                    End Try
                Case 2 'imap
                    Try
                        imap.Logout()
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Disconnect from the IMAP server")
                    Catch oErr As Exception
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Error disconnecting from IMAP server: " & oErr.Source & " - " & oErr.Message)
                    End Try
            End Select

        End While


        ' This is reached for every exit path of the loop except an exception thrown from
        ' Process_StandardMail.
        objSSL = Nothing
        inBoundMail = Nothing
        imap = Nothing
        ' UpdateDTStamp(1) runs once per call, after the mailbox is drained or the loop stops for
        ' any of its other reasons.
        UpdateDTStamp(1)
    End Sub
#End Region

End Class
