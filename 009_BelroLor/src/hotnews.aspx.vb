' Shows the news items that are active today, for one queue or for every queue the signed-in user
' belongs to, in a sortable grid. Page_Load checks access and turns the queueid query value into
' the class field strQueueIDList. It turns the orderbyid query value into a sort code. It then
' calls Show_HotNews, which builds and binds the query and rewrites the sortable column headers.
' While the grid binds, CheckNews formats each row's date range by region and tints the row by its
' colour code. Page_Load must set strQueueIDList and intRegion before Show_HotNews runs, because
' both are read during binding.
Imports BelroLor.AppConfiguration
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Web.UI.WebControls

Public Class HotNews
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shared SQL text written by GetUserQueues; Show_HotNews builds its query in a local variable
    ''' of the same name instead.
    ''' </summary>
    Dim strSQL As String = String.Empty

    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Date display region, copied from the global settings in Page_Load; CheckNews treats 1 as
    ''' month-first and every other value as day-first.
    ''' </summary>
    Dim intRegion As Integer = 0

    ''' <summary>
    ''' User ID returned by the security check, used to look up the queues whose news this user may
    ''' see.
    ''' </summary>
    Dim intHDUserID As Integer = 0

    ''' <summary>
    ''' Comma-separated queue IDs placed as they are inside the IN (...) filter of Show_HotNews, so
    ''' Page_Load substitutes 0 rather than leave it empty.
    ''' </summary>
    Dim strQueueIDList As String = ""

    Public oUtils1 As New AlreRen.belroLor.Library.utils1

    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.  
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        intRegion = oGlobalSettings.Region

        oUtils1.ConnectionString = oGlobalSettings.ConnectionString

        ' Users who fail the check are sent to DenyUser; Response.Redirect ends the response, so
        ' the rest of Page_Load does not run for them.
        Dim objSecurity As New SecurityCheck
        objSecurity.ConnectionString = strConnect
        If objSecurity.RunCheck = True Then

            'get hduserid for this user- to be used for filtering
            intHDUserID = objSecurity.UserID

        Else

            objSecurity = Nothing
            DenyUser()

        End If

        objSecurity = Nothing


        '*** start of code application specific - page load routine

        Dim intQueueID, intOrderByID As Integer

        intQueueID = 0
        intOrderByID = 0

        ' On postbacks none of the loading below runs, so the queue list and the query are not
        ' rebuilt.
        If Not Page.IsPostBack Then

            ' A missing or non-numeric queueid leaves intQueueID at 0, which means all of the
            ' user's queues.
            If IsNumeric(Request.QueryString("queueid")) Then

                intQueueID = CInt(Request.QueryString("queueid"))

            End If


            If intQueueID <= 0 Then

                strQueueIDList = GetUserQueues(intHDUserID)
                ' An empty list would give IN (), which SQL Server rejects, so 0 keeps the query
                ' runnable.
                If strQueueIDList = "" Then

                    strQueueIDList = "0"

                End If

            Else

                strQueueIDList = intQueueID.ToString()

            End If

            intOrderByID = 0

            ' The sign of orderbyid picks the direction: negative sorts descending, zero or
            ' positive ascending.
            If IsNumeric(Request.QueryString("orderbyid")) Then

                intOrderByID = CInt(Request.QueryString("orderbyid"))

            End If

            ' Show_HotNews reads strQueueIDList, which is why the list is settled first.
            Call Show_HotNews(intQueueID, intOrderByID)

            Page.DataBind()

        End If

    End Sub

    ''' <summary>
    ''' Returns the user's queue IDs with QueueStatus 1 as one comma-separated string ordered by
    ''' queue name, or an empty string when no row or a null list comes back. The inner FOR XML
    ''' PATH('') query puts a comma before each ID, e.g. queues 3 and 7 give ',3,7'. SUBSTRING from
    ''' position 2 drops the first comma to give '3,7' and caps the result at 1000 characters.
    ''' </summary>
    Public Function GetUserQueues(ByVal intHDUserID As Integer) As String

        Dim objDB As Database
        Dim objUserReader As SqlDataReader
        Dim strQueueIDList As String = ""


        objDB = New SqlDatabase(strConnect)


        '*** build SQL ***

        strSQL = "SELECT DISTINCT tbl_QueueUsers.UserID, " &
                 "SUBSTRING((SELECT "","" + CAST(tbl_QueueUsers.QueueID As varchar) AS [text()] " &
                 "FROM tbl_QueueUsers INNER JOIN tbl_Queues ON tbl_QueueUsers.QueueID = tbl_Queues.QueueID " &
                 "WHERE UserID = " & intHDUserID.ToString() & " AND QueueStatus = 1 ORDER BY QueueName FOR XML PATH ('')), 2, 1000) QueueList " &
                 "FROM tbl_QueueUsers WHERE tbl_QueueUsers.UserID = " & intHDUserID.ToString()


        objUserReader = objDB.ExecuteReader(CommandType.Text, strSQL)

        ' The outer DISTINCT over UserID collapses the user's rows into one, so reading a single
        ' row is enough.
        If objUserReader.Read Then

            If Not IsDBNull(objUserReader("QueueList")) Then

                strQueueIDList = CStr(objUserReader("QueueList"))

            End If

        End If

        objUserReader.Close()
        objUserReader = Nothing

        Return strQueueIDList

    End Function


    ''' <summary>
    ''' Loads published news items whose start-to-end span covers today and that are published to a
    ''' queue in strQueueIDList, and binds them to dgHotNews. It then rewrites the header links so
    ''' the sorted column toggles direction. It returns True in every case; intQueueID is only
    ''' handed back to the page through hdnQueueID.
    ''' </summary>
    Public Function Show_HotNews(ByVal intQueueID As Integer, ByVal intOrderByID As Integer) As Boolean

        Dim strSQL As String = String.Empty
        Dim strStartDate As String = String.Empty
        Dim strEndDate As String = String.Empty
        Dim strCurrentDate As String = String.Empty

        Dim intColumns(10) As Integer
        Dim intCurrent As Integer
        Dim intNewOrder As Integer

        strCurrentDate = Year(Now()).ToString & "-" & Month(Now()).ToString & "-01"

        ' Today as year-month-day with unpadded parts, inserted as a literal into the date filter.
        strStartDate = Year(Now()) & "-" & Month(Now()) & "-" & Day(Now())

        Dim objDB As New SqlDatabase(strConnect)

        ' DateDiff(d, NewsStartDate, today) >= 0 keeps items starting today or earlier, and
        ' DateDiff(d, NewsEndDate, today) <= 0 keeps items ending today or later. A null date
        ' makes the comparison unknown, so such rows are dropped. DISTINCT stops an item published
        ' to several listed queues from appearing twice.
        strSQL = "SELECT DISTINCT tbl_HotNews.NewsID, tbl_HotNews.NewsTitle, tbl_HotNews.CategoryID, " &
                  "tbl_HotNews.NewsColour, tbl_HotNews.NewsStartDate, tbl_HotNews.NewsEndDate, " &
                  "CAST(tbl_HotNews.NewsItem As nvarchar(MAX)) As NewsItem, tbl_HotNews.NewsPublish, tbl_HotNewsCategories.CategoryTitle " &
                  "FROM tbl_HotNews " &
                  "LEFT OUTER JOIN tbl_HotNewsCategories ON tbl_HotNews.CategoryID = tbl_HotNewsCategories.CategoryID " &
                  "INNER JOIN tbl_HotNewsQueuePublishing ON tbl_HotNewsQueuePublishing.NewsID = tbl_HotNews.NewsID " &
                  "WHERE (DateDiff(d,NewsStartDate,'" & strStartDate & "') >= 0 And DateDiff(d,NewsEndDate,'" & strStartDate & "') <= 0) " &
                  "AND (tbl_HotNewsQueuePublishing.QueueID IN (" & strQueueIDList.ToString() & ")) AND (tbl_HotNews.NewsPublish = 1)"


        ' Codes match the cmdSort values in the headers: 1 title, 2 category, 4 start date; 0, 3
        ' and any other value also fall back to start date.
        Select Case Math.Abs(intOrderByID)

            Case 1
                strSQL &= " ORDER BY tbl_HotNews.NewsTitle"

            Case 2
                strSQL &= " ORDER BY tbl_HotNewsCategories.CategoryTitle"

            Case 4

                strSQL &= " ORDER BY tbl_HotNews.NewsStartDate"

            Case Else
                strSQL &= " ORDER BY tbl_HotNews.NewsStartDate"

        End Select


        If intOrderByID < 0 Then

            strSQL &= " DESC"

        Else

            strSQL &= " ASC"

        End If


        Dim ds As New DataSet

        ds = objDB.ExecuteDataSet(CommandType.Text, strSQL)

        dgHotNews.DataSource = ds.Tables(0).DefaultView
        dgHotNews.DataBind()

        ' Builds the value each header sends back: intColumns(n) is n, except for the column
        ' currently sorted, which gets the negated current code. E.g. orderbyid 2 gives Category
        ' -2, so the next click sorts descending, and clicking again with -2 gives 2 back.
        intCurrent = 1

        Do While intCurrent <= 10


            If intCurrent = Math.Abs(intOrderByID) Then

                intNewOrder = intOrderByID * -1

            Else

                intNewOrder = intCurrent

            End If

            intColumns(intCurrent) = intNewOrder

            intCurrent = intCurrent + 1

        Loop


        dgHotNews.Columns(0).HeaderText = "<a href=""javascript:cmdSort(" & intColumns(1).ToString & ");"" title=""Click to sort"">Title</a>"
        dgHotNews.Columns(1).HeaderText = "<a href=""javascript:cmdSort(" & intColumns(2).ToString & ");"" title=""Click to sort"">Category</a>"

        dgHotNews.Columns(2).HeaderText = "Details"

        ' The date column is the fourth grid column but carries sort code 4, matching Case 4
        ' above.
        dgHotNews.Columns(3).HeaderText = "<a href=""javascript:cmdSort(" & intColumns(4).ToString & ");"" title=""Click to sort"">Date</a>"

        ds.Dispose()
        ds = Nothing
        objDB = Nothing

        ' 0 here means the list of all the user's queues was used.
        hdnQueueID.Value = intQueueID.ToString

        Return (True)

    End Function

    ''' <summary>
    ''' Runs for each grid item during binding, with the signature of a DataGrid ItemDataBound
    ''' handler; only Item and AlternatingItem rows are changed, so header and footer rows pass
    ''' through. It relies on intRegion having been set in Page_Load before DataBind.
    ''' </summary>
    Public Sub CheckNews(ByVal objSender As System.Object, ByVal objArgs As DataGridItemEventArgs)

        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            Dim objRowView As DataRowView
            objRowView = objArgs.Item.DataItem

            Dim intNewsID As Integer

            '******************* start of code added 07/06/2006

            Dim dateStart As Date
            Dim strTempStartDate As String = String.Empty

            Dim dateEnd As Date
            Dim strTempEndDate As String = String.Empty

            Dim intColour As Integer = 0
            Dim strColourHex As String = String.Empty
            Dim lblDateRange As Label


            ' The client handlers receive the row element itself.
            objArgs.Item.Attributes("onclick") = "CmdRecordClick(this);"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this);"


            lblDateRange = objArgs.Item.FindControl("daterange")

            '*********************
            'set the start and end dates
            If Not IsDBNull(objRowView("NewsStartDate")) Then

                'date is a date value - conver it to the format requested

                dateStart = CDate(objRowView("NewsStartDate"))

                ' Region 1 renders month-first; every other region, including 0, renders
                ' day-first.
                Select Case intRegion

                    Case 1
                        strTempStartDate = Format(dateStart, "MM/dd/yyyy")
                    Case 2
                        strTempStartDate = Format(dateStart, "dd/MM/yyyy")
                    Case Else
                        strTempStartDate = Format(dateStart, "dd/MM/yyyy")

                End Select

            End If


            If Not IsDBNull(objRowView("NewsEndDate")) Then

                'date is a date value - conver it to the format requested

                dateEnd = CDate(objRowView("NewsEndDate"))

                Select Case intRegion

                    Case 1

                        strTempEndDate = Format(dateEnd, "MM/dd/yyyy")

                    Case 2

                        strTempEndDate = Format(dateEnd, "dd/MM/yyyy")

                    Case Else

                        strTempEndDate = Format(dateEnd, "dd/MM/yyyy")

                End Select

            End If


            ' A one-day item shows a single date. A null end date gives the start followed by ' -
            ' ', and when both are null the label is empty.
            If strTempStartDate <> strTempEndDate Then

                lblDateRange.Text = strTempStartDate & " - " & strTempEndDate

            Else

                lblDateRange.Text = strTempStartDate

            End If


            '**********************
            'code to set the item colour advanced

            strColourHex = "#ffffff"

            'set a default colour

            If Not IsDBNull(objRowView("NewsColour")) Then

                intColour = CInt(objRowView("NewsColour"))

                ' Codes 1 to 3 pick light tints; any other code, like a null, leaves the row
                ' white.
                Select Case intColour

                    Case 1 'RED

                        strColourHex = "#ffc7ce"

                    Case 2 'YELLOW

                        strColourHex = "#ffeb9c"

                    Case 3 'GREEN

                        strColourHex = "#c6efce"

                    Case Else

                        strColourHex = "#ffffff"

                End Select

            End If


            ' Appended after any existing style so earlier row styling is kept, with this later
            ' background-color taking effect.
            objArgs.Item.Attributes("style") = objArgs.Item.Attributes("style") & ";background-color: " & strColourHex & ";"

            '**************************


            '******************* end of code added 07/06/2006



        End If

        '******************* end of code added 07/06/2006

    End Sub

    ''' <summary>
    ''' Sends users who fail the security check to denied.aspx.
    ''' </summary>
    Public Sub DenyUser()

        'redirect to access denied page
        Response.Redirect("denied.aspx")

    End Sub


End Class
