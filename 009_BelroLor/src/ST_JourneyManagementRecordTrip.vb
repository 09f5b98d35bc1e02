' Loads and saves one trip row of a journey management record in
' tbl_ST_JourneyManagementRecordTrips, keyed by TripID, and keeps the linked task in step with it.
' The caller fills the properties, at least ConnectionString, TripID and RecordID, before calling
' any method. GetJourneyManagementRecordTrip reads the row back into the same fields.
' SetJourneyManagementRecordTrip either inserts the row and builds a task with escalations from
' the configured template, or updates the row and the existing task, and then refreshes the parent
' record's due date. MarkRecordAsDuress and MarkRecordAsCompleted move that task to a new status
' and may close the journey. TripID is also used as the TaskID of the task that belongs to the
' trip.
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Public Class ST_JourneyManagementRecordTrip

#Region "Variables Declaration"

    ''' <summary>
    ''' Every method opens its own SqlDatabase from this string, so it must be set before any call.
    ''' </summary>
    Private strConnectionString As String

    ''' <summary>
    ''' Copied onto task objects and audit entries as the user who made the change.
    ''' </summary>
    Private intHDUserID As Integer

    ''' <summary>
    ''' Parent record key; it scopes the SeqNum numbering when a trip is first inserted.
    ''' </summary>
    Private intRecordID As Integer
    ''' <summary>
    ''' Key of the trip row and also the TaskID of its task in tbl_Actions, so one value ties the
    ''' two together.
    ''' </summary>
    Private intTripID As Integer
    ''' <summary>
    ''' Position of the trip within its record, assigned only on first insert as the record's
    ''' highest SeqNum plus one.
    ''' </summary>
    Private intSeqNum As Integer
    Private intDepartureLocationID As Integer
    Private strDepartureLocation As String
    ''' <summary>
    ''' An unset Date equals #12:00:00 AM# (the Date default), and the code treats that value as "no
    ''' time given". It is written to SQL as NULL and skipped in duration and logged-date logic.
    ''' </summary>
    Private datDepartureTime As Date
    Private intDestinationLocationID As Integer
    Private strDestinationLocation As String
    Private datDestinationTime As Date
    ''' <summary>
    ''' Only a cache for the TripDuration getter, which recomputes it on every read, so the column
    ''' value loaded by GetJourneyManagementRecordTrip is replaced as soon as the property is read.
    ''' </summary>
    Private intTripDuration As Integer

    ''' <summary>
    ''' Messages are appended with a trailing newline and never cleared here, so one instance
    ''' collects every failure until the caller resets it.
    ''' </summary>
    Private strErrorMsg As String

#End Region

#Region "Properties"

    Public Property ConnectionString() As String
        Get
            Return strConnectionString
        End Get
        Set(ByVal value As String)
            strConnectionString = value
        End Set
    End Property

    Public Property HDUserID() As Integer
        Get
            Return intHDUserID
        End Get
        Set(ByVal value As Integer)
            intHDUserID = value
        End Set
    End Property

    Public Property RecordID() As Integer
        Get
            Return intRecordID
        End Get
        Set(ByVal value As Integer)
            intRecordID = value
        End Set
    End Property

    Public Property TripID() As Integer
        Get
            Return intTripID
        End Get
        Set(ByVal value As Integer)
            intTripID = value
        End Set
    End Property

    Public Property SeqNum() As Integer
        Get
            Return intSeqNum
        End Get
        Set(ByVal value As Integer)
            intSeqNum = value
        End Set
    End Property

    Public Property DepartureLocationID() As Integer
        Get
            Return intDepartureLocationID
        End Get
        Set(ByVal value As Integer)
            intDepartureLocationID = value
        End Set
    End Property

    Public Property DepartureLocation() As String
        Get
            Return strDepartureLocation
        End Get
        Set(ByVal value As String)
            strDepartureLocation = value
        End Set
    End Property

    ''' <summary>
    ''' Exposed as String over a Date field: reads convert the Date to text, and writes convert text
    ''' with CDate rules, so a string that cannot be read as a date throws InvalidCastException.
    ''' </summary>
    Public Property DepartureTime() As String
        Get
            Return datDepartureTime
        End Get
        Set(ByVal value As String)
            datDepartureTime = value
        End Set
    End Property

    Public Property DestinationLocationID() As Integer
        Get
            Return intDestinationLocationID
        End Get
        Set(ByVal value As Integer)
            intDestinationLocationID = value
        End Set
    End Property

    Public Property DestinationLocation() As String
        Get
            Return strDestinationLocation
        End Get
        Set(ByVal value As String)
            strDestinationLocation = value
        End Set
    End Property

    ''' <summary>
    ''' Same String-over-Date conversion as DepartureTime; this value also becomes the task's
    ''' DueDate and its first escalation trigger when the trip is saved.
    ''' </summary>
    Public Property DestinationTime() As String
        Get
            Return datDestinationTime
        End Get
        Set(ByVal value As String)
            datDestinationTime = value
        End Set
    End Property

    ''' <summary>
    ''' Duration in whole minutes between departure and destination, worked out fresh on every read.
    ''' </summary>
    Public ReadOnly Property TripDuration() As Integer
        Get
            ' Both times must be set. For example, 08:00 to 10:30 gives 150, and if the
            ' destination is earlier than the departure the result is negative. If either time is
            ' unset the duration is 0.
            If datDepartureTime <> #12:00:00 AM# And datDestinationTime <> #12:00:00 AM# Then
                intTripDuration = DateDiff(DateInterval.Minute, datDepartureTime, datDestinationTime)
            Else
                intTripDuration = 0
            End If

            Return intTripDuration
        End Get
    End Property

    ''' <summary>
    ''' Other methods append to this through the property as well as through the field.
    ''' </summary>
    Public Property ErrorMsg() As String
        Get
            Return strErrorMsg
        End Get
        Set(ByVal strValue As String)
            strErrorMsg = strValue
        End Set
    End Property

#End Region

#Region "JM Record Trip public methods"

    ''' <summary>
    ''' Fills the fields from the trip row whose TripID matches intTripID and returns True when a
    ''' row is found. With no row it returns False and leaves every field as it was.
    ''' </summary>
    Public Function GetJourneyManagementRecordTrip() As Boolean
        Dim blnReturn As Boolean = False

        Dim oDatabase As SqlDatabase
        Dim oDataReader As SqlDataReader
        Dim strSQL As String = String.Empty

        ' Only TripID has to be set first; RecordID and the rest are overwritten from the row.
        oDatabase = New SqlDatabase(strConnectionString)

        ' The locations table is joined twice. The unaliased copy resolves DestinationLocationID
        ' and tbl_ST_Locations_1 resolves DepartureLocationID. Both are LEFT OUTER joins, so a
        ' missing location still returns the trip with a NULL name.
        strSQL = "SELECT dbo.tbl_ST_JourneyManagementRecordTrips.RecordID, " _
            & "dbo.tbl_ST_JourneyManagementRecordTrips.TripID, " _
            & "dbo.tbl_ST_JourneyManagementRecordTrips.SeqNum, " _
            & "dbo.tbl_ST_JourneyManagementRecordTrips.DepartureLocationID, " _
            & "dbo.tbl_ST_JourneyManagementRecordTrips.DepartureTime, " _
            & "dbo.tbl_ST_JourneyManagementRecordTrips.DestinationLocationID, " _
            & "dbo.tbl_ST_JourneyManagementRecordTrips.DestinationTime, " _
            & "dbo.tbl_ST_JourneyManagementRecordTrips.TripDuration, " _
            & "tbl_ST_Locations_1.Location AS DepartureLocation, " _
            & "dbo.tbl_ST_Locations.Location AS DestinationLocation " _
            & "FROM " _
            & "dbo.tbl_ST_JourneyManagementRecordTrips LEFT OUTER JOIN " _
            & "dbo.tbl_ST_Locations ON dbo.tbl_ST_JourneyManagementRecordTrips.DestinationLocationID = dbo.tbl_ST_Locations.LocationID LEFT OUTER JOIN " _
            & "dbo.tbl_ST_Locations AS tbl_ST_Locations_1 ON dbo.tbl_ST_JourneyManagementRecordTrips.DepartureLocationID = tbl_ST_Locations_1.LocationID " _
            & "WHERE TripID = " & intTripID.ToString

        oDataReader = oDatabase.ExecuteReader(CommandType.Text, strSQL)

        ' Only the first row is read; the query is expected to match one trip.
        If oDataReader.Read() Then
            blnReturn = True

            ' Every column is checked for DBNull before conversion. NULL ids and the duration
            ' become 0, NULL names become empty strings, and NULL times become the unset Date.
            If Not IsDBNull(oDataReader("RecordID")) Then
                intRecordID = CInt(oDataReader("RecordID"))
            Else
                intRecordID = 0
            End If

            If Not IsDBNull(oDataReader("SeqNum")) Then
                intSeqNum = CInt(oDataReader("SeqNum"))
            Else
                intSeqNum = 0
            End If

            If Not IsDBNull(oDataReader("DepartureLocationID")) Then
                intDepartureLocationID = CInt(oDataReader("DepartureLocationID"))
            Else
                intDepartureLocationID = 0
            End If

            ' A NULL time becomes Nothing, which equals #12:00:00 AM#, so later saves write it
            ' back as NULL.
            If Not IsDBNull(oDataReader("DepartureTime")) Then
                datDepartureTime = CDate(oDataReader("DepartureTime"))
            Else
                datDepartureTime = Nothing
            End If

            If Not IsDBNull(oDataReader("DestinationLocationID")) Then
                intDestinationLocationID = CInt(oDataReader("DestinationLocationID"))
            Else
                intDestinationLocationID = 0
            End If

            If Not IsDBNull(oDataReader("DestinationTime")) Then
                datDestinationTime = CDate(oDataReader("DestinationTime"))
            Else
                datDestinationTime = Nothing
            End If

            If Not IsDBNull(oDataReader("DepartureLocation")) Then
                strDepartureLocation = CStr(oDataReader("DepartureLocation"))
            Else
                strDepartureLocation = ""
            End If

            ' Stored only in the cache field; reading TripDuration recomputes it from the two
            ' times.
            If Not IsDBNull(oDataReader("TripDuration")) Then
                intTripDuration = CInt(oDataReader("TripDuration"))
            Else
                intTripDuration = 0
            End If

            If Not IsDBNull(oDataReader("DestinationLocation")) Then
                strDestinationLocation = CStr(oDataReader("DestinationLocation"))
            Else
                strDestinationLocation = ""
            End If

        End If
        ' The reader is closed whether or not a row was found, which releases its connection.
        oDataReader.Close()
        oDataReader = Nothing
        oDatabase = Nothing

        Return blnReturn
    End Function

    ''' <summary>
    ''' Saves the trip and its task. The first save of a TripID inserts the row and creates the task
    ''' and escalations from a template; later saves update the row, the task due date, trigger 1
    ''' and the logged date. Both paths then refresh the parent record's due date. The result
    ''' reports only whether the INSERT or UPDATE changed a row.
    ''' </summary>
    Public Function SetJourneyManagementRecordTrip() As Boolean
        Dim blnReturn As Boolean
        Dim blnFirstTrip As Boolean

        Dim datDueDate As DateTime

        Dim oDatabase As SqlDatabase

        Dim intAffectedRecord As Integer
        Dim intNumRec As Integer
        Dim intEnterLogEntry As Integer

        Dim oDataReader As SqlDataReader
        Dim oGlobal As AlreRen.belroLor.Library.GlobalSettings
        Dim oJMRecord As ST_JourneyManagementRecord

        Dim oJMSettings As ST_JourneyManagementSettings
        Dim strSQL As String = String.Empty
        Dim oActionTemplateDetails As AlreRen.belroLor.Library.ActionTemplateDetails
        Dim intTrigger1RelativeTo As Integer
        Dim intTrigger1RelativeTime As Integer
        Dim intTrigger2RelativeTo As Integer
        Dim intTrigger2RelativeTime As Integer
        Dim intTrigger3RelativeTo As Integer
        Dim intTrigger3RelativeTime As Integer
        Dim intTrigger4RelativeTo As Integer
        Dim intTrigger4RelativeTime As Integer
        Dim intTrigger5RelativeTo As Integer
        Dim intTrigger5RelativeTime As Integer
        Dim oTaskDetails As AlreRen.belroLor.Library.TaskDetails
        Dim strTrigger1Recipients As String
        Dim strTrigger2Recipients As String
        Dim strTrigger3Recipients As String
        Dim strTrigger4Recipients As String
        Dim strTrigger5Recipients As String

        Dim datTrigger1 As DateTime
        Dim datTrigger2 As DateTime
        Dim datTrigger3 As DateTime
        Dim datTrigger4 As DateTime
        Dim datTrigger5 As DateTime

        Dim oActionDetails As AlreRen.belroLor.Library.ActionDetails
        Dim oTaskDetailsBefore As AlreRen.belroLor.Library.TaskDetails
        Dim oTaskDetailsAfter As AlreRen.belroLor.Library.TaskDetails

        Dim strFields As String = String.Empty
        Dim strValues As String = String.Empty
        Dim strSRSSQL As String = String.Empty
        intAffectedRecord = 0
        intNumRec = 0
        intEnterLogEntry = 0
        blnReturn = False
        ' The method starts by assuming a first save and switches to update mode once an existing
        ' row for the TripID is counted.
        blnFirstTrip = True

        oGlobal = New AlreRen.belroLor.Library.GlobalSettings
        ' This one connection serves the count, the insert or update, and the escalation read.
        oDatabase = New SqlDatabase(strConnectionString)

        'We need to find out if we have created a opening log entry for this trip
        strSRSSQL = "SELECT COUNT(TripID) AS NumRec FROM tbl_ST_JourneyManagementRecordTrips WHERE TripID = " & intTripID.ToString
        oDataReader = oDatabase.ExecuteReader(CommandType.Text, strSRSSQL)

        intNumRec = 0
        ' COUNT always returns one row, so a missing trip shows up as 0 and keeps blnFirstTrip
        ' True.
        If oDataReader.Read Then
            If Not IsDBNull(oDataReader("NumRec")) Then
                intNumRec = CInt(oDataReader("NumRec"))
            End If
        End If
        If intNumRec <> 0 Then
            blnFirstTrip = False
        End If

        oDataReader.Close()

        ' In insert mode the new SeqNum is one past the highest in the same record. With rows 1
        ' and 2 it becomes 3; with none, MAX returns NULL, intSeqNum stays 0 and becomes 1.
        If blnFirstTrip = True Then
            'First, we have to create an opening log entry for this trip
            strSRSSQL = "SELECT Max(SeqNum) AS MaxSeqNum FROM tbl_ST_JourneyManagementRecordTrips WHERE RecordID = " & intRecordID.ToString
            oDataReader = oDatabase.ExecuteReader(CommandType.Text, strSRSSQL)

            intSeqNum = 0
            If oDataReader.Read Then
                If Not IsDBNull(oDataReader("MaxSeqNum")) Then
                    intSeqNum = CInt(oDataReader("MaxSeqNum"))
                End If
            End If
            ' The computed value is also left in the SeqNum property for the caller to read.
            intSeqNum = intSeqNum + 1
            oDataReader.Close()

            strFields = "(RecordID, TripID, SeqNum, DepartureLocationID, DestinationLocationID, DepartureTime, DestinationTime, TripDuration)"

            ' Ids go in as plain numbers; times are added below, either quoted in yyyy/MM/dd
            ' HH:mm:ss form or as NULL.
            strValues = "(" & intRecordID.ToString & ", " & intTripID.ToString & ", " & intSeqNum.ToString & ", " & intDepartureLocationID.ToString & ", " & intDestinationLocationID.ToString & ", "

            ' An unset departure time is stored as NULL rather than as the default Date.
            If datDepartureTime = #12:00:00 AM# Then
                strValues = strValues & "NULL, "
            Else
                strValues = strValues & "'" & Format(datDepartureTime, "yyyy/MM/dd HH:mm:ss") & "', "
            End If

            If datDestinationTime = #12:00:00 AM# Then
                strValues = strValues & "NULL, "
            Else
                strValues = strValues & "'" & Format(datDestinationTime, "yyyy/MM/dd HH:mm:ss") & "', "
            End If

            ' Stored through the TripDuration property, so the column always matches the two times
            ' being saved, or 0 if either is unset.
            strValues = strValues & (TripDuration).ToString & ")"

            'Insert Record
            strSRSSQL = "INSERT INTO tbl_ST_JourneyManagementRecordTrips " & strFields & " VALUES " & strValues
        Else
            ' In update mode RecordID and SeqNum are left alone; only locations, times and
            ' duration change, matched by TripID.
            strSRSSQL = "UPDATE tbl_ST_JourneyManagementRecordTrips Set DepartureLocationID = " & intDepartureLocationID.ToString & ", DestinationLocationID = " & intDestinationLocationID.ToString & ", "

            If datDepartureTime = #12:00:00 AM# Then
                strSRSSQL = strSRSSQL & "DepartureTime = NULL, "
            Else
                strSRSSQL = strSRSSQL & "DepartureTime = '" & Format(datDepartureTime, "yyyy/MM/dd HH:mm:ss") & "', "
            End If

            If datDestinationTime = #12:00:00 AM# Then
                strSRSSQL = strSRSSQL & "DestinationTime = NULL, "
            Else
                strSRSSQL = strSRSSQL & "DestinationTime = '" & Format(datDestinationTime, "yyyy/MM/dd HH:mm:ss") & "', "
            End If

            ' Duration is recomputed here too, so editing either time keeps the stored minutes
            ' consistent.
            strSRSSQL = strSRSSQL & "TripDuration = " & (TripDuration).ToString & " WHERE TripID = " & intTripID.ToString
        End If

        intAffectedRecord = 0

        ' Returns the number of rows changed, which decides the method's Boolean result at the
        ' end.
        intAffectedRecord = oDatabase.ExecuteNonQuery(CommandType.Text, strSRSSQL)

        ' This object is replaced inside the first-save branch and is not used on the update path.
        oTaskDetails = New AlreRen.belroLor.Library.TaskDetails()
        oTaskDetails.ConnectionString = strConnectionString
        oTaskDetails.RecordID = intRecordID
        oTaskDetails.TaskID = intTripID

        If blnFirstTrip = True Then
            'We only create a Task for the first trip (when you create the Journey Management record)

            ' get task template
            oJMSettings = New ST_JourneyManagementSettings()

            ' If the settings or the template cannot be loaded, the trip row is still saved but no
            ' task is created; only ErrorMsg records why.
            If oJMSettings.LoadSettings = True Then
                oActionTemplateDetails = New AlreRen.belroLor.Library.ActionTemplateDetails()

                oActionTemplateDetails.ConnectionString = strConnectionString
                oActionTemplateDetails.TemplateID = oJMSettings.TaskTemplateID

                If oActionTemplateDetails.GetActionTemplateDetails() = True Then

                    ' create journey management task and task escalations from template
                    oTaskDetails = New AlreRen.belroLor.Library.TaskDetails()

                    oTaskDetails.ConnectionString = strConnectionString
                    oTaskDetails.RecordID = intRecordID
                    ' RecordTypeID 1 and ActionStatusID 3 are fixed values for every task made
                    ' here; the other fields are copied from the template.
                    oTaskDetails.RecordTypeID = 1
                    oTaskDetails.TaskID = intTripID
                    oTaskDetails.ActionCustom1ID = oActionTemplateDetails.ActionCustom1ID
                    oTaskDetails.ActionCustom2ID = oActionTemplateDetails.ActionCustom2ID
                    oTaskDetails.ActionCustom3ID = oActionTemplateDetails.ActionCustom3ID
                    oTaskDetails.ActionDescription = oActionTemplateDetails.ActionDescription
                    oTaskDetails.ActionStatusID = 3
                    oTaskDetails.ActionTitle = oActionTemplateDetails.ActionTitle
                    oTaskDetails.ActionTypeID = oActionTemplateDetails.ActionTypeID
                    oTaskDetails.AssignedToCompanyID = oActionTemplateDetails.AssignedToCompanyID
                    oTaskDetails.AssignedToCompanyIDGUID = oActionTemplateDetails.AssignedToCompanyIDGUID
                    oTaskDetails.AssignedToContactID = oActionTemplateDetails.AssignedToContactID
                    oTaskDetails.AssignedToContactIDGUID = oActionTemplateDetails.AssignedToContactIDGUID
                    oTaskDetails.AssignedToCompanyName = oActionTemplateDetails.AssignedToCompanyName
                    oTaskDetails.AssignedToFirstName = oActionTemplateDetails.AssignedToFirstName
                    oTaskDetails.AssignedToLastName = oActionTemplateDetails.AssignedToLastName
                    oTaskDetails.AssignedToEmail = oActionTemplateDetails.AssignedToEmail
                    oTaskDetails.AssignedToDivision = oActionTemplateDetails.AssignedToDivision
                    oTaskDetails.AssignedToDepartment = oActionTemplateDetails.AssignedToDepartment
                    oTaskDetails.AssignedToLocation = oActionTemplateDetails.AssignedToLocation
                    oTaskDetails.AssignedToComputer = oActionTemplateDetails.AssignedToComputer
                    oTaskDetails.AssignedToPhone = oActionTemplateDetails.AssignedToPhone
                    oTaskDetails.AssignedToUsername = oActionTemplateDetails.AssignedToUsername
                    ' DateEntered is set to now here, and ChangeTaskLoggedDate below replaces it
                    ' with the departure time, when one is set, once the row exists.
                    oTaskDetails.DateEntered = Now()
                    ' The task falls due at the trip's destination time, which is the unset Date
                    ' when no destination time was given.
                    oTaskDetails.DueDate = datDestinationTime
                    oTaskDetails.HDUserID = intHDUserID
                    oTaskDetails.Notes = oActionTemplateDetails.Notes
                    oTaskDetails.PercentComplete = oActionTemplateDetails.PercentComplete
                    oTaskDetails.Resolution = oActionTemplateDetails.Resolution
                    oTaskDetails.RiskID = oActionTemplateDetails.RiskID
                    oTaskDetails.SiteID = oGlobal.SiteID

                    ' Defaults hold if the template has no escalation row or a column is NULL.
                    intTrigger1RelativeTo = 0
                    intTrigger2RelativeTo = 0
                    intTrigger3RelativeTo = 0
                    intTrigger4RelativeTo = 0
                    intTrigger5RelativeTo = 0
                    intTrigger1RelativeTime = 0
                    intTrigger2RelativeTime = 0
                    intTrigger3RelativeTime = 0
                    intTrigger4RelativeTime = 0
                    intTrigger5RelativeTime = 0

                    strTrigger1Recipients = String.Empty
                    strTrigger2Recipients = String.Empty
                    strTrigger3Recipients = String.Empty
                    strTrigger4Recipients = String.Empty
                    strTrigger5Recipients = String.Empty

                    ' Reads the template's five escalation slots; only the first matching row is
                    ' used.
                    strSQL = "SELECT Trigger1RelativeTo, Trigger1RelativeTime, Recipients1, Trigger2RelativeTo, Trigger2RelativeTime, Recipients2, Trigger3RelativeTo, Trigger3RelativeTime, Recipients3, Trigger4RelativeTo, Trigger4RelativeTime, Recipients4, Trigger5RelativeTo, Trigger5RelativeTime, Recipients5 " _
                            & "FROM tbl_ActionTemplatesEscalations " _
                            & "WHERE TemplateID = " & oJMSettings.TaskTemplateID.ToString
                    oDataReader = oDatabase.ExecuteReader(CommandType.Text, strSQL)

                    ' The task and its escalations are saved only inside this block, so a template
                    ' with no escalation row produces no task.
                    If oDataReader.Read Then
                        If Not IsDBNull(oDataReader("Trigger1RelativeTo")) Then
                            intTrigger1RelativeTo = CInt(oDataReader("Trigger1RelativeTo"))
                        Else
                            intTrigger1RelativeTo = 0
                        End If
                        If Not IsDBNull(oDataReader("Trigger1RelativeTime")) Then
                            intTrigger1RelativeTime = CInt(oDataReader("Trigger1RelativeTime"))
                        Else
                            intTrigger1RelativeTime = 0
                        End If
                        If Not IsDBNull(oDataReader("Recipients1")) Then
                            strTrigger1Recipients = CStr(oDataReader("Recipients1"))
                        Else
                            strTrigger1Recipients = ""
                        End If

                        If Not IsDBNull(oDataReader("Trigger2RelativeTo")) Then
                            intTrigger2RelativeTo = CInt(oDataReader("Trigger2RelativeTo"))
                        Else
                            intTrigger2RelativeTo = 0
                        End If
                        If Not IsDBNull(oDataReader("Trigger2RelativeTime")) Then
                            intTrigger2RelativeTime = CInt(oDataReader("Trigger2RelativeTime"))
                        Else
                            intTrigger2RelativeTime = 0
                        End If
                        If Not IsDBNull(oDataReader("Recipients2")) Then
                            strTrigger2Recipients = CStr(oDataReader("Recipients2"))
                        Else
                            strTrigger2Recipients = ""
                        End If

                        If Not IsDBNull(oDataReader("Trigger3RelativeTo")) Then
                            intTrigger3RelativeTo = CInt(oDataReader("Trigger3RelativeTo"))
                        Else
                            intTrigger3RelativeTo = 0
                        End If
                        If Not IsDBNull(oDataReader("Trigger3RelativeTime")) Then
                            intTrigger3RelativeTime = CInt(oDataReader("Trigger3RelativeTime"))
                        Else
                            intTrigger3RelativeTime = 0
                        End If
                        If Not IsDBNull(oDataReader("Recipients3")) Then
                            strTrigger3Recipients = CStr(oDataReader("Recipients3"))
                        Else
                            strTrigger3Recipients = ""
                        End If

                        If Not IsDBNull(oDataReader("Trigger4RelativeTo")) Then
                            intTrigger4RelativeTo = CInt(oDataReader("Trigger4RelativeTo"))
                        Else
                            intTrigger4RelativeTo = 0
                        End If
                        If Not IsDBNull(oDataReader("Trigger4RelativeTime")) Then
                            intTrigger4RelativeTime = CInt(oDataReader("Trigger4RelativeTime"))
                        Else
                            intTrigger4RelativeTime = 0
                        End If
                        If Not IsDBNull(oDataReader("Recipients4")) Then
                            strTrigger4Recipients = CStr(oDataReader("Recipients4"))
                        Else
                            strTrigger4Recipients = ""
                        End If

                        If Not IsDBNull(oDataReader("Trigger5RelativeTo")) Then
                            intTrigger5RelativeTo = CInt(oDataReader("Trigger5RelativeTo"))
                        Else
                            intTrigger5RelativeTo = 0
                        End If
                        If Not IsDBNull(oDataReader("Trigger5RelativeTime")) Then
                            intTrigger5RelativeTime = CInt(oDataReader("Trigger5RelativeTime"))
                        Else
                            intTrigger5RelativeTime = 0
                        End If
                        If Not IsDBNull(oDataReader("Recipients5")) Then
                            strTrigger5Recipients = CStr(oDataReader("Recipients5"))
                        Else
                            strTrigger5Recipients = ""
                        End If
                        ' Closed here once read; if no row was found, the reader stays open until
                        ' the close after both branches.
                        oDataReader.Close()

                        ' set trigger values
                        datTrigger1 = datDestinationTime
                        ' Only trigger 1 gets a time, the destination time; triggers 2 to 5 are
                        ' cleared, while each slot keeps the recipients from its template column.
                        datTrigger2 = Nothing
                        datTrigger3 = Nothing
                        datTrigger4 = Nothing
                        datTrigger5 = Nothing

                        oTaskDetails.Trigger1 = datTrigger1
                        oTaskDetails.Trigger2 = datTrigger2
                        oTaskDetails.Trigger3 = datTrigger3
                        oTaskDetails.Trigger4 = datTrigger4
                        oTaskDetails.Trigger5 = datTrigger5

                        ' set trigger recipients
                        oTaskDetails.Recipients1 = strTrigger1Recipients
                        oTaskDetails.Recipients2 = strTrigger2Recipients
                        oTaskDetails.Recipients3 = strTrigger3Recipients
                        oTaskDetails.Recipients4 = strTrigger4Recipients
                        oTaskDetails.Recipients5 = strTrigger5Recipients

                        ' save task and task triggers
                        oTaskDetails.SetTaskDetails()
                        ' Saved after the task itself so the escalations belong to a task row that
                        ' already exists.
                        oTaskDetails.SetTaskEscalations()


                        ' Create the Action Attachment record
                        oActionDetails = New AlreRen.belroLor.Library.ActionDetails
                        oActionDetails.ConnectionString = strConnectionString

                        intEnterLogEntry = oTaskDetails.IsActionAttachmentsLog(intTripID, _
                                                        intRecordID, _
                                                        1)

                        oActionDetails = Nothing


                        ' The logged date is moved only when a departure time is set, using the
                        ' task object that was just saved.
                        If datDepartureTime <> #12:00:00 AM# Then
                            ChangeTaskLoggedDate(oTaskDetails, datDepartureTime, False, intHDUserID)
                        End If
                    End If
                Else
                    ' Reached when the template in the settings cannot be loaded.
                    ErrorMsg = ErrorMsg & "Failed to load Task template" & vbNewLine
                End If

                oActionTemplateDetails = Nothing
            Else
                ' Reached when the settings cannot be loaded; the trip row has already been
                ' written at this point.
                ErrorMsg = ErrorMsg & "Failed to load JM settings" & vbNewLine
            End If

            oJMSettings = Nothing

        Else
            ' Two copies of the same task are loaded: one keeps the old values and the other is
            ' edited, so GenerateAuditLogs can compare them.
            oTaskDetailsBefore = New AlreRen.belroLor.Library.TaskDetails()
            oTaskDetailsAfter = New AlreRen.belroLor.Library.TaskDetails()
            oTaskDetailsBefore.ConnectionString = strConnectionString
            oTaskDetailsAfter.ConnectionString = strConnectionString

            oTaskDetailsBefore.RecordID = intRecordID
            oTaskDetailsBefore.TaskID = intTripID
            oTaskDetailsAfter.RecordID = intRecordID
            oTaskDetailsAfter.TaskID = intTripID

            ' If either load fails, the task is left untouched and the trip update still counts as
            ' success.
            If oTaskDetailsBefore.GetTaskDetails() = True And oTaskDetailsAfter.GetTaskDetails() = True Then
                'We need to update the Task due date
                oTaskDetailsAfter.DueDate = datDestinationTime
                ' The user is stamped on the edited copy before the audit compares the two.
                oTaskDetailsAfter.HDUserID = intHDUserID

                ' Audit entries are produced before saving, from the before and after copies.
                oTaskDetailsAfter.GenerateAuditLogs(oTaskDetailsBefore, oTaskDetailsAfter, oGlobal)

                oTaskDetailsAfter.SetTaskDetails()

                'We need to update the Task escalation as well
                If oTaskDetailsAfter.GetTaskEscalations() = True Then
                    ' Keeps the first escalation aligned with the new destination time, as on
                    ' first save.
                    oTaskDetailsAfter.Trigger1 = datDestinationTime
                    oTaskDetailsAfter.SetTaskEscalations()
                End If

                ' also update logged date
                If datDepartureTime <> #12:00:00 AM# And oTaskDetailsBefore.DateEntered <> datDepartureTime Then
                    ' Compared with the date loaded before any edit, so an unchanged departure
                    ' time causes no update or audit entry.
                    ChangeTaskLoggedDate(oTaskDetailsAfter, datDepartureTime, False, intHDUserID)
                End If

            End If

            oTaskDetailsBefore = Nothing
            oTaskDetailsAfter = Nothing
        End If

        ' This shared close also covers the update path, where the last reader used was the count
        ' query, closed earlier.
        oDataReader.Close()
        oDataReader = Nothing
        oDatabase = Nothing


        oTaskDetails = Nothing


        ' A new record object is used to recompute the record's overall due date once this trip's
        ' change is stored.
        oJMRecord = New ST_JourneyManagementRecord()
        oJMRecord.ConnectionString = strConnectionString
        oJMRecord.RecordID = intRecordID
        oJMRecord.HDUserID = intHDUserID

        datDueDate = oJMRecord.GetFinalDestinationTime()

        ' An unset result, for example when no trip has a destination time, leaves the record's
        ' due date as it was.
        If datDueDate <> #12:00:00 AM# Then
            oJMRecord.UpdateDueDate(datDueDate)
        End If

        oJMRecord = Nothing

        ' Task or template failures do not affect this result; check ErrorMsg to find them.
        If intAffectedRecord <> 0 Then
            blnReturn = True
        End If

        Return blnReturn
    End Function

    ''' <summary>
    ''' modifies the task's logged date
    ''' </summary>
    ''' <param name="oTaskDetails">task detail object</param>
    ''' <param name="datLoggedDate">logged date to change to</param>
    ''' <param name="blnTaskNotificationWhenLogged">flag to indicate whether when logging the task the client will be notified</param>
    ''' <param name="intHDUSerID">user who is telling the system to change the logged date</param>
    Public Function ChangeTaskLoggedDate(ByVal oTaskDetails As AlreRen.belroLor.Library.TaskDetails, ByVal datLoggedDate As DateTime, ByVal blnTaskNotificationWhenLogged As Boolean, ByVal intHDUSerID As Integer) As Boolean
        ' Sets DateEntered and NotificationWhenLogged on every tbl_Actions row with the task's
        ' TaskID. It writes audit type 91 only when a row was updated and the date really changed.
        Dim oDatabase As SqlDatabase
        Dim strSRSSQL As String = String.Empty
        Dim strAuditLogMessage As String = String.Empty
        Dim intAffectedRecord As Integer = 0

        Dim oGlobal As New AlreRen.belroLor.Library.GlobalSettings
        Dim oActionDetails As New AlreRen.belroLor.Library.ActionDetails
        Dim oDateFormat As New AlreRen.belroLor.Library.DateFormatTools

        ' The display format follows the site's region setting, so the audit text matches how
        ' dates are shown elsewhere.
        oDateFormat.Region = oGlobal.Region
        oActionDetails.ConnectionString = strConnectionString

        oDatabase = New SqlDatabase(strConnectionString)

        ' The flag is written as 1 or 0 through DBBoolean; this class always passes False.
        strSRSSQL = "UPDATE tbl_Actions SET DateEntered = '" & Format(datLoggedDate, "yyyy/MM/dd HH:mm:ss") & "', NotificationWhenLogged = " & DBBoolean(blnTaskNotificationWhenLogged) & " " _
            & "WHERE TaskID = " & oTaskDetails.TaskID.ToString

        intAffectedRecord = oDatabase.ExecuteNonQuery(CommandType.Text, strSRSSQL)

        ' With no matching task row, nothing is audited.
        If intAffectedRecord > 0 Then
            ' The old value comes from the passed task object, so a stale object can record the
            ' wrong starting date.
            If oTaskDetails.DateEntered <> datLoggedDate Then

                strAuditLogMessage = "Date Logged changed from " & oDateFormat.DisplayFormat(oTaskDetails.DateEntered) & " to " & oDateFormat.DisplayFormat(datLoggedDate)

                ' The message text holds both the old and the new date in display format.
                oActionDetails.Update_AuditLog(oTaskDetails.RecordID, oTaskDetails.TaskID, oGlobal.SiteID, 91, intHDUSerID, strAuditLogMessage, "", "", "", "", "", "", "", 0, 0, 1, 1)
            End If
        End If

        oGlobal = Nothing
        oActionDetails = Nothing
        oDateFormat = Nothing
        oDatabase = Nothing
    End Function

    ''' <summary>
    ''' Looks up the status name for an ActionStatusID. It returns an empty string when there is no
    ''' row, the column is NULL, or the query throws.
    ''' </summary>
    Public Function Get_TaskStatus(ByRef intActionStatusID As Integer) As String
        Dim oDatabase As Database
        Dim oDataReader As SqlDataReader
        Dim strSQL As String = String.Empty

        ' Assigning the function name sets the return value, so every early exit yields the empty
        ' string.
        Get_TaskStatus = String.Empty

        strSQL = "SELECT ActionStatus FROM tbl_ActionStatus WHERE ActionStatusID = " & intActionStatusID.ToString

        Try
            oDatabase = New SqlDatabase(strConnectionString)

            oDataReader = oDatabase.ExecuteReader(CommandType.Text, strSQL)

            If oDataReader.Read Then
                If Not IsDBNull(oDataReader("ActionStatus")) Then
                    Get_TaskStatus = CStr(oDataReader("ActionStatus"))
                End If
            End If

            oDataReader.Close()
            oDataReader = Nothing
            oDatabase = Nothing
        Catch ex As Exception
            ' Source and message are appended to the error text instead of being thrown, so
            ' callers must check ErrorMsg to tell a failure from an unknown id.
            strErrorMsg = strErrorMsg & "Failed to determine Task Status: " & ex.Source & " - " & ex.Message & vbNewLine
        End Try
    End Function

    ''' <summary>
    ''' Sets the trip's task to status 6, audits the duress with the caller's comments, then closes
    ''' the journey if the record allows it. The result is True in every case.
    ''' </summary>
    Public Function MarkRecordAsDuress(ByVal strDuressComments As String) As Boolean
        Dim oGlobal As New AlreRen.belroLor.Library.GlobalSettings
        Dim oTaskDetailsBefore As New AlreRen.belroLor.Library.TaskDetails
        Dim oTaskDetailsAfter As New AlreRen.belroLor.Library.TaskDetails

        Dim oActionDetails As AlreRen.belroLor.Library.ActionDetails
        Dim oJMRecord As ST_JourneyManagementRecord

        Dim intAuditTrail As Integer = 0


        ' Two separate loads of the same task keep an unchanged copy for the audit comparison.
        oTaskDetailsBefore.ConnectionString = strConnectionString
        oTaskDetailsAfter.ConnectionString = strConnectionString
        oTaskDetailsBefore.RecordID = intRecordID
        oTaskDetailsAfter.RecordID = intRecordID
        oTaskDetailsBefore.TaskID = intTripID
        oTaskDetailsAfter.TaskID = intTripID

        If oTaskDetailsBefore.GetTaskDetails = True And oTaskDetailsAfter.GetTaskDetails = True Then
            ' Tasks already in status 1, 6, 7, 8 or 9 are left as they are, which also stops a
            ' second duress from being recorded.
            If oTaskDetailsAfter.ActionStatusID <> 1 And oTaskDetailsAfter.ActionStatusID <> 6 And oTaskDetailsAfter.ActionStatusID <> 7 And _
                oTaskDetailsAfter.ActionStatusID <> 8 And oTaskDetailsAfter.ActionStatusID <> 9 Then
                oTaskDetailsAfter.ActionStatusID = 6
                oTaskDetailsAfter.HDUserID = intHDUserID

                ' Field-change audits come from the before and after copies and must run before
                ' the save.
                oTaskDetailsAfter.GenerateAuditLogs(oTaskDetailsBefore, oTaskDetailsAfter, oGlobal)

                oTaskDetailsAfter.SetTaskDetails()

                'Then we need to create an Audit Trail
                oActionDetails = New AlreRen.belroLor.Library.ActionDetails()
                oActionDetails.ConnectionString = strConnectionString

                ' Audit type 84 stores the comments and a timestamp from the local clock in the
                ' same yyyy/MM/dd HH:mm:ss form used for SQL dates.
                intAuditTrail = oActionDetails.Update_AuditLog(intRecordID, intTripID, oGlobal.SiteID, 84, intHDUserID, "Trip Duress Recorded", "", "", "", "", "Trip Duress Recorded", _
                            strDuressComments, Format(Now(), "yyyy/MM/dd HH:mm:ss"), 0, 0, 1, 1)

                oActionDetails = Nothing

                oJMRecord = New ST_JourneyManagementRecord()
                oJMRecord.ConnectionString = strConnectionString
                oJMRecord.RecordID = intRecordID
                oJMRecord.HDUserID = intHDUserID

                ' Closing is checked only after this task's status is saved, so the check sees the
                ' new status.
                If oJMRecord.IsTimeToCloseJourney Then
                    oJMRecord.CloseJourneyManagementRecord()
                End If

                oJMRecord = Nothing
            End If
        End If

        oTaskDetailsBefore = Nothing
        oTaskDetailsAfter = Nothing

        ' Returns True whether or not anything changed.
        Return True
    End Function

    ''' <summary>
    ''' Marks the trip's task with status 1 and closes the journey when the record reports that it
    ''' is time, with the same status guard as MarkRecordAsDuress.
    ''' </summary>
    Public Function MarkRecordAsCompleted() As Boolean
        Dim oGlobal As New AlreRen.belroLor.Library.GlobalSettings
        Dim oTaskDetailsBefore As New AlreRen.belroLor.Library.TaskDetails
        Dim oTaskDetailsAfter As New AlreRen.belroLor.Library.TaskDetails
        Dim oJMRecord As ST_JourneyManagementRecord

        oTaskDetailsBefore.ConnectionString = strConnectionString
        oTaskDetailsAfter.ConnectionString = strConnectionString
        oTaskDetailsBefore.RecordID = intRecordID
        oTaskDetailsAfter.RecordID = intRecordID
        oTaskDetailsBefore.TaskID = intTripID
        oTaskDetailsAfter.TaskID = intTripID

        ' Both copies must load; otherwise nothing changes and the method still returns True.
        If oTaskDetailsBefore.GetTaskDetails = True And oTaskDetailsAfter.GetTaskDetails = True Then
            ' This excludes the same statuses as MarkRecordAsDuress, so a task already completed
            ' or under duress is not changed.
            If oTaskDetailsAfter.ActionStatusID <> 1 And oTaskDetailsAfter.ActionStatusID <> 6 And oTaskDetailsAfter.ActionStatusID <> 7 And _
                oTaskDetailsAfter.ActionStatusID <> 8 And oTaskDetailsAfter.ActionStatusID <> 9 Then
                'First, we have to mark the Task as Completed
                oTaskDetailsAfter.ActionStatusID = 1
                oTaskDetailsAfter.HDUserID = intHDUserID

                ' The status change is audited before SetTaskDetails writes it.
                oTaskDetailsAfter.GenerateAuditLogs(oTaskDetailsBefore, oTaskDetailsAfter, oGlobal)

                oTaskDetailsAfter.SetTaskDetails()

                oJMRecord = New ST_JourneyManagementRecord()
                oJMRecord.ConnectionString = strConnectionString
                oJMRecord.RecordID = intRecordID
                oJMRecord.HDUserID = intHDUserID

                ' The close check runs after the save so this task counts as finished.
                If oJMRecord.IsTimeToCloseJourney Then
                    oJMRecord.CloseJourneyManagementRecord()
                End If

                oJMRecord = Nothing
            End If
        End If

        ' The result carries no information; callers cannot tell whether the status changed.
        Return True
    End Function

#End Region


    ''' <summary>
    ''' Turns a Boolean into the "1" or "0" text placed in the SQL for bit columns.
    ''' </summary>
    Private Function DBBoolean(ByVal blnIn As Boolean) As String
        If blnIn Then
            Return "1"
        Else
            Return "0"
        End If
    End Function

End Class
