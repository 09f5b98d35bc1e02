' A Web API controller that returns the seven days of a week as display entries for a booking
' schedule. It also holds JSON helpers for AssetBookingDate built on DataContractJsonSerializer.
' GetBookingSchedule shifts today by a whole number of weeks and snaps back to the Sunday that
' starts that week. It then emits a month-day label and a day name for each of the seven days.
Imports System.IO
Imports System.Text
Imports System.Web.Http
Imports System.Runtime.Serialization.Json


Namespace Controllers

    Public Class BookingsController
        Inherits System.Web.Http.ApiController

        Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
        Dim strConnect As String = oGlobalSettings.ConnectionString
        Dim oSecurityCheck As New SecurityCheck


        <HttpGet()>
        <ActionName("GetBookingSchedule")>
        Function GetBookingSchedule(ByVal Direction As Integer, ByVal PageNum As Integer) As IHttpActionResult


            Dim intDirection As Integer = Direction
            Dim intCount
            Dim intPageNum As Integer = PageNum 'page number which will be set in client side - to be used to get next 7 days
            Dim objDisplay As AssetBookingDate
            Dim listDisplay = New List(Of AssetBookingDate)()
            Dim StartDate As Date = Now()
            ' Direction only sets the sign. PageNum 2 with a negative Direction moves 14 days
            ' back; with zero or a positive Direction it moves 14 days forward.
            If intDirection < 0 Then
                StartDate = DateAdd(DateInterval.Day, intPageNum * -7, Date.Now())
            Else
                StartDate = DateAdd(DateInterval.Day, intPageNum * 7, Date.Now())
            End If

            Trace.WriteLine("now: " & Format(StartDate, "dd/MM/yyyy"))
            'get the first day of current week and subs from weekday then get startdate
            Dim intDay As Integer = 0
            ' Weekday with Monday first returns 1 for Monday through 7 for Sunday, and prefixing
            ' "-" before converting back gives the negative offset. Example: Wednesday is 3, so
            ' the date moves back 3 days to Sunday. Sunday is 7 and is reset to 0, so every week
            ' starts on Sunday.
            intDay = "-" & Microsoft.VisualBasic.DateAndTime.Weekday(StartDate, FirstDayOfWeek.Monday)
            If Math.Abs(intDay) = 7 Then intDay = 0
            StartDate = DateAdd(DateInterval.Day, intDay, StartDate)
            ' EndDate falls one second before the same time of day on the following Sunday and is
            ' only traced.
            Dim EndDate As Date = DateAdd(DateInterval.Second, -1, DateAdd(DateInterval.Day, 7, StartDate))
            Trace.WriteLine("StartDate: " & Format(StartDate, "dd/MM/yyyy"))
            Trace.WriteLine("EndDate: " & Format(EndDate, "dd/MM/yyyy"))

            For intCount = 0 To 6

                Dim CurrentDate As Date = DateAdd(DateInterval.Day, intCount, StartDate) 'this is current day in loop

                Trace.WriteLine("CurrentDate: " & Format(CurrentDate, "dd/MM/yyyy"))
                objDisplay = New AssetBookingDate()

                objDisplay.DateValue = Format(CurrentDate, "MMM dd")

                ' Weekday and WeekdayName both use Monday as the first day, so the index maps back
                ' to the right name.
                objDisplay.DayName = WeekdayName(Microsoft.VisualBasic.DateAndTime.Weekday(CurrentDate, FirstDayOfWeek.Monday), False, FirstDayOfWeek.Monday)

                listDisplay.Add(objDisplay)

            Next

            Return Ok(listDisplay)

        End Function


        Function DeserializeToAssetBookingDate(jsonString As String) As AssetBookingDate
            Dim obj As AssetBookingDate


            ' The string is handed to the serializer as UTF-16 bytes.
            Using ms = New MemoryStream(Encoding.Unicode.GetBytes(jsonString))
                Dim ser = New DataContractJsonSerializer(GetType(AssetBookingDate))
                obj = DirectCast(ser.ReadObject(ms), AssetBookingDate)
            End Using

            Return obj
        End Function

        Function DeserializeToListOfAssetBookingDate(jsonString As String) As List(Of AssetBookingDate)
            Dim lstofobj As List(Of AssetBookingDate)


            Using ms = New MemoryStream(Encoding.Unicode.GetBytes(jsonString))
                Dim ser = New DataContractJsonSerializer(GetType(List(Of AssetBookingDate)))
                lstofobj = DirectCast(ser.ReadObject(ms), List(Of AssetBookingDate))
            End Using

            Return lstofobj
        End Function

        Function SerializeToJsonString(objectToSerialize As Object) As String
            Dim retVal As String

            Using ms = New MemoryStream()
                ' Uses the object's runtime type, so passing Nothing throws.
                Dim ser = New DataContractJsonSerializer(objectToSerialize.[GetType]())
                ser.WriteObject(ms, objectToSerialize)
                ' Rewinds to the start; otherwise the reader would begin at the end and return an
                ' empty string.
                ms.Position = 0

                Using sr = New StreamReader(ms)
                    retVal = sr.ReadToEnd()
                End Using
            End Using

            Return retVal
        End Function
    End Class

End Namespace
