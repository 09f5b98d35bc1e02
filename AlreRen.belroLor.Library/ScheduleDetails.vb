''' <summary>
''' A call schedule in tbl_CallSchedules, run by BelroLorScheduler: when NextDate comes, a call is logged from TemplateID and NextDate moves on.
''' Values set before a save are written to the columns of the same name (or the column named in
''' ColumnAliases); values read after a load come from the row.
''' </summary>
Partial Public Class ScheduleDetails

    Private Const TableName As String = "tbl_CallSchedules"
    Private Const KeyColumn As String = "ScheduleID"
    Private Const ColumnAliases As String = ""

    Public Property ConnectionString As String = String.Empty
    Public Property DayNum As Integer
    Public Property DayOfWeek As String = String.Empty
    Public Property EndDate As Date
    Public Property EndDateStatus As String = String.Empty
    Public Property Every As String = String.Empty
    Public Property Frequency As String = String.Empty
    Public Property Fri As Boolean
    Public Property Mon As Boolean
    Public Property Repeat As String = String.Empty
    Public Property Sat As Boolean
    Public Property ScheduleID As Integer
    Public Property ScheduleName As String = String.Empty
    Public Property StartDate As Date
    Public Property Sun As Boolean
    Public Property TemplateID As Integer
    Public Property Thu As Boolean
    Public Property Tue As Boolean
    Public Property Wed As Boolean
    Public Property Weekdays As Boolean
    Public Property WeekOfMonth As String = String.Empty

    ''' <summary>Loads the row named by ScheduleID. False when there is no such row.</summary>
    Public Function GetScheduleDetails() As Boolean
        Return RecordStore.LoadRecord(Me, ConnectionString, TableName, KeyColumn, ScheduleID, ColumnAliases)
    End Function

End Class
