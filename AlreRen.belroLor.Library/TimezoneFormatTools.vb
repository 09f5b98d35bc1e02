Imports System.Globalization

''' <summary>
''' Shows a date stored in the database's timezone (GlobalSettings.DatabaseTimezone) in the user's timezone
''' and culture (UserTimezone, UserRegion of UserDetails), and turns a date the user typed back into the
''' database's timezone. Timezones are ids as TimeZoneInfo knows them (tbl_Timezone.TimezoneName); with an
''' unknown or empty id the date is left as it is. Without a culture the Region setting decides the
''' format, as the pages do: -1 US 24h, -2 day-first 24h, 1 US 12h, 2 (and others) day-first 12h.
''' </summary>
Public Class TimezoneFormatTools

    Private _strCulture As String = ""
    Private _strTimezone As String = ""
    Private _strDatabaseTimezone As String = ""
    Private _intRegion As Integer = 0

    Public Property Culture() As String
        Get
            Return _strCulture
        End Get
        Set(ByVal value As String)
            _strCulture = If(value, "")
        End Set
    End Property

    Public Property Timezone() As String
        Get
            Return _strTimezone
        End Get
        Set(ByVal value As String)
            _strTimezone = If(value, "")
        End Set
    End Property

    Public Property DatabaseTimezone() As String
        Get
            Return _strDatabaseTimezone
        End Get
        Set(ByVal value As String)
            _strDatabaseTimezone = If(value, "")
        End Set
    End Property

    Public Property Region() As Integer
        Get
            Return _intRegion
        End Get
        Set(ByVal value As Integer)
            _intRegion = value
        End Set
    End Property

    Public Function DisplayFormat(ByVal datFormDate As Date, Optional ByVal TimezoneConvert As Boolean = True) As String
        Return FormatDate(ToUserTime(datFormDate, TimezoneConvert), "G", RegionPattern(True, True))
    End Function

    Public Function DisplayShortFormat(ByVal datFormDate As Date, Optional ByVal TimezoneConvert As Boolean = True) As String
        Return FormatDate(ToUserTime(datFormDate, TimezoneConvert), "d", RegionPattern(True, False))
    End Function

    Public Function DisplayTimeFormat(ByVal datFormDate As Date, Optional ByVal TimezoneConvert As Boolean = True) As String
        Return FormatDate(ToUserTime(datFormDate, TimezoneConvert), "T", RegionPattern(False, True))
    End Function

    Public Function DisplayExtendedFormat(ByVal datFormDate As Date, Optional ByVal TimezoneConvert As Boolean = True) As String
        Return FormatDate(ToUserTime(datFormDate, TimezoneConvert), "F", "dddd, " & RegionPattern(True, True))
    End Function

    ''' <summary>
    ''' A date as the user typed it (user's culture, user's timezone) as "yyyy/MM/dd HH:mm:ss" in the
    ''' database's timezone; a date typed without a time is a day: "yyyy/MM/dd", unconverted, as the pages
    ''' compare it with CONVERT(nvarchar(10), ..., 111); "" when it is no date.
    ''' </summary>
    Public Function CorrectFormat(ByVal strFormDate As String, Optional ByVal TimezoneConvert As Boolean = True) As String
        Dim datDate As Date
        If strFormDate Is Nothing OrElse Not Date.TryParse(strFormDate, UserCulture, DateTimeStyles.None, datDate) Then
            Return ""
        End If
        If Not strFormDate.Contains(":") Then Return datDate.ToString("yyyy/MM/dd", CultureInfo.InvariantCulture)
        If TimezoneConvert Then
            datDate = ConvertBetween(datDate, _strTimezone, _strDatabaseTimezone)
        End If
        Return datDate.ToString("yyyy/MM/dd HH:mm:ss", CultureInfo.InvariantCulture)
    End Function

    Private Function ToUserTime(ByVal datDate As Date, ByVal blnConvert As Boolean) As Date
        If Not blnConvert Then Return datDate
        Return ConvertBetween(datDate, _strDatabaseTimezone, _strTimezone)
    End Function

    Private Shared Function ConvertBetween(ByVal datDate As Date, ByVal strFromZone As String, ByVal strToZone As String) As Date
        If strFromZone = "" Or strToZone = "" Or String.Compare(strFromZone, strToZone, True) = 0 Then Return datDate
        Try
            Dim tzFrom As TimeZoneInfo = TimeZoneInfo.FindSystemTimeZoneById(strFromZone)
            Dim tzTo As TimeZoneInfo = TimeZoneInfo.FindSystemTimeZoneById(strToZone)
            Return TimeZoneInfo.ConvertTime(Date.SpecifyKind(datDate, DateTimeKind.Unspecified), tzFrom, tzTo)
        Catch ex As Exception
            Return datDate
        End Try
    End Function

    Private ReadOnly Property UserCulture() As CultureInfo
        Get
            If _strCulture <> "" Then
                Try
                    Return CultureInfo.CreateSpecificCulture(_strCulture)
                Catch ex As Exception
                End Try
            End If
            Return CultureInfo.CurrentCulture
        End Get
    End Property

    Private Function FormatDate(ByVal datDate As Date, ByVal strCulturePattern As String, ByVal strRegionPattern As String) As String
        If _strCulture <> "" Then
            Return datDate.ToString(strCulturePattern, UserCulture)
        End If
        Return Format(datDate, strRegionPattern)
    End Function

    Private Function RegionPattern(ByVal blnDate As Boolean, ByVal blnTime As Boolean) As String
        Dim strDate As String
        Dim strTime As String
        Select Case _intRegion
            Case enumRegion.US
                strDate = "MM/dd/yyyy" : strTime = "HH:mm:ss"
            Case enumRegion.UK
                strDate = "dd/MM/yyyy" : strTime = "HH:mm:ss"
            Case enumRegion.US_12
                strDate = "MM/dd/yyyy" : strTime = "h:mm:ss tt"
            Case Else
                strDate = "dd/MM/yyyy" : strTime = "h:mm:ss tt"
        End Select
        If blnDate And blnTime Then Return strDate & " " & strTime
        If blnDate Then Return strDate
        Return strTime
    End Function

End Class
