' Helpers for the reporting dashboard page that fill placeholder tags in report text and turn
' relative date keywords into concrete date strings. ReplaceCRMTags and ReplaceSystemLabels
' rewrite the caller's string in place. They swap bracketed tags, matched in any letter case, for
' values from the database, the session user and oGlobalSettings, and pass text values through
' XMLSafe first. GetKeyDate normalises its keyword with ConvertSpecialCases, then builds a year,
' month and day string joined by the class field strDelimiter, using FirstDayOfTheWeek and
' LastDayOfTheWeek for Monday-to-Sunday weeks. The methods share the class fields strSQL,
' strConnect, oGlobalSettings and strDelimiter, and each lookup overwrites strSQL.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Linq
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.Services
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.Web.UI.DataVisualization.Charting
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic.Strings
Imports AlreRen.belroLor.Library
Imports System.Web.Script.Serialization

Partial Public Class reporting_dashboard
    Inherits System.Web.UI.Page

#Region "Other functions/subs"
    ''' <summary>
    ''' Looks up the session user's CRM contact by matching the user's email or alias against any of
    ''' three email columns or the username. Values are filled only when exactly one row comes back.
    ''' With no match or several matches, every tag except [CRMCONTACT_EMAIL] becomes an empty
    ''' string, and with no session user that one is empty too.
    ''' </summary>
    Public Sub ReplaceCRMTags(ByRef strReportData As String)
        Dim strCRM_USERID As String = String.Empty
        Dim strCRM_COMPANYID As String = String.Empty

        Dim strCRM_USER_FIRSTNAME As String = String.Empty
        Dim strCRM_USER_LASTNAME As String = String.Empty
        Dim strCRM_USER_USERNAME As String = String.Empty
        Dim strCRM_USER_JOBTITLE As String = String.Empty
        Dim strCRM_USER_COMPNAME As String = String.Empty
        Dim strCRM_USER_EMAILADDRESS As String = String.Empty

        If IsNothing(Session("HD_USER")) = False Then
            strCRM_USER_EMAILADDRESS = CType(Session("HD_USER"), UserDetails).Email
            Dim strAlias As String = CType(Session("HD_USER"), UserDetails).AliasUsername
            strSQL = "SELECT ContactID, OrganizationID, FirstName, LastName, Username, JobTitle, OrgName As CompanyName " &
                     "FROM vew_VCRMCompanyAndContactDetails  " &
                     "WHERE (EmailAddress1 = @Email OR EmailAddress2 = @Email OR EmailAddress3 = @Email)  " &
                     "OR (EmailAddress1 = @Alias OR EmailAddress2 = @Alias OR EmailAddress3 = @Alias)  " &
                     "OR (Username = @Email OR Username = @Alias)"

            Dim globalVars As New SqlDatabase(strConnect)
            Dim dsCRMDetails As New DataSet
            Dim oCmd As Common.DbCommand = globalVars.GetSqlStringCommand(strSQL)
            ' If(..., String.Empty) sends an empty string rather than Nothing when the session
            ' user has no email or alias.
            globalVars.AddInParameter(oCmd, "@Email", DbType.String, If(strCRM_USER_EMAILADDRESS, String.Empty))
            globalVars.AddInParameter(oCmd, "@Alias", DbType.String, If(strAlias, String.Empty))
            dsCRMDetails = CType(globalVars, Database).ExecuteDataSet(oCmd)
            If dsCRMDetails.Tables(0).Rows.Count = 1 Then
                If IsDBNull(dsCRMDetails.Tables(0).Rows(0).Item("ContactID")) = False Then
                    ' ContactID and OrganizationID are cast to Guid and turned into text. A DBNull
                    ' in any column leaves that tag blank rather than failing on the cast.
                    strCRM_USERID = CType(dsCRMDetails.Tables(0).Rows(0).Item("ContactID"), Guid).ToString()
                Else
                    strCRM_USERID = ""
                End If
                If IsDBNull(dsCRMDetails.Tables(0).Rows(0).Item("OrganizationID")) = False Then
                    strCRM_COMPANYID = CType(dsCRMDetails.Tables(0).Rows(0).Item("OrganizationID"), Guid).ToString()
                Else
                    strCRM_COMPANYID = ""
                End If
                If IsDBNull(dsCRMDetails.Tables(0).Rows(0).Item("FirstName")) = False Then
                    strCRM_USER_FIRSTNAME = dsCRMDetails.Tables(0).Rows(0).Item("FirstName")
                Else
                    strCRM_USER_FIRSTNAME = ""
                End If
                If IsDBNull(dsCRMDetails.Tables(0).Rows(0).Item("LastName")) = False Then
                    strCRM_USER_LASTNAME = dsCRMDetails.Tables(0).Rows(0).Item("LastName")
                Else
                    strCRM_USER_LASTNAME = ""
                End If
                If IsDBNull(dsCRMDetails.Tables(0).Rows(0).Item("Username")) = False Then
                    strCRM_USER_USERNAME = dsCRMDetails.Tables(0).Rows(0).Item("Username")
                Else
                    strCRM_USER_USERNAME = ""
                End If
                If IsDBNull(dsCRMDetails.Tables(0).Rows(0).Item("JobTitle")) = False Then
                    strCRM_USER_JOBTITLE = dsCRMDetails.Tables(0).Rows(0).Item("JobTitle")
                Else
                    strCRM_USER_JOBTITLE = ""
                End If
                If IsDBNull(dsCRMDetails.Tables(0).Rows(0).Item("CompanyName")) = False Then
                    strCRM_USER_COMPNAME = dsCRMDetails.Tables(0).Rows(0).Item("CompanyName")
                Else
                    strCRM_USER_COMPNAME = ""
                End If
            End If
            dsCRMDetails.Dispose()
        Else
            strCRM_USER_EMAILADDRESS = ""
        End If

        ' Starting at position 1 with count -1 replaces every occurrence, and CompareMethod.Text
        ' matches the tag in any case, e.g. [crmcontactid] too. The two GUID values skip XMLSafe
        ' because their text form holds only hex digits and hyphens.
        strReportData = Replace(strReportData, "[CRMCONTACTID]", strCRM_USERID, 1, -1, CompareMethod.Text)
        strReportData = Replace(strReportData, "[CRMCONTACT_COMPANYID]", strCRM_COMPANYID, 1, -1, CompareMethod.Text)
        strReportData = Replace(strReportData, "[CRMCONTACT_FIRSTNAME]", XMLSafe(strCRM_USER_FIRSTNAME), 1, -1, CompareMethod.Text)
        strReportData = Replace(strReportData, "[CRMCONTACT_LASTNAME]", XMLSafe(strCRM_USER_LASTNAME), 1, -1, CompareMethod.Text)
        strReportData = Replace(strReportData, "[CRMCONTACT_USERNAME]", XMLSafe(strCRM_USER_USERNAME), 1, -1, CompareMethod.Text)
        strReportData = Replace(strReportData, "[CRMCONTACT_JOBTITLE]", XMLSafe(strCRM_USER_JOBTITLE), 1, -1, CompareMethod.Text)
        strReportData = Replace(strReportData, "[CRMCONTACT_COMPANYNAME]", XMLSafe(strCRM_USER_COMPNAME), 1, -1, CompareMethod.Text)
        strReportData = Replace(strReportData, "[CRMCONTACT_EMAIL]", XMLSafe(strCRM_USER_EMAILADDRESS), 1, -1, CompareMethod.Text)

    End Sub
    ''' <summary>
    ''' Replaces [SYSLABEL1] up to [SYSLABELn], where n is the highest LabelID in tbl_SystemLabels,
    ''' with the matching SysLabel entry from oGlobalSettings, escaped by XMLSafe. Because the
    ''' closing bracket is part of the tag, [SYSLABEL1] never matches inside [SYSLABEL10].
    ''' </summary>
    Public Sub ReplaceSystemLabels(ByRef strReportData As String)
        Dim i As Integer
        Dim oCmd As Common.DbCommand
        Dim dbGlobalVars As Database
        Dim rdData As SqlDataReader
        Dim intMaxID As Integer = 0

        strSQL = "SELECT MAX(LabelID) As MaxID FROM tbl_SystemLabels"

        dbGlobalVars = New SqlDatabase(strConnect)
        oCmd = dbGlobalVars.GetSqlStringCommand(strSQL)
        oCmd.CommandTimeout = oGlobalSettings.SQLCommandTimeout
        rdData = dbGlobalVars.ExecuteReader(oCmd)
        If rdData.Read = True Then
            ' MAX over an empty table returns one row holding DBNull. In that case intMaxID stays
            ' 0 and the loop below does nothing.
            If IsDBNull(rdData.Item("MaxID")) = False Then
                intMaxID = rdData.Item("MaxID")
            End If
        End If
        rdData.Close()
        rdData = Nothing
        oCmd.Dispose()

        For i = 1 To intMaxID
            strReportData = Replace(strReportData, "[SYSLABEL" & i.ToString & "]", XMLSafe(oGlobalSettings.SysLabels("SysLabel" & i.ToString)), 1, -1, CompareMethod.Text)
        Next i
    End Sub
    ''' <summary>
    ''' Removes only the exact bare tags &lt;html&gt;, &lt;/html&gt;, &lt;body&gt; and
    ''' &lt;/body&gt;, in any letter case. A tag carrying attributes, such as &lt;body
    ''' class=...&gt;, is left as it is.
    ''' </summary>
    Public Function RemoveUnwantedTags(strSourceData As String) As String
        Dim strClear1 As String = Replace(strSourceData, "<html>", "", 1, -1, CompareMethod.Text)
        Dim strClear2 As String = Replace(strClear1, "</html>", "", 1, -1, CompareMethod.Text)
        Dim strClear3 As String = Replace(strClear2, "<body>", "", 1, -1, CompareMethod.Text)
        Return Replace(strClear3, "</body>", "", 1, -1, CompareMethod.Text)
    End Function
    ''' <summary>
    ''' Escapes only &amp;, &gt; and &lt;; quotes pass through unchanged.
    ''' </summary>
    Function XMLSafe(strTextData As String) As String
        ' The ampersand must be escaped first. Otherwise the "&" in the new "&gt;" and "&lt;"
        ' would be escaped again into "&amp;gt;".
        strTextData = Replace(strTextData, "&", "&amp;")
        strTextData = Replace(strTextData, ">", "&gt;")
        strTextData = Replace(strTextData, "<", "&lt;")
        Return strTextData
    End Function

    ''' <summary>
    ''' Turns a date keyword into a year-month-day string joined by strDelimiter; position 0 asks
    ''' for the start of the period and any other value for its end. The keyword may carry a signed
    ''' offset in whole units of the period, e.g. THISMONTH -2 or THISWEEK +1. Text that is no known
    ''' keyword, such as a literal date, is returned unchanged.
    ''' </summary>
    Public Function GetKeyDate(inputDate As String, position As Integer) As String

        Dim calcDate As DateTime = Nothing
        Dim sReturn As String = String.Empty
        Dim strKeyword As String

        strKeyword = ConvertSpecialCases(inputDate)

        Dim dateOnly As String = String.Empty
        Dim parameter As Integer = Nothing



        Dim dateRel() As String = New String(2) {}
        ' Splits on the first sign found. For THISYEAR -1 the parts are THISYEAR and 1, so
        ' parameter holds the size of the offset and each case checks the sign again. The text
        ' after the sign must convert with CInt or an exception is thrown. A literal yyyy-MM-dd
        ' date still converts its month part and then falls through to Case Else.
        If strKeyword.Contains("-") Then
            Dim parts() As String = strKeyword.Split("-")
            dateOnly = parts(0).Trim
            parameter = CInt(parts(1).Trim)
        ElseIf strKeyword.Contains("+") Then
            Dim parts() As String = strKeyword.Split("+")
            dateOnly = parts(0).Trim
            parameter = CInt(parts(1).Trim)
        Else
            dateOnly = strKeyword
            parameter = 0
        End If


        Select Case dateOnly
            Case "THISYEAR"
                If strKeyword.Contains("-") Then
                    calcDate = Now.AddYears(0 - parameter)
                ElseIf strKeyword.Contains("+") Then
                    calcDate = Now.AddYears(parameter)
                Else
                    calcDate = Now
                End If
                ' Example: with THISYEAR -1 in year Y, the start is (Y-1), 01, 01 and the end is
                ' (Y-1), 12, 31, since December always has 31 days.
                If position = 0 Then
                    'FROM yyyy-01-01
                    sReturn = calcDate.Year.ToString() & strDelimiter & "01" & strDelimiter & "01"
                Else
                    'TO   yyyy-12-31
                    sReturn = calcDate.Year.ToString() & strDelimiter & "12" & strDelimiter & DateTime.DaysInMonth(calcDate.Year, 12).ToString()
                End If
            Case "THISMONTH"
                If strKeyword.Contains("-") Then
                    ' AddMonths handles year rollover and clamps the day. LASTMONTH during January
                    ' lands in December of the previous year, and on the 31st of March it lands on
                    ' the last day of February.
                    calcDate = Now.AddMonths(0 - parameter)
                ElseIf strKeyword.Contains("+") Then
                    calcDate = Now.AddMonths(parameter)
                Else
                    calcDate = Now
                End If
                If position = 0 Then
                    'FROM yyyy-MM-01
                    sReturn = calcDate.Year.ToString() & strDelimiter & Format(calcDate.Month, "0#") & strDelimiter & "01"
                Else
                    'TO   yyyy-MM-dd
                    sReturn = calcDate.Year.ToString() & strDelimiter & Format(calcDate.Month, "0#") & strDelimiter & DateTime.DaysInMonth(calcDate.Year, calcDate.Month).ToString()

                End If
            ' The offset moves by seven days before snapping to the week. On a Wednesday, LASTWEEK
            ' steps to the previous Wednesday; FirstDayOfTheWeek then subtracts 2 days to reach
            ' that week's Monday, and LastDayOfTheWeek adds 4 to reach its Sunday.
            Case "THISWEEK"
                If strKeyword.Contains("-") Then
                    calcDate = Now.AddDays(-7 * parameter)
                ElseIf strKeyword.Contains("+") Then
                    calcDate = Now.AddDays(7 * parameter)
                Else
                    calcDate = Now
                End If
                If position = 0 Then
                    calcDate = FirstDayOfTheWeek(calcDate)
                Else
                    calcDate = LastDayOfTheWeek(calcDate)
                End If
                ' The 0# format pads month and day to two digits, e.g. 3 becomes 03.
                sReturn = calcDate.Year.ToString() & strDelimiter & Format(calcDate.Month, "0#") & strDelimiter & Format(calcDate.Day, "0#")
            ' Day keywords ignore position, so the start and end of the range are the same day.
            Case "THISDAY"
                If strKeyword.Contains("-") Then
                    calcDate = Now.AddDays(0 - parameter)
                ElseIf strKeyword.Contains("+") Then
                    calcDate = Now.AddDays(parameter)
                Else
                    calcDate = Now
                End If
                sReturn = calcDate.Year.ToString() & strDelimiter & Format(calcDate.Month, "0#") & strDelimiter & Format(calcDate.Day, "0#")
            Case "TODAY"
                If strKeyword.Contains("-") Then
                    calcDate = Now.AddDays(0 - parameter)
                ElseIf strKeyword.Contains("+") Then
                    calcDate = Now.AddDays(parameter)
                Else
                    calcDate = Now
                End If
                sReturn = calcDate.Year.ToString() & strDelimiter & Format(calcDate.Month, "0#") & strDelimiter & Format(calcDate.Day, "0#")
            Case "THISFISCALYEAR"
                Dim fiscalStart As String = oGlobalSettings.FiscalStart
                Dim fiscalEnd As String = oGlobalSettings.FiscalEnd
                ' If either fiscal setting is not a parseable date, the result is an empty string.
                If IsDate(fiscalStart) = False Or IsDate(fiscalEnd) = False Then
                    sReturn = ""
                    Exit Select
                End If

                ' The pattern strips every digit and lowercase letter, plus an uppercase letter
                ' only at the end. The first remaining character is taken as the separator, so a
                ' yyyy-MM-dd setting leaves two hyphens and yields a hyphen. Pieces 1 and 2 of the
                ' split are read as month and day, so the setting must be in year, month, day
                ' order.
                Dim rxNotNum As New Regex("[0-9]|[a-z]|[A-Z]$")
                Dim delimiter As String = Mid(rxNotNum.Replace(fiscalStart, ""), 1, 1)
                Dim startMonth As Integer = Split(fiscalStart, delimiter)(1) '01
                Dim startDay As Integer = Split(fiscalStart, delimiter)(2) '30

                delimiter = Mid(rxNotNum.Replace(fiscalEnd, ""), 1, 1)
                Dim endMonth As Integer = Split(fiscalEnd, delimiter)(1)
                Dim endDay As Integer = Split(fiscalEnd, delimiter)(2)

                ' endYearOffset is 1 when the end month and day fall before the start within a
                ' calendar year, meaning the fiscal year runs into the next calendar year.
                ' Example: start April 1 and end March 31 gives 1, since 3 is less than 4; start
                ' January 1 and end December 31 gives 0.
                Dim endYearOffset As Integer = If(endMonth < startMonth Or (endMonth = startMonth And endDay < startDay), 1, 0)
                ' The three branches cover every current day: on or after the start day this year,
                ' earlier within the start month, or in an earlier month. With start April 1 and
                ' end March 31, in June of year Y the range is Y-04-01 to (Y+1)-03-31. In February
                ' of year Y it is (Y-1)-04-01 to Y-03-31.
                If Now.Month > startMonth Or (Now.Month = startMonth And Now.Day >= startDay) Then
                    'current fiscal year starts this calendar year 
                    'so this year
                    If position = 0 Then
                        calcDate = CDate(Now.Year & strDelimiter & startMonth.ToString() & strDelimiter & startDay.ToString()) '2021-01-30
                    Else
                        calcDate = CDate(Now.AddYears(endYearOffset).Year & strDelimiter & endMonth.ToString() & strDelimiter & endDay.ToString())
                    End If
                ElseIf Now.Month = startMonth And Now.Day < startDay Then
                    'current fiscal year start last calendar year 
                    If position = 0 Then
                        calcDate = CDate(Now.AddYears(-1).Year & strDelimiter & startMonth.ToString() & strDelimiter & startDay.ToString())
                    Else
                        calcDate = CDate(Now.AddYears(endYearOffset - 1).Year & strDelimiter & endMonth.ToString() & strDelimiter & endDay.ToString())
                    End If
                ElseIf Now.Month < startMonth Then
                    'current fiscal year start last calendar year 
                    If position = 0 Then
                        calcDate = CDate(Now.AddYears(-1).Year & strDelimiter & startMonth.ToString() & strDelimiter & startDay.ToString())
                    Else
                        calcDate = CDate(Now.AddYears(endYearOffset - 1).Year & strDelimiter & endMonth.ToString() & strDelimiter & endDay.ToString())
                    End If
                End If
                ' The offset is subtracted here, so THISFISCALYEAR -1, produced from
                ' LASTFISCALYEAR, shifts both ends back one year.
                calcDate = calcDate.AddYears(0 - parameter)
                sReturn = calcDate.Year.ToString() & strDelimiter & Format(calcDate.Month, "0#") & strDelimiter & Format(calcDate.Day, "0#")
            Case Else
                ' Unknown keywords return the original input, not the upper-cased form.
                sReturn = inputDate
        End Select

        Return sReturn
    End Function

    ''' <summary>
    ''' Maps shorthand keywords to the THIS... form with an offset that GetKeyDate parses, e.g.
    ''' YESTERDAY becomes THISDAY -1. Anything else comes back upper-cased, so keywords match in any
    ''' letter case.
    ''' </summary>
    Private Function ConvertSpecialCases(input As String) As String
        Select Case input.ToUpper()
            Case "LASTYEAR"
                Return "THISYEAR -1"
            Case "LASTMONTH"
                Return "THISMONTH -1"
            Case "LASTWEEK"
                Return "THISWEEK -1"
            Case "YESTERDAY"
                Return "THISDAY -1"
            Case "TODAY"
                Return "THISDAY"
            Case "TOMORROW"
                Return "THISDAY +1"
            Case "LASTFISCALYEAR"
                Return "THISFISCALYEAR -1"
        End Select
        Return input.ToUpper()
    End Function
    ''' <summary>
    ''' Treats Monday as the first day of the week and moves back 0 to 6 days; the time of day is
    ''' kept because only days are added.
    ''' </summary>
    Private Function FirstDayOfTheWeek(day As Date) As DateTime
        Select Case day.DayOfWeek
            Case DayOfWeek.Monday 'the first day
                Return day
            Case DayOfWeek.Tuesday
                Return day.AddDays(-1)
            Case DayOfWeek.Wednesday
                Return day.AddDays(-2)
            Case DayOfWeek.Thursday
                Return day.AddDays(-3)
            Case DayOfWeek.Friday
                Return day.AddDays(-4)
            Case DayOfWeek.Saturday
                Return day.AddDays(-5)
            Case DayOfWeek.Sunday 'is the last day of week
                Return day.AddDays(-6)


        End Select
    End Function
    ''' <summary>
    ''' Treats Sunday as the last day and moves forward 6 to 0 days, so this and FirstDayOfTheWeek
    ''' bracket the same Monday-to-Sunday week.
    ''' </summary>
    Private Function LastDayOfTheWeek(day As Date) As DateTime
        Select Case day.DayOfWeek
            Case DayOfWeek.Monday 'is the first day of week
                Return day.AddDays(6)
            Case DayOfWeek.Tuesday
                Return day.AddDays(5)
            Case DayOfWeek.Wednesday
                Return day.AddDays(4)
            Case DayOfWeek.Thursday
                Return day.AddDays(3)
            Case DayOfWeek.Friday
                Return day.AddDays(2)
            Case DayOfWeek.Saturday
                Return day.AddDays(1)
            Case DayOfWeek.Sunday 'the last day of the week
                Return day
        End Select


    End Function

#End Region

End Class
