' Offers three SOAP methods that first normalize an incoming date string with
' DateFormatTools.CorrectFormat and accept it only if IsDate then agrees. They then add minutes,
' count interval boundaries, or echo the normalized text. Each result is wrapped in a fixed
' DateTools/DateData XML document, and unusable input yields an empty element or 0 instead of an
' error. A GlobalSettings instance per service supplies the connection string that DateFormatTools
' is built with.
Imports System.Web
Imports System.Web.Services
Imports System.ComponentModel
Imports System.Xml
Imports AlreRen.belroLor.Library

<WebService(Namespace:="http://alreren.com/webservices/")> _
Public Class datetools
    Inherits System.Web.Services.WebService

    Private oGlobalSettings As New GlobalSettings


    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    'Component overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If (Not (components) Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Adds intDiff minutes to the normalized date. Only intMode 1 is handled, so any other mode
    ''' returns an empty DateAdd element, just as an unparsable date does.
    ''' </summary>
    <WebMethod(EnableSession:=True)> _
    Public Function WSDateAdd(ByVal strSourceDate As String, ByVal intRegionID As Integer, ByVal intDiff As Integer, ByVal intMode As Integer) As XmlDocument
        Dim strOutput As String
        Dim strSQLDate As String
        Dim objXMLReturn As New Xml.XmlDocument
        Dim objDateTools As New DateFormatTools(oGlobalSettings.ConnectionString)

        strOutput = ""
        strSQLDate = objDateTools.CorrectFormat(strSourceDate, True)
        If IsDate(strSQLDate) Then
            Select Case intMode
                Case 1
                    ' A positive region ID picks 12-hour output with AM/PM, anything else 24-hour;
                    ' adding 90 minutes to 11:35 gives 1:05:00 PM in the first form and 13:05:00
                    ' in the second.
                    If intRegionID > 0 Then
                        strOutput = Format(Microsoft.VisualBasic.DateAdd(Microsoft.VisualBasic.DateInterval.Minute, intDiff, CDate(strSQLDate)), "yyyy-MM-dd h:mm:ss tt")
                    Else
                        strOutput = Format(Microsoft.VisualBasic.DateAdd(Microsoft.VisualBasic.DateInterval.Minute, intDiff, CDate(strSQLDate)), "yyyy-MM-dd HH:mm:ss")
                    End If
            End Select

        End If

        Dim strReturn As String
        strReturn = "<DateData><DateAdd>" & strOutput & "</DateAdd></DateData>"
        strReturn = "<DateTools>" & strReturn & "</DateTools>"
        objXMLReturn.LoadXml(strReturn)

        Return objXMLReturn

    End Function

    ''' <summary>
    ''' Returns the VB DateDiff count from strDate1 to strDate2, positive when strDate2 is later; if
    ''' either date fails IsDate the result stays 0, which looks the same as a real zero.
    ''' </summary>
    <WebMethod()> _
    Public Function WSDateDiff(ByVal intInterval As Integer, ByVal strDate1 As String, ByVal strDate2 As String, ByVal intRegionID As Integer) As XmlDocument
        Dim lngDiff As Long = 0
        Dim strDateSQL1 As String = ""
        Dim strDateSQL2 As String = ""
        Dim objXMLReturn As New Xml.XmlDocument
        Dim objDateTools As New DateFormatTools(oGlobalSettings.ConnectionString)

        strDateSQL1 = objDateTools.CorrectFormat(strDate1, True)
        strDateSQL2 = objDateTools.CorrectFormat(strDate2, True)

        If (IsDate(strDateSQL1)) And (IsDate(strDateSQL2)) Then
            ' Interval codes map 0 to year, 2 to month, 4 to day, 7 to hour, 8 to minute and 9 to
            ' second; other codes leave 0. DateDiff counts boundaries crossed, so 23:59 to 00:01
            ' the next day gives 1 for Day though only two minutes pass. The week arguments have
            ' no effect on these intervals.
            Select Case intInterval
                Case 0
                    lngDiff = Microsoft.VisualBasic.DateDiff(Microsoft.VisualBasic.DateInterval.Year, CDate(strDateSQL1), CDate(strDateSQL2), Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1)
                Case 2
                    lngDiff = Microsoft.VisualBasic.DateDiff(Microsoft.VisualBasic.DateInterval.Month, CDate(strDateSQL1), CDate(strDateSQL2), Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1)
                Case 4
                    lngDiff = Microsoft.VisualBasic.DateDiff(Microsoft.VisualBasic.DateInterval.Day, CDate(strDateSQL1), CDate(strDateSQL2), Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1)
                Case 7
                    lngDiff = Microsoft.VisualBasic.DateDiff(Microsoft.VisualBasic.DateInterval.Hour, CDate(strDateSQL1), CDate(strDateSQL2), Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1)
                Case 8
                    lngDiff = Microsoft.VisualBasic.DateDiff(Microsoft.VisualBasic.DateInterval.Minute, CDate(strDateSQL1), CDate(strDateSQL2), Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1)
                Case 9
                    lngDiff = Microsoft.VisualBasic.DateDiff(Microsoft.VisualBasic.DateInterval.Second, CDate(strDateSQL1), CDate(strDateSQL2), Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1)
            End Select


        End If
        Dim strReturn As String
        strReturn = "<DateData><DateDiff>" & lngDiff.ToString & "</DateDiff></DateData>"
        strReturn = "<DateTools>" & strReturn & "</DateTools>"
        objXMLReturn.LoadXml(strReturn)

        Return objXMLReturn

    End Function

    <WebMethod()> _
    Public Function WSCorrectDateFormat(ByVal strSourceDate As String) As XmlDocument
        Dim objXMLReturn As New XmlDocument
        Dim strSQLDate As String

        Dim objDateTools As New DateFormatTools(oGlobalSettings.ConnectionString)

        strSQLDate = ""
        Dim strBuffer As String
        strBuffer = objDateTools.CorrectFormat(strSourceDate, True)
        If IsDate(strBuffer) Then
            strSQLDate = strBuffer
        End If


        Dim strReturn As String
        strReturn = "<DateData><CorrectFormat>" & strSQLDate & "</CorrectFormat></DateData>"
        strReturn = "<DateTools>" & strReturn & "</DateTools>"
        objXMLReturn.LoadXml(strReturn)

        Return objXMLReturn

    End Function


End Class
