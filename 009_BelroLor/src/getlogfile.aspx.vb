' Shows an administrator one service's log, loaded either from an Azure table or from a text file.
' Page_Load first checks access, keeping the SecurityCheck instance that GetLogFiles later uses
' for the user's time zone. On first load it copies serviceid into a hidden field and seeds the
' date fields, and on every request it calls GetLogFiles. GetLogFiles picks a service by number.
' It either reads table segments up to the page held in hdnPageNum into a DataTable bound to
' gvLogs, or copies the service's text file and shows its text in txtBody. Hidden fields carry the
' service id, page and dates across postbacks, because each request builds the result again from
' nothing.
Imports System.Collections.Generic
Imports System.IO
Imports System.Linq
Imports System.Web.UI
Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Table

''' <summary>
''' Administrators-only page that shows one service's log, chosen by the numeric serviceid. When
''' a table storage connection string is set it pages through that service's table; otherwise it
''' reads a text file from the temp folder.
''' </summary>
Public Class getlogfile
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Field initializers run in declaration order, so this must stay above strConnect, which
    ''' reads its ConnectionString.
    ''' </summary>
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Dim strConnect As String = oGlobalSettings.ConnectionString
    ''' <summary>
    ''' Shared by both methods. Page_Load gives it the connection string and runs the check, and
    ''' GetLogFiles then reads UserDetails.UserTimezone from this same instance for every date it
    ''' converts.
    ''' </summary>
    Dim oSecurityCheck As New SecurityCheck
    ''' <summary>
    ''' Row shape for every log table. TableEntity maps stored properties to public properties
    ''' by name, so LogMessage and LogDate must match the names the services write, and the
    ''' "LogDate" string in the filters must match this property.
    ''' </summary>
    Public Class LogEntity
        Inherits TableEntity
        Public Property LogMessage As String
        ''' <summary>
        ''' Read back as a DateTime whose ticks are later treated as UTC, whatever Kind it arrives
        ''' with.
        ''' </summary>
        Public Property LogDate As DateTime
    End Class

    ''' <summary>
    ''' Checks access first, then sets the service and date on first load, then loads the log.
    ''' Response.Redirect with only a URL ends the response, so nothing below runs for a
    ''' redirected request.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' RunCheck is called only after the connection string is set. A failed check and a
        ' non-administrator both end at denied.aspx.
        oSecurityCheck.ConnectionString = strConnect
        If oSecurityCheck.RunCheck = True Then
            ' Passing RunCheck alone is not enough; the user must also be an administrator to get
            ' past this point.
            If oSecurityCheck.IsAdministrator = False Then
                Response.Redirect("denied.aspx")
            End If
        Else
            Response.Redirect("denied.aspx")
        End If

        ' serviceid is read from the query string only on first load; on postbacks
        ' hdnServiceID carries it forward. A missing serviceid leaves the field non-numeric,
        ' so GetLogFiles redirects.
        If Not Page.IsPostBack Then
            ' Only this first-load read copies serviceid, so editing the URL's serviceid has no
            ' effect on a postback; the hidden field's posted value wins.
            hdnServiceID.Value = Request.QueryString("serviceid")
            ' Seeded with 1 only on first load; postbacks keep whatever value the form sends back.
            hdnNavDir.Value = "1"
            ' Current time in the user's zone minus the retention period. For example, with
            ' LogFilesRetentionDays at 30 it is 30 days back. FindSystemTimeZoneById throws if
            ' UserTimezone is not a time zone id known to the server, and nothing here catches
            ' it.
            hdnNextDate.Value = Format(DateAdd(DateInterval.Day, (oGlobalSettings.LogFilesRetentionDays * -1), TimeZoneInfo.ConvertTime(New DateTime(DateTime.Now.Ticks, DateTimeKind.Utc), TimeZoneInfo.FindSystemTimeZoneById(oSecurityCheck.UserDetails.UserTimezone))), "yyyy-MM-dd HH:mm:ss")
        Else
            ' A non-empty filter replaces hdnNextDate. Clearing the box afterwards lets the
            ' placeholder below show the value now in effect.
            If txtFilter.Value <> "" Then
                ' The typed text is copied as is, with no date parsing, so any entry becomes the
                ' next placeholder text.
                hdnNextDate.Value = txtFilter.Value
                ' Clearing it means the same filter is not applied again on the next postback
                ' unless the user types it again.
                txtFilter.Value = ""
            End If
        End If

        ' Runs on every request, so the placeholder always echoes hdnNextDate.
        txtFilter.Attributes.Add("placeholder", hdnNextDate.Value)

        ' Runs on first load and on every postback, so each postback reads the log again from the
        ' first segment or from the file.
        GetLogFiles()
        ' Binds every control on the page. gvLogs is included again, with the DataSource that
        ' GetLogFiles just set, after GetLogFiles has made its own DataBind call.
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Loads the log for hdnServiceID into gvLogs (table rows) or txtBody (file text or error
    ''' text). A non-numeric id redirects to denied.aspx. A numeric id outside 1 to 9 matches no
    ''' case, which leaves txtBody hidden and gvLogs unbound.
    ''' </summary>
    Sub GetLogFiles()
        If IsNumeric(hdnServiceID.Value) Then
            ' Read once up front; only the file branches use it.
            Dim strTempFolder As String = oGlobalSettings.TempFolder
            ' Set only in the file branches, to the _Copy path that is created and deleted within
            ' the same request.
            Dim strFileCopy As String = String.Empty
            ' Stays empty after a successful table read. Any non-empty value at the end switches
            ' the page from the grid to text display.
            Dim strLogFileContent As String = String.Empty

            ' Upper bound per segment passed to Take; each segment read counts as one page.
            ' Table storage never returns more than 1000 entities per segment, so raising this
            ' does not make pages larger.
            Dim intRecordfetch As Integer = 1000

            ' divFooter1 shows with table storage and divFooter2 with local files; exactly one
            ' is visible.
            If oGlobalSettings.AzureStorageConnectionString = "" Then
                divFooter1.Visible = False
                divFooter2.Visible = True
            Else
                divFooter1.Visible = True
                divFooter2.Visible = False
            End If

            ' IsNumeric accepts values CInt must round or cannot hold. "2.5" becomes 2, and a
            ' value beyond Integer range throws OverflowException, which is not caught here.
            Select Case CInt(hdnServiceID.Value)
                ' The header is set before any storage or file access, so it still names the
                ' service when loading then fails.
                Case 1
                    lblHeader.Text = "dalvaRia Log"

                    ' The choice between table and file is made again on each request from
                    ' GlobalSettings, so changing that setting switches the source on the next
                    ' request.
                    If oGlobalSettings.AzureStorageConnectionString <> "" Then

                        ' Parse throws on a malformed connection string. This call is outside
                        ' the Try, so that error is not turned into page text.
                        Dim storageAccount As CloudStorageAccount = CloudStorageAccount.Parse(oGlobalSettings.AzureStorageConnectionString)
                        ' CreateCloudTableClient only builds a client object; no request goes to
                        ' storage until the first segment is fetched.
                        Dim tableClient As CloudTableClient = storageAccount.CreateCloudTableClient()

                        Try
                            ' GetTableReference sends no request. A missing table only fails
                            ' at the first ExecuteQuerySegmented, which is inside the Try and
                            ' ends as error text.
                            Dim loggingTable As CloudTable = tableClient.GetTableReference("dalvaRiaLog")

                            ' A fresh table for each request, so the grid never keeps rows from an
                            ' earlier request; paging relies on reading again from the start.
                            Dim dtLogFile As New DataTable
                            ' With a DateTime column, each formatted string assigned below is
                            ' converted back into a DateTime when the row takes it.
                            dtLogFile.Columns.Add("LogDate", Type.GetType("System.DateTime"))
                            dtLogFile.Columns.Add("LogMessage", Type.GetType("System.String"))

                            ' Keeps only entities whose LogDate is at or after the server's
                            ' Now minus the retention days. For example, a retention of 14
                            ' keeps the last 14 days.
                            Dim filterCondition As String = TableQuery.GenerateFilterConditionForDate("LogDate", "ge", DateAdd(DateInterval.Day, (oGlobalSettings.LogFilesRetentionDays * -1), Now))
                            ' With no ordering clause, table storage returns entities in
                            ' PartitionKey then RowKey order. Pages therefore follow key
                            ' order, not LogDate order.
                            Dim query As TableQuery(Of LogEntity) = New TableQuery(Of LogEntity)() _
                                                                                    .Where(filterCondition) _
                                                                                    .Take(intRecordfetch)

                            ' The loop runs while this flag is True. It turns False at the
                            ' last segment or once the requested page has been read.
                            Dim bContinuationTokenNull As Boolean = True
                            ' Nothing asks the service for the first segment.
                            Dim token As TableContinuationToken = Nothing
                            ' Pages count from 1. No token is kept between requests, so every
                            ' request reads again from the first segment and page N costs N
                            ' round trips.
                            Dim count As Integer = 1

                            While (bContinuationTokenNull)
                                ' The token from the previous segment resumes where it
                                ' stopped; Nothing starts at the beginning.
                                Dim tableQueryResult As TableQuerySegment(Of LogEntity) = loggingTable.ExecuteQuerySegmented(query, token)
                                ' Saved before the rows are processed, so the checks below the For
                                ' Each see this segment's token.
                                token = tableQueryResult.ContinuationToken


                                Dim oLogTableResult As New List(Of LogEntity)
                                ' A segment can come back with no matches yet still carry a token.
                                ' Then no rows are added and paging moves on to the next segment.
                                oLogTableResult = tableQueryResult.Results

                                ' Rows are added on every pass, so the grid for page N holds
                                ' the rows of segments 1 through N, not page N alone.
                                For Each ologitem As LogEntity In oLogTableResult
                                    ' NewRow takes the column layout of dtLogFile but is not part
                                    ' of the table until Rows.Add below.
                                    Dim drLogFile As DataRow = dtLogFile.NewRow
                                    ' Table storage keeps dates in UTC, so the ticks are
                                    ' relabelled UTC before conversion. With Local or
                                    ' Unspecified kind, ConvertTime would treat the value as
                                    ' server local time. Formatting drops fractions of a
                                    ' second before the string goes back into the DateTime
                                    ' column. The time zone is looked up again for every row.
                                    drLogFile.Item("LogDate") = Format(TimeZoneInfo.ConvertTime(New DateTime(ologitem.LogDate.Ticks, DateTimeKind.Utc), TimeZoneInfo.FindSystemTimeZoneById(oSecurityCheck.UserDetails.UserTimezone)), "yyyy-MM-dd HH:mm:ss")
                                    ' LogMessage is copied as stored, with no trimming or
                                    ' escaping; escaping for the text view happens only in the
                                    ' txtBody branch.
                                    drLogFile.Item("LogMessage") = ologitem.LogMessage
                                    ' Rows keep segment order, which is key order, so the grid
                                    ' lists rows by key and not by LogDate.
                                    dtLogFile.Rows.Add(drLogFile)
                                Next

                                ' A Nothing token means this was the last segment, so paging
                                ' stops whatever hdnPageNum holds. Only this case records
                                ' hdnMaxPage, copying hdnPageNum as the highest page.
                                If (IsNothing(token)) Then
                                    ' Example: with hdnPageNum at 3 and the table holding two
                                    ' segments, pass 1 moves count to 2. Pass 2 returns no token,
                                    ' so hdnMaxPage becomes 3 even though only two pages exist.
                                    ' The grid shows both segments.
                                    hdnMaxPage.Value = hdnPageNum.Value
                                    bContinuationTokenNull = False
                                ElseIf (count = CInt(hdnPageNum.Value)) Then
                                    bContinuationTokenNull = False
                                Else
                                    ' Example: with hdnPageNum at 2, pass 1 takes count from 1 to
                                    ' 2, and pass 2 then matches and stops after two segments.
                                    count += 1
                                End If
                            End While

                            ' Bound only after the loop ends, so a failure partway through
                            ' leaves the grid unbound and the error text shows instead.
                            gvLogs.DataSource = dtLogFile.DefaultView
                            ' Binding happens before the Catch, so a table read that succeeds
                            ' leaves strLogFileContent empty and the grid visible.
                            gvLogs.DataBind()

                            ' Only clears the local reference; nothing reads it again before the
                            ' method returns.
                            loggingTable = Nothing
                        Catch ex As Exception
                            ' Any failure in the Try becomes text. strLogFileContent is then
                            ' non-empty, so the grid is hidden and this message shows in
                            ' txtBody.
                            strLogFileContent = "Error retrieving dalvaRia log details." + vbCrLf + _
                                    "Source: " + ex.Source + vbCrLf + _
                                    "Message: " + ex.Message
                        End Try
                        ' Runs after the Try whether or not the read failed, since the Catch
                        ' swallows the exception.
                        tableClient = Nothing
                    Else
                        ' The file branch reads the whole file at once, with no date filter
                        ' and no paging.
                        If File.Exists(strTempFolder & "/DalvaRiaLog.txt") = True Then
                            ' A fixed copy name for each service means two requests for the same
                            ' service at once share one copy path.
                            strFileCopy = strTempFolder & "/DalvaRiaLog_Copy.txt"

                            ' The live log is read through a copy, so this page never opens
                            ' the log file itself. File.Copy without overwrite throws if the
                            ' _Copy file already exists, for example from two requests at once
                            ' or from a read that failed before the Delete. This branch has no
                            ' Catch.
                            File.Copy(strTempFolder & "/DalvaRiaLog.txt", strFileCopy)
                            ' StreamReader with no encoding argument detects a byte order mark and
                            ' otherwise reads the text as UTF-8.
                            Dim fileReader As StreamReader = New StreamReader(strFileCopy)
                            ' ReadToEnd loads the whole file into memory. An empty file leaves
                            ' strLogFileContent empty, and the page then shows neither text
                            ' nor rows.
                            strLogFileContent = fileReader.ReadToEnd()
                            ' The reader is disposed before the Delete because, on Windows, an
                            ' open handle on the copy would make File.Delete fail.
                            fileReader.Dispose()

                            ' Removing the copy here keeps the next request's File.Copy from
                            ' finding an existing file.
                            File.Delete(strFileCopy)
                        Else
                            ' A missing file is reported as page text, not as an error.
                            strLogFileContent = strTempFolder & "/DalvaRiaLog.txt file does not exists!"
                        End If
                    End If
                ' Cases 2 to 9 repeat case 1 with their own table and file names. The one
                ' difference is that reaching the last segment leaves hdnMaxPage as it was.
                Case 2
                    ' The obnoTia service follows the case 1 flow, with the header set before any
                    ' access.
                    lblHeader.Text = "obnoTia Log"

                    If oGlobalSettings.AzureStorageConnectionString <> "" Then
                        Dim storageAccount As CloudStorageAccount = CloudStorageAccount.Parse(oGlobalSettings.AzureStorageConnectionString)
                        Dim tableClient As CloudTableClient = storageAccount.CreateCloudTableClient()

                        Try
                            ' Reads the obnoTiaLog table; a wrong name here surfaces only as error
                            ' text once the first segment is requested.
                            Dim loggingTable As CloudTable = tableClient.GetTableReference("obnoTiaLog")

                            Dim dtLogFile As New DataTable
                            dtLogFile.Columns.Add("LogDate", Type.GetType("System.DateTime"))
                            dtLogFile.Columns.Add("LogMessage", Type.GetType("System.String"))

                            ' The same cutoff as case 1: the server's Now minus
                            ' LogFilesRetentionDays, in whole days.
                            Dim filterCondition As String = TableQuery.GenerateFilterConditionForDate("LogDate", "ge", DateAdd(DateInterval.Day, (oGlobalSettings.LogFilesRetentionDays * -1), Now))
                            Dim query As TableQuery(Of LogEntity) = New TableQuery(Of LogEntity)() _
                                                                                    .Where(filterCondition) _
                                                                                    .Take(intRecordfetch)

                            Dim bContinuationTokenNull As Boolean = True
                            Dim token As TableContinuationToken = Nothing
                            Dim count As Integer = 1

                            While (bContinuationTokenNull)
                                Dim tableQueryResult As TableQuerySegment(Of LogEntity) = loggingTable.ExecuteQuerySegmented(query, token)
                                token = tableQueryResult.ContinuationToken

                                Dim oLogTableResult As New List(Of LogEntity)
                                ' As in case 1, an empty segment that still has a token adds no
                                ' rows and the loop continues.
                                oLogTableResult = tableQueryResult.Results

                                For Each ologitem As LogEntity In oLogTableResult
                                    Dim drLogFile As DataRow = dtLogFile.NewRow
                                    drLogFile.Item("LogDate") = Format(TimeZoneInfo.ConvertTime(New DateTime(ologitem.LogDate.Ticks, DateTimeKind.Utc), TimeZoneInfo.FindSystemTimeZoneById(oSecurityCheck.UserDetails.UserTimezone)), "yyyy-MM-dd HH:mm:ss")
                                    drLogFile.Item("LogMessage") = ologitem.LogMessage
                                    dtLogFile.Rows.Add(drLogFile)
                                Next

                                ' On the last segment hdnMaxPage keeps its posted value. Example:
                                ' hdnPageNum at 5 with two segments stops after pass 2, shows both
                                ' segments' rows, and leaves hdnMaxPage unchanged.
                                If (IsNothing(token)) Then
                                    bContinuationTokenNull = False
                                Else
                                    ' This nested If decides the same way as the ElseIf in case 1;
                                    ' only the hdnMaxPage update differs.
                                    If (count = CInt(hdnPageNum.Value)) Then
                                        bContinuationTokenNull = False
                                    Else
                                        count += 1
                                    End If
                                End If
                            End While

                            gvLogs.DataSource = dtLogFile.DefaultView
                            ' A successful read leaves strLogFileContent empty, so the grid stays
                            ' visible.
                            gvLogs.DataBind()

                            loggingTable = Nothing
                        Catch ex As Exception
                            strLogFileContent = "Error retrieving obnoTia log details." + vbCrLf + _
                                    "Source: " + ex.Source + vbCrLf + _
                                    "Message: " + ex.Message
                        End Try
                        tableClient = Nothing
                    Else
                        ' The file name here starts with a capital O, unlike the table name;
                        ' matching is left to the file system's casing rules.
                        If File.Exists(strTempFolder & "/ObnoTiaLog.txt") = True Then
                            strFileCopy = strTempFolder & "/ObnoTiaLog_Copy.txt"

                            ' The copy keeps the page from holding the service's own log file open
                            ' while reading.
                            File.Copy(strTempFolder & "/ObnoTiaLog.txt", strFileCopy)
                            Dim fileReader As StreamReader = New StreamReader(strFileCopy)
                            strLogFileContent = fileReader.ReadToEnd()
                            fileReader.Dispose()

                            File.Delete(strFileCopy)
                        Else
                            strLogFileContent = strTempFolder & "/ObnoTiaLog.txt file does not exists!"
                        End If
                    End If
                Case 3
                    ' The belroLorScheduler case runs the same table-or-file logic under its own
                    ' names.
                    lblHeader.Text = "belroLorScheduler Log"

                    If oGlobalSettings.AzureStorageConnectionString <> "" Then
                        Dim storageAccount As CloudStorageAccount = CloudStorageAccount.Parse(oGlobalSettings.AzureStorageConnectionString)
                        Dim tableClient As CloudTableClient = storageAccount.CreateCloudTableClient()

                        Try
                            ' Reads the belroLorSchedulerLog table.
                            Dim loggingTable As CloudTable = tableClient.GetTableReference("belroLorSchedulerLog")

                            Dim dtLogFile As New DataTable
                            dtLogFile.Columns.Add("LogDate", Type.GetType("System.DateTime"))
                            dtLogFile.Columns.Add("LogMessage", Type.GetType("System.String"))

                            Dim filterCondition As String = TableQuery.GenerateFilterConditionForDate("LogDate", "ge", DateAdd(DateInterval.Day, (oGlobalSettings.LogFilesRetentionDays * -1), Now))
                            Dim query As TableQuery(Of LogEntity) = New TableQuery(Of LogEntity)() _
                                                                                    .Where(filterCondition) _
                                                                                    .Take(intRecordfetch)

                            Dim bContinuationTokenNull As Boolean = True
                            Dim token As TableContinuationToken = Nothing
                            ' Counts from 1 like every case, so page N costs N requests here too.
                            Dim count As Integer = 1

                            While (bContinuationTokenNull)
                                Dim tableQueryResult As TableQuerySegment(Of LogEntity) = loggingTable.ExecuteQuerySegmented(query, token)
                                token = tableQueryResult.ContinuationToken

                                Dim oLogTableResult As New List(Of LogEntity)
                                oLogTableResult = tableQueryResult.Results

                                For Each ologitem As LogEntity In oLogTableResult
                                    Dim drLogFile As DataRow = dtLogFile.NewRow
                                    drLogFile.Item("LogDate") = Format(TimeZoneInfo.ConvertTime(New DateTime(ologitem.LogDate.Ticks, DateTimeKind.Utc), TimeZoneInfo.FindSystemTimeZoneById(oSecurityCheck.UserDetails.UserTimezone)), "yyyy-MM-dd HH:mm:ss")
                                    drLogFile.Item("LogMessage") = ologitem.LogMessage
                                    dtLogFile.Rows.Add(drLogFile)
                                Next

                                If (IsNothing(token)) Then
                                    bContinuationTokenNull = False
                                Else
                                    If (count = CInt(hdnPageNum.Value)) Then
                                        bContinuationTokenNull = False
                                    Else
                                        count += 1
                                    End If
                                End If
                            End While

                            gvLogs.DataSource = dtLogFile.DefaultView
                            ' Binds the rows of every segment read so far, not only the last one.
                            gvLogs.DataBind()

                            loggingTable = Nothing
                        Catch ex As Exception
                            strLogFileContent = "Error retrieving belroLorScheduler log details." + vbCrLf + _
                                    "Source: " + ex.Source + vbCrLf + _
                                    "Message: " + ex.Message
                        End Try
                        tableClient = Nothing
                    Else
                        ' The file branch checks for belroLorSchedulerLog.txt and copies it to a
                        ' _Copy file beside it.
                        If File.Exists(strTempFolder & "/belroLorSchedulerLog.txt") = True Then
                            strFileCopy = strTempFolder & "/belroLorSchedulerLog_Copy.txt"

                            File.Copy(strTempFolder & "/belroLorSchedulerLog.txt", strFileCopy)
                            Dim fileReader As StreamReader = New StreamReader(strFileCopy)
                            strLogFileContent = fileReader.ReadToEnd()
                            ' Disposed before File.Delete below so the copy's handle is released
                            ' first.
                            fileReader.Dispose()

                            File.Delete(strFileCopy)
                        Else
                            strLogFileContent = strTempFolder & "/belroLorScheduler.txt file does not exists!"
                        End If
                    End If
                Case 4
                    ' The belroLorWebServices case, with the same flow as the cases above.
                    lblHeader.Text = "belroLorWebServices Log"

                    If oGlobalSettings.AzureStorageConnectionString <> "" Then
                        Dim storageAccount As CloudStorageAccount = CloudStorageAccount.Parse(oGlobalSettings.AzureStorageConnectionString)
                        Dim tableClient As CloudTableClient = storageAccount.CreateCloudTableClient()

                        Try
                            ' Reads the belroLorWebServicesLog table.
                            Dim loggingTable As CloudTable = tableClient.GetTableReference("belroLorWebServicesLog")

                            Dim dtLogFile As New DataTable
                            dtLogFile.Columns.Add("LogDate", Type.GetType("System.DateTime"))
                            dtLogFile.Columns.Add("LogMessage", Type.GetType("System.String"))

                            Dim filterCondition As String = TableQuery.GenerateFilterConditionForDate("LogDate", "ge", DateAdd(DateInterval.Day, (oGlobalSettings.LogFilesRetentionDays * -1), Now))
                            Dim query As TableQuery(Of LogEntity) = New TableQuery(Of LogEntity)() _
                                                                                    .Where(filterCondition) _
                                                                                    .Take(intRecordfetch)

                            Dim bContinuationTokenNull As Boolean = True
                            Dim token As TableContinuationToken = Nothing
                            Dim count As Integer = 1

                            While (bContinuationTokenNull)
                                Dim tableQueryResult As TableQuerySegment(Of LogEntity) = loggingTable.ExecuteQuerySegmented(query, token)
                                ' Nothing here ends paging after the last segment; the If below
                                ' handles that.
                                token = tableQueryResult.ContinuationToken

                                Dim oLogTableResult As New List(Of LogEntity)
                                oLogTableResult = tableQueryResult.Results

                                For Each ologitem As LogEntity In oLogTableResult
                                    Dim drLogFile As DataRow = dtLogFile.NewRow
                                    drLogFile.Item("LogDate") = Format(TimeZoneInfo.ConvertTime(New DateTime(ologitem.LogDate.Ticks, DateTimeKind.Utc), TimeZoneInfo.FindSystemTimeZoneById(oSecurityCheck.UserDetails.UserTimezone)), "yyyy-MM-dd HH:mm:ss")
                                    drLogFile.Item("LogMessage") = ologitem.LogMessage
                                    dtLogFile.Rows.Add(drLogFile)
                                Next

                                ' A missing token ends the loop at once, whatever page number was
                                ' posted.
                                If (IsNothing(token)) Then
                                    bContinuationTokenNull = False
                                Else
                                    If (count = CInt(hdnPageNum.Value)) Then
                                        bContinuationTokenNull = False
                                    Else
                                        count += 1
                                    End If
                                End If
                            End While

                            gvLogs.DataSource = dtLogFile.DefaultView
                            gvLogs.DataBind()

                            loggingTable = Nothing
                        Catch ex As Exception
                            ' The exception's Source and Message are shown to the administrator on
                            ' the page, and the stack trace is not included.
                            strLogFileContent = "Error retrieving belroLorWebServices log details." + vbCrLf + _
                                    "Source: " + ex.Source + vbCrLf + _
                                    "Message: " + ex.Message
                        End Try
                        tableClient = Nothing
                    Else
                        ' Checks belroLorWebServicesLog.txt; a missing file falls to the message
                        ' branch below.
                        If File.Exists(strTempFolder & "/belroLorWebServicesLog.txt") = True Then
                            strFileCopy = strTempFolder & "/belroLorWebServicesLog_Copy.txt"

                            File.Copy(strTempFolder & "/belroLorWebServicesLog.txt", strFileCopy)
                            Dim fileReader As StreamReader = New StreamReader(strFileCopy)
                            ' The whole copy is read into memory in one string, with no limit on
                            ' size.
                            strLogFileContent = fileReader.ReadToEnd()
                            fileReader.Dispose()

                            File.Delete(strFileCopy)
                        Else
                            strLogFileContent = strTempFolder & "/belroLorWebServicesLog.txt file does not exists!"
                        End If
                    End If
                Case 5
                    ' The velveRexMailIn case, with the same table-or-file flow.
                    lblHeader.Text = "velveRexMailIn Log"

                    If oGlobalSettings.AzureStorageConnectionString <> "" Then

                        Dim storageAccount As CloudStorageAccount = CloudStorageAccount.Parse(oGlobalSettings.AzureStorageConnectionString)
                        Dim tableClient As CloudTableClient = storageAccount.CreateCloudTableClient()

                        Try
                            ' Reads the velveRexMailInLog table.
                            Dim loggingTable As CloudTable = tableClient.GetTableReference("velveRexMailInLog")

                            Dim dtLogFile As New DataTable
                            dtLogFile.Columns.Add("LogDate", Type.GetType("System.DateTime"))
                            dtLogFile.Columns.Add("LogMessage", Type.GetType("System.String"))

                            ' The cutoff follows LogFilesRetentionDays. Example: at 7 it keeps
                            ' entities whose LogDate is within the last 7 days of the server
                            ' clock.
                            Dim filterCondition As String = TableQuery.GenerateFilterConditionForDate("LogDate", "ge", DateAdd(DateInterval.Day, (oGlobalSettings.LogFilesRetentionDays * -1), Now))
                            Dim query As TableQuery(Of LogEntity) = New TableQuery(Of LogEntity)() _
                                                                                    .Where(filterCondition) _
                                                                                    .Take(intRecordfetch)

                            Dim bContinuationTokenNull As Boolean = True
                            Dim token As TableContinuationToken = Nothing
                            Dim count As Integer = 1

                            While (bContinuationTokenNull)
                                Dim tableQueryResult As TableQuerySegment(Of LogEntity) = loggingTable.ExecuteQuerySegmented(query, token)
                                token = tableQueryResult.ContinuationToken


                                Dim oLogTableResult As New List(Of LogEntity)
                                oLogTableResult = tableQueryResult.Results

                                For Each ologitem As LogEntity In oLogTableResult
                                    Dim drLogFile As DataRow = dtLogFile.NewRow
                                    drLogFile.Item("LogDate") = Format(TimeZoneInfo.ConvertTime(New DateTime(ologitem.LogDate.Ticks, DateTimeKind.Utc), TimeZoneInfo.FindSystemTimeZoneById(oSecurityCheck.UserDetails.UserTimezone)), "yyyy-MM-dd HH:mm:ss")
                                    drLogFile.Item("LogMessage") = ologitem.LogMessage
                                    dtLogFile.Rows.Add(drLogFile)
                                Next

                                If (IsNothing(token)) Then
                                    bContinuationTokenNull = False
                                Else
                                    If (count = CInt(hdnPageNum.Value)) Then
                                        ' Stops once the requested page is read; later segments
                                        ' are never fetched for this request.
                                        bContinuationTokenNull = False
                                    Else
                                        count += 1
                                    End If
                                End If
                            End While

                            gvLogs.DataSource = dtLogFile.DefaultView
                            gvLogs.DataBind()

                            loggingTable = Nothing
                        Catch ex As Exception
                            strLogFileContent = "Error retrieving velveRexMailIn log details." + vbCrLf + _
                                    "Source: " + ex.Source + vbCrLf + _
                                    "Message: " + ex.Message
                        End Try
                        tableClient = Nothing
                    Else
                        ' Checks velveRexMailInLog.txt in the temp folder.
                        If File.Exists(strTempFolder & "/velveRexMailInLog.txt") = True Then
                            strFileCopy = strTempFolder & "/velveRexMailInLog_Copy.txt"

                            File.Copy(strTempFolder & "/velveRexMailInLog.txt", strFileCopy)
                            Dim fileReader As StreamReader = New StreamReader(strFileCopy)
                            strLogFileContent = fileReader.ReadToEnd()
                            fileReader.Dispose()

                            ' Deletes only the copy; the service's own log file is left as it was.
                            File.Delete(strFileCopy)
                        Else
                            strLogFileContent = strTempFolder & "/velveRexMailInLog.txt file does not exists!"
                        End If
                    End If
                Case 6
                    ' The briteLio case, with the same flow.
                    lblHeader.Text = "briteLio Log"

                    If oGlobalSettings.AzureStorageConnectionString <> "" Then
                        Dim storageAccount As CloudStorageAccount = CloudStorageAccount.Parse(oGlobalSettings.AzureStorageConnectionString)
                        Dim tableClient As CloudTableClient = storageAccount.CreateCloudTableClient()

                        Try
                            ' Reads the briteLioLog table.
                            Dim loggingTable As CloudTable = tableClient.GetTableReference("briteLioLog")

                            Dim dtLogFile As New DataTable
                            dtLogFile.Columns.Add("LogDate", Type.GetType("System.DateTime"))
                            dtLogFile.Columns.Add("LogMessage", Type.GetType("System.String"))

                            Dim filterCondition As String = TableQuery.GenerateFilterConditionForDate("LogDate", "ge", DateAdd(DateInterval.Day, (oGlobalSettings.LogFilesRetentionDays * -1), Now))
                            Dim query As TableQuery(Of LogEntity) = New TableQuery(Of LogEntity)() _
                                                                                    .Where(filterCondition) _
                                                                                    .Take(intRecordfetch)

                            Dim bContinuationTokenNull As Boolean = True
                            Dim token As TableContinuationToken = Nothing
                            Dim count As Integer = 1

                            While (bContinuationTokenNull)
                                Dim tableQueryResult As TableQuerySegment(Of LogEntity) = loggingTable.ExecuteQuerySegmented(query, token)
                                token = tableQueryResult.ContinuationToken

                                Dim oLogTableResult As New List(Of LogEntity)
                                oLogTableResult = tableQueryResult.Results

                                For Each ologitem As LogEntity In oLogTableResult
                                    Dim drLogFile As DataRow = dtLogFile.NewRow
                                    ' The user's time zone is looked up again for each row, here
                                    ' as in every case; an unknown zone id throws inside the Try
                                    ' and becomes error text.
                                    drLogFile.Item("LogDate") = Format(TimeZoneInfo.ConvertTime(New DateTime(ologitem.LogDate.Ticks, DateTimeKind.Utc), TimeZoneInfo.FindSystemTimeZoneById(oSecurityCheck.UserDetails.UserTimezone)), "yyyy-MM-dd HH:mm:ss")
                                    drLogFile.Item("LogMessage") = ologitem.LogMessage
                                    dtLogFile.Rows.Add(drLogFile)
                                Next

                                If (IsNothing(token)) Then
                                    bContinuationTokenNull = False
                                Else
                                    If (count = CInt(hdnPageNum.Value)) Then
                                        bContinuationTokenNull = False
                                    Else
                                        count += 1
                                    End If
                                End If
                            End While

                            ' Bound to the DataView, which shows rows in the order they were
                            ' added.
                            gvLogs.DataSource = dtLogFile.DefaultView
                            gvLogs.DataBind()

                            loggingTable = Nothing
                        Catch ex As Exception
                            strLogFileContent = "Error retrieving briteLio log details." + vbCrLf + _
                                    "Source: " + ex.Source + vbCrLf + _
                                    "Message: " + ex.Message
                        End Try
                        tableClient = Nothing
                    Else
                        ' Checks briteLioLog.txt.
                        If File.Exists(strTempFolder & "/briteLioLog.txt") = True Then
                            strFileCopy = strTempFolder & "/briteLioLog_Copy.txt"

                            File.Copy(strTempFolder & "/briteLioLog.txt", strFileCopy)
                            Dim fileReader As StreamReader = New StreamReader(strFileCopy)
                            strLogFileContent = fileReader.ReadToEnd()
                            fileReader.Dispose()

                            File.Delete(strFileCopy)
                        Else
                            strLogFileContent = strTempFolder & "/briteLioLog.txt file does not exists!"
                        End If
                    End If
                Case 7
                    ' The obdeZo case, with the same flow.
                    lblHeader.Text = "obdeZo Log"

                    If oGlobalSettings.AzureStorageConnectionString <> "" Then
                        Dim storageAccount As CloudStorageAccount = CloudStorageAccount.Parse(oGlobalSettings.AzureStorageConnectionString)
                        Dim tableClient As CloudTableClient = storageAccount.CreateCloudTableClient()

                        Try
                            ' Reads the obdeZoLog table.
                            Dim loggingTable As CloudTable = tableClient.GetTableReference("obdeZoLog")

                            Dim dtLogFile As New DataTable
                            dtLogFile.Columns.Add("LogDate", Type.GetType("System.DateTime"))
                            dtLogFile.Columns.Add("LogMessage", Type.GetType("System.String"))

                            Dim filterCondition As String = TableQuery.GenerateFilterConditionForDate("LogDate", "ge", DateAdd(DateInterval.Day, (oGlobalSettings.LogFilesRetentionDays * -1), Now))
                            Dim query As TableQuery(Of LogEntity) = New TableQuery(Of LogEntity)() _
                                                                                    .Where(filterCondition) _
                                                                                    .Take(intRecordfetch)

                            Dim bContinuationTokenNull As Boolean = True
                            Dim token As TableContinuationToken = Nothing
                            Dim count As Integer = 1

                            While (bContinuationTokenNull)
                                Dim tableQueryResult As TableQuerySegment(Of LogEntity) = loggingTable.ExecuteQuerySegmented(query, token)
                                token = tableQueryResult.ContinuationToken

                                Dim oLogTableResult As New List(Of LogEntity)
                                oLogTableResult = tableQueryResult.Results

                                For Each ologitem As LogEntity In oLogTableResult
                                    Dim drLogFile As DataRow = dtLogFile.NewRow
                                    drLogFile.Item("LogDate") = Format(TimeZoneInfo.ConvertTime(New DateTime(ologitem.LogDate.Ticks, DateTimeKind.Utc), TimeZoneInfo.FindSystemTimeZoneById(oSecurityCheck.UserDetails.UserTimezone)), "yyyy-MM-dd HH:mm:ss")
                                    drLogFile.Item("LogMessage") = ologitem.LogMessage
                                    dtLogFile.Rows.Add(drLogFile)
                                Next

                                If (IsNothing(token)) Then
                                    bContinuationTokenNull = False
                                Else
                                    If (count = CInt(hdnPageNum.Value)) Then
                                        bContinuationTokenNull = False
                                    Else
                                        count += 1
                                    End If
                                End If
                            End While

                            ' Binding comes after the loop, so a failure on any segment leaves the
                            ' grid unbound.
                            gvLogs.DataSource = dtLogFile.DefaultView
                            gvLogs.DataBind()

                            loggingTable = Nothing
                        Catch ex As Exception
                            strLogFileContent = "Error retrieving obdeZo log details." + vbCrLf + _
                                    "Source: " + ex.Source + vbCrLf + _
                                    "Message: " + ex.Message
                        End Try
                        tableClient = Nothing
                    Else
                        ' Checks obdeZoLog.txt.
                        If File.Exists(strTempFolder & "/obdeZoLog.txt") = True Then
                            strFileCopy = strTempFolder & "/obdeZoLog_Copy.txt"

                            File.Copy(strTempFolder & "/obdeZoLog.txt", strFileCopy)
                            Dim fileReader As StreamReader = New StreamReader(strFileCopy)
                            strLogFileContent = fileReader.ReadToEnd()
                            fileReader.Dispose()

                            File.Delete(strFileCopy)
                        Else
                            strLogFileContent = strTempFolder & "/obdeZoLog.txt file does not exists!"
                        End If
                    End If
                Case 8
                    ' The versaAssetsAgent case, with the same flow.
                    lblHeader.Text = "versaAssetsAgent Log"

                    If oGlobalSettings.AzureStorageConnectionString <> "" Then
                        Dim storageAccount As CloudStorageAccount = CloudStorageAccount.Parse(oGlobalSettings.AzureStorageConnectionString)
                        Dim tableClient As CloudTableClient = storageAccount.CreateCloudTableClient()

                        Try
                            ' Reads the versaAssetsAgentLog table.
                            Dim loggingTable As CloudTable = tableClient.GetTableReference("versaAssetsAgentLog")

                            Dim dtLogFile As New DataTable
                            dtLogFile.Columns.Add("LogDate", Type.GetType("System.DateTime"))
                            dtLogFile.Columns.Add("LogMessage", Type.GetType("System.String"))

                            Dim filterCondition As String = TableQuery.GenerateFilterConditionForDate("LogDate", "ge", DateAdd(DateInterval.Day, (oGlobalSettings.LogFilesRetentionDays * -1), Now))
                            Dim query As TableQuery(Of LogEntity) = New TableQuery(Of LogEntity)() _
                                                                                    .Where(filterCondition) _
                                                                                    .Take(intRecordfetch)

                            Dim bContinuationTokenNull As Boolean = True
                            Dim token As TableContinuationToken = Nothing
                            Dim count As Integer = 1

                            While (bContinuationTokenNull)
                                Dim tableQueryResult As TableQuerySegment(Of LogEntity) = loggingTable.ExecuteQuerySegmented(query, token)
                                token = tableQueryResult.ContinuationToken

                                Dim oLogTableResult As New List(Of LogEntity)
                                oLogTableResult = tableQueryResult.Results

                                For Each ologitem As LogEntity In oLogTableResult
                                    Dim drLogFile As DataRow = dtLogFile.NewRow
                                    drLogFile.Item("LogDate") = Format(TimeZoneInfo.ConvertTime(New DateTime(ologitem.LogDate.Ticks, DateTimeKind.Utc), TimeZoneInfo.FindSystemTimeZoneById(oSecurityCheck.UserDetails.UserTimezone)), "yyyy-MM-dd HH:mm:ss")
                                    drLogFile.Item("LogMessage") = ologitem.LogMessage
                                    dtLogFile.Rows.Add(drLogFile)
                                Next

                                ' As in cases 2 to 8, the last segment leaves hdnMaxPage
                                ' untouched.
                                If (IsNothing(token)) Then
                                    bContinuationTokenNull = False
                                Else
                                    If (count = CInt(hdnPageNum.Value)) Then
                                        bContinuationTokenNull = False
                                    Else
                                        count += 1
                                    End If
                                End If
                            End While

                            gvLogs.DataSource = dtLogFile.DefaultView
                            gvLogs.DataBind()

                            loggingTable = Nothing
                        Catch ex As Exception
                            strLogFileContent = "Error retrieving versaAssetsAgent log details." + vbCrLf + _
                                    "Source: " + ex.Source + vbCrLf + _
                                    "Message: " + ex.Message
                        End Try
                        tableClient = Nothing
                    Else
                        ' Checks versaAssetsAgentLog.txt.
                        If File.Exists(strTempFolder & "/versaAssetsAgentLog.txt") = True Then
                            strFileCopy = strTempFolder & "/versaAssetsAgentLog_Copy.txt"

                            File.Copy(strTempFolder & "/versaAssetsAgentLog.txt", strFileCopy)
                            Dim fileReader As StreamReader = New StreamReader(strFileCopy)
                            strLogFileContent = fileReader.ReadToEnd()
                            fileReader.Dispose()

                            File.Delete(strFileCopy)
                        Else
                            strLogFileContent = strTempFolder & "/versaAssetsAgentLog.txt file does not exists!"
                        End If
                    End If
                Case 9
                    ' The belroLorServiceMonitor case, the last one; any higher number matches no
                    ' Case.
                    lblHeader.Text = "belroLorServiceMonitor Log"

                    If oGlobalSettings.AzureStorageConnectionString <> "" Then
                        Dim storageAccount As CloudStorageAccount = CloudStorageAccount.Parse(oGlobalSettings.AzureStorageConnectionString)
                        Dim tableClient As CloudTableClient = storageAccount.CreateCloudTableClient()

                        Try
                            ' Reads the belroLorServiceMonitorLog table.
                            Dim loggingTable As CloudTable = tableClient.GetTableReference("belroLorServiceMonitorLog")

                            Dim dtLogFile As New DataTable
                            dtLogFile.Columns.Add("LogDate", Type.GetType("System.DateTime"))
                            dtLogFile.Columns.Add("LogMessage", Type.GetType("System.String"))

                            Dim filterCondition As String = TableQuery.GenerateFilterConditionForDate("LogDate", "ge", DateAdd(DateInterval.Day, (oGlobalSettings.LogFilesRetentionDays * -1), Now))
                            Dim query As TableQuery(Of LogEntity) = New TableQuery(Of LogEntity)() _
                                                                                    .Where(filterCondition) _
                                                                                    .Take(intRecordfetch)

                            Dim bContinuationTokenNull As Boolean = True
                            Dim token As TableContinuationToken = Nothing
                            Dim count As Integer = 1

                            While (bContinuationTokenNull)
                                Dim tableQueryResult As TableQuerySegment(Of LogEntity) = loggingTable.ExecuteQuerySegmented(query, token)
                                token = tableQueryResult.ContinuationToken

                                Dim oLogTableResult As New List(Of LogEntity)
                                oLogTableResult = tableQueryResult.Results

                                For Each ologitem As LogEntity In oLogTableResult
                                    Dim drLogFile As DataRow = dtLogFile.NewRow
                                    drLogFile.Item("LogDate") = Format(TimeZoneInfo.ConvertTime(New DateTime(ologitem.LogDate.Ticks, DateTimeKind.Utc), TimeZoneInfo.FindSystemTimeZoneById(oSecurityCheck.UserDetails.UserTimezone)), "yyyy-MM-dd HH:mm:ss")
                                    drLogFile.Item("LogMessage") = ologitem.LogMessage
                                    dtLogFile.Rows.Add(drLogFile)
                                Next

                                If (IsNothing(token)) Then
                                    bContinuationTokenNull = False
                                Else
                                    If (count = CInt(hdnPageNum.Value)) Then
                                        bContinuationTokenNull = False
                                    Else
                                        count += 1
                                    End If
                                End If
                            End While

                            gvLogs.DataSource = dtLogFile.DefaultView
                            gvLogs.DataBind()

                            loggingTable = Nothing
                        Catch ex As Exception
                            strLogFileContent = "Error retrieving belroLorServiceMonitor log details." + vbCrLf + _
                                    "Source: " + ex.Source + vbCrLf + _
                                    "Message: " + ex.Message
                        End Try
                        tableClient = Nothing
                    Else
                        ' The file name here starts with a capital B, unlike the table name above.
                        If File.Exists(strTempFolder & "/BelroLorServiceMonitorLog.txt") = True Then
                            strFileCopy = strTempFolder & "/BelroLorServiceMonitorLog_Copy.txt"

                            File.Copy(strTempFolder & "/BelroLorServiceMonitorLog.txt", strFileCopy)
                            Dim fileReader As StreamReader = New StreamReader(strFileCopy)
                            strLogFileContent = fileReader.ReadToEnd()
                            fileReader.Dispose()

                            File.Delete(strFileCopy)
                        Else
                            ' The message names the same file the File.Exists check used.
                            strLogFileContent = strTempFolder & "/BelroLorServiceMonitorLog.txt file does not exists!"
                        End If
                    End If
            End Select

            ' Error text, missing-file text and file content all take this branch, which hides
            ' the grid. Line breaks become <br /> only after ConvertToSpecialChars, so the
            ' inserted tags are not passed through it. Only CR LF pairs are replaced; a lone
            ' LF stays as it is.
            If strLogFileContent <> "" Then
                ' A new helper is created only when there is text to show.
                Dim oUtil As New AlreRen.belroLor.Library.utils1
                strLogFileContent = oUtil.ConvertToSpecialChars(strLogFileContent)
                ' InnerHtml takes the string as markup, so the escaping step above must come
                ' first; the <br /> tags added here are the only markup inserted.
                txtBody.InnerHtml = Replace(strLogFileContent, vbCrLf, "<br />")
                ' Hiding the grid here means a table read that fails never shows an empty grid
                ' beside the error.
                gvLogs.Visible = False
            Else
                ' With no text the grid stays visible, holding table rows or nothing.
                txtBody.Visible = False
            End If

            ' Runs inside the numeric branch only; a redirect skips it.
            Page.DataBind()
        Else
            ' Non-numeric service ids end here, including the empty value left when serviceid
            ' is missing.
            Response.Redirect("denied.aspx")
        End If
    End Sub
End Class
