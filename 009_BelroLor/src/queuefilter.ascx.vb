' Lists the signed-in user's queues and builds, for each one, a link that keeps the current query
' string while switching to that queue. GetQueues reads the user's ID from session state and
' returns a My Cases row plus each active queue the user belongs to; Page_Load binds this to the
' repeater. CheckQueue, given repeater item events, marks the row for the selected queue. The
' selected queue comes from the queueid query value or, failing that, the user's default queue in
' session.
Imports System.Data.Common
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Partial Class queuefilter
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' Read from application configuration once per control instance and used by both query
    ''' functions.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Public oGlobalSettings As New GlobalSettings

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Page.IsPostBack = False Then

            Dim dateStartFilter As Date = Nothing
            Dim dateEndFilter As Date = Nothing

            If Not Request.QueryString.Get("startDate") Is Nothing Then dateStartFilter = Convert.ToDateTime(Request.QueryString.Get("startDate"))
            If Not Request.QueryString.Get("endDate") Is Nothing Then dateEndFilter = Convert.ToDateTime(Request.QueryString.Get("endDate"))

        End If

        ' Binding runs on every request, postbacks included, and the queue repeater is rebuilt
        ' from the database each time.
        Page.DataBind()

        'Bind the Queue Repeater
        repQueues.DataSource = GetQueues()
        repQueues.DataBind()

    End Sub

    ''' <summary>
    ''' Returns the current page path with a query string that selects QueueID, keeps the other
    ''' parameters, drops any date range and sets the status to 100 (Current) when none is given.
    ''' </summary>
    Public Function GetQueueNavigateUrl(ByVal QueueID) As String

        Dim intQueueID As Integer = Convert.ToInt32(QueueID)
        Dim strQuery As String = Server.UrlDecode(Request.QueryString.ToString)
        Dim intDefaultQueueID As Integer = 0

        If Not IsNothing(Session("HD_User")) Then

            If IsNumeric(CType(Session("HD_User"), UserDetails).UserID) Then

                intDefaultQueueID = CType(Session("HD_User"), UserDetails).DefaultQueueID

            End If

        End If

        If Request.QueryString.Count > 0 Then

            If Not Request.QueryString.Get("queueid") Is Nothing Then
                ' Replacement is textual on the decoded query, so queueid=5 with QueueID 9 becomes
                ' queueid=9; with no queueid present, the parameter is appended instead.
                strQuery = strQuery.Replace(String.Concat("queueid=", Request.QueryString.Get("queueid")), String.Concat("queueid=", QueueID.ToString))
            Else
                strQuery = strQuery & String.Concat("&queueid=", QueueID.ToString)
            End If

            If Not Request.QueryString.Get("startDate") Is Nothing Then
                ' The ampersand-prefixed form is removed first so a parameter in the middle leaves
                ' no stray separator; the bare form then catches startDate at the front.
                strQuery = strQuery.Replace(String.Concat("&startDate=", Request.QueryString.Get("startDate")), "")
                strQuery = strQuery.Replace(String.Concat("startDate=", Request.QueryString.Get("startDate")), "")
            End If

            If Not Request.QueryString.Get("endDate") Is Nothing Then
                strQuery = strQuery.Replace(String.Concat("&endDate=", Request.QueryString.Get("endDate")), "")
                strQuery = strQuery.Replace(String.Concat("endDate=", Request.QueryString.Get("endDate")), "")
            End If

            If Request.QueryString.Get("statusid") Is Nothing Then
                ' For example, a=1 with QueueID 9 becomes a=1&queueid=9&statusid=100.
                strQuery = String.Concat(strQuery, "&statusid=100")
            End If

        Else
            ' An empty query gets the Current status and this queue.
            strQuery = "statusid=100"
            strQuery = strQuery & "&" & String.Format("queueid={0}", QueueID.ToString)
        End If

        Return String.Concat(Request.CurrentExecutionFilePath, "?", strQuery)

    End Function

    ''' <summary>
    ''' Prepends a My Cases row with QID -1 to the user's active queues. The leading space in its
    ''' name sorts it first under ORDER BY QueueName, and UNION removes duplicate rows.
    ''' </summary>
    Private Function GetQueues() As DataSet

        Dim strSQL As String = String.Empty
        Dim oDatabase As New SqlDatabase(strConnect)
        Dim oDataset As New DataSet

        strSQL = "SELECT @UserID As UserID, -1 As QID, ' My Cases ' As QueueName, 1 As QueueStatus " & _
                 "UNION " & _
                 "SELECT tbl_QueueUsers.UserID, tbl_QueueUsers.QueueID AS QID, tbl_Queues.QueueName, tbl_Queues.QueueStatus " & _
                 "FROM tbl_QueueUsers " & _
                 "INNER JOIN tbl_Queues ON tbl_QueueUsers.QueueID = tbl_Queues.QueueID " & _
                 "WHERE UserID = @UserID " & _
                 "AND QueueStatus = 1 " & _
                 "ORDER BY QueueName ASC"

        Dim oCommand As DbCommand = oDatabase.GetSqlStringCommand(strSQL)
        ' Throws if no user details object is stored in session, because UserID is read from it
        ' directly.
        oDatabase.AddInParameter(oCommand, "@UserID", DbType.Int32, CType(Session.Item("HD_USER"), UserDetails).UserID)

        oDataset = oDatabase.ExecuteDataSet(oCommand)
        oDatabase = Nothing
        Return oDataset

    End Function

    ''' <summary>
    ''' Adds a status 100 titled Current ahead of the table's statuses; its leading space makes it
    ''' sort first by title.
    ''' </summary>
    Private Function GetStatus() As DataSet

        Dim strSQL As String = String.Empty
        Dim oDatabase As New SqlDatabase(strConnect)

        strSQL = "SELECT 100 As CallStatusID, ' Current ' As CallStatusTitle " & _
                 "UNION " & _
                 "SELECT CallStatusID, CallStatusTitle " & _
                 "FROM tbl_CallStatus " & _
                 "ORDER BY CallStatusTitle"

        Return oDatabase.ExecuteDataSet(CommandType.Text, strSQL)

    End Function

    Protected Sub CheckQueue(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs)

        Dim intSelectedQueueID As Integer = 0

        ' Only data rows carry the queue image; header, footer and separator items are skipped.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then

            Dim oImage As Image = e.Item.FindControl("imgQueueActive")

            If Not IsDBNull(e.Item.DataItem("QID")) Then

                If Not Request.QueryString.Get("queueid") Is Nothing Then
                    If IsNumeric(Request.QueryString.Get("queueid")) Then intSelectedQueueID = Convert.ToInt32(Request.QueryString.Get("queueid"))
                End If

                ' Without a numeric queueid in the query, the user's default queue from session
                ' becomes the selection. If that is also absent, no row is marked unless one has
                ' QID 0.
                If intSelectedQueueID = 0 Then
                    If Not IsNothing(Session("HD_User")) Then
                        If IsNumeric(CType(Session("HD_User"), UserDetails).UserID) Then
                            intSelectedQueueID = CType(Session("HD_User"), UserDetails).DefaultQueueID
                        End If
                    End If
                End If

                ' For example, queueid=7 marks only the row with QID 7, and queueid=-1 marks the
                ' My Cases row.
                If intSelectedQueueID = CInt(e.Item.DataItem("QID")) Then
                    oImage.ImageUrl = "~/modules/belrolorlite/images/active.png"
                End If

            End If

            oImage.Dispose()
            oImage = Nothing

        End If

    End Sub

End Class
