' Creates a new call record from email fields (sender, recipients, subject, body) or from an
' already filled call object, inserts it, and writes an audit entry describing it. Log_NewCall
' looks up the call type title and queue name in the cached data sets and can add contact and
' company details found by the sender's address or domain. It then fills the CallDetails object
' and has it insert itself through SetCallDetails. Only a successful insert leads to an HTML audit
' body being sent to oActionDetails.Update_AuditLog, whose result is returned; a failed insert
' returns -99. Lookup queries, connection strings, global settings and the debug log path are
' class-level state shared with the rest of the service.
Imports System
Imports System.Data.sqlclient
Imports System.Net.Mail

Imports Microsoft
Imports Microsoft.SqlServer
Imports Microsoft.SqlServer.DataAccessLayer
'Imports Microsoft.SqlServer.Server
Imports Microsoft.Practices.EnterpriseLibrary
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Common

Imports System.ServiceProcess
Imports System.Net
Imports System.Xml
Imports System.Data.SqlTypes

Imports AlreRen.belroLor
Imports AlreRen.belroLor.Library

Partial Public Class dalvaRia
    Inherits System.ServiceProcess.ServiceBase

#Region "Log_NewCall"
    ''' <summary>
    ''' oNewCallDetails is dereferenced on both paths, so callers must pass an instance. When
    ''' blnLogByObject is False, almost every field is overwritten from the parameters. When True,
    ''' the object is taken as already filled, and only timestamps, replication mask, lock and
    ''' closure flags are changed.
    ''' </summary>
    Public Function Log_NewCall(ByVal intCallID As Integer, ByVal intCallPID As Integer, ByVal intSiteID As Integer, ByVal intQueueID As Integer, ByVal intSkillGroupID As Integer, ByVal intUserID As Integer, ByVal intKey1 As Integer, ByVal intKey2 As Integer, ByVal intKey3 As Integer, ByVal intCallTypeID As Integer, ByVal intPriorityID As Integer, ByVal datDueDate As Date, ByVal strFrom As String, ByVal strTo As String, ByVal strCc As String, ByVal strBcc As String, ByVal strSubject As String, ByVal strBody As String, ByVal strFirstName As String, ByVal strLastName As String, ByVal blnOpenConfirmation As Boolean, ByVal intReceivedBy As Integer, ByVal blnLogByObject As Boolean, ByVal oNewCallDetails As AlreRen.belroLor.Library.CallDetails) As Integer

        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Logging a new call with BelroLor")

        Dim intRowCT As Integer
        ' Holds the method's result: the value returned by Update_AuditLog after a successful
        ' insert, or -99 when the insert fails.
        Dim intAuditCT As Integer = 0

        ' Replication mask stored on the call; it is computed later from the site ID on both
        ' paths.
        Dim intSysReplication As Integer
        intSysReplication = 0
        Dim oContactLookup As ContactLookup

        Dim intInStrPos As Integer

        Dim strDomain As String
        Dim strCallTypeTitle As String
        Dim strQueueName As String

        Dim strAuditBody As String
        Dim strEstSolDate As String

        intAuditCT = 0
        strAuditBody = String.Empty
        strCallTypeTitle = String.Empty
        strQueueName = String.Empty

        oContactLookup = New ContactLookup
        intRowCT = 0

        oContactLookup.ConnectionString = strContactLookupDSN
        oContactLookup.ContactLookupQuery = strContactLookupQuery
        oContactLookup.DomainLookupQuery = strDomainLookupQuery

        oContactLookup.ContactLookupQuery = Replace(oContactLookup.ContactLookupQuery, "[EMAIL]", Replace(strFrom, "'", "''"), , , CompareMethod.Text)

        strDomain = ""

        intInStrPos = 0
        intInStrPos = InStr(strFrom, "@", CompareMethod.Text)
        If Not (intInStrPos = 0) Then
            strDomain = Mid(strFrom, intInStrPos, Len(strFrom) - intInStrPos + 1).Trim()
        End If

        If Not (strDomain = "") Then
            oContactLookup.DomainLookupQuery = Replace(oContactLookup.DomainLookupQuery, "[DOMAIN]", Replace(strDomain, "'", "''"), , , CompareMethod.Text)
        Else
            ' An empty domain query is the signal, checked later, to skip the domain lookup
            ' entirely.
            oContactLookup.DomainLookupQuery = ""
        End If

        ' A call type of 0 means none was supplied, so the configured email default is used; on
        ' the object path this is replaced again just below.
        If intCallTypeID = 0 Then
            intCallTypeID = oGlobalSettings.DefaultCallTypeForEmail
        End If

        ' Call type and queue are taken from the object here, before the title and queue name
        ' lookups, so the audit text matches the values actually stored.
        If blnLogByObject Then
            ' If we are logging from the object, we need to get certain items from the oNewCallDetails.
            intCallTypeID = oNewCallDetails.CallTypeID
            intQueueID = oNewCallDetails.QueueID

        End If

        strCallTypeTitle = ""
        ' Linear scan for the first row whose CallTypeID matches. The title stays empty when no
        ' row matches or the title column is DBNull.
        For intRowCT = 0 To objCTDataSet.Tables("CallType").Rows.Count - 1
            If objCTDataSet.Tables("CallType").Rows(intRowCT)("CallTypeID") = intCallTypeID Then
                If IsDBNull(objCTDataSet.Tables("CallType").Rows(intRowCT)("CallTypeTitle")) Then
                    'do nothing
                Else
                    strCallTypeTitle = objCTDataSet.Tables("CallType").Rows(intRowCT)("CallTypeTitle")
                End If
                Exit For
            End If
        Next intRowCT

        strQueueName = ""
        ' Same first-match scan over the first table of the queue data set. An unknown queue ID or
        ' a null name leaves strQueueName empty in the audit text.
        For intRowCT = 0 To objQDataSet.Tables(0).Rows.Count - 1
            If objQDataSet.Tables(0).Rows(intRowCT)("QueueID") = intQueueID Then
                If IsDBNull(objQDataSet.Tables(0).Rows(intRowCT)("QueueName")) Then
                    'do nothing
                Else
                    strQueueName = objQDataSet.Tables(0).Rows(intRowCT)("QueueName")
                End If

                Exit For
            End If
        Next intRowCT

        ' Contact lookup, truncation and field defaults apply only to email-driven calls; the
        ' object path keeps whatever the caller put in the object.
        If Not (blnLogByObject) Then

            ' Subject is cut to 250 characters before it becomes the Problem field and is passed
            ' to the audit log.
            If strSubject.Length > 250 Then
                strSubject = Mid(strSubject, 1, 250)
            End If

            ' The caller's names are preloaded so they survive when the lookup is disabled or
            ' finds nothing. A successful lookup may replace them.
            oContactLookup.CField2 = strFirstName
            oContactLookup.CField3 = strLastName

            If blnContactLookup Then

                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Contact Lookup Enabled")
                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Contact Lookup Query: " & oContactLookup.ContactLookupQuery)

                ' Contact details are applied only when the lookup succeeds and returns exactly
                ' one record. Each text field is then cut to its limit: company 250, names and
                ' phone 100, the remaining fields 200.
                If oContactLookup.LookupContact() And oContactLookup.NumRecords = 1 Then

                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Contact Detected")

                    If oContactLookup.CField1.Length > 250 Then
                        oContactLookup.CField1 = Mid(oContactLookup.CField1, 1, 250)
                    End If
                    If oContactLookup.CField2.Length > 100 Then
                        oContactLookup.CField2 = Mid(oContactLookup.CField2, 1, 100)
                    End If
                    If oContactLookup.CField3.Length > 100 Then
                        oContactLookup.CField3 = Mid(oContactLookup.CField3, 1, 100)
                    End If
                    If oContactLookup.CField4.Length > 100 Then
                        oContactLookup.CField4 = Mid(oContactLookup.CField4, 1, 100)
                    End If
                    If oContactLookup.CField5.Length > 200 Then
                        oContactLookup.CField5 = Mid(oContactLookup.CField5, 1, 200)
                    End If
                    If oContactLookup.CField6.Length > 200 Then
                        oContactLookup.CField6 = Mid(oContactLookup.CField6, 1, 200)
                    End If
                    If oContactLookup.CField7.Length > 200 Then
                        oContactLookup.CField7 = Mid(oContactLookup.CField7, 1, 200)
                    End If
                    If oContactLookup.CField8.Length > 200 Then
                        oContactLookup.CField8 = Mid(oContactLookup.CField8, 1, 200)
                    End If
                    If oContactLookup.CField9.Length > 200 Then
                        oContactLookup.CField9 = Mid(oContactLookup.CField9, 1, 200)
                    End If

                    ' The GUID fields are blanked rather than truncated when longer than 100
                    ' characters, since a shortened identifier would not match anything.
                    If oContactLookup.CompanyIDGUID.Length > 100 Then
                        oContactLookup.CompanyIDGUID = ""
                    End If

                    If oContactLookup.ContactIDGUID.Length > 100 Then
                        oContactLookup.ContactIDGUID = ""
                    End If
                Else
                    ' An ambiguous match discards every looked-up value, keeping only the names
                    ' given by the caller.
                    If oContactLookup.NumRecords > 1 Then

                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Contact Lookup Returned Multiple Records - Contact Details Will Not Be Applied")
                        oContactLookup.CField1 = ""
                        oContactLookup.CField2 = strFirstName
                        oContactLookup.CField3 = strLastName
                        oContactLookup.CField4 = ""
                        oContactLookup.CField5 = ""
                        oContactLookup.CField6 = ""
                        oContactLookup.CField7 = ""
                        oContactLookup.CField8 = ""
                        oContactLookup.CField9 = ""
                        oContactLookup.CompanyIDGUID = ""
                        oContactLookup.ContactIDGUID = ""

                    Else
                        ' A failed lookup with a single or zero result changes no fields here;
                        ' only the reason, if ContactLookup reported one, is logged.
                        If Not (oContactLookup.ErrorMsg = "") Then

                            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed To Find Contact: " & oContactLookup.ErrorMsg)

                        Else

                            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed To Find Contact.")

                        End If

                    End If

                    ' The domain lookup runs whenever the contact lookup did not give exactly one
                    ' record, and only if the sender address had an "@".
                    If Not (oContactLookup.DomainLookupQuery = "") Then

                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Domain Lookup To Determine Company")

                        ' A domain match supplies the company name and company GUID. The person
                        ' names are reset to the caller's values, because a domain identifies a
                        ' company, not a person.
                        If oContactLookup.LookupDomain Then


                            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Domain Detected")


                            If oContactLookup.CField1.Length > 250 Then
                                oContactLookup.CField1 = Mid(oContactLookup.CField1, 1, 250)
                            End If

                            oContactLookup.CField2 = strFirstName
                            oContactLookup.CField3 = strLastName

                            If oContactLookup.CompanyIDGUID.Length > 100 Then
                                oContactLookup.CompanyIDGUID = ""
                            End If

                        Else
                            ' Multiple domain matches are treated like multiple contact matches:
                            ' all looked-up fields are cleared and only the caller's names are
                            ' kept.
                            If oContactLookup.NumRecords > 1 Then

                                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Domain Lookup Returned Multiple Records - Domain Details Will Not Be Applied")
                                oContactLookup.CField1 = ""
                                oContactLookup.CField2 = strFirstName
                                oContactLookup.CField3 = strLastName
                                oContactLookup.CField4 = ""
                                oContactLookup.CField5 = ""
                                oContactLookup.CField6 = ""
                                oContactLookup.CField7 = ""
                                oContactLookup.CField8 = ""
                                oContactLookup.CField9 = ""
                                oContactLookup.CompanyIDGUID = ""
                                oContactLookup.ContactIDGUID = ""

                            Else
                                If Not (oContactLookup.ErrorMsg = "") Then

                                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed To Find Domain: " & oContactLookup.ErrorMsg)

                                Else

                                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed To Find Domain.")

                                End If

                            End If

                        End If

                    End If
                End If
                ' Applies whenever lookup is enabled, so a record with blank names still carries
                ' the names passed in by the caller.
                If oContactLookup.CField2 = "" Then
                    oContactLookup.CField2 = strFirstName
                End If

                If oContactLookup.CField3 = "" Then
                    oContactLookup.CField3 = strLastName
                End If
            End If

            ' One bit per site: site 3 gives 2^3 = 8. The ^ operator yields a Double that is
            ' converted to Integer on assignment.
            intSysReplication = (2 ^ intSiteID)

            ' Nulls are removed from the body before it is stored as the description and sent to
            ' the audit log.
            strBody = Utils.RemoveNulls(strBody)

            oNewCallDetails.CallID = intCallID
            oNewCallDetails.CallPID = intCallPID
            oNewCallDetails.SiteID = intSiteID
            ' New email calls start with fixed IDs of 1 for HD user, call status and solution
            ' type. Classification fields (urgency, risk, product, impact, service area, codes)
            ' start as 0 with empty text.
            oNewCallDetails.HDUserID = 1
            oNewCallDetails.DateEntered = Now()
            oNewCallDetails.LastUpdated = Now()
            oNewCallDetails.ElapsedTime = 0
            oNewCallDetails.CallTypeID = intCallTypeID
            oNewCallDetails.ReceivedByID = intReceivedBy
            oNewCallDetails.CallStatusID = 1
            oNewCallDetails.Problem = strSubject
            oNewCallDetails.Description = strBody
            oNewCallDetails.SolutionTypeID = 1
            oNewCallDetails.Solution = ""
            oNewCallDetails.UrgencyID = 0
            oNewCallDetails.Urgency = ""
            oNewCallDetails.RiskID = 0
            oNewCallDetails.Risk = ""
            oNewCallDetails.PriorityID = intPriorityID
            oNewCallDetails.Key1 = intKey1
            oNewCallDetails.Key2 = intKey2
            oNewCallDetails.Key3 = intKey3
            oNewCallDetails.DueDate = datDueDate
            oNewCallDetails.QueueID = intQueueID
            oNewCallDetails.SkillGroupID = intSkillGroupID
            oNewCallDetails.UserID = intUserID

            oNewCallDetails.ProductTypeID = 0
            oNewCallDetails.ProductType = ""
            oNewCallDetails.ProductID = 0
            oNewCallDetails.Product = ""
            oNewCallDetails.ImpactID = 0
            oNewCallDetails.Impact = ""
            oNewCallDetails.ServiceAreaID = 0
            oNewCallDetails.ServiceArea = ""
            oNewCallDetails.SymptomCodeID = 0
            oNewCallDetails.SymptomCode = ""
            oNewCallDetails.CauseCodeID = 0
            oNewCallDetails.CauseCode = ""

            ' The primary requester comes from the lookup fields: CField1 company, CField2/3
            ' names, CField4 phone, CField5 to CField9 division, department, location, computer
            ' and username. The email is always the raw sender address.
            oNewCallDetails.CompanyName = oContactLookup.CField1
            oNewCallDetails.CompanyID = 0
            oNewCallDetails.ContactID = 0
            oNewCallDetails.CompanyIDGUID = oContactLookup.CompanyIDGUID
            oNewCallDetails.ContactIDGUID = oContactLookup.ContactIDGUID
            oNewCallDetails.FirstName = oContactLookup.CField2
            oNewCallDetails.LastName = oContactLookup.CField3
            oNewCallDetails.Email = strFrom
            oNewCallDetails.Phone = oContactLookup.CField4
            oNewCallDetails.Division = oContactLookup.CField5
            oNewCallDetails.Department = oContactLookup.CField6
            oNewCallDetails.Location = oContactLookup.CField7
            oNewCallDetails.Computer = oContactLookup.CField8
            oNewCallDetails.Username = oContactLookup.CField9

            ' Secondary requester fields are all left empty for email calls.
            oNewCallDetails.ReqCompanyName = ""
            oNewCallDetails.ReqCompanyID = 0
            oNewCallDetails.ReqContactID = 0
            oNewCallDetails.ReqCompanyIDGUID = ""
            oNewCallDetails.ReqContactIDGUID = ""
            oNewCallDetails.ReqFirstName = ""
            oNewCallDetails.ReqLastName = ""
            oNewCallDetails.ReqEmail = ""
            oNewCallDetails.ReqUsername = ""
            oNewCallDetails.ReqPhone = ""
            oNewCallDetails.ReqDivision = ""
            oNewCallDetails.ReqDepartment = ""
            oNewCallDetails.ReqLocation = ""
            oNewCallDetails.ReqComputer = ""
            oNewCallDetails.ReqUsername = ""

            oNewCallDetails.Notification = 1
            oNewCallDetails.EmailNotification = False
            ' Only the open notification follows the caller's flag; close notification and
            ' closed-on-call are always False on this path.
            If blnOpenConfirmation Then
                oNewCallDetails.OpenNotificationOnLog = True
            Else
                oNewCallDetails.OpenNotificationOnLog = False
            End If
            oNewCallDetails.CloseNotificationOnLog = False              ' Only used for BelroLor Desktop
            oNewCallDetails.ClosedOnCall = False
            oNewCallDetails.SysReplication = intSysReplication
            oNewCallDetails.CallLocked = 0

        Else

            ' The object path recomputes the replication mask from the object's own SiteID; the
            ' intSiteID parameter is not used here.
            intSysReplication = (2 ^ oNewCallDetails.SiteID)

            oNewCallDetails.DateEntered = Now()
            oNewCallDetails.LastUpdated = Now()
            oNewCallDetails.SysReplication = intSysReplication
            oNewCallDetails.CallLocked = 0
            ' Closure flags are logged as ignored when the object asks for them but its status is
            ' not 3, the status the log message calls Closed.
            If (oNewCallDetails.ClosedOnCall Or oNewCallDetails.CloseNotificationOnLog) AndAlso Not oNewCallDetails.CallStatusID = 3 Then
                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> XML defines ClosedOnCall = True and / or CloseNotificationOnLog = True where status is not Closed. These XML properties will be ignored.")
            End If
            ' Clearing both flags for any status other than 3 means only an already closed call
            ' can be recorded as closed on logging.
            If Not (oNewCallDetails.CallStatusID = 3) Then
                oNewCallDetails.ClosedOnCall = False
                oNewCallDetails.CloseNotificationOnLog = False
            End If
        End If

        ' The connection string must be set before SetCallDetails, which performs the insert.
        oNewCallDetails.ConnectionString = strConnect

        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Inserting new call into database")
        ' SetCallDetails reports success as a Boolean. Only on True is an audit entry written;
        ' otherwise the method returns -99 without auditing.
        If oNewCallDetails.SetCallDetails Then
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Creating an Audit Log Entry")

            strEstSolDate = ""
            ' An unset EstSolDate (the Date default) gives an empty string instead of a formatted
            ' default date.
            If Not (oNewCallDetails.EstSolDate = Nothing) Then strEstSolDate = Format(oNewCallDetails.EstSolDate, "dd/MM/yyyy HH:mm:ss")
            ' The audit body is HTML lines joined by <br>, with labels from
            ' oGlobalSettings.SysLabels. Every free-text value is HTML-encoded so characters such
            ' as < or & in call data don't become markup. Skill group name, user full name and key
            ' texts are not assigned in this method, so they show whatever the object holds after
            ' the insert.
            strAuditBody = "" & _
                    oGlobalSettings.SysLabels("SysLabel2") & ": " & oNewCallDetails.CallID.ToString() & "<br>" & _
                    "Logged By: " & "System Administrator" & "<br>" & _
                    oGlobalSettings.SysLabels("SysLabel3") & ": " & WebUtility.HtmlEncode(oNewCallDetails.Problem) & "<br>" & _
                    oGlobalSettings.SysLabels("SysLabel4") & ": " & WebUtility.HtmlEncode(strCallTypeTitle) & "<br>" & _
                    "Received By: " & "Email" & "<br>" & _
                    oGlobalSettings.SysLabels("SysLabel5") & ": " & WebUtility.HtmlEncode(oNewCallDetails.Description) & "<br>" & _
                    oGlobalSettings.SysLabels("SysLabel6") & ": " & "Not Resolved" & "<br>" & _
                    oGlobalSettings.SysLabels("SysLabel7") & ": " & WebUtility.HtmlEncode(oNewCallDetails.Solution) & "<br>" & _
                    oGlobalSettings.SysLabels("SysLabel8") & ": " & WebUtility.HtmlEncode(strQueueName) & "<br>" & _
                    oGlobalSettings.SysLabels("SysLabel9") & ": " & WebUtility.HtmlEncode(oNewCallDetails.SkillGroupName) & "<br>" & _
                    oGlobalSettings.SysLabels("SysLabel10") & ": " & WebUtility.HtmlEncode(oNewCallDetails.UserFullName) & "<br>" & _
                    "Urgency: " & WebUtility.HtmlEncode(oNewCallDetails.Urgency) & "<br>" & _
                    "Risk: " & WebUtility.HtmlEncode(oNewCallDetails.Risk) & "<br>" & _
                    oGlobalSettings.SysLabels("SysLabel11") & ": " & CStr(oNewCallDetails.PriorityID) & "<br>" & _
                    oGlobalSettings.SysLabels("SysLabel12") & ": " & WebUtility.HtmlEncode(oNewCallDetails.Key1Text) & "<br>" & _
                    oGlobalSettings.SysLabels("SysLabel13") & ": " & WebUtility.HtmlEncode(oNewCallDetails.Key2Text) & "<br>" & _
                    oGlobalSettings.SysLabels("SysLabel14") & ": " & WebUtility.HtmlEncode(oNewCallDetails.Key3Text) & "<br>" & _
                    "Due Date: " & Format(oNewCallDetails.DueDate, "dd/MM/yyyy HH:mm:ss") & "<br>" & _
                    "Est Soln Date: " & strEstSolDate & "<br>" & _
                    "Product Type: " & WebUtility.HtmlEncode(oNewCallDetails.ProductType) & "<br>" & _
                    "Product: " & WebUtility.HtmlEncode(oNewCallDetails.Product) & "<br>" & _
                    "Impact: " & WebUtility.HtmlEncode(oNewCallDetails.Impact) & "<br>" & _
                    "Service Area: " & WebUtility.HtmlEncode(oNewCallDetails.ServiceArea) & "<br>" & _
                    "Symptom Code: " & WebUtility.HtmlEncode(oNewCallDetails.SymptomCode) & "<br>" & _
                    "Cause Code: " & WebUtility.HtmlEncode(oNewCallDetails.CauseCode) & "<br>" & _
                    "Primary Requestor " & "<br>" & _
                    "Company: " & WebUtility.HtmlEncode(oNewCallDetails.CompanyName) & "<br>" & _
                    "First Name: " & WebUtility.HtmlEncode(oNewCallDetails.FirstName) & "<br>" & _
                    "Last Name: " & WebUtility.HtmlEncode(oNewCallDetails.LastName) & "<br>" & _
                    "Email: " & WebUtility.HtmlEncode(oNewCallDetails.Email) & "<br>" & _
                    "Phone: " & WebUtility.HtmlEncode(oNewCallDetails.Phone) & "<br>" & _
                    oGlobalSettings.SysLabels("SysLabel15") & ": " & WebUtility.HtmlEncode(oNewCallDetails.Division) & "<br>" & _
                    oGlobalSettings.SysLabels("SysLabel16") & ": " & WebUtility.HtmlEncode(oNewCallDetails.Department) & "<br>" & _
                    oGlobalSettings.SysLabels("SysLabel17") & ": " & WebUtility.HtmlEncode(oNewCallDetails.Location) & "<br>" & _
                    oGlobalSettings.SysLabels("SysLabel18") & ": " & WebUtility.HtmlEncode(oNewCallDetails.Computer) & "<br>" & _
                    oGlobalSettings.SysLabels("SysLabel19") & ": " & WebUtility.HtmlEncode(oNewCallDetails.Username) & "<br>" & _
                    "Secondary Requestor " & "<br>" & _
                    "Company: " & WebUtility.HtmlEncode(oNewCallDetails.ReqCompanyName) & "<br>" & _
                    "First Name: " & WebUtility.HtmlEncode(oNewCallDetails.ReqFirstName) & "<br>" & _
                    "Last Name: " & WebUtility.HtmlEncode(oNewCallDetails.ReqLastName) & "<br>" & _
                    "Email: " & WebUtility.HtmlEncode(oNewCallDetails.ReqEmail) & "<br>" & _
                    "Phone: " & WebUtility.HtmlEncode(oNewCallDetails.ReqPhone) & "<br>" & _
                    oGlobalSettings.SysLabels("SysLabel15") & ": " & WebUtility.HtmlEncode(oNewCallDetails.ReqDivision) & "<br>" & _
                    oGlobalSettings.SysLabels("SysLabel16") & ": " & WebUtility.HtmlEncode(oNewCallDetails.ReqDepartment) & "<br>" & _
                    oGlobalSettings.SysLabels("SysLabel17") & ": " & WebUtility.HtmlEncode(oNewCallDetails.ReqLocation) & "<br>" & _
                    oGlobalSettings.SysLabels("SysLabel18") & ": " & WebUtility.HtmlEncode(oNewCallDetails.ReqComputer) & "<br>" & _
                    oGlobalSettings.SysLabels("SysLabel19") & ": " & WebUtility.HtmlEncode(oNewCallDetails.ReqUsername) & "<br>"

            Try
                ' The fixed arguments are passed through unchanged. The returned value becomes
                ' this method's result.
                intAuditCT = oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 20, 1, strAuditBody, strFrom, strTo, strCc, strBcc, strSubject, strBody, "", 0, 0, 1, 1)
            Catch ex As Exception
                ' On an exception the identical call is made once more. An exception from this
                ' second attempt is not caught and propagates to the caller.
                intAuditCT = oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 20, 1, strAuditBody, strFrom, strTo, strCc, strBcc, strSubject, strBody, "", 0, 0, 1, 1)
            End Try

            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Finished logging a new call")

        Else
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to log new call")
            ' -99 tells the caller the call was not inserted and no audit entry exists.
            intAuditCT = -99
        End If

        oContactLookup = Nothing

        ' The value comes from Update_AuditLog after a successful insert, or is -99 after a failed
        ' one.
        Return intAuditCT

    End Function

#End Region

End Class
