' Pulls call data out of an email body when it is marked with {LogCall} and {/LogCall}, turns the
' brace tags into XML, and copies each recognised child of every CallData element into the
' caller's CallDetails, clamping or defaulting values that are out of range or malformed. The
' plain-text body is tried first, and the standard body only if the first pass finds no complete
' block or throws. When the block asks for a contact lookup and the class-level switch allows it,
' a database query keyed first on the primary email and then on the requester email can overwrite
' the contact fields taken from the XML. The method reads class fields for the debug log name, the
' lookup switch, the lookup query template and its connection string, and returns True when either
' pass succeeded.
Imports AlreRen.belroLor.Library

''' <summary>
''' Service Components
''' </summary>
Partial Public Class dalvaRia
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Process call found in XML markers
    ''' </summary>
    Public Function Process_CallXML(ByVal strBody As String, ByVal strBodyPlainText As String, ByRef oEmailCallDetails As CallDetails) As Boolean

        ' Set back to True at the start of each pass. False after a pass means no block was found
        ' or an exception was caught, and its value after the loop is the method's result.
        Dim blnSuccess As Boolean = True           'Return value
        ' Only a ContactLookup tag of 1 sets this. It is declared outside the pass loop, so a
        ' value set in a failed first pass is still set when the second pass runs.
        Dim blnXMLContactLookup As Boolean = False
        Dim intPass As Integer
        Dim intTagStartPos As Integer
        Dim intTagEndPos As Integer
        Dim strCallXML As String = String.Empty
        ' One document serves both passes, and LoadXml replaces its content each time.
        Dim oXML As New Xml.XmlDocument
        Dim oDF As New DateFormatTools
        Dim oContactLookup As ContactLookup
        Dim strTempLogData As String

        oDF.Region = intRegionID

        ' Pass 1 reads the plain-text body and pass 2 the standard body. The loop stops after the
        ' first pass that succeeds, so at most two passes run.
        intPass = 1
        Do
            ' Without this reset, a failed first pass would make a successful second pass still
            ' return False.
            blnSuccess = True

            Select Case intPass
                Case 1
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Processing Call XML (Text Body)")
                Case 2
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Processing Call XML (Standard Body)")
            End Select

            Try
                Select Case intPass
                    Case 1
                        strCallXML = strBodyPlainText
                    Case 2
                        strCallXML = strBody
                End Select
                'Break marked Call Data (if any) out of body text
                intTagStartPos = InStr(strCallXML, "{LogCall}", CompareMethod.Text)
                ' InStr is 1-based, ignores case here and returns 0 when the marker is absent.
                ' Only the first opening and the first closing marker count, so a second block in
                ' the same body is ignored.
                intTagEndPos = InStr(strCallXML, "{/LogCall}", CompareMethod.Text)
                strTempLogData = ""
                ' Both markers are needed. One without the other leaves the extracted text empty,
                ' and the pass fails below.
                If intTagStartPos <> 0 And intTagEndPos <> 0 Then
                    ' The extra 10 is the length of the closing marker, so the slice runs from the
                    ' first opening brace through the last closing brace. For example, a start at
                    ' 5 and an end at 40 give length 45, ending at character 49.
                    strTempLogData = Mid$(strCallXML, intTagStartPos, intTagEndPos + 10 - intTagStartPos)
                End If
                'Make sure some Call Data was found
                If strTempLogData <> "" Then

                    ' Every brace in the block is converted, including braces inside values, so
                    ' {LogCall}{CallData}{CallID}12{/CallID}{/CallData}{/LogCall} becomes ordinary
                    ' XML. Text that is then not well formed, such as a stray brace, a bare
                    ' ampersand or unclosed markup from an HTML body, makes LoadXml throw and
                    ' fails the pass.
                    strTempLogData = Replace(strTempLogData, "{", "<", , , CompareMethod.Binary)
                    strTempLogData = Replace(strTempLogData, "}", ">", , , CompareMethod.Binary)

                    ' An exception here or in the field loop is caught at the end of the pass.
                    ' Fields already copied into oEmailCallDetails stay set when the next pass
                    ' runs.
                    oXML.LoadXml(strTempLogData)

                    ' Every CallData element anywhere in the block is processed in document order,
                    ' so a field repeated in a later element overwrites the earlier value.
                    For Each subtag As Xml.XmlNode In oXML.GetElementsByTagName("CallData")
                        Dim strTagName As String = String.Empty
                        Dim strTagValue As String = String.Empty

                        For Each subtag2 As Xml.XmlNode In subtag.ChildNodes
                            strTagName = subtag2.Name
                            ' InnerText joins the text of any nested elements, so markup wrapped
                            ' around a value is dropped and only its text is kept.
                            strTagValue = subtag2.InnerText

                            ' Tags not listed here are ignored. Numeric fields mostly fall back to
                            ' 0 when the text is not numeric. Numeric text that is not a whole
                            ' number is rounded by CInt, and a number too large for Integer throws
                            ' and fails the pass.
                            Select Case strTagName
                                Case "CallID" : If IsNumeric(strTagValue) Then oEmailCallDetails.CallID = CInt(strTagValue) Else oEmailCallDetails.CallID = 0
                                Case "CallPID" : If IsNumeric(strTagValue) Then oEmailCallDetails.CallPID = CInt(strTagValue) Else oEmailCallDetails.CallPID = 0
                                ' SiteID and HDUserID fall back to 1 rather than 0 when the value
                                ' is not numeric.
                                Case "SiteID" : If IsNumeric(strTagValue) Then oEmailCallDetails.SiteID = CInt(strTagValue) Else oEmailCallDetails.SiteID = 1
                                Case "HDUserID" : If IsNumeric(strTagValue) Then oEmailCallDetails.HDUserID = CInt(strTagValue) Else oEmailCallDetails.HDUserID = 1
                                ' A value that is not a date stores CDate(Nothing), which is the
                                ' default Date value; the other date fields below do the same.
                                Case "Closed" : If IsDate(strTagValue) Then oEmailCallDetails.Closed = CDate(strTagValue) Else oEmailCallDetails.Closed = CDate(Nothing)
                                Case "PerformedOn" : If IsDate(strTagValue) Then oEmailCallDetails.PerformedOn = CDate(strTagValue) Else oEmailCallDetails.PerformedOn = CDate(Nothing)
                                Case "ResUserID" : If IsNumeric(strTagValue) Then oEmailCallDetails.ResUserID = CInt(strTagValue) Else oEmailCallDetails.ResUserID = 0
                                Case "ClosureTypeID" : If IsNumeric(strTagValue) Then oEmailCallDetails.ClosureTypeID = CInt(strTagValue) Else oEmailCallDetails.ClosureTypeID = 0
                                Case "DateStarted" : If IsDate(strTagValue) Then oEmailCallDetails.DateStarted = CDate(strTagValue) Else oEmailCallDetails.DateStarted = CDate(Nothing)
                                Case "ElapsedTime" : If IsNumeric(strTagValue) Then oEmailCallDetails.ElapsedTime = CInt(strTagValue) Else oEmailCallDetails.ElapsedTime = 0
                                Case "CallType" : If IsNumeric(strTagValue) Then oEmailCallDetails.CallTypeID = CInt(strTagValue) Else oEmailCallDetails.CallTypeID = 0
                                Case "ReceivedBy" : If IsNumeric(strTagValue) Then oEmailCallDetails.ReceivedByID = CInt(strTagValue) Else oEmailCallDetails.ReceivedByID = 0
                                ' Status is kept only in the range 1 to 8. For example, 9 or 0
                                ' becomes 1, and non-numeric text also becomes 1.
                                Case "CallStatusID" : If IsNumeric(strTagValue) Then If CInt(strTagValue) < 1 Or CInt(strTagValue) > 8 Then oEmailCallDetails.CallStatusID = 1 Else oEmailCallDetails.CallStatusID = CInt(strTagValue) Else oEmailCallDetails.CallStatusID = 1
                                Case "Subject"
                                    ' Subject is stored as Problem, cut to its first 255
                                    ' characters.
                                    If Len(strTagValue) > 255 Then strTagValue = Mid(strTagValue, 1, 255)
                                    oEmailCallDetails.Problem = strTagValue
                                Case "Description" : oEmailCallDetails.Description = strTagValue
                                Case "SolutionTypeID" : If IsNumeric(strTagValue) Then oEmailCallDetails.SolutionTypeID = CInt(strTagValue) Else oEmailCallDetails.SolutionTypeID = 0
                                Case "Solution" : oEmailCallDetails.Solution = strTagValue
                                Case "RiskID" : If IsNumeric(strTagValue) Then oEmailCallDetails.RiskID = CInt(strTagValue) Else oEmailCallDetails.RiskID = 0
                                Case "UrgencyID" : If IsNumeric(strTagValue) Then oEmailCallDetails.UrgencyID = CInt(strTagValue) Else oEmailCallDetails.UrgencyID = 0
                                ' A priority outside 1 to 10 becomes 1, but non-numeric text
                                ' becomes 5, so the two invalid cases give different priorities.
                                Case "PriorityID" : If IsNumeric(strTagValue) Then If CInt(strTagValue) < 1 Or CInt(strTagValue) > 10 Then oEmailCallDetails.PriorityID = 1 Else oEmailCallDetails.PriorityID = CInt(strTagValue) Else oEmailCallDetails.PriorityID = 5
                                Case "Key1" : If IsNumeric(strTagValue) Then oEmailCallDetails.Key1 = CInt(strTagValue) Else oEmailCallDetails.Key1 = 0
                                Case "Key2" : If IsNumeric(strTagValue) Then oEmailCallDetails.Key2 = CInt(strTagValue) Else oEmailCallDetails.Key2 = 0
                                Case "Key3" : If IsNumeric(strTagValue) Then oEmailCallDetails.Key3 = CInt(strTagValue) Else oEmailCallDetails.Key3 = 0
                                Case "DueDate" : If IsDate(strTagValue) Then oEmailCallDetails.DueDate = CDate(strTagValue) Else oEmailCallDetails.DueDate = CDate(Nothing)
                                Case "QueueID" : If IsNumeric(strTagValue) Then oEmailCallDetails.QueueID = CInt(strTagValue) Else oEmailCallDetails.QueueID = 0
                                Case "GroupID" : If IsNumeric(strTagValue) Then oEmailCallDetails.SkillGroupID = CInt(strTagValue) Else oEmailCallDetails.SkillGroupID = 0
                                Case "UserID" : If IsNumeric(strTagValue) Then oEmailCallDetails.UserID = CInt(strTagValue) Else oEmailCallDetails.UserID = 0
                                Case "EstSolDate" : If IsDate(strTagValue) Then oEmailCallDetails.EstSolDate = CDate(strTagValue) Else oEmailCallDetails.EstSolDate = CDate(Nothing)
                                ' Notification is stored as the number 1 or 0, unlike the later
                                ' notification and closure flags, which are Boolean. For all of
                                ' them only a value of 1 switches the setting on, and anything
                                ' else switches it off.
                                Case "Notification" : If IsNumeric(strTagValue) Then If CInt(strTagValue) = 1 Then oEmailCallDetails.Notification = 1 Else oEmailCallDetails.Notification = 0 Else oEmailCallDetails.Notification = 0
                                Case "EmailNotification" : If IsNumeric(strTagValue) Then If CInt(strTagValue) = 1 Then oEmailCallDetails.EmailNotification = True Else oEmailCallDetails.EmailNotification = False Else oEmailCallDetails.EmailNotification = False
                                Case "ClosedOnCall" : If IsNumeric(strTagValue) Then If CInt(strTagValue) = 1 Then oEmailCallDetails.ClosedOnCall = True Else oEmailCallDetails.ClosedOnCall = False Else oEmailCallDetails.ClosedOnCall = False
                                Case "ServiceAreaID" : If IsNumeric(strTagValue) Then oEmailCallDetails.ServiceAreaID = CInt(strTagValue) Else oEmailCallDetails.ServiceAreaID = 0
                                Case "ProductTypeID" : If IsNumeric(strTagValue) Then oEmailCallDetails.ProductTypeID = CInt(strTagValue) Else oEmailCallDetails.ProductTypeID = 0
                                Case "ProductID" : If IsNumeric(strTagValue) Then oEmailCallDetails.ProductID = CInt(strTagValue) Else oEmailCallDetails.ProductID = 0
                                ' Either spelling of the tag sets ImpactID.
                                Case "ImpactID", "ImapctID" : If IsNumeric(strTagValue) Then oEmailCallDetails.ImpactID = CInt(strTagValue) Else oEmailCallDetails.ImpactID = 0
                                Case "SymptomCodeID" : If IsNumeric(strTagValue) Then oEmailCallDetails.SymptomCodeID = CInt(strTagValue) Else oEmailCallDetails.SymptomCodeID = 0
                                Case "CauseCodeID" : If IsNumeric(strTagValue) Then oEmailCallDetails.CauseCodeID = CInt(strTagValue) Else oEmailCallDetails.CauseCodeID = 0
                                Case "CompanyName"
                                    ' Text fields are cut to fixed lengths: 250 for company names,
                                    ' 100 for the GUID text, first and last names, email and
                                    ' phone, and 200 for username, division, department, location
                                    ' and computer.
                                    If Len(strTagValue) > 250 Then strTagValue = Mid(strTagValue, 1, 250)
                                    oEmailCallDetails.CompanyName = strTagValue
                                Case "CompanyID" : If IsNumeric(strTagValue) Then oEmailCallDetails.CompanyID = CInt(strTagValue) Else oEmailCallDetails.CompanyID = 0
                                Case "ContactID" : If IsNumeric(strTagValue) Then oEmailCallDetails.ContactID = CInt(strTagValue) Else oEmailCallDetails.ContactID = 0
                                Case "CompanyIDGUID"
                                    If Len(strTagValue) > 100 Then strTagValue = Mid(strTagValue, 1, 100)
                                    oEmailCallDetails.CompanyIDGUID = strTagValue
                                Case "ContactIDGUID"
                                    If Len(strTagValue) > 100 Then strTagValue = Mid(strTagValue, 1, 100)
                                    oEmailCallDetails.ContactIDGUID = strTagValue
                                Case "FirstName"
                                    If Len(strTagValue) > 100 Then strTagValue = Mid(strTagValue, 1, 100)
                                    oEmailCallDetails.FirstName = strTagValue
                                Case "LastName"
                                    If Len(strTagValue) > 100 Then strTagValue = Mid(strTagValue, 1, 100)
                                    oEmailCallDetails.LastName = strTagValue
                                Case "Email"
                                    If Len(strTagValue) > 100 Then strTagValue = Mid(strTagValue, 1, 100)
                                    oEmailCallDetails.Email = strTagValue
                                Case "Username"
                                    If Len(strTagValue) > 200 Then strTagValue = Mid(strTagValue, 1, 200)
                                    oEmailCallDetails.Username = strTagValue
                                Case "Phone"
                                    If Len(strTagValue) > 100 Then strTagValue = Mid(strTagValue, 1, 100)
                                    oEmailCallDetails.Phone = strTagValue
                                Case "Division"
                                    If Len(strTagValue) > 200 Then strTagValue = Mid(strTagValue, 1, 200)
                                    oEmailCallDetails.Division = strTagValue
                                Case "Department"
                                    If Len(strTagValue) > 200 Then strTagValue = Mid(strTagValue, 1, 200)
                                    oEmailCallDetails.Department = strTagValue
                                Case "Location"
                                    If Len(strTagValue) > 200 Then strTagValue = Mid(strTagValue, 1, 200)
                                    oEmailCallDetails.Location = strTagValue
                                Case "Computer"
                                    If Len(strTagValue) > 200 Then strTagValue = Mid(strTagValue, 1, 200)
                                    oEmailCallDetails.Computer = strTagValue
                                Case "ReqCompanyName"
                                    ' The Req fields hold the requester and use the same length
                                    ' limits as the primary contact fields above.
                                    If Len(strTagValue) > 250 Then strTagValue = Mid(strTagValue, 1, 250)
                                    oEmailCallDetails.ReqCompanyName = strTagValue
                                Case "ReqCompanyID" : If IsNumeric(strTagValue) Then oEmailCallDetails.ReqCompanyID = CInt(strTagValue) Else oEmailCallDetails.ReqCompanyID = 0
                                Case "ReqContactID" : If IsNumeric(strTagValue) Then oEmailCallDetails.ReqContactID = CInt(strTagValue) Else oEmailCallDetails.ReqContactID = 0
                                Case "ReqCompanyIDGUID"
                                    If Len(strTagValue) > 100 Then strTagValue = Mid(strTagValue, 1, 100)
                                    oEmailCallDetails.ReqCompanyIDGUID = strTagValue
                                Case "ReqContactIDGUID"
                                    If Len(strTagValue) > 100 Then strTagValue = Mid(strTagValue, 1, 100)
                                    oEmailCallDetails.ReqContactIDGUID = strTagValue
                                Case "ReqFirstName"
                                    If Len(strTagValue) > 100 Then strTagValue = Mid(strTagValue, 1, 100)
                                    oEmailCallDetails.ReqFirstName = strTagValue
                                Case "ReqLastName"
                                    If Len(strTagValue) > 100 Then strTagValue = Mid(strTagValue, 1, 100)
                                    oEmailCallDetails.ReqLastName = strTagValue
                                Case "ReqEmail"
                                    If Len(strTagValue) > 100 Then strTagValue = Mid(strTagValue, 1, 100)
                                    oEmailCallDetails.ReqEmail = strTagValue
                                Case "ReqUsername"
                                    If Len(strTagValue) > 200 Then strTagValue = Mid(strTagValue, 1, 200)
                                    oEmailCallDetails.ReqUsername = strTagValue
                                Case "ReqPhone"
                                    If Len(strTagValue) > 100 Then strTagValue = Mid(strTagValue, 1, 100)
                                    oEmailCallDetails.ReqPhone = strTagValue
                                Case "ReqDivision"
                                    If Len(strTagValue) > 200 Then strTagValue = Mid(strTagValue, 1, 200)
                                    oEmailCallDetails.ReqDivision = strTagValue
                                Case "ReqDepartment"
                                    If Len(strTagValue) > 200 Then strTagValue = Mid(strTagValue, 1, 200)
                                    oEmailCallDetails.ReqDepartment = strTagValue
                                Case "ReqLocation"
                                    If Len(strTagValue) > 200 Then strTagValue = Mid(strTagValue, 1, 200)
                                    oEmailCallDetails.ReqLocation = strTagValue
                                Case "ReqComputer"
                                    If Len(strTagValue) > 200 Then strTagValue = Mid(strTagValue, 1, 200)
                                    oEmailCallDetails.ReqComputer = strTagValue
                                Case "DueDateNotification" : If IsNumeric(strTagValue) Then If CInt(strTagValue) = 1 Then oEmailCallDetails.DueDateNotification = True Else oEmailCallDetails.DueDateNotification = False Else oEmailCallDetails.DueDateNotification = False
                                Case "EstSolDateNotification" : If IsNumeric(strTagValue) Then If CInt(strTagValue) = 1 Then oEmailCallDetails.EstSolDateNotification = True Else oEmailCallDetails.EstSolDateNotification = False Else oEmailCallDetails.EstSolDateNotification = False
                                Case "OpenNotificationOnLog" : If IsNumeric(strTagValue) Then If CInt(strTagValue) = 1 Then oEmailCallDetails.OpenNotificationOnLog = True Else oEmailCallDetails.OpenNotificationOnLog = False Else oEmailCallDetails.OpenNotificationOnLog = False
                                Case "CloseNotificationOnLog" : If IsNumeric(strTagValue) Then If CInt(strTagValue) = 1 Then oEmailCallDetails.CloseNotificationOnLog = True Else oEmailCallDetails.CloseNotificationOnLog = False Else oEmailCallDetails.CloseNotificationOnLog = False
                                Case "ContactLookup"
                                    If IsNumeric(strTagValue) Then
                                        ' A numeric value other than 1 leaves the flag as it was,
                                        ' while non-numeric text clears it.
                                        If CInt(strTagValue) = 1 Then blnXMLContactLookup = True
                                    Else
                                        blnXMLContactLookup = False
                                    End If
                            End Select
                        Next

                    Next

                    'Perform Contact Lookup
                    If blnXMLContactLookup And blnContactLookup Then
                        ' The lookup runs only when the block asks for it and the class-level
                        ' switch blnContactLookup is also on.
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> XML Logging Contact Lookup Enabled")
                        oContactLookup = New ContactLookup
                        oContactLookup.ConnectionString = strContactLookupDSN
                        ' The template stays in strContactLookupQuery. Next, its [EMAIL]
                        ' placeholder is replaced, matched without regard to case, by the primary
                        ' address with each single quote doubled, as a quoted SQL string literal
                        ' needs.
                        oContactLookup.ContactLookupQuery = strContactLookupQuery

                        '**************** Lookup Primary Contact*****************
                        oContactLookup.ContactLookupQuery = Replace(oContactLookup.ContactLookupQuery, "[EMAIL]", Replace(oEmailCallDetails.Email, "'", "''"), , , CompareMethod.Text)
                        ' The filled query, including the email address, is written to the debug
                        ' log.
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Primary Contact Lookup Query: " & oContactLookup.ContactLookupQuery)
                        ' And evaluates both sides, so NumRecords is read even when LookupContact
                        ' returns False. Contact data is applied only when exactly one row
                        ' matched.
                        If oContactLookup.LookupContact And oContactLookup.NumRecords = 1 Then
                            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Primary Contact Detected")
                            'Truncate incase string lengths are longer than the db fields
                            If oContactLookup.CField1.Length > 250 Then oContactLookup.CField1 = Mid(oContactLookup.CField1, 1, 250)
                            ' Lookup values are cut to the same lengths as the matching XML
                            ' fields: CField2 to CField4 at 100 and CField5 to CField9 at 200.
                            If oContactLookup.CField2.Length > 100 Then oContactLookup.CField2 = Mid(oContactLookup.CField2, 1, 100)
                            If oContactLookup.CField3.Length > 100 Then oContactLookup.CField3 = Mid(oContactLookup.CField3, 1, 100)
                            If oContactLookup.CField4.Length > 100 Then oContactLookup.CField4 = Mid(oContactLookup.CField4, 1, 100)
                            If oContactLookup.CField5.Length > 200 Then oContactLookup.CField5 = Mid(oContactLookup.CField5, 1, 200)
                            If oContactLookup.CField6.Length > 200 Then oContactLookup.CField6 = Mid(oContactLookup.CField6, 1, 200)
                            If oContactLookup.CField7.Length > 200 Then oContactLookup.CField7 = Mid(oContactLookup.CField7, 1, 200)
                            If oContactLookup.CField8.Length > 200 Then oContactLookup.CField8 = Mid(oContactLookup.CField8, 1, 200)
                            If oContactLookup.CField9.Length > 200 Then oContactLookup.CField9 = Mid(oContactLookup.CField9, 1, 200)
                            ' A GUID value over 100 characters is cleared rather than cut, so a
                            ' partial identifier is never stored.
                            If oContactLookup.CompanyIDGUID.Length > 100 Then oContactLookup.CompanyIDGUID = ""
                            If oContactLookup.ContactIDGUID.Length > 100 Then oContactLookup.ContactIDGUID = ""
                            'if blank fill from xml call data
                            If oContactLookup.CField2 = "" Then oContactLookup.CField2 = oEmailCallDetails.FirstName
                            ' Together with the line above, only first and last name keep their
                            ' XML values when the lookup returns them empty. Every other field
                            ' copied below, the GUIDs included, replaces the XML value even when
                            ' the lookup value is empty.
                            If oContactLookup.CField3 = "" Then oContactLookup.CField3 = oEmailCallDetails.LastName
                            oEmailCallDetails.CompanyIDGUID = oContactLookup.CompanyIDGUID
                            oEmailCallDetails.ContactIDGUID = oContactLookup.ContactIDGUID
                            oEmailCallDetails.FirstName = oContactLookup.CField2
                            oEmailCallDetails.LastName = oContactLookup.CField3
                            oEmailCallDetails.Phone = oContactLookup.CField4
                            oEmailCallDetails.Division = oContactLookup.CField5
                            oEmailCallDetails.Department = oContactLookup.CField6
                            oEmailCallDetails.Location = oContactLookup.CField7
                            oEmailCallDetails.Computer = oContactLookup.CField8
                            oEmailCallDetails.Username = oContactLookup.CField9

                        Else
                            ' With no match or more than one match, the primary contact fields
                            ' from the XML are left unchanged.
                            If oContactLookup.NumRecords > 1 Then
                                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> XML Logging Primary Contact Lookup Returned Multiple Records - Contact Details Will Not Be Applied")
                            Else
                                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> XML Logging Primary Contact Lookup - No Records Returned")
                            End If
                        End If
                        'Reload orig query
                        oContactLookup.ContactLookupQuery = strContactLookupQuery

                        '***************Lookup Secondary Contact********************
                        oContactLookup.ContactLookupQuery = Replace(oContactLookup.ContactLookupQuery, "[EMAIL]", Replace(oEmailCallDetails.ReqEmail, "'", "''"), , , CompareMethod.Text)
                        ' The query was reset to the template first, because the primary
                        ' replacement used up the [EMAIL] placeholder. Without the reset, the
                        ' secondary lookup would rerun the primary address.
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Secondary Contact Lookup Query: " & oContactLookup.ContactLookupQuery)
                        ' Same rules as the primary lookup, but keyed on ReqEmail, and a single
                        ' match fills only the requester fields.
                        If oContactLookup.LookupContact And oContactLookup.NumRecords = 1 Then
                            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Secondary Contact Detected")
                            'Truncate incase string lengths are longer than the db fields
                            If oContactLookup.CField1.Length > 250 Then oContactLookup.CField1 = Mid(oContactLookup.CField1, 1, 250)
                            If oContactLookup.CField2.Length > 100 Then oContactLookup.CField2 = Mid(oContactLookup.CField2, 1, 100)
                            If oContactLookup.CField3.Length > 100 Then oContactLookup.CField3 = Mid(oContactLookup.CField3, 1, 100)
                            If oContactLookup.CField4.Length > 100 Then oContactLookup.CField4 = Mid(oContactLookup.CField4, 1, 100)
                            If oContactLookup.CField5.Length > 200 Then oContactLookup.CField5 = Mid(oContactLookup.CField5, 1, 200)
                            If oContactLookup.CField6.Length > 200 Then oContactLookup.CField6 = Mid(oContactLookup.CField6, 1, 200)
                            If oContactLookup.CField7.Length > 200 Then oContactLookup.CField7 = Mid(oContactLookup.CField7, 1, 200)
                            If oContactLookup.CField8.Length > 200 Then oContactLookup.CField8 = Mid(oContactLookup.CField8, 1, 200)
                            If oContactLookup.CField9.Length > 200 Then oContactLookup.CField9 = Mid(oContactLookup.CField9, 1, 200)
                            If oContactLookup.CompanyIDGUID.Length > 100 Then oContactLookup.CompanyIDGUID = ""
                            If oContactLookup.ContactIDGUID.Length > 100 Then oContactLookup.ContactIDGUID = ""
                            'if blank fill from xml call data
                            If oContactLookup.CField2 = "" Then oContactLookup.CField2 = oEmailCallDetails.ReqFirstName
                            ' Empty lookup names fall back to the requester names from the XML.
                            If oContactLookup.CField3 = "" Then oContactLookup.CField3 = oEmailCallDetails.ReqLastName
                            oEmailCallDetails.ReqCompanyIDGUID = oContactLookup.CompanyIDGUID
                            oEmailCallDetails.ReqContactIDGUID = oContactLookup.ContactIDGUID
                            oEmailCallDetails.ReqFirstName = oContactLookup.CField2
                            oEmailCallDetails.ReqLastName = oContactLookup.CField3
                            oEmailCallDetails.ReqPhone = oContactLookup.CField4
                            oEmailCallDetails.ReqDivision = oContactLookup.CField5
                            oEmailCallDetails.ReqDepartment = oContactLookup.CField6
                            oEmailCallDetails.ReqLocation = oContactLookup.CField7
                            oEmailCallDetails.ReqComputer = oContactLookup.CField8
                            oEmailCallDetails.ReqUsername = oContactLookup.CField9
                        Else
                            ' On no match or several matches, the requester fields keep their XML
                            ' values.
                            If oContactLookup.NumRecords > 1 Then
                                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> XML Logging Secondary Contact Lookup Returned Multiple Records - Contact Details Will Not Be Applied")
                            Else
                                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> XML Logging Secondary Contact Lookup - No Records Returned")
                            End If
                        End If
                    End If

                Else
                    ' No complete block in this body, so the whole body is logged and the pass
                    ' fails. After pass 1 this leads to a retry on the standard body.
                    Select Case intPass
                        Case 1
                            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Call XML was not detected (Text Body)" & vbCrLf & strCallXML)
                        Case 2
                            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Call XML was not detected (Standard Body)" & vbCrLf & strCallXML)
                    End Select

                    blnSuccess = False
                End If

            Catch ex As Exception
                ' Any parse, conversion or lookup error ends this pass as a failure and is logged
                ' with its source, so the second pass still runs after a failed first pass.
                blnSuccess = False
                Select Case intPass
                    Case 1 : Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Error Processing Call XML (Text Body): " & ex.Source & " - " & ex.Message)
                    Case 2 : Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Error Processing Call XML (Standard Body): " & ex.Source & " - " & ex.Message)
                End Select
            End Try

            ' A successful pass ends the loop, so the standard body is never read when the
            ' plain-text body worked.
            If blnSuccess Then Exit Do

            intPass += 1
        Loop Until intPass > 2

        ' True when either pass succeeded, otherwise False. On False, oEmailCallDetails may still
        ' hold fields copied by a pass that failed part way through.
        Return blnSuccess
    End Function


End Class
