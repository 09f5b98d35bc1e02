' Lists events in a DataGrid for users allowed to manage them, after an access check:
' administrators see every event, other users only those in the numeric queueid they pass and hold
' ManageEvents rights for. On the first request Page_Load may delete one event, and only then
' calls Set_EventItems, so a deleted row never appears in the list. Set_EventItems builds the
' filtered, sorted query and the sortable header links, then binds the grid. Binding fires
' CheckEvents for each row, which reads intRegion, so Page_Load sets intRegion before binding.
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Partial Public Class events_list
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Set_EventItems builds its query in this field; Delete_EventItem declares a local of the same
    ''' name and leaves this one alone.
    ''' </summary>
    Dim strSQL As String
    ''' <summary>
    ''' Used by Delete_EventItem and Set_EventItems, while the helper objects get
    ''' oGlobalSettings.ConnectionString in Page_Load.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Overwritten from oGlobalSettings.Region in Page_Load and read only by CheckEvents to pick a
    ''' date format.
    ''' </summary>
    Dim intRegion As Integer = 0 '0=>>English (United Kingdom), 1=>>English (United States)
    ''' <summary>
    ''' Supplies the region, the connection string for the helpers and the caption of the third grid
    ''' column.
    ''' </summary>
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Dim oEventDetails As New AlreRen.belroLor.Library.EventDetails
    Dim oSecurityCheck As New SecurityCheck
    Dim oSecurityProfile As New AlreRen.belroLor.Library.SecurityProfile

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

    Private Sub Page_Load(ByVal sender As [Object], ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intEventID As Integer = 0
        Dim intQueueID As Integer = 0
        Dim intOrderByID As Integer = 0
        Dim blnAdmin, blnAccess As Boolean
        blnAdmin = False : blnAccess = False

        ' Must be set before Set_EventItems binds the grid, because CheckEvents runs during
        ' DataBind.
        intRegion = oGlobalSettings.Region

        ' Each helper needs its connection string before RunCheck, Get_UserSecurityProfile or
        ' GetEvent is called.
        oEventDetails.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityProfile.ConnectionString = oGlobalSettings.ConnectionString

        ' Administrators skip the queue check and keep intQueueID at 0. Other users need a numeric
        ' queueid and a profile for that queue with ManageEvents set.
        If oSecurityCheck.RunCheck = True Then
            If oSecurityCheck.IsAdministrator = True Then
                blnAdmin = True
            Else
                If IsNumeric(Request.QueryString("queueid")) = True Then
                    intQueueID = CInt(Request.QueryString("queueid"))
                    If oSecurityProfile.Get_UserSecurityProfile(oSecurityCheck.UserID, intQueueID) = True Then
                        If oSecurityProfile.ManageEvents = True Then blnAccess = True
                    End If
                End If
            End If
        Else
            ' Response.Redirect with a URL alone also ends the response, so nothing below runs for
            ' a failed check.
            Response.Redirect("../../denied.aspx")
        End If

        ' Catches non-administrators with no numeric queueid, no profile, or no ManageEvents
        ' right.
        If blnAdmin = False And blnAccess = False Then
            Response.Redirect("../../denied.aspx")
        End If

        ' Deletion and binding run only on the first request. On postbacks the grid keeps its view
        ' state.
        If Page.IsPostBack = False Then
            If IsNumeric(Request.QueryString("del")) = True Then
                If CInt(Request.QueryString("del")) = 1 Then
                    If IsNumeric(Request.QueryString("eventid")) = True Then
                        intEventID = CInt(Request.QueryString("eventid"))
                        oEventDetails.EventID = intEventID
                        If oEventDetails.GetEvent = True Then
                            ' A non-administrator may delete only an event from the queue they
                            ' passed in the query string.
                            If oEventDetails.QueueID = intQueueID Or blnAdmin = True Then
                                Call Delete_EventItem(intEventID)
                            End If
                        End If
                    End If
                End If
            End If

            ' The sign of orderbyid sets the direction and its absolute value sets the column, so
            ' -4 sorts by start date descending.
            intOrderByID = 0
            If IsNumeric(Request.QueryString("orderbyid")) = True Then intOrderByID = CInt(Request.QueryString("orderbyid"))
            Call Set_EventItems(blnAdmin, intQueueID, intOrderByID)
        End If
    End Sub

    ''' <summary>
    ''' Returns True whatever the outcome. The event ID is an Integer, so only a number reaches the
    ''' SQL text.
    ''' </summary>
    Public Function Delete_EventItem(ByVal intEventID As Integer) As Boolean
        Dim dbExecute As New SqlDatabase(strConnect)
        Dim strSQL As String = "DELETE FROM tbl_Events WHERE EventID = " & intEventID.ToString

        dbExecute.ExecuteNonQuery(CommandType.Text, strSQL)

        Return True
    End Function

    Public Function Set_EventItems(ByVal blnAdmin As Boolean, ByVal intQueueID As Integer, ByVal intOrderByID As Integer) As Boolean
        ' Indices 0 to 10 exist. The loop fills 1 to 10, and only 1 to 5 feed the headers.
        Dim intCapID(10) As Integer
        Dim intColCount As Integer 'column loop counter
        Dim intColID As Integer 'column id
        Dim intAlpha As Integer = 1
        Dim strAlpha As String = ""

        ' Codes 1 to 26 map to the letters A to Z through Chr(n + 64), so 3 gives "C" and titles
        ' Like 'C%'. Code 27 means no letter filter. A non-numeric or out-of-range code falls back
        ' to 1, which is "A".
        If IsNumeric(Request.QueryString("alpha")) = True Then
            intAlpha = CInt(Request.QueryString("alpha"))
            If intAlpha = 27 Then
                strAlpha = ""
            Else
                If intAlpha < 1 Or intAlpha > 26 Then intAlpha = 1
                strAlpha = Chr(intAlpha + 64)
            End If
        Else
            intAlpha = 1
            strAlpha = Chr(intAlpha + 64)
        End If

        strSQL = "SELECT tbl_Events.EventID, tbl_Events.EventTitle, tbl_Events.EventStartDate, tbl_Events.EventEndDate, (Select QueueName From tbl_Queues Where QueueID = tbl_Events.QueueID) As QueueName FROM tbl_Events"
        If strAlpha <> "" Then strSQL = strSQL & " WHERE tbl_Events.EventTitle Like '" & strAlpha & "%'"
        ' The queue clause joins with AND when the letter filter already opened a WHERE, and opens
        ' one itself when it did not.
        If blnAdmin = False Then
            If strAlpha <> "" Then
                strSQL = strSQL & " AND tbl_Events.QueueID = " & intQueueID.ToString
            Else
                strSQL = strSQL & " WHERE tbl_Events.QueueID = " & intQueueID.ToString
            End If
        End If

        ' Zero and any code above 5 fall to Case Else and sort by title.
        Select Case Math.Abs(intOrderByID)
            Case 1 : strSQL = strSQL & " ORDER BY tbl_Events.EventID"
            Case 2 : strSQL = strSQL & " ORDER BY tbl_Events.EventTitle"
            Case 3 : strSQL = strSQL & " ORDER BY QueueName"
            Case 4 : strSQL = strSQL & " ORDER BY tbl_Events.EventStartDate"
            Case 5 : strSQL = strSQL & " ORDER BY tbl_Events.EventEndDate"
            Case Else : strSQL = strSQL & " ORDER BY tbl_Events.EventTitle"
        End Select
        ' Zero counts as positive, so the default order is title ascending.
        If intOrderByID < 0 Then
            strSQL = strSQL & " DESC"
        Else
            strSQL = strSQL & " ASC"
        End If

        Dim dbExecute As New SqlDatabase(strConnect)
        Dim dsData As New DataSet

        dsData = dbExecute.ExecuteDataSet(CommandType.Text, strSQL)

        ' The header of the sorted column carries the negated code, so clicking it again reverses
        ' the direction. Others carry their plain column number. With orderbyid=2, intCapID(2) is
        ' -2 and Title re-sorts descending. With -2 it becomes 2 and sorts ascending again.
        For intColCount = 1 To 10
            If intColCount = Math.Abs(intOrderByID) Then
                intColID = intOrderByID * -1
            Else
                intColID = intColCount
            End If
            intCapID(intColCount) = intColID
        Next

        ' Grid columns 1 to 5 match sort codes 1 to 5. Column 0 keeps its own header.
        dgEvents.Columns(1).HeaderText = "<a href=""javascript:cmdSort(" & intCapID(1).ToString & ");"" title=""Click to sort"">ID</a>"
        dgEvents.Columns(2).HeaderText = "<a href=""javascript:cmdSort(" & intCapID(2).ToString & ");"" title=""Click to sort"">Title</a>"
        dgEvents.Columns(3).HeaderText = "<a href=""javascript:cmdSort(" & intCapID(3).ToString & ");"" title=""Click to sort"">" & oGlobalSettings.SysLabels.Item("SysLabel8") & "</a>"
        dgEvents.Columns(4).HeaderText = "<a href=""javascript:cmdSort(" & intCapID(4).ToString & ");"" title=""Click to sort"">Start Date</a>"
        dgEvents.Columns(5).HeaderText = "<a href=""javascript:cmdSort(" & intCapID(5).ToString & ");"" title=""Click to sort"">End Date</a>"
        dgEvents.DataSource = dsData.Tables(0).DefaultView
        dgEvents.DataBind()

        Call dsData.Dispose()
        dsData = Nothing

        ' Stores the effective letter code, after any fallback to 1, and the queue in hidden form
        ' fields.
        hdnAlpha.Value = intAlpha.ToString
        hdnQueueID.Value = intQueueID.ToString

        Return True
    End Function

    ''' <summary>
    ''' Handles each bound grid item and skips header, footer and any other non-data items.
    ''' </summary>
    Public Sub CheckEvents(ByVal objSender As System.Object, ByVal objArgs As System.Web.UI.WebControls.DataGridItemEventArgs)
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            Dim drvRow As DataRowView = objArgs.Item.DataItem
            Dim dtmStartDate, dtmEndDate As Date
            Dim strStartDate, strEndDate As String
            Dim intTempID As Integer = 0
            Dim strTempTitle As String = ""

            ' A null ID becomes 0 and a null title an empty string in the onclick call.
            If IsDBNull(drvRow("EventID")) = False Then intTempID = CInt(drvRow("EventID"))
            If IsDBNull(drvRow("EventTitle")) = False Then
                strTempTitle = CType(drvRow("EventTitle"), String)
                ' Escapes quotes and backslashes so the title fits inside the single-quoted
                ' onclick argument.
                strTempTitle = HttpUtility.JavaScriptStringEncode(strTempTitle)
            End If
            objArgs.Item.Attributes("onclick") = "cmdSelect(this, '" & intTempID.ToString & "', '" & strTempTitle & "');"

            ' When the date is null, the label keeps its markup text.
            Dim lblStartDate As System.Web.UI.WebControls.Label = objArgs.Item.FindControl("startdate")
            If IsDBNull(drvRow("EventStartDate")) = False Then
                dtmStartDate = CType(drvRow("EventStartDate"), Date)
                ' Codes 1 and -1 put the month first, and 2, -2 and all others put the day first.
                ' Negative codes use a 24-hour clock with no seconds. The rest use a 12-hour clock
                ' with seconds after the designator. For 14:05:09, code 1 prints "02:05:PM 09" and
                ' -1 prints "14:05:PM". The default of 0 falls to Case Else.
                Select Case intRegion
                    Case -1 : strStartDate = Format(dtmStartDate, "MM/dd/yyyy HH:mm:tt")
                    Case -2 : strStartDate = Format(dtmStartDate, "dd/MM/yyyy HH:mm:tt")
                    Case 1 : strStartDate = Format(dtmStartDate, "MM/dd/yyyy hh:mm:tt ss")
                    Case 2 : strStartDate = Format(dtmStartDate, "dd/MM/yyyy hh:mm:tt ss")
                    Case Else : strStartDate = Format(dtmStartDate, "dd/MM/yyyy hh:mm:tt ss")
                End Select

                lblStartDate.Text = strStartDate
            End If

            Dim lblEndDate As System.Web.UI.WebControls.Label = objArgs.Item.FindControl("enddate")
            If IsDBNull(drvRow("EventEndDate")) = False Then
                dtmEndDate = CType(drvRow("EventEndDate"), Date)
                ' Uses the same region mapping as the start date.
                Select Case intRegion
                    Case -1 : strEndDate = Format(dtmEndDate, "MM/dd/yyyy HH:mm:tt")
                    Case -2 : strEndDate = Format(dtmEndDate, "dd/MM/yyyy HH:mm:tt")
                    Case 1 : strEndDate = Format(dtmEndDate, "MM/dd/yyyy hh:mm:tt ss")
                    Case 2 : strEndDate = Format(dtmEndDate, "dd/MM/yyyy hh:mm:tt ss")
                    Case Else : strEndDate = Format(dtmEndDate, "dd/MM/yyyy hh:mm:tt ss")
                End Select

                lblEndDate.Text = strEndDate
            End If
        End If
    End Sub

End Class
