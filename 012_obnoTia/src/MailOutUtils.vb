' Sends SMTP messages built with the EasyMail library, either to a general mail server with
' retries or to a fax mail server with one attempt. Callers first fill a message's recipients with
' AddRecipients. AddRecipients splits semicolon-separated lists and calls DecodeEmailAddress twice
' per entry, once for the address and once for the display name. Each send method builds a fresh
' SMTP client for one server from integer authentication and SSL/TLS codes, then connects and logs
' a summary. It then rewrites the message ID, sends, optionally resets the message, and
' disconnects. All steps write timestamped lines to the LogFile path, and the text of the last
' failure is left for the caller in SendMailErrorMessage.
Imports AlreRen.belroLor.Library
Imports Quiksoft.EasyMail

Partial Public Class MailOutUtils

    ''' <summary>
    ''' Path handed to every Logging.WriteToLogFile call in this class, so it should be set through
    ''' LogFile before any other member runs.
    ''' </summary>
    Private strLogFile As String
    ''' <summary>
    ''' Cleared at the start of each send call and filled only when a connect or send step fails, so
    ''' it describes the most recent call.
    ''' </summary>
    Private strSendMailErrorMessage As String

    Public Property LogFile() As String
        Get
            Return strLogFile
        End Get
        Set(value As String)
            strLogFile = value
        End Set
    End Property

    ''' <summary>
    ''' Read this straight after SendEmailObject or SendFaxObject returns False; a False result with
    ''' this still empty means no connection attempt was made.
    ''' </summary>
    Public Property SendMailErrorMessage() As String
        Get
            Return strSendMailErrorMessage
        End Get
        Set(value As String)
            strSendMailErrorMessage = value
        End Set
    End Property

    ''' <summary>
    ''' Adds each semicolon-separated entry of the three lists to objMsg as To, CC and BCC
    ''' recipients in that order; an empty list adds nothing for its type.
    ''' </summary>
    Public Sub AddRecipients(ByRef objMsg As SMTP.EmailMessage, _
                             ByVal strToList As String, _
                             ByVal strCCList As String, _
                             ByVal strBCCList As String)

        Dim i, iIndex As Integer
        Dim strIn As String = ""

        ' Starting at -1 rather than 0 makes the Do While test pass on the first pass; the loop
        ' ends once InStr finds no further semicolon.
        iIndex = -1
        i = 1

        '\\ Add Recipient Address
        '\\ To list
        strIn = strToList
        If Not IsDBNull(strIn) And Not strIn = "" Then
            Do While Not iIndex = 0
                ' Worked example: "a@x;b@y" gives 4, so "a@x" is added and strIn becomes "b@y";
                ' the next search gives 0, so "b@y" is added whole and the loop stops.
                iIndex = InStr(strIn, ";", CompareMethod.Text)
                If iIndex = 0 Then
                    objMsg.Recipients.Add(DecodeEmailAddress(strIn, False), _
                                          DecodeEmailAddress(strIn, True), _
                                          SMTP.RecipientType.To)
                Else
                    ' A semicolon in the last position, as in "a@x;", adds the text before it and
                    ' forces the loop to end, so no empty trailing entry is added.
                    If iIndex = Len(strIn) Then
                        objMsg.Recipients.Add(DecodeEmailAddress(Left(strIn, iIndex - 1), False), _
                                              DecodeEmailAddress(Left(strIn, iIndex - 1), True), _
                                              SMTP.RecipientType.To)
                        iIndex = 0
                    Else
                        objMsg.Recipients.Add(DecodeEmailAddress(Left(strIn, iIndex - 1), False), _
                                              DecodeEmailAddress(Left(strIn, iIndex - 1), True), _
                                              SMTP.RecipientType.To)
                        ' Drops the entry just added and its semicolon, so the next InStr searches
                        ' only the remaining entries.
                        strIn = Mid(strIn, iIndex + 1, Len(strIn))
                    End If
                End If
                i = i + 1
            Loop
        End If

        '\\ Add Recipient Address
        '\\ CC list
        strIn = strCCList
        ' The index and counter are reset before each list so one list's final state cannot skip
        ' or cut short the next loop.
        iIndex = -1
        i = 1
        If Not IsDBNull(strIn) And Not strIn = "" Then
            Do While Not iIndex = 0
                iIndex = InStr(strIn, ";", CompareMethod.Text)
                If iIndex = 0 Then
                    objMsg.Recipients.Add(DecodeEmailAddress(strIn, False), _
                                          DecodeEmailAddress(strIn, True), _
                                          SMTP.RecipientType.CC)
                Else
                    If iIndex = Len(strIn) Then
                        objMsg.Recipients.Add(DecodeEmailAddress(Left(strIn, iIndex - 1), False), _
                                              DecodeEmailAddress(Left(strIn, iIndex - 1), True), _
                                              SMTP.RecipientType.CC)
                        iIndex = 0
                    Else
                        objMsg.Recipients.Add(DecodeEmailAddress(Left(strIn, iIndex - 1), False), _
                                              DecodeEmailAddress(Left(strIn, iIndex - 1), True), _
                                              SMTP.RecipientType.CC)
                        strIn = Mid(strIn, iIndex + 1, Len(strIn))
                    End If
                End If
                i = i + 1
            Loop
        End If

        '\\ Add Recipient Address
        '\\ BCC List
        strIn = strBCCList
        iIndex = -1
        i = 1
        If Not IsDBNull(strIn) And Not strIn = "" Then
            Do While Not iIndex = 0
                iIndex = InStr(strIn, ";", CompareMethod.Text)
                If iIndex = 0 Then
                    objMsg.Recipients.Add(DecodeEmailAddress(strIn, False), _
                                          DecodeEmailAddress(strIn, True), _
                                          SMTP.RecipientType.BCC)
                Else
                    If iIndex = Len(strIn) Then
                        objMsg.Recipients.Add(DecodeEmailAddress(Left(strIn, iIndex - 1), False), _
                                              DecodeEmailAddress(Left(strIn, iIndex - 1), True), _
                                              SMTP.RecipientType.BCC)
                        iIndex = 0
                    Else
                        objMsg.Recipients.Add(DecodeEmailAddress(Left(strIn, iIndex - 1), False), _
                                              DecodeEmailAddress(Left(strIn, iIndex - 1), True), _
                                              SMTP.RecipientType.BCC)
                        strIn = Mid(strIn, iIndex + 1, Len(strIn))
                    End If
                End If
                i = i + 1
            Loop
        End If

    End Sub

    '-= DecodeEmailAddress =-
    '\\ Takes an email address and brakes it into
    '\\ Display name and Email Address attributes
    '\\ E.G ("My Name <my.address@example.com>")
    Public Function DecodeEmailAddress(ByVal strIn As String, _
                                       ByVal blnDisplayName As Boolean) As String

        ' Returns either the address or the display name of one entry, selected by blnDisplayName,
        ' so the caller calls it twice to get both.
        Dim strOut As String = ""
        ' Starts as the untrimmed input, so a bare address with no angle brackets is returned as
        ' the address, trimmed on the way out.
        Dim strEmail As String = strIn
        Dim iIndex As Integer = -1
        Dim iIndex2 As Integer = -1

        strIn = Trim(strIn)

        iIndex = InStr(strIn, "<")
        iIndex2 = InStr(strIn, ">")
        If Not iIndex = 0 And Not iIndex2 = 0 Then
            iIndex2 = iIndex2 - (iIndex + 1)
            strEmail = Trim(Mid(strIn, iIndex + 1, iIndex2))
        End If

        ' A double quote marks a quoted display name; strIn is narrowed to the text between the
        ' first two quotes, giving My Name in the example above. A single quote takes everything
        ' after it.
        iIndex = InStr(strIn, Chr(34))
        If Not iIndex = 0 Then
            strIn = Trim(Mid(strIn, iIndex + 1, Len(strIn)))
            iIndex = InStr(strIn, Chr(34))
            If Not iIndex = 0 Then
                strIn = Trim(Mid(strIn, 1, iIndex - 1))
            End If
            strOut = strIn
        Else
            iIndex = InStr(strIn, "<")
            If iIndex > 1 Then
                strOut = Trim(Left(strIn, iIndex - 1))
            Else
                strOut = ""
            End If
        End If

        ' The check runs on strIn after any quote narrowing, so a semicolon outside the quoted
        ' name still triggers it. In that case the address path is returned whatever
        ' blnDisplayName asks for, and the name comes back as an address.
        If Not InStr(strIn, ";") = 0 Then

            '\\ No Valid Name supplied returning email address only
            Logging.WriteToLogFile(strLogFile, Now() & ">> " & "Invalid string passed to 'DecodeEmailAddress' - Returning address only")
            Return strEmail

        ElseIf blnDisplayName Then
            Return Trim(strOut)
        Else
            Return Trim(strEmail)
        End If

    End Function

    ''' <summary>
    ''' Makes a single connect attempt and a single send attempt. It returns True only when
    ''' objSMTP.Send completes, and the result is held in the function name rather than in an
    ''' explicit Return.
    ''' </summary>
    Public Function SendFaxObject(ByRef objMsg As SMTP.EmailMessage, _
                                  ByVal strFaxSMTPServer As String, _
                                  ByVal intFaxSMTPPort As Integer, _
                                  ByVal intFaxSMTPAuthentication As Integer, _
                                  ByVal strFaxSMTPAccount As String, _
                                  ByVal strFaxSMTPPassword As String, _
                                  ByVal intFAXSMTPSSLTLS As Integer, _
                                  ByVal blnFAXSMTPStartTLS As Boolean, _
                                  ByVal blnSMTPLog As Boolean, _
                                  ByVal strSMTPLogFileName As String, _
                                  ByVal blnResetMsgObj As Boolean) As Boolean

        SendFaxObject = False

        Dim i As Integer = 0

        Dim objSMTP As New SMTP.SMTP
        Dim objSSL As New SSL.SSL

        Dim strMessage As String = String.Empty

        ' The client is given exactly one server, so every later setting is applied to entry 0.
        objSMTP.SMTPServers.Add(strFaxSMTPServer)
        objSMTP.SMTPServers(0).Port = intFaxSMTPPort
        objSMTP.SMTPServers(0).Account = strFaxSMTPAccount
        objSMTP.SMTPServers(0).Password = strFaxSMTPPassword
        ' Authentication codes 0, 1, 2 and 4 map to named modes; 3 and any other value fall back
        ' to no authentication.
        Select Case intFaxSMTPAuthentication
            Case Is = 0
                objSMTP.SMTPServers(0).AuthMode = SMTP.SMTPAuthMode.None
            Case Is = 1
                objSMTP.SMTPServers(0).AuthMode = SMTP.SMTPAuthMode.Login
            Case Is = 2
                objSMTP.SMTPServers(0).AuthMode = SMTP.SMTPAuthMode.CRAMMD5
            Case Is = 4
                objSMTP.SMTPServers(0).AuthMode = SMTP.SMTPAuthMode.Plain
            Case Else
                objSMTP.SMTPServers(0).AuthMode = SMTP.SMTPAuthMode.None
        End Select

        '\\ ****** SSL/TLS Protocol Settings **********
        Select Case intFAXSMTPSSLTLS
            Case Is = 0
                objSSL.SecureProtocol = SSL.SecureProtocol.None
            Case Is = 1
                ' Codes 1 to 5 are cast straight to SecureProtocol values; a code outside 0 to 5
                ' leaves SecureProtocol unassigned here.
                objSSL.SecureProtocol = CType(3, SSL.SecureProtocol)
            Case Is = 2
                objSSL.SecureProtocol = CType(252, SSL.SecureProtocol)
            Case Is = 3
                objSSL.SecureProtocol = CType(12, SSL.SecureProtocol)
            Case Is = 4
                objSSL.SecureProtocol = CType(48, SSL.SecureProtocol)
            Case Is = 5
                objSSL.SecureProtocol = CType(192, SSL.SecureProtocol)
        End Select

        ' StartTLS is only copied when an SSL/TLS code above zero is given, matching the later
        ' choice to connect through the SSL interface.
        If intFAXSMTPSSLTLS > 0 Then
            '\\If StartTLS option therefore must set option here
            objSSL.StartTLS = blnFAXSMTPStartTLS
        End If
        ' Runs after the server and SSL settings are filled, receiving the same raw codes used
        ' above.
        ApplySettingCodes(objSMTP.SMTPServers(0), objSSL, intFaxSMTPAuthentication, intFAXSMTPSSLTLS)

        strSendMailErrorMessage = ""

        ' Both the flag and a non-empty file name are needed before the client gets its own
        ' protocol log file.
        If blnSMTPLog = True And Not strSMTPLogFileName = "" Then
            objSMTP.LogFile = strSMTPLogFileName
        End If

        Try

            Logging.WriteToLogFile(strLogFile, Now() & ">> " & "Trying to connect to FAX SMTP server")
            ' Any code above zero connects through the SSL object's interface, and zero or
            ' negative codes connect in plain mode.
            If intFAXSMTPSSLTLS > 0 Then
                'Authenticate via SSL
                Logging.WriteToLogFile(strLogFile, Now() & ">> " & "SSL / TLS Enabled")
                objSMTP.Connect(objSSL.GetInterface())
            Else
                objSMTP.Connect()
            End If

        Catch ex As Exception
            ' On a failed connect the method returns False at once, so no message summary is
            ' logged and the message is neither sent nor reset.
            strSendMailErrorMessage = "Failed to connect to Fax SMTP server: " & ex.Source & " - " & ex.Message
            Logging.WriteToLogFile(strLogFile, Now() & ">> " & _
                                   "Failed to connect to Fax SMTP server: " & _
                                   ex.Source & " - " & _
                                   ex.Message)
            Return SendFaxObject
        End Try

        ' Builds a header-like summary purely for the log, one line per recipient prefixed by its
        ' type name, as in To: Jane <j@x>.
        strMessage = "From: " & objMsg.From.Name & " <" & objMsg.From.Email & ">" & vbCrLf

        For i = 0 To objMsg.Recipients.Count - 1
            strMessage = strMessage & _
                         objMsg.Recipients(i).Type.ToString & ": " & _
                         objMsg.Recipients(i).Name & " <" & _
                         objMsg.Recipients(i).Email & ">" & vbCrLf
        Next

        strMessage = strMessage & "Subject: " & objMsg.Subject
        Logging.WriteToLogFile(strLogFile, Now() & ">> " & _
                               "Message to be sent: " & vbCrLf & strMessage)

        '\\ ******** Modifying the MessageID prevents message loss ********
        Dim strOriginalMessageID As String = String.Empty
        Dim strMsgID As String = String.Empty
        Dim intLoc As Integer = 0
        Try
            strOriginalMessageID = objMsg.MessageID
            If Not strOriginalMessageID = "" Then
                intLoc = InStrRev(strOriginalMessageID, "@", -1, CompareMethod.Text)
                If Not intLoc = 0 Then
                    strMsgID = Mid(strOriginalMessageID, intLoc, strOriginalMessageID.Length - intLoc + 1)
                End If
            End If
            If Not strMsgID = "" Then
                strOriginalMessageID = Guid.NewGuid().ToString() & strMsgID
                objMsg.MessageID = strOriginalMessageID
            End If
        Catch ex As Exception
            Logging.WriteToLogFile(strLogFile, Now() & ">> " & _
                                   "Failed To Modify MessageID: " & _
                                   ex.Source & " - " & _
                                   ex.Message)
        End Try

        Try
            ' The listed library exceptions are logged, stored in SendMailErrorMessage and turned
            ' into a False result.
            objSMTP.Send(objMsg)
            SendFaxObject = True
            Logging.WriteToLogFile(strLogFile, Now() & ">> " & _
                                   "Mail Queued OK for delivery by host " & _
                                   strFaxSMTPServer)
            Logging.WriteToLogFile(strLogFile, Now() & ">> " & _
                                   "Message ID: " & objMsg.MessageID.ToString)

        Catch ex As SMTP.LicenseException
            strSendMailErrorMessage = "BelroLor License key error: " & ex.Message
            Logging.WriteToLogFile(strLogFile, Now() & ">> " & strSendMailErrorMessage)
            SendFaxObject = False
        Catch ex As SMTP.FileIOException
            strSendMailErrorMessage = "File IO error: " & ex.Message
            Logging.WriteToLogFile(strLogFile, Now() & ">> " & strSendMailErrorMessage)
            SendFaxObject = False
        Catch ex As SMTP.SMTPAuthenticationException
            strSendMailErrorMessage = "SMTP Authentication error: " & ex.Message
            Logging.WriteToLogFile(strLogFile, Now() & ">> " & strSendMailErrorMessage)
            SendFaxObject = False
        Catch ex As SMTP.SMTPConnectionException
            strSendMailErrorMessage = "Connection error: " & ex.Message
            Logging.WriteToLogFile(strLogFile, Now() & ">> " & strSendMailErrorMessage)
            SendFaxObject = False
        Catch ex As SMTP.SMTPProtocolException
            strSendMailErrorMessage = "SMTP protocol error: " & ex.Message
            Logging.WriteToLogFile(strLogFile, Now() & ">> " & strSendMailErrorMessage)
            SendFaxObject = False
        Catch ex As Exception
            ' Any other exception disconnects and disposes the client and is then re-thrown, so
            ' the caller sees it and the reset step below is skipped.
            objSSL = Nothing
            objSMTP.Disconnect()
            objSMTP.Dispose()
            Throw
        End Try

        ' The reset runs after both a successful send and a handled send failure, so the caller's
        ' message comes back emptied of recipients and body parts either way.
        If blnResetMsgObj Then

            objMsg.Reset()

            objMsg.Recipients.Clear()
            '\\ Reset unique message level items 
            objMsg.BodyParts.Clear()

        End If

        ' Cleanup runs only on paths that reach this point; the early return after a failed
        ' connect does not pass through it.
        objSSL = Nothing

        '\\ Disconnect
        objSMTP.Disconnect()
        objSMTP.Dispose()
        objSMTP = Nothing

    End Function

    ''' <summary>
    ''' Works like SendFaxObject but retries the connect and the send up to intNumRetries times
    ''' each. It can also override the Date header and forces UTF-8 before each send.
    ''' </summary>
    Public Function SendEmailObject(ByRef objMsg As SMTP.EmailMessage, _
                                    ByVal strSMTPServers As Array, _
                                    ByVal intSMTPPort As Integer, _
                                    ByVal intSMTPAuthenticationMode As Integer, _
                                    ByVal strSMTPAccount As String, _
                                    ByVal strSMTPPassword As String, _
                                    ByVal intSMTPSSLTLS As Integer, _
                                    ByVal blnSMTPStartTLS As Boolean, _
                                    ByVal blnSMTPLog As Boolean, _
                                    ByVal strSMTPLogFileName As String, _
                                    ByVal strSMTPDateHeaderFormat As String, _
                                    ByVal strSMTPDateHeaderTimeZone As String, _
                                    ByVal intNumRetries As Integer, _
                                    ByVal blnResetMsgObj As Boolean) As Boolean

        Dim blnSuccess As Boolean

        SendEmailObject = False
        blnSuccess = False

        'For sending mail
        Dim i As Integer = 0
        Dim iRetCount As Integer = 0
        Dim objSMTP As New SMTP.SMTP
        Dim objSSL As New SSL.SSL

        Dim strMessage As String = String.Empty

        '\\ Use First SMTP server in list
        Dim strSMTPServer As String = String.Empty


        ' Only the element at index 1 is used, so the array must have that index or the lookup
        ' throws before any setting is made.
        strSMTPServer = CStr(strSMTPServers(1))
        objSMTP.SMTPServers.Add(strSMTPServer)
        objSMTP.SMTPServers(0).Port = intSMTPPort
        objSMTP.SMTPServers(0).Account = strSMTPAccount
        objSMTP.SMTPServers(0).Password = strSMTPPassword
        Select Case intSMTPAuthenticationMode
            Case Is = 0
                objSMTP.SMTPServers(0).AuthMode = SMTP.SMTPAuthMode.None
            Case Is = 1
                objSMTP.SMTPServers(0).AuthMode = SMTP.SMTPAuthMode.Login
            Case Is = 2
                objSMTP.SMTPServers(0).AuthMode = SMTP.SMTPAuthMode.CRAMMD5
            Case Is = 4
                objSMTP.SMTPServers(0).AuthMode = SMTP.SMTPAuthMode.Plain
            Case Else
                objSMTP.SMTPServers(0).AuthMode = SMTP.SMTPAuthMode.None
        End Select

        '\\ ****** SSL/TLS Protocol Settings **********
        Select Case intSMTPSSLTLS
            Case Is = 0
                objSSL.SecureProtocol = SSL.SecureProtocol.None
            Case Is = 1
                objSSL.SecureProtocol = CType(3, SSL.SecureProtocol)
            Case Is = 2
                objSSL.SecureProtocol = CType(252, SSL.SecureProtocol)
            Case Is = 3
                objSSL.SecureProtocol = CType(12, SSL.SecureProtocol)
            Case Is = 4
                objSSL.SecureProtocol = CType(48, SSL.SecureProtocol)
            Case Is = 5
                objSSL.SecureProtocol = CType(192, SSL.SecureProtocol)
        End Select

        If intSMTPSSLTLS > 0 Then
            '\\If StartTLS option therefore must set option here
            objSSL.StartTLS = blnSMTPStartTLS
        End If
        ApplySettingCodes(objSMTP.SMTPServers(0), objSSL, intSMTPAuthenticationMode, intSMTPSSLTLS)

        strSendMailErrorMessage = ""

        If blnSMTPLog = True And Not strSMTPLogFileName = "" Then
            objSMTP.LogFile = strSMTPLogFileName
        End If

        ' Example: with intNumRetries = 3, two failed connects followed by a good one exit on the
        ' third pass. There is no pause between attempts, and a value of 0 or less skips the loop
        ' so the method returns False without connecting.
        For iRetCount = 1 To intNumRetries

            Try

                Logging.WriteToLogFile(strLogFile, Now() & ">> " & "Trying to connect to SMTP server")
                If intSMTPSSLTLS > 0 Then
                    'Authenticate via SSL
                    Logging.WriteToLogFile(strLogFile, Now() & ">> " & "SSL / TLS Enabled")
                    objSMTP.Connect(objSSL.GetInterface())
                Else
                    objSMTP.Connect()
                End If

                blnSuccess = True

            Catch ex As Exception
                blnSuccess = False
                strSendMailErrorMessage = "Failed to connect to SMTP server: " & ex.Source & " - " & ex.Message
                Logging.WriteToLogFile(strLogFile, Now() & ">> " & _
                                       "Failed to connect to SMTP server: " & _
                                       ex.Source & " - " & _
                                       ex.Message)
            End Try

            ' Leaves the loop on the first success, so one connection is kept for the send loop
            ' below.
            If blnSuccess Then Exit For

        Next

        ' After every attempt fails, the client is disposed and the method returns False, with
        ' SendMailErrorMessage holding the last connect error.
        If Not blnSuccess Then
            objSMTP.Dispose()
            Return SendEmailObject
        End If

        Logging.WriteToLogFile(strLogFile, Now() & ">> " & "Connected to SMTP server")

        strMessage = "From: " & objMsg.From.Name & " <" & objMsg.From.Email & ">" & vbCrLf

        For i = 0 To objMsg.Recipients.Count - 1
            strMessage = strMessage & _
                         objMsg.Recipients(i).Type.ToString & ": " & _
                         objMsg.Recipients(i).Name & " <" & _
                         objMsg.Recipients(i).Email & ">" & vbCrLf
        Next

        strMessage = strMessage & "Subject: " & objMsg.Subject
        Logging.WriteToLogFile(strLogFile, Now() & ">> " & _
                               "Message to be sent: " & vbCrLf & strMessage)

        '\\ ******** Modifying the MessageID prevents message loss ********
        Dim strOriginalMessageID As String = ""
        Dim strMsgID As String = ""
        Dim intLoc As Integer = 0
        Try
            ' The ID is rewritten once before the send loop, so every send retry carries the same
            ' new ID.
            strOriginalMessageID = objMsg.MessageID
            If Not strOriginalMessageID = "" Then
                intLoc = InStrRev(strOriginalMessageID, "@", -1, CompareMethod.Text)
                If Not intLoc = 0 Then
                    strMsgID = Mid(strOriginalMessageID, intLoc, strOriginalMessageID.Length - intLoc + 1)
                End If
            End If
            If Not strMsgID = "" Then
                strOriginalMessageID = Guid.NewGuid().ToString() & strMsgID
                objMsg.MessageID = strOriginalMessageID
            End If
        Catch ex As Exception
            Logging.WriteToLogFile(strLogFile, Now() & ">> " & _
                                   "Failed To Modify MessageID: " & _
                                   ex.Source & " - " & _
                                   ex.Message)
        End Try

        '\\ Header Date Format
        '\\ Test to see if we are allowed to alter header date
        If Not strSMTPDateHeaderFormat = "" Then

            Try

                ' Assigning the flag replaces any option flags already set on the message, and it
                ' lets the custom Date header below take the place of the library's date.
                objMsg.OptionFlags = SMTP.OptionFlags.OverrideMessageDate 'write our own value below
                Dim ch As New SMTP.CustomHeader
                ch.Name = "Date"
                ' The time-zone text is appended with no separator, so it must carry its own
                ' leading space. The format string follows VB Format rules, and an invalid one is
                ' caught and only logged.
                ch.Value = Format(Now(), strSMTPDateHeaderFormat) & strSMTPDateHeaderTimeZone '- adds a header with a different time
                objMsg.CustomHeaders.Add(ch)

            Catch ex As Exception
                Logging.WriteToLogFile(strLogFile, Now() & ">> " & _
                                       "Failed To Modify Message Header Date: " & _
                                       ex.Source & " - " & _
                                       ex.Message)
            End Try

        End If

        ' Send retries reuse the connection opened above. Each handled failure overwrites
        ' SendMailErrorMessage, and the loop stops at the first success.
        For iRetCount = 1 To intNumRetries
            Try
                ' Set inside the loop so every attempt sends with UTF-8, whatever encoding the
                ' caller gave the message.
                objMsg.CharsetEncoding = System.Text.Encoding.GetEncoding("UTF-8")
                objSMTP.Send(objMsg)
                SendEmailObject = True
                Logging.WriteToLogFile(strLogFile, Now() & ">> " & _
                                       "Mail Queued OK for delivery by host " & _
                                       strSMTPServers(1))
                Logging.WriteToLogFile(strLogFile, Now() & ">> " & _
                                       "Message ID: " & objMsg.MessageID.ToString)

            Catch ex As SMTP.LicenseException
                strSendMailErrorMessage = "belroLor License key error: " & ex.Message
                Logging.WriteToLogFile(strLogFile, Now() & ">> " & strSendMailErrorMessage)
                SendEmailObject = False
            Catch ex As SMTP.FileIOException
                strSendMailErrorMessage = "File IO error: " & ex.Message
                Logging.WriteToLogFile(strLogFile, Now() & ">> " & strSendMailErrorMessage)
                SendEmailObject = False
            Catch ex As SMTP.SMTPAuthenticationException
                strSendMailErrorMessage = "SMTP Authentication error: " & ex.Message
                Logging.WriteToLogFile(strLogFile, Now() & ">> " & strSendMailErrorMessage)
                SendEmailObject = False
            Catch ex As SMTP.SMTPConnectionException
                strSendMailErrorMessage = "Connection error: " & ex.Message
                Logging.WriteToLogFile(strLogFile, Now() & ">> " & strSendMailErrorMessage)
                SendEmailObject = False
            Catch ex As SMTP.SMTPProtocolException
                strSendMailErrorMessage = "SMTP protocol error: " & ex.Message
                Logging.WriteToLogFile(strLogFile, Now() & ">> " & strSendMailErrorMessage)
                SendEmailObject = False
            Catch ex As Exception
                objSSL = Nothing
                objSMTP.Disconnect()
                objSMTP.Dispose()
                Throw
            End Try

            ' A successful send ends the retries. Otherwise the loop runs to intNumRetries, and
            ' the result stays False with the last error kept.
            If SendEmailObject Then
                Exit For
            End If

        Next

        ' As in SendFaxObject, the reset follows handled send failures as well as success, so a
        ' caller retrying later must rebuild recipients and body parts.
        If blnResetMsgObj Then

            objMsg.Reset()

            objMsg.Recipients.Clear()
            '\\ Reset unique message level items 
            objMsg.BodyParts.Clear()

        End If

        objSSL = Nothing

        '\\ Disconnect
        objSMTP.Disconnect()
        objSMTP.Dispose()
        objSMTP = Nothing

        ' True only when one of the send attempts completed without an exception.
        Return SendEmailObject

    End Function

End Class
