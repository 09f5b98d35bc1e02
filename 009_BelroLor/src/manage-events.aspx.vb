' Lets an administrator, or a user whose security profile for the query-string queue allows event
' management, create or edit one event. On first load it fills the form from the stored event or
' from defaults, and fills the queue, category, available-queue and current-queue lists from one
' shared queue DataSet. On postback it copies the form into oEventDetails, checks the dates and
' saves with SetEvent. After saving it may write audit rows for the tweet and Facebook options,
' replaces the event's publishing-queue rows from the comma-separated hdnMemlist, and calls
' CloseThisWindow. The hidden txtEventID carries the event ID between requests, and TweetEvent and
' FacebookEvent read it, so it must hold the saved ID before they run.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports System.Configuration
Imports AlreRen.belroLor.Library
Imports AlreRen.belroLor.Library.GlobalTools
Imports AlreRen.belroLor.Library.ClientTools
Imports AlreRen.belroLor.Library.DateTimeTools
Imports AlreRen.belroLor.Library.ActionDetails
Imports AlreRen.belroLor.Library.UserTools
Imports AlreRen.belroLor.Library.DraftDetails
Imports System.Net.Mail
Imports System.Web.UI.WebControls
Imports Parse


Public Class manage_events
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shared SQL buffer, overwritten by Set_Category, Set_CurrentQueues and GetAvailableQueues;
    ''' TweetEvent, FacebookEvent, Assign_EventQueues and Delete_EventQueues declare their own local
    ''' strSQL instead.
    ''' </summary>
    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Read when the page object is built and used by every direct database call here, while the
    ''' helper objects get oGlobalSettings.ConnectionString in Page_Load.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Private intSiteID As Integer = 0
    Private intRegionID As Integer = 0
    ''' <summary>
    ''' The single event being edited: GetEvent loads it on first view, or the posted form fills it
    ''' before SetEvent.
    ''' </summary>
    Private oEventDetails As New EventDetails
    ''' <summary>
    ''' Created in Page_Load, so Set_Date and CorrectFormat can only be called after that point.
    ''' </summary>
    Private oDateFormat As DateFormatTools
    ''' <summary>
    ''' Filled from the session only on postback and passed to both audit log writes.
    ''' </summary>
    Private strGeoLocation As String = String.Empty
    Public oGlobalSettings As New GlobalSettings
    Private oSecurityCheck As New SecurityCheck
    Private oSecurityProfile As New SecurityProfile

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

    ''' <summary>
    ''' Runs access checks on every request, then either fills the form (first load) or saves the
    ''' posted form (postback). It ends by writing the event ID back into the hidden field.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim intEventID As Integer = 0
        Dim intQueueID As Integer = 0
        Dim bolAdmin As Boolean = False
        Dim bolGranted As Boolean = False
        Dim bolError As Boolean = False
        Dim strError As String = ""
        Dim strTemp As String = ""

        intRegionID = oGlobalSettings.Region
        intSiteID = oGlobalSettings.SiteID
        oEventDetails.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityProfile.ConnectionString = oGlobalSettings.ConnectionString

        ' Administrators skip the queue check. Anyone else needs a numeric queueid and a profile
        ' for that queue with ManageEvents set. For example, queueid=abc leaves both flags False,
        ' so the check below denies the request.
        If oSecurityCheck.RunCheck = True Then
            If oSecurityCheck.IsAdministrator = True Then
                bolAdmin = True
            ElseIf IsNumeric(Request.QueryString("queueid")) Then
                intQueueID = CInt(Request.QueryString("queueid"))
                If oSecurityProfile.Get_UserSecurityProfile(oSecurityCheck.UserID, intQueueID) = True Then
                    If oSecurityProfile.ManageEvents = True Then
                        bolGranted = True
                    End If
                End If
            End If
        Else
            ' Response.Redirect with one argument ends the response, so nothing after it runs for
            ' this request.
            Response.Redirect("../../denied.aspx")
        End If

        ' Catches users who passed RunCheck but are neither administrators nor granted for the
        ' given queue.
        If bolAdmin = False And bolGranted = False Then
            Response.Redirect("../../denied.aspx")
        End If

        ' Region is set a few lines below, before any Set_Date or CorrectFormat call uses this
        ' object.
        oDateFormat = New DateFormatTools(strConnect)

        intEventID = 0

        Dim oDataSet As New DataSet
        ' Loaded on every request because both branches need it: first load fills three lists from
        ' it, and a failed postback rebuilds lstCurrent from it.
        oDataSet = GetAvailableQueues()

        LiteralTitle.Text = "Manage Event"
        Page.DataBind()

        oDateFormat.Region = intRegionID

        If Not Page.IsPostBack Then
            'first time
            If IsNumeric(Request.QueryString("eventid")) Then
                ' Only the first load takes the event ID from the query string. Postbacks take it
                ' from txtEventID.
                intEventID = CInt(Request.QueryString("eventid"))
                oEventDetails.EventID = intEventID
                ' An unknown ID is treated as a new event: intEventID goes back to 0 and the form
                ' shows defaults.
                If oEventDetails.GetEvent = False Then
                    'error
                    intEventID = 0
                Else
                    'need to check that the original queue is the same as that passed in - to avoid hacking of qs
                    If bolAdmin = False Then
                        ' A non-administrator may open only events stored under the queue they
                        ' were granted for. For example, a granted queueid of 7 opening an event
                        ' stored under queue 3 is denied.
                        If oEventDetails.QueueID <> intQueueID Then
                            Response.Redirect("../../denied.aspx")
                        End If
                    End If
                End If
            End If
            ' #12:00:00 AM# equals an unset Date, so a new event starts now and ends 30 minutes
            ' later. For example, a start at 14:10 gives an end of 14:40.
            If oEventDetails.EventStartDate = #12:00:00 AM# Then
                oEventDetails.EventStartDate = Now()
            End If
            Set_Date(1, oEventDetails.EventStartDate)
            If oEventDetails.EventEndDate = #12:00:00 AM# Then
                oEventDetails.EventEndDate = DateAdd(DateInterval.Minute, 30, oEventDetails.EventStartDate)
            End If
            Set_Date(2, oEventDetails.EventEndDate)
            txtTitle.Text = oEventDetails.EventTitle

            ' The same unset-date test; these two fields are display-only and are disabled below.
            If oEventDetails.DateEntered = #12:00:00 AM# Then
                txtDateEntered.Text = oDateFormat.DisplayShortFormat(Now, True)
            Else
                txtDateEntered.Text = oDateFormat.DisplayShortFormat(oEventDetails.DateEntered, True)
            End If

            If oEventDetails.LastUpdated = #12:00:00 AM# Then
                txtLastUpdated.Text = oDateFormat.DisplayShortFormat(Now, True)
            Else
                txtLastUpdated.Text = oDateFormat.DisplayShortFormat(oEventDetails.LastUpdated, True)
            End If

            txtDateEntered.Enabled = False
            txtLastUpdated.Enabled = False

            If oEventDetails.EventPublish = True Then
                cboxPublish.Checked = True
            Else
                cboxPublish.Checked = False
            End If

            txtEventItem.Text = oEventDetails.EventItem

            ' A new event from a non-administrator preselects the granted queue. Otherwise the
            ' event's stored queue is preselected, which is 0 for a new event and leaves only the
            ' placeholder.
            If bolAdmin = False And intEventID = 0 Then
                Set_Queues(intQueueID, oDataSet)
            Else
                Set_Queues(oEventDetails.QueueID, oDataSet)
            End If
            ' The queue list is locked for non-administrators, and on postback their queue is
            ' forced to the query-string value anyway.
            If bolAdmin = False Then
                lstQueue.Disabled = True
            End If

            Set_Category(oEventDetails.CategoryID)

            Set_AvailableQueues(oDataSet)
            ' Mode 0 reads the saved publishing rows, so for event 0 no rows match and the list
            ' starts empty.
            Set_CurrentQueues(0, intEventID, oDataSet, Nothing)

            ltQueueText.Text = oGlobalSettings.SysLabels("SysLabel8")
        Else

            'store/get geolocation for declaration of publications
            If Not IsNothing(Session("HD_GEOLOCATION")) Then
                ' Only postbacks write audit rows, so the geolocation is only needed here.
                strGeoLocation = CStr(Session("HD_GEOLOCATION"))
            End If

            If bolAdmin = True Or bolGranted = True Then
                'Update/Delete

                If IsNumeric(txtEventID.Value) Then
                    ' txtEventID is rewritten at the end of every request, so it holds the ID
                    ' shown on the last render, or the ID just saved.
                    intEventID = CInt(txtEventID.Value)
                    oEventDetails.EventID = intEventID

                    'the stored queue of an existing event must match the queue the user was granted
                    If bolAdmin = False And intEventID <> 0 Then
                        If oEventDetails.GetEvent = False OrElse oEventDetails.QueueID <> intQueueID Then
                            Response.Redirect("../../denied.aspx")
                        End If
                        oEventDetails.EventID = intEventID
                    End If

                    oEventDetails.EventTitle = txtTitle.Text
                    If bolAdmin = True Then
                        ' Only administrators can move an event to another queue; the value comes
                        ' from the list filled by Set_Queues.
                        oEventDetails.QueueID = CInt(lstQueue.Value)
                    Else
                        oEventDetails.QueueID = intQueueID
                    End If
                    ' The category placeholder has value 0, so posting without choosing a category
                    ' saves category 0.
                    oEventDetails.CategoryID = CInt(lstCategory.Value)
                    oEventDetails.EventItem = txtEventItem.Text

                    If cboxPublish.Checked = True Then
                        oEventDetails.EventPublish = True
                    Else
                        oEventDetails.EventPublish = False
                    End If

                    ' CorrectFormat turns the typed text into a string for IsDate to test. If both
                    ' dates are bad, strError keeps only the end-date message because it is
                    ' assigned last.
                    strTemp = oDateFormat.CorrectFormat(Trim(txtStartDate.Text), True)
                    If IsDate(strTemp) Then
                        oEventDetails.EventStartDate = CDate(strTemp)
                    Else
                        bolError = True
                        strError = "Invalid Start Date"
                    End If

                    strTemp = oDateFormat.CorrectFormat(Trim(txtEndDate.Text), True)
                    If IsDate(strTemp) Then
                        oEventDetails.EventEndDate = CDate(strTemp)
                    Else
                        bolError = True
                        strError = "Invalid End Date"
                    End If

                    If Not bolError Then
                        ' A negative second count means the end is before the start. Equal times
                        ' give 0 and are accepted.
                        If DateDiff(DateInterval.Second, oEventDetails.EventStartDate, oEventDetails.EventEndDate) < 0 Then
                            bolError = True
                            strError = "The end date you entered occurs before the start date. " & oEventDetails.EventStartDate & " " & oEventDetails.EventEndDate
                        End If
                    End If

                    Dim MemList As Array

                    ' hdnMemlist holds queue IDs separated by commas. Splitting an empty string
                    ' gives one empty entry, which is why the insert below is guarded and
                    ' Set_CurrentQueues skips empty entries.
                    MemList = Split(hdnMemlist.Value, ",")

                    If Not bolError Then

                        hdnErrorMsg.Value = ""

                        ' The event is saved first, so the tweet and Facebook entries read the
                        ' saved title and text by its ID. The returned ID is used for the queue rows.
                        intEventID = oEventDetails.SetEvent
                        ' TweetEvent and FacebookEvent read the ID from this field rather than
                        ' taking it as a parameter, so it must hold the saved ID first. For a new
                        ' event this replaces 0 with the new ID.
                        txtEventID.Value = intEventID.ToString

                        TweetEvent(oEventDetails.CategoryID)

                        FacebookEvent(oEventDetails.CategoryID)

                        ' Delete-then-insert replaces the whole set of queues, so an empty
                        ' hdnMemlist leaves the event with no publishing rows.
                        Delete_EventQueues(intEventID)

                        If hdnMemlist.Value <> "" Then
                            Assign_EventQueues(intEventID, MemList)
                        End If

                    Else

                        hdnErrorMsg.Value = strError

                        ' Nothing is saved on a validation error. Mode 1 rebuilds lstCurrent from
                        ' the posted IDs so the user's choices survive the round trip.
                        Set_CurrentQueues(1, intEventID, oDataSet, MemList)

                    End If

                End If

            End If

            ' When there is no error, CloseThisWindow runs even if txtEventID was not numeric and
            ' nothing was saved. On an error the form stays open with hdnErrorMsg set.
            If Not bolError Then
                Dim oClientUtils As New ClientUtils

                oClientUtils.CloseThisWindow(Me)
            End If
        End If

        ' Written on every request so the next postback carries the current ID; it is 0 for a new
        ' event on first load.
        txtEventID.Value = intEventID.ToString
        txtEventID.DataBind()

    End Sub

    ''' <summary>
    ''' Does nothing unless cboxTweet is ticked. It joins the category's Twitter columns with the
    ''' saved event to build one audit log row with from, to, cc, bcc, subject and body.
    ''' </summary>
    Public Sub TweetEvent(ByVal CategoryID As Integer)

        If cboxTweet.Checked = True Then

            Dim bodyText As String = ""
            Dim subjectText As String = ""
            Dim strFrom As String = ""
            Dim strTo As String = ""
            Dim strCc As String = ""
            Dim strBcc As String = ""
            Dim strEventTitle As String = ""
            Dim strEventBody As String = ""

            Dim strSQL As String = String.Empty
            Dim oDatabase As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

            'PUSH INTO AUDIT_LOG
            strSQL = "SELECT tbl_EventCategories.*, tbl_Events.EventTitle, tbl_Events.EventItem As EventBody FROM tbl_EventCategories " & _
                "INNER JOIN tbl_Events ON tbl_Events.CategoryID = tbl_EventCategories.CategoryID " & _
                "WHERE tbl_EventCategories.CategoryID = " & CategoryID.ToString & " AND tbl_Events.EventID = " & CInt(txtEventID.Value)
            Dim oDataReader2 As SqlDataReader
            oDataReader2 = oDatabase.ExecuteReader(CommandType.Text, strSQL)
            ' Only the first row is used. If no row matches, for example because the event has
            ' category 0 with no category row, no audit row is written.
            If oDataReader2.Read Then

                If Not IsDBNull(oDataReader2.Item("EventTitle")) Then
                    strEventTitle = oDataReader2.Item("EventTitle")
                End If
                If Not IsDBNull(oDataReader2.Item("EventBody")) Then
                    strEventBody = oDataReader2.Item("EventBody")
                End If

                If Not IsDBNull(oDataReader2.Item("TwitterFrom")) Then
                    strFrom = oDataReader2.Item("TwitterFrom")
                End If
                If Not IsDBNull(oDataReader2.Item("TwitterTo")) Then
                    strTo = oDataReader2.Item("TwitterTo")
                End If
                If Not IsDBNull(oDataReader2.Item("TwitterCc")) Then
                    strCc = oDataReader2.Item("TwitterCc")
                End If
                If Not IsDBNull(oDataReader2.Item("TwitterBcc")) Then
                    strBcc = oDataReader2.Item("TwitterBcc")
                End If
                If Not IsDBNull(oDataReader2.Item("TwitterBody")) Then
                    ' Body code 0 gives no text and 1 gives the event text. Any other code or a
                    ' null leaves bodyText empty.
                    Select Case CInt(oDataReader2.Item("TwitterBody"))
                        Case 0
                            bodyText = ""
                        Case 1
                            bodyText = strEventBody
                    End Select
                End If
                If Not IsDBNull(oDataReader2.Item("TwitterSubject")) Then
                    ' Subject code 1 uses the event title and 2 the event text. As with the body,
                    ' other codes leave it empty.
                    Select Case CInt(oDataReader2.Item("TwitterSubject"))
                        Case 0
                            subjectText = ""
                        Case 1
                            subjectText = strEventTitle
                        Case 2
                            subjectText = strEventBody
                    End Select
                End If

                Dim oActionDetails As New ActionDetails
                oActionDetails.ConnectionString = strConnect
                ' The timestamp is passed as text in a sortable 24-hour form; the geolocation is
                ' empty unless the session held one.
                oActionDetails.Update_AuditLog(0, 0, oGlobalSettings.SiteID, -50, oSecurityCheck.UserID,
                                               "Event Tweet", strFrom, strTo, strCc, strBcc, subjectText, bodyText,
                                               Format(Now(), "yyyy-MM-dd HH:mm:ss"), 0, 0, 1, 0, strGeoLocation)

            End If
            ' The reader is closed whether or not a row was read.
            oDataReader2.Close()
            oDataReader2 = Nothing

        End If

    End Sub

    ''' <summary>
    ''' Mirrors TweetEvent for cboxFacebook, reading the Facebook columns. Its title and text come
    ''' from the NewsTitle and NewsBody columns, which the SELECT takes from the category row
    ''' through tbl_EventCategories.*.
    ''' </summary>
    Public Sub FacebookEvent(ByVal CategoryID As Integer)

        If cboxFacebook.Checked = True Then

            Dim bodyText As String = ""
            Dim subjectText As String = ""
            Dim strFrom As String = ""
            Dim strTo As String = ""
            Dim strCc As String = ""
            Dim strBcc As String = ""
            Dim strNewsTitle As String = ""
            Dim strNewsBody As String = ""

            Dim strSQL As String = String.Empty
            Dim oDatabase As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

            'PUSH INTO AUDIT_LOG
            strSQL = "SELECT tbl_EventCategories.*, tbl_Events.EventTitle, tbl_Events.EventItem As EventBody FROM tbl_EventCategories " & _
                "INNER JOIN tbl_Events ON tbl_Events.CategoryID = tbl_EventCategories.CategoryID " & _
                "WHERE tbl_EventCategories.CategoryID = " & CategoryID.ToString & " AND tbl_Events.EventID = " & CInt(txtEventID.Value)
            Dim oDataReader2 As SqlDataReader
            oDataReader2 = oDatabase.ExecuteReader(CommandType.Text, strSQL)
            If oDataReader2.Read Then

                If Not IsDBNull(oDataReader2.Item("NewsTitle")) Then
                    strNewsTitle = oDataReader2.Item("NewsTitle")
                End If
                If Not IsDBNull(oDataReader2.Item("NewsBody")) Then
                    strNewsBody = oDataReader2.Item("NewsBody")
                End If

                If Not IsDBNull(oDataReader2.Item("FacebookFrom")) Then
                    strFrom = oDataReader2.Item("FacebookFrom")
                End If
                If Not IsDBNull(oDataReader2.Item("FacebookTo")) Then
                    strTo = oDataReader2.Item("FacebookTo")
                End If
                If Not IsDBNull(oDataReader2.Item("FacebookCc")) Then
                    strCc = oDataReader2.Item("FacebookCc")
                End If
                If Not IsDBNull(oDataReader2.Item("FacebookBcc")) Then
                    strBcc = oDataReader2.Item("FacebookBcc")
                End If
                If Not IsDBNull(oDataReader2.Item("FacebookBody")) Then
                    ' Same code scheme as the tweet: body 0 gives no text and 1 gives NewsBody,
                    ' while other codes leave the text empty.
                    Select Case CInt(oDataReader2.Item("FacebookBody"))
                        Case 0
                            bodyText = ""
                        Case 1
                            bodyText = strNewsBody
                    End Select
                End If
                If Not IsDBNull(oDataReader2.Item("FacebookSubject")) Then
                    Select Case CInt(oDataReader2.Item("FacebookSubject"))
                        Case 0
                            subjectText = ""
                        Case 1
                            subjectText = strNewsTitle
                        Case 2
                            subjectText = strNewsBody
                    End Select
                End If

                Dim oActionDetails As New ActionDetails
                oActionDetails.ConnectionString = strConnect
                oActionDetails.Update_AuditLog(0, 0, oGlobalSettings.SiteID, -52, oSecurityCheck.UserID,
                                               "Event Facebook Update", strFrom, strTo, strCc, strBcc, subjectText, bodyText,
                                               Format(Now(), "yyyy-MM-dd HH:mm:ss"), 0, 0, 1, 0, strGeoLocation)

            End If
            oDataReader2.Close()
            oDataReader2 = Nothing

        End If

    End Sub

    ''' <summary>
    ''' Binds every category sorted by title, puts a "{ Select Below }" item with value 0 first, and
    ''' selects intListValue if present. For example, 3 found at index 2 selects index 2, while 0 or
    ''' an absent value makes no explicit selection. It always returns True.
    ''' </summary>
    Function Set_Category(ByVal intListValue As Integer) As Boolean

        Dim oDatabase As New Sql.SqlDatabase(strConnect)
        Dim oDataSet As New DataSet
        Dim intIndex As Integer

        strSQL = "SELECT CategoryID, CategoryTitle From tbl_EventCategories ORDER BY CategoryTitle"
        oDataSet = oDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        lstCategory.DataSource = oDataSet.Tables(0).DefaultView
        lstCategory.DataValueField = "CategoryID"
        lstCategory.DataTextField = "CategoryTitle"
        lstCategory.DataBind()

        ' Inserted after DataBind, because binding replaces the items and would drop an item added
        ' earlier.
        lstCategory.Items.Insert(0, New ListItem("{ Select Below }", "0"))

        If intListValue <> 0 Then
            intIndex = lstCategory.Items.IndexOf(lstCategory.Items.FindByValue(intListValue.ToString))
            If intIndex <> -1 Then
                lstCategory.SelectedIndex = intIndex
            End If
        End If

        oDataSet.Dispose()
        oDataSet = Nothing

        Set_Category = True

    End Function

    ''' <summary>
    ''' Mode 1 fills the start box and mode 2 the end box; any other mode changes nothing. Needs
    ''' oDateFormat to exist already.
    ''' </summary>
    Function Set_Date(ByVal intMode As Integer, ByVal datDate As Date) As Boolean

        Select Case intMode
            Case 1
                txtStartDate.Text = oDateFormat.DisplayFormat(datDate, True)
            Case 2
                txtEndDate.Text = oDateFormat.DisplayFormat(datDate, True)
        End Select

        Set_Date = True

    End Function

    ''' <summary>
    ''' Adds each queue from the shared DataSet to lstAvailable in row order, skipping rows whose
    ''' QueueID is null or 0. Names that are null show as empty text.
    ''' </summary>
    Function Set_AvailableQueues(ByVal oDataSet As DataSet) As Boolean

        Dim intI As Integer = 0
        Dim strName As String = ""
        Dim intData As Integer = 0

        For intI = 0 To oDataSet.Tables(0).Rows.Count - 1

            If Not IsDBNull(oDataSet.Tables(0).Rows(intI).Item("QueueName")) Then
                strName = oDataSet.Tables(0).Rows(intI).Item("QueueName")
            Else
                strName = ""
            End If

            If Not IsDBNull(oDataSet.Tables(0).Rows(intI).Item("QueueID")) Then
                intData = oDataSet.Tables(0).Rows(intI).Item("QueueID")
            Else
                intData = 0
            End If

            If intData <> 0 Then
                lstAvailable.Items.Insert(intI, New ListItem(strName, intData.ToString))
            End If
        Next

        lstAvailable.DataBind()

        Set_AvailableQueues = True

    End Function

    ''' <summary>
    ''' Clears lstCurrent, then mode 0 reloads it from the saved publishing rows of intEventID, and
    ''' mode 1 rebuilds it from posted IDs looked up in oDataSet. Other modes leave the list empty.
    ''' </summary>
    Function Set_CurrentQueues(ByVal intMode As Integer, ByVal intEventID As Integer, ByVal oDataSet As DataSet, ByVal MemList As Array) As Boolean

        Dim intI As Integer = 0
        Dim intj As Integer = 0
        Dim strText As String = ""
        Dim intValue As Integer = 0
        Dim strExpression As String = ""

        lstCurrent.Items.Clear()

        Dim oDatabase As Sql.SqlDatabase
        Dim oDataReader As SqlDataReader
        Dim oDataRowCol As DataRow()
        Dim oDataRow As DataRow

        Select Case intMode
            Case 0
                oDatabase = New Sql.SqlDatabase(strConnect)
                strSQL = "SELECT tbl_EventQueuePublishing.QueueID, tbl_Queues.QueueName " & _
                         "FROM tbl_EventQueuePublishing " & _
                         "LEFT OUTER JOIN tbl_Queues " & _
                         "ON tbl_EventQueuePublishing.QueueID = tbl_Queues.QueueID " & _
                         "WHERE tbl_EventQueuePublishing.EventID = " & intEventID.ToString & " " & _
                         "ORDER BY QueueName"
                oDataReader = oDatabase.ExecuteReader(CommandType.Text, strSQL)

                Do While oDataReader.Read
                    ' Prefixing "" turns a null QueueName from the left join into empty text
                    ' instead of failing.
                    strText = "" & oDataReader.Item("QueueName")
                    lstCurrent.Items.Add(New ListItem(strText, CInt(oDataReader.Item("QueueID")).ToString))
                Loop
                lstCurrent.DataBind()
                oDataReader.Close()
                oDataReader = Nothing
            Case 1
                For intI = 0 To MemList.Length - 1
                    strExpression = "QueueID = " & MemList(intI)
                    ' An empty entry would make the filter "QueueID = ", so it gets an empty row
                    ' array instead and adds nothing.
                    If CStr(MemList(intI)) <> "" Then
                        oDataRowCol = oDataSet.Tables(0).Select(strExpression)
                    Else
                        oDataRowCol = New DataRow() {}
                    End If
                    If oDataRowCol.Length <> 0 Then
                        ' Item(0) and Item(1) are QueueID and QueueName by the column order of
                        ' GetAvailableQueues. For example, posted "4,,9" with queues 4 and 9
                        ' present gives two items, at positions 0 and 1.
                        oDataRow = oDataRowCol.GetValue(0)
                        If Not IsDBNull(oDataRow.Item(0)) Then
                            intValue = CInt("" & oDataRow.Item(0))
                        Else
                            intValue = 0
                        End If

                        If Not IsDBNull(oDataRow.Item(1)) Then
                            strText = "" & oDataRow.Item(1)
                        Else
                            strText = ""
                        End If
                        If intValue <> 0 Then
                            ' intj counts only the items actually added, so positions stay
                            ' contiguous when IDs are skipped.
                            lstCurrent.Items.Insert(intj, New ListItem(strText, intValue.ToString))
                            intj += 1
                        End If
                    End If
                    oDataRowCol = Nothing
                    oDataRow = Nothing
                Next
        End Select

        Set_CurrentQueues = True

    End Function

    ''' <summary>
    ''' Runs one INSERT per posted ID, using CInt on each entry, and sums the affected row counts.
    ''' It adds rows only, so the caller clears old rows first with Delete_EventQueues.
    ''' </summary>
    Function Assign_EventQueues(ByVal intEventID As Integer, ByVal MemList As Array) As Boolean

        Dim intI As Integer
        Dim strFields As String
        Dim strValues As String
        Dim strSQL As String
        Dim oDatabase As Sql.SqlDatabase

        oDatabase = New Sql.SqlDatabase(strConnect)
        strFields = "(EventID, QueueID)"

        Dim intAffectedRows As Integer

        For intI = 0 To MemList.Length - 1
            strValues = "(" & intEventID.ToString & ", " & CInt(MemList(intI)).ToString & ")"
            strSQL = "INSERT INTO tbl_EventQueuePublishing " & strFields & " VALUES " & strValues
            intAffectedRows += oDatabase.ExecuteNonQuery(CommandType.Text, strSQL)
        Next

        oDatabase = Nothing

        Assign_EventQueues = True

    End Function

    ''' <summary>
    ''' Removes every publishing row for the event; it returns True whether or not any rows existed.
    ''' </summary>
    Function Delete_EventQueues(ByVal intEventID As Integer) As Boolean

        Dim strSQL As String = ""
        Dim oDatabase As New Sql.SqlDatabase(strConnect)

        strSQL = "DELETE FROM tbl_EventQueuePublishing WHERE EventID = " & intEventID.ToString
        oDatabase.ExecuteNonQuery(CommandType.Text, strSQL)

        Delete_EventQueues = True

    End Function

    ''' <summary>
    ''' Returns all queues sorted by name. Table 0 with QueueID then QueueName is the shape expected
    ''' by Set_Queues, Set_AvailableQueues and mode 1 of Set_CurrentQueues.
    ''' </summary>
    Function GetAvailableQueues() As DataSet

        Dim oDatabase As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

        strSQL = "SELECT QueueID, QueueName FROM tbl_Queues ORDER BY QueueName"
        GetAvailableQueues = oDatabase.ExecuteDataSet(CommandType.Text, strSQL)

    End Function

    ''' <summary>
    ''' Fills lstQueue from the shared DataSet, skipping null or 0 IDs. It then puts a "{ Select
    ''' Below }" item with value -1 first and selects intListValue if present, so a value of 0 makes
    ''' no explicit selection.
    ''' </summary>
    Function Set_Queues(ByVal intListValue As Integer, ByVal oDataSet As DataSet) As Boolean

        Dim intI As Integer
        Dim intIndex As Integer
        Dim strText As String = ""
        Dim intValue As Integer = 0

        For intI = 0 To oDataSet.Tables(0).Rows.Count - 1

            If Not IsDBNull(oDataSet.Tables(0).Rows(intI).Item("QueueName")) Then
                strText = oDataSet.Tables(0).Rows(intI).Item("QueueName")
            Else
                strText = ""
            End If

            If Not IsDBNull(oDataSet.Tables(0).Rows(intI).Item("QueueID")) Then
                intValue = oDataSet.Tables(0).Rows(intI).Item("QueueID")
            Else
                intValue = 0
            End If

            If intValue <> 0 Then
                lstQueue.Items.Insert(intI, New ListItem(strText, intValue))
            End If
        Next

        lstQueue.DataBind()

        ' Added after DataBind so binding cannot remove it.
        lstQueue.Items.Insert(0, New ListItem("{ Select Below }", "-1"))

        If intListValue <> 0 Then
            intIndex = lstQueue.Items.IndexOf(lstQueue.Items.FindByValue(intListValue.ToString))
            If intIndex <> -1 Then
                lstQueue.SelectedIndex = intIndex
            End If
        End If

        Set_Queues = True

    End Function

End Class
