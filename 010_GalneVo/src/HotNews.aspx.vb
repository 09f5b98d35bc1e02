' Lists news items that are published, open to public access and whose date range covers today, in
' a grid sorted by clicking column headers. On first load only, Page_Load reads the queueid and
' orderbyid query values and passes them to Show_HotNews. Show_HotNews builds and runs the query,
' binds the grid, writes header links that carry the next sort value and stores the queue id in a
' hidden field. CheckNews has the signature of a grid item handler and styles each data row. It
' reads intRegion, which Page_Load sets before any binding happens.
Imports System.Data
Imports System.Web.UI.Page
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Web.UI.WebControls
Imports System.Configuration
Partial Public Class HotNews
Inherits System.Web.UI.Page
Dim strSQL As String = String.Empty
Dim strConnect As String = ConfigurationManager.ConnectionStrings("DSN").ConnectionString
''' <summary>
''' Set in Page_Load before Show_HotNews binds the grid, so CheckNews reads the current region for
''' every row.
''' </summary>
Dim intRegion As Integer = 0
Public oUtils1 As New AlreRen.belroLor.Library.utils1
Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
#Region " Web Form Designer Generated Code "

'This call is required by the Web Form Designer.
<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

End Sub

Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
    'CODEGEN: This method call is required by the Web Form Designer
    'Do not modify it using the code editor.
    InitializeComponent()
End Sub

#End Region

Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Dim lngQueueID As Integer = 0
    Dim intOrderByID As Integer = 0
    intRegion = oGlobalSettings.Region
    oUtils1.ConnectionString = oGlobalSettings.ConnectionString
    If Not Page.IsPostBack Then
        ' A missing or non-numeric value leaves 0. An orderbyid of 0 falls through to the default
        ' DateEntered ascending sort.
        If IsNumeric(Request.QueryString("queueid")) Then lngQueueID = Request.QueryString("queueid")
        intOrderByID = 0
        If IsNumeric(Request.QueryString("orderbyid")) Then intOrderByID = Request.QueryString("orderbyid")
        Call Show_HotNews(lngQueueID, intOrderByID)
        Page.DataBind()
    End If
End Sub

''' <summary>
''' intQueueID is only written to the hidden field. intOrderByID chooses the sort column by its
''' magnitude and the direction by its sign.
''' </summary>
Public Function Show_HotNews(ByVal intQueueID As Integer, ByVal intOrderByID As Integer) As Boolean

    Dim strYear As String = ""
    Dim strMonth As String = ""
    Dim strDay As String = ""
    Dim strToday As String = ""
    Dim intSortOrderArray(10) As Integer
    Dim i As Integer = 0
    Dim intColumn As Integer = 0

    Dim objDB As SqlDatabase
    Dim objDS As DataSet

    'Get the current date
    strYear = Year(Now()).ToString()
    strMonth = Month(Now()).ToString()
    strToday = strYear + "-" + strMonth + "-01"
    ' Today's date is passed to DateDiff in whole days, so a news item shows from its start day
    ' through its end day, both days included.
    strToday = Year(Now()) & "-" & Month(Now()) & "-" & Day(Now())

    'Get news that are to be displayed today
    strSQL = "SELECT tbl_HotNews.NewsID, tbl_HotNews.NewsTitle, tbl_HotNews.CategoryID, tbl_HotNews.NewsColour, " & _
        "tbl_HotNews.NewsStartDate, tbl_HotNews.NewsEndDate, tbl_HotNews.NewsItem, tbl_HotNews.NewsPublish, " & _
        "tbl_HotNewsCategories.CategoryTitle FROM tbl_HotNews LEFT OUTER JOIN tbl_HotNewsCategories ON " & _
        "tbl_HotNews.CategoryID = tbl_HotNewsCategories.CategoryID WHERE (DateDiff(d,NewsStartDate,'" & strToday & "') >= 0 " & _
        "And DateDiff(d,NewsEndDate,'" & strToday & "') <= 0) AND (NewsPublish = 1) AND (EnablePublicAccess = 1)"

    'Set sort order
    Select Case Math.Abs(intOrderByID)
        Case 1
            strSQL = strSQL & " ORDER BY tbl_HotNews.NewsTitle"
        Case 2
            strSQL = strSQL & " ORDER BY tbl_HotNewsCategories.CategoryTitle"
        Case 4
            strSQL = strSQL & " ORDER BY tbl_HotNews.NewsStartDate"
        Case Else
            strSQL = strSQL & " ORDER BY DateEntered"
    End Select
    ' Math.Abs above picks the column and the sign picks the direction. For example, -2 gives
    ' ORDER BY CategoryTitle DESC, while 3 and 0 both give DateEntered ASC.
    If intOrderByID < 0 Then
        strSQL = strSQL & " DESC"
    Else
        strSQL = strSQL & " ASC"
    End If

    'Bind the data to the grid
    objDB = New SqlDatabase(strConnect)
    objDS = New DataSet
    objDS = objDB.ExecuteDataSet(CommandType.Text, strSQL)
    ' Only the first table of the result is bound.
    dgHotNews.DataSource = objDS.Tables(0).DefaultView
    dgHotNews.DataBind()

    'Set up the column sort orders
    For i = 1 To 10
        ' The currently sorted column gets the negated value, so clicking it again reverses the
        ' order. With orderbyid 4, slot 4 holds -4 while slots 1 and 2 hold 1 and 2. With -4, slot
        ' 4 holds 4. Slot 0 is never set or read.
        If i = Math.Abs(intOrderByID) Then
            intColumn = intOrderByID * -1
        Else
            intColumn = i
        End If
        intSortOrderArray(i) = intColumn
    Next i

    'Set the column headers
    dgHotNews.Columns(0).HeaderText = "<a href=""javascript:cmdSort(" & intSortOrderArray(1).ToString & ");"" title=""Click to sort"">Title</a>"
    dgHotNews.Columns(1).HeaderText = "<a href=""javascript:cmdSort(" & intSortOrderArray(2).ToString & ");"" title=""Click to sort"">Category</a>"
    ' Details gets no link because the sort selection has no case for 3.
    dgHotNews.Columns(2).HeaderText = "Details"
    dgHotNews.Columns(3).HeaderText = "<a href=""javascript:cmdSort(" & intSortOrderArray(4).ToString & ");"" title=""Click to sort"">Date</a>"

    ' Keeps the queue id in the rendered form.
    hdnQueueID.Value = intQueueID.ToString()

    'Tidy up
    objDS.Dispose()
    objDS = Nothing
    objDB = Nothing

    ' Returns True whenever the method finishes; Page_Load ignores the value.
    Show_HotNews = True

End Function

''' <summary>
''' Expects the bound row to have NewsStartDate, NewsEndDate and NewsColour columns, and the item to
''' contain a Label with the id daterange.
''' </summary>
Public Sub CheckNews(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
    Dim strPanellBackColor As String
    Dim strNewsStartDate As String
    Dim strNewsEndDate As String
    Dim dtNewsStartDate As Date
    Dim dtNewsEndDate As Date
    Dim lbl As Label
    Dim objDR As DataRowView
    Dim intColour As Integer = 0
    strNewsStartDate = String.Empty
    strNewsEndDate = String.Empty
    strPanellBackColor = String.Empty


    ' Header, footer and other row types have no data row behind them, so they are left unchanged.
    If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then   'Confirm as a data row
        objDR = objArgs.Item.DataItem

        'Change the click events of the rows to include a unique id for highlighting
        objArgs.Item.Attributes("onclick") = "cmdRecordClick(this);"
        ' Both handlers receive the row element itself.
        objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this);"

        'Set date range and format dates
        lbl = CType(objArgs.Item.FindControl("daterange"), System.Web.UI.WebControls.Label)
        If Not IsDBNull(objDR("NewsStartDate")) Then
            dtNewsStartDate = CDate(objDR("NewsStartDate"))
            ' Only US and US_12 print the month first. UK, UK_12 and any other region print the
            ' day first. The 12 variants make no difference here.
            Select Case intRegion
                Case enumRegion.US
                    strNewsStartDate = Format(dtNewsStartDate, "MM/dd/yyyy")
                Case enumRegion.UK
                    strNewsStartDate = Format(dtNewsStartDate, "dd/MM/yyyy")
                Case enumRegion.US_12
                    strNewsStartDate = Format(dtNewsStartDate, "MM/dd/yyyy")
                Case enumRegion.UK_12
                    strNewsStartDate = Format(dtNewsStartDate, "dd/MM/yyyy")
                Case Else
                    strNewsStartDate = Format(dtNewsStartDate, "dd/MM/yyyy")
            End Select
        End If
        If Not IsDBNull(objDR("NewsEndDate")) Then
            dtNewsEndDate = CDate(objDR("NewsEndDate"))
            Select Case intRegion
                Case enumRegion.US
                    strNewsEndDate = Format(dtNewsEndDate, "MM/dd/yyyy")
                Case enumRegion.UK
                    strNewsEndDate = Format(dtNewsEndDate, "dd/MM/yyyy")
                Case enumRegion.US_12
                    strNewsEndDate = Format(dtNewsEndDate, "MM/dd/yyyy")
                Case enumRegion.UK_12
                    strNewsEndDate = Format(dtNewsEndDate, "dd/MM/yyyy")
                Case Else
                    strNewsEndDate = Format(dtNewsEndDate, "dd/MM/yyyy")
            End Select
        End If

        ' Equal strings, meaning the same day or both dates null, show a single value. A start
        ' date with a null end date differs from the empty end string, so the label reads "start -
        ' ".
        If strNewsStartDate <> strNewsEndDate Then
            lbl.Text = strNewsStartDate + " - " + strNewsEndDate
        Else
            lbl.Text = strNewsStartDate
        End If

        'Set colour
        strPanellBackColor = "#ffffff"
        ' NewsColour 1, 2 and 3 pick the three tints. Null or any other value leaves white. The
        ' colour is appended after any existing style, so this background-color comes later and
        ' takes effect.
        If Not IsDBNull(objDR("NewsColour")) Then
            intColour = CInt(objDR("NewsColour"))
            Select Case intColour
                Case 1
                    strPanellBackColor = "#ffc7ce"
                Case 2
                    strPanellBackColor = "#ffeb9c"
                Case 3
                    strPanellBackColor = "#c6efce"
                Case Else
                    strPanellBackColor = "#ffffff"
            End Select
        End If

        'Set row colour
        objArgs.Item.Attributes("style") = objArgs.Item.Attributes("style") & ";background-color: " & strPanellBackColor & ";"

    End If

End Sub

End Class
