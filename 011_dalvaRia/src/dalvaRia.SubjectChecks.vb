#Region " LIBRARY IMPORTS "

Imports System
Imports System.IO.StringWriter
Imports System.Data.SqlClient
Imports System.Convert
Imports AlreRen.belroLor
Imports AlreRen.belroLor.Library
Imports Parse.Net
Imports POP3.Net
Imports IMAP4.Net
Imports SSL.Net
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data.SqlClient

#End Region

Partial Public Class dalvaRia
    Inherits System.ServiceProcess.ServiceBase

#Region " PRIVATE VARIABLES "

#End Region

#Region " PUBLIC METHODS "

    ''' <summary>
    ''' The connection string is set again before each counter request, so the tools object
    ''' always works against the current strConnect. UseMasterCounters in the global settings
    ''' picks which counters are used.
    ''' </summary>
    Public Function New_CallID() As Int32
        Library.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Determining the next available CallID")

        oSystemTools.ConnectionString = strConnect

        Dim intReturn As Int32 = oSystemTools.Get_NewCall(oGlobalSettings.UseMasterCounters)

        Library.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> New Call Number: " & intReturn.ToString)

        Return intReturn
    End Function

    ''' <summary>
    ''' Same pattern as New_CallID, for action numbers.
    ''' </summary>
    Public Function New_ActionCount() As Int32
        Library.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Determining the next available ActionCount")

        oSystemTools.ConnectionString = strConnect

        Dim intReturn As Int32 = oSystemTools.Get_NewActionCount(oGlobalSettings.UseMasterCounters)

        Library.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> New ActionCount: " & intReturn.ToString)

        Return intReturn
    End Function

    ''' <summary>
    ''' Older scanner. It walks the characters after the first prefix, keeps only digits, and
    ''' stops at the first character equal to the suffix, so "[Ticket#12a3]" yields 123. If no
    ''' suffix character is met, the result is 0.
    ''' </summary>
    Public Function Check_Subject_Orig(ByVal strSubject As String) As Integer
        'incoming subject, and then passing it back.
        Library.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking The Subject Field Of The Message For Ticket #")

        Dim i As Integer = 0

        Dim j As Integer = 0
        Dim intCallID As Integer = 0
        Dim str_ID As String = ""

        Dim strPrefix As String = oGlobalSettings.CallTagPrefix
        Dim strSuffix As String = oGlobalSettings.CallTagSuffix

        strSubject = Replace(strSubject, " ", "") 'get rid of all of the spaces in the subject.
        intCallID = 0
        str_ID = ""
        'find the first occurence of strPrefix
        i = InStr(strSubject, strPrefix, CompareMethod.Text)
        Try
            If i = 0 Then
            Else
                Dim intFirst As Integer = i + Len(strPrefix)
                Dim intLast As Integer = Len(strSubject)
                'loop from the first post the prefix looking for the first numeric occurence.
                For j = intFirst To intLast
                    ' The comparison is one character against the whole suffix, ignoring case,
                    ' so only a one-character suffix can end the walk.
                    If Mid(strSubject, j, 1).ToUpper <> strSuffix.ToUpper Then
                        If IsNumeric(Mid(strSubject, j, 1)) = True Then
                            str_ID = str_ID & Mid(strSubject, j, 1)
                        End If
                    Else
                        ' An empty digit run, as in "[Ticket#]", leaves the result at 0.
                        If IsNumeric(str_ID) = False Then
                        Else
                            ' A digit run too long for Integer throws here. The catch logs it
                            ' and 0 is returned.
                            intCallID = str_ID
                        End If
                        Exit For
                    End If
                Next
            End If
        Catch ex2 As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Check_Subject - Error when processing subject " & ex2.Source & " - " & ex2.Message)
        End Try

        If intCallID = 0 Then
        Else
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> The Call ID Is " & intCallID.ToString)
        End If

        If intCallID = 0 Then
            'no call id was detected
            Library.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> A Ticket # Was Not Found")
        End If

        Return intCallID
    End Function

    ''' <summary>
    ''' Tries up to three tag pairs in order: the configured call tags, then the built-in
    ''' "[Ticket #" ... "]" when default tags are enabled, then the custom call tags. A later
    ''' pair runs only while the ID is still 0, so the first pair that yields a non-zero number
    ''' wins. Spaces are removed from the subject and the tags first, so "[Ticket # 123]" and
    ''' "[Ticket#123]" match alike.
    ''' </summary>
    Public Function Check_Subject(ByVal strSubject As String) As Integer
        'incoming subject, and then passing it back.
        Library.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking The Subject Field Of The Message For Ticket #")

        Dim i As Integer = 0
        Dim m As Integer = 0 'Position of closing Ticket# tag to resume searching from.

        Dim first As Integer = 0
        Dim count As Integer = 0

        Dim intCallID As Integer = 0

        Dim strPrefix As String = ""
        Dim strSuffix As String = ""
        Dim strTempTagData As String = ""

        strSubject = Replace(strSubject, " ", "") 'get rid of all of the spaces in the subject.

        'First Test Standard Named Call Tags
        strPrefix = Replace(oGlobalSettings.CallTagPrefix, " ", "")  'get rid of all of the spaces in the subject.
        strSuffix = Replace(oGlobalSettings.CallTagSuffix, " ", "")  'get rid of all of the spaces in the subject.

        intCallID = 0
        strTempTagData = ""

        ' VB treats Nothing as equal to "", so an unset tag also skips this pair.
        If strPrefix = "" Or strSuffix = "" Then
            'one or both tags were not defined, need to skip call id parsing
        Else
            'find the first occurence of strPrefix
            i = InStr(strSubject, strPrefix, CompareMethod.Text)
            Try
                ' Only the first occurrence of the prefix is examined. If that one has no
                ' usable number, later tags in the subject are ignored for this pair.
                If i = 0 Then
                Else
                    'find the longest sequence of numbers starting at the first occurence of strPrefix
                    m = InStr(i + strPrefix.Length, strSubject, strSuffix, CompareMethod.Text)
                    ' InStr returns 0 when the suffix is missing, and the search starts just
                    ' after the prefix, so a suffix text inside the prefix is not matched there.
                    If m <= i Then
                    Else
                        ' Example: "RE:[Ticket#123]x" with prefix "[Ticket#" gives i = 4, m =
                        ' 15, first = 12 and count = 3, so Mid takes "123".
                        first = i + strPrefix.Length
                        count = m - first
                        'cut out the possible sequence of numbers
                        strTempTagData = Mid(strSubject, first, count)
                        ' IsNumeric also accepts a sign or a decimal point. The implicit
                        ' conversion below then rounds to an Integer, or throws on overflow,
                        ' and the catch leaves the ID at 0.
                        If IsNumeric(strTempTagData) = True Then
                            'see if we have a numeric value.  If so
                            intCallID = strTempTagData
                        End If
                    End If
                End If
            Catch ex2 As Exception
                ' Parse errors are logged and swallowed so the next tag pair is still tried.
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Check_Subject - Error when processing subject " & ex2.Source & " - " & ex2.Message)
            End Try
        End If

        'Then Test Default Hard Coded Call Tags (if applicable)
        If (intCallID = 0) And (blnEnableDefaultTags = True) Then
            ' A configured tag holding 0 counts as not found, so the subject falls through to
            ' the default tags as well.
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Check For Default Ticket Syntax Enabled")

            ' Spaces are stripped here too, so the default tag matches the space-free subject.
            strPrefix = Replace("[Ticket #", " ", "")
            strSuffix = Replace("]", " ", "")

            intCallID = 0
            strTempTagData = ""
            first = 0
            count = 0

            If strPrefix = "" Or strSuffix = "" Then
                'one or both tags were not defined, need to skip call id parsing
            Else
                'find the first occurence of strPrefix
                i = InStr(strSubject, strPrefix, CompareMethod.Text)
                Try
                    If i = 0 Then
                    Else
                        'find the longest sequence of numbers starting at the first occurence of strPrefix
                        m = InStr(i, strSubject, strSuffix, CompareMethod.Text)
                        If m <= i Then
                        Else
                            first = i + strPrefix.Length
                            count = m - first
                            'cut out the possible sequence of numbers
                            strTempTagData = Mid(strSubject, first, count)
                            If IsNumeric(strTempTagData) = True Then
                                'see if we have a numeric value.  If so
                                intCallID = strTempTagData
                            End If
                        End If
                    End If
                Catch ex2 As Exception
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Check_Subject - Error when processing subject " & ex2.Source & " - " & ex2.Message)
                End Try
            End If
        End If

        'Next test Custom Call Tags if Enabled
        If (intCallID = 0) And (strCustomCallTagPrefix <> "") And (strCustomCallTagSuffix <> "") Then
            ' This checks the raw custom settings; their spaces are removed only afterwards.
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Check For Custom Call Tag Enabled")

            strPrefix = Replace(strCustomCallTagPrefix, " ", "")  'get rid of all of the spaces in the subject.
            strSuffix = Replace(strCustomCallTagSuffix, " ", "")  'get rid of all of the spaces in the subject.

            intCallID = 0
            strTempTagData = ""

            'find the first occurence of strPrefix
            i = InStr(strSubject, strPrefix, CompareMethod.Text)
            Try
                If i = 0 Then
                Else
                    'find the longest sequence of numbers starting at the first occurence of strPrefix
                    m = InStr(i + strPrefix.Length, strSubject, strSuffix, CompareMethod.Text)
                    If m <= i Then
                    Else
                        first = i + strPrefix.Length
                        count = m - first
                        'cut out the possible sequence of numbers
                        strTempTagData = Mid(strSubject, first, count)
                        If IsNumeric(strTempTagData) = True Then
                            'see if we have a numeric value.  If so
                            intCallID = strTempTagData
                        End If
                    End If
                End If
            Catch ex2 As Exception
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Check_Subject - Error when processing subject " & ex2.Source & " - " & ex2.Message)
            End Try

        End If


        If intCallID <> 0 Then
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> The Call ID Is " & intCallID.ToString)
        Else
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> A Ticket # Was Not Found")
        End If

        ' 0 means no ticket number was found. Callers cannot tell it apart from an explicit
        ' ticket 0.
        Return intCallID
    End Function

    ''' <summary>
    ''' A case-insensitive search for the tag anywhere in the subject. Unlike the ID parsers,
    ''' spaces are not removed here, so the tag must appear with the same spacing. An empty tag
    ''' always gives False.
    ''' </summary>
    Public Function Check_SubjectForRedirectTag(ByVal strSubject As String, ByVal strRedirectTag As String) As Boolean
        'checks for redirect tags
        Library.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking The Subject Field For Redirect Tag: " & strRedirectTag)

        Dim blnTagFound As Boolean = False

        'find the first occurence of strPrefix
        If strRedirectTag = "" Then
            'one tag was not defined, need to skip call id parsing
        Else
            Try
                Dim i As Integer = 0 'FirstOccurance of tag strPrefix
                i = InStr(strSubject, strRedirectTag, CompareMethod.Text)
                If i <> 0 Then
                    blnTagFound = True
                End If
            Catch ex2 As Exception
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Check_SubjectForRedirectTag - Error when processing subject " & ex2.Source & " - " & ex2.Message)
            End Try
        End If

        If blnTagFound = True Then
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Redirect Tag Detected")
        Else
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Redirect Tag Was Not Detected")
        End If

        Return blnTagFound
    End Function

    ''' <summary>
    ''' Task version of the older character walk. It returns -99 rather than 0 when no task
    ''' number is found, so callers test for -99 here but for 0 in Check_SubjectForTask.
    ''' </summary>
    Public Function Check_SubjectForTask_Orig(ByVal strSubject As String) As Integer
        'incoming subject, and then passing it back.
        Library.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking The Subject Field Of The Message For Task")

        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim intActionID As Integer = 0
        Dim str_ID As String = String.Empty

        Dim strPrefix As String = String.Empty
        Dim strSuffix As String = String.Empty

        strSubject = Replace(strSubject, " ", "") 'get rid of all of the spaces in the subject.

        'First Test Custom Action / Task Tags (if applicable)
        strPrefix = oGlobalSettings.TaskTagPrefix
        strSuffix = oGlobalSettings.TaskTagSuffix

        ' -99 marks "not found". A tag holding 0 returns 0, which stays distinct from -99.
        intActionID = -99
        str_ID = ""

        'find the first occurence of strPrefix
        i = InStr(strSubject, strPrefix, CompareMethod.Text)
        Try
            If i = 0 Then
            Else
                Dim intFirst As Integer
                Dim intLast As Integer

                intFirst = i + Len(strPrefix)
                intLast = Len(strSubject)

                'loop from the first post the prefix looking for the first numeric occurence.
                For j = intFirst To intLast
                    If Mid(strSubject, j, 1).ToUpper <> strSuffix.ToUpper Then
                        If IsNumeric(Mid(strSubject, j, 1)) = True Then
                            str_ID = str_ID & Mid(strSubject, j, 1)
                        End If
                    Else
                        ' With no digits before the suffix, intActionID keeps -99.
                        If IsNumeric(str_ID) = False Then
                        Else
                            intActionID = str_ID
                        End If
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Check_SubjectForTask - Error when processing subject " & ex.Source & " - " & ex.Message)
        End Try

        If intActionID <> -99 Then
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> The Task ID Is " & intActionID)
        Else
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Task Update Was Not Detected")
        End If

        Return intActionID
    End Function

    ''' <summary>
    ''' Same three-stage order as Check_Subject, with the built-in "[Action #" ... "]" form in
    ''' the middle. Spaces are removed from the subject and the tags before matching.
    ''' </summary>
    Public Function Check_SubjectForTask(ByVal strSubject As String) As Integer
        'incoming subject, and then passing it back.
        Library.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking The Subject Field Of The Message For Task")

        Dim i As Integer = 0

        Dim first As Integer = 0
        Dim last As Integer = 0
        Dim count As Integer = 0

        Dim intActionID As Integer = 0

        Dim strPrefix As String = ""
        Dim strSuffix As String = ""
        Dim strTempTagData As String = ""

        strSubject = Replace(strSubject, " ", "") 'get rid of all of the spaces in the subject.

        'First Test Custom Action / Task Tags (if applicable)
        strPrefix = Replace(oGlobalSettings.TaskTagPrefix, " ", "")  'get rid of all of the spaces in the subject.
        strSuffix = Replace(oGlobalSettings.TaskTagSuffix, " ", "")  'get rid of all of the spaces in the subject.

        intActionID = 0
        strTempTagData = ""

        If strPrefix = "" Or strSuffix = "" Then
            'one or both tags were not defined, need to skip call id parsing
        Else
            'find the first occurence of strPrefix
            i = InStr(strSubject, strPrefix, CompareMethod.Text)
            Try
                If i = 0 Then
                Else
                    'find the longest sequence of numbers starting at the first occurence of strPrefix
                    last = InStr(i + strPrefix.Length, strSubject, strSuffix, CompareMethod.Text)
                    ' last is 0 when the suffix is missing after the prefix, which this test
                    ' also catches.
                    If last <= i Then
                    Else
                        first = i + strPrefix.Length
                        count = last - first
                        'cut out the possible sequence of numbers
                        strTempTagData = Mid(strSubject, first, count)
                        If IsNumeric(strTempTagData) = True Then
                            'see if we have a numeric value.  If so
                            intActionID = strTempTagData
                        End If
                    End If
                End If
            Catch ex2 As Exception
                ' The error is logged and the ID stays 0, so the default and custom tags are
                ' still tried.
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Check_SubjectForTask - Error when processing subject " & ex2.Source & " - " & ex2.Message)
            End Try
        End If

        'Then Test Default Action / Task Syntax if Enabled
        If (intActionID = 0) And (blnEnableDefaultTags = True) Then
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Check For Default Action / Task Syntax Enabled")

            strPrefix = Replace("[Action #", " ", "")  'get rid of all of the spaces in the subject.
            strSuffix = Replace("]", " ", "")  'get rid of all of the spaces in the subject.

            intActionID = 0
            strTempTagData = ""
            first = 0
            count = 0

            If strPrefix = "" Or strSuffix = "" Then
                'one or both tags were not defined, need to skip call id parsing
            Else
                'find the first occurence of strPrefix
                i = InStr(strSubject, strPrefix, CompareMethod.Text)
                Try
                    If i = 0 Then
                    Else
                        'find the longest sequence of numbers starting at the first occurence of strPrefix
                        last = InStr(i, strSubject, strSuffix, CompareMethod.Text)
                        If last <= i Then
                        Else
                            first = i + strPrefix.Length
                            count = last - first
                            'cut out the possible sequence of numbers
                            strTempTagData = Mid(strSubject, first, count)
                            ' Values beyond the Integer range throw on assignment and are
                            ' caught below, leaving 0.
                            If IsNumeric(strTempTagData) = True Then
                                'see if we have a numeric value.  If so
                                intActionID = strTempTagData
                            End If
                        End If
                    End If
                Catch ex2 As Exception
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Check_SubjectForTask - Error when processing subject " & ex2.Source & " - " & ex2.Message)
                End Try
            End If
        End If

        'Next test Custom Action / Task Tags if Enabled
        If (intActionID = 0) And (strCustomTaskTagPrefix <> "") And (strCustomTaskTagSuffix <> "") Then
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Check For Custom Action / Task Syntax Enabled")

            strPrefix = Replace(strCustomTaskTagPrefix, " ", "")  'get rid of all of the spaces in the subject.
            strSuffix = Replace(strCustomTaskTagSuffix, " ", "")  'get rid of all of the spaces in the subject.

            i = InStr(strSubject, strPrefix, CompareMethod.Text)
            Try
                If i = 0 Then
                Else
                    'find the longest sequence of numbers starting at the first occurence of strPrefix
                    last = InStr(i + strPrefix.Length, strSubject, strSuffix, CompareMethod.Text)
                    If last <= i Then
                    Else
                        first = i + strPrefix.Length
                        count = last - first
                        'cut out the possible sequence of numbers
                        strTempTagData = Mid(strSubject, first, count)
                        If IsNumeric(strTempTagData) = True Then
                            'see if we have a numeric value.  If so
                            intActionID = strTempTagData
                        End If
                    End If
                End If
            Catch ex2 As Exception
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Check_SubjectForTask - Error when processing subject " & ex2.Source & " - " & ex2.Message)
            End Try

        End If

        If intActionID <> 0 Then
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> The Task ID Is " & intActionID.ToString)
        Else
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Task Update Was Not Detected")
        End If

        ' 0 means no task number was found.
        Return intActionID
    End Function

    ''' <summary>
    ''' Only the configured problem tags are tried. There is no built-in or custom fallback, and
    ''' 0 is returned when nothing matches.
    ''' </summary>
    Public Function Check_SubjectForProblem(ByVal strSubject As String) As Integer
        'incoming subject, and then passing it back.
        Library.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking The Subject Field Of The Message For Problem #")

        Dim i As Integer = 0

        Dim first As Integer = 0
        Dim last As Integer = 0
        Dim count As Integer = 0

        Dim int_ID As Integer = 0

        Dim strPrefix As String = ""
        Dim strSuffix As String = ""
        Dim strTempTagData As String = ""

        strSubject = Replace(strSubject, " ", "") 'get rid of all of the spaces in the subject.

        'Test Problem Tags
        strPrefix = Replace(oGlobalSettings.ProblemTagPrefix, " ", "")  'get rid of all of the spaces in the subject.
        strSuffix = Replace(oGlobalSettings.ProblemTagSuffix, " ", "")  'get rid of all of the spaces in the subject.

        int_ID = 0
        strTempTagData = ""

        If strPrefix = "" Or strSuffix = "" Then
            'one or both tags were not defined, need to skip problem id parsing
        Else
            'find the first occurence of strPrefix
            i = InStr(strSubject, strPrefix, CompareMethod.Text)
            Try
                If i = 0 Then
                Else
                    'find the longest sequence of numbers starting at the first occurence of strPrefix
                    last = InStr(i + strPrefix.Length, strSubject, strSuffix, CompareMethod.Text)
                    If last <= i Then
                    Else
                        first = i + strPrefix.Length
                        count = last - first
                        'cut out the possible sequence of numbers
                        strTempTagData = Mid(strSubject, first, count)
                        ' Same numeric rules as the ticket parser: signs and decimals pass,
                        ' and overflow is caught and leaves 0.
                        If IsNumeric(strTempTagData) = True Then
                            'see if we have a numeric value.  If so
                            int_ID = strTempTagData
                        End If
                    End If
                End If
            Catch ex2 As Exception
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Check_SubjectForProblem - Error when processing subject " & ex2.Source & " - " & ex2.Message)
            End Try
        End If

        If int_ID <> 0 Then
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> The Problem ID Is " & int_ID.ToString)
        Else
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> A Problem # Was Not Found")
        End If

        Return int_ID
    End Function

#End Region

End Class
