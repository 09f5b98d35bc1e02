' Loads, saves and moves forward a journey management record kept in
' tbl_ST_JourneyManagementRecords and paired with a help desk call in tbl_Calls under the same
' number (RecordID equals CallID). A caller sets ConnectionString and RecordID first. It then
' calls GetJourneyManagementRecord to fill the fields and cached call status, or sets the fields
' and calls SetJourneyManagementRecord to write them. The first save inserts the row and logs a
' new call built from the configured journey management call template, with audit entries and
' confirmation text; later saves update the row and copy requester changes onto the existing call.
' The other methods read tbl_Actions and the trips table for this record to decide whether the
' journey can close and to find the latest destination time, and they change the call's due date
' or status, writing an audit entry for each change.
Imports System
Imports System.Data
Imports Microsoft.VisualBasic
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports AlreRen.belroLor.Library

''' <summary>
''' Each instance holds one record's values. No method resets the fields, so values from an earlier
''' load or save stay until overwritten.
''' </summary>
Public Class ST_JourneyManagementRecord

#Region "Declarations"

    ''' <summary>
    ''' Every method builds a new SqlDatabase from this string, and none checks it first, so it must
    ''' be set before any call.
    ''' </summary>
    Private strConnectionString As String
    ''' <summary>
    ''' This is the help desk user written into new calls and into every audit entry.
    ''' GetJourneyManagementRecord replaces it with tbl_Calls.HDUserID, or with 0 when no call
    ''' matches, so set it after loading if another user should be logged.
    ''' </summary>
    Private intHDUserID As Integer
    ''' <summary>
    ''' This is the shared key: RecordID in tbl_ST_JourneyManagementRecords and tbl_Actions, and
    ''' CallID in tbl_Calls. It is concatenated directly into each SQL statement the class builds.
    ''' </summary>
    Private intRecordID As Integer
    Private strCompany As String
    Private strFirstName As String
    Private strLastName As String
    Private strState As String
    Private strVehicleRego As String
    Private strUnitNumber As String
    ''' <summary>
    ''' Only GetJourneyManagementRecord fills this, from tbl_Calls.CallStatusID. It stays 0 until
    ''' then, and IsReadOnly reads it.
    ''' </summary>
    Private intRecordStatusID As Integer
    ''' <summary>
    ''' Both GUID strings are written as plain quoted literals, while the name, state, registration
    ''' and unit fields use N'' literals.
    ''' </summary>
    Private strCompanyIDGUID As String
    Private strContactIDGUID As String
    ''' <summary>
    ''' Only SetJourneyManagementRecord appends here, one line per failed step of the new-call path.
    ''' Nothing in the class clears it, so a reused object also shows messages from earlier saves.
    ''' </summary>
    Private strErrorMsg As String

#End Region

#Region "Properties"
    Public Property ConnectionString() As String
        Get
            Return strConnectionString
        End Get
        Set(ByVal Value As String)
            strConnectionString = Value
        End Set
    End Property
    Public Property HDUserID() As Integer
        Get
            Return intHDUserID
        End Get
        Set(ByVal Value As Integer)
            intHDUserID = Value
        End Set
    End Property
    Public Property RecordID() As Integer
        Get
            Return intRecordID
        End Get
        Set(ByVal Value As Integer)
            intRecordID = Value
        End Set
    End Property
    Public Property Company() As String
        Get
            Return strCompany
        End Get
        Set(ByVal Value As String)
            strCompany = Value
        End Set
    End Property
    Public Property CompanyIDGUID() As String
        Get
            Return strCompanyIDGUID
        End Get
        Set(ByVal Value As String)
            strCompanyIDGUID = Value
        End Set
    End Property
    Public Property ContactIDGUID() As String
        Get
            Return strContactIDGUID
        End Get
        Set(ByVal Value As String)
            strContactIDGUID = Value
        End Set
    End Property
    Public Property FirstName() As String
        Get
            Return strFirstName
        End Get
        Set(ByVal Value As String)
            strFirstName = Value
        End Set
    End Property
    Public Property LastName() As String
        Get
            Return strLastName
        End Get
        Set(ByVal Value As String)
            strLastName = Value
        End Set
    End Property
    Public Property State() As String
        Get
            Return strState
        End Get
        Set(ByVal Value As String)
            strState = Value
        End Set
    End Property
    Public Property VehicleRego() As String
        Get
            Return strVehicleRego
        End Get
        Set(ByVal Value As String)
            strVehicleRego = Value
        End Set
    End Property
    Public Property UnitNumber() As String
        Get
            Return strUnitNumber
        End Get
        Set(ByVal Value As String)
            strUnitNumber = Value
        End Set
    End Property
    Public Property ErrorMsg() As String
        Get
            Return strErrorMsg
        End Get
        Set(ByVal Value As String)
            strErrorMsg = Value
        End Set
    End Property
    ''' <summary>
    ''' This is read-only, so status changes go through CloseJourneyManagementRecord,
    ''' MarkRecordAsCancelled or Update_CallStatus. None of those refreshes this cached value.
    ''' </summary>
    Public ReadOnly Property RecordStatusID() As Integer
        Get
            Return intRecordStatusID
        End Get
    End Property


#End Region

#Region "Procedures"

    ''' <summary>
    ''' Returns True when a row exists for RecordID; on False every field keeps its previous value.
    ''' The LEFT OUTER JOIN keeps a record whose call is missing, and then HDUserID and
    ''' RecordStatusID come back as 0. Each NULL column becomes 0 or an empty string, so after a
    ''' successful load no string property is Nothing.
    ''' </summary>
    Public Function GetJourneyManagementRecord() As Boolean
        Dim boolRecExists As Boolean
        boolRecExists = False

        Dim objRecDB As SqlDatabase
        Dim objDR As SqlDataReader
        Dim strFindRecSQL As String
        strFindRecSQL = String.Empty

        'Open the DB
        objRecDB = New SqlDatabase(strConnectionString)

        ' The column names here must match the names the reader looks up below, including HDUserID
        ' and CallStatusID taken from tbl_Calls.
        strFindRecSQL = "SELECT dbo.tbl_ST_JourneyManagementRecords.RecordID, dbo.tbl_ST_JourneyManagementRecords.Company, " & _
                        "dbo.tbl_ST_JourneyManagementRecords.CompanyIDGUID, dbo.tbl_ST_JourneyManagementRecords.ContactIDGUID, " & _
                        "dbo.tbl_ST_JourneyManagementRecords.FirstName, dbo.tbl_ST_JourneyManagementRecords.LastName, dbo.tbl_ST_JourneyManagementRecords.State, " & _
                        "dbo.tbl_ST_JourneyManagementRecords.VehicleRego, dbo.tbl_ST_JourneyManagementRecords.UnitNumber, " & _
                        "dbo.tbl_Calls.HDUserID,  dbo.tbl_Calls.CallStatusID " & _
                        "FROM dbo.tbl_ST_JourneyManagementRecords LEFT OUTER JOIN " & _
                        "dbo.tbl_Calls ON dbo.tbl_ST_JourneyManagementRecords.RecordID = dbo.tbl_Calls.CallID " & _
                        "WHERE RecordID = " & intRecordID.ToString

        ' Only the first row is read; any further rows the join returns are ignored.
        objDR = objRecDB.ExecuteReader(CommandType.Text, strFindRecSQL)
        If objDR.Read Then
            boolRecExists = True

            If IsDBNull(objDR("HDUserID")) = False Then
                intHDUserID = objDR("HDUserID")
            Else
                intHDUserID = 0
            End If

            ' A missing call row leaves the status at 0, which IsReadOnly treats as editable.
            If IsDBNull(objDR("CallStatusID")) = False Then
                intRecordStatusID = objDR("CallStatusID")
            Else
                intRecordStatusID = 0
            End If

            If IsDBNull(objDR("Company")) = False Then
                strCompany = objDR("Company")
            Else
                strCompany = ""
            End If
            If IsDBNull(objDR("CompanyIDGUID")) = False Then
                strCompanyIDGUID = objDR("CompanyIDGUID")
            Else
                strCompanyIDGUID = ""
            End If
            If IsDBNull(objDR("ContactIDGUID")) = False Then
                strContactIDGUID = objDR("ContactIDGUID")
            Else
                strContactIDGUID = ""
            End If

            If IsDBNull(objDR("FirstName")) = False Then
                strFirstName = objDR("FirstName")
            Else
                strFirstName = ""
            End If

            If IsDBNull(objDR("LastName")) = False Then
                strLastName = objDR("LastName")
            Else
                strLastName = ""
            End If

            If IsDBNull(objDR("State")) = False Then
                strState = objDR("State")
            Else
                strState = ""
            End If

            If IsDBNull(objDR("VehicleRego")) = False Then
                strVehicleRego = objDR("VehicleRego")
            Else
                strVehicleRego = ""
            End If

            If IsDBNull(objDR("UnitNumber")) = False Then
                strUnitNumber = objDR("UnitNumber")
            Else
                strUnitNumber = ""
            End If
        End If

        objDR.Close()
        objDR = Nothing
        objRecDB = Nothing

        Return boolRecExists
    End Function
    ''' <summary>
    ''' Writes the fields to tbl_ST_JourneyManagementRecords, using INSERT when no row has this
    ''' RecordID and UPDATE otherwise, and then keeps the matching call in step. On insert it logs a
    ''' new call from the call template, writes audit entries and builds confirmation mail text. On
    ''' update it copies requester fields onto the existing call and logs any differences. The
    ''' result depends only on the record write; failures on the new-call path go to ErrorMsg, and
    ''' those on the update path are not reported.
    ''' </summary>
    Public Function SetJourneyManagementRecord() As Boolean
        Dim boolUpdateSuccess As Boolean
        boolUpdateSuccess = False
        Dim objRecDB As SqlDatabase
        Dim intResult As Integer
        Dim intLogResult As Integer
        Dim intNumRec As Integer
        Dim objDR As SqlDataReader
        Dim strInsertColumns As String = String.Empty
        Dim strInsertValues As String = String.Empty
        Dim strUpdateValues As String = String.Empty
        Dim strSQL As String = String.Empty
        Dim strFindSQL As String

        intResult = 0
        intLogResult = 0
        intNumRec = 0

        Dim boolInsert As Boolean
        boolInsert = False

        ' GlobalSettings supplies the site ID, system labels, call tag text and region used for
        ' the call, the messages and the audit entries below.
        Dim objGS As New GlobalSettings
        'Open the DB
        objRecDB = New SqlDatabase(strConnectionString)
        'Check if we can update the record
        strFindSQL = "SELECT COUNT(RecordID) AS NumRec FROM tbl_ST_JourneyManagementRecords WHERE RecordID = " & intRecordID.ToString
        ' COUNT always returns one row, so NumRec is 0 exactly when the record is new. That one
        ' test chooses INSERT over UPDATE and also decides whether a new call is created.
        objDR = objRecDB.ExecuteReader(CommandType.Text, strFindSQL)
        intNumRec = 0
        If objDR.Read Then
            intNumRec = objDR("NumRec")
        End If
        If intNumRec = 0 Then
            boolInsert = True
        End If
        objDR.Close()
        objDR = Nothing
        If boolInsert = True Then
            ' Single quotes in each value are doubled so the text stays inside its SQL literal.
            ' For example, a company of O'Neil is written as N'O''Neil'.
            strInsertColumns = "(RecordID, Company, CompanyIDGUID, ContactIDGUID, FirstName, LastName, State, VehicleRego, UnitNumber)"
            strInsertValues = "(" & intRecordID.ToString & ", " & _
                "N'" & Replace(strCompany, "'", "''") & "', " & _
                "'" & Replace(strCompanyIDGUID, "'", "''") & "', " & _
                "'" & Replace(strContactIDGUID, "'", "''") & "', " & _
                "N'" & Replace(strFirstName, "'", "''") & "', " & _
                "N'" & Replace(strLastName, "'", "''") & "', " & _
                "N'" & Replace(strState, "'", "''") & "', " & _
                "N'" & Replace(strVehicleRego, "'", "''") & "', " & _
                "N'" & Replace(strUnitNumber, "'", "''") & "' )"
            strSQL = "INSERT INTO tbl_ST_JourneyManagementRecords " & strInsertColumns & " VALUES " & strInsertValues
        Else
            ' The UPDATE leaves RecordID alone and rewrites the other eight columns from the
            ' fields, so a field left as an empty string blanks its column.
            strUpdateValues = "UPDATE tbl_ST_JourneyManagementRecords " & _
                "Set Company = N'" & Replace(strCompany, "'", "''") & "', " & _
                "CompanyIDGUID = '" & Replace(strCompanyIDGUID, "'", "''") & "', " & _
                "ContactIDGUID = '" & Replace(strContactIDGUID, "'", "''") & "', " & _
                "FirstName = N'" & Replace(strFirstName, "'", "''") & "', " & _
                "LastName = N'" & Replace(strLastName, "'", "''") & "', " & _
                "State = N'" & Replace(strState, "'", "''") & "', " & _
                "VehicleRego = N'" & Replace(strVehicleRego, "'", "''") & "', " & _
                "UnitNumber = N'" & Replace(strUnitNumber, "'", "''") & "' " & _
                "WHERE RecordID = " & intRecordID.ToString
            strSQL = strUpdateValues
        End If

        ' intResult receives the number of rows affected. Only a nonzero count makes the method
        ' return True, even if the later call steps fail.
        intResult = 0
        'Save the record
        intResult = objRecDB.ExecuteNonQuery(CommandType.Text, strSQL)

        'Need to add a call into the Call queue if this is the first update on records
        Dim objCall As New CallDetails
        ' The call uses the same ID as the record, so the call saved below is the row that
        ' GetJourneyManagementRecord later joins to.
        objCall.ConnectionString = strConnectionString
        objCall.CallID = intRecordID

        ' Only the first save of a record creates a call. Later saves take the Else branch, which
        ' edits the call stored under the same ID.
        If boolInsert = True Then
            Dim objST_JMSettings As ST_JourneyManagementSettings
            objST_JMSettings = New ST_JourneyManagementSettings

            ' Without the settings there is no template ID, so no call is logged and only an error
            ' line is added. The record row has already been inserted by this point.
            If objST_JMSettings.LoadSettings Then
                Dim objCallTemplate As New CallTemplateDetails
                objCallTemplate.ConnectionString = strConnectionString
                objCallTemplate.TemplateID = objST_JMSettings.CallTemplateID

                ' The template supplies the queue, priority, requester details and text for the
                ' new call. Most call fields below are copied from it unchanged.
                If objCallTemplate.GetCallTemplateDetails Then
                    Dim objItnAction As New ActionDetails
                    Dim objQueue As New QueueDetails
                    Dim objUser As New UserDetails
                    Dim objTools As New SystemTools
                    Dim objOpenConf As New OpenConfirmation
                    Dim objMail As New MailUtil

                    objItnAction.ConnectionString = strConnectionString
                    objQueue.ConnectionString = strConnectionString
                    objUser.ConnectionString = strConnectionString
                    objTools.ConnectionString = strConnectionString
                    objOpenConf.ConnectionString = strConnectionString
                    objMail.ConnectionString = strConnectionString

                    Dim datDueDate As Date
                    datDueDate = Nothing

                    Dim intQueueID As Integer
                    Dim intPriorityID As Integer
                    intQueueID = 0
                    intPriorityID = 0

                    intQueueID = objCallTemplate.QueueID
                    intPriorityID = objCallTemplate.PriorityID

                    ' objUser and objQueue are loaded for names, addresses, signature and
                    ' notification flags. Their load results are not checked before use.
                    objUser.UserID = intHDUserID
                    objUser.GetUserDetails()

                    objQueue.QueueID = intQueueID
                    objQueue.GetQueueDetails()

                    ' CalcDueDate returns the due date as text. It is parsed in the invariant
                    ' culture with a fixed day/month/year, 24-hour pattern, so text in any other
                    ' layout makes ParseExact throw a FormatException after the record row has
                    ' been saved.
                    Dim objProv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
                    Dim strFormat As String = "dd/MM/yyyy HH:mm:ss"
                    datDueDate = Date.ParseExact(objTools.CalcDueDate(intQueueID, intPriorityID, Now(), -2), strFormat, objProv)

                    objCall.CallID = intRecordID
                    objCall.SiteID = objGS.SiteID
                    objCall.CallStatus = objCallTemplate.CallStatus
                    ' Status ID 2 is set directly, while the template's CallStatus text is still
                    ' copied.
                    objCall.CallStatusID = 2
                    objCall.CallType = objCallTemplate.CallType
                    objCall.CallTypeID = objCallTemplate.CallTypeID
                    ' The requester company, names and GUIDs come from this record, not from the
                    ' template.
                    objCall.CompanyName = Company
                    objCall.CompanyID = objCallTemplate.CompanyID
                    objCall.ContactID = objCallTemplate.ContactID
                    objCall.CompanyIDGUID = CompanyIDGUID
                    objCall.ContactIDGUID = ContactIDGUID
                    objCall.Computer = objCallTemplate.Computer
                    objCall.DateEntered = Date.Now()
                    objCall.Department = objCallTemplate.Department
                    objCall.Description = objCallTemplate.Description
                    objCall.Division = objCallTemplate.Division
                    objCall.DueDate = datDueDate
                    ' EstSolDate stays at the default date, which matches the empty Est Soln Date
                    ' line in the summary below.
                    objCall.EstSolDate = Nothing
                    objCall.Email = objCallTemplate.Email
                    objCall.FirstName = FirstName
                    objCall.HDUserFirstName = objUser.UserFirstName
                    ' The full name is the first and last name joined by one space; with both
                    ' empty it is a single space.
                    objCall.HDUserFullName = objUser.UserFirstName & " " & objUser.UserLastName
                    objCall.HDUserID = intHDUserID
                    objCall.HDUserLastName = objUser.UserLastName
                    objCall.Key1 = objCallTemplate.Key1
                    objCall.Key1Text = objCallTemplate.Key1Text
                    objCall.Key2 = objCallTemplate.Key2
                    objCall.Key3 = objCallTemplate.Key3
                    objCall.Key3Text = objCallTemplate.Key3Text
                    objCall.LastName = LastName
                    objCall.Location = objCallTemplate.Location
                    objCall.Phone = objCallTemplate.Phone
                    objCall.PriorityID = objCallTemplate.PriorityID
                    objCall.Problem = objCallTemplate.Problem
                    objCall.QueueID = objCallTemplate.QueueID
                    objCall.QueueName = objCallTemplate.QueueName
                    objCall.ReceivedBy = objCallTemplate.ReceivedBy
                    objCall.ReceivedByID = objCallTemplate.ReceivedByID
                    objCall.ReqCompanyName = objCallTemplate.ReqCompanyName
                    objCall.ReqCompanyID = objCallTemplate.ReqCompanyID
                    objCall.ReqContactID = objCallTemplate.ReqContactID
                    objCall.ReqCompanyIDGUID = objCallTemplate.ReqCompanyIDGUID
                    objCall.ReqContactIDGUID = objCallTemplate.ReqContactIDGUID
                    objCall.ReqComputer = objCallTemplate.ReqComputer
                    objCall.ReqDepartment = objCallTemplate.ReqDepartment
                    objCall.ReqDivision = objCallTemplate.ReqDivision
                    objCall.ReqEmail = objCallTemplate.ReqEmail
                    objCall.ReqFirstName = objCallTemplate.ReqFirstName
                    objCall.ReqLastName = objCallTemplate.ReqLastName
                    objCall.ReqLocation = objCallTemplate.ReqLocation
                    objCall.ReqPhone = objCallTemplate.ReqPhone
                    objCall.ReqUsername = objCallTemplate.ReqUsername
                    objCall.SkillGroupID = objCallTemplate.SkillGroupID
                    objCall.SkillGroupName = objCallTemplate.SkillGroupName
                    objCall.Solution = objCallTemplate.Solution
                    objCall.SolutionType = objCallTemplate.SolutionType
                    objCall.SolutionTypeID = objCallTemplate.SolutionTypeID
                    objCall.UserFirstName = objCallTemplate.UserFirstName
                    objCall.UserFullName = objCallTemplate.UserFullName
                    objCall.UserID = objCallTemplate.UserID
                    objCall.UserLastName = objCallTemplate.UserLastName
                    objCall.Username = objCallTemplate.Username
                    ' The call is saved open (ClosedOnCall False) and unlocked (CallLocked 0).
                    ' OpenNotificationOnLog copies the queue's OpenConfirmationOnAutoLog, the same
                    ' flag that sets intTaken for the confirmation entry below.
                    objCall.ClosedOnCall = False
                    objCall.CloseNotificationOnLog = False
                    objCall.OpenNotificationOnLog = objQueue.OpenConfirmationOnAutoLog
                    objCall.Notification = True
                    objCall.EmailNotification = False
                    objCall.CallLocked = 0

                    ' Audit entries and mail text are built only after the call is saved, because
                    ' they are keyed by its ID and MailUtil.GetCallDetails reloads the call by
                    ' that ID before ParseMailText runs.
                    If objCall.SetCallDetails() Then
                        Dim intTaken As Integer = 0
                        Dim strRecipient As String = String.Empty
                        Dim strSubject As String = String.Empty
                        Dim strMessage As String = String.Empty
                        Dim strAuditMsg As String = String.Empty
                        Dim intComm As Integer = 0
                        Dim intSiteID As Integer = objGS.SiteID


                        ' The summary is plain text with one "Label: value" line per field. Most
                        ' labels come from objGS.SysLabels, so their wording is set by
                        ' configuration; the priority is appended afterwards as its number.
                        strMessage = _
                            "" & objGS.SysLabels("SysLabel2") & ": " & objCall.CallID.ToString & vbNewLine & _
                            "Logged By: " & objCall.HDUserFullName & vbNewLine & _
                            objGS.SysLabels("SysLabel3") & ": " & objCall.Problem & vbNewLine & _
                            objGS.SysLabels("SysLabel4") & ": " & objCall.CallType & vbNewLine & _
                            "Received By: " & objCall.ReceivedBy & vbNewLine & _
                            objGS.SysLabels("SysLabel5") & ": " & objCall.Description & vbNewLine & _
                            objGS.SysLabels("SysLabel6") & ": " & objCall.SolutionType & vbNewLine & _
                            objGS.SysLabels("SysLabel7") & ": " & objCall.Solution & vbNewLine & _
                            objGS.SysLabels("SysLabel8") & ": " & objCall.QueueName & vbNewLine & _
                            objGS.SysLabels("SysLabel9") & ": " & objCall.SkillGroupName & vbNewLine & _
                            objGS.SysLabels("SysLabel10") & ": " & objCall.UserFullName & vbNewLine & _
                            objGS.SysLabels("SysLabel11") & ": "

                        Dim intPriority As Integer = objCall.PriorityID()
                        ' The due date is shown as day-month-year with dashes, a different layout
                        ' from the slash pattern used to parse it above. The Est Soln Date line is
                        ' always empty on this path.
                        strMessage = strMessage & intPriority.ToString() & vbNewLine & _
                            objGS.SysLabels("SysLabel12") & ": " & objCall.Key1Text & vbNewLine &
                            objGS.SysLabels("SysLabel13") & ": " & objCall.Key2Text & vbNewLine &
                            objGS.SysLabels("SysLabel14") & ": " & objCall.Key3Text & vbNewLine &
                            "Due Date: " & Format(objCall.DueDate, "dd-MM-yyyy HH:mm:ss") & vbNewLine & _
                            "Est Soln Date: " & "" & vbNewLine & _
                            "Primary Requestor " & vbNewLine & _
                            "Company: " & objCall.CompanyName & vbNewLine & _
                            "First Name: " & objCall.FirstName & vbNewLine & _
                            "Last Name: " & objCall.LastName & vbNewLine & _
                            "Email: " & objCall.Email & vbNewLine & _
                            "Phone: " & objCall.Phone & vbNewLine & _
                            objGS.SysLabels("SysLabel15") & ": " & objCall.Division & vbNewLine & _
                            objGS.SysLabels("SysLabel16") & ": " & objCall.Department & vbNewLine & _
                            objGS.SysLabels("SysLabel17") & ": " & objCall.Location & vbNewLine & _
                            objGS.SysLabels("SysLabel18") & ": " & objCall.Computer & vbNewLine & _
                            objGS.SysLabels("SysLabel19") & ": " & objCall.Username & vbNewLine & "Secondary Requestor " & vbNewLine & _
                            "Company: " & objCall.ReqCompanyName & vbNewLine & _
                            "First Name: " & objCall.ReqFirstName & vbNewLine & _
                            "Last Name: " & objCall.ReqLastName & vbNewLine & _
                            "Email: " & objCall.ReqEmail & vbNewLine & _
                            "Phone: " & objCall.ReqPhone & vbNewLine & _
                            objGS.SysLabels("SysLabel15") & ": " & objCall.ReqDivision & vbNewLine & _
                            objGS.SysLabels("SysLabel16") & ": " & objCall.ReqDepartment & vbNewLine & _
                            objGS.SysLabels("SysLabel17") & ": " & objCall.ReqLocation & vbNewLine & _
                            objGS.SysLabels("SysLabel18") & ": " & objCall.ReqComputer & vbNewLine & _
                            objGS.SysLabels("SysLabel19") & ": " & objCall.ReqUsername & vbNewLine

                        ' This first audit entry, type 20, records the summary under the help desk
                        ' user. Its result in intLogResult is overwritten by the later entries.
                        intLogResult = objItnAction.Update_AuditLog(intRecordID, 0, intSiteID, 20,
                                                      intHDUserID, strMessage, "", "", "", "",
                                                      objCall.Problem, "", "", 0, 0, 1, 1)

                        ' Open Confirmation
                        objOpenConf.QueueID = intQueueID
                        objOpenConf.SetOpenConfirmation()
                        If objQueue.PrimaryAddress <> "" Then
                            strRecipient = objQueue.PrimaryAddress
                        Else
                            strRecipient = ""
                        End If
                        ' The subject is the confirmation subject, a space, then CallTagPrefix,
                        ' the record ID and CallTagSuffix. With subject "Received", prefix "[",
                        ' suffix "]" and ID 42, it becomes "Received [42]". An empty confirmation
                        ' subject gives an empty subject with no tag.
                        If objOpenConf.Subject <> "" Then
                            strSubject = objOpenConf.Subject & " " & objGS.CallTagPrefix & intRecordID.ToString & objGS.CallTagSuffix
                        Else
                            strSubject = ""
                        End If

                        ' The queue signature, when present, is appended with no separator, so any
                        ' line break must already be part of the message or the signature.
                        strMessage = objOpenConf.Message
                        If objQueue.QueueSignature <> "" Then
                            strMessage = strMessage & objQueue.QueueSignature
                        End If
                        ' ParseMailText runs only when MailUtil can load the call; otherwise the
                        ' subject and message are logged as the raw template text.
                        If objMail.GetCallDetails(intRecordID) Then
                            strSubject = objMail.ParseMailText(strSubject, objGS.Region)
                            strMessage = objMail.ParseMailText(strMessage, objGS.Region)
                        End If
                        intComm = 21
                        strAuditMsg = objGS.SysLabels("SysLabel1") & " open confirmation"
                        ' intTaken is 1 when the queue sends open confirmations on auto-log and 0
                        ' otherwise. It goes in the second-to-last argument of the type 21 entry.
                        If objQueue.OpenConfirmationOnAutoLog = True Then
                            intTaken = 1
                        Else
                            intTaken = 0
                        End If
                        intLogResult = objItnAction.Update_AuditLog(intRecordID, 0, intSiteID, intComm,
                                                          intHDUserID, strAuditMsg, "", "", "", "", strSubject, strMessage, "", 0, 0, intTaken, 1)

                        ' Assign when it is assigned to a user or skill group
                        If objCall.UserID <> 0 Then

                            ' This block runs only when the call has a nonzero UserID, so a
                            ' template with a skill group but no user gets no type 25 entry.
                            ' Subject and message are built the same way as the confirmation, but
                            ' from the queue's CAA text.
                            If objQueue.CAASubject <> "" Then
                                strSubject = objQueue.CAASubject & " " & objGS.CallTagPrefix & intRecordID.ToString & objGS.CallTagSuffix
                            Else
                                strSubject = ""
                            End If

                            strMessage = objQueue.CAAMessage
                            If objQueue.QueueSignature <> "" Then
                                strMessage = strMessage & objQueue.QueueSignature
                            End If
                            If objMail.GetCallDetails(intRecordID) Then
                                strSubject = objMail.ParseMailText(strSubject, objGS.Region)
                                strMessage = objMail.ParseMailText(strMessage, objGS.Region)
                            End If
                            intComm = 25
                            strAuditMsg = objGS.SysLabels("SysLabel1") & " assignment alert"
                            ' Unlike the confirmation entry, this one is always logged with
                            ' intTaken set to 1.
                            intTaken = 1
                            intLogResult = objItnAction.Update_AuditLog(intRecordID, 0, intSiteID, _
                                                              intComm, intHDUserID, _
                                                              strAuditMsg, "", "", "", "", strSubject, _
                                                              strMessage, "", 0, 0, intTaken, 1)
                        End If
                    Else
                        ' The error text accumulates and is the only sign that the call was not
                        ' logged; the method can still return True.
                        Me.strErrorMsg = Me.strErrorMsg & "Failed to log Call" & vbNewLine
                    End If
                    objCallTemplate = Nothing
                    objItnAction = Nothing
                    objQueue = Nothing
                    objUser = Nothing
                    objTools = Nothing
                    objOpenConf = Nothing
                    objMail = Nothing
                Else
                    Me.strErrorMsg = Me.strErrorMsg & "Failed to load Call Temaplte" & vbNewLine
                End If
                objST_JMSettings = Nothing
            Else
                Me.strErrorMsg = Me.strErrorMsg & "Failed to load JM settings" & vbNewLine
            End If
        Else
            ' On the update path the existing call is loaded twice: once as an unchanged snapshot
            ' and once as the copy to edit and save, so old and new values can be compared.
            Dim objCallDetails As CallDetails
            objCallDetails = New CallDetails
            Dim objNewCallDetails As CallDetails
            objNewCallDetails = New CallDetails
            Dim objItnAction As ActionDetails
            objItnAction = New ActionDetails
            objCallDetails.ConnectionString = strConnectionString
            objNewCallDetails.ConnectionString = strConnectionString
            objItnAction.ConnectionString = strConnectionString

            objCallDetails.CallID = intRecordID
            objNewCallDetails.CallID = intRecordID
            ' In VB, And evaluates both operands, so both loads always run. The call is changed
            ' only when both succeed, and a failure is not reported.
            If objCallDetails.GetCallDetails() And objNewCallDetails.GetCallDetails() Then
                'update call details.
                objNewCallDetails.CompanyName = Company
                ' Only these five requester fields are changed. The GUIDs are saved by
                ' SetCallDetails below but are not in the comparison, so a change to the GUIDs
                ' alone leaves no audit entry.
                objNewCallDetails.CompanyIDGUID = CompanyIDGUID
                objNewCallDetails.ContactIDGUID = ContactIDGUID
                objNewCallDetails.FirstName = FirstName
                objNewCallDetails.LastName = LastName

                Dim strLogChanges As String = String.Empty
                'Check for differences
                If objNewCallDetails.CompanyName <> objCallDetails.CompanyName Or _
                    objNewCallDetails.Username <> objCallDetails.Username Or _
                    objNewCallDetails.FirstName <> objCallDetails.FirstName Or _
                    objNewCallDetails.LastName <> objCallDetails.LastName Or _
                    objNewCallDetails.Email <> objCallDetails.Email Or _
                    objNewCallDetails.Phone <> objCallDetails.Phone Or _
                    objNewCallDetails.Division <> objCallDetails.Division Or _
                    objNewCallDetails.Department <> objCallDetails.Department Or _
                    objNewCallDetails.Location <> objCallDetails.Location Or _
                    objNewCallDetails.Computer <> objCallDetails.Computer Then

                    'Log the update
                    strLogChanges = _
                        "The Primary Requestor has been updated from " & vbNewLine & vbNewLine & _
                        "Company: " & objCallDetails.CompanyName & vbNewLine & _
                        "First Name: " & objCallDetails.FirstName & vbNewLine & _
                        "LastName: " & objCallDetails.LastName & vbNewLine & _
                        "Email: " & objCallDetails.Email & vbNewLine & _
                        "Phone: " & objCallDetails.Phone & vbNewLine & _
                        CStr(objGS.SysLabels("SysLabel15")) & ": " & objCallDetails.Division & vbNewLine & _
                        CStr(objGS.SysLabels("SysLabel16")) & ": " & objCallDetails.Department & vbNewLine & _
                        CStr(objGS.SysLabels("SysLabel17")) & ": " & objCallDetails.Location & vbNewLine & _
                        CStr(objGS.SysLabels("SysLabel18")) & ": " & objCallDetails.Computer & vbNewLine & _
                        CStr(objGS.SysLabels("SysLabel19")) & ": " & objCallDetails.Username & vbNewLine & vbNewLine & _
                        "To " & vbNewLine & vbNewLine & _
                        "Company: " & objNewCallDetails.CompanyName & vbNewLine & _
                        "First Name: " & objNewCallDetails.FirstName & vbNewLine & _
                        "LastName: " & objNewCallDetails.LastName & vbNewLine & _
                        "Email: " & objNewCallDetails.Email & vbNewLine & _
                        "Phone: " & objNewCallDetails.Phone & vbNewLine & _
                        CStr(objGS.SysLabels("SysLabel15")) & ": " & objNewCallDetails.Division & vbNewLine & _
                        CStr(objGS.SysLabels("SysLabel16")) & ": " & objNewCallDetails.Department & vbNewLine & _
                        CStr(objGS.SysLabels("SysLabel17")) & ": " & objNewCallDetails.Location & vbNewLine & _
                        CStr(objGS.SysLabels("SysLabel18")) & ": " & objNewCallDetails.Computer & vbNewLine & _
                        CStr(objGS.SysLabels("SysLabel19")) & ": " & objNewCallDetails.Username & vbNewLine

                    ' This type 12 entry holds the requester block before and after the change.
                    ' Its result is not checked.
                    objItnAction.Update_AuditLog(intRecordID, 0, objGS.SiteID, 12,
                                                               intHDUserID, strLogChanges, "", "", "", "",
                                                               "", "", "", 0, 0, 1, 1)
                End If
                ' The edited call is saved whether or not anything differed.
                objNewCallDetails.SetCallDetails()
            End If

            objCallDetails = Nothing
            objNewCallDetails = Nothing
            objItnAction = Nothing
        End If
        objCall = Nothing
        ' The result comes only from the journey record write. If the INSERT or UPDATE touched a
        ' row, this returns True even when the template or the call could not be loaded.
        If intResult <> 0 Then
            boolUpdateSuccess = True
        End If


        objRecDB = Nothing
        Return boolUpdateSuccess
    End Function
    ''' <summary>
    ''' Counts tbl_Actions rows for this record with ActionStatusID 1 and returns True when there is
    ''' at least one. A record with no actions returns False. IsTimeToCloseJourney and
    ''' MarkRecordAsCancelled both depend on this test.
    ''' </summary>
    Public Function AreAnyTripsCompleted() As Boolean
        Dim boolTrips As Boolean
        boolTrips = False

        Dim objRecDB As SqlDatabase
        Dim intNumRec As Integer
        Dim objDR As SqlDataReader
        Dim strFindRecSQL As String
        strFindRecSQL = String.Empty

        intNumRec = 0
        'Open the DB
        objRecDB = New SqlDatabase(strConnectionString)

        strFindRecSQL = "SELECT COUNT(TaskID) AS NumRec FROM tbl_Actions WHERE RecordID = " & intRecordID.ToString & " AND ActionStatusID = 1"

        objDR = objRecDB.ExecuteReader(CommandType.Text, strFindRecSQL)
        intNumRec = 0
        If objDR.Read Then
            intNumRec = objDR("NumRec")
        End If
        If intNumRec > 0 Then
            boolTrips = True
        End If

        objDR.Close()
        objDR = Nothing
        objRecDB = Nothing
        Return boolTrips
    End Function
    ''' <summary>
    ''' Returns the latest DestinationTime among this record's trips, or the default Date when
    ''' nothing qualifies. The join matches on RecordID alone, so the status filter applies to the
    ''' whole record, not to each trip. One action in status 1–6, 8 or 9 lets every trip count,
    ''' while a record with no actions, or whose actions all have other statuses such as 7, gives
    ''' NULL.
    ''' </summary>
    Public Function GetFinalDestinationTime() As DateTime
        Dim datFinalDestinationTime As DateTime
        datFinalDestinationTime = Nothing

        Dim objRecDB As SqlDatabase
        Dim objDR As SqlDataReader
        Dim strNumOpenTripsSQL As String
        strNumOpenTripsSQL = String.Empty

        'Open the DB
        objRecDB = New SqlDatabase(strConnectionString)

        strNumOpenTripsSQL = "SELECT MAX(dbo.tbl_ST_JourneyManagementRecordTrips.DestinationTime) AS FinalDestinationTime " & _
                        "FROM dbo.tbl_ST_JourneyManagementRecordTrips LEFT OUTER JOIN dbo.tbl_Actions ON dbo.tbl_ST_JourneyManagementRecordTrips.RecordID " & _
                        "= dbo.tbl_Actions.RecordID " & _
                        "WHERE (dbo.tbl_ST_JourneyManagementRecordTrips.RecordID = " & intRecordID.ToString & ") AND (dbo.tbl_Actions.ActionStatusID IN (1, 2, 3, 4, 5, 6, 8, 9))"

        objDR = objRecDB.ExecuteReader(CommandType.Text, strNumOpenTripsSQL)
        If objDR.Read Then
            ' MAX returns one row holding NULL when nothing qualifies, so this null check, not
            ' Read, is what detects an empty result.
            If IsDBNull(objDR("FinalDestinationTime")) = False Then
                datFinalDestinationTime = objDR("FinalDestinationTime")
            End If
        End If
        objDR.Close()
        objDR = Nothing
        objRecDB = Nothing

        Return datFinalDestinationTime
    End Function
    ''' <summary>
    ''' Sets the call's due date and writes a type 5 entry with the old and new values when the date
    ''' changes; it always returns True. The unchanged copy supplies the old date, and if either
    ''' load fails nothing is saved. Passing the default Date, which GetFinalDestinationTime returns
    ''' when no trip qualifies, skips the entry but still calls SetCallDetails with that value.
    ''' </summary>
    Public Function UpdateDueDate(ByVal datDueDate As DateTime) As Boolean
        'Need to update the call and action record
        Dim objGS As New GlobalSettings
        'Update the original call record due date
        Dim objCall As New CallDetails
        Dim objNewCall As New CallDetails
        Dim objItnAction As New ActionDetails
        objCall.ConnectionString = strConnectionString
        objNewCall.ConnectionString = strConnectionString
        objItnAction.ConnectionString = strConnectionString

        objCall.CallID = intRecordID
        objNewCall.CallID = intRecordID
        If objCall.GetCallDetails() And objNewCall.GetCallDetails() Then
            'update Due Date.
            objNewCall.DueDate = datDueDate

            Dim strLogChanges As String = String.Empty
            'Check for a difference in due date.
            If objNewCall.DueDate <> Nothing AndAlso objNewCall.DueDate <> objCall.DueDate Then

                'Log the update in the comment
                strLogChanges = "Due Date updated from " & objCall.DueDate.ToString & " to " & objNewCall.DueDate.ToString

                objItnAction.Update_AuditLog(intRecordID, 0, objGS.SiteID, 5, _
                    intHDUserID, strLogChanges, "", "", "", "", _
                    "", "", "", 0, 0, 1, 1)
            End If
            ' SetCallDetails runs even when the date is unchanged, writing back the values just
            ' loaded.
            objNewCall.SetCallDetails()
        End If
        objCall = Nothing
        objNewCall = Nothing
        objItnAction = Nothing

        Return True
    End Function
    ''' <summary>
    ''' Returns True only when the record has at least one action, no action has ActionStatusID 2,
    ''' 3, 4 or 5, and at least one has status 1. For example, statuses {1, 6} give True, {1, 3}
    ''' give False, and {6, 7} give False because no action has status 1. It only reports;
    ''' CloseJourneyManagementRecord does the closing.
    ''' </summary>
    Public Function IsTimeToCloseJourney() As Boolean
        Dim boolCloseJourney As Boolean
        boolCloseJourney = False

        Dim objRecDB As SqlDatabase
        Dim intNumRec As Integer
        Dim objDR As SqlDataReader
        Dim strFindRecSQL As String
        strFindRecSQL = String.Empty

        intNumRec = 0
        'Open the DB
        objRecDB = New SqlDatabase(strConnectionString)

        'Check for atleast one trip
        strFindRecSQL = "SELECT COUNT(TaskID) AS NumRec FROM tbl_Actions WHERE RecordID = " & intRecordID.ToString

        objDR = objRecDB.ExecuteReader(CommandType.Text, strFindRecSQL)
        intNumRec = 0
        If objDR.Read Then
            intNumRec = objDR("NumRec")
        End If
        If intNumRec > 0 Then
            ' The first reader is closed before objDR is reused, so the final Close below acts on
            ' whichever reader is current.
            objDR.Close()
            'Now check for any trips that are open, on hold or have not been put into the queue
            strFindRecSQL = "SELECT COUNT(TaskID) AS NumRec FROM tbl_Actions WHERE RecordID = " & intRecordID.ToString & " AND ActionStatusID IN (2, 3, 4, 5)"
            objDR = objRecDB.ExecuteReader(CommandType.Text, strFindRecSQL)
            intNumRec = 0
            If objDR.Read Then
                intNumRec = objDR("NumRec")
            End If
            ' A zero count also holds when every action is in a status outside 2–5, such as 6. The
            ' status-1 check below is what stops a journey closing when all its actions are in
            ' those other states.
            If intNumRec = 0 Then
                'Check that there is at least one completed trip
                If AreAnyTripsCompleted() Then
                    boolCloseJourney = True
                End If
            End If

        End If
        objDR.Close()
        objDR = Nothing
        objRecDB = Nothing
        Return boolCloseJourney
    End Function
    ''' <summary>
    ''' Sets the call's status to 6 and writes a type 17 status-change entry, but only when no
    ''' action has status 1, the call loads, and its status is not already 3, 6, 8 or 9. It always
    ''' returns True, so the result does not show whether the status changed. No CallDetails save
    ''' follows, so the call's other fields are left as they were.
    ''' </summary>
    Public Function MarkRecordAsCancelled() As Boolean
        Dim objGS As New GlobalSettings
        Dim objCall As New CallDetails
        objCall.ConnectionString = strConnectionString

        objCall.CallID = intRecordID
        If AreAnyTripsCompleted() = False Then
            If objCall.GetCallDetails() Then
                ' This is the same status set as IsReadOnly, but it is checked against the freshly
                ' loaded call instead of RecordStatusID, so it does not depend on an earlier
                ' GetJourneyManagementRecord.
                If objCall.CallStatusID <> 3 And objCall.CallStatusID <> 6 And objCall.CallStatusID <> 8 And objCall.CallStatusID <> 9 Then
                    Dim objItnAction As New ActionDetails
                    objItnAction.ConnectionString = strConnectionString

                    Dim strLogChanges As String = String.Empty

                    'Update the record status
                    Update_CallStatus(intRecordID, objGS.SiteID, 6)

                    'Log that the record is cancelled
                    strLogChanges = CStr(objGS.SysLabels("SysLabel1")) & " Status changed from " & objGS.SysCallStatus(objCall.CallStatusID).ToString & " to " & objGS.SysCallStatus(6).ToString

                    ' The message takes the old status from objCall, which still holds the value
                    ' loaded before Update_CallStatus ran. SysCallStatus turns both IDs into their
                    ' configured names.
                    objItnAction.Update_AuditLog(intRecordID, 0, objGS.SiteID, 17, _
                        intHDUserID, strLogChanges, "", "", "", "", _
                        "", "", "", 0, 0, 1, 1)
                    strLogChanges = Nothing
                    objItnAction = Nothing
                End If
            End If
            objCall = Nothing
        End If
        Return True
    End Function
    ''' <summary>
    ''' Closes the call with status 3 unless it already has that status. It writes the status and
    ''' Closed time through Update_CallStatus, logs a type 17 entry, then saves the edited copy. A
    ''' call in status 6, 8 or 9 is still closed, since only 3 is checked. It always returns True
    ''' and does nothing when either load fails.
    ''' </summary>
    Public Function CloseJourneyManagementRecord() As Boolean
        Dim objGS As New GlobalSettings
        'Update the original call record
        Dim objCall As New CallDetails
        Dim objNewCall As New CallDetails
        Dim objItnAction As New ActionDetails
        objCall.ConnectionString = strConnectionString
        objNewCall.ConnectionString = strConnectionString
        objItnAction.ConnectionString = strConnectionString

        objCall.CallID = intRecordID
        objNewCall.CallID = intRecordID
        If objCall.GetCallDetails() And objNewCall.GetCallDetails() Then
            'Update
            If objCall.CallStatusID <> 3 Then
                ' objNewCall gets status 3 and a close time, so the later SetCallDetails save
                ' carries status 3 rather than the status it was loaded with. The two Closed
                ' values are taken from local time a moment apart.
                objNewCall.Closed = Date.Now
                objNewCall.CallStatusID = 3

                Dim strLogChanges As String = String.Empty
                Dim strLogResult As String = String.Empty

                'Update the record status
                Update_CallStatus(intRecordID, objGS.SiteID, 3)

                'Log that the record is closed
                strLogChanges = CStr(objGS.SysLabels("SysLabel1")) & " Status changed from " & objGS.SysCallStatus(objCall.CallStatusID).ToString & " to " & objGS.SysCallStatus(3).ToString

                objItnAction.Update_AuditLog(intRecordID, 0, objGS.SiteID, 17, _
                    intHDUserID, strLogChanges, "", "", "", "", _
                    "", "", "", 0, 0, 1, 1)
                strLogChanges = Nothing
                objItnAction = Nothing

                'Save the record
                objNewCall.SetCallDetails()
            End If
        End If
        objCall = Nothing
        objNewCall = Nothing
        objItnAction = Nothing
        Return True
    End Function
    ''' <summary>
    ''' Returns True when RecordStatusID is 3, 6, 8 or 9. It reads the value cached by
    ''' GetJourneyManagementRecord, so on a new object, or before loading, the status is 0 and the
    ''' record counts as editable.
    ''' </summary>
    Public Function IsReadOnly() As Boolean
        Dim boolReadOnly As Boolean = False

        If RecordStatusID = 3 Or RecordStatusID = 6 Or RecordStatusID = 8 Or RecordStatusID = 9 Then
            boolReadOnly = True
        End If

        Return boolReadOnly
    End Function
    ''' <summary>
    ''' Writes the status directly to tbl_Calls for the given call. It also sets SysReplication to 2
    ''' raised to the site ID and, for status 3, the Closed column. It uses its arguments rather
    ''' than RecordID, and always returns True.
    ''' </summary>
    Public Function Update_CallStatus(ByVal intCallID As Integer, _
        ByVal intSiteID As Integer, ByVal intCallStatusID As Integer) As Boolean

        'Declarations
        Dim objID As SqlDatabase
        Dim strSQL As String = String.Empty
        Dim intResult As Integer = 0
        ' 2 ^ intSiteID gives one bit per site: site 0 gives 1, site 3 gives 8 and site 5 gives
        ' 32. CInt converts the Double result and overflows once intSiteID reaches 31.
        Dim intReplication As Integer = 0

        'Calculate the replication value
        intReplication = CInt(2 ^ intSiteID)

        'Instantiate DB connection
        objID = New SqlDatabase(strConnectionString)

        'Build SQL Statement
        strSQL = "UPDATE tbl_Calls Set SysReplication = " & intReplication.ToString & _
            ", CallStatusID = " & intCallStatusID.ToString
        If intCallStatusID = 3 Then
            ' Closed is stamped with local time. The invariant culture keeps the slashes and colons
            ' as written, whatever the current culture.
            strSQL = strSQL & ", Closed = '" & Date.Now().ToString("yyyy/MM/dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "'"
        End If
        ' For call 42 on site 3 with status 3, the statement reads UPDATE tbl_Calls Set
        ' SysReplication = 8, CallStatusID = 3, Closed = '<local time>' WHERE CallID = 42.
        strSQL = strSQL & " WHERE CallID = " & intCallID.ToString

        ' The affected-row count is kept but does not change the return value, so a CallID with no
        ' row still returns True.
        intResult = objID.ExecuteNonQuery(CommandType.Text, strSQL)

        objID = Nothing

        Return True
    End Function

#End Region

End Class
