' Builds a dependency chart for one change request, showing its parent if it has one, the request
' itself and every descendant linked through ChangeRequestPID, each as a table row with a timeline
' bar. Page_Load checks the user and reads the request ID from the query string or a hidden field.
' If a break-link ID was posted and lies in the shown tree, it first clears that request's parent
' link. It then fills a DataTable through AddRowToDataTable and the recursive
' GetChildChangeRequests, and only afterwards turns each row into markup with AddRow. AddRow
' measures every row against datRoot, the earliest DateEntered, which is why all rows must be
' collected first. The class-level fields datRoot, intMinOffset, dsChangeRequests and
' oChangeRequestTimelines carry state between these steps within a single request.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.Configuration
Imports System.Web.Configuration
Imports AlreRen.belroLor.Library
Public Class changerequest_dependencies
    Inherits System.Web.UI.Page

    Dim strSQL As String = String.Empty                     ' SQL string
    ''' <summary>
    ''' Used only by the methods that run SQL directly (GetChildCount, GetChildChangeRequests,
    ''' BreakChangeRequestLink); the helper objects are given oGlobalSettings.ConnectionString in
    ''' Page_Load instead.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString      ' Connection string from web.config
    Dim intRegion As Integer = 0                            ' Region
    ''' <summary>
    ''' Lowest minute offset that AddRow has seen; Page_Load adds its absolute value to every bar's
    ''' left position, so a negative offset shifts all bars right by the same amount.
    ''' </summary>
    Dim intMinOffset As Integer = 0

    Public oUtils1 As New utils1                            ' Utils1 class - utility functions
    Dim oSecurityCheck As New SecurityCheck                 ' Security check object
    Public oGlobalSettings As New GlobalSettings            ' Global settings object
    Dim dsChangeRequests As New Data.DataSet                ' Data set used to contain change request information
    ''' <summary>
    ''' Holds the page's own request after the first lookup, but GetChildChangeRequests reuses it
    ''' for every child, so once the children are loaded its fields describe the last child fetched.
    ''' </summary>
    Dim oChangeRequestDetails As New ChangeRequestDetails  ' Change Request class
    ''' <summary>
    ''' One-based VB Collection filled by AddRow in table-row order, so item i matches table row i,
    ''' with row 0 being the header.
    ''' </summary>
    Dim oChangeRequestTimelines As New Collection           ' Collection of ChangeRequestTimeline objects
    ''' <summary>
    ''' A Date set to Nothing is DateTime.MinValue, which AddRowToDataTable treats as unset; after
    ''' the rows are collected it holds the earliest DateEntered among them.
    ''' </summary>
    Dim datRoot As Date = Nothing                           ' First Date encountered (used as a size reference)

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim bolIsValidUser As Boolean = False                       ' Is user valid?
        Dim intResolution As Integer = 0                            ' Timeline resolution
        Dim intUserID As Integer = 0                                ' User ID
        Dim intChangeRequestID As Integer = 0                       ' Change request ID
        Dim intBreakLinkChangeRequestID As Integer = 0
        Dim i As Integer = 0
        Dim strError As String = String.Empty                       ' Error message

        intRegion = oGlobalSettings.Region                          ' Set Region
        oChangeRequestDetails.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString

        ' Run security check
        If oSecurityCheck.RunCheck() Then
            ' The ID is also written to the page in the next step; a failed check redirects, and
            ' the default Response.Redirect overload ends the response, so -1 is not used further.
            intUserID = oSecurityCheck.UserID
        Else
            intUserID = -1
            Response.Redirect("denied.aspx")
        End If
        ltUserID.Text = intUserID.ToString                          ' Sets userID on page (used by JavaScript functions)

        ' Initialize dataset that will contain the change requests
        dsChangeRequests.Clear()
        ' Rows are added in chart order: the parent, then the current request, then descendants
        ' depth-first. The column names must match the ones read in AddRowToDataTable and AddRow.
        Dim dt As New DataTable("ChangeRequests")
        dt.Columns.Add("ChangeRequestID", Type.GetType("System.Int32"))
        dt.Columns.Add("ChangeRequestPID", Type.GetType("System.Int32"))
        dt.Columns.Add("Subject", Type.GetType("System.String"))
        dt.Columns.Add("DateEntered", Type.GetType("System.DateTime"))
        dt.Columns.Add("DueDate", Type.GetType("System.DateTime"))
        dt.Columns.Add("Status", Type.GetType("System.String"))
        dsChangeRequests.Tables.Add(dt)

        ' Checks if page posted back via query string or form post
        If (Not Page.IsPostBack) Then
            ' The first visit takes the ID from the query string. Postbacks use the hidden fields
            ' that the end of Page_Load rewrites each time. Assigning the string to an Integer
            ' relies on implicit conversion.
            If IsNumeric(Request.QueryString("changerequestid")) Then
                intChangeRequestID = Request.QueryString("changerequestid")
            End If
        Else
            If IsNumeric(hdnChangeRequestID.Value) Then
                intChangeRequestID = hdnChangeRequestID.Value
            End If
            ' The break-link field is reset to "0" at the end of every load, so a posted break
            ' request is acted on once.
            If IsNumeric(hdnBreakLinkChangeRequestID.Value) Then
                intBreakLinkChangeRequestID = hdnBreakLinkChangeRequestID.Value
            End If
        End If

        ' ------------------------------------------------------------------
        ' Get Change Request Details
        ' ------------------------------------------------------------------
        bolIsValidUser = False
        oChangeRequestDetails.ChangeRequestID = intChangeRequestID
        ' A successful lookup counts both as proof that the request exists and as the
        ' user-validity check; the hidden field keeps the ID for the next postback.
        If oChangeRequestDetails.GetChangeRequestDetails Then
            bolIsValidUser = True
            hdnChangeRequestID.Value = intChangeRequestID.ToString
        End If

        ' An ID of 0 covers both a missing parameter and a non-numeric one, since in both cases
        ' intChangeRequestID keeps its default.
        If intChangeRequestID = 0 Or Not bolIsValidUser Then Response.Redirect("denied.aspx")

        ' -----------------------------------------------------------------------------------------
        ' Checks for link breaks
        ' -----------------------------------------------------------------------------------------
        If intBreakLinkChangeRequestID > 0 AndAlso IsInShownTree(intBreakLinkChangeRequestID, intChangeRequestID, oChangeRequestDetails.ChangeRequestPID) Then
            ' Example: the current request is 10 with parent 5, and 10's link is broken.
            ' IsInShownTree(10, 10, 5) returns True, 10's ChangeRequestPID becomes 0, and the
            ' reload below clears the PID, so the parent row is no longer drawn.
            BreakChangeRequestLink(intBreakLinkChangeRequestID)
            oChangeRequestDetails.GetChangeRequestDetails()
        End If

        ' -----------------------------------------------------------------------------------------
        ' Get resolution
        ' -----------------------------------------------------------------------------------------
        intResolution = 1                                       ' Defaults printout to Minutes
        ' Resolution comes only from the query string, even on postback. Values outside 1 to 4
        ' leave the select without a chosen item, and AddRow then matches no case, so the output
        ' stays in minutes.
        If IsNumeric(Request.QueryString("displayres")) Then        ' If display resolution passed
            intResolution = Request.QueryString("displayres")       ' Change resolution to selected
        End If

        ' Create table
        Dim oTable As New HtmlTable
        oTable.ID = "tblChartDependencies"
        oTable.Border = 1
        oTable.CellSpacing = 0
        oTable.CellPadding = 2
        oTable.Width = "10000"
        oTable.Attributes.Add("class", "datagrid")
        oTable.Attributes.Add("style", "background-color:White;border-width:1px;border-style:solid;border-collapse:collapse;")

        ' Create headers
        Dim oHeaderRow As New HtmlTableRow
        oHeaderRow.Attributes.Add("class", "datagridHeader")
        Dim oHeaderCell As New HtmlTableCell
        oHeaderCell.Align = "left"
        oHeaderCell.VAlign = "top"
        oHeaderCell.Width = "20"
        oHeaderCell.NoWrap = True
        oHeaderCell.InnerHtml = ""
        oHeaderCell.Attributes.Add("class", "datagridHeader")
        oHeaderRow.Cells.Add(oHeaderCell)
        oHeaderCell = New HtmlTableCell
        oHeaderCell.Align = "left"
        oHeaderCell.VAlign = "top"
        oHeaderCell.Width = "100"
        oHeaderCell.NoWrap = True
        oHeaderCell.InnerHtml = (oGlobalSettings.SysLabels("SysLabel42"))
        oHeaderCell.Attributes.Add("class", "datagridHeader")
        oHeaderRow.Cells.Add(oHeaderCell)
        oHeaderCell = New HtmlTableCell
        oHeaderCell.Align = "left"
        oHeaderCell.VAlign = "top"
        oHeaderCell.Width = "70"
        oHeaderCell.NoWrap = True
        oHeaderCell.InnerHtml = "Status"
        oHeaderCell.Attributes.Add("class", "datagridHeader")
        oHeaderRow.Cells.Add(oHeaderCell)
        oHeaderCell = New HtmlTableCell
        oHeaderCell.Align = "left"
        oHeaderCell.VAlign = "top"
        oHeaderCell.Width = "200"
        oHeaderCell.NoWrap = True
        oHeaderCell.InnerHtml = (oGlobalSettings.SysLabels("SysLabel3"))
        oHeaderCell.Attributes.Add("class", "datagridHeader")
        oHeaderRow.Cells.Add(oHeaderCell)
        oHeaderCell = New HtmlTableCell
        oHeaderCell.Align = "left"
        oHeaderCell.VAlign = "top"
        oHeaderCell.Width = "100"
        oHeaderCell.NoWrap = True
        oHeaderCell.InnerHtml = "Date Logged"
        oHeaderCell.Attributes.Add("class", "datagridHeader")
        oHeaderRow.Cells.Add(oHeaderCell)
        oHeaderCell = New HtmlTableCell
        oHeaderCell.Align = "left"
        oHeaderCell.VAlign = "top"
        oHeaderCell.Width = "100"
        oHeaderCell.NoWrap = True
        oHeaderCell.InnerHtml = "Due Date"
        oHeaderCell.Attributes.Add("class", "datagridHeader")
        oHeaderRow.Cells.Add(oHeaderCell)

        oHeaderCell = New HtmlTableCell
        oHeaderCell.Align = "left"
        oHeaderCell.VAlign = "top"
        oHeaderCell.Width = "100%"
        oHeaderCell.InnerHtml = "Time Line&nbsp;"
        oHeaderCell.Attributes.Add("class", "datagridHeader")

        ' The option values 1 to 4 are the same codes AddRow's resolution Select Case uses; a
        ' change calls the client-side cmdSetResolution function.
        Dim oResolutionSelect As New HtmlSelect
        oResolutionSelect.Items.Add(New ListItem("Minutes", "1"))
        oResolutionSelect.Items.Add(New ListItem("Hours", "2"))
        oResolutionSelect.Items.Add(New ListItem("Days", "3"))
        oResolutionSelect.Items.Add(New ListItem("Weeks", "4"))
        If intResolution >= 1 And intResolution <= 4 Then
            oResolutionSelect.SelectedIndex = intResolution - 1
        End If
        oResolutionSelect.Name = "lstDisplayRes"
        oResolutionSelect.ID = "lstDisplayRes"
        oResolutionSelect.Attributes.Add("onchange", "cmdSetResolution();")
        oHeaderCell.Controls.Add(oResolutionSelect)

        oHeaderRow.Cells.Add(oHeaderCell)
        oTable.Rows.Add(oHeaderRow)

        ' A separate details object is used so that oChangeRequestDetails still describes the
        ' current request when its own row is added next. A parent that fails to load is left out
        ' of the chart.
        If oChangeRequestDetails.ChangeRequestPID <> 0 Then
            Dim oChangeRequestDetailsPID As New ChangeRequestDetails
            oChangeRequestDetailsPID.ConnectionString = oGlobalSettings.ConnectionString
            oChangeRequestDetailsPID.ChangeRequestID = oChangeRequestDetails.ChangeRequestPID
            If oChangeRequestDetailsPID.GetChangeRequestDetails Then
                'Parent
                AddRowToDataTable(oChangeRequestDetailsPID, dt)
            End If
            oChangeRequestDetailsPID = Nothing
        End If

        'Current
        AddRowToDataTable(oChangeRequestDetails, dt)

        'Children
        GetChildChangeRequests(intChangeRequestID, dt)

        ' Runs only after the parent, current and descendant rows are all in the table, so every
        ' AddRow call receives the final, earliest datRoot; each call also appends one timeline to
        ' oChangeRequestTimelines.
        For i = 0 To dsChangeRequests.Tables(0).Rows.Count - 1
            oTable.Rows.Add(AddRow(dsChangeRequests.Tables(0).Rows(i), datRoot, intResolution))
        Next

        Dim strStyle As String = String.Empty
        Dim strTitle As String = String.Empty
        Dim intOffset As Integer = 0
        Dim intStretch As Integer = 0


        Dim NoOfTimelines As Integer = oChangeRequestTimelines.Count
        ' Starts at 1 because the Collection is one-based and table row 0 is the header, so
        ' timeline i is placed in data row i.
        For i = 1 To NoOfTimelines

            Dim p As New Panel                          ' Panel object
            Dim l As New Label
            ' Worked example in minutes: if the root was logged at 09:00 and a child was logged at
            ' 11:30 and due at 13:00, the offset is 150 and the duration is 90, giving left 150px
            ' and width 90px when intMinOffset is 0.
            intOffset = Math.Abs(intMinOffset) + CType(oChangeRequestTimelines.Item(i), ChangeRequestTimeline).Offset
            intStretch = CType(oChangeRequestTimelines.Item(i), ChangeRequestTimeline).Duration
            strStyle = "position: relative; top: 0px; left: " & intOffset.ToString & "px; width:" & intStretch.ToString & "px; HEIGHT: 30px; BORDER:1px solid buttonface;"
            p.Attributes.Add("style", strStyle)
            p.Attributes.Add("class", "timeline")
            ' The tooltip shows the parent ID and the subject; the visible label inside the bar is
            ' the request's own ID.
            strTitle = "Parent: " & CType(oChangeRequestTimelines.Item(i), ChangeRequestTimeline).ChangeRequestPID.ToString & vbCrLf & _
                       CStr(oGlobalSettings.SysLabels("SysLabel3")) & ": " & CType(oChangeRequestTimelines.Item(i), ChangeRequestTimeline).ChangeRequest
            p.Attributes.Add("title", strTitle)
            l.Text = CType(oChangeRequestTimelines.Item(i), ChangeRequestTimeline).ChangeRequestID.ToString
            p.Controls.Add(l)
            ' Cell index 6 is the seventh cell, the empty timeline cell that AddRow adds last in
            ' each row.
            oTable.Rows.Item(i).Cells.Item(6).Controls.Add(p)
        Next

        ' Add table to placeholder
        plcChart.Controls.Add(oTable)

        ' Stores the current ID for the next postback and clears the break-link ID so a later
        ' postback does not break the same link again.
        hdnChangeRequestID.Value = intChangeRequestID.ToString
        hdnBreakLinkChangeRequestID.Value = "0"
        Page.DataBind()

    End Sub

    ''' <summary>
    ''' Counts the direct children only, meaning rows whose ChangeRequestPID equals the given ID; it
    ''' returns 0 when the query yields no row.
    ''' </summary>
    Public Function GetChildCount(ByVal intChangeRequestID As Integer) As Integer
        Dim strSQL As String = String.Empty ' SQL string
        Dim intCount As Integer = 0
        intCount = 0

        strSQL = "SELECT Count(ChangeRequestID) AS NumChangeRequests FROM tbl_ChangeRequests WHERE ChangeRequestPID = " & intChangeRequestID.ToString
        Dim DB As Database
        DB = New SqlDatabase(strConnect)
        Dim dr As SqlDataReader = DB.ExecuteReader(CommandType.Text, strSQL)
        If dr.Read() Then
            intCount = dr("NumChangeRequests")
        End If
        dr.Close()
        dr = Nothing

        Return intCount

    End Function

    ''' <summary>
    ''' Adds descendants depth-first: each child's row goes in before its own children, so a
    ''' grandchild appears directly under its parent. The Select check skips IDs already in the
    ''' table, which also stops the recursion if parent links loop back to a request already shown.
    ''' </summary>
    Public Sub GetChildChangeRequests(ByVal intChangeRequestID As Integer, ByVal dt As Data.DataTable)
        Dim strSQL As String = String.Empty ' SQL string
        Dim intChangeRequestID2 As Integer = 0
        Dim bolChildrenDone As Boolean = False
        Dim DB As Database
        DB = New SqlDatabase(strConnect)

        ' Creates a datareader and gets the child change requests
        strSQL = "SELECT ChangeRequestID FROM tbl_ChangeRequests WHERE ChangeRequestPID = " & intChangeRequestID.ToString & ""
        Dim dr As SqlDataReader = DB.ExecuteReader(CommandType.Text, strSQL)
        While dr.Read()
            intChangeRequestID2 = dr("ChangeRequestID")
            ' Overwrites the page-level details object; Page_Load does not read its fields after
            ' this method runs.
            oChangeRequestDetails.ChangeRequestID = intChangeRequestID2

            Dim selectExpression As String = ""
            selectExpression = "ChangeRequestID = " & intChangeRequestID2.ToString
            bolChildrenDone = False
            ' dsChangeRequests.Tables(0) is the same table as dt, so this also finds the parent
            ' and current rows added before the descent started.
            If dsChangeRequests.Tables(0).Select(selectExpression).Length <> 0 Then
                bolChildrenDone = True
            End If

            If Not (bolChildrenDone) Then
                ' A child whose details fail to load is skipped together with its whole subtree.
                If oChangeRequestDetails.GetChangeRequestDetails() Then
                    AddRowToDataTable(oChangeRequestDetails, dt)
                    'Add children of child
                    GetChildChangeRequests(intChangeRequestID2, dt)
                End If
            End If

        End While
        dr.Close()
        dr = Nothing
    End Sub

    ''' <summary>
    ''' Copies the details into a new row and keeps datRoot at the earliest DateEntered seen; it
    ''' always returns True.
    ''' </summary>
    Public Function AddRowToDataTable(ByVal oChangeRequestDetails As ChangeRequestDetails, ByVal dt As Data.DataTable) As Boolean

        Dim datColumns As Data.DataRow = dt.NewRow
        datColumns("ChangeRequestID") = oChangeRequestDetails.ChangeRequestID
        datColumns("ChangeRequestPID") = oChangeRequestDetails.ChangeRequestPID
        datColumns("Subject") = oChangeRequestDetails.ChangeRequest
        datColumns("DateEntered") = oChangeRequestDetails.DateEntered
        datColumns("DueDate") = oChangeRequestDetails.DueDate
        datColumns("Status") = oChangeRequestDetails.ChangeRequestStatus
        dt.Rows.Add(datColumns)

        ' Example: rows entered at 10:00, then 09:00, then 11:00 leave datRoot at 09:00. The first
        ' row sets it, and each later one replaces it only if it is earlier.
        If datRoot = Nothing Then
            datRoot = oChangeRequestDetails.DateEntered
        Else
            ' A negative difference in seconds means this entry is earlier than the current root.
            If DateDiff(DateInterval.Second, datRoot, oChangeRequestDetails.DateEntered) < 0 Then
                datRoot = oChangeRequestDetails.DateEntered
            End If
        End If
        Return True

    End Function

    ''' <summary>
    ''' Builds one seven-cell row: the break-link icon, ID, status, subject, date logged, due date
    ''' and an empty timeline cell. It also records the bar's offset and duration. The datRoot
    ''' parameter hides the field of the same name, and Page_Load passes the field's final value.
    ''' </summary>
    Public Function AddRow(ByVal dr As System.Data.DataRow, ByVal datRoot As DateTime, ByVal intResolution As Integer) As HtmlTableRow

        Dim oRow As HtmlTableRow
        Dim oCell As HtmlTableCell

        Dim strDateLogged As String = String.Empty
        Dim strDueDate As String = String.Empty
        Dim intOffset As Integer = 0
        Dim intDuration As Integer = 0

        Dim datDateLogged As Date = dr("DateEntered")
        Dim datDueDate As Date = dr("DueDate")
        Dim oChangeRequestTimeline As ChangeRequestTimeline

        ' The date order and the 12-hour or 24-hour clock depend on the region; any region not
        ' listed uses the same format as CET.
        Select Case intRegion
            Case RateRegion.UnitedStates
                strDateLogged = Format(datDateLogged, "MM/dd/yyyy") & "<br>" & Format(datDateLogged, "HH:mm:ss")
                strDueDate = Format(datDueDate, "MM/dd/yyyy") & "<br>" & Format(datDueDate, "HH:mm:ss")
            Case RateRegion.UnitedKingdom
                strDateLogged = Format(datDateLogged, "dd/MM/yyyy") & "<br>" & Format(datDateLogged, "HH:mm:ss")
                strDueDate = Format(datDueDate, "dd/MM/yyyy") & "<br>" & Format(datDueDate, "HH:mm:ss")
            Case RateRegion.PST
                strDateLogged = Format(datDateLogged, "MM/dd/yyyy") & "<br>" & Format(datDateLogged, "h:mm:ss tt")
                strDueDate = Format(datDueDate, "MM/dd/yyyy") & "<br>" & Format(datDueDate, "h:mm:ss tt")
            Case RateRegion.CET
                strDateLogged = Format(datDateLogged, "dd/MM/yyyy") & "<br>" & Format(datDateLogged, "h:mm:ss tt")
                strDueDate = Format(datDueDate, "dd/MM/yyyy") & "<br>" & Format(datDueDate, "h:mm:ss tt")
            Case Else       ' defaults to CET
                strDateLogged = Format(datDateLogged, "dd/MM/yyyy") & "<br>" & Format(datDateLogged, "h:mm:ss tt")
                strDueDate = Format(datDueDate, "dd/MM/yyyy") & "<br>" & Format(datDueDate, "h:mm:ss tt")
        End Select

        ' Create item row
        oRow = New HtmlTableRow
        oRow.BgColor = "#eeeeee"
        oRow.BorderColor = "#cccccc"
        oRow.Attributes.Add("class", "style1")
        ' The row ID is handed to the client-side click handlers as a quoted string.
        oRow.Attributes.Item("onclick") = "cmdRecordClick(this, '" & dr("ChangeRequestID") & "');"
        oRow.Attributes.Item("ondblclick") = "cmdRecordDblClick(this, '" & dr("ChangeRequestID") & "');"

        ' ------------------------------------------------------------------------------
        ' Create cell containing Break Link icon
        ' ------------------------------------------------------------------------------
        oCell = New HtmlTableCell
        oCell.Align = "left"
        oCell.VAlign = "top"
        ' Only rows that have a parent get the break-link icon; clicking it passes the row's ID to
        ' cmdBreakLink.
        If dr("ChangeRequestPID") <> 0 Then
            oCell.InnerHtml = "<img src=""images/break_link.png"" alt=""Click to break link"" border=""0"" hspace=""0"" vspace=""0"" onclick=""cmdBreakLink('" & _
            dr("ChangeRequestID").ToString & "')"" >"
        Else
            oCell.InnerHtml = ""
        End If
        oRow.Cells.Add(oCell)

        ' ------------------------------------------------------------------------------
        ' Create cell containing ChangeRequestID
        ' ------------------------------------------------------------------------------
        oCell = New HtmlTableCell
        oCell.Align = "left"
        oCell.VAlign = "top"
        oCell.InnerHtml = dr("ChangeRequestID").ToString
        oRow.Cells.Add(oCell)

        ' ------------------------------------------------------------------------------
        ' Create cell containing Status
        ' ------------------------------------------------------------------------------
        oCell = New HtmlTableCell
        oCell.Align = "left"
        oCell.VAlign = "top"
        ' Status and subject are HTML-encoded, unlike the date strings, which are built from fixed
        ' formats.
        oCell.InnerHtml = Server.HtmlEncode(CStr(dr("Status")))
        oRow.Cells.Add(oCell)

        ' ------------------------------------------------------------------------------
        ' Create cell containing Subject
        ' ------------------------------------------------------------------------------
        oCell = New HtmlTableCell
        oCell.Align = "left"
        oCell.VAlign = "top"
        oCell.InnerHtml = Server.HtmlEncode(CStr(dr("Subject")))
        oRow.Cells.Add(oCell)

        ' ------------------------------------------------------------------------------
        ' Create cell containing Date Logged
        ' ------------------------------------------------------------------------------
        oCell = New HtmlTableCell
        oCell.Align = "left"
        oCell.VAlign = "top"
        oCell.InnerHtml = strDateLogged
        oRow.Cells.Add(oCell)

        ' ------------------------------------------------------------------------------
        ' Create cell containing Due Date
        ' ------------------------------------------------------------------------------
        oCell = New HtmlTableCell
        oCell.Align = "left"
        oCell.VAlign = "top"
        oCell.InnerHtml = strDueDate
        oRow.Cells.Add(oCell)

        ' Both values are in whole minutes; the duration is negative if the due date is before the
        ' logged date.
        intDuration = DateDiff(DateInterval.Minute, datDateLogged, datDueDate)
        intOffset = DateDiff(DateInterval.Minute, datRoot, datDateLogged)

        ' Compared in minutes before the resolution scaling below, while Page_Load adds it to
        ' offsets that may already be scaled.
        If intOffset < intMinOffset Then
            intMinOffset = intOffset
        End If

        'Resolutions: Minutes, Hours, Days, Weeks
        Select Case intResolution
            ' Dividing with / yields a Double, and storing it in an Integer rounds to the nearest
            ' even number on a tie. For example, an offset of 150 minutes in hours is 2.5, which
            ' becomes 2, and a duration of 90 minutes becomes 1.5, which becomes 2.
            Case 2      'Hours
                intDuration = intDuration / 60
                intOffset = intOffset / 60
            Case 3      'Days
                intDuration = intDuration / 1440
                intOffset = intOffset / 1440
            Case 4      'Weeks
                intDuration = intDuration / 10080
                intOffset = intOffset / 10080
            Case 1      'Minutes
                'Already done
        End Select

        ' Appended in the same order as the rows Page_Load adds to the table, which lets the later
        ' loop match them by index.
        oChangeRequestTimeline = New ChangeRequestTimeline
        oChangeRequestTimeline.ChangeRequestID = dr("ChangeRequestID")
        oChangeRequestTimeline.ChangeRequestPID = dr("ChangeRequestPID")
        oChangeRequestTimeline.ChangeRequest = dr("Subject")
        oChangeRequestTimeline.Offset = intOffset
        oChangeRequestTimeline.Duration = intDuration
        oChangeRequestTimelines.Add(oChangeRequestTimeline)

        ' ------------------------------------------------------------------------------
        ' Create cell containing timeline space (populated during javascript processing)
        ' ------------------------------------------------------------------------------
        oCell = New HtmlTableCell
        ' Left empty here; Page_Load later places this row's timeline panel in this cell, index 6.
        oCell.Align = "left"
        oCell.VAlign = "top"
        oCell.InnerHtml = ""
        oRow.Cells.Add(oCell)

        Return oRow

    End Function

    ''' <summary>
    ''' Returns True if intID is the root's parent and that parent loads, or if following
    ''' ChangeRequestPID upward from intID reaches intRootID. Example: with root 10, child 12 and
    ''' grandchild 15, the walk goes 15, 12, 10 and returns True. An unrelated 20 with parent 0 ends
    ''' the loop and returns False.
    ''' </summary>
    Private Function IsInShownTree(ByVal intID As Integer, ByVal intRootID As Integer, ByVal intRootPID As Integer) As Boolean
        Dim oDetails As New ChangeRequestDetails
        Dim colVisited As New List(Of Integer)
        Dim intCurrentID As Integer = intID
        oDetails.ConnectionString = oGlobalSettings.ConnectionString
        If intID = intRootPID And intID <> 0 Then
            oDetails.ChangeRequestID = intID
            Return oDetails.GetChangeRequestDetails
        End If
        ' The visited list stops a loop of parent links from running forever; reaching ID 0 means
        ' the top of a chain was hit without finding the root.
        Do While intCurrentID <> 0 And Not colVisited.Contains(intCurrentID)
            If intCurrentID = intRootID Then Return True
            colVisited.Add(intCurrentID)
            oDetails.ChangeRequestID = intCurrentID
            ' A request that cannot be loaded ends the walk with False rather than following a
            ' stale parent ID.
            If Not oDetails.GetChangeRequestDetails Then Return False
            intCurrentID = oDetails.ChangeRequestPID
        Loop
        Return False
    End Function

    ''' <summary>
    ''' Detaches the request from its parent by setting ChangeRequestPID to 0, and returns True when
    ''' at least one row changed; Page_Load does not check the result.
    ''' </summary>
    Public Function BreakChangeRequestLink(ByVal intBreakLinkChangeRequestID As Integer) As Boolean
        Dim strSQL As String = String.Empty
        Dim DB As Database
        DB = New SqlDatabase(strConnect)
        Dim affectedRows As Integer
        Dim result As Boolean

        strSQL = "UPDATE tbl_ChangeRequests SET ChangeRequestPID = 0 WHERE ChangeRequestID = " & intBreakLinkChangeRequestID.ToString
        affectedRows = DB.ExecuteNonQuery(CommandType.Text, strSQL)
        If affectedRows > 0 Then result = True Else result = False
        Return result
    End Function

End Class

''' <summary>
''' Carries what Page_Load needs to draw one bar: the IDs and subject for the label and tooltip, and
''' Offset and Duration in units of the chosen resolution, which are used directly as pixels.
''' </summary>
Public Class ChangeRequestTimeline
    Dim _intChangeRequestID As Integer
    Public Property ChangeRequestID() As Integer
        Get
            Return _intChangeRequestID
        End Get
        Set(ByVal Value As Integer)
            _intChangeRequestID = Value
        End Set
    End Property

    Dim _intChangeRequestPID As Integer
    Public Property ChangeRequestPID() As Integer
        Get
            Return _intChangeRequestPID
        End Get
        Set(ByVal Value As Integer)
            _intChangeRequestPID = Value
        End Set
    End Property

    Dim _intOffset As Integer
    Public Property Offset() As Integer
        Get
            Return _intOffset
        End Get
        Set(ByVal Value As Integer)
            _intOffset = Value
        End Set
    End Property

    Dim _intDuration As Integer
    Public Property Duration() As Integer
        Get
            Return _intDuration
        End Get
        Set(ByVal Value As Integer)
            _intDuration = Value
        End Set
    End Property

    Dim _strChangeRequest As String
    Public Property ChangeRequest() As String
        Get
            Return _strChangeRequest
        End Get
        Set(ByVal Value As String)
            _strChangeRequest = Value
        End Set
    End Property

End Class
