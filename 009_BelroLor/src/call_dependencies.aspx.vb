' Shows a call together with its parent and all of its descendants as an HTML table with one
' timeline bar per call, and lets the user detach a call from its parent. Page_Load checks access
' and the call ID and may break a link. It then fills one shared DataTable in the order parent,
' call, descendants, through AddRowToDataTable and the recursive GetChildCalls, which also track
' the earliest entry date in datRoot. AddRow turns each data row into a table row and queues a
' Timeline holding its offset from datRoot and its duration in the chosen unit. Page_Load then
' places one bar per Timeline into the last cell of the matching row, so rows and timelines must
' stay in the same order.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class call_dependencies
    Inherits Global.System.Web.UI.Page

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

    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Used by the methods that run SQL directly; CallDetails objects are given
    ''' oGlobalSettings.ConnectionString instead.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Date display style read from settings in Page_Load; AddRow uses it to pick the date and time
    ''' formats.
    ''' </summary>
    Dim intRegion As Integer = 0
    ''' <summary>
    ''' Smallest raw minute offset seen by AddRow; its absolute value is added to every bar's left
    ''' position.
    ''' </summary>
    Dim intMinOffset As Int32 = 0 'can be negative
    Public oUtils1 As New utils1
    Dim oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' Holds the single "Calls" table built in Page_Load; GetChildCalls checks Tables(0) of this
    ''' set for calls already listed.
    ''' </summary>
    Dim dsCalls As New DataSet
    ''' <summary>
    ''' Starts as the requested call, but GetChildCalls reuses it to load each child, so it holds
    ''' the requested call only until that runs.
    ''' </summary>
    Dim oCallDetails As New CallDetails
    ''' <summary>
    ''' One Timeline per data row, in row order; a VB Collection is 1-based, so item i belongs to
    ''' HTML table row i, right after the header at row 0.
    ''' </summary>
    Dim oTimelines As New Collection
    ''' <summary>
    ''' Earliest DateEntered of all rows added; its default, Date.MinValue, means no row has been
    ''' added yet.
    ''' </summary>
    Dim datRoot As DateTime

    ''' <summary>
    ''' Runs on every request and rebuilds the whole table each time, since the table is created in
    ''' code and added to the placeholder anew.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim blnSuccess As Boolean = False
        Dim intResolution As Integer = 0
        Dim intUserID As Integer = 0
        Dim intCallID As Integer = 0
        Dim intBreakLinkCallID As Integer = 0
        Dim i As Integer = 0
        Dim strLinkCallIDs As String = String.Empty

        intRegion = oGlobalSettings.Region

        'assign global settings to child objects
        oCallDetails.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString

        'check security
        If oSecurityCheck.RunCheck Then
            intUserID = oSecurityCheck.UserID
        Else
            intUserID = -1
            ' With the one-argument Redirect the response ends here, so the code below runs only
            ' for a user who passed the check.
            Response.Redirect("denied.aspx")
        End If

        ltUserID.Text = intUserID.ToString

        ' Clears the rows of any tables already in the set; the Calls table is then created and
        ' added for this request.
        dsCalls.Clear()
        Dim NewTable As New DataTable("Calls")

        'create columns for table
        NewTable.Columns.Add("CallID", Type.GetType("System.Int32"))
        NewTable.Columns.Add("CallPID", Type.GetType("System.Int32"))
        NewTable.Columns.Add("Subject", Type.GetType("System.String"))
        NewTable.Columns.Add("DateEntered", Type.GetType("System.DateTime"))
        NewTable.Columns.Add("DueDate", Type.GetType("System.DateTime"))
        NewTable.Columns.Add("Status", Type.GetType("System.String"))

        'add table to dataset
        dsCalls.Tables.Add(NewTable)

        ' The first request takes the call ID from the query string; postbacks take it, and any
        ' link to break, from the hidden fields this method writes at its end.
        If Not Page.IsPostBack Then

            'pull call details
            If IsNumeric(Request.QueryString("callid")) Then
                intCallID = CInt(Request.QueryString("callid"))
            End If
        Else
            ' Non-numeric hidden values leave the IDs at 0, which rejects the page or skips the
            ' link break.
            If IsNumeric(hdnCallID.Value) Then intCallID = CInt(hdnCallID.Value)
            If IsNumeric(hdnBreakLinkCallID.Value) Then intBreakLinkCallID = CInt(hdnBreakLinkCallID.Value)
        End If

        'pull call details
        blnSuccess = False
        oCallDetails.CallID = intCallID

        ' A failed lookup leaves blnSuccess False, and an ID of 0 means no usable ID was given, so
        ' both cases redirect away.
        If oCallDetails.GetCallDetails() Then
            blnSuccess = True
            hdnCallID.Value = intCallID.ToString
        End If

        'trivial rejection
        If intCallID = 0 Or Not blnSuccess Then
            Response.Redirect("denied.aspx")
        End If

        'break link
        If intBreakLinkCallID > 0 AndAlso IsInShownTree(intBreakLinkCallID) Then
            BreakCallLink(intBreakLinkCallID)
            oCallDetails.GetCallDetails()
        End If

        'display resolution
        intResolution = 1
        ' Resolution 1 to 4 means minutes, hours, days or weeks; any other number leaves the
        ' dropdown's selection unset, and AddRow treats it as minutes.
        If IsNumeric(Request.QueryString("displayres")) Then
            intResolution = CInt(Request.QueryString("displayres"))
        End If

        ' Seven columns are defined below. The timeline is the seventh, at index 6, and both the
        ' bar loop and AddRow rely on that position.
        Dim oHtmlTable As New HtmlControls.HtmlTable
        Dim oHtmlTableRow As HtmlControls.HtmlTableRow
        Dim oHtmlTableCell As HtmlControls.HtmlTableCell

        oHtmlTable.ID = "tblChartDependencies"
        oHtmlTable.Border = 1
        oHtmlTable.CellSpacing = 0
        oHtmlTable.CellPadding = 2
        oHtmlTable.Width = "10000"

        oHtmlTable.Attributes.Add("class", "datagrid")
        oHtmlTable.Attributes.Add("style", "background-color:White;border-width:1px;border-style:solid;border-collapse:collapse;")

        'create header row
        oHtmlTableRow = New HtmlControls.HtmlTableRow()
        oHtmlTableRow.Attributes.Add("class", "datagridHeader")

        'create and add header cell
        oHtmlTableCell = New HtmlControls.HtmlTableCell
        oHtmlTableCell.Align = "left"
        oHtmlTableCell.VAlign = "top"
        oHtmlTableCell.Width = "20"
        oHtmlTableCell.NoWrap = True
        oHtmlTableCell.InnerHtml = ""
        oHtmlTableCell.Attributes.Add("class", "datagridHeader")
        oHtmlTableRow.Cells.Add(oHtmlTableCell)

        'create and add header cell
        oHtmlTableCell = New HtmlControls.HtmlTableCell
        oHtmlTableCell.Align = "left"
        oHtmlTableCell.VAlign = "top"
        oHtmlTableCell.Width = "100"
        oHtmlTableCell.NoWrap = True
        oHtmlTableCell.InnerHtml = oGlobalSettings.SysLabels("SysLabel2")
        oHtmlTableCell.Attributes.Add("class", "datagridHeader")
        oHtmlTableRow.Cells.Add(oHtmlTableCell)

        'create and add header cell
        oHtmlTableCell = New HtmlControls.HtmlTableCell
        oHtmlTableCell.Align = "left"
        oHtmlTableCell.VAlign = "top"
        oHtmlTableCell.Width = "70"
        oHtmlTableCell.NoWrap = True
        oHtmlTableCell.InnerHtml = "Status"
        oHtmlTableCell.Attributes.Add("class", "datagridHeader")
        oHtmlTableRow.Cells.Add(oHtmlTableCell)

        'create and add header cell
        oHtmlTableCell = New HtmlControls.HtmlTableCell
        oHtmlTableCell.Align = "left"
        oHtmlTableCell.VAlign = "top"
        oHtmlTableCell.Width = "200"
        oHtmlTableCell.NoWrap = True
        oHtmlTableCell.InnerHtml = oGlobalSettings.SysLabels("SysLabel3")
        oHtmlTableCell.Attributes.Add("class", "datagridHeader")
        oHtmlTableRow.Cells.Add(oHtmlTableCell)

        'create and add header cell
        oHtmlTableCell = New HtmlControls.HtmlTableCell
        oHtmlTableCell.Align = "left"
        oHtmlTableCell.VAlign = "top"
        oHtmlTableCell.Width = "100"
        oHtmlTableCell.NoWrap = True
        oHtmlTableCell.InnerHtml = "Date Logged"
        oHtmlTableCell.Attributes.Add("class", "datagridHeader")
        oHtmlTableRow.Cells.Add(oHtmlTableCell)

        'create and add header cell
        oHtmlTableCell = New HtmlControls.HtmlTableCell
        oHtmlTableCell.Align = "left"
        oHtmlTableCell.VAlign = "top"
        oHtmlTableCell.Width = "100"
        oHtmlTableCell.NoWrap = True
        oHtmlTableCell.InnerHtml = "Due Date"
        oHtmlTableCell.Attributes.Add("class", "datagridHeader")
        oHtmlTableRow.Cells.Add(oHtmlTableCell)

        'create and add header cell
        oHtmlTableCell = New HtmlControls.HtmlTableCell
        oHtmlTableCell.Align = "left"
        oHtmlTableCell.VAlign = "top"
        oHtmlTableCell.Width = "100%"
        oHtmlTableCell.InnerHtml = "Time Line&nbsp;"
        oHtmlTableCell.Attributes.Add("class", "datagridHeader")

        ' Changing this list calls the client function cmdSetResolution; its values 1 to 4 match
        ' the resolution cases in AddRow.
        Dim oHtmlSelect As New HtmlControls.HtmlSelect

        oHtmlSelect.Items.Add(New ListItem("Minutes", "1"))
        oHtmlSelect.Items.Add(New ListItem("Hours", "2"))
        oHtmlSelect.Items.Add(New ListItem("Days", "3"))
        oHtmlSelect.Items.Add(New ListItem("Weeks", "4"))
        If intResolution >= 1 And intResolution <= 4 Then oHtmlSelect.SelectedIndex = intResolution - 1

        oHtmlSelect.Name = "lstDisplayRes"
        oHtmlSelect.ID = "lstDisplayRes"
        oHtmlSelect.Attributes.Add("onchange", "cmdSetResolution();")

        oHtmlTableCell.Controls.Add(oHtmlSelect)

        oHtmlTableRow.Cells.Add(oHtmlTableCell)

        'add row
        oHtmlTable.Rows.Add(oHtmlTableRow)

        'add parent call for detail
        If oCallDetails.CallPID <> 0 Then
            Dim oCD As New CallDetails
            oCD.ConnectionString = oGlobalSettings.ConnectionString
            oCD.CallID = oCallDetails.CallPID
            If oCD.GetCallDetails Then 'add call to dataset
                AddRowToDataTable(oCD, NewTable)
            End If
            oCD = Nothing
        End If

        ' The requested call is added before its descendants, so GetChildCalls finds it in the
        ' table and does not add it again if a cycle leads back to it.
        AddRowToDataTable(oCallDetails, NewTable)

        ' After this call, oCallDetails no longer holds the requested call.
        GetChildCalls(intCallID, NewTable)

        ' Start Loop
        For i = 0 To dsCalls.Tables(0).Rows.Count - 1
            oHtmlTable.Rows.Add(AddRow(dsCalls.Tables(0).Rows(i), datRoot, intResolution))
        Next 'i

        Dim strTemp As String = String.Empty
        Dim strTitle As String = String.Empty
        Dim intLeft As Int32 = 0
        Dim intWidth As Int32 = 0


        ' Timeline i pairs with table row i because the header sits at row 0 and AddRow queued one
        ' timeline per data row in the same order.
        For i = 1 To oTimelines.Count()

            With CType(oTimelines(i), Timeline)

                'append difference + offset

                Dim oSpan As New Panel
                Dim oSpan2 As New Label

                ' Offset and Duration are already in the chosen unit and are used as pixels. At
                ' resolution 2, a call entered 180 minutes after datRoot and due 2880 minutes
                ' after entry gets left 3 px plus the absolute value of intMinOffset, and width 48
                ' px.
                intLeft = CInt(Math.Abs(intMinOffset) + .Offset)
                intWidth = CInt(.Duration)
                ' Relative positioning moves the bar right by intLeft pixels from its normal place
                ' in the cell.
                strTemp = "position: relative; top: 0px; left: " & intLeft.ToString & "px; width:" & intWidth.ToString & "px; HEIGHT: 30px; BORDER:1px solid buttonface;"

                oSpan.Attributes.Add("style", strTemp)
                oSpan.Attributes.Add("class", "timeline")

                ' The tooltip shows the parent ID on one line and the labelled subject on the
                ' next.
                strTitle = "Parent: " & .CallPID.ToString & vbCrLf & CStr(oGlobalSettings.SysLabels("SysLabel3")) & ": " & .Problem
                oSpan.Attributes.Add("title", strTitle)

                oSpan2.Text = .CallID.ToString

                oSpan.Controls.Add(oSpan2)

                ' Cells(6) is the timeline cell that AddRow left empty.
                oHtmlTable.Rows(i).Cells(6).Controls.Add(oSpan)

            End With

        Next 'i

        'write table to place holder
        plcChart.Controls.Add(oHtmlTable)

        ' Resetting the break-link field to 0 keeps the next postback from detaching the same call
        ' again.
        hdnCallID.Value = intCallID.ToString
        hdnBreakLinkCallID.Value = "0"

        Page.DataBind()

    End Sub

    ''' <summary>
    ''' Counts only the direct children of the call; returns 0 when there are none or no row is
    ''' read.
    ''' </summary>
    Public Function GetChildCount(ByVal intCallID As Int32) As Int32

        Dim strSQL As String = String.Empty
        Dim intCount As Int32 = 0

        intCount = 0

        strSQL = "SELECT Count(CallID) AS NumCalls FROM tbl_Calls WHERE CallPID = " & intCallID.ToString

        Dim oDatabase As Database = New SqlDatabase(strConnect)
        Dim oDataReader As SqlClient.SqlDataReader = CType(oDatabase.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)

        If oDataReader.Read() Then
            intCount = CInt(oDataReader("NumCalls"))
        End If

        oDataReader.Close()
        oDataReader = Nothing

        Return intCount

    End Function

    ''' <summary>
    ''' Adds every descendant of intCallID to dt depth first, each child followed by its own
    ''' subtree. The duplicate check reads dsCalls.Tables(0), so dt must be that table for it to
    ''' work. Each recursion level keeps its own reader open while its children are loaded.
    ''' </summary>
    Public Sub GetChildCalls(ByVal intCallID As Int32, ByVal dt As DataTable)

        Dim strSQL As String = String.Empty
        Dim intChildCallID As Integer = 0
        Dim oDatabase As Database = New SqlDatabase(strConnect)
        Dim oDataReader As SqlClient.SqlDataReader
        Dim blnHasChildren As Boolean = False
        Dim strFilter As String = String.Empty

        strSQL = "SELECT CallID FROM tbl_Calls WHERE CallPID = " & intCallID.ToString & ""

        oDataReader = CType(oDatabase.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)

        While oDataReader.Read

            intChildCallID = CInt(oDataReader("CallID"))
            oCallDetails.CallID = intChildCallID

            strFilter = ""
            strFilter = "CallID = " & intChildCallID.ToString

            ' blnHasChildren is True when a row with this CallID is already in the table. Such a
            ' call and its subtree are skipped, which stops endless recursion when links form a
            ' cycle or a call is reached twice.
            blnHasChildren = False
            If dsCalls.Tables(0).Select(strFilter).Length <> 0 Then
                blnHasChildren = True
            End If

            If blnHasChildren = False Then
                ' A child whose details fail to load is left out together with everything below
                ' it.
                If oCallDetails.GetCallDetails() Then 'add call to dataset
                    AddRowToDataTable(oCallDetails, dt)
                    GetChildCalls(intChildCallID, dt)
                End If
            End If

        End While

        oDataReader.Close()
        oDataReader = Nothing

    End Sub

    ''' <summary>
    ''' Copies the call's fields into a new row of dt and moves datRoot back to this call's
    ''' DateEntered when that is earlier than every row so far; always returns True.
    ''' </summary>
    Public Function AddRowToDataTable(ByVal oCallDetails As CallDetails, ByVal dt As DataTable) As Boolean

        Dim row As DataRow

        'Create a DataRow based on the DataTable.NewRow method.
        row = dt.NewRow

        'Store a value in each column in the new DataRow.
        row("CallID") = oCallDetails.CallID
        row("CallPID") = oCallDetails.CallPID
        row("Subject") = oCallDetails.Problem
        row("DateEntered") = oCallDetails.DateEntered
        row("DueDate") = oCallDetails.DueDate
        row("Status") = oCallDetails.CallStatus

        'Add the DataRow to the DataTable.Rows collection.
        dt.Rows.Add(row)

        ' DateDiff in seconds is negative when the new entry date is earlier than datRoot.
        If datRoot = Date.MinValue Then
            datRoot = oCallDetails.DateEntered
        Else
            If DateDiff(DateInterval.Second, datRoot, oCallDetails.DateEntered) < 0 Then datRoot = oCallDetails.DateEntered
        End If

        Return True

    End Function


    ''' <summary>
    ''' Builds the HTML row for one data row and queues its Timeline. The datRoot parameter hides
    ''' the field of the same name, and Page_Load passes that field. Rows must be built in table
    ''' order, because oTimelines and the table rows are matched by position.
    ''' </summary>
    Public Function AddRow(ByVal dr As DataRow, ByVal datRoot As DateTime, ByVal intResolution As Integer) As HtmlControls.HtmlTableRow

        Dim oHtmlTableCell As HtmlControls.HtmlTableCell
        Dim oHtmlTableRow As HtmlControls.HtmlTableRow
        Dim strDateEntered As String = String.Empty
        Dim strDueDate As String = String.Empty
        Dim intOffset As Int32 = 0
        Dim intDuration As Int32 = 0
        Dim datEntered As Date = dr("DateEntered")
        Dim datDue As Date = dr("DueDate")
        Dim oTimeline As Timeline

        ' Negative region values use a 24-hour clock, and positive or unknown ones a 12-hour clock
        ' with AM/PM; -1 and 1 put the month first, all others the day first. For example,
        ' 14:05:09 is shown as "14:05:09" or as "2:05:09 PM".
        Select Case intRegion

            Case -1  'USA

                strDateEntered = Format(datEntered, "MM/dd/yyyy") & "<br>" & Format(datEntered, "HH:mm:ss")
                strDueDate = Format(datDue, "MM/dd/yyyy") & "<br>" & Format(datDue, "HH:mm:ss")

            Case -2 'Euro

                strDateEntered = Format(datEntered, "dd/MM/yyyy") & "<br>" & Format(datEntered, "HH:mm:ss")
                strDueDate = Format(datDue, "dd/MM/yyyy") & "<br>" & Format(datDue, "HH:mm:ss")

            Case 1 'USA

                strDateEntered = Format(datEntered, "MM/dd/yyyy") & "<br>" & Format(datEntered, "h:mm:ss tt")
                strDueDate = Format(datDue, "MM/dd/yyyy") & "<br>" & Format(datDue, "h:mm:ss tt")

            Case 2 'Euro

                strDateEntered = Format(datEntered, "dd/MM/yyyy") & "<br>" & Format(datEntered, "h:mm:ss tt")
                strDueDate = Format(datDue, "dd/MM/yyyy") & "<br>" & Format(datDue, "h:mm:ss tt")

            Case Else

                strDateEntered = Format(datEntered, "dd/MM/yyyy") & "<br>" & Format(datEntered, "h:mm:ss tt")
                strDueDate = Format(datDue, "dd/MM/yyyy") & "<br>" & Format(datDue, "h:mm:ss tt")

        End Select

        'begin row definition
        oHtmlTableRow = New HtmlControls.HtmlTableRow
        oHtmlTableRow.BgColor = "#eeeeee"
        oHtmlTableRow.BorderColor = "#cccccc"
        oHtmlTableRow.Attributes.Add("class", "style1")
        ' The CallID is passed to both client handlers as a quoted string.
        oHtmlTableRow.Attributes("onclick") = "cmdRecordClick(this, '" & dr("CallID") & "');"
        oHtmlTableRow.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & dr("CallID") & "');"

        'break link icon cell
        oHtmlTableCell = New HtmlControls.HtmlTableCell
        oHtmlTableCell.Align = "left"
        oHtmlTableCell.VAlign = "top"

        ' Only calls that have a parent get the break-link icon; clicking it passes this row's
        ' CallID to cmdBreakLink.
        If dr("CallPID") <> 0 Then
            oHtmlTableCell.InnerHtml = "<img src=""images/break_link.png"" alt=""Click to break link"" border=""0"" hspace=""0"" vspace=""0"" onclick=""cmdBreakLink('" & dr("CallID").ToString & "')"" >"
        Else
            oHtmlTableCell.InnerHtml = ""
        End If

        oHtmlTableRow.Cells.Add(oHtmlTableCell)

        'call ID cell
        oHtmlTableCell = New HtmlControls.HtmlTableCell
        oHtmlTableCell.Align = "left"
        oHtmlTableCell.VAlign = "top"
        oHtmlTableCell.InnerHtml = dr("CallID").ToString
        oHtmlTableRow.Cells.Add(oHtmlTableCell)

        'call status cell
        oHtmlTableCell = New HtmlControls.HtmlTableCell
        oHtmlTableCell.Align = "left"
        oHtmlTableCell.VAlign = "top"
        oHtmlTableCell.InnerHtml = dr("Status")
        oHtmlTableRow.Cells.Add(oHtmlTableCell)

        'problem summary cell
        oHtmlTableCell = New HtmlControls.HtmlTableCell
        oHtmlTableCell.Align = "left"
        oHtmlTableCell.VAlign = "top"
        oHtmlTableCell.InnerHtml = Server.HtmlEncode(dr("Subject").ToString)
        oHtmlTableRow.Cells.Add(oHtmlTableCell)

        'date cell
        oHtmlTableCell = New HtmlControls.HtmlTableCell
        oHtmlTableCell.Align = "left"
        oHtmlTableCell.VAlign = "top"
        oHtmlTableCell.InnerHtml = strDateEntered
        oHtmlTableRow.Cells.Add(oHtmlTableCell)

        'date cell
        oHtmlTableCell = New HtmlControls.HtmlTableCell
        oHtmlTableCell.Align = "left"
        oHtmlTableCell.VAlign = "top"
        oHtmlTableCell.InnerHtml = strDueDate
        oHtmlTableRow.Cells.Add(oHtmlTableCell)

        'timeline cell
        intDuration = DateDiff(DateInterval.Minute, datEntered, datDue)
        intOffset = DateDiff(DateInterval.Minute, datRoot, datEntered)

        'get interval offset
        If intOffset < intMinOffset Then intMinOffset = intOffset

        ' CInt rounds halves to the nearest even number, so at resolution 2 an offset of 90
        ' minutes becomes 2, and one of 150 minutes also becomes 2.
        Select Case intResolution

            Case 2 'hours
                intDuration = CInt(intDuration / 60)
                intOffset = CInt(intOffset / 60)
            Case 3 'days
                intDuration = CInt(intDuration / 1440)
                intOffset = CInt(intOffset / 1440)
            Case 4 'weeks
                intDuration = CInt(intDuration / 10080)
                intOffset = CInt(intOffset / 10080)
            Case Else 'minutes

        End Select

        oTimeline = New Timeline

        oTimeline.CallID = CInt(dr("CallID"))
        oTimeline.CallPID = CInt(dr("CallPID"))
        oTimeline.Problem = CStr(dr("Subject"))
        oTimeline.Offset = intOffset
        oTimeline.Duration = intDuration

        oTimelines.Add(oTimeline)

        ' Left empty here; Page_Load adds the bar to this cell, index 6, once every row exists.
        oHtmlTableCell = New HtmlControls.HtmlTableCell
        oHtmlTableCell.Align = "left"
        oHtmlTableCell.VAlign = "top"
        oHtmlTableCell.InnerHtml = ""
        oHtmlTableRow.Cells.Add(oHtmlTableCell)

        Return oHtmlTableRow

    End Function

    ''' <summary>
    ''' Walks up the parent chain from intID and returns True for the requested call's parent, for
    ''' the call itself and for any call whose parents lead to it. For call 10 with child 11 and
    ''' grandchild 12, asking for 12 loads 12 (parent 11), then 11 (parent 10), and stops at 10 with
    ''' True. It returns False when a parent ID of 0 ends the chain, a call fails to load or an ID
    ''' repeats. It reads oCallDetails, so it must run before GetChildCalls replaces it.
    ''' </summary>
    Private Function IsInShownTree(ByVal intID As Int32) As Boolean
        ' The chart shows the call's parent, the call and its descendants.
        Dim oCD As New CallDetails
        Dim colVisited As New Collections.Generic.List(Of Int32)
        oCD.ConnectionString = oGlobalSettings.ConnectionString
        If intID = oCallDetails.CallPID Then Return True
        Do While intID <> 0 And Not colVisited.Contains(intID)
            If intID = oCallDetails.CallID Then Return True
            colVisited.Add(intID)
            oCD.CallID = intID
            If Not oCD.GetCallDetails Then Return False
            intID = oCD.CallPID
        Loop
        Return False
    End Function

    ''' <summary>
    ''' Sets the call's CallPID to 0, so the call and its subtree no longer hang under the old
    ''' parent. Returns True when at least one row was updated and False when no call has that ID.
    ''' </summary>
    Public Function BreakCallLink(ByVal intBreakLinkCallID As Int32) As Boolean

        Dim strSQL As String = String.Empty
        Dim oDatabase As Database = New SqlDatabase(strConnect)

        'update
        strSQL = "UPDATE tbl_Calls SET CallPID = 0 WHERE CallID = " & intBreakLinkCallID.ToString
        Dim intRowsAffected As Integer = oDatabase.ExecuteNonQuery(CommandType.Text, strSQL)

        If intRowsAffected > 0 Then
            'success
            Return True
        Else
            Return False
        End If

    End Function

End Class

''' <summary>
''' Holds one bar of the chart: the call it belongs to, the parent and subject for the tooltip, and
''' its start offset and length in the unit chosen by AddRow, which Page_Load uses as pixels.
''' </summary>
Public Class Timeline

    Private _intCallID As Int32
    Private _intCallPID As Int32
    Private _intOffset As Int32
    Private _intDuration As Int32
    Private _strProblem As String

    Public Property CallID() As Int32
        Get
            Return _intCallID
        End Get
        Set(ByVal Value As Int32)
            _intCallID = Value
        End Set
    End Property

    Public Property CallPID() As Int32
        Get
            Return _intCallPID
        End Get
        Set(ByVal Value As Int32)
            _intCallPID = Value
        End Set
    End Property

    Public Property Offset() As Int32
        Get
            Return _intOffset
        End Get
        Set(ByVal Value As Int32)
            _intOffset = Value
        End Set
    End Property

    Public Property Duration() As Int32
        Get
            Return _intDuration
        End Get
        Set(ByVal Value As Int32)
            _intDuration = Value
        End Set
    End Property

    Public Property Problem() As String
        Get
            Return _strProblem
        End Get
        Set(ByVal Value As String)
            _strProblem = Value
        End Set
    End Property

End Class
