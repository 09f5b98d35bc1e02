' Wraps the EasyMail SMTP library to address and send EmailMessage objects, writing progress and
' failures to the log file named by LogFile. AddRecipients splits semicolon-separated To, Cc and
' Bcc strings and uses DecodeEmailAddress to pull an address and a display name out of each entry.
' SendFaxObject and SendEmailObject each build their own SMTP object for a single server and give
' the message a fresh GUID-based MessageID that keeps the original domain. They send it,
' optionally clear the message for reuse, and return True only on success. On failure they leave
' the reason in SendMailErrorMessage for the caller to read.
Imports AlreRen.belroLor.Library
Imports Quiksoft.EasyMail.SMTP

Public Class MailOutUtils
    ''' <summary>
    ''' Target file for every Logging.WriteToLogFile call in this class, so set LogFile before
    ''' calling any other member.
    ''' </summary>
    Private strLogFile As String
    ''' <summary>
    ''' Cleared at the start of each send and overwritten by each connect or send failure, so after
    ''' a failed call it holds the most recent error text.
    ''' </summary>
    Private strSendMailErrorMessage As String

    Public Property LogFile() As String
        Get
            Return strLogFile
        End Get
        Set(ByVal value As String)
            strLogFile = value
        End Set
    End Property

    Public Property SendMailErrorMessage() As String
        Get
            Return strSendMailErrorMessage
        End Get
        Set(ByVal value As String)
            strSendMailErrorMessage = value
        End Set
    End Property
    ''' <summary>
    ''' Adds recipients to objMsg in three independent passes (To, then Cc, then Bcc), each using
    ''' the same split loop; an empty list string adds nothing for that type.
    ''' </summary>
    Public Sub AddRecipients(ByRef objMsg As EmailMessage, _
                             ByVal strToList As String, _
                             ByVal strCCList As String, _
                             ByVal strBCCList As String)

        'Parse the To: recipients
        Dim strRecipients As String = ""
        Dim intCounter As Integer = -1
        ' Starting at -1 rather than 0 makes the Do Until test false on entry, so the loop body
        ' runs at least once.
        Dim intPosition As Integer = -1  'Reset both variables

        intCounter = 1
        'Counter to name the address with

        strRecipients = strToList 'Make a string of the first column
        'Initially, build a string containing multiple addresses being attached to the current column for node X
        If Not IsDBNull(strRecipients) And strRecipients <> "" Then 'If there is an addres in the current column then...n
            ' Each pass peels one entry off the front; for example "a;b" adds "a", leaves "b",
            ' then finds no semicolon, adds "b" and stops because intPosition is 0.
            Do Until intPosition = 0
                'Put the addresses in an array
                intPosition = InStr(1, strRecipients, ";", CompareMethod.Text)
                'Search for a new address by looking for a semicolon in the total address string

                If intPosition = 0 Then 'If there is no delimiter then insert it as the only address
                    ' The first argument is the decoded address (False) and the second the display
                    ' name (True); the To pass gives no RecipientType argument, unlike the Cc and
                    ' Bcc passes.
                    objMsg.Recipients.Add(DecodeEmailAddress(strRecipients, False), DecodeEmailAddress(strRecipients, True))

                ElseIf intPosition = Len(strRecipients) Then
                    ' A trailing semicolon, as in "b;", drops the delimiter, adds "b" and forces
                    ' intPosition to 0 so the loop ends instead of searching an empty remainder.
                    objMsg.Recipients.Add(DecodeEmailAddress(Left(strRecipients, intPosition - 1), False), DecodeEmailAddress(Left(strRecipients, intPosition - 1), True))
                    intPosition = 0

                Else
                    ' Left(..., intPosition - 1) takes the text before the semicolon; with two
                    ' semicolons in a row this is an empty string, which is still passed to
                    ' DecodeEmailAddress and added.
                    objMsg.Recipients.Add(DecodeEmailAddress(Left(strRecipients, intPosition - 1), False), DecodeEmailAddress(Left(strRecipients, intPosition - 1), True))
                    'Add the Left bit to the array
                    strRecipients = Mid(strRecipients, intPosition + 1, Len(strRecipients))
                    'Strip the address off the string
                End If
                intCounter = intCounter + 1
            Loop
        End If

        'Parse the Cc: recipients
        strRecipients = strCCList
        ' intPosition must go back to -1 here because the To pass always leaves it at 0, which
        ' would otherwise skip the Cc loop entirely.
        intPosition = -1
        intCounter = 1

        If Not IsDBNull(strRecipients) And strRecipients <> "" Then
            Do Until intPosition = 0
                intPosition = InStr(1, strRecipients, ";", CompareMethod.Text)
                If intPosition = 0 Then
                    ' Same split logic as the To pass, but every entry is added with
                    ' RecipientType.CC.
                    objMsg.Recipients.Add(DecodeEmailAddress(strRecipients, False), DecodeEmailAddress(strRecipients, True), RecipientType.CC)
                ElseIf intPosition = Len(strRecipients) Then
                    objMsg.Recipients.Add(DecodeEmailAddress(Left(strRecipients, intPosition - 1), False), DecodeEmailAddress(Left(strRecipients, intPosition - 1), True), RecipientType.CC)
                    intPosition = 0
                Else
                    objMsg.Recipients.Add(DecodeEmailAddress(Left(strRecipients, intPosition - 1), False), DecodeEmailAddress(Left(strRecipients, intPosition - 1), True), RecipientType.CC)
                    strRecipients = Mid(strRecipients, intPosition + 1, Len(strRecipients))
                End If
                intCounter = intCounter + 1
            Loop
        End If


        'Parse the Bcc: recipients
        strRecipients = strBCCList
        ' Reset again for the same reason as before the Cc pass.
        intPosition = -1
        intCounter = 1

        If Not IsDBNull(strRecipients) And strRecipients <> "" Then
            Do Until intPosition = 0
                intPosition = InStr(1, strRecipients, ";", CompareMethod.Text)
                If intPosition = 0 Then
                    ' Same split logic, with every entry added as RecipientType.BCC.
                    objMsg.Recipients.Add(DecodeEmailAddress(strRecipients, False), DecodeEmailAddress(strRecipients, True), RecipientType.BCC)
                ElseIf intPosition = Len(strRecipients) Then
                    objMsg.Recipients.Add(DecodeEmailAddress(Left(strRecipients, intPosition - 1), False), DecodeEmailAddress(Left(strRecipients, intPosition - 1), True), RecipientType.BCC)
                    intPosition = 0
                Else
                    objMsg.Recipients.Add(DecodeEmailAddress(Left(strRecipients, intPosition - 1), False), DecodeEmailAddress(Left(strRecipients, intPosition - 1), True), RecipientType.BCC)

                    strRecipients = Mid(strRecipients, intPosition + 1, Len(strRecipients))
                End If
                intCounter = intCounter + 1
            Loop
        End If

    End Sub

    ''' <summary>
    ''' Returns either the address or the display name of one entry, depending on blnDisplayName;
    ''' AddRecipients calls it twice per entry, once for each part.
    ''' </summary>
    Public Function DecodeEmailAddress(ByVal strIn As String, _
                                       ByVal blnDisplayName As Boolean) As String

        'To call, use strAddress = DecodeEMailAddress("This Person <address>", True)
        'Returns the display name (This Person) without the email address
        'strAddress = DecodeEMailAddress("This Person <address>", False)
        'Returns the email address only

        'There is a bug in Sage's DLL that causes the GetRecipients function to return incorrectly formed email addresses
        'when MULTIPLE contacts/companies/addresses are included in the To, CC or BCC...
        'This function attempts to return a correctly formed email address in this situation

        ' Email addresses can be formatted in any of the following ways:
        '  "Quoted displayname" <address>
        '  Unquoted displayname <address>
        '  <address>

        Dim strOut As String = ""
        ' Taken before trimming, so input without angle brackets is returned as the address itself
        ' and is only trimmed by the final Trim calls.
        Dim strEmail As String = strIn
        Dim intPos1 As Integer = -1
        Dim intPos2 As Integer = -1

        ' Trimming first means a leading "<" sits at position 1, which the display-name branch
        ' below depends on.
        strIn = Trim(strIn)

        'Extract the email address delimited by < and >
        intPos1 = InStr(strIn, "<")

        intPos2 = InStr(strIn, ">")
        If intPos1 <> 0 And intPos2 <> 0 Then
            ' This turns intPos2 into the length between the brackets; for "Ab <cd>" the "<" is at
            ' 4 and the ">" at 7, giving 7 - 5 = 2, so Mid(strIn, 5, 2) yields "cd".
            intPos2 = intPos2 - (intPos1 + 1)
            strEmail = Trim(Mid(strIn, intPos1 + 1, intPos2))
        End If

        'Extract the display name from between the quotes
        intPos1 = InStr(strIn, """")
        ' In the quoted form the name is the text between the first two double quotes; with no
        ' closing quote, everything after the opening quote is used. This branch also replaces
        ' strIn, so the semicolon test below sees only the name part.
        If intPos1 <> 0 Then
            strIn = Trim(Mid(strIn, intPos1 + 1, Len(strIn)))
            intPos1 = InStr(strIn, """")
            If intPos1 <> 0 Then
                strIn = Trim(Mid(strIn, 1, intPos1 - 1))
            End If
            strOut = strIn
        Else
            intPos1 = InStr(strIn, "<")
            ' A "<" at position 1 means the "<address>" form has no name, so the display name is
            ' empty; for "Ab <cd>", Left(strIn, 3) trimmed gives "Ab".
            If intPos1 > 1 Then
                strOut = Trim(Left(strIn, intPos1 - 1))
            Else
                strOut = ""
            End If
        End If

        ' When a semicolon remains, the address (or the whole input if it had no brackets) is
        ' returned even if the display name was requested.
        If InStr(strIn, ";") <> 0 Then 'Multiple email addresses have been passed to the function so can't decode.
            Logging.WriteToLogFile(strLogFile, Now() & ">> Invalid string passed to 'DecodeEmailAddress' - Returning address only")
            Return strEmail
        ElseIf blnDisplayName Then 'Return the contact's name without the email address
            Return Trim(strOut)
        Else
            Return Trim(strEmail)
        End If

    End Function


    'Sends an Easy Mail Object
    Public Function SendFaxObject(ByRef objMsg As EmailMessage, _
                                  ByVal strFaxSMTPServer As String, _
                                  ByVal intFaxSMTPPort As Integer, _
                                  ByVal intFaxSMTPAuthentication As Integer, _
                                  ByVal strFaxSMTPAccount As String, _
                                  ByVal strFaxSMTPPassword As String, _
                                  ByVal blnSMTPLog As Boolean, _
                                  ByVal strSMTPLogFileName As String, _
                                  ByVal blnResetMsgObj As Boolean) As Boolean

        '============================ Using SMTP Connect Server ==============================

        Dim blnSent As Boolean = False

        Dim intI As Integer = 0
        ' Sends objMsg through one SMTP server in a single attempt with no retry, and returns True
        ' only if Send raised no exception.
        Dim objSMTP As New SMTP
        Dim strMsg As String = ""

        Dim intC As Integer

        Dim strID As String = ""
        Dim strDomain As String = ""

        ' A server is added to an empty SMTPServers collection, so it is always at index 0 for the
        ' settings that follow.
        objSMTP.SMTPServers.Add(strFaxSMTPServer)
        objSMTP.SMTPServers(0).Port = intFaxSMTPPort 'Fax
        objSMTP.SMTPServers(0).Account = strFaxSMTPAccount
        objSMTP.SMTPServers(0).Password = strFaxSMTPPassword

        ' Codes 0, 1, 2 and 4 map to None, Plain, Login and NTLM; 3 and any other value fall back
        ' to None.
        Select Case intFaxSMTPAuthentication
            Case 0
                objSMTP.SMTPServers(0).AuthMode = SMTPAuthMode.None
            Case 1
                objSMTP.SMTPServers(0).AuthMode = SMTPAuthMode.Plain
            Case 2
                objSMTP.SMTPServers(0).AuthMode = SMTPAuthMode.Login
            Case 4
                objSMTP.SMTPServers(0).AuthMode = SMTPAuthMode.NTLM
            Case Else
                objSMTP.SMTPServers(0).AuthMode = SMTPAuthMode.None
        End Select


        ' Cleared here so that text from an earlier call is not mistaken for this call's failure.
        strSendMailErrorMessage = ""

        ' The library's own protocol log is enabled only when it is requested and a file name is
        ' given.
        If blnSMTPLog And strSMTPLogFileName <> "" Then
            objSMTP.LogFile = strSMTPLogFileName
        End If

        Try
            Logging.WriteToLogFile(strLogFile, Now() & ">> Connected to Fax SMTP server")
        Catch ex As Exception
            strSendMailErrorMessage = "Failed to connect to Fax SMTP server: " & ex.Source & " - " & ex.Message
            Logging.WriteToLogFile(strLogFile, Now() & ">> Failed to connect to Fax SMTP server: " & ex.Source & " - " & ex.Message)
            Return blnSent
        End Try

        ' Builds a readable summary (From, one line per recipient prefixed with its type name,
        ' then Subject) purely for the log file; it is not sent.
        strMsg = "From: " & objMsg.From.Name & " <" & objMsg.From.Email & ">" & vbCrLf
        For intI = 0 To objMsg.Recipients.Count - 1
            strMsg = strMsg & objMsg.Recipients(intI).Type.ToString & ": " & objMsg.Recipients(intI).Name & " <" & objMsg.Recipients(intI).Email & ">" & vbCrLf
        Next

        strMsg = strMsg & "Subject: " & objMsg.Subject

        Logging.WriteToLogFile(strLogFile, Now() & ">> Message to be sent: " & vbCrLf & strMsg)

        strDomain = ""
        strID = ""

        Try
            '17/08/2016 Modify the messageid field to correctly handle subsequent messages sent to 
            'the same customer that were prepared on the same date. (Similar to what was done
            'in SRS 6 in the "SendEmailObject" procedure below
            strID = objMsg.MessageID
            If strID <> "" Then
                ' The last "@" marks the domain; for an ID "abc@host", intC is 4 and Mid(strID, 4,
                ' 8 - 4 + 1) gives "@host", which is kept.
                intC = InStrRev(strID, "@", , CompareMethod.Text)
                If intC <> 0 Then
                    'Remove the Domain name component from the MessageID
                    strDomain = Mid(strID, intC, strID.Length - intC + 1)
                End If
            End If

            ' Only IDs that contain an "@" are replaced, with a new GUID in front of the kept
            ' domain, so each send gets a unique ID; an empty ID or one without "@" is left
            ' unchanged.
            If strDomain <> "" Then 'Create New GUID / MessageID
                Dim MyGuid As New Guid
                MyGuid = Guid.NewGuid
                strID = MyGuid.ToString & strDomain
                objMsg.MessageID = strID
            End If
        Catch ex As Exception
            Logging.WriteToLogFile(strLogFile, Now() & ">> Failed To Modify MessageID: " & ex.Source & " - " & ex.Message)
        End Try


        ' Only the five library exception types below are caught; any other exception leaves the
        ' method from here without the reset and disconnect steps.
        Try
            objSMTP.Send(objMsg)
            blnSent = True
            Logging.WriteToLogFile(strLogFile, Now() & ">> Mail Queued OK for delivery by host " & strFaxSMTPServer)
            Logging.WriteToLogFile(strLogFile, Now() & ">> Message ID: " & objMsg.MessageID.ToString)

        Catch e As Quiksoft.EasyMail.SMTP.LicenseException
            strSendMailErrorMessage = "BelroLor License key error: " & e.Message
            Logging.WriteToLogFile(strLogFile, Now() & ">> " & strSendMailErrorMessage)
            blnSent = False
        Catch e As Quiksoft.EasyMail.SMTP.FileIOException
            strSendMailErrorMessage = "File IO error: " & e.Message
            Logging.WriteToLogFile(strLogFile, Now() & ">> " & strSendMailErrorMessage)
            blnSent = False
        Catch e As Quiksoft.EasyMail.SMTP.SMTPAuthenticationException
            strSendMailErrorMessage = "SMTP Authentication error: " & e.Message
            Logging.WriteToLogFile(strLogFile, Now() & ">> " & strSendMailErrorMessage)
            blnSent = False
        Catch e As Quiksoft.EasyMail.SMTP.SMTPConnectionException
            strSendMailErrorMessage = "Connection error: " & e.Message
            Logging.WriteToLogFile(strLogFile, Now() & ">> " & strSendMailErrorMessage)
            blnSent = False
        Catch e As Quiksoft.EasyMail.SMTP.SMTPProtocolException
            strSendMailErrorMessage = "SMTP protocol error: " & e.Message
            Logging.WriteToLogFile(strLogFile, Now() & ">> " & strSendMailErrorMessage)
            blnSent = False
        End Try

        ' Clearing the message lets the caller reuse the same EmailMessage instance for the next
        ' send; this happens whether or not the send succeeded.
        If blnResetMsgObj Then
            objMsg.Reset()
            objMsg.Recipients.Clear()
            objMsg.BodyParts.Clear()
        End If

        ' The SMTP object is created per call, so it is disconnected and disposed here rather than
        ' kept between sends.
        objSMTP.Disconnect()
        objSMTP.Dispose()
        objSMTP = Nothing

        Return blnSent

    End Function


    ''' <summary>
    ''' Same role as SendFaxObject but with optional SSL/TLS, an optional custom Date header, and up
    ''' to intNumRetries attempts each to connect and to send over one connection.
    ''' </summary>
    Public Function SendEmailObject(ByRef objMsg As EmailMessage, _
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

        '============================ Using SMTP Connect Server ==============================


        Dim blnSent As Boolean = False
        Dim blnConnect As Boolean

        Dim intI As Integer
        Dim intC As Integer
        Dim intR As Integer

        Dim objSMTP As New SMTP
        Dim objSSL As New Quiksoft.EasyMail.SSL.SSL

        Dim strMsg As String = ""
        Dim strID As String = ""
        Dim strDomain As String = ""

        ' Only the element at index 1 of strSMTPServers is used, so the caller's array must have
        ' at least two elements, and any other servers in it are ignored.
        objSMTP.SMTPServers.Add(strSMTPServers(1))
        objSMTP.SMTPServers(0).Port = intSMTPPort
        objSMTP.SMTPServers(0).Account = strSMTPAccount
        objSMTP.SMTPServers(0).Password = strSMTPPassword

        Select Case intSMTPAuthenticationMode
            Case 0
                objSMTP.SMTPServers(0).AuthMode = SMTPAuthMode.None
            Case 1
                objSMTP.SMTPServers(0).AuthMode = SMTPAuthMode.Plain
            Case 2
                objSMTP.SMTPServers(0).AuthMode = SMTPAuthMode.Login
            Case 4
                objSMTP.SMTPServers(0).AuthMode = SMTPAuthMode.NTLM
            Case Else
                objSMTP.SMTPServers(0).AuthMode = SMTPAuthMode.None
        End Select

        ' Codes 0 to 5 select a protocol; any other value leaves SecureProtocol unset.
        Select Case intSMTPSSLTLS
            Case 0
                'None
                objSSL.SecureProtocol = Quiksoft.EasyMail.SSL.SecureProtocol.None
            Case 1
                'TLS1/SSL3
                objSSL.SecureProtocol = Quiksoft.EasyMail.SSL.SecureProtocol.AllSSL3TLS1
            Case 2
                'All
                objSSL.SecureProtocol = Quiksoft.EasyMail.SSL.SecureProtocol.All
            Case 3
                'TLS1
                objSSL.SecureProtocol = Quiksoft.EasyMail.SSL.SecureProtocol.TLS1
            Case 4
                'SSL3
                objSSL.SecureProtocol = Quiksoft.EasyMail.SSL.SecureProtocol.SSL3
            Case 5
                'SSL2
                objSSL.SecureProtocol = Quiksoft.EasyMail.SSL.SecureProtocol.SSL2
        End Select

        ' StartTLS and the SSL interface used at connect time apply only when a non-zero SSL/TLS
        ' code is given.
        If intSMTPSSLTLS > 0 Then
            objSSL.StartTLS = blnSMTPStartTLS
        End If

        strSendMailErrorMessage = ""

        If blnSMTPLog And strSMTPLogFileName <> "" Then
            objSMTP.LogFile = strSMTPLogFileName
        End If

        ' Makes up to intNumRetries connect attempts and stops at the first success; if
        ' intNumRetries is 0 or less, no attempt is made and blnConnect stays False.
        For intR = 1 To intNumRetries
            'Connect to the SMTP server
            Try
                Logging.WriteToLogFile(strLogFile, Now() & ">> Trying to connect to SMTP server")
                If intSMTPSSLTLS > 0 Then
                    objSMTP.Connect(objSSL.GetInterface())
                Else
                    objSMTP.Connect()
                End If
                blnConnect = True
            Catch ex As Exception
                blnConnect = False
                strSendMailErrorMessage = "Failed to connect to SMTP server: " & ex.Source & " - " & ex.Message
                Logging.WriteToLogFile(strLogFile, Now() & ">> Failed to connect to SMTP server: " & ex.Source & " - " & ex.Message)
            End Try
            If blnConnect Then Exit For
        Next

        ' On connection failure the message is not reset even if blnResetMsgObj is True, and
        ' SendMailErrorMessage holds the last connect error.
        If Not blnConnect Then
            objSMTP.Dispose()
            Return False
        End If

        Logging.WriteToLogFile(strLogFile, Now() & ">> Connected to SMTP server")

        strMsg = "From: " & objMsg.From.Name & " <" & objMsg.From.Email & ">" & vbCrLf
        For intI = 0 To objMsg.Recipients.Count - 1
            strMsg = strMsg & objMsg.Recipients(intI).Type.ToString & ": " & objMsg.Recipients(intI).Name & " <" & objMsg.Recipients(intI).Email & ">" & vbCrLf
        Next

        strMsg = strMsg & "Subject: " & objMsg.Subject

        Logging.WriteToLogFile(strLogFile, Now() & ">> Message to be sent: " & vbCrLf & strMsg)

        strDomain = ""
        strID = ""

        Try
            '17/08/2016 Modify the messageid field to correctly handle subsequent messages sent to 
            'the same customer that were prepared on the same date.
            strID = objMsg.MessageID
            If strID <> "" Then
                intC = InStrRev(strID, "@", , CompareMethod.Text)
                If intC <> 0 Then
                    'Remove the Domain name component from the MessageID
                    strDomain = Mid(strID, intC, strID.Length - intC + 1)
                End If
            End If

            If strDomain <> "" Then 'Create New GUID / MessageID
                Dim MyGuid As New Guid
                MyGuid = Guid.NewGuid
                strID = MyGuid.ToString & strDomain
                objMsg.MessageID = strID
            End If
        Catch ex As Exception
            Logging.WriteToLogFile(strLogFile, Now() & ">> Failed To Modify MessageID: " & ex.Source & " - " & ex.Message)
        End Try

        'Add custom date header to ensure that emails are logged in velveRex with the correct time
        If strSMTPDateHeaderFormat <> "" Then
            ' The header value is Format(Now(), strSMTPDateHeaderFormat) with
            ' strSMTPDateHeaderTimeZone appended directly, with no separator, so the time zone
            ' text must carry any leading space itself.
            Try
                ' This assigns CustomHeaders as the only option flag rather than adding it to
                ' flags already set on the message.
                objMsg.OptionFlags = OptionFlags.CustomHeaders
                Dim objCustomHeader As New CustomHeader
                objCustomHeader.Name = "Date"
                objCustomHeader.Value = Format(Now(), strSMTPDateHeaderFormat) & strSMTPDateHeaderTimeZone
                objMsg.CustomHeaders.Add(objCustomHeader)
            Catch ex As Exception
                Logging.WriteToLogFile(strLogFile, Now() & ">> Failed To Modify Message Header Date: " & ex.Source & " - " & ex.Message)
            End Try
        End If


        ' Retries the send on the same open connection; the MessageID and Date header were set
        ' once above, so every attempt reuses them.
        For intR = 1 To intNumRetries
            Try
                ' The charset is forced to UTF-8 before every attempt, overriding any encoding the
                ' caller set.
                objMsg.CharsetEncoding = System.Text.Encoding.GetEncoding("UTF-8")
                objSMTP.Send(objMsg)
                blnSent = True
                Logging.WriteToLogFile(strLogFile, Now() & ">> Mail Queued OK for delivery by host " & strSMTPServers(1))
                Logging.WriteToLogFile(strLogFile, Now() & ">> Message ID: " & objMsg.MessageID.ToString)

            Catch e As Quiksoft.EasyMail.SMTP.LicenseException
                strSendMailErrorMessage = "belroLor License key error: " & e.Message
                Logging.WriteToLogFile(strLogFile, Now() & ">> " & strSendMailErrorMessage)
                blnSent = False
            Catch e As Quiksoft.EasyMail.SMTP.FileIOException
                strSendMailErrorMessage = "File IO error: " & e.Message
                Logging.WriteToLogFile(strLogFile, Now() & ">> " & strSendMailErrorMessage)
                blnSent = False
            Catch e As Quiksoft.EasyMail.SMTP.SMTPAuthenticationException
                strSendMailErrorMessage = "SMTP Authentication error: " & e.Message
                Logging.WriteToLogFile(strLogFile, Now() & ">> " & strSendMailErrorMessage)
                blnSent = False
            Catch e As Quiksoft.EasyMail.SMTP.SMTPConnectionException
                strSendMailErrorMessage = "Connection error: " & e.Message
                Logging.WriteToLogFile(strLogFile, Now() & ">> " & strSendMailErrorMessage)
                blnSent = False
            Catch e As Quiksoft.EasyMail.SMTP.SMTPProtocolException
                strSendMailErrorMessage = "SMTP protocol error: " & e.Message
                Logging.WriteToLogFile(strLogFile, Now() & ">> " & strSendMailErrorMessage)
                blnSent = False
            End Try

            ' A successful attempt ends the loop; after all attempts fail, SendMailErrorMessage
            ' holds the error from the last one.
            If blnSent Then Exit For
        Next

        ' As in SendFaxObject, the message is cleared for reuse whether or not the send succeeded.
        If blnResetMsgObj Then
            objMsg.Reset()
            objMsg.Recipients.Clear()
            objMsg.BodyParts.Clear()
        End If

        ' Both library objects are created per call, so they are released here once the send
        ' attempts are finished.
        objSSL = Nothing
        objSMTP.Disconnect()
        objSMTP.Dispose()
        objSMTP = Nothing

        Return blnSent


    End Function

End Class
