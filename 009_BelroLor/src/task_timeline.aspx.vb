' Renders a page that lists the tasks attached to one record and draws each task as a horizontal
' bar on a time line. Page_Load checks the user's access to the record, reads the task IDs from
' the database, and loads each task's details into an in-memory DataTable through
' AddRowToDataTable. That function also tracks the earliest entry date in datRoot. Only after
' every task is loaded does Page_Load call AddRow for each row, because AddRow measures each task
' against the final datRoot and queues a TaskTimeline in oTaskTimelines. A last loop then places a
' positioned panel for each queued timeline in the matching table row's time line cell.
Imports Microsoft.VisualBasic
Imports System
Imports System.Configuration
Imports System.Data
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.DataVisualization.Charting
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Web.UI.HtmlControls
Imports AlreRen.belroLor.Library
''' <summary>
''' Page state shared by Page_Load and its two helper functions lives in these fields, so it is
''' rebuilt on every request.
''' </summary>
Public Class task_timeline
    Inherits System.Web.UI.Page

    Protected strSQL As String = String.Empty
    ''' <summary>
    ''' Used only for the task ID query; the security check, utilities and task details use
    ''' oGlobalSettings.ConnectionString instead.
    ''' </summary>
    Protected strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Copied from GlobalSettings at the start of Page_Load; AddRow uses it to choose the date and
    ''' time format.
    ''' </summary>
    Protected intRegion As Integer = 0

    ''' <summary>
    ''' The smallest raw minute offset AddRow has seen, compared before resolution scaling; its
    ''' absolute value is added to every bar's left position in Page_Load.
    ''' </summary>
    Protected intMinOffset As Integer = 0
    Public oUtils1 As New AlreRen.belroLor.Library.utils1
    Private oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Private dsTasks As New DataSet
    ''' <summary>
    ''' A 1-based VB Collection of TaskTimeline, one item per data row in the order AddRow ran, so
    ''' item i belongs to table row i after the header.
    ''' </summary>
    Private oTaskTimelines As New Collection
    ''' <summary>
    ''' Earliest DateEntered among loaded tasks; the default Date value (Nothing) means no task has
    ''' been added yet.
    ''' </summary>
    Private datRoot As Date = Nothing

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim bolApproved As Boolean = False
        Dim intDisplayResolution As Integer = 0
        Dim intTaskUserID As Integer = 0
        Dim intTaskRecordID As Integer = 0
        Dim intTaskRecordTypeID As Integer = 0
        Dim i As Integer = 0

        intRegion = oGlobalSettings.Region

        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString

        ' A failed check sets the user ID to -1 and sends the browser to the denied page.
        If oSecurityCheck.RunCheck() = True Then
            intTaskUserID = oSecurityCheck.UserID
        Else
            intTaskUserID = -1
            Response.Redirect("denied.aspx")
        End If

        ' Column names and types here must match the keys AddRowToDataTable writes and AddRow
        ' reads.
        dsTasks.Clear()
        Dim dtTasks As New DataTable("Tasks")
        dtTasks.Columns.Add("IsInWorkflow", Type.GetType("System.Boolean"))
        dtTasks.Columns.Add("TaskID", Type.GetType("System.Int32"))
        dtTasks.Columns.Add("Title", Type.GetType("System.String"))
        dtTasks.Columns.Add("DateEntered", Type.GetType("System.DateTime"))
        dtTasks.Columns.Add("DueDate", Type.GetType("System.DateTime"))
        dtTasks.Columns.Add("Status", Type.GetType("System.String"))
        dtTasks.Columns.Add("AssignedTo", Type.GetType("System.String"))
        dtTasks.Columns.Add("PercentComplete", Type.GetType("System.Int32"))

        dsTasks.Tables.Add(dtTasks)

        ' On the first request the record comes from the query string; on postbacks it comes from
        ' the hidden fields written further down.
        If Page.IsPostBack = False Then
            If IsNumeric(Request.QueryString("recordid")) Then
                intTaskRecordID = CInt(Request.QueryString("recordid"))
            End If
            If IsNumeric(Request.QueryString("recordtypeid")) Then
                intTaskRecordTypeID = CInt(Request.QueryString("recordtypeid"))
            End If
        Else
            If IsNumeric(hdnRecordID.Value) Then
                intTaskRecordID = CInt(hdnRecordID.Value)
            End If
            If IsNumeric(hdnRecordTypeID.Value) Then
                intTaskRecordTypeID = CInt(hdnRecordTypeID.Value)
            End If
        End If

        bolApproved = False
        ' Only record types 1, 4 and 8 have an access check. Any other type leaves bolApproved
        ' False and redirects, including 0 when the parameter is missing or not numeric.
        Select Case intTaskRecordTypeID

            Case 1 ' Call
                If oSecurityCheck.CheckCall(intTaskRecordID, intTaskUserID) = 0 Then
                    bolApproved = False
                Else
                    bolApproved = True
                End If

            Case 4 ' Problem
                If oSecurityCheck.CheckProblem(intTaskRecordID, intTaskUserID) = 0 Then
                    bolApproved = False
                Else
                    bolApproved = True
                End If

            Case 8 ' Change Request
                If oSecurityCheck.CheckChangeRequest(intTaskRecordID, intTaskUserID) = 0 Then
                    bolApproved = False
                Else
                    bolApproved = True
                End If
        End Select

        If bolApproved = False Then
            Response.Redirect("denied.aspx")
        End If

        ' Written after the access check so the next postback reads the same record and type.
        hdnRecordID.Value = intTaskRecordID.ToString
        hdnRecordTypeID.Value = intTaskRecordTypeID.ToString

        ' Read from the query string only, defaulting to minutes. A value outside 1 to 4 leaves
        ' the list below unselected, and AddRow then applies no scaling, as for minutes.
        intDisplayResolution = 1 '1=Minutes, 2=Hours, 3=Days, 4=Weeks

        If IsNumeric(Request.QueryString("displayres")) Then
            intDisplayResolution = CInt(Request.QueryString("displayres"))
        End If

        Dim tblChartDependencies As New HtmlTable
        tblChartDependencies.ID = "tblChartDependencies"
        tblChartDependencies.Border = 1
        tblChartDependencies.CellSpacing = 0
        tblChartDependencies.CellPadding = 2
        ' Bars are sized in pixels, and at the minutes resolution each pixel is one minute, so the
        ' table is made very wide to give long tasks room.
        tblChartDependencies.Width = "10000"
        tblChartDependencies.Attributes.Add("class", "datagrid")
        tblChartDependencies.Attributes.Add("style", "background-color:White;border-width:1px;border-style:solid;border-collapse:collapse;")


        ' The header has eight cells. Index 7 is the time line cell, and AddRow must build its
        ' cells in the same order because the bar loop writes into Cells(7).
        Dim trHeaderRow As New HtmlTableRow
        trHeaderRow.Attributes.Add("class", "datagridHeader")

        Dim cell As New HtmlTableCell
        cell.Align = "left"
        cell.VAlign = "top"
        cell.Width = "20"
        cell.NoWrap = True
        cell.InnerHtml = ""
        cell.Attributes.Add("class", "datagridHeader")
        trHeaderRow.Cells.Add(cell)

        cell = New HtmlTableCell
        cell.Align = "left"
        cell.VAlign = "top"
        cell.Width = "100"
        cell.NoWrap = True
        cell.InnerHtml = CStr(oGlobalSettings.SysLabels("SysLabel40"))
        cell.Attributes.Add("class", "datagridHeader")
        trHeaderRow.Cells.Add(cell)

        cell = New HtmlTableCell
        cell.Align = "left"
        cell.VAlign = "top"
        cell.Width = "200"
        cell.NoWrap = True
        cell.InnerHtml = CStr(oGlobalSettings.SysLabels("SysLabel32"))
        cell.Attributes.Add("class", "datagridHeader")
        cell.Attributes.Add("style", "min-width:200px;")
        trHeaderRow.Cells.Add(cell)

        cell = New HtmlTableCell
        cell.Align = "left"
        cell.VAlign = "top"
        cell.Width = "100"
        cell.NoWrap = True
        cell.InnerHtml = "Date Logged"
        cell.Attributes.Add("class", "datagridHeader")
        trHeaderRow.Cells.Add(cell)

        cell = New HtmlTableCell
        cell.Align = "left"
        cell.VAlign = "top"
        cell.Width = "100"
        cell.NoWrap = True
        cell.InnerHtml = "Due Date"
        cell.Attributes.Add("class", "datagridHeader")
        trHeaderRow.Cells.Add(cell)

        cell = New HtmlTableCell
        cell.Align = "left"
        cell.VAlign = "top"
        cell.Width = "70"
        cell.NoWrap = True
        cell.InnerHtml = "Status"
        cell.Attributes.Add("class", "datagridHeader")
        trHeaderRow.Cells.Add(cell)

        cell = New HtmlTableCell
        cell.Align = "left"
        cell.VAlign = "middle"
        cell.Width = "150"
        cell.NoWrap = True
        cell.InnerHtml = "Assigned To"
        cell.Attributes.Add("class", "datagridHeader")
        trHeaderRow.Cells.Add(cell)

        cell = New HtmlTableCell
        cell.Attributes.Add("class", "datagridHeader")
        cell.Align = "left"
        cell.VAlign = "middle"
        cell.Width = "100%"
        cell.InnerHtml = "Time Line"
        Dim optResolution As HtmlSelect = New HtmlSelectDataBind ' Mono empties a plain HtmlSelect on the Page.DataBind below
        optResolution.Items.Add(New ListItem("Minutes", "1"))
        optResolution.Items.Add(New ListItem("Hours", "2"))
        optResolution.Items.Add(New ListItem("Days", "3"))
        optResolution.Items.Add(New ListItem("Weeks", "4"))
        If intDisplayResolution >= 1 And intDisplayResolution <= 4 Then
            optResolution.SelectedIndex = intDisplayResolution - 1
        End If
        ' A fixed name and ID let client script find the resolution list.
        optResolution.Name = "lstDisplayRes"
        optResolution.ID = "lstDisplayRes"
        optResolution.Attributes.Add("onchange", "cmdSetResolution();")
        cell.Controls.Add(optResolution)
        trHeaderRow.Cells.Add(cell)

        tblChartDependencies.Rows.Add(trHeaderRow)

        Dim intTaskID As Integer = 0
        strSQL = "SELECT TaskID FROM tbl_Actions WHERE RecordID = " & intTaskRecordID.ToString & " AND RecordTypeID = " & intTaskRecordTypeID.ToString
        ' Rows sort by WorkflowOrder and then by DueDate, which fixes the order of both the table
        ' rows and the bars.
        strSQL = "SELECT tbl_Actions.TaskID FROM tbl_Actions LEFT OUTER JOIN " & _
                                 "tbl_ActionRisk ON tbl_Actions.RiskID = tbl_ActionRisk.RiskID LEFT OUTER JOIN " & _
                                 "tbl_ActionStatus ON tbl_Actions.ActionStatusID = tbl_ActionStatus.ActionStatusID LEFT OUTER JOIN " & _
                                 "tbl_ActionWorkflows ON tbl_Actions.TaskID = tbl_ActionWorkflows.TaskID " & _
                                 "WHERE tbl_Actions.RecordID = " & intTaskRecordID.ToString() & " AND tbl_Actions.RecordTypeID = " & intTaskRecordTypeID.ToString & " " & _
                                 "ORDER BY WorkflowOrder, DueDate ASC"
        Dim ds As New DataSet
        Dim db As Database = New SqlDatabase(strConnect)
        ds = db.ExecuteDataSet(CommandType.Text, strSQL)
        ' Rows with a null TaskID are skipped, and so are tasks whose GetTaskDetails returns
        ' False, so the table can hold fewer rows than the query returned.
        For i = 0 To ds.Tables(0).Rows.Count - 1
            If IsDBNull(ds.Tables(0).Rows(i).Item("TaskID")) = False Then
                intTaskID = CInt(ds.Tables(0).Rows(i).Item("TaskID"))
                Dim oTaskDetails As New TaskDetails
                With oTaskDetails
                    .ConnectionString = oGlobalSettings.ConnectionString
                    .TaskID = intTaskID

                    If .GetTaskDetails() = True Then
                        AddRowToDataTable(oTaskDetails:=oTaskDetails, dt:=dtTasks)
                    End If
                End With
                oTaskDetails = Nothing

            End If
        Next
        ds.Dispose()
        ds = Nothing
        ' This is a separate loop because datRoot is final only once every task has been added to
        ' the DataTable.
        For i = 0 To dsTasks.Tables(0).Rows.Count - 1
            tblChartDependencies.Rows.Add(AddRow(rowIndex:=i, dr:=dsTasks.Tables(0).Rows(i), datRoot:=datRoot, intResolution:=intDisplayResolution))
        Next

        Dim strStyle As String = String.Empty
        Dim strTitle As String = String.Empty
        Dim intOffset As Integer = 0
        Dim intDuration As Integer = 0
        ' Collection item i came from data row i-1, which is table row i because the header
        ' occupies row 0.
        For i = 1 To oTaskTimelines.Count
            Dim pnlTask As New Panel
            Dim lblTask As New Label
            ' Example: with intMinOffset 0 and a task entered 2 hours after datRoot at the hours
            ' resolution, Offset is 2, so the bar starts 2px from the cell's left edge.
            intOffset = CInt(Math.Abs(intMinOffset)) + CType(oTaskTimelines(i), TaskTimeline).Offset
            intDuration = CType(oTaskTimelines(i), TaskTimeline).Duration
            Dim intPercentComplete As Integer = CType(oTaskTimelines(i), TaskTimeline).PercentComplete
            ' The bar is positioned relatively inside its cell: left is the offset and width is
            ' the duration, both in pixels. A duration of 0 draws only the 1px border.
            strStyle = "position:relative;top:0px;left:" & intOffset.ToString & "px;width:" & intDuration.ToString & "px;height:30px;border:1px solid #ffffff;"
            pnlTask.Attributes.Add("style", strStyle)
            pnlTask.Attributes.Add("class", "timeline")
            strTitle = CStr(oGlobalSettings.SysLabels("SysLabel32")) & ": " & CType(oTaskTimelines(i), TaskTimeline).Title
            pnlTask.Attributes.Add("title", strTitle)

            lblTask.Text = "&nbsp;" & CType(oTaskTimelines(i), TaskTimeline).TaskID.ToString & " (" & CType(oTaskTimelines(i), TaskTimeline).PercentComplete.ToString & "% Complete)"
            pnlTask.Controls.Add(lblTask)
            tblChartDependencies.Rows(i).Cells(7).Controls.Add(pnlTask)
        Next

        plcChart.Controls.Add(tblChartDependencies)

        ' Evaluates any data-binding expressions in the page markup once all controls have been
        ' added.
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Copies one loaded task into a new DataTable row and, as a side effect, moves datRoot to the
    ''' earliest DateEntered seen so far. It always returns True.
    ''' </summary>
    Function AddRowToDataTable(ByVal oTaskDetails As AlreRen.belroLor.Library.TaskDetails, ByVal dt As DataTable) As Boolean
        Dim r As DataRow

        r = dt.NewRow()

        r("IsInWorkflow") = oTaskDetails.IsInWorkflow(oTaskDetails.TaskID)
        r("TaskID") = oTaskDetails.TaskID
        r("Title") = oTaskDetails.ActionTitle
        r("DateEntered") = oTaskDetails.DateEntered
        r("DueDate") = oTaskDetails.DueDate
        r("Status") = oTaskDetails.ActionStatus
        ' First and last names are joined with a space, so a task with no assignee gets a single
        ' space rather than an empty string.
        r("AssignedTo") = oTaskDetails.AssignedToFirstName & " " & oTaskDetails.AssignedToLastName
        r("PercentComplete") = oTaskDetails.PercentComplete
        dt.Rows.Add(r)
        If datRoot = Nothing Then
            datRoot = oTaskDetails.DateEntered
        Else
            ' A negative difference means this task was entered earlier. Example: with a root of
            ' 10:00:00 and an entry of 09:59:30, the result is -30, so the root moves back.
            If DateDiff(DateInterval.Second, datRoot, oTaskDetails.DateEntered) < 0 Then
                datRoot = oTaskDetails.DateEntered
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Builds one display row from a DataTable row and queues the matching TaskTimeline. The
    ''' datRoot parameter shadows the field, and Page_Load passes the field's final value.
    ''' </summary>
    Function AddRow(ByVal rowIndex As Integer, ByVal dr As DataRow, ByVal datRoot As Date, ByVal intResolution As Integer) As HtmlTableRow
        Dim strDateEntered = String.Empty
        Dim strDueDate As String = String.Empty
        Dim r As HtmlTableRow
        Dim c As HtmlTableCell
        Dim intOffset As Integer = 0
        Dim intDuration As Integer = 0
        Dim datDateEntered As Date = CDate(dr("DateEntered"))
        Dim datDueDate As Date = CDate(dr("DueDate"))

        ' Region -1 gives month-first dates with a 24-hour clock, and -2 gives day-first dates
        ' with a 24-hour clock. Region 1 gives month-first dates with a 12-hour clock, while 2 and
        ' every other value give day-first dates with a 12-hour clock.
        Select Case intRegion
            Case -1
                strDateEntered = Format(datDateEntered, "MM/dd/yyyy") & "<br>" & Format(datDateEntered, "HH:mm:ss")
                strDueDate = Format(datDueDate, "MM/dd/yyyy") & "<br>" & Format(datDueDate, "HH:mm:ss")

            Case -2
                strDateEntered = Format(datDateEntered, "dd/MM/yyyy") & "<br>" & Format(datDateEntered, "HH:mm:ss")
                strDueDate = Format(datDueDate, "dd/MM/yyyy") & "<br>" & Format(datDueDate, "HH:mm:ss")

            Case 1
                strDateEntered = Format(datDateEntered, "MM/dd/yyyy") & "<br>" & Format(datDateEntered, "h:mm:ss tt")
                strDueDate = Format(datDueDate, "MM/dd/yyyy") & "<br>" & Format(datDueDate, "h:mm:ss tt")

            Case 2
                strDateEntered = Format(datDateEntered, "dd/MM/yyyy") & "<br>" & Format(datDateEntered, "h:mm:ss tt")
                strDueDate = Format(datDueDate, "dd/MM/yyyy") & "<br>" & Format(datDueDate, "h:mm:ss tt")

            Case Else
                strDateEntered = Format(datDateEntered, "dd/MM/yyyy") & "<br>" & Format(datDateEntered, "h:mm:ss tt")
                strDueDate = Format(datDueDate, "dd/MM/yyyy") & "<br>" & Format(datDueDate, "h:mm:ss tt")
        End Select

        r = New HtmlTableRow
        r.Attributes.Add("class", "style1")
        ' The numeric TaskID is embedded in the client-side click and double-click handlers.
        r.Attributes("onclick") = "cmdRecordClick(this, '" & dr("TaskID") & "');"
        r.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & dr("TaskID") & "');"
        ' Rows alternate styles starting with datagridRow at rowIndex 0.
        If rowIndex Mod 2 = 0 Then
            r.Attributes.Add("class", "datagridRow")
        Else
            r.Attributes.Add("class", "datagridRowAlt")
        End If

        c = New HtmlTableCell
        c.Align = "center"
        c.VAlign = "top"
        c.Width = "20"
        c.NoWrap = True
        ' The workflow icon appears only when IsInWorkflow is present and True; otherwise the cell
        ' stays empty but still takes its column.
        If IsDBNull(dr("IsInWorkflow")) = False Then
            If CBool(dr("IsInWorkflow")) = True Then
                c.InnerHtml = "<img src=""images/settings.png"" alt=""Workflow Task"" title=""Workflow Task"" hspace=""3"" vspace=""0"" border=""0"" />"
            End If
        End If
        r.Cells.Add(c)

        c = New HtmlTableCell
        c.Align = "left"
        c.VAlign = "top"
        c.InnerHtml = dr("TaskID").ToString
        r.Cells.Add(c)

        c = New HtmlTableCell
        c.Align = "left"
        c.VAlign = "top"
        ' Free-text fields are HTML-encoded before insertion, whereas the TaskID and the date
        ' strings are built from numbers and dates.
        c.InnerHtml = HttpUtility.HtmlEncode(CStr(dr("Title")))
        r.Cells.Add(c)

        c = New HtmlTableCell
        c.Align = "left"
        c.VAlign = "top"
        c.InnerHtml = strDateEntered
        r.Cells.Add(c)

        c = New HtmlTableCell
        c.Align = "left"
        c.VAlign = "top"
        c.InnerHtml = strDueDate
        r.Cells.Add(c)

        c = New HtmlTableCell
        c.Align = "left"
        c.VAlign = "top"
        c.InnerHtml = HttpUtility.HtmlEncode(CStr(dr("Status")))
        r.Cells.Add(c)

        c = New HtmlTableCell
        c.Align = "left"
        c.VAlign = "top"
        c.InnerHtml = HttpUtility.HtmlEncode(CStr(dr("AssignedTo")))
        r.Cells.Add(c)

        ' Both values start in whole minutes. Duration runs from entry to due date, and offset
        ' runs from the earliest entry date to this task's entry date.
        intDuration = CInt(DateDiff(DateInterval.Minute, datDateEntered, datDueDate))
        intOffset = CInt(DateDiff(DateInterval.Minute, datRoot, datDateEntered))
        ' Compared in minutes, before the resolution scaling below.
        If intOffset < intMinOffset Then
            intMinOffset = intOffset
        End If
        ' CInt rounds halves to even. Example: 150 minutes becomes 2.5 hours, which rounds to 2,
        ' while 90 minutes becomes 1.5, which rounds to 2. At the days resolution 150 minutes is
        ' 0, so the bar has no width.
        Select Case intResolution
            Case 2 'Hours
                intDuration = CInt(intDuration / 60)
                intOffset = CInt(intOffset / 60)
            Case 3 'Days
                intDuration = CInt(intDuration / 1440)
                intOffset = CInt(intOffset / 1440)
            Case 4 'Weeks
                intDuration = CInt(intDuration / 10080)
                intOffset = CInt(intOffset / 10080)
            Case 1 'Minutes
        End Select

        ' Queued here and drawn later by Page_Load, once every row exists in the table.
        Dim o As New TaskTimeline
        o.TaskID = CInt(dr("TaskID"))
        o.Title = CStr(dr("Title"))
        o.Offset = intOffset
        o.Duration = intDuration
        o.PercentComplete = CInt(dr("PercentComplete"))
        oTaskTimelines.Add(o)


        ' The eighth cell, index 7, is left empty; Page_Load adds the task's bar panel to it.
        c = New HtmlTableCell
        c.Align = "left"
        c.VAlign = "top"
        c.InnerHtml = ""
        r.Cells.Add(c)

        Return r
    End Function

End Class
''' <summary>
''' Carries one bar's data from AddRow to the drawing loop in Page_Load. Offset and Duration are in
''' the chosen resolution unit and are used directly as pixel sizes.
''' </summary>
Public Class TaskTimeline
    Private _intTaskID As Integer
    Private _intOffset As Integer
    Private _intDuration As Integer
    Private _intPercentComplete As Integer
    Private _strTitle As String

    Public Property TaskID() As Integer
        Get
            Return _intTaskID
        End Get
        Set(ByVal value As Integer)
            _intTaskID = value
        End Set
    End Property
    ''' <summary>
    ''' Distance from the earliest entry date to this task's entry date, in scaled units.
    ''' </summary>
    Public Property Offset() As Integer
        Get
            Return _intOffset
        End Get
        Set(ByVal value As Integer)
            _intOffset = value
        End Set
    End Property
    ''' <summary>
    ''' Length from entry to due date in scaled units; it becomes the bar's width in pixels.
    ''' </summary>
    Public Property Duration() As Integer
        Get
            Return _intDuration
        End Get
        Set(ByVal value As Integer)
            _intDuration = value
        End Set
    End Property
    ''' <summary>
    ''' Shown in the bar's label as a percentage.
    ''' </summary>
    Public Property PercentComplete() As Integer
        Get
            Return _intPercentComplete
        End Get
        Set(ByVal value As Integer)
            _intPercentComplete = value
        End Set
    End Property
    ''' <summary>
    ''' Shown as the bar's tooltip after a system label.
    ''' </summary>
    Public Property Title() As String
        Get
            Return _strTitle
        End Get
        Set(ByVal value As String)
            _strTitle = value
        End Set
    End Property
End Class
