Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.ServiceProcess
Imports System.IO

Imports POP3net
Imports IMAP4Net
Imports System.Timers
Imports Quiksoft.EasyMail
Imports Parse.Net
Imports AlreRen.belroLor
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports System.Data.SqlClient
Imports System.Net.Mail

Partial Public Class dalvaRia

    Inherits System.ServiceProcess.ServiceBase

    Function Check_SubjectForRFC(ByVal strSubject As String) As Integer

        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Checking The Subject Field Of The Message For RFC #")

        Dim intInStrFound As Integer = 0
        Dim intInStrEndFound As Integer = 0
        Dim intRFCStart As Integer = 0
        Dim intRFCLength As Integer = 0
        Dim intRFCID As Integer = 0
        Dim strRFCTagData As String = ""
        Dim strRFCTagSuffix As String = ""
        Dim strCleanRFCTagPrefix As String = ""
        Dim strCleanRFCTagSuffix As String = ""

        ' Spaces are removed from the subject and from both tags, so with tags "[" and "]" a
        ' subject "Re: [ 42 ]" still yields 42.
        strSubject = Replace(strSubject, " ", "")

        strCleanRFCTagPrefix = Replace(oGlobalSettings.ChangeRequestTagPrefix, " ", "")
        strCleanRFCTagSuffix = Replace(oGlobalSettings.ChangeRequestTagSuffix, " ", "")

        intRFCID = 0
        strRFCTagData = ""

        ' Both tags must be non-empty after space removal, otherwise no search is made and 0 is
        ' returned.
        If strCleanRFCTagPrefix <> "" And strCleanRFCTagSuffix <> "" Then
            ' The match ignores case, and only the first occurrence of the prefix is used; a later
            ' tag in the subject is never looked at.
            intInStrFound = InStr(strSubject, strCleanRFCTagPrefix, CompareMethod.Text)
            Try
                If intInStrFound <> 0 Then
                    ' The suffix search starts just after the prefix, so a suffix text inside the
                    ' prefix is not matched there.
                    intInStrEndFound = InStr(intInStrFound + strCleanRFCTagPrefix.Length, strSubject, strCleanRFCTagSuffix, CompareMethod.Text)
                    If intInStrEndFound > intInStrFound Then
                        ' Example: a 5-character prefix found at 3 and the suffix at 12 give start
                        ' 8 and length 4, so characters 8 to 11 are taken.
                        intRFCStart = intInStrFound + strCleanRFCTagPrefix.Length
                        ' A suffix right after the prefix gives a length of 0, so the value is
                        ' empty and the ID stays at 0.
                        intRFCLength = intInStrEndFound - intRFCStart
                        strRFCTagData = Mid(strSubject, intRFCStart, intRFCLength)
                        ' An empty or non-numeric value leaves the ID at 0; text such as "12.7"
                        ' passes IsNumeric and CInt rounds it to 13, and a value too large for
                        ' Integer throws into the catch.
                        If IsNumeric(strRFCTagData) = True Then
                            intRFCID = CInt(strRFCTagData)
                        End If
                    End If
                End If
            Catch ex As Exception
                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Check_SubjectForRFC - Error when processing subject " & ex.Source & " - " & ex.Message)
            End Try
        End If

        If intRFCID <> 0 Then
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> The RFC ID Is " & intRFCID.ToString)
        Else
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> An RFC # Was Not Found")
        End If

        ' 0 means no number was found, so a tagged ID of 0 cannot be told apart from no tag.
        Check_SubjectForRFC = intRFCID

    End Function

    ''' <summary>
    ''' Returns a DataSet whose single table is named "SysQueues"; on any failure it returns an
    ''' empty DataSet with no tables, so a lookup by that name finds nothing.
    ''' </summary>
    Function Get_SystemQueues() As DataSet

        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Populating the System Queues dataset")

        Dim dtsData As DataSet = New DataSet


        strSQL = "SELECT QueueID, QueueName, QueueDesc, PrimaryDisplayName, PrimaryAddress, SecondaryDisplayName, SecondaryAddress, QueueSignature, PriorityStart, DefaultGroupID, DefaultUserID, TimeShift, QueueStatus, OpenConfirmationOnAutoLog, DDAlert, ESDAlert FROM tbl_Queues ORDER BY QueueID"

        Try
            Dim db As Sql.SqlDatabase = New SqlDatabase(strConnect)

            dtsData = db.ExecuteDataSet(CommandType.Text, strSQL)

            ' Tables are named so callers can address them by name instead of by position.
            dtsData.Tables(0).TableName = "SysQueues"

            db = Nothing

        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to load System Queues DataSet")
        End Try

        Get_SystemQueues = dtsData

    End Function

    ''' <summary>
    ''' Same shape as Get_SystemQueues: one table named "SkillGroup", or no tables after a failure.
    ''' </summary>
    Function Get_SkillGroup() As DataSet

        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Populating the Skill Group dataset")

        Dim dtsGroup As New DataSet

        Try

            'Set the data cmd
            strSQL = "SELECT GroupID, GroupName, GroupDesc, GroupStatus From tbl_Groups ORDER BY GroupID"

            'Get the SkillGroup data from the SQL database
            Dim db As Sql.SqlDatabase = New SqlDatabase(strConnect)

            'Load the dataset with the SkillGroup data
            dtsGroup = db.ExecuteDataSet(CommandType.Text, strSQL)

            'Name the table within the dataset
            dtsGroup.Tables(0).TableName = "SkillGroup"

            db = Nothing


        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to load System Skill Group DataSet")
        End Try

        'Return the dataset
        Get_SkillGroup = dtsGroup

    End Function

    ''' <summary>
    ''' Same shape as Get_SystemQueues: one table named "ReceivedBy", or no tables after a failure.
    ''' </summary>
    Function Get_ReceivedBy() As DataSet

        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Populating the Received By dataset")

        Dim dtsReceivedBy As New DataSet
        Try

            'Set the data cmd
            strSQL = "SELECT ReceivedByID, ReceivedByTitle From tbl_ReceivedBy ORDER BY ReceivedByID"

            'Get the ReceivedBy data from the SQL database
            Dim db As Sql.SqlDatabase = New SqlDatabase(strConnect)

            'Load the dataset with the ReceivedBy data
            dtsReceivedBy = db.ExecuteDataSet(CommandType.Text, strSQL)

            'Name the table within the dataset
            dtsReceivedBy.Tables(0).TableName = "ReceivedBy"

            db = Nothing


        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to load Received By DataSet")
        End Try


        'Return the dataset
        Get_ReceivedBy = dtsReceivedBy

    End Function

    ''' <summary>
    ''' Same shape as Get_SystemQueues: one table named "CallType", or no tables after a failure.
    ''' </summary>
    Function Get_CallType() As DataSet

        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Populating the Call Type dataset")

        Dim dtsCallType As New DataSet
        Try

            'Set the data cmd
            strSQL = "SELECT CallTypeID, CallTypeTitle From tbl_CallType ORDER BY CallTypeID"

            'Get the CallType data from the SQL database
            Dim db As Sql.SqlDatabase = New SqlDatabase(strConnect)

            'Load the dataset with the CallType data
            dtsCallType = db.ExecuteDataSet(CommandType.Text, strSQL)

            'Name the table within the dataset
            dtsCallType.Tables(0).TableName = "CallType"

            db = Nothing


        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to load CallTypes DataSet")
        End Try

        'Return the dataset
        Get_CallType = dtsCallType

    End Function

    ''' <summary>
    ''' Only mailboxes with Status = 1 are returned, each tied to a queue by MailboxQueueID; after a
    ''' failure the DataSet has no tables.
    ''' </summary>
    Public Function Get_MailAccounts() As DataSet

        Dim dtsTemp As New DataSet

        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Populating the Mail Accounts dataset")

        'Try to populate the Mailbox data
        Try

            'Set the datacommand
            strSQL = "SELECT MailboxID, MailServer, MailServerTimeout, MailboxProfile, MailboxPassword, MailboxPort, MailboxSSL, MailboxAuthMode, MailboxQueueID FROM tbl_MailBoxes WHERE Status = 1 ORDER BY MailboxID"

            'Get the Mailbox data from the SQL database
            Dim db As Sql.SqlDatabase = New SqlDatabase(strConnect)

            'Load the dataset with the Mailbox data
            dtsTemp = db.ExecuteDataSet(CommandType.Text, strSQL)

            'Name the table within the dataset
            dtsTemp.Tables(0).TableName = "MailAccounts"

            db = Nothing

        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to load Mail Accounts DataSet")
        End Try


        'Return the dataset
        Get_MailAccounts = dtsTemp

    End Function

    ''' <summary>
    ''' Works out the due date for a call from the queue's business hours and the priority's
    ''' response minutes. Any path that does not build a due date string returns the current time
    ''' shifted by intTimeShift.
    ''' </summary>
    Function Get_DueDate(ByVal intQueueID As Integer, _
                            ByVal intPriority As Integer, _
                            ByVal intTimeShift As Integer, _
                            ByVal datCallDate As Date) _
                            As Date

        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Determining the due date of the record")

        'Data Entry Due Date Variables
        Dim intQueueDueMins As Integer = 0
        Dim intQueueStartTimeInMins As Integer = 0
        Dim intQueueEndTimeInMins As Integer = 0
        Dim intQueueBusiHrsInMins As Integer = 0

        Dim datDueDate As Date
        Dim strDueDate As String = ""

        Dim intWeekday As Integer = 0
        Dim intCurrentWeekday As Integer = 0
        Dim intWeekdayRemainderMins As Integer = 0

        Dim intCallTimeHour As Integer = 0
        Dim intCallTimeMin As Integer = 0
        Dim intCallTimeInMins As Integer = 0
        Dim intAdjustedDueMins As Integer = 0
        Dim intDueTimeInMins As Integer = 0

        Dim bolDueDateFound As Boolean = False
        Dim intDueDateCounter As Integer = 0

        Dim bolSkipWeekend As Boolean = False

        Dim dtrSettings As SqlDataReader


        Dim intQueueStartTimeHour As Integer = -1
        Dim intQueueStartTimeMin As Integer = -1
        Dim intQueueEndTimeHour As Integer = -1
        Dim intQueueEndTimeMin As Integer = -1

        Dim bolCheckOnlyWeekDays As Boolean = False

        Dim intPriorityMins As Integer = -1
        Dim bolAbsoluteMins As Boolean = False

        Dim strTemp As String = String.Empty

        datDueDate = Now()

        'If this is an internal email log being entered then assume there should be no time shift.
        If intTimeShift <> 0 Then
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Time Shift Applied: " & intTimeShift & " min")
            ' The shift applies only to this fallback value; the calculations below start from
            ' datCallDate.
            datDueDate = DateAdd(DateInterval.Minute, intTimeShift, datDueDate)
        Else
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> No Time Shift")
        End If

        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Determine the queue settings")

        ' If the queue row is missing or any of the four time columns is null, the hour and minute
        ' values stay at -1 and the fallback is returned.
        strTemp = "SELECT StartHour, StartMin, EndHour, EndMin, OnlyWeekdays FROM tbl_Queues WHERE QueueID = " & intQueueID.ToString

        Dim db As Sql.SqlDatabase = New SqlDatabase(strConnect)

        dtrSettings = CType(db.ExecuteReader(CommandType.Text, strTemp), SqlDataReader)

        If dtrSettings.Read Then

            If IsDBNull(dtrSettings("StartHour")) = False Then
                intQueueStartTimeHour = CInt(dtrSettings("StartHour"))
            End If

            If IsDBNull(dtrSettings("StartMin")) = False Then
                intQueueStartTimeMin = CInt(dtrSettings("StartMin"))
            End If

            If IsDBNull(dtrSettings("EndHour")) = False Then
                intQueueEndTimeHour = CInt(dtrSettings("EndHour"))
            End If

            If IsDBNull(dtrSettings("EndMin")) = False Then
                intQueueEndTimeMin = CInt(dtrSettings("EndMin"))
            End If

            If IsDBNull(dtrSettings("OnlyWeekdays")) = False Then
                bolCheckOnlyWeekDays = CBool(dtrSettings("OnlyWeekdays"))
            End If

        End If

        'Close the dataReader
        dtrSettings.Close()

        'If we have our queue start/end time and weekly working days
        If intQueueStartTimeHour <> -1 And intQueueStartTimeMin <> -1 And intQueueEndTimeHour <> -1 And intQueueEndTimeMin <> -1 Then

            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Determine the queue's response times for system priorities")

            ' A missing row for this priority and queue, or a null NumMins, leaves -1 and the
            ' fallback is returned.
            strTemp = "SELECT NumMins, AbsoluteMins FROM tbl_QueueDueDates WHERE PriorityID = " & intPriority.ToString & " AND QueueID = " & intQueueID.ToString

            ' The earlier reader is closed above, so the same database object can run this second
            ' query.
            dtrSettings = CType(db.ExecuteReader(CommandType.Text, strTemp), SqlDataReader)

            If dtrSettings.Read Then

                If IsDBNull(dtrSettings("NumMins")) = False Then
                    intPriorityMins = CInt(dtrSettings("NumMins"))
                End If

                If IsDBNull(dtrSettings("AbsoluteMins")) = False Then
                    bolAbsoluteMins = CBool(dtrSettings("AbsoluteMins"))
                End If

            End If

            dtrSettings.Close()

            If intPriorityMins <> -1 Then

                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Queue data available to calculate due date based on priority")

                intQueueDueMins = intPriorityMins

                'Execute the following code if this is NOT and absolute response time
                If bolAbsoluteMins = False Then

                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Not an absolute response time")

                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Convert time to minutes past midnight")

                    'Convert the start times to numbers of minutes past midnight
                    intQueueStartTimeInMins = (intQueueStartTimeHour * 60) + intQueueStartTimeMin
                    ' Example: 09:00 to 17:00 gives start 540, end 1020 and a working day of 480
                    ' minutes.
                    intQueueEndTimeInMins = (intQueueEndTimeHour * 60) + intQueueEndTimeMin

                    'Determine the number of business hours in minutes for each day
                    'We know the start and end time for every day except on weekends.
                    'If only weekdays is NOT checked then all days have the same start/end hours
                    'If only weekday is checked then Mon-Fri use above start/end.
                    'The weekend daily business hour minutes value will be set to 0.

                    intQueueBusiHrsInMins = intQueueEndTimeInMins - intQueueStartTimeInMins

                    'Determine the weekday
                    'Note: 1 = Sunday, 2 = Monday, ... 7 = Satuday
                    intWeekday = Weekday(datCallDate, FirstDayOfWeek.Sunday)

                    'Set the current weekday to be the call date
                    intCurrentWeekday = intWeekday

                    ' With NumMins of 0 or less no due date string is built and the fallback is
                    ' returned.
                    If intQueueDueMins > 0 Then

                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Determines minutes left in a working day")

                        'Determine minutes left in first (call) working day
                        'This function handles situations where the routing rule runs before/after normal working hours.
                        intWeekdayRemainderMins = 0

                        ' A call on Saturday or Sunday when only weekdays count, or after closing,
                        ' leaves the remainder at 0, so the count starts at the next business day's opening.
                        If bolCheckOnlyWeekDays = False Or (intWeekday >= 2 And intWeekday <= 6) Then
                            bolSkipWeekend = False

                            'Get the call time's hour and min and convert it to minutes
                            intCallTimeHour = Hour(datCallDate)
                            intCallTimeMin = Minute(datCallDate)

                            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Convert call time to number of minutes past midnight")

                            'Convert the call time to minutes past midnight taking into account the 12 hour time (noon is noon and not midnight)
                            intCallTimeInMins = 0

                            'Adjust for the 12 hour system (1 = 1pm, 24 = 12 midnight)
                            If intCallTimeHour > 12 Then
                                ' The result is always Hour * 60 + Minute; for example 13:05 gives
                                ' 720 + 60 + 5 = 785.
                                intCallTimeHour = intCallTimeHour - 12
                                intCallTimeInMins = (720)
                            End If

                            ' add on the hours and minutes
                            intCallTimeInMins = intCallTimeInMins + (intCallTimeHour * 60) + intCallTimeMin

                            'If the call time is within normal business hours then determine remaining minutes
                            If intCallTimeInMins >= intQueueStartTimeInMins And intCallTimeInMins <= intQueueEndTimeInMins Then
                                intWeekdayRemainderMins = intQueueEndTimeInMins - intCallTimeInMins
                            End If

                            'If the call time is earlier than normal business hours then the rest of the day is good as a minute count.
                            If intCallTimeInMins < intQueueStartTimeInMins Then
                                ' Example: a call at 08:00 with 120 minutes moves to 540, and the
                                ' due time becomes 540 + 120 = 660, which is 11:00.
                                intWeekdayRemainderMins = intQueueEndTimeInMins - intQueueStartTimeInMins

                                'Set the call time to the start time so it does not alter remainder minutes for the next work day
                                intCallTimeInMins = intQueueStartTimeInMins
                            End If

                        End If

                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Calculate adjusted response time")

                        'Set the adjusted due minutes to subtract what is left in today
                        intAdjustedDueMins = intQueueDueMins - intWeekdayRemainderMins

                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Calculate the due date and time")

                        'When the response time falls within the remainder of the call day then
                        'the due time is the call time with the response minutes added on
                        If (intAdjustedDueMins <= 0) Then

                            intDueTimeInMins = intCallTimeInMins + intQueueDueMins

                            ' The string is built in the format produced by MinsToTime and parsed
                            ' back by CDate at the end.
                            strDueDate = CStr(Year(datCallDate)) & "-" & Month(datCallDate).ToString("00") & "-" & Day(datCallDate).ToString("00") & " " & MinsToTime(intDueTimeInMins)

                        End If

                        If (intAdjustedDueMins > 0) And intQueueBusiHrsInMins > 0 Then

                            'If minutes remain
                            ' Loop through the next x days until all minutes are finished. Adjust the minutes.
                            bolDueDateFound = False
                            intDueDateCounter = 0

                            Do
                                ' This branch skips Saturday and Sunday only when
                                ' OnlyWeekdays is set. The loop has no other exit than a business day
                                ' using up the remainder, so it depends on the end time being
                                ' later than the start time.
                                intWeekday = intWeekday + 1
                                intDueDateCounter = intDueDateCounter + 1

                                'Wrap around from Saturday (7) to Sunday (1)
                                If intWeekday = 8 Then
                                    intWeekday = 1
                                End If

                                'If it is Monday-Friday then check if queue minutes exceed Queue Daily Hours
                                If bolCheckOnlyWeekDays = False Or (intWeekday >= 2 And intWeekday <= 6) Then

                                    'Determine if remaining minutes exceed daily business hours
                                    intAdjustedDueMins = intAdjustedDueMins - intQueueBusiHrsInMins

                                    'if all minutes have been dealt with then we have found the due date
                                    If intAdjustedDueMins <= 0 Then
                                        'Add the minutes that did not subtract to the start time
                                        'This will give us a new time
                                        intAdjustedDueMins = intAdjustedDueMins + intQueueBusiHrsInMins

                                        'Flag the we have finished calculating minutes and leave the loop
                                        bolDueDateFound = True
                                    End If

                                End If

                            Loop Until bolDueDateFound = True

                            ' Continuing the example, 540 + 60 = 600 gives Tuesday 10:00 with a
                            ' counter of 1; the same call on a Friday gives Monday 10:00 with a
                            ' counter of 3.
                            intDueTimeInMins = intQueueStartTimeInMins + intAdjustedDueMins

                            ' Only the date part of this value is used, because the time comes
                            ' from intDueTimeInMins in the string below.
                            datDueDate = DateAdd("d", intDueDateCounter, datCallDate)

                            strDueDate = CStr(Year(datDueDate)) & "-" & Month(datDueDate).ToString("00") & "-" & Day(datDueDate).ToString("00") & " " & MinsToTime(intDueTimeInMins)

                        End If

                    End If

                Else

                    'Execute the following code if this is an absolute response time

                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> An absolute response time")

                    ' Absolute response minutes count clock time, not business hours.
                    datDueDate = DateAdd(DateInterval.Minute, intQueueDueMins, datCallDate)

                    ' With OnlyWeekdays set, a due date on a weekend moves forward a
                    ' whole day at a time and keeps its time of day.
                    If bolCheckOnlyWeekDays = True Then

                        bolDueDateFound = False

                        'Step through the next due date until a weekday occurs
                        Do
                            'Go to the next date
                            intWeekday = Weekday(datDueDate, FirstDayOfWeek.Sunday)

                            'Is the due date on a weekday
                            If intWeekday >= 2 And intWeekday <= 6 Then
                                bolDueDateFound = True
                            Else
                                datDueDate = DateAdd("d", 1, datDueDate)
                            End If

                        Loop Until bolDueDateFound = True

                    End If

                    ' Formatting and parsing it back drops any fraction of a second.
                    strDueDate = Format(datDueDate, "yyyy-MM-dd HH:mm:ss")

                End If

            End If

        End If

        dtrSettings = Nothing
        db = Nothing

        ' A string that does not parse as a date leaves the fallback value in place.
        If IsDate(strDueDate) = True Then
            datDueDate = CDate(strDueDate)
        End If

        'Return the calculated due date
        Get_DueDate = datDueDate

    End Function

    ''' <summary>
    ''' Converts minutes past midnight to a time string, for example 605 gives "10:05:00 AM" and 780
    ''' gives "01:00:00 PM". When intRegionID is below 0 the hour stays in 24-hour form with no AM
    ''' or PM, so 780 gives "13:00:00 " with a trailing space.
    ''' </summary>
    Function MinsToTime(ByVal intNumMins As Integer) As String

        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Converting number of minutes past midnight to actual time")

        Dim intTimeHour As Integer = 0
        Dim intTimeMin As Integer = 0
        Dim intTimeHr As Integer = 0

        Dim strAMPM As String = ""
        Dim strTime As String = ""

        intTimeHour = 0
        intTimeMin = 0
        intTimeHr = 0

        ' Int rounds down, so 605 / 60 gives hour 10, and the remaining 5 becomes the minutes.
        intTimeHour = CInt(Int(intNumMins / 60))

        intTimeMin = intNumMins - (intTimeHour * 60)

        'New Code 2013-05-23 for regional time
        If intRegionID >= 0 Then

            'adjust to 12 hour time
            If intTimeHour >= 12 Then
                strAMPM = "PM"

                If intTimeHour > 12 Then
                    intTimeHour = intTimeHour - 12
                End If

            Else
                strAMPM = "AM"
            End If

        End If

        strTime = intTimeHour.ToString("00") & ":" & intTimeMin.ToString("00") & ":00 " & strAMPM

        'Return the absolute time string
        MinsToTime = strTime

    End Function

    'Check for attachments if there are any add them to the Database
    Public Function Process_Attachments(ByVal objMail As Parse.EmailMessage, ByVal intSiteID As Integer, ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer, ByVal intActionCount As Integer, ByVal strTempAttFolder As String) As Integer

        'Check if there are Attachments, if so convert each of them to a file
        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Checking for email attachments")

        ' The return value counts every attachment that was attempted, including ones that failed.
        ' A failure is logged and processing continues with the next attachment. The intSiteID
        ' parameter hides the class field, so attachments are stored under the caller's site.
        Dim intAttachTotal As Integer = 0

        Dim bolAttachCopyError As Boolean = False

        Dim objAttachment As Parse.Attachment

        Dim strTempFile As String = String.Empty

        Dim strAttachFilename As String = String.Empty
        Dim strAttachFilepath As String = String.Empty
        Dim strAttachFiletype As String = String.Empty

        Dim intLoopCount As Integer

        Dim lngAttachFileSize As Long
        Dim bytAttachFileData() As Byte
        Dim fstAttachFileStream As System.IO.FileStream = Nothing
        Dim brAttachReader As System.IO.BinaryReader

        bolAttachCopyError = False

        intAttachTotal = 0

        If objMail.Attachments.Count > 0 Then

            For intLoopCount = 1 To objMail.Attachments.Count

                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Process attachment number " & intLoopCount.ToString)

                'Increment the attachment counter
                intAttachTotal = intLoopCount

                'Note: go back one place for the array pos (i.e. array starts at 0)
                objAttachment = objMail.Attachments(intLoopCount - 1)

                'Try to save the attachment to a specified folder
                Try
                    'Note: Quiksoft "FileName" is the full path or file name including full path (i.e. C:\program\temp\somefile.ext
                    'when in "-safe" mode
                    'if intAttMode = 0 Then use filename and not validfilename
                    'if intAttMode = 1 or 2 Then use validfilename and filename
                    'Note: should change this as it is not a valid filename.
                    'It is actually a valid file path OR possibly just the "FileName"

                    If intAttMode = 0 Then
                        strAttachFilename = Correct_Filename(objAttachment.Filename)
                    Else
                        strAttachFilename = Correct_Filename(objAttachment.GetValidFileName)
                    End If

                    'If the attachment file name is nnot provided then create a dummy name for the attachment file
                    If strAttachFilename = "" Then
                        ' Example: record 1234, attachment 2 gives "Msg_1234_Att_2.txt".
                        strAttachFilename = "Msg_" & intRecordID.ToString & "_Att_" & intLoopCount.ToString & ".txt"
                    End If

                    'Generate temporary attachment path and file name
                    strTempFile = ".tmp"

                    'If we use **regular** file name, do path manipulation in settings
                    If intAttMode = 0 Then
                        ' c:\inmail\files\file.tmp
                        ' Strangely enough this the one case that is the most used in v5.
                        Dim strAttachLeafName As String = Path.GetFileName(strAttachFilename)
                        ' GetFileName drops any directory part of the name, so the file is written
                        ' directly in strTempAttFolder, and an empty, "." or ".." leaf gets the
                        ' generated name instead.
                        If strAttachLeafName = "" Or strAttachLeafName = "." Or strAttachLeafName = ".." Then
                            strAttachLeafName = "Msg_" & intRecordID.ToString & "_Att_" & intLoopCount.ToString & ".txt"
                        End If
                        ' No separator is added here, so in mode 0 strTempAttFolder has to end
                        ' with one.
                        strAttachFilepath = strTempAttFolder & "" & strAttachLeafName
                    Else
                        ' c:\inmail/file/1234_recordtype0_0_0.tmp
                        ' In reality this was created for V6.0 but migrated to V5.X instead as it though
                        ' It was neater.
                        strAttachFilepath = strTempAttFolder & "\HD" & intRecordID.ToString & "_" & intRecordTypeID.ToString & "_" & intActionCount.ToString & "_" & intAttachTotal.ToString & strTempFile
                    End If

                    ' In the other modes the temporary name is built from the record, so record
                    ' 1234, type 1, action 0 and attachment 2 give "\HD1234_1_0_2.tmp", and the
                    ' folder must not end with a separator. The database keeps strAttachFilename,
                    ' not this path.
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Generated attachment file path " & strAttachFilepath)

                    'Save the email attachment to the temporary file path and file name
                    'Name, Override, Compress
                    'Extract software handles what compression is needed to save.
                    objAttachment.Save(strAttachFilepath, True, True)

                    ' read the file into data format again
                    fstAttachFileStream = New System.IO.FileStream(strAttachFilepath, FileMode.Open, FileAccess.Read)

                    brAttachReader = New System.IO.BinaryReader(fstAttachFileStream)

                    ' The whole file is read into memory before it is stored.
                    bytAttachFileData = brAttachReader.ReadBytes(CInt(fstAttachFileStream.Length))
                    lngAttachFileSize = fstAttachFileStream.Length

                    'Add the attachment to the database
                    Add_Attachment(intSiteID, strAttachFilename, CInt(lngAttachFileSize), bytAttachFileData, intRecordID, intRecordTypeID, intActionCount, intAttachTotal)

                    ' The stream has to be closed before the delete below, or the delete fails on
                    ' the open file. Each temporary file is read and stored before the next
                    ' attachment is saved, so a repeated name in mode 0 only overwrites a file
                    ' already used.
                    fstAttachFileStream.Close()
                    fstAttachFileStream.Dispose()
                    fstAttachFileStream = Nothing

                    'Delete the temprary file
                    While System.IO.File.Exists(strAttachFilepath) = True
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> File " & strAttachFilepath & " still exists")
                        ' A delete that throws goes to the catch, so the attachment counts as
                        ' failed even though it has already been stored.
                        System.IO.File.Delete(strAttachFilepath)
                    End While

                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Temporary file has been deleted")

                Catch exAttachCopyError As Exception
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Process_Attachments Failed: " & exAttachCopyError.Source & " - " & exAttachCopyError.Message)
                    bolAttachCopyError = True
                    If fstAttachFileStream IsNot Nothing Then
                        fstAttachFileStream.Close()
                        fstAttachFileStream = Nothing
                    End If
                    Try
                        If System.IO.File.Exists(strAttachFilepath) = True Then
                            System.IO.File.Delete(strAttachFilepath)
                        End If
                    Catch exDeleteError As Exception
                        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> File " & strAttachFilepath & " could not be deleted: " & exDeleteError.Message)
                    End Try
                End Try

            Next intLoopCount

        End If

        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Finished checking attachments")

        Process_Attachments = intAttachTotal

    End Function


End Class
