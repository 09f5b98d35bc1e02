' Shows one hot news item in an edit form and saves it back, with both steps gated by role and
' queue. On first load, Page_Load checks access and loads the item named by the newsid query
' value. It then fills the text boxes, check boxes and the date, category, colour and queue lists
' through the Set_ functions. On postback it repeats the access checks against the posted queue
' and the stored item, copies the form into a HotNewsDetails object and saves it, then writes the
' returned ID to the hidden txtNewsID field. After that it logs optional Twitter and Facebook
' entries, rebuilds the item's queue publishing rows and closes the window. The save must finish
' before the social logging and the queue rewrite, because both read the ID from txtNewsID.
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library
Partial Public Class manage_news
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shared by Set_Category, Set_AvailableQueues, Set_CurrentQueues and Set_Queues; the other
    ''' database methods declare their own local strSQL instead of touching this one.
    ''' </summary>
    Dim strSQL As String ' For holding an SQL Statement'
    ''' <summary>
    ''' Read from application configuration for each page instance and used by every direct
    ''' SqlDatabase call and by dateFormatTools, whereas the business objects receive
    ''' oGlobalSettings.ConnectionString in Page_Load.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString ' For holding Database Connection String'
    Dim intSiteID As Integer = 0 ' For holding the current Site ID'
    ''' <summary>
    ''' Taken from global settings in Page_Load and handed to oDateFormat before any date is
    ''' displayed.
    ''' </summary>
    Dim intRegionID As Integer = 0
    ''' <summary>
    ''' Holds the item being edited: filled by GetHotNewsItem on first load, or from posted form
    ''' values just before SetHotNewsItem on postback. When no item loads, its properties keep their
    ''' defaults, and the form then behaves as for a new item.
    ''' </summary>
    Dim oHotNewsDetails As New HotNewsDetails
    ''' <summary>
    ''' Created in Page_Load, so every date display that uses it must come after that point.
    ''' </summary>
    Dim oDateFormat As dateFormatTools
    ''' <summary>
    ''' Filled from Session HD_GEOLOCATION on postback only, before TweetHotnews and FacebookHotNews
    ''' pass it to the audit log; it stays empty if the session holds nothing.
    ''' </summary>
    Dim strGeoLocation As String = String.Empty
    Public oGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' Its RunCheck, IsAdministrator and UserID results drive both the access checks and the user
    ''' recorded in audit log entries.
    ''' </summary>
    Dim oSecurityCheck As New SecurityCheck
    Dim oSecurityProfile As New SecurityProfile

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Access is settled first. Administrators may edit any item; anyone else needs a numeric
    ''' queueid query value and a security profile for that queue with ManageHotNews set. Example: a
    ''' non-admin with queueid=4 and a managing profile gets intQueue 4 and blnCanManage True;
    ''' without queueid, intQueue stays 0 and both flags stay False.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        intRegionID = oGlobalSettings.Region
        intSiteID = oGlobalSettings.SiteID

        ' Each business object gets its connection string before any of its checks or loads run.
        oHotNewsDetails.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityProfile.ConnectionString = oGlobalSettings.ConnectionString


        Dim intQueue As Integer
        Dim blnAdmin As Boolean
        Dim blnCanManage As Boolean

        If oSecurityCheck.RunCheck() Then
            If oSecurityCheck.IsAdministrator() Then
                blnAdmin = True
            Else
                If IsNumeric(Request.QueryString("queueid")) Then
                    intQueue = CInt(Request.QueryString("queueid"))
                    If oSecurityProfile.Get_UserSecurityProfile(oSecurityCheck.UserID, intQueue) Then
                        If oSecurityProfile.ManageHotNews Then
                            blnCanManage = True
                        End If
                    End If
                End If
            End If
        Else
            ' Redirect with a single argument ends the response, so a request that fails RunCheck
            ' goes no further.
            Response.Redirect("../../denied.aspx")
        End If

        oDateFormat = New dateFormatTools(strConnect)

        Dim intNewsID As Integer = 0

        LiteralTitle.Text = "Manage News Item"
        ' Binds page-level expressions now; the lists filled later call DataBind on themselves.
        Me.Page.DataBind()

        oDateFormat.Region = intRegionID
        ' First request shows the stored item; the Else branch handles the submitted form.
        If Not Page.IsPostBack Then

            If IsNumeric(Request.QueryString("newsid")) Then
                intNewsID = CInt(Request.QueryString("newsid"))
                oHotNewsDetails.NewsID = intNewsID
                ' An unknown newsid falls back to 0, so the form opens as a blank new item instead
                ' of failing.
                If Not oHotNewsDetails.GetHotNewsItem Then
                    intNewsID = 0
                Else
                    ' A non-admin may only open an item stored in the queue their queueid names; a
                    ' mismatch ends at denied.aspx.
                    If Not blnAdmin Then
                        If Not (oHotNewsDetails.QueueID = intQueue) Then
                            Response.Redirect("../../denied.aspx")
                        End If
                    End If
                End If
            End If

            Dim intYear As Integer
            Dim intMonth As Integer
            Dim intDay As Integer

            ' With no stored start date (new or unknown item), today is preselected; Set_Date mode
            ' 1 fills the start-date day, month and year lists.
            If oHotNewsDetails.NewsStartDate = Nothing Then
                intYear = DateAndTime.Year(Now)
                intMonth = DateAndTime.Month(Now)
                intDay = DateAndTime.Day(Now)
            Else
                intYear = DateAndTime.Year(oHotNewsDetails.NewsStartDate)
                intMonth = DateAndTime.Month(oHotNewsDetails.NewsStartDate)
                intDay = DateAndTime.Day(oHotNewsDetails.NewsStartDate)
            End If

            Set_Date(1, intDay, intMonth, intYear)

            ' Same fallback for the end date, which mode 2 writes into the second set of date
            ' lists.
            If oHotNewsDetails.NewsEndDate = Nothing Then
                intYear = DateAndTime.Year(Now)
                intMonth = DateAndTime.Month(Now)
                intDay = DateAndTime.Day(Now)
            Else
                intYear = DateAndTime.Year(oHotNewsDetails.NewsEndDate)
                intMonth = DateAndTime.Month(oHotNewsDetails.NewsEndDate)
                intDay = DateAndTime.Day(oHotNewsDetails.NewsEndDate)
            End If

            Set_Date(2, intDay, intMonth, intYear)

            txtTitle.Text = oHotNewsDetails.NewsTitle
            ' Entered and last-edit times are display only and disabled below; a new item shows
            ' the current time in both.
            If oHotNewsDetails.DateEntered = Nothing Then
                txtDateEntered.Text = oDateFormat.DisplayShortFormat(Now(), True)
            Else
                txtDateEntered.Text = oDateFormat.DisplayShortFormat(oHotNewsDetails.DateEntered, True)
            End If

            If oHotNewsDetails.LastEdit = Nothing Then
                txtLastUpdated.Text = oDateFormat.DisplayShortFormat(Now(), True)
            Else
                txtLastUpdated.Text = oDateFormat.DisplayShortFormat(oHotNewsDetails.LastEdit, True)
            End If

            txtDateEntered.Enabled = False
            txtLastUpdated.Enabled = False

            If oHotNewsDetails.EnablePublicAccess Then
                cboxEnablePublicAccess.Checked = True
            Else
                cboxEnablePublicAccess.Checked = False
            End If

            If oHotNewsDetails.NewsPublish Then
                cboxPublish.Checked = True
            Else
                cboxPublish.Checked = False
            End If

            txtNewsItem.Text = oHotNewsDetails.NewsItem

            ' A non-admin creating a new item gets their own queue preselected; in every other
            ' case the item's stored queue is used, and a value of 0 leaves the placeholder
            ' selected.
            If Not blnAdmin And intNewsID = 0 Then
                Set_Queues(intQueue)
            Else
                Set_Queues(oHotNewsDetails.QueueID)
            End If

            ' Non-admins cannot change the queue here, and the postback check refuses any queue
            ' other than theirs as well.
            If Not blnAdmin Then
                lstQueue.Disabled = True
            End If

            Set_Category(oHotNewsDetails.CategoryID)
            Set_NewsColour(oHotNewsDetails.NewsColour)
            ' The hidden field carries the item ID through the postback; 0 means the item is new.
            txtNewsID.Value = intNewsID.ToString
            ' The available list shows every queue, and the current list shows those this item
            ' already publishes to; on postback the chosen set is read from hdnMemlist.
            Set_AvailableQueues()
            Set_CurrentQueues(intNewsID)

            ltQueueText.Text = oGlobalSettings.SysLabels("SysLabel8")

        Else
            If Not IsNothing(Session("HD_GEOLOCATION")) Then
                strGeoLocation = Session("HD_GEOLOCATION")
            End If


            ' Without admin or manage rights the submission is ignored, but the window is still
            ' closed below.
            If blnAdmin Or blnCanManage Then
                If IsNumeric(txtNewsID.Value) Then
                    If Not blnAdmin Then
                        ' Re-checked on every save: a non-admin must post the same queue as their
                        ' queueid, and for an existing item the stored copy must also sit in that
                        ' queue. A posted ID or queue value outside the user's queue therefore
                        ' ends at denied.aspx.
                        If Not IsNumeric(lstQueue.Value) OrElse CInt(lstQueue.Value) <> intQueue Then
                            Response.Redirect("../../denied.aspx")
                        End If
                        If CInt(txtNewsID.Value) <> 0 Then
                            ' A separate object is used so the stored queue can be compared before
                            ' oHotNewsDetails is overwritten with posted values.
                            Dim oStoredNews As New HotNewsDetails
                            oStoredNews.ConnectionString = oGlobalSettings.ConnectionString
                            oStoredNews.NewsID = CInt(txtNewsID.Value)
                            If Not oStoredNews.GetHotNewsItem OrElse oStoredNews.QueueID <> intQueue Then
                                Response.Redirect("../../denied.aspx")
                            End If
                        End If
                    End If
                    oHotNewsDetails.NewsID = CInt(txtNewsID.Value)
                    oHotNewsDetails.NewsTitle = txtTitle.Text
                    ' CInt throws if a posted list value is not numeric; the placeholders post -1
                    ' for the queue and 0 for category and colour.
                    oHotNewsDetails.QueueID = CInt(lstQueue.Value)
                    oHotNewsDetails.CategoryID = CInt(lstCategory.Value)
                    oHotNewsDetails.NewsColour = CInt(lstNewsColour.Value)
                    oHotNewsDetails.NewsItem = txtNewsItem.Text

                    If cboxEnablePublicAccess.Checked Then
                        oHotNewsDetails.EnablePublicAccess = True
                    Else
                        oHotNewsDetails.EnablePublicAccess = False
                    End If

                    If cboxPublish.Checked Then
                        oHotNewsDetails.NewsPublish = True
                    Else
                        oHotNewsDetails.NewsPublish = False
                    End If

                    ' Dates are applied only if the posted text parses; otherwise the properties
                    ' keep whatever the new object holds.
                    If IsDate(startDate.Value) Then
                        oHotNewsDetails.NewsStartDate = CDate(startDate.Value)
                    End If

                    If IsDate(endDate.Value) Then
                        oHotNewsDetails.NewsEndDate = CDate(endDate.Value)
                    End If

                    ' SetHotNewsItem returns the item's ID, which is written back to txtNewsID
                    ' before the social logging queries read it from there. In any other order a
                    ' new item would be queried with ID 0.
                    intNewsID = oHotNewsDetails.SetHotNewsItem
                    txtNewsID.Value = intNewsID.ToString

                    TweetHotnews(oHotNewsDetails.CategoryID)
                    FacebookHotNews(oHotNewsDetails.CategoryID)

                    ' Publishing rows are replaced, not merged: every row for the item is deleted,
                    ' then one row per ID in hdnMemlist is inserted. Example: "4,7" yields rows
                    ' (ID,4) and (ID,7); an empty field leaves the item with no publishing queues.
                    Delete_NewsQueues(intNewsID)

                    If hdnMemlist.Value <> "" Then
                        Dim MemList As Array = Split(hdnMemlist.Value, ",")
                        Assign_NewsQueues(intNewsID, MemList)
                    End If
                End If
            End If

            ' Every postback ends by closing the window, whether or not anything was saved.
            Dim oClientUtils As New ClientUtils
            oClientUtils.CloseThisWindow(Me)
        End If
    End Sub
    ''' <summary>
    ''' Runs only when the Tweet box is ticked. It reads the item's category row joined to the saved
    ''' news row and uses the category's Twitter columns as from, to, cc and bcc. Subject and body
    ''' are picked by numeric selectors, then one audit log entry is written with action code -51.
    ''' Nothing is logged when the join returns no row, for example when the category ID does not
    ''' match the item's.
    ''' </summary>
    Sub TweetHotnews(CategoryID As Integer)
        If cboxTweet.Checked Then

            Dim strSQL As String = String.Empty
            Dim oSqlDatabase As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
            Dim objDataReader As SqlDataReader
            ' The news ID is read from txtNewsID, so this must run after Page_Load has stored the
            ' saved ID there.
            strSQL = "SELECT tbl_HotNewsCategories.*, tbl_HotNews.NewsTitle, tbl_HotNews.NewsItem As NewsBody FROM tbl_HotNewsCategories INNER JOIN tbl_HotNews ON tbl_HotNews.CategoryID = tbl_HotNewsCategories.CategoryID WHERE tbl_HotNewsCategories.CategoryID = " & CategoryID.ToString & " AND tbl_HotNews.NewsID = " & CInt(txtNewsID.Value)

            objDataReader = oSqlDatabase.ExecuteReader(CommandType.Text, strSQL)

            Dim alertFrom As String = ""
            Dim alertTo As String = ""
            Dim alertCc As String = ""
            Dim alertBcc As String = ""
            Dim alertBody As String = ""
            Dim alertSubject As String = ""
            Dim strTitle As String = ""
            Dim strNewsBody As String = ""
            If objDataReader.Read Then

                If Not IsDBNull(objDataReader("NewsTitle")) Then
                    strTitle = CStr(objDataReader("NewsTitle"))
                End If
                If Not IsDBNull(objDataReader("NewsBody")) Then
                    strNewsBody = CStr(objDataReader("NewsBody"))
                End If

                If Not IsDBNull(objDataReader("TwitterFrom")) Then
                    alertFrom = CStr(objDataReader("TwitterFrom"))
                End If
                If Not IsDBNull(objDataReader("TwitterTo")) Then
                    alertTo = CStr(objDataReader("TwitterTo"))
                End If
                If Not IsDBNull(objDataReader("TwitterCc")) Then
                    alertCc = CStr(objDataReader("TwitterCc"))
                End If
                If Not IsDBNull(objDataReader("TwitterBcc")) Then
                    alertBcc = CStr(objDataReader("TwitterBcc"))
                End If
                If Not IsDBNull(objDataReader("TwitterBody")) Then
                    ' Body selector: 0 gives an empty body and 1 the news text.
                    Select Case CInt(objDataReader("TwitterBody"))
                        Case 0
                            alertBody = ""
                        Case 1
                            alertBody = strNewsBody
                        Case 2
                    End Select
                End If
                If Not IsDBNull(objDataReader("TwitterSubject")) Then
                    ' Subject selector: 0 gives an empty subject, 1 the news title and 2 the news
                    ' text; any other value leaves the subject empty.
                    Select Case CInt(objDataReader("TwitterSubject"))
                        Case 0
                            alertSubject = ""
                        Case 1
                            alertSubject = strTitle
                        Case 2
                            alertSubject = strNewsBody
                    End Select
                End If
                Dim oActionDetails As New AlreRen.belroLor.Library.ActionDetails
                oActionDetails.ConnectionString = strConnect
                ' Sends site, user, geolocation and the gathered fields, with the current time
                ' formatted as text on a 24-hour clock.
                oActionDetails.Update_AuditLog(0, 0, oGlobalSettings.SiteID, -51, oSecurityCheck.UserID, "Hot News Tweet", alertFrom, alertTo, alertCc, alertBcc, alertSubject, alertBody, Format(Now, "yyyy-MM-dd HH:mm:ss"), 0, 0, 1, 0, strGeoLocation)
            End If
            ' Closed whether or not a row was read.
            objDataReader.Close()
            objDataReader = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Same flow as TweetHotnews, for the Facebook box: it reads the category's Facebook columns
    ''' and logs with action code -53 and its own action text.
    ''' </summary>
    Sub FacebookHotNews(CategoryID As Integer)
        If cboxFacebook.Checked Then

            Dim strSQL As String = String.Empty
            Dim oSqlDatabase As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
            Dim objDataReader As SqlDataReader
            strSQL = "SELECT tbl_HotNewsCategories.*, tbl_HotNews.NewsTitle, tbl_HotNews.NewsItem As NewsBody FROM tbl_HotNewsCategories INNER JOIN tbl_HotNews ON tbl_HotNews.CategoryID = tbl_HotNewsCategories.CategoryID WHERE tbl_HotNewsCategories.CategoryID = " & CategoryID.ToString & " AND tbl_HotNews.NewsID = " & CInt(txtNewsID.Value)

            objDataReader = oSqlDatabase.ExecuteReader(CommandType.Text, strSQL)

            Dim alertFrom As String = ""
            Dim alertTo As String = ""
            Dim alertCc As String = ""
            Dim alertBcc As String = ""
            Dim alertBody As String = ""
            Dim alertSubject As String = ""
            Dim strTitle As String = ""
            Dim strNewsBody As String = ""
            If objDataReader.Read Then

                If Not IsDBNull(objDataReader("NewsTitle")) Then
                    strTitle = CStr(objDataReader("NewsTitle"))
                End If
                If Not IsDBNull(objDataReader("NewsBody")) Then
                    strNewsBody = CStr(objDataReader("NewsBody"))
                End If

                If Not IsDBNull(objDataReader("FacebookFrom")) Then
                    alertFrom = CStr(objDataReader("FacebookFrom"))
                End If
                If Not IsDBNull(objDataReader("FacebookTo")) Then
                    alertTo = CStr(objDataReader("FacebookTo"))
                End If
                If Not IsDBNull(objDataReader("FacebookCc")) Then
                    alertCc = CStr(objDataReader("FacebookCc"))
                End If
                If Not IsDBNull(objDataReader("FacebookBcc")) Then
                    alertBcc = CStr(objDataReader("FacebookBcc"))
                End If
                If Not IsDBNull(objDataReader("FacebookBody")) Then
                    Select Case CInt(objDataReader("FacebookBody"))
                        Case 0
                            alertBody = ""
                        Case 1
                            alertBody = strNewsBody
                        Case 2
                    End Select
                End If
                If Not IsDBNull(objDataReader("FacebookSubject")) Then
                    ' Selectors behave as in TweetHotnews: subject 1 is the title and 2 is the
                    ' news text.
                    Select Case CInt(objDataReader("FacebookSubject"))
                        Case 0
                            alertSubject = ""
                        Case 1
                            alertSubject = strTitle
                        Case 2
                            alertSubject = strNewsBody
                    End Select
                End If
                Dim oActionDetails As New AlreRen.belroLor.Library.ActionDetails
                oActionDetails.ConnectionString = strConnect
                oActionDetails.Update_AuditLog(0, 0, oGlobalSettings.SiteID, -53, oSecurityCheck.UserID, "Hot News Facebook Update", alertFrom, alertTo, alertCc, alertBcc, alertSubject, alertBody, Format(Now, "yyyy-MM-dd HH:mm:ss"), 0, 0, 1, 0, strGeoLocation)
            End If
            objDataReader.Close()
            objDataReader = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Fills the category list from every category, sorted by title, with a placeholder of value 0
    ''' on top, then selects intListValue if it is present. A value of 0 or an unknown ID leaves the
    ''' selection unchanged. Returns True in every case.
    ''' </summary>
    Function Set_Category(intListValue As Integer) As Boolean
        Dim intIndex As Integer = 0
        Dim oSqlDatabase As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim objDataSet As New DataSet

        strSQL = "SELECT CategoryID, CategoryTitle From tbl_HotNewsCategories ORDER BY CategoryTitle"

        objDataSet = oSqlDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        lstCategory.DataSource = objDataSet.Tables(0).DefaultView
        lstCategory.DataValueField = "CategoryID"
        lstCategory.DataTextField = "CategoryTitle"
        lstCategory.DataBind()

        ' Inserted after DataBind, because binding replaces the items the list held before.
        lstCategory.Items.Insert(0, New System.Web.UI.WebControls.ListItem("{ Select Below }", "0"))

        If intListValue <> 0 Then
            intIndex = lstCategory.Items.IndexOf(lstCategory.Items.FindByValue(intListValue.ToString))
            If intIndex <> -1 Then
                lstCategory.SelectedIndex = intIndex
            End If
        End If

        objDataSet.Dispose()
        objDataSet = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Each Insert at index 0 pushes earlier items down, so the final order is placeholder (0), Red
    ''' (1), Orange (2), Green (3). Items are added to whatever the list already holds.
    ''' </summary>
    Function Set_NewsColour(intListValue As Integer) As Boolean
        Dim intIndex As Integer = 0

        lstNewsColour.Items.Insert(0, New System.Web.UI.WebControls.ListItem("Green", "3"))
        lstNewsColour.Items.Insert(0, New System.Web.UI.WebControls.ListItem("Orange", "2"))
        lstNewsColour.Items.Insert(0, New System.Web.UI.WebControls.ListItem("Red", "1"))
        lstNewsColour.Items.Insert(0, New System.Web.UI.WebControls.ListItem("{ Select Below }", "0"))

        If intListValue <> 0 Then
            intIndex = lstNewsColour.Items.IndexOf(lstNewsColour.Items.FindByValue(intListValue.ToString))
            If intIndex <> -1 Then
                lstNewsColour.SelectedIndex = intIndex
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Mode 1 fills the start-date lists field2 (day), field3 (month) and field4 (year); mode 2
    ''' fills field5, field6 and field7 for the end date; any other mode adds nothing. Values are
    ''' zero-padded to match list values, so day 5 becomes "05".
    ''' </summary>
    Function Set_Date(intMode As Integer, intTheDay As Integer, intTheMonth As Integer, intTheYear As Integer) As Boolean

        Dim intIndex As Integer = 0
        Dim varDate As String = String.Empty

        Dim intLookupMonthLength As Integer = 0
        ' Indexes 1 to 12 hold month lengths and index 0 is unused; a month outside 1 to 12 makes
        ' the lookup throw.
        Dim intaryMonthLength(12) As Integer

        Dim strDay As String = String.Empty
        Dim strMonth As String = String.Empty
        Dim strYear As String = String.Empty

        strDay = intTheDay.ToString("00")
        strMonth = intTheMonth.ToString("00")
        strYear = intTheYear.ToString

        intaryMonthLength(1) = 31
        intaryMonthLength(2) = 28
        intaryMonthLength(3) = 31
        intaryMonthLength(4) = 30
        intaryMonthLength(5) = 31
        intaryMonthLength(6) = 30
        intaryMonthLength(7) = 31
        intaryMonthLength(8) = 31
        intaryMonthLength(9) = 30
        intaryMonthLength(10) = 31
        intaryMonthLength(11) = 30
        intaryMonthLength(12) = 31

        Select Case intMode
            Case 1
                If intTheMonth <> 2 Then
                    intLookupMonthLength = intaryMonthLength(intTheMonth)
                Else
                    ' February gets 29 days when the year divides evenly by 4: 2024/4 = 506 equals
                    ' Int(506), giving 29, while 2023/4 = 505.75 gives 28.
                    If (intTheYear / 4) = Int(intTheYear / 4) Then
                        intLookupMonthLength = 29
                    Else
                        intLookupMonthLength = 28
                    End If
                End If

                ' The number of days offered follows the month being preselected, not the month
                ' later chosen in the form.
                For intIndex = 1 To intLookupMonthLength
                    varDate = intIndex.ToString("00")

                    field2.Items.Add(New System.Web.UI.WebControls.ListItem(varDate, varDate))
                Next

                field2.DataBind()

                intIndex = field2.Items.IndexOf(field2.Items.FindByValue(strDay))

                If intIndex <> -1 Then
                    field2.SelectedIndex = intIndex
                End If

                ' ***********************************************************************
                ' Create the Months
                ' ***********************************************************************
                For intIndex = 1 To 12
                    varDate = intIndex.ToString("00")

                    field3.Items.Add(New System.Web.UI.WebControls.ListItem(varDate, varDate))
                Next

                field3.DataBind()

                intIndex = field3.Items.IndexOf(field3.Items.FindByValue(strMonth))

                If intIndex <> -1 Then
                    field3.SelectedIndex = intIndex
                End If

                ' ***********************************************************************
                ' Create the Years
                ' ***********************************************************************
                For intIndex = 2000 To 2040
                    varDate = intIndex.ToString

                    field4.Items.Add(New System.Web.UI.WebControls.ListItem(varDate, varDate))
                Next

                field4.DataBind()

                intIndex = field4.Items.IndexOf(field4.Items.FindByValue(strYear))

                If intIndex <> -1 Then
                    field4.SelectedIndex = intIndex
                End If

            ' Mode 2 repeats the same steps for the end-date lists.
            Case 2
                If intTheMonth <> 2 Then
                    intLookupMonthLength = intaryMonthLength(intTheMonth)
                Else
                    If (intTheYear / 4) = Int(intTheYear / 4) Then
                        intLookupMonthLength = 29
                    Else
                        intLookupMonthLength = 28
                    End If
                End If

                For intIndex = 1 To intLookupMonthLength
                    varDate = intIndex.ToString("00")

                    field5.Items.Add(New System.Web.UI.WebControls.ListItem(varDate, varDate))
                Next

                field5.DataBind()

                intIndex = field5.Items.IndexOf(field5.Items.FindByValue(strDay))

                If intIndex <> -1 Then
                    field5.SelectedIndex = intIndex
                End If

                ' ***********************************************************************
                ' Create the Months
                ' ***********************************************************************
                For intIndex = 1 To 12
                    varDate = intIndex.ToString("00")

                    field6.Items.Add(New System.Web.UI.WebControls.ListItem(varDate, varDate))
                Next

                field6.DataBind()

                intIndex = field6.Items.IndexOf(field6.Items.FindByValue(strMonth))

                If intIndex <> -1 Then
                    field6.SelectedIndex = intIndex
                End If

                ' ***********************************************************************
                ' Create the Years
                ' ***********************************************************************
                For intIndex = 2000 To 2040
                    varDate = intIndex.ToString

                    field7.Items.Add(New System.Web.UI.WebControls.ListItem(varDate, varDate))
                Next

                field7.DataBind()

                intIndex = field7.Items.IndexOf(field7.Items.FindByValue(strYear))

                If intIndex <> -1 Then
                    field7.SelectedIndex = intIndex
                End If

        End Select

        Return True

    End Function
    ''' <summary>
    ''' Lists every queue, sorted by name, whatever its status; rows with a null name are skipped,
    ''' and item values are the queue IDs.
    ''' </summary>
    Function Set_AvailableQueues() As Boolean
        Dim oSqlDatabase As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim objDataReader As SqlDataReader
        Dim varQueueName As String
        strSQL = "SELECT tbl_Queues.QueueID, tbl_Queues.QueueName FROM tbl_Queues ORDER BY QueueName"

        objDataReader = oSqlDatabase.ExecuteReader(CommandType.Text, strSQL)
        While objDataReader.Read
            If Not IsDBNull(objDataReader("QueueName")) Then
                varQueueName = CStr(objDataReader("QueueName"))
                lstAvailable.Items.Add(New System.Web.UI.WebControls.ListItem(varQueueName, CInt(objDataReader("QueueID")).ToString))
            End If
        End While
        lstAvailable.DataBind()
        objDataReader.Close()
        objDataReader = Nothing

        Return True
    End Function
    ''' <summary>
    ''' The left join keeps publishing rows whose queue has no match, but their null name makes the
    ''' loop skip them, so only named queues appear.
    ''' </summary>
    Function Set_CurrentQueues(intNewsID As Integer) As Boolean
        Dim oSqlDatabase As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim objDataReader As SqlDataReader
        Dim varQueueName As String
        strSQL = "SELECT tbl_HotNewsQueuePublishing.QueueID, tbl_Queues.QueueName FROM tbl_HotNewsQueuePublishing LEFT OUTER JOIN tbl_Queues ON tbl_HotNewsQueuePublishing.QueueID = tbl_Queues.QueueID WHERE tbl_HotNewsQueuePublishing.NewsID = " & intNewsID.ToString & " ORDER BY QueueName"

        objDataReader = oSqlDatabase.ExecuteReader(CommandType.Text, strSQL)
        While objDataReader.Read
            If Not IsDBNull(objDataReader("QueueName")) Then
                varQueueName = CStr(objDataReader("QueueName"))
                lstCurrent.Items.Add(New System.Web.UI.WebControls.ListItem(varQueueName, CInt(objDataReader("QueueID")).ToString))
            End If
        End While
        lstCurrent.DataBind()
        objDataReader.Close()
        objDataReader = Nothing

        Return True
    End Function
    ''' <summary>
    ''' Inserts one publishing row per entry, each with its own statement. CInt throws on an entry
    ''' that is not a number, and any rows inserted before it remain.
    ''' </summary>
    Function Assign_NewsQueues(intNewsID As Integer, MemList As Array) As Boolean
        Dim intIndex As Integer
        Dim intCount As Integer
        Dim strFields As String
        Dim strValues As String
        Dim strSQL As String
        Dim oSqlDatabase As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

        strFields = "(NewsID, QueueID)"

        For intIndex = 0 To MemList.Length - 1
            strValues = "(" & intNewsID.ToString & ", " & CInt(MemList(intIndex)).ToString & ")"
            strSQL = "INSERT INTO tbl_HotNewsQueuePublishing " & strFields & " VALUES " & strValues
            intCount = intCount + oSqlDatabase.ExecuteNonQuery(CommandType.Text, strSQL)
        Next
        oSqlDatabase = Nothing

        Return True
    End Function
    ''' <summary>
    ''' Removes every publishing row for the item; Page_Load inserts the new set right after.
    ''' </summary>
    Function Delete_NewsQueues(intNewsID As Integer) As Boolean
        Dim oSqlDatabase As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim strSQL As String = "DELETE FROM tbl_HotNewsQueuePublishing WHERE NewsID = " & intNewsID.ToString

        oSqlDatabase.ExecuteNonQuery(CommandType.Text, strSQL)

        Return True
    End Function
    ''' <summary>
    ''' Offers only queues with QueueStatus 1, in no set order, with a placeholder of value -1,
    ''' unlike the 0 used by the category and colour lists. A value of 0, or an ID not among the
    ''' active queues, leaves the selection unchanged.
    ''' </summary>
    Function Set_Queues(intListValue As Integer) As Boolean

        Dim oSqlDatabase As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim objDataSet As New DataSet
        Dim intIndex As Integer
        strSQL = "SELECT QueueID, QueueName FROM tbl_Queues WHERE QueueStatus = 1"
        objDataSet = oSqlDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        lstQueue.DataSource = objDataSet.Tables(0).DefaultView
        lstQueue.DataValueField = "QueueID"
        lstQueue.DataTextField = "QueueName"
        lstQueue.DataBind()

        lstQueue.Items.Insert(0, New System.Web.UI.WebControls.ListItem("{ Select Below }", "-1"))

        If intListValue <> 0 Then
            intIndex = lstQueue.Items.IndexOf(lstQueue.Items.FindByValue(intListValue.ToString))
            If intIndex <> -1 Then
                lstQueue.SelectedIndex = intIndex
            End If
        End If
        objDataSet.Dispose()
        objDataSet = Nothing
        Return True
    End Function

End Class
