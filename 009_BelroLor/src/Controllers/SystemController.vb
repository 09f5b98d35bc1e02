' Web API controller for system utilities: it serves a what's-new page from disk, scrapes one
' knowledge-base tip from a remote site, unlocks records, tests incoming and outgoing mail
' settings, extracts text from stored PDF attachments, and runs a password reset. Most actions
' first validate a security token through SecurityCheck. The tour-guide, tips and both
' password-reset actions take no token. Every action returns Ok with a List(Of String) that
' callers read by position, so failures show up as message strings rather than HTTP status codes.
' The password reset needs two calls in order: EmailPasswordReset stores a one-time code on the
' user row, and UpdateNewPassword accepts a new password only when that code, the username, email
' and user ID all match, then clears the code.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Web
Imports System.Web.Hosting
Imports System.Web.Http
Imports System.Net.Http
Imports Microsoft.Exchange.WebServices.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Namespace Controllers
    ''' <summary>
    ''' Web API creates a controller instance per request by default, so the GlobalSettings values
    ''' read in the field initializers below are taken fresh for each request.
    ''' </summary>
    Public Class SystemController
        Inherits ApiController

        ''' <summary>
        ''' This field must stay declared before strConnect. VB runs field initializers in
        ''' declaration order, and strConnect reads from this object, so swapping them would
        ''' dereference Nothing during construction.
        ''' </summary>
        Private oGlobalSettings As New GlobalSettings
        ''' <summary>
        ''' Every database object in this class uses this value, except the helpers in
        ''' EmailPasswordReset, which read ConnectionString from GlobalSettings again.
        ''' </summary>
        Private strConnect As String = oGlobalSettings.ConnectionString

#Region "Get Tour Guide"
        ''' <summary>
        ''' PageNum is accepted but never read. The entire whatsnew.htm file is returned as the
        ''' single element of the list, or NotFound when the file is absent.
        ''' </summary>
        <HttpGet(), ActionName("GetTourGuide")>
        Function GetTourGuide(ByVal PageNum As Integer) As IHttpActionResult
            Dim oResult As New List(Of String)
            ' MapPath resolves "~/" against the site's physical root, so the file must sit beside
            ' the application rather than in a subfolder.
            If File.Exists(HostingEnvironment.MapPath("~/whatsnew.htm")) Then
                Dim sr As New StreamReader(HostingEnvironment.MapPath("~/whatsnew.htm"))
                oResult.Add(sr.ReadToEnd)

                sr.Dispose()
            Else
                Return NotFound()
            End If
            Return Ok(oResult)
        End Function
#End Region


#Region "GetTipsAndTricks"
        ''' <summary>
        ''' Tries up to ten random article IDs and returns the first page that carries one of the
        ''' two tip markers, as a three-element list: article URL, heading, HTML body. If no attempt
        ''' matches, or every request fails, the list is empty and Ok is still returned.
        ''' </summary>
        <HttpGet(), ActionName("GetTipsAndTricks")>
        Function GetTipsAndTricks() As IHttpActionResult
            Dim strResult As New List(Of String)
            ' Base address for article pages. The random ID is appended for the request, and the
            ' same combined string becomes the first result element.
            Dim curURL As String = "http://support.example/kbview.aspx?kbaid="

            ' One Random instance is reused across the loop so successive attempts draw different
            ' IDs. Next(100, 500) excludes its upper bound, so IDs range from 100 to 499, and
            ' Math.Floor has no effect on the integer it receives.
            Dim oRan As New Random
            Dim intNumber As Integer = 0


            For cnt As Integer = 0 To 9
                intNumber = Convert.ToInt32(Math.Floor(oRan.Next(100, 500)))

                Dim myReq As HttpWebRequest = _
                    CType(WebRequest.Create(curURL & intNumber), HttpWebRequest)
                ' The timeout is 30000 ms per request, so ten unanswered requests can hold this
                ' action for about five minutes.
                myReq.Timeout = 30000

                ' A proxy is used only when a proxy URL is configured, and its address is the URL
                ' and port joined by a colon. Credentials are attached only when both username and
                ' password are non-empty; the domain is passed as is, even if empty.
                If Not oGlobalSettings.ProxyURL = "" Then
                    Dim proxy As New WebProxy(oGlobalSettings.ProxyURL & ":" & oGlobalSettings.ProxyPort)

                    If Not oGlobalSettings.ProxyUsername = "" And Not oGlobalSettings.ProxyPassword = "" Then
                        Dim networkCred As New NetworkCredential
                        networkCred.Domain = oGlobalSettings.ProxyDomain
                        networkCred.UserName = oGlobalSettings.ProxyUsername
                        networkCred.Password = oGlobalSettings.ProxyPassword
                        proxy.Credentials = networkCred
                    End If
                    myReq.Proxy = proxy
                End If

                Dim myResp As HttpWebResponse = Nothing
                Try
                    ' A WebException abandons this ID and moves on to the next attempt.
                    ' GetResponse raises one for timeouts and for non-success HTTP statuses. Other
                    ' exception types are not caught here.
                    myResp = CType(myReq.GetResponse(), HttpWebResponse)
                Catch ex As WebException
                    Continue For
                End Try

                ' Response bytes are decoded as code page 1252 whatever encoding the response
                ' headers declare.
                Dim sr As New _
                    StreamReader(myResp.GetResponseStream(), _
                    System.Text.Encoding.GetEncoding(1252))

                Dim Content As String = ""

                Content = sr.ReadToEnd()
                sr.Close()
                myResp.Close()
                myReq = Nothing
                ' Check if it's an actual Tips and Trick
                If InStr(Content, "FAQ - How Tos") > 0 Or _
                    InStr(Content, "belroLor Tips &amp; Tricks") > 0 Then
                    ' Only pages containing one of the two marker strings reach this block. Any
                    ' other page falls through, and the loop tries another ID.
                    Dim strHeading As String = String.Empty
                    Dim strMsgBody As String = String.Empty
                    Dim intStart, intEnd As Integer

                    ' InStr is 1-based, and the marker class="kbheading2" is 18 characters long.
                    ' With the marker at position p, it ends at p+17, so +19 starts one character
                    ' past it. Content is then cut to begin there, and the heading is everything
                    ' before the first </p>. If the marker is absent, InStr gives 0 and reading
                    ' starts at character 19.
                    intStart = InStr(Content, "class=""kbheading2""") + 19
                    Content = Mid(Content, intStart, Len(Content))
                    ' intEnd is the heading's length. For example, with </p> at position 31 of the
                    ' cut content, the first 30 characters become the heading before Trim.
                    intEnd = InStr(Content, "</p>") - 1
                    strHeading = Trim(Mid(Content, 1, intEnd))

                    ' Section 5 is the preferred body source. When it is present, the body is
                    ' taken from it alone, the result list is filled, and the loop ends.
                    intStart = InStr(Content, "id=""divContentSection5""")

                    If intStart > 0 Then
                        ' +24 skips the 23-character marker id="divContentSection5" plus one more
                        ' character.
                        intStart = intStart + 24
                        strMsgBody = Mid(Content, intStart, Len(Content))
                        ' +21 skips the 20-character marker class="kbdivSection" plus one more
                        ' character. intEnd is searched within the substring that starts at
                        ' intStart, so it is a length measured from there, not an absolute
                        ' position.
                        intStart = InStr(strMsgBody, "class=""kbdivSection""") + 21
                        intEnd = InStr(Mid(strMsgBody, intStart, Len(strMsgBody)), _
                                    "<div class=""kbdivSectionBreadcrumbs"">") - 1
                        ' Six characters are dropped from the end of the section before Trim. The
                        ' fixed head/body prefix string is then removed everywhere it occurs
                        ' (count -1), compared case-insensitively.
                        strMsgBody = Trim(Mid(strMsgBody, intStart, intEnd - 6))
                        strMsgBody = Replace(strMsgBody, "<head></head><body style=""font-family: Arial; font-size: 10pt;"" >", "", 1, -1, CompareMethod.Text)
                        ' The order URL, heading, body is what callers index on, and both branches
                        ' below preserve it.
                        strResult.Add(curURL & intNumber)
                        strResult.Add(strHeading)
                        strResult.Add(strMsgBody)
                        Exit For
                    Else
                        ' Without section 5, sections 1 through 7 are scanned; 5 cannot match on
                        ' this path. Each section found is appended with three line breaks after
                        ' it. Unlike the section 5 path, the six trailing characters are not cut
                        ' off.
                        Dim intCnt As Integer = 0
                        Dim strContent As String = String.Empty
                        For intCnt = 1 To 7 Step 1
                            intStart = InStr(Content, "id=""divContentSection" & intCnt.ToString & """")

                            If intStart > 0 Then
                                intStart = intStart + 24
                                strMsgBody = Mid(Content, intStart, Len(Content))
                                intStart = InStr(strMsgBody, "class=""kbdivSection""") + 21
                                intEnd = InStr(Mid(strMsgBody, intStart, Len(strMsgBody)), _
                                            "<div class=""kbdivSectionBreadcrumbs"">") - 1
                                strMsgBody = Trim(Mid(strMsgBody, intStart, intEnd))
                                ' URL and heading are added when section 1 exists. Otherwise the
                                ' check after the loop adds them, so the list still ends up as
                                ' URL, heading, body. Example: only sections 2 and 3 found, so
                                ' nothing is added inside the loop, then URL and heading, then
                                ' both bodies joined.
                                If intCnt = 1 Then
                                    strResult.Add(curURL & intNumber)
                                    strResult.Add(strHeading)
                                End If
                                strContent &= strMsgBody & "<br /><br /><br />"
                            End If

                        Next
                        If strResult.Count = 0 Then
                            strResult.Add(curURL & intNumber)
                            strResult.Add(strHeading)
                        End If
                        ' If none of sections 1–7 exists, the body is an empty string, but the
                        ' page still counts as a hit and ends the search.
                        strResult.Add(strContent)
                        Exit For
                    End If
                End If
            Next

            Return Ok(strResult)

        End Function

#End Region

#Region "Unlock Record"
        ''' <summary>
        ''' Clears the lock on a record identified by the RecordTypeID and RecordID form fields.
        ''' Users whose queue profile grants UnlockCalls may clear any lock once the record access
        ''' check returns -1; everyone else can clear only a lock that holds their own user ID. The
        ''' reply is a single message in the list, or an empty list for an unrecognised record type.
        ''' </summary>
        <HttpPost(), ActionName("UnlockRecord")>
        Function UnlockRecord(ByVal SecurityToken As String) As IHttpActionResult
            ' Holds the caller's user ID after the token check. It is later overwritten with the
            ' affected-row count from ExecuteNonQuery.
            Dim intResult As Object
            Dim strResult As New List(Of String)

            Dim oRequest As System.Web.HttpRequest = HttpContext.Current.Request
            ' RecordTypeID codes handled: 1 call, 4 problem, 8 change request, 101 VCRM
            ' organization, 102 VCRM contact. Any other value builds no SQL, so nothing is added
            ' to the result.
            Dim intRecordTypeID As Integer = oRequest.Form("RecordTypeID")
            ' Single quotes are doubled so the ID can sit inside the quoted literals used for the
            ' VCRM types. The other types splice it into the SQL unquoted.
            Dim strRecordID As String = Replace(oRequest.Form("RecordID"), "'", "''")

            Dim blnProceed As Boolean = False

            Dim strSQL As String = String.Empty

            Dim oSecurityProfile As New AlreRen.belroLor.Library.SecurityProfile
            oSecurityProfile.ConnectionString = strConnect
            Dim objSecurityCheck As New SecurityCheck
            objSecurityCheck.ConnectionString = strConnect
            ' The request proceeds only when the token is non-empty, CheckSecurityToken accepts
            ' it, and it resolves to a positive UserID. Otherwise the single reply is "Permission
            ' denied!".
            If Not SecurityToken = "" Then    ' Check Security Token
                If objSecurityCheck.CheckSecurityToken(SecurityToken) Then
                    intResult = objSecurityCheck.UserID
                    If intResult > 0 Then
                        blnProceed = True
                    End If
                End If
            End If

            If blnProceed Then
                Dim intQueueID As Integer = 0

                ' The queue is looked up only for the three service record types, because the
                ' security profile below is resolved per queue. VCRM types, and records whose
                ' details fail to load, keep queue 0.
                Select Case intRecordTypeID
                    Case 1 ' Call
                        Dim oCallDetails As New CallDetails
                        oCallDetails.ConnectionString = strConnect
                        oCallDetails.CallID = strRecordID
                        If oCallDetails.GetCallDetails Then
                            intQueueID = oCallDetails.QueueID
                        End If

                        oCallDetails = Nothing
                    Case 4 ' Problem
                        Dim oProblemDetails As New ProblemDetails
                        oProblemDetails.ConnectionString = strConnect
                        oProblemDetails.Problem = strRecordID
                        If oProblemDetails.GetProblemDetails Then
                            intQueueID = oProblemDetails.QueueID
                        End If

                        oProblemDetails = Nothing
                    Case 8 ' Change Request
                        Dim oChangeRequestDetails As New ChangeRequestDetails
                        oChangeRequestDetails.ConnectionString = strConnect
                        oChangeRequestDetails.ChangeRequestID = strRecordID
                        If oChangeRequestDetails.GetChangeRequestDetails Then
                            intQueueID = oChangeRequestDetails.QueueID
                        End If
                End Select

                ' Loads the caller's rights for that queue. UnlockCalls from this profile governs
                ' calls, problems and change requests alike.
                oSecurityProfile.Get_UserSecurityProfile(intResult, intQueueID)
                Select Case intRecordTypeID
                    Case 1 ' Call
                        If oSecurityProfile.UnlockCalls Then
                            ' A return of -1 from the access check allows the unconditional
                            ' unlock. Any other value adds the permission message and leaves
                            ' strSQL empty, so no update runs.
                            If objSecurityCheck.CheckCall(strRecordID, intResult) = -1 Then
                                strSQL = "UPDATE tbl_Calls SET CallLocked = 0 WHERE CallID = " & strRecordID.ToString
                            Else
                                strResult.Add("You do not have permission to unlock this record.")
                            End If
                        Else
                            ' Without the unlock right, the update also requires the lock column
                            ' to equal the caller's user ID, so only the caller's own lock is
                            ' released. A record locked by someone else matches zero rows and is
                            ' reported as lacking permission.
                            strSQL = "UPDATE tbl_Calls SET CallLocked = 0 WHERE CallID = " & CInt(strRecordID).ToString & _
                                " AND CallLocked = " & intResult.ToString
                        End If
                    Case 4 ' Problem
                        If oSecurityProfile.UnlockCalls Then
                            If objSecurityCheck.CheckProblem(strRecordID, intResult) = -1 Then
                                strSQL = "UPDATE tbl_Problems SET ProblemLocked = 0 WHERE ProblemID = " & strRecordID.ToString
                            Else
                                strResult.Add("You do not have permission to unlock this record.")
                            End If
                        Else
                            strSQL = "UPDATE tbl_Problems SET ProblemLocked = 0 WHERE ProblemID = " & CInt(strRecordID).ToString & _
                                    " AND ProblemLocked = " & intResult.ToString
                        End If
                    Case 8 ' Change Request
                        If oSecurityProfile.UnlockCalls Then
                            If objSecurityCheck.CheckChangeRequest(strRecordID, intResult) = -1 Then
                                strSQL = "UPDATE tbl_ChangeRequests SET ChangeRequestLocked = 0 WHERE ChangeRequestID = " & strRecordID.ToString
                            Else
                                strResult.Add("You do not have permission to unlock this record.")
                            End If
                        Else
                            strSQL = "UPDATE tbl_ChangeRequests SET ChangeRequestLocked = 0 WHERE ChangeRequestID = " & strRecordID & _
                                    " AND ChangeRequestLocked = " & intResult.ToString
                        End If
                    ' VCRM records have no override right. The lock is cleared only when
                    ' RecordLockedBy equals the caller's user ID, and the ID is compared as a
                    ' quoted string.
                    Case 101 ' VCRM Organization
                        strSQL = "UPDATE tbl_VCRMOrganization SET RecordLockedBy = 0 WHERE OrganizationID = '" & strRecordID & _
                                "' AND RecordLockedBy = " & intResult.ToString
                    Case 102 ' VCRM Contact
                        strSQL = "UPDATE tbl_VCRMContact SET RecordLockedBy = 0 WHERE ContactID = '" & strRecordID & _
                                "' AND RecordLockedBy = " & intResult.ToString
                End Select

                ' Zero affected rows is reported as a permission failure, not as a separate error.
                ' That covers a missing record and, on the own-lock paths, a record not locked by
                ' this user.
                If Not strSQL = "" Then
                    Dim oSqlDatabase As Database = New SqlDatabase(strConnect)
                    intResult = oSqlDatabase.ExecuteNonQuery(CommandType.Text, strSQL)

                    If intResult > 0 Then
                        strResult.Add("Unlock Success!")
                    Else
                        strResult.Add("You do not have permission to unlock this record.")
                    End If
                End If
            Else
                strResult.Add("Permission denied!")
            End If

            Return Ok(strResult)
        End Function
#End Region

#Region "Test Incoming Mail Account"
        ''' <summary>
        ''' Tries to connect and log on to an incoming mail server described entirely by form
        ''' fields. Returns two strings: "Success" or "Failure", then an HTML fragment holding the
        ''' step-by-step log. Only token validity is required; unlike UnlockRecord, the user ID is
        ''' not checked.
        ''' </summary>
        <HttpPost(), ActionName("TestIncomingMailAccount")>
        Function TestIncomingMailAccount(ByVal SecurityToken As String) As IHttpActionResult
            Dim blnResult As Boolean = True
            Dim strResult As New List(Of String)
            Dim blnProceed As Boolean = False

            Dim oSecurityCheck As New SecurityCheck
            oSecurityCheck.ConnectionString = strConnect
            If Not SecurityToken = "" Then    ' Check Security Token
                If oSecurityCheck.CheckSecurityToken(SecurityToken) Then
                    blnProceed = True
                End If
            End If

            If blnProceed Then
                Dim oRequest As HttpRequest = HttpContext.Current.Request
                ' MailInProtocol codes: 1 POP3, 2 IMAP, 3 EWS. Any other value skips every branch,
                ' leaves blnResult True, and reports success with an empty log.
                Dim intMailInProtocol As Integer = oRequest.Form("MailInProtocol")

                Dim strMailServer As String = oRequest.Form("MailServer")
                Dim intMailServerPort As String = oRequest.Form("MailServerPort")
                Dim strMailProfile As String = oRequest.Form("MailProfile")
                Dim strMailPassword As String = oRequest.Form("MailPassword")
                Dim strConPWD As String = strMailPassword
                Dim intMailServerSSL As Integer = oRequest.Form("MailServerSSL")
                Dim intMailAuthMode As Integer = oRequest.Form("MailAuthMode")
                Dim intMailServerTimeout As Integer = oRequest.Form("MailServerTimeout")
                Dim strDebugMsg As String = String.Empty

                ' A timeout of 0 falls back to the global setting. A missing form field converts
                ' to 0 and takes the same path.
                If intMailServerTimeout = 0 Then
                    intMailServerTimeout = oGlobalSettings.MailServerTimeout
                End If

                Try
                    ' Both client objects are created whatever the protocol is, and both are
                    ' disposed together after the Select. Each branch only configures and uses its
                    ' own client.
                    Dim objPop3Mail As New MailBee.Pop3Mail.Pop3
                    Dim objImapMail As New MailBee.ImapMail.Imap
                    Dim service As ExchangeService

                    Select Case intMailInProtocol
                        Case 1 ' POP3
                            strDebugMsg &= ">> Logging on to POP3 Server - " & strMailServer & ", Port " & intMailServerPort.ToString & vbCrLf
                            Try
                                objPop3Mail.Timeout = intMailServerTimeout
                                ' SSL protocol and startup mode are the fixed values 0 and 1 for
                                ' every POP3 test, whatever the form sends.
                                objPop3Mail.SslProtocol = CType(0, MailBee.Security.SecurityProtocol)
                                objPop3Mail.SslMode = CType(1, MailBee.Security.SslStartupMode)
                                objPop3Mail.Connect(strMailServer, intMailServerPort)
                                strDebugMsg &= ">> POP3 server connected successfully" & vbCrLf

                                Dim intAuth As MailBee.AuthenticationMethods = Nothing

                                ' MailAuthMode is mapped to library authentication flags, and the
                                ' mapping is protocol-specific. The same form value can pick a
                                ' different method for IMAP; for example, 2 selects the CRAM-MD5
                                ' entry here but the automatic entry there. Unlisted values pass
                                ' 0.
                                Select Case intMailAuthMode
                                    Case 1  ' USER PASS
                                        intAuth = CType(2, MailBee.AuthenticationMethods)
                                    Case 2  ' CRAM-MD5
                                        intAuth = CType(1, MailBee.AuthenticationMethods)
                                    Case 3  ' APOP
                                        intAuth = CType(64, MailBee.AuthenticationMethods)
                                    Case 4  ' Automatically
                                        intAuth = CType(2047, MailBee.AuthenticationMethods)
                                    Case 8
                                        'SPA/MD5
                                        intAuth = CType(32, MailBee.AuthenticationMethods)
                                    Case Else
                                        intAuth = CType(0, MailBee.AuthenticationMethods)
                                End Select

                                ' Any failure in Connect or Login is caught just below. It marks
                                ' the result failed and logs source and message, so the outer
                                ' handler is not reached.
                                objPop3Mail.Login(strMailProfile, strConPWD, intAuth)
                                intAuth = Nothing
                                strDebugMsg &= ">> POP3 server logged on successfully" & vbCrLf
                            Catch ex As Exception
                                blnResult = False
                                strDebugMsg &= ">> Unable to logon to POP3 server: " & ex.Source & " - " & ex.Message & vbCrLf
                            End Try
                        Case 2 ' IMAP
                            strDebugMsg &= ">> Logging on to IMAP Server - " & strMailServer & ", Port " & intMailServerPort.ToString & vbCrLf
                            Try
                                objImapMail.Timeout = intMailServerTimeout
                                objImapMail.SslProtocol = CType(0, MailBee.Security.SecurityProtocol)
                                objImapMail.SslMode = CType(1, MailBee.Security.SslStartupMode)
                                objImapMail.Connect(strMailServer, intMailServerPort)
                                strDebugMsg &= ">> IMAP server connected successfully" & vbCrLf

                                Dim intAuth As MailBee.AuthenticationMethods = Nothing

                                ' IMAP has its own codes: only 1, 2 and 4. Values 3 and 8, which
                                ' mean something for POP3, fall to 0 here.
                                Select Case intMailAuthMode
                                    Case 1  ' USER PASS
                                        intAuth = CType(1, MailBee.AuthenticationMethods)
                                    Case 2  ' Automatically
                                        intAuth = CType(2047, MailBee.AuthenticationMethods)
                                    Case 4
                                        'SPA/MD5
                                        intAuth = CType(32, MailBee.AuthenticationMethods)
                                    Case Else
                                        intAuth = CType(0, MailBee.AuthenticationMethods)
                                End Select

                                objImapMail.Login(strMailProfile, strConPWD, intAuth)
                                intAuth = Nothing
                                strDebugMsg &= ">> IMAP server logged on successfully" & vbCrLf
                            Catch ex As Exception
                                blnResult = False
                                strDebugMsg &= ">> Unable to logon to IMAP server: " & ex.Source & " - " & ex.Message & vbCrLf
                            End Try
                        Case 3 ' EWS
                            strDebugMsg &= ">> Logging on to EWS Server - " & strMailServer & vbCrLf
                            Dim intEWSExchangeVersion As Integer = oGlobalSettings.EWSExchangeVersion
                            Dim strEWSTimezone As String = oGlobalSettings.EWSTimezone
                            Dim strDomain As String = String.Empty
                            Dim strUsername As String = String.Empty
                            Dim intStartLoc As Integer = 0

                            If Not strMailProfile = "" Then
                                intStartLoc = InStrRev(strMailProfile, "\")
                                If intStartLoc > 0 And intStartLoc <> strMailProfile.Length Then
                                    strUsername = Mid(strMailProfile, intStartLoc + 1, strMailProfile.Length - intStartLoc + 1)
                                    strDomain = Mid(strMailProfile, 1, intStartLoc - 1)
                                Else
                                    strUsername = strMailProfile
                                    strDomain = ""
                                End If
                            End If
                            strDebugMsg &= ">> EWS Server Domain: " & strDomain & vbCrLf
                            strDebugMsg &= ">> EWS Server Username: " & strUsername & vbCrLf
                            Try
                                ' EWSExchangeVersion values 1–5 pick the schema version shown; any
                                ' other value uses Exchange2013. FindSystemTimeZoneById throws for
                                ' an unknown time-zone ID, and this Try reports that as a failed
                                ' logon.
                                Select Case intEWSExchangeVersion
                                    Case 1
                                        service = New ExchangeService(ExchangeVersion.Exchange2007_SP1, _
                                                    TimeZoneInfo.FindSystemTimeZoneById(strEWSTimezone))
                                    Case 2
                                        service = New ExchangeService(ExchangeVersion.Exchange2010, _
                                                    TimeZoneInfo.FindSystemTimeZoneById(strEWSTimezone))
                                    Case 3
                                        service = New ExchangeService(ExchangeVersion.Exchange2010_SP1, _
                                                    TimeZoneInfo.FindSystemTimeZoneById(strEWSTimezone))
                                    Case 4
                                        service = New ExchangeService(ExchangeVersion.Exchange2010_SP2, _
                                                    TimeZoneInfo.FindSystemTimeZoneById(strEWSTimezone))
                                    Case 5
                                        service = New ExchangeService(ExchangeVersion.Exchange2013, _
                                                    TimeZoneInfo.FindSystemTimeZoneById(strEWSTimezone))
                                    Case Else
                                        service = New ExchangeService(ExchangeVersion.Exchange2013, _
                                                    TimeZoneInfo.FindSystemTimeZoneById(strEWSTimezone))
                                End Select
                                service.Credentials = _
                                    New WebCredentials(strUsername, strMailPassword, strDomain)
                                ' The Uri constructor throws for a server value that is not an
                                ' absolute URI, which is also caught as a failure.
                                service.Url = New Uri(strMailServer)
                                ' This callback is set on the process-wide ServicePointManager, so
                                ' it applies to every later HTTPS request in the application. It
                                ' accepts a certificate only when there are no policy errors.
                                ServicePointManager.ServerCertificateValidationCallback = _
                                    Function(sender, certificate, chain, policyErrors) policyErrors = System.Net.Security.SslPolicyErrors.None
                                ' Success in this branch means the service object, credentials and
                                ' URL were set up. No request is sent to the server before this
                                ' line.
                                strDebugMsg &= ">> EWS server logged on successfully" & vbCrLf
                            Catch ex As Exception
                                blnResult = False
                                strDebugMsg &= ">> Unable to logon to EWS server: " & ex.Source & " - " & ex.Message & vbCrLf
                            End Try
                    End Select

                    objPop3Mail.Dispose()
                    objImapMail.Dispose()

                    ' The log's CRLF line ends become <br /> so each step shows on its own line
                    ' inside the returned span.
                    If blnResult Then
                        strResult.Add("Success")
                        strResult.Add("<span class=""heading3b"">Connecting to incoming mail server successfully.<br /></span><span class=""style1"">" & Replace(strDebugMsg, vbCrLf, "<br />") & "</span>")
                    Else
                        strResult.Add("Failure")
                        strResult.Add("<span class=""heading3c"">Connecting to incoming mail server failed.<br /></span><span class=""style1"">" & Replace(strDebugMsg, vbCrLf, "<br />") & "</span>")
                    End If
                Catch ex As Exception
                    ' Reached only for errors outside the per-protocol Try blocks, such as
                    ' creating the mail client objects. The stack trace is included only when
                    ' AppConfiguration.Debug is set.
                    strResult.Add("Failure")
                    If AppConfiguration.Debug Then
                        strResult.Add("<span class=""heading3c"">Connecting to incoming mail server failed.<br /></span><span class=""style1"">" & ex.Source & "<br />" & ex.Message & "<br />" & ex.StackTrace & "</span>")
                    Else
                        strResult.Add("<span class=""heading3c"">Connecting to incoming mail server failed.<br /></span><span class=""style1"">" & ex.Source & "<br />" & ex.Message & "</span>")
                    End If
                End Try
            Else
                strResult.Add("Failure")
                strResult.Add("<span class=""comp1"">Permission Denied!</span>")
            End If
            Return Ok(strResult)
        End Function
#End Region

#Region "Test Outgoing Mail Account"
        ''' <summary>
        ''' Sends a fixed test message through EWS when MailOutProtocol is 2, and through SMTP for
        ''' any other value, using settings from the form. It can attach testing123.txt from the
        ''' site root. Returns the same two-part reply as the incoming test: "Success" or "Failure",
        ''' then an HTML log.
        ''' </summary>
        <HttpPost(), ActionName("TestOutgoingMailAccount")>
        Function TestOutgoingMailAccount(ByVal SecurityToken As String) As IHttpActionResult
            Dim intResult As Object
            Dim blnResult As Boolean = True
            Dim strResult As New List(Of String)
            Dim blnProceed As Boolean = False

            Dim oSecurityCheck As New SecurityCheck
            oSecurityCheck.ConnectionString = strConnect
            If Not SecurityToken = "" Then    ' Check Security Token
                If oSecurityCheck.CheckSecurityToken(SecurityToken) Then
                    blnProceed = True
                End If
            End If

            If blnProceed Then
                Dim oRequest As HttpRequest = HttpContext.Current.Request

                Dim intMailOutProtocol As Integer = oRequest.Form("MailOutProtocol")
                Dim strRecipientEmail As String = oRequest.Form("RecipientEmail")

                Dim strSMTPServer As String = oRequest.Form("SMTPServer")
                Dim intMailServerPort As Integer = oRequest.Form("SMTPServerPort")
                Dim strSMTPUsername As String = oRequest.Form("SMTPUsername")
                Dim strConPWD As String = oRequest.Form("SMTPPassword")
                Dim intSMTPAuthMode As Integer = oRequest.Form("SMTPAuthMode")
                Dim intSMTPSSLTLS As Integer = oRequest.Form("SMTPSSLTLS")
                ' Both flags arrive as strings, and only the value 1 turns them on.
                Dim blnStartTLS As Boolean = (CInt(oRequest.Form("SMTPStartTLS")) = 1)
                Dim strQueueEmail As String = oRequest.Form("QueueEmail")
                Dim blnAddAttachment As Boolean = (CInt(oRequest.Form("AddAttachment")) = 1)
                Dim strDebugMsg As String = String.Empty

                Try
                    Dim service As ExchangeService

                    If intMailOutProtocol = 2 Then ' EWS
                        strDebugMsg &= ">> Send 'Test Email' using EWS Protocal" & vbCrLf
                        Try
                            strDebugMsg &= ">> Logging on to EWS Server " & strSMTPServer & vbCrLf
                            Dim strDomain As String = String.Empty
                            Dim strUsername As String = String.Empty
                            Dim intStartLoc As Integer = 0
                            Select Case strSMTPUsername
                                Case Is <> ""
                                    intStartLoc = InStrRev(strSMTPUsername, "\")
                                    If intStartLoc > 0 And intStartLoc <> strSMTPUsername.Length Then
                                        strUsername = Mid(strSMTPUsername, intStartLoc + 1, strSMTPUsername.Length - intStartLoc + 1)
                                        strDomain = Mid(strSMTPUsername, 1, intStartLoc - 1)
                                    Else
                                        strUsername = strSMTPUsername
                                        strDomain = ""
                                    End If
                            End Select
                            strDebugMsg &= ">> EWS Server Domain: " & strDomain & vbCrLf
                            strDebugMsg &= ">> EWS Server Username: " & strUsername & vbCrLf
                            Dim intEWSExchangeVersion As Integer = oGlobalSettings.EWSExchangeVersion
                            Dim strEWSTimezone As String = oGlobalSettings.EWSTimezone
                            Select Case intEWSExchangeVersion
                                Case 1
                                    service = New ExchangeService(ExchangeVersion.Exchange2007_SP1, _
                                                TimeZoneInfo.FindSystemTimeZoneById(strEWSTimezone))
                                Case 2
                                    service = New ExchangeService(ExchangeVersion.Exchange2010, _
                                                TimeZoneInfo.FindSystemTimeZoneById(strEWSTimezone))
                                Case 3
                                    service = New ExchangeService(ExchangeVersion.Exchange2010_SP1, _
                                                TimeZoneInfo.FindSystemTimeZoneById(strEWSTimezone))
                                Case 4
                                    service = New ExchangeService(ExchangeVersion.Exchange2010_SP2, _
                                                TimeZoneInfo.FindSystemTimeZoneById(strEWSTimezone))
                                Case 5
                                    service = New ExchangeService(ExchangeVersion.Exchange2013, _
                                                TimeZoneInfo.FindSystemTimeZoneById(strEWSTimezone))
                                Case Else
                                    service = New ExchangeService(ExchangeVersion.Exchange2013, _
                                                TimeZoneInfo.FindSystemTimeZoneById(strEWSTimezone))
                            End Select
                            service.Credentials = _
                                New WebCredentials(strUsername, strConPWD, strDomain)
                            service.Url = New Uri(strSMTPServer)

                            ServicePointManager.ServerCertificateValidationCallback = _
                                Function(sender, certificate, chain, policyErrors) policyErrors = System.Net.Security.SslPolicyErrors.None

                            ' The message is bound to the service, so Send posts it through the
                            ' configured EWS endpoint. The queue address is the sender and the
                            ' form's recipient is the only To address.
                            Dim msg As New EmailMessage(service)

                            msg.Subject = "obnoTia Email Test"
                            msg.Body = "<p><font size=2 face=Arial>This is only a test email to verify obnoTia is working...</font></p>"
                            msg.Body.BodyType = BodyType.HTML
                            msg.From = New EmailAddress(strQueueEmail)
                            msg.ToRecipients.Add(strRecipientEmail)
                            strDebugMsg &= ">> From: " & strQueueEmail & vbCrLf
                            strDebugMsg &= ">> To: " & If(strRecipientEmail <> "", strRecipientEmail, strQueueEmail) & vbCrLf

                            strDebugMsg &= ">> Subject: obnoTia Email Test" & vbCrLf

                            ' A missing attachment file is only logged; it does not fail the test.
                            If blnAddAttachment Then
                                If System.IO.File.Exists(HttpContext.Current.Server.MapPath("~/testing123.txt")) Then
                                    strDebugMsg &= ">> Attachment: " & HttpContext.Current.Server.MapPath("~/testing123.txt") & vbCrLf
                                    msg.Attachments.AddFileAttachment(HttpContext.Current.Server.MapPath("~/testing123.txt"))
                                Else
                                    strDebugMsg &= ">> Attachment '" & HttpContext.Current.Server.MapPath("~/testing123.txt") & "' do not exist" & vbCrLf
                                End If
                            End If

                            msg.Send()

                            strDebugMsg &= ">> Email sent successfully!" & vbCrLf
                            blnResult = True
                        Catch ex As Exception
                            blnResult = False
                            ' Unlike the SMTP path, the EWS failure log always includes the stack
                            ' trace, whatever the debug setting.
                            strDebugMsg = strDebugMsg & intResult & vbCrLf & _
                                "Error sending email via EWS" & vbCrLf & _
                                "Source: " & ex.Source & vbCrLf & _
                                "Message: " & ex.Message & vbCrLf & _
                                "Stack Trace: " & ex.StackTrace
                        End Try
                    Else    ' SMTP
                        strDebugMsg &= ">> Send 'Test Email' using SMTP" & vbCrLf
                        Dim objSMTP As MailBee.SmtpMail.Smtp = Nothing
                        Try
                            ' The server entry carries the address and credentials. Port and SSL
                            ' are set on this entry, and Connect, Hello and Login below all act on
                            ' it.
                            objSMTP = New MailBee.SmtpMail.Smtp
                            Dim objSmtpServer As MailBee.SmtpMail.SmtpServer = _
                                    objSMTP.SmtpServers.Add(strSMTPServer, strSMTPUsername, strConPWD)

                            objSmtpServer.Port = intMailServerPort
                            ' SSL is set in three steps, and each may override the last. First the
                            ' startup mode: 0 for SSLTLS 3 and above, else 1. Then protocol flags
                            ' for SSLTLS 3, 4 and 5, else 0. Finally mode 2 when SSLTLS is above 0
                            ' and StartTLS was requested. Example: SSLTLS 4 with StartTLS ends as
                            ' mode 2 and protocol 48; SSLTLS 0 with StartTLS stays mode 1 and
                            ' protocol 0.
                            If intSMTPSSLTLS >= 3 Then
                                objSmtpServer.SslMode = CType(0, MailBee.Security.SslStartupMode)
                            Else
                                objSmtpServer.SslMode = CType(1, MailBee.Security.SslStartupMode)
                            End If

                            Select Case intSMTPSSLTLS
                                Case 3
                                    objSmtpServer.SslProtocol = CType(12, MailBee.Security.SecurityProtocol)
                                Case 4
                                    objSmtpServer.SslProtocol = CType(48, MailBee.Security.SecurityProtocol)
                                Case 5
                                    objSmtpServer.SslProtocol = CType(192, MailBee.Security.SecurityProtocol)
                                Case Else
                                    objSmtpServer.SslProtocol = CType(0, MailBee.Security.SecurityProtocol)
                            End Select

                            If intSMTPSSLTLS > 0 Then
                                ' Use SSL/TLS
                                If blnStartTLS Then
                                    objSmtpServer.SslMode = CType(2, MailBee.Security.SslStartupMode)
                                End If
                            End If

                            strDebugMsg &= ">> Connecting to SMTP Server - " & strSMTPServer & ", Port " & intMailServerPort & vbCrLf
                            ' Connect, Hello and Login must run in this order before sending. A
                            ' failure in any of them is caught below, and the log shows how far
                            ' the test got.
                            objSMTP.Connect()
                            objSMTP.Hello()
                            strDebugMsg &= ">> SMTP server connected successfully." & vbCrLf

                            objSMTP.Login()
                            strDebugMsg &= ">> Logged on successfully." & vbCrLf

                            strDebugMsg &= ">> From: " & strQueueEmail & vbCrLf
                            strDebugMsg &= ">> To: " & strRecipientEmail & vbCrLf
                            strDebugMsg &= ">> Subject: obnoTia Email Test" & vbCrLf

                            objSMTP.From.Email = strQueueEmail
                            objSMTP.To.Add(strRecipientEmail)

                            objSMTP.Subject = "obnoTia Email Test"
                            objSMTP.BodyHtmlText = "<p><font size=2 face=Arial>This is only a test email to verify obnoTia is working...</font></p>"

                            If blnAddAttachment Then
                                strDebugMsg &= ">> Adding attachment to email" & vbCrLf
                                If File.Exists(HttpContext.Current.Server.MapPath("~/testing123.txt")) Then
                                    strDebugMsg &= ">> Attachment: " & HttpContext.Current.Server.MapPath("~/testing123.txt") & vbCrLf
                                    objSMTP.AddAttachment(HttpContext.Current.Server.MapPath("~/testing123.txt"))
                                Else
                                    strDebugMsg &= ">> Attachment '" & HttpContext.Current.Server.MapPath("~/testing123.txt") & "' do not exist" & vbCrLf
                                End If
                            End If

                            ' Send's return value becomes blnResult, which decides between Success
                            ' and Failure below.
                            blnResult = objSMTP.Send
                            strDebugMsg &= ">> 'Test Email' sent Successfully." & vbCrLf
                            objSMTP.Disconnect()
                            objSMTP.Dispose()
                            objSMTP = Nothing
                            objSmtpServer = Nothing
                            strDebugMsg &= ">> Disconnect from SMTP server." & vbCrLf
                        Catch ex As Exception
                            blnResult = False
                            strDebugMsg &= ">> Unable to logon to SMTP server: " & ex.Source & " - " & ex.Message & vbCrLf
                            ' objSMTP is still Nothing if its constructor threw, hence the check
                            ' before Dispose.
                            If objSMTP IsNot Nothing Then
                                objSMTP.Dispose()
                            End If
                        End Try
                    End If

                    If blnResult Then
                        strResult.Add("Success")
                        strResult.Add("<span class=""heading3b"">Connecting to outgoing mail server successfully.<br /></span><span class=""style1"">" & Replace(strDebugMsg, vbCrLf, "<br />") & "</span>")
                    Else
                        strResult.Add("Failure")
                        strResult.Add("<span class=""heading3c"">Connecting to outgoing mail server failed.<br /></span><span class=""style1"">" & Replace(strDebugMsg, vbCrLf, "<br />") & "</span>")
                    End If
                Catch ex As Exception
                    strResult.Add("Failure")
                    If AppConfiguration.Debug Then
                        strResult.Add("<span class=""heading3c"">Connecting to outgoing mail server failed.<br /></span><span class=""style1"">" & ex.Source & "<br />" & ex.Message & "<br />" & ex.StackTrace & "</span>")
                    Else
                        strResult.Add("<span class=""heading3c"">Connecting to outgoing mail server failed.<br /></span><span class=""style1"">" & ex.Source & "<br />" & ex.Message & "</span>")
                    End If
                End Try
            Else
                strResult.Add("Failure")
                strResult.Add("<span class=""comp1"">Permission Denied!</span>")
            End If
            Return Ok(strResult)
        End Function

#End Region

#Region "Read PDF To Text"
        ''' <summary>
        ''' Finds one stored attachment by record type, ActionCount and SeqNum, and converts its PDF
        ''' bytes to text with EvoPdf. The text is returned as one HTML fragment headed by the
        ''' encoded file name. Record types 1, 2, 4 and 8 map to their audit-attachment tables. Type
        ''' 3 and any other value build no query, so the list is empty, as it also is when no row or
        ''' a null FileObject is found.
        ''' </summary>
        <HttpGet(), ActionName("ReadPDFToText")>
        Function ReadPDFToText(ByVal SecurityToken As String, ByVal RecordTypeID As Integer, _
                       ByVal ActionCount As Integer, ByVal SeqNum As Integer) As IHttpActionResult

            Dim Layout, MarkPageBreaks As Object
            Dim strResult As New List(Of String)
            Dim blnProceed As Boolean = False
            Dim strSQL As String = String.Empty

            If Not SecurityToken = "" Then    ' Check Security Token
                Dim oSecurityCheck As New SecurityCheck
                oSecurityCheck.ConnectionString = strConnect
                If oSecurityCheck.CheckSecurityToken(SecurityToken) Then
                    ' A token counts only if it resolves to a positive user ID. The SecurityCheck
                    ' object is not needed after this point.
                    If oSecurityCheck.UserID > 0 Then
                        blnProceed = True
                    End If
                End If
                ' Clear Class
                oSecurityCheck = Nothing
            End If

            If blnProceed Then
                Select Case RecordTypeID
                    Case 1  ' Call
                        ' All three parameters are typed Integer, so only numbers reach this SQL
                        ' text.
                        strSQL = "SELECT Filename, FileObject FROM tbl_CallAuditAttach WHERE ActionCount = " & ActionCount.ToString & _
                            " AND SeqNum = " & SeqNum.ToString
                    Case 2  ' Action
                        strSQL = "SELECT Filename, FileObject FROM tbl_ActionAuditAttach WHERE ActionCount = " & ActionCount.ToString & _
                            " AND SeqNum = " & SeqNum.ToString
                    Case 4  ' Problem
                        strSQL = "SELECT Filename, FileObject FROM tbl_ProblemAuditAttach WHERE ActionCount = " & ActionCount.ToString & _
                            " AND SeqNum = " & SeqNum.ToString
                    Case 8  ' Change Request
                        strSQL = "SELECT Filename, FileObject FROM tbl_ChangeRequestAuditAttach WHERE ActionCount = " & ActionCount.ToString & _
                            " AND SeqNum = " & SeqNum.ToString
                    Case 3  ' Knowledge Base
                End Select
                If Not strSQL = "" Then
                    Dim objSqlDatabase As Database = New SqlDatabase(strConnect)
                    Dim dr As SqlDataReader = objSqlDatabase.ExecuteReader(CommandType.Text, strSQL)
                    Try
                        ' Only the first row is read, even if several match.
                        If dr.Read Then
                            If Not IsDBNull(dr("FileObject")) Then
                                Dim pdfDoc As EvoPdf.PdfToText.PdfToTextConverter = New EvoPdf.PdfToText.PdfToTextConverter()
                                pdfDoc.LicenseKey = "YOUR_EVOPDF_LICENSE_KEY"
                                pdfDoc.Layout = CType(Layout, EvoPdf.PdfToText.TextLayout)
                                pdfDoc.MarkPageBreaks = MarkPageBreaks

                                Dim intFileSize As Integer = 0
                                Dim FileData() As Byte
                                ' GetBytes with a Nothing buffer returns the column's total byte
                                ' length. The array is sized to that length and filled by a second
                                ' call starting at offset 0. Column 1 is FileObject, the second
                                ' selected column. A zero-length value gives an empty array, since
                                ' the ReDim bound is -1.
                                intFileSize = dr.GetBytes(1, 0, Nothing, 0, 0)
                                ReDim FileData(intFileSize - 1)
                                dr.GetBytes(1, 0, FileData, 0, intFileSize)

                                Dim strTextContent As String = String.Empty
                                ' The text is HTML-encoded before the line breaks are added, so
                                ' the <br /> tags survive while any markup in the PDF text
                                ' displays literally. CR and LF are replaced separately, so a CRLF
                                ' pair becomes two breaks.
                                strTextContent = HttpUtility.HtmlEncode(pdfDoc.ConvertToText(FileData))
                                strTextContent = Replace(strTextContent, vbCr, "<br />")
                                strTextContent = Replace(strTextContent, vbLf, "<br />")

                                strResult.Add("<p class=""heading3"">" & HttpUtility.HtmlEncode(CStr(dr("Filename"))) & "</p>" & _
                                "<span class=""style1""><br /><br />" & strTextContent & "<br /></span>")
                            End If
                        End If
                    Finally
                        ' Finally closes the reader even when conversion throws; the exception
                        ' still propagates to the caller.
                        dr.Close()
                    End Try
                End If
            Else
                strResult.Add("Permission denied!")
            End If

            Return Ok(strResult)
        End Function
#End Region

#Region "Password Reset"
        ''' <summary>
        ''' First reset step, needing no token. It looks up the single user with the posted
        ''' EmailAddress, stores a fresh reset code on that user, fills the password-reset template,
        ''' and records the message through the action audit log. Returns one string: "OK" or a
        ''' message for the user.
        ''' </summary>
        <HttpPost(), ActionName("EmailPasswordReset")>
        Function EmailPasswordReset() As IHttpActionResult
            Dim strResult As New List(Of String)
            Dim oUtils1 As New utils1
            Dim strError As String = String.Empty

            Dim intUserID As Integer = -1
            Dim strFirstname As String = String.Empty
            Dim strLastname As String = String.Empty
            Dim strUsername As String = String.Empty

            Dim strURL As String = Trim(oGlobalSettings.belroLorURL)

            ' Drops one trailing slash from the configured base URL so the reset link gets no
            ' double slash when "/Account/PasswordReset/" is appended.
            If Mid(strURL, Len(strURL), 1) = "/" Then
                strURL = Left(strURL, Len(strURL) - 1)
            End If

            Dim strEmail As String = HttpContext.Current.Request("EmailAddress")

            If Not strEmail = "" Then
                Dim strSQL As String = String.Empty
                strSQL = "SELECT UserID, FirstName, LastName, Email, Username FROM tbl_Users WHERE Email = @Email"
                Dim objSqlDatabase As Database = New SqlDatabase(strConnect)
                Dim oCommand As DbCommand = objSqlDatabase.GetSqlStringCommand(strSQL)
                objSqlDatabase.AddInParameter(oCommand, "@Email", DbType.String, strEmail)
                Dim ds As New DataSet
                ds = objSqlDatabase.ExecuteDataSet(oCommand)

                ' Zero matches and several matches produce the same message, so the reply does not
                ' reveal which case occurred.
                If ds.Tables(0).Rows.Count > 1 Or ds.Tables(0).Rows.Count = 0 Then
                    strError = "Unable to determine your account information." & _
                        "<br />Please contact your System Adminstrator."
                ElseIf ds.Tables(0).Rows.Count = 1 Then
                    strError = ""
                    intUserID = ds.Tables(0).Rows(0)("UserID")

                    If Not IsDBNull(ds.Tables(0).Rows(0)("FirstName")) Then
                        strFirstname = ds.Tables(0).Rows(0)("FirstName")
                    Else
                        strFirstname = ""
                    End If

                    If Not IsDBNull(ds.Tables(0).Rows(0)("LastName")) Then
                        strLastname = ds.Tables(0).Rows(0)("LastName")
                    Else
                        strLastname = ""
                    End If

                    If Not IsDBNull(ds.Tables(0).Rows(0)("Username")) Then
                        strUsername = ds.Tables(0).Rows(0)("Username")
                    Else
                        strUsername = ""
                    End If

                    ' With UNPWDEncryption 1, stored usernames are decrypted before going into the
                    ' email. Setting 2 leaves them exactly as stored.
                    If oGlobalSettings.UNPWDEncryption = 1 And Not strUsername = "" Then
                        strUsername = oUtils1.DecryptString(strUsername, "")
                    End If
                End If

                ds.Dispose()

                If intUserID > 0 Then
                    Dim oCallUpdateTemplateDetails As New CallUpdateTemplateDetails
                    oCallUpdateTemplateDetails.ConnectionString = oGlobalSettings.ConnectionString
                    oCallUpdateTemplateDetails.TemplateID = oGlobalSettings.PasswordResetTemplateID
                    If oCallUpdateTemplateDetails.GetCallUpdateTemplateDetails Then
                        Dim strSubject As String = oCallUpdateTemplateDetails.Subject
                        Dim strMsgBody As String = oCallUpdateTemplateDetails.Body
                        ' A new GUID without hyphens, lowercased: a 32-character hex code used
                        ' both as the link suffix and as the stored AccountResetCode. Each request
                        ' overwrites any earlier code, so only the latest link matches in
                        ' UpdateNewPassword.
                        Dim strAccountResetCode As String = Replace(Guid.NewGuid.ToString, "-", "").ToLower

                        ' Placeholders are replaced by exact, case-sensitive match. Placeholders
                        ' not listed here stay in the text unchanged.
                        strMsgBody = Replace(strMsgBody, "[ACCOUNT_USERNAME]", strUsername)
                        strMsgBody = Replace(strMsgBody, "[ACCOUNT_USERFIRSTNAME]", strFirstname)
                        strMsgBody = Replace(strMsgBody, "[ACCOUNT_USERLASTNAME]", strLastname)
                        strMsgBody = Replace(strMsgBody, "[ACCOUNT_USEREMAIL]", strEmail)
                        strMsgBody = Replace(strMsgBody, "[ACCOUNT_RESETURL]", strURL & "/Account/PasswordReset/" & strAccountResetCode)

                        strSQL = "UPDATE tbl_Users SET AccountResetCode = N'" & strAccountResetCode & "' WHERE UserID = " & intUserID.ToString

                        ' The message is passed on only if the code was stored. It goes to
                        ' Update_AuditLog with the system admin address as sender and the user's
                        ' email as recipient; this method itself sends no mail. The other
                        ' arguments, including column number -55, are passed through as they
                        ' stand.
                        If objSqlDatabase.ExecuteNonQuery(CommandType.Text, strSQL) > 0 Then
                            Dim intColNum As Integer = -55
                            Dim oActionDetails As New ActionDetails
                            oActionDetails.ConnectionString = oGlobalSettings.ConnectionString
                            oActionDetails.Update_AuditLog(-1, 0, oGlobalSettings.SiteID, intColNum, 1, "Password Reset Notification Sent", _
                                               oGlobalSettings.SysAdminEmail, strEmail, "", "", strSubject, _
                                               strMsgBody, Now(), 0, 0, 1, 1, "")
                            strError = "OK"
                        Else
                            strError = "Unable to send email..."
                        End If
                    Else
                        strError = "Cannot locate password reset instruction email."
                    End If
                End If
            Else
                strError = "You must provide the Email Address."
            End If

            strResult.Add(strError)

            Return Ok(strResult)
        End Function

        ''' <summary>
        ''' Second reset step. It accepts the new password only when Username, UserEmail, ResetCode
        ''' and UserID together match one user row. It then stores the password, clears the reset
        ''' code, and removes the user's lockout rows. Every mismatch or missing input returns the
        ''' same "Invalid Acccount".
        ''' </summary>
        <HttpPost(), ActionName("UpdateNewPassword")>
        Function UpdateNewPassword() As IHttpActionResult
            Dim strResult As New List(Of String)
            Dim oUtils1 As New utils1
            Dim strError As String = String.Empty
            Dim oRequest As System.Web.HttpRequest = HttpContext.Current.Request

            Dim intUserID As Integer = -1
            Dim strUsername As String = oRequest("Username")
            Dim strEmail As String = oRequest("UserEmail")
            Dim strPassword As String = oRequest("Password")
            Dim strAccountResetCode As String = oRequest("ResetCode")
            Dim strSQL As String = String.Empty

            ' UserID must be numeric and the email non-empty before any database work begins.
            If IsNumeric(oRequest("UserID")) And Not strEmail = "" Then
                intUserID = oRequest("UserID")

                ' An 8-character per-user code: characters 8–15 of an uppercased, hyphen-free
                ' GUID. It is saved as UserCode alongside the new password and serves as the
                ' encryption key when UNPWDEncryption is 1 or 2; otherwise the password is stored
                ' as entered.
                Dim strUserCode As String = Mid(Replace(Guid.NewGuid.ToString.ToUpper, "-", ""), 8, 8)

                If oGlobalSettings.UNPWDEncryption = 1 Or oGlobalSettings.UNPWDEncryption = 2 Then
                    strPassword = oUtils1.EncryptString(strPassword, strUserCode)
                End If

                ' After a successful reset the stored code is NULL, and NULL never equals a
                ' parameter in SQL, so the same link cannot be used a second time.
                strSQL = "SELECT Username FROM tbl_Users " & _
                            " WHERE Username = @Username AND Email = @Email AND " & _
                            "AccountResetCode = @ResetCode AND UserID = " & intUserID.ToString
                Dim oSqlDatabase As Database = New SqlDatabase(strConnect)
                Dim oCommand As DbCommand = oSqlDatabase.GetSqlStringCommand(strSQL)
                oSqlDatabase.AddInParameter(oCommand, "@Username", DbType.String, strUsername)
                oSqlDatabase.AddInParameter(oCommand, "@Email", DbType.String, strEmail)
                oSqlDatabase.AddInParameter(oCommand, "@ResetCode", DbType.String, strAccountResetCode)
                Dim dr As SqlDataReader = oSqlDatabase.ExecuteReader(oCommand)
                Dim blnChkResult As Boolean = False
                If dr.Read Then
                    blnChkResult = True
                End If
                ' Only whether a row exists matters here. The reader is closed before the updates
                ' below reuse the database.
                dr.Close()

                If blnChkResult Then
                    ' The update is keyed on email and user ID only, because the username and
                    ' reset code were already verified by the SELECT above.
                    strSQL = "UPDATE tbl_Users SET UserCode = N'" & strUserCode & "', Password = @Password, " & _
                            "AccountResetCode = NULL " & _
                            "WHERE Email = @Email AND UserID = " & intUserID.ToString
                    oCommand = oSqlDatabase.GetSqlStringCommand(strSQL)
                    oSqlDatabase.AddInParameter(oCommand, "@Password", DbType.String, strPassword)
                    oSqlDatabase.AddInParameter(oCommand, "@Email", DbType.String, strEmail)
                    oSqlDatabase.ExecuteNonQuery(oCommand)

                    ' Deletes every lockout row for this user once the new password has been
                    ' stored.
                    strSQL = "DELETE FROM tbl_UserLockout WHERE UserID = " & intUserID.ToString
                    oSqlDatabase.ExecuteNonQuery(CommandType.Text, strSQL)

                    strError = "OK"
                Else
                    strError = "Invalid Acccount"
                End If
            Else
                strError = "Invalid Acccount"
            End If
            strResult.Add(strError)
            Return Ok(strResult)
        End Function
#End Region

    End Class
End Namespace
