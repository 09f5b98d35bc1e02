Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports AlreRen.belroLor.Library

Partial Class belroLorLiteRecordsFilter
    Inherits System.Web.UI.UserControl
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Public oGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' Dates come from the query string only on first load; on a postback the calendar keeps its
    ''' own selection. The queue and status lists are rebound on every request.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Check that the page has been loaded previously (with an ID)
        If Page.IsPostBack = False Then
            'Set the date variables
            Dim dtStart As DateTime = Nothing
            ' A DateTime set to Nothing is DateTime.MinValue, so with no dates in the query string
            ' the loop below selects that single day.
            Dim dtEnd As DateTime = Nothing

            'Make sure we need to get a start date
            If Not Request.QueryString.[Get]("startDate") Is Nothing Then
                'Get the start date
                dtStart = Convert.ToDateTime(Request.QueryString.[Get]("startDate"))
            End If
            'Make sure we need to get an end date
            If Not Request.QueryString.[Get]("endDate") Is Nothing Then
                'Get the end date
                dtEnd = Convert.ToDateTime(Request.QueryString.[Get]("endDate"))
                If Request.QueryString.[Get]("startDate") Is Nothing Then dtStart = dtEnd
            Else
                'Set the end date to the same as start
                dtEnd = dtStart
            End If

            'Make the calendar move to the correct month view
            calEntries.VisibleDate = dtStart

            ' Selects every day from start to end inclusive. For example, a start on the 1st and
            ' an end on the 3rd gives three selected days. An end before the start selects
            ' nothing.
            While dtEnd >= dtStart
                'Make sure the dates get selected
                calEntries.SelectedDates.Add(dtStart)
                dtStart = dtStart.AddDays(1)
            End While
        End If

        ' Binds the whole page first; the repeaters are then given their data and bound
        ' explicitly.
        Page.DataBind()
        repQueues.DataSource = GetQueues()
        repQueues.DataBind()
        repStatus.DataSource = GetStatus()
        repStatus.DataBind()

    End Sub

    'Handle any selection from the calendar
    Protected Sub calbelroLorEntries_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles calEntries.SelectionChanged
        'Make sure at least one date has been selected
        If calEntries.SelectedDates.Count > 0 Then
            'Get the first date and the last date
            Dim dtStartDate As Date = calEntries.SelectedDates(0)
            ' With a single day picked, start and end are the same date. ToShortDateString here
            ' and Convert.ToDateTime in Page_Load both use the current culture, so the dates
            ' written into the link parse back only under the same culture.
            Dim dtEndDate As Date = calEntries.SelectedDates(calEntries.SelectedDates.Count - 1)

            'Declare the string to hold our query string
            Dim strQuery As String = String.Empty

            'Make sure we get any existing query string params
            If Request.QueryString.Count > 0 Then
                ' Decoded so the text matches the decoded values from QueryString.Get that the
                ' replacements below search for.
                strQuery = Server.UrlDecode(Request.QueryString.ToString)

                'Check for and replace start date
                If Not Request.QueryString.[Get]("startDate") Is Nothing Then
                    'We need to replace the start date param with the new one
                    strQuery = strQuery.Replace("startDate=" & Request.QueryString.[Get]("startDate"), "startDate=" & dtStartDate.ToShortDateString)
                Else
                    'Add the start date to the string
                    strQuery &= "&startDate=" & dtStartDate.ToShortDateString
                End If

                'Now check for and replace end date
                If Not Request.QueryString.[Get]("endDate") Is Nothing Then
                    'We need to replace the end date param with the new one
                    strQuery = strQuery.Replace("endDate=" & Request.QueryString.[Get]("endDate"), "endDate=" & dtEndDate.ToShortDateString)
                Else
                    'Add the end date to the string
                    strQuery &= "&endDate=" & dtEndDate.ToShortDateString
                End If
            Else
                'Create a query string from scratch
                strQuery = String.Format("startDate={0}&endDate={1}", dtStartDate.ToShortDateString, dtEndDate.ToShortDateString)
            End If

            'Redirect the page with the new query params
            Response.Redirect(Request.CurrentExecutionFilePath & "?" & strQuery)
        End If
    End Sub

    ''' <summary>
    ''' Builds the link for one queue row. An existing queueid is replaced with this row's id.
    ''' Switching queue drops any date range, and a status of 100 is added when none is present; 100
    ''' is the ' Current ' row from GetStatus.
    ''' </summary>
    Public Function GetQueueNavigateUrl(ByVal QueueID As Object) As String
        'Convert the parameter to an int
        Dim QID As Integer = Convert.ToInt32(QueueID)

        'Declare a string to hold the query string
        Dim strQuery As String = Server.UrlDecode(Request.QueryString.ToString)

        'Get the default queue id
        Dim intDefQueueID As Integer = 0
        If Not IsNothing(Session("HD_User")) Then
            If IsNumeric(CType(Session("HD_User"), UserDetails).UserID) Then
                intDefQueueID = CType(Session("HD_User"), UserDetails).DefaultQueueID
                ' Defaults below -1 fall back to -1, the ' My Cases ' row from GetQueues. For
                ' example, -5 becomes -1, while 0 stays 0.
                If intDefQueueID < -1 Then intDefQueueID = -1
            End If
        End If

        'Make sure we get any existing query string params
        If Request.QueryString.Count > 0 Then
            'Check for and replace any queue params
            If Not Request.QueryString.[Get]("queueid") Is Nothing Then
                'Replace the queue param with our new value
                strQuery = strQuery.Replace("queueid=" & Request.QueryString.[Get]("queueid"), "queueid=" & QueueID.ToString)
            Else
                'Add the queue param to the end of the string
                strQuery &= "&queueid=" & QueueID.ToString
            End If

            'Strip out any date params
            If Not Request.QueryString.[Get]("startDate") Is Nothing Then
                'Strip the date from the query
                strQuery = strQuery.Replace("&startDate=" & Request.QueryString.[Get]("startDate"), "")
                ' The '&' form removes a date in the middle or at the end; the bare form then
                ' catches one at the start. This order matters: 'queueid=2&startDate=X' becomes
                ' 'queueid=2', but the bare form run first would leave 'queueid=2&'.
                strQuery = strQuery.Replace("startDate=" & Request.QueryString.[Get]("startDate"), "")
            End If
            If Not Request.QueryString.[Get]("endDate") Is Nothing Then
                'Strip the date from the query
                strQuery = strQuery.Replace("&endDate=" & Request.QueryString.[Get]("endDate"), "")
                strQuery = strQuery.Replace("endDate=" & Request.QueryString.[Get]("endDate"), "")
            End If

            'Add the status if its not already there
            If Request.QueryString.[Get]("statusid") Is Nothing Then
                strQuery &= "&statusid=" & 100
            End If
        Else
            'Create a query string from scratch
            strQuery = "statusid=" & 100
            strQuery &= "&" & String.Format("queueid={0}", QueueID.ToString)
        End If

        ' CurrentExecutionFilePath has no query part, so the link returns to this page with only
        ' the rebuilt params.
        Return Request.CurrentExecutionFilePath & "?" & strQuery
    End Function

    ''' <summary>
    ''' Builds the link for one status row. The current queue is kept, or the user's default queue
    ''' is added when none is present, and any date range is dropped.
    ''' </summary>
    Public Function GetStatusNavigateUrl(ByVal StatusID As Object) As String
        'Convert the parameter to an int
        Dim SID As Integer = Convert.ToInt32(StatusID)

        'Declare a string to hold the query string
        Dim strQuery As String = Server.UrlDecode(Request.QueryString.ToString)

        'Get the default queue id
        Dim intDefQueueID As Integer = 0
        If Not IsNothing(Session("HD_User")) Then
            If IsNumeric(CType(Session("HD_User"), UserDetails).UserID) Then
                intDefQueueID = CType(Session("HD_User"), UserDetails).DefaultQueueID
                If intDefQueueID < -1 Then intDefQueueID = -1
            End If
        End If

        'Make sure we get any existing query string params
        If Request.QueryString.Count > 0 Then
            'Check for and replace any status params
            If Not Request.QueryString.[Get]("statusid") Is Nothing Then
                'Replace the status param with our new value
                strQuery = strQuery.Replace("statusid=" & Request.QueryString.[Get]("statusid"), "statusid=" & StatusID.ToString)
            Else
                'Add the status param to the end of the string
                strQuery &= "&statusid=" & StatusID.ToString
            End If

            'Check if we have a queue id already
            If Request.QueryString.[Get]("queueid") Is Nothing Then
                'Add the queue param to the end of the string
                strQuery &= "&" & String.Format("queueid={0}", intDefQueueID.ToString)
            End If

            'Strip out the date params
            If Not Request.QueryString.[Get]("startDate") Is Nothing Then
                'Strip the date from the query
                strQuery = strQuery.Replace("&startDate=" & Request.QueryString.[Get]("startDate"), "")
                strQuery = strQuery.Replace("startDate=" & Request.QueryString.[Get]("startDate"), "")
            End If
            If Not Request.QueryString.[Get]("endDate") Is Nothing Then
                'Strip the date from the query
                strQuery = strQuery.Replace("&endDate=" & Request.QueryString.[Get]("endDate"), "")
                strQuery = strQuery.Replace("endDate=" & Request.QueryString.[Get]("endDate"), "")
            End If
        Else
            'Create a query string from scratch
            strQuery = String.Format("statusid={0}", StatusID.ToString)
            strQuery &= "&" & String.Format("queueid={0}", intDefQueueID.ToString)
        End If

        Return Request.CurrentExecutionFilePath & "?" & strQuery
    End Function

    ''' <summary>
    ''' Lists a ' My Cases ' entry with QID -1, plus the active queues (QueueStatus = 1) the user
    ''' belongs to. The spaces around ' My Cases ' sort it ahead of real queue names.
    ''' </summary>
    Private Function GetQueues() As DataSet
        Dim strSQL As String = String.Empty
        Dim db As New SqlDatabase(strConnect)
        Dim ds As New DataSet

        'Build the Sql statement
        strSQL = "SELECT @UserID As UserID, -1 As QID, ' My Cases ' As QueueName, 1 As QueueStatus " & _
        "UNION SELECT tbl_QueueUsers.UserID, tbl_QueueUsers.QueueID AS QID, tbl_Queues.QueueName, " & _
        "tbl_Queues.QueueStatus FROM tbl_QueueUsers " & _
        "INNER JOIN tbl_Queues ON tbl_QueueUsers.QueueID = tbl_Queues.QueueID " & _
        "WHERE UserID = @UserID AND QueueStatus = 1 " & _
        "ORDER BY QueueName ASC"

        'Execute the query
        Dim cmdQueues As DbCommand = db.GetSqlStringCommand(strSQL)
        ' Needs a logged-on user in session; with none, reading UserID throws. Session keys are
        ' case-insensitive, so 'HD_USER' is the same entry as 'HD_User'.
        db.AddInParameter(cmdQueues, "@UserID", DbType.Int32, CType(Session("HD_USER"), UserDetails).UserID)
        ds = db.ExecuteDataSet(cmdQueues)

        db = Nothing
        Return (ds)
    End Function

    ''' <summary>
    ''' Adds a ' Current ' entry with id 100 alongside the real statuses. 100 is the status that the
    ''' queue links and CheckStatus fall back to.
    ''' </summary>
    Private Function GetStatus() As DataSet
        Dim strSQL As String = String.Empty
        Dim db As New SqlDatabase(strConnect)
        Dim ds As New DataSet

        'Build the Sql statement
        strSQL = "SELECT 100 As CallStatusID, ' Current ' As CallStatusTitle " & _
        "UNION SELECT CallStatusID, CallStatusTitle FROM tbl_CallStatus ORDER BY CallStatusTitle"

        'Execute the query
        ds = db.ExecuteDataSet(CommandType.Text, strSQL)

        Return (ds)
    End Function

    ''' <summary>
    ''' Runs for each repeater row; header, footer and separator rows are skipped. A numeric,
    ''' non-zero queueid in the query string wins; otherwise the user's default queue, clamped to
    ''' -1, is used. The image URL is only ever set, never cleared, so unmatched rows keep whatever
    ''' the template gives them.
    ''' </summary>
    Protected Sub CheckQueue(ByVal sender As Object, ByVal e As RepeaterItemEventArgs)
        'This function checks the databinding events of the queue rows
        'so that we know which one to highlight as active on the paged
        Dim QueueID As Integer = 0

        'Make sure we are on a databinding event that we are
        'interested in
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            'Get the controls we need to work with
            Dim imgQueueActive As Image = CType(e.Item.FindControl("imgQueueActive"), Image)

            'Check we have a queue id
            If Not IsDBNull(e.Item.DataItem("QID")) Then
                'Check for and get the queue
                If Not Request.QueryString.[Get]("queueid") Is Nothing Then
                    If IsNumeric(Request.QueryString.[Get]("queueid")) Then
                        QueueID = Convert.ToInt32(Request.QueryString.[Get]("queueid"))
                    End If
                End If

                'If we still don't have a queue and we are a logged in
                'user get the default queue
                If QueueID = 0 Then
                    If Not IsNothing(Session("HD_User")) Then
                        If IsNumeric(CType(Session("HD_User"), UserDetails).UserID) Then
                            QueueID = CType(Session("HD_User"), UserDetails).DefaultQueueID
                            If QueueID < -1 Then QueueID = -1
                        End If
                    End If
                End If

                'We should have a queue id so we can check for validity
                If QueueID = CType(e.Item.DataItem("QID"), Integer) Then imgQueueActive.ImageUrl = "~/modules/belrolorlite/images/active.png"
            End If

            'Dispose when done
            imgQueueActive.Dispose()
            imgQueueActive = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Works like CheckQueue but has no user default: a missing or non-numeric statusid marks the '
    ''' Current ' row (100).
    ''' </summary>
    Protected Sub CheckStatus(ByVal sender As Object, ByVal e As RepeaterItemEventArgs)
        'This function checks the databinding events of the status rows
        'so that we know which one to highlight as active on the paged
        Dim StatusID As Integer = 100

        'Make sure we are on a databinding event that we are
        'interested in
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            'Get the controls we need to work with
            Dim imgStatusActive As Image = CType(e.Item.FindControl("imgStatusActive"), Image)

            'Check we have a status id
            If Not IsDBNull(e.Item.DataItem("CallStatusID")) Then
                'Check for and get the status
                If Not Request.QueryString.[Get]("statusid") Is Nothing Then
                    If IsNumeric(Request.QueryString.[Get]("statusid")) Then
                        StatusID = Convert.ToInt32(Request.QueryString.[Get]("statusid"))
                    End If
                End If

                'We should have a status id so we can check for validity
                If StatusID = CType(e.Item.DataItem("CallStatusID"), Integer) Then imgStatusActive.ImageUrl = "~/modules/belrolorlite/images/active.png"
            End If

            'Dispose when done
            imgStatusActive.Dispose()
            imgStatusActive = Nothing
        End If
    End Sub

End Class
