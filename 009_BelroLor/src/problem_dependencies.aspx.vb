' Renders a dependency chart for one problem: an HTML grid holding its parent, the problem itself
' and its descendants, found by following ProblemPID links, with a horizontal bar for each row on
' a shared time line. Page_Load checks access and takes the problem id from the query string or,
' on postback, from hidden fields. It may detach one problem from its parent, then fills a
' DataTable through AddRowToDataTable and the recursive GetChildProblems. AddRow turns each
' DataRow into a table row and queues a ProblemTimeline, and Page_Load afterwards places a bar for
' each queued timeline. Rows, timelines and the earliest entry date live in page fields, so all
' data must be loaded before any row is built.
Imports System.Data
Imports System.Data.SqlClient
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.HtmlControls

Public Class problem_dependencies
    Inherits System.Web.UI.Page

    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Used only by the methods that query through SqlDatabase directly; the library objects are
    ''' given oGlobalSettings.ConnectionString instead.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Selects the date and time style in AddRow; codes -1, -2, 1 and 2 are handled, and any other
    ''' value falls to the default style.
    ''' </summary>
    Dim intRegion As Integer = 0
    ''' <summary>
    ''' Smallest minute offset seen by AddRow. It starts at 0, so it changes only if a row was
    ''' entered before datRoot, and its absolute value is added to every bar's left position.
    ''' </summary>
    Dim intMinOffset As Integer = 0

    Public oUtils1 As New AlreRen.belroLor.Library.utils1
    Private oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    ''' <summary>
    ''' Holds the single Problems table built in Page_Load; GetChildProblems searches Tables(0) to
    ''' skip problems already added.
    ''' </summary>
    Private dsProblems As New DataSet
    ''' <summary>
    ''' Details of the requested problem. GetChildProblems reuses this same object for each child,
    ''' so after the tree is loaded it holds the last child read.
    ''' </summary>
    Dim oProblemDetails As New AlreRen.belroLor.Library.ProblemDetails
    ''' <summary>
    ''' VB Collection of ProblemTimeline, one per chart row in row order. It is 1-based, so item n
    ''' belongs to table row n, which follows the header at row 0.
    ''' </summary>
    Dim oProblemTimelines As New Collection
    ''' <summary>
    ''' Earliest DateEntered among the loaded rows; Nothing is Date.MinValue here and marks that no
    ''' row has been added yet.
    ''' </summary>
    Dim datRoot As Date = Nothing

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim oHeaderRow As HtmlTableRow
        Dim blnProblemExists As Boolean = False
        Dim intDisplayResolution As Integer = 0
        Dim intUserID As Integer = 0
        Dim intProblemID As Integer = 0
        Dim intBreakLinkProblemID As Integer = 0

        intRegion = oGlobalSettings.Region

        oProblemDetails.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString

        ' A failed check sends the user to denied.aspx, and Response.Redirect(url) ends the
        ' response at that point.
        If oSecurityCheck.RunCheck() Then
            intUserID = oSecurityCheck.UserID
        Else
            intUserID = -1
            Response.Redirect("denied.aspx")
        End If

        ltUserID.Text = intUserID.ToString

        ' The schema is rebuilt on every request; these column names are the ones
        ' AddRowToDataTable fills and AddRow reads.
        dsProblems.Clear()
        Dim problemsTable As DataTable = New DataTable("Problems")
        problemsTable.Columns.Add("ProblemID", Type.GetType("System.Int32"))
        problemsTable.Columns.Add("ProblemPID", Type.GetType("System.Int32"))
        problemsTable.Columns.Add("Subject", Type.GetType("System.String"))
        problemsTable.Columns.Add("DateEntered", Type.GetType("System.DateTime"))
        problemsTable.Columns.Add("DueDate", Type.GetType("System.DateTime"))
        problemsTable.Columns.Add("Status", Type.GetType("System.String"))
        dsProblems.Tables.Add(problemsTable)

        'New Page request...
        If Not Me.Page.IsPostBack Then

            If IsNumeric(Request.QueryString("problemid")) Then
                intProblemID = CInt(Request.QueryString("problemid"))

            End If
        Else
            'We pass data back and forth in hidden variables because the XMLHTTP object doesn't carry-over form data like a normal page request/response...
            If IsNumeric(hdnProblemID.Value) Then
                intProblemID = CInt(hdnProblemID.Value)
            End If

            If IsNumeric(hdnBreakLinkProblemID.Value) Then
                intBreakLinkProblemID = CInt(hdnBreakLinkProblemID.Value)
            End If
        End If
        blnProblemExists = False

        oProblemDetails.ProblemID = intProblemID
        ' Loading the details both proves the id exists and fills the fields used for the parent
        ' lookup and for the requested problem's own row.
        If oProblemDetails.GetProblemDetails() Then
            blnProblemExists = True
            hdnProblemID.Value = intProblemID.ToString
        End If

        ' An id of 0 results from a missing or non-numeric id.
        If intProblemID = 0 Or Not blnProblemExists Then
            Response.Redirect("denied.aspx")
        End If

        ' Detaching runs before the children are queried, so the detached problem and its subtree
        ' drop out of the chart built on this request.
        If intBreakLinkProblemID > 0 Then
            Call BreakProblemLink(intBreakLinkProblemID)
        End If

        ' Resolution codes: 1 minutes, 2 hours, 3 days, 4 weeks. Minutes is the default, and an
        ' out-of-range value leaves the first list item selected and is scaled as minutes in
        ' AddRow.
        intDisplayResolution = 1
        If IsNumeric(Request.QueryString("displayres")) Then
            intDisplayResolution = CInt(Request.QueryString("displayres"))
        End If

        'Build the table...
        Dim oHeaderCell As HtmlTableCell
        Dim tblChartDependencies As HtmlTable
        tblChartDependencies = New HtmlTable
        tblChartDependencies.ID = "tblChartDependencies"
        tblChartDependencies.Border = 1
        tblChartDependencies.CellSpacing = 0
        tblChartDependencies.CellPadding = 2
        ' A fixed pixel width keeps the bars from being squeezed, since their left and width are
        ' time units used as pixels.
        tblChartDependencies.Width = "10000"

        tblChartDependencies.Attributes.Add("class", "datagrid")
        tblChartDependencies.Attributes.Add("style", "background-color:White;border-width:1px;border-style:solid;border-collapse:collapse;")

        ' Seven header cells, in the same order as the cells AddRow creates; the last holds the
        ' time line and the resolution list.
        oHeaderRow = New HtmlTableRow
        oHeaderRow.Attributes.Add("class", "datagridHeader")

        oHeaderCell = New HtmlTableCell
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
        oHeaderCell.InnerHtml = CStr(oGlobalSettings.SysLabels("SysLabel34"))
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
        oHeaderCell.InnerHtml = CStr(oGlobalSettings.SysLabels("SysLabel3"))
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

        'Add For next display selection
        Dim lstDisplayRes As HtmlSelect
        ' Its values are the same resolution codes read from displayres; changing the selection
        ' calls the page script cmdSetResolution().
        lstDisplayRes = New HtmlSelect
        lstDisplayRes.Items.Add(New ListItem("Minutes", "1"))
        lstDisplayRes.Items.Add(New ListItem("Hours", "2"))
        lstDisplayRes.Items.Add(New ListItem("Days", "3"))
        lstDisplayRes.Items.Add(New ListItem("Weeks", "4"))
        If intDisplayResolution >= 1 And intDisplayResolution <= 4 Then
            lstDisplayRes.SelectedIndex = intDisplayResolution - 1
        End If
        lstDisplayRes.Name = "lstDisplayRes"
        lstDisplayRes.ID = "lstDisplayRes"
        lstDisplayRes.Attributes.Add("onchange", "cmdSetResolution();")
        oHeaderCell.Controls.Add(lstDisplayRes)
        oHeaderRow.Cells.Add(oHeaderCell)

        'End For next display selection

        tblChartDependencies.Rows.Add(oHeaderRow)

        'Gantt Chart
        Dim oProblemDetailsParent As ProblemDetails
        ' The parent goes first, when there is one and it can be loaded, so it becomes chart row
        ' 1.
        If oProblemDetails.ProblemPID <> 0 Then
            oProblemDetailsParent = New ProblemDetails
            oProblemDetailsParent.ConnectionString = oGlobalSettings.ConnectionString
            oProblemDetailsParent.ProblemID = oProblemDetails.ProblemPID
            If oProblemDetailsParent.GetProblemDetails Then
                Call AddRowToDataTable(oProblemDetailsParent, problemsTable)
            End If
            oProblemDetailsParent = Nothing
        End If

        'Add this problem...
        Call AddRowToDataTable(oProblemDetails, problemsTable)

        'And all the descendants...
        Call GetChildProblems(intProblemID, problemsTable)

        'All Data table records have been retrieved...
        Dim y As Integer
        ' AddRow runs only after every DataTable row exists, because datRoot must already be the
        ' earliest entry date before offsets are measured from it.
        For y = 0 To dsProblems.Tables(0).Rows.Count - 1
            Call tblChartDependencies.Rows.Add(AddRow(dsProblems.Tables(0).Rows(y), datRoot, intDisplayResolution))
        Next

        Dim strHover As String = String.Empty
        Dim strStyle As String = String.Empty

        Dim intIndent As Integer = 0
        Dim intDuration As Integer = 0
        Dim y1 As Integer

        strStyle = String.Empty
        strHover = String.Empty

        intIndent = 0
        intDuration = 0


        ' A second pass is needed because bar positions depend on intMinOffset, which is final
        ' only after every AddRow call. Timelines were added in row order, so item y1 maps to
        ' table row y1, and cell 6 is the empty time line cell from AddRow.
        For y1 = 1 To oProblemTimelines.Count
            Dim divTimelineHolder As Panel = New Panel
            Dim ctlLbl1 As Label = New Label

            ' Example: with intMinOffset 0 and an offset of 4, the bar's left is 4px. A minimum of
            ' -3 would shift every bar 3px to the right.
            intIndent = System.Math.Abs(intMinOffset) + CType(oProblemTimelines(y1), ProblemTimeline).Offset
            intDuration = CType(oProblemTimelines(y1), ProblemTimeline).Duration

            strStyle = "position: relative; top: 0px; left: " & intIndent.ToString & "px; width:" & intDuration.ToString & "px; HEIGHT: 30px; BORDER:1px solid buttonface;"
            divTimelineHolder.Attributes.Add("style", strStyle)
            divTimelineHolder.Attributes.Add("class", "timeline")

            strHover = "Parent: " & CType(oProblemTimelines(y1), ProblemTimeline).ProblemPID.ToString & _
                        vbCrLf & _
                        CStr(oGlobalSettings.SysLabels("SysLabel3")) & ": " & CType(oProblemTimelines(y1), ProblemTimeline).Problem
            divTimelineHolder.Attributes.Add("title", strHover)

            'Add their topic names...
            ctlLbl1.Text = CType(oProblemTimelines(y1), ProblemTimeline).ProblemID.ToString
            divTimelineHolder.Controls.Add(ctlLbl1)

            tblChartDependencies.Rows(y1).Cells(6).Controls.Add(divTimelineHolder)
        Next

        plcChart.Controls.Add(tblChartDependencies)

        'Display page...
        hdnProblemID.Value = intProblemID.ToString
        ' Reset so that a later postback does not break the same link again.
        hdnBreakLinkProblemID.Value = "0"

        Me.Page.DataBind()

    End Sub

    ''' <summary>
    ''' Returns how many problems have the given id as ProblemPID, or 0 if the count query returns
    ''' no row.
    ''' </summary>
    Function GetChildCount(ByVal intProblemID As Integer) As Integer

        Dim strSQL As String = String.Empty
        Dim dr As SqlDataReader
        Dim db As Database
        Dim intProblems As Integer = 0

        intProblems = 0
        strSQL = "SELECT Count(ProblemID) AS NumProblems FROM tbl_Problems WHERE ProblemPID = " & intProblemID.ToString
        db = New SqlDatabase(Me.strConnect)

        dr = db.ExecuteReader(CommandType.Text, strSQL)
        If dr.Read Then
            intProblems = dr("NumProblems")
        End If
        dr.Close()
        dr = Nothing

        Return intProblems

    End Function

    ''' <summary>
    ''' Depth-first walk of descendants: each child found by ProblemPID is added, then its own
    ''' children before the next sibling, so rows come out in pre-order. A child already in the
    ''' table is skipped along with its subtree, which also ends the walk if links form a cycle. A
    ''' child whose details fail to load is left out together with its descendants.
    ''' </summary>
    Sub GetChildProblems(ByVal intProblemID As Integer, ByVal dt As DataTable)

        Dim strSQL As String = String.Empty
        Dim dr As SqlDataReader
        Dim db As Database
        Dim intChildProblemID As Integer = 0
        Dim blnProblemExists As Boolean = False

        db = New SqlDatabase(Me.strConnect)


        strSQL = "SELECT ProblemID FROM tbl_Problems WHERE ProblemPID = " & intProblemID.ToString & ""

        dr = db.ExecuteReader(CommandType.Text, strSQL)
        ' The reader stays open while each recursive call opens its own; Finally closes it even if
        ' a deeper call throws.
        Try
            While dr.Read()

                intChildProblemID = dr("ProblemID")

                oProblemDetails.ProblemID = intChildProblemID

                Dim filterPRID As String = ""
                filterPRID = "ProblemID = " & intChildProblemID.ToString
                blnProblemExists = False
                ' Select returns the matching rows, and a non-zero Length converts to True.
                If Me.dsProblems.Tables(0).Select(filterPRID).Length Then
                    blnProblemExists = True
                End If

                If Not blnProblemExists Then
                    If oProblemDetails.GetProblemDetails Then
                        Call AddRowToDataTable(oProblemDetails, dt)
                        Call GetChildProblems(intChildProblemID, dt)
                    End If
                End If

            End While
        Finally
            dr.Close()
        End Try
        dr = Nothing

    End Sub

    ''' <summary>
    ''' Copies the details into a new row and keeps datRoot at the earliest DateEntered seen so far.
    ''' It always returns True.
    ''' </summary>
    Function AddRowToDataTable(ByVal oProblemDetails As AlreRen.belroLor.Library.ProblemDetails, ByVal dt As DataTable) As Boolean


        Dim myRow As DataRow = dt.NewRow()

        myRow("ProblemID") = oProblemDetails.ProblemID
        myRow("ProblemPID") = oProblemDetails.ProblemPID
        myRow("Subject") = oProblemDetails.Problem
        myRow("DateEntered") = oProblemDetails.DateEntered
        myRow("DueDate") = oProblemDetails.DueDate
        myRow("Status") = oProblemDetails.ProblemStatus

        ' After the row is added, datRoot is replaced when it is still unset or when this
        ' DateEntered is earlier, which shows as a negative difference in seconds.
        dt.Rows.Add(myRow)

        'This is for the time line calculations...
        If datRoot = Nothing Then
            datRoot = oProblemDetails.DateEntered
        ElseIf DateDiff(DateInterval.Second, datRoot, oProblemDetails.DateEntered) < 0 Then
            datRoot = oProblemDetails.DateEntered
        End If

        Return True

    End Function

    ''' <summary>
    ''' Builds one chart row from a DataRow: formatted dates, seven cells in the header's order, and
    ''' a ProblemTimeline whose offset and duration are measured from datRoot and scaled to
    ''' intResolution. The timeline cell is left empty here and filled later by Page_Load.
    ''' </summary>
    Function AddRow(ByVal dr As DataRow, ByVal datRoot As Date, ByVal intResolution As Integer) As HtmlTableRow

        Dim strDateEntered As String = String.Empty
        Dim strDueDate As String = String.Empty
        Dim intOffset As Integer = 0
        Dim intDuration As Integer = 0

        Dim datDateEntered As Date = dr("DateEntered")
        Dim datDueDate As Date = dr("DueDate")

        ' -1 gives month first with 24-hour time, -2 day first with 24-hour time, 1 month first
        ' with AM/PM, and 2 or any other value day first with AM/PM.
        Select Case intRegion
            Case -1
                strDateEntered = Format(datDateEntered, "MM/dd/yyyy") & "<br>" _
                                 & Format(datDateEntered, "HH:mm:ss")
                strDueDate = Format(datDueDate, "MM/dd/yyyy") & "<br>" _
                             & Format(datDueDate, "HH:mm:ss")
            Case -2
                strDateEntered = Format(datDateEntered, "dd/MM/yyyy") & "<br>" _
                                 & Format(datDateEntered, "HH:mm:ss")
                strDueDate = Format(datDueDate, "dd/MM/yyyy") & "<br>" _
                             & Format(datDueDate, "HH:mm:ss")
            Case 1
                strDateEntered = Format(datDateEntered, "MM/dd/yyyy") & "<br>" _
                                 & Format(datDateEntered, "h:mm:ss tt")
                strDueDate = Format(datDueDate, "MM/dd/yyyy") & "<br>" _
                             & Format(datDueDate, "h:mm:ss tt")
            Case 2
                strDateEntered = Format(datDateEntered, "dd/MM/yyyy") & "<br>" _
                                 & Format(datDateEntered, "h:mm:ss tt")
                strDueDate = Format(datDueDate, "dd/MM/yyyy") & "<br>" _
                             & Format(datDueDate, "h:mm:ss tt")
            Case Else
                strDateEntered = Format(datDateEntered, "dd/MM/yyyy") & "<br>" _
                                 & Format(datDateEntered, "h:mm:ss tt")
                strDueDate = Format(datDueDate, "dd/MM/yyyy") & "<br>" _
                             & Format(datDueDate, "h:mm:ss tt")
        End Select

        'Create a new HTML row...
        Dim oRow As HtmlTableRow
        Dim oCell As HtmlTableCell
        oRow = New HtmlTableRow
        oRow.BgColor = "#eeeeee"
        oRow.BorderColor = "#cccccc"
        oRow.Attributes.Add("class", "style1")
        ' The problem id is passed to the page scripts as a quoted string.
        oRow.Attributes("onclick") = "cmdRecordClick(this, '" & dr("ProblemID") & "');"
        oRow.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & dr("ProblemID") & "');"

        'Column: 1 Break link icon
        oCell = New HtmlTableCell
        oCell.Align = "left"
        oCell.VAlign = "top"
        ' Only problems with a parent get the break-link icon, and clicking it passes this
        ' problem's id to cmdBreakLink.
        If dr("ProblemPID") <> 0 Then
            oCell.InnerHtml = "<img src=""images/break_link.png"" alt=""Click to break link"" border=""0"" hspace=""0"" vspace=""0"" onclick=""cmdBreakLink('" & dr("ProblemID").ToString & "')"" >"
        Else
            oCell.InnerHtml = ""
        End If
        oRow.Cells.Add(oCell)

        oCell = New HtmlTableCell
        oCell.Align = "left"
        oCell.VAlign = "top"
        oCell.InnerHtml = dr("ProblemID").ToString
        oRow.Cells.Add(oCell)

        oCell = New HtmlTableCell
        oCell.Align = "left"
        oCell.VAlign = "top"
        oCell.InnerHtml = CStr(dr("Status"))
        oRow.Cells.Add(oCell)

        oCell = New HtmlTableCell
        oCell.Align = "left"
        oCell.VAlign = "top"
        oCell.InnerHtml = Server.HtmlEncode(CStr(dr("Subject")))
        oRow.Cells.Add(oCell)

        oCell = New HtmlTableCell
        oCell.Align = "left"
        oCell.VAlign = "top"
        oCell.InnerHtml = strDateEntered
        oRow.Cells.Add(oCell)

        oCell = New HtmlTableCell
        oCell.Align = "left"
        oCell.VAlign = "top"
        oCell.InnerHtml = strDueDate
        oRow.Cells.Add(oCell)

        ' Both values are whole minutes from DateDiff: duration runs from entry to due date, and
        ' offset from datRoot to entry. Because Page_Load passes the earliest entry date as
        ' datRoot, the offset it gets here is never negative.
        intDuration = DateDiff(DateInterval.Minute, datDateEntered, datDueDate)
        intOffset = DateDiff(DateInterval.Minute, datRoot, datDateEntered)
        ' The minimum is tracked in minutes, before any resolution scaling.
        If intOffset < intMinOffset Then
            intMinOffset = intOffset
        End If

        ' Example at resolution 2: an entry 210 minutes after the root gives offset CInt(3.5) = 4,
        ' and a 150-minute span gives duration CInt(2.5) = 2, because CInt rounds halves to the
        ' even number. Resolution 1 and any unknown value keep minutes.
        Select Case intResolution
            Case 2
                intDuration = CInt(intDuration / 60)
                intOffset = CInt(intOffset / 60)
            Case 3
                intDuration = CInt(intDuration / 1440)
                intOffset = CInt(intOffset / 1440)
            Case 4
                intDuration = CInt(intDuration / 10080)
                intOffset = CInt(intOffset / 10080)
            Case Else

        End Select

        Dim oTimeline As New ProblemTimeline

        oTimeline.ProblemID = dr("ProblemID")
        oTimeline.ProblemPID = dr("ProblemPID")
        oTimeline.Problem = dr("Subject")
        oTimeline.Offset = intOffset
        oTimeline.Duration = intDuration

        ' Added in the same order as the rows are returned, which Page_Load relies on to match
        ' each timeline to its row.
        oProblemTimelines.Add(oTimeline)

        ' The seventh cell, index 6, stays empty for the bar that Page_Load adds.
        oCell = New HtmlTableCell
        oCell.Align = "left"
        oCell.VAlign = "top"
        oCell.InnerHtml = ""
        oRow.Cells.Add(oCell)
        Return oRow

    End Function

    ''' <summary>
    ''' Sets the problem's ProblemPID to 0, detaching it from its parent. Returns True if any row
    ''' was updated and False if the id matched none.
    ''' </summary>
    Function BreakProblemLink(ByVal intBreakLinkProblemID As Integer) As Boolean

        Dim strSQL As String = String.Empty
        Dim db As Database

        db = New SqlDatabase(Me.strConnect)

        strSQL = "UPDATE tbl_Problems SET ProblemPID = 0 WHERE ProblemID = " & intBreakLinkProblemID.ToString
        If db.ExecuteNonQuery(CommandType.Text, strSQL) > 0 Then
            Return True
        Else
            Return False
        End If

    End Function

End Class

''' <summary>
''' Carries what Page_Load needs to draw one bar: the ids for the label and tooltip, the subject,
''' and an offset and duration already scaled to the chosen resolution.
''' </summary>
Public Class ProblemTimeline
    Private _intProblemID As Integer
    Private _intProblemPID As Integer
    Private _intOffset As Integer
    Private _intDuration As Integer
    Private _strProblem As String

    Public Property ProblemID() As Integer
        Get
            Return _intProblemID
        End Get
        Set(ByVal Value As Integer)
            _intProblemID = Value
        End Set
    End Property
    Public Property ProblemPID() As Integer
        Get
            Return _intProblemPID
        End Get
        Set(ByVal Value As Integer)
            _intProblemPID = Value
        End Set
    End Property
    ''' <summary>
    ''' Expressed in the units chosen by AddRow's resolution. Page_Load adds the absolute value of
    ''' intMinOffset and uses the sum as the bar's left position in pixels.
    ''' </summary>
    Public Property Offset() As Integer
        Get
            Return _intOffset
        End Get
        Set(ByVal Value As Integer)
            _intOffset = Value
        End Set
    End Property
    Public Property Duration() As Integer
        Get
            Return _intDuration
        End Get
        Set(ByVal Value As Integer)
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
