' Two web pages. Call_Actions either lists the actions logged against one call or edits the set of
' action templates attached to a record template. Its Page_Load first checks the licence for
' module 6. It then takes its IDs from the query string on a first request, or from hidden fields
' on a postback. On a postback it adds or removes one template action, and it binds exactly one of
' the two grids. The hidden fields carry state between requests and are written back at the end of
' every load. CalendarPage only hosts a calendar control.
Imports System.Web.UI.WebControls

Public Class Call_Actions
    Inherits System.Web.UI.Page

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' These hidden inputs round-trip the IDs between requests; Page_Load reads them only on
    ''' postback and rewrites them at the end of every load.
    ''' </summary>
    Protected WithEvents hdnRecordTypeID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnActionTemplateID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnInstanceID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnTemplateID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnDelActionTemplateID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtCallID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents tblActionHeader As System.Web.UI.HtmlControls.HtmlTable

    Protected WithEvents btnNew As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnSelect As System.Web.UI.HtmlControls.HtmlInputButton

    Protected WithEvents dgActions As System.Web.UI.WebControls.DataGrid
    Protected WithEvents dgActionTemplates As System.Web.UI.WebControls.DataGrid

    ''' <summary>
    ''' Shared scratch buffer: each query method overwrites it before executing, so its value is
    ''' only meaningful inside the method that last set it.
    ''' </summary>
    Dim strSQL As String
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Filled from oGlobalSettings.Region in Page_Load before any grid is bound, so CheckAction
    ''' sees the real region when it formats rows.
    ''' </summary>
    Dim intRegion As Integer = 0
    Dim intSiteID As Integer = 0
    Dim oSecurityCheck As New SecurityCheck
    ''' <summary>
    ''' Supplies region, site ID, connection string and the SysLabels lookup used by
    ''' CheckActionTemplate.
    ''' </summary>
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
        'Put user code to initialize the page here
        Dim RecordTypeID As Integer = 0
        Dim ActionTemplateID As Integer = 0
        Dim InstanceID As Integer = 0
        Dim DelActionTemplateID As Integer = 0
        Dim CallID As Integer = 0
        Dim TemplateID As Integer = 0

        intRegion = oGlobalSettings.Region
        intSiteID = oGlobalSettings.SiteID

        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        ' Check the license
        Dim bolLicOk As Boolean = False
        Dim oLic As New AlreRen.belroLor.Library.ApplicationLicense
        oLic.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        If oLic.CheckLicenseKey("") Then
            bolLicOk = oLic.CheckModule(6)
        End If
        oLic = Nothing
        If Not bolLicOk Then Response.Redirect("LicenseRestriction.aspx?moduleid=6")

        ' On a first request, a missing or non-numeric parameter becomes 0. A numeric string
        ' outside the Integer range passes IsNumeric but makes CType throw.
        If Not (Page.IsPostBack) Then

            'Check if there is a callID
            If (IsNumeric(Request.QueryString("callid"))) Then
                CallID = CType(Request.QueryString("callid"), Integer)
            Else
                CallID = 0
            End If

            'Check if there is recordtypeID
            If (IsNumeric(Request.QueryString("recordtypeid"))) Then
                RecordTypeID = CType(Request.QueryString("recordtypeid"), Integer)
            Else
                RecordTypeID = 0
            End If

            'Check if there is templateID
            If (IsNumeric(Request.QueryString("templateid"))) Then
                TemplateID = CType(Request.QueryString("templateid"), Integer)
            Else
                TemplateID = 0
            End If

        Else

            'Get the hidden values
            If (IsNumeric(hdnTemplateID.Value)) Then
                TemplateID = CType(hdnTemplateID.Value, Integer)
            Else
                TemplateID = 0
            End If

            If (IsNumeric(hdnRecordTypeID.Value)) Then
                RecordTypeID = CType(hdnRecordTypeID.Value, Integer)
            Else
                RecordTypeID = 0
            End If

            If (IsNumeric(hdnActionTemplateID.Value)) Then
                ActionTemplateID = CType(hdnActionTemplateID.Value, Integer)
            Else
                ActionTemplateID = 0
            End If

            If (IsNumeric(hdnInstanceID.Value)) Then
                InstanceID = CType(hdnInstanceID.Value, Integer)
            Else
                InstanceID = 0
            End If

            If (IsNumeric(hdnDelActionTemplateID.Value)) Then
                DelActionTemplateID = CType(hdnDelActionTemplateID.Value, Integer)
            Else
                DelActionTemplateID = 0
            End If

            'Check if the template ID is not 0
            If Not (TemplateID = 0) And Not (RecordTypeID = 0) Then
                If DelActionTemplateID <> 0 Then
                    'Remove Action From Template
                    Remove_ActionTemplate(TemplateID, RecordTypeID, DelActionTemplateID, InstanceID)
                ElseIf ActionTemplateID <> 0 Then
                    'Add Action to Template
                    Add_ActionTemplate(TemplateID, RecordTypeID, ActionTemplateID)
                End If

            End If

        End If

        ' Everything starts hidden; the Set_ method that runs makes visible only its own grid and
        ' button.
        dgActions.Visible = False
        dgActionTemplates.Visible = False
        btnNew.Visible = False
        btnSelect.Visible = False

        'Check if there is a callID
        If CallID <> 0 Then
            Set_CallActions(CallID)
        Else
            Set_CallTemplateActions(TemplateID)
        End If

        txtCallID.Value = CallID.ToString
        hdnRecordTypeID.Value = RecordTypeID.ToString
        hdnTemplateID.Value = TemplateID.ToString
        ' Resetting these to 0 means an add or remove is applied once. A later postback repeats it
        ' only if the fields are set again.
        hdnDelActionTemplateID.Value = 0
        hdnActionTemplateID.Value = 0
        hdnInstanceID.Value = 0

    End Sub

    ''' <summary>
    ''' Shows the New button only when the call's details load and its status is not 9. Otherwise
    ''' btnNew stays hidden from Page_Load. It then lists the call's actions by due date in
    ''' dgActions. The result is always True.
    ''' </summary>
    Function Set_CallActions(ByVal intCallID As Integer) As Boolean

        Dim objCallDetails As New AlreRen.belroLor.Library.CallDetails
        objCallDetails.ConnectionString = strConnect
        objCallDetails.CallID = intCallID
        If objCallDetails.GetCallDetails Then
            If objCallDetails.CallStatusID = 9 Then
                btnNew.Visible = False
            Else
                btnNew.Visible = True
            End If
        End If
        objCallDetails = Nothing

        ' The LEFT joins keep actions that have no risk or status row; those columns come back
        ' NULL. With SQL Server's default settings, AssignedTo is NULL if either name part is
        ' NULL. The ID is an Integer, so only digits are spliced into the text.
        strSQL = "SELECT tbl_Actions.CallActionID" & _
                ", tbl_Actions.ActionTitle" & _
                ", tbl_ActionStatus.ActionStatus" & _
                ", tbl_Actions.PercentComplete" & _
                ", tbl_Actions.AssignedToFirstName + ' ' + tbl_Actions.AssignedToLastName AS AssignedTo" & _
                ", tbl_ActionRisk.Risk" & _
                ", tbl_Actions.DateEntered" & _
                ", tbl_Actions.DueDate" & _
                " FROM tbl_Actions" & _
                " LEFT OUTER JOIN tbl_ActionRisk ON tbl_Actions.RiskID = tbl_ActionRisk.RiskID" & _
                " LEFT OUTER JOIN tbl_ActionStatus ON tbl_Actions.ActionStatusID = tbl_ActionStatus.ActionStatusID" & _
                " WHERE tbl_Actions.CallID = " & intCallID.ToString & _
                " ORDER BY DueDate ASC"

        Dim db As Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim ds As New DataSet

        ' ExecuteDataSet returns its own DataSet, replacing the empty one created above. Tables(0)
        ' is the single result set of the SELECT.
        ds = db.ExecuteDataSet(CommandType.Text, strSQL)
        dgActions.Visible = True
        dgActions.DataSource = ds.Tables(0).DefaultView
        dgActions.DataBind()
        ds.Dispose()
        ds = Nothing
        db = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Lists every action-template instance attached to the record template. The INNER JOIN drops
    ''' rows whose ActionTemplateID has no matching tbl_ActionTemplates row. Rows are ordered by
    ''' title, then instance, so repeated copies of one action sit together. A TemplateID of 0
    ''' simply queries for template 0.
    ''' </summary>
    Function Set_CallTemplateActions(ByVal intTemplateID As Integer) As Boolean

        strSQL = "SELECT dbo.tbl_RecordTemplatesActions.TemplateID, dbo.tbl_RecordTemplatesActions.ActionTemplateID, dbo.tbl_RecordTemplatesActions.InstanceID, dbo.tbl_RecordTemplatesActions.RelativeToID, dbo.tbl_RecordTemplatesActions.RelativeToValue, dbo.tbl_ActionTemplates.TemplateName, dbo.tbl_ActionTemplates.ActionTitle" & _
                    " FROM dbo.tbl_RecordTemplatesActions INNER JOIN" & _
                    " dbo.tbl_ActionTemplates ON" & _
                    " dbo.tbl_RecordTemplatesActions.ActionTemplateID = dbo.tbl_ActionTemplates.TemplateID" & _
                    " WHERE dbo.tbl_RecordTemplatesActions.TemplateID = " & intTemplateID.ToString & _
                    " ORDER BY ActionTitle, InstanceID"

        Dim db As Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim ds As New DataSet

        ds = db.ExecuteDataSet(CommandType.Text, strSQL)

        btnSelect.Visible = True
        dgActionTemplates.Visible = True
        dgActionTemplates.DataSource = ds.Tables(0).DefaultView
        dgActionTemplates.DataBind()
        ds.Dispose()
        ds = Nothing
        db = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Has the signature of a DataGrid item event. For each data row it attaches click and
    ''' double-click script calls carrying CallActionID. It fills the dateentered and datedue labels
    ''' using the format picked by intRegion. Header, footer and pager items fall outside the
    ''' ItemType test.
    ''' </summary>
    Sub CheckAction(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)

        Dim rowView As DataRowView
        Dim datLoggedDate As Date = New Date
        Dim strDateTime As String = ""

        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            rowView = objArgs.Item.DataItem

            Dim intCallActionID As Integer = 0
            intCallActionID = 0
            ' A NULL CallActionID is passed to the script as '0'.
            If Not IsDBNull(rowView("CallActionID")) Then intCallActionID = rowView("CallActionID")
            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & intCallActionID.ToString & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & intCallActionID.ToString & "');"

            Dim lblLogDate As Label
            ' The item template must contain a Label with this ID. Otherwise FindControl returns
            ' Nothing and setting Text throws.
            lblLogDate = objArgs.Item.FindControl("dateentered")
            If Not IsDBNull(rowView("DateEntered")) Then
                datLoggedDate = rowView("DateEntered")
                ' Negative regions give 24-hour time and positive ones 12-hour with AM/PM. The
                ' month-first order is used only for -1 and 1; any other value falls to day-first.
                ' In these custom formats "/" is replaced by the current culture's date separator.
                Select Case intRegion
                    Case -1
                        strDateTime = Format(datLoggedDate, "MM/dd/yyyy HH:mm:ss")        ' USA
                    Case -2
                        strDateTime = Format(datLoggedDate, "dd/MM/yyyy HH:mm:ss")        ' AUS
                    Case 1
                        strDateTime = Format(datLoggedDate, "MM/dd/yyyy h:mm:ss tt")        ' USA
                    Case 2
                        strDateTime = Format(datLoggedDate, "dd/MM/yyyy h:mm:ss tt")        ' AUS
                    Case Else
                        strDateTime = Format(datLoggedDate, "dd/MM/yyyy h:mm:ss tt")        ' ROW
                End Select
                ' When DateEntered is NULL this assignment is skipped, and the label keeps
                ' whatever text the template gave it.
                lblLogDate.Text = strDateTime

            End If

            ' The same two variables are reused; strDateTime is always reassigned by the Select
            ' before use, so no value leaks from the first date.
            lblLogDate = objArgs.Item.FindControl("datedue")
            If Not IsDBNull(rowView("DueDate")) Then
                datLoggedDate = rowView("DueDate")
                Select Case intRegion
                    Case -1
                        strDateTime = Format(datLoggedDate, "MM/dd/yyyy HH:mm:ss")        ' USA
                    Case -2
                        strDateTime = Format(datLoggedDate, "dd/MM/yyyy HH:mm:ss")        ' AUS
                    Case 1
                        strDateTime = Format(datLoggedDate, "MM/dd/yyyy h:mm:ss tt")        ' USA
                    Case 2
                        strDateTime = Format(datLoggedDate, "dd/MM/yyyy h:mm:ss tt")        ' AUS
                    Case Else
                        strDateTime = Format(datLoggedDate, "dd/MM/yyyy h:mm:ss tt")        ' ROW
                End Select
                lblLogDate.Text = strDateTime

            End If
        End If

    End Sub

    ''' <summary>
    ''' Describes when a template action falls due, as a signed offset from the call's logged or due
    ''' date. RelativeToValue is treated as a count of seconds and split into weeks, days, hours,
    ''' minutes and seconds. The item template must contain a Label named lblTaskDueDate.
    ''' </summary>
    Sub CheckActionTemplate(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)

        Dim intRelativeID As Integer = 0
        Dim intRelativeInt As Integer = 0
        Dim rowView As DataRowView
        Dim strDateTime As String = ""

        Dim lblTaskDueDate As Label
        Dim intRelativeValue As Integer = 0
        Dim intDays As Integer = 0
        Dim intHours As Integer = 0
        Dim intMins As Integer = 0
        Dim intSecs As Integer = 0
        Dim intWeeks As Integer = 0

        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            rowView = objArgs.Item.DataItem
            If Not IsDBNull(rowView("RelativeToID")) Then intRelativeID = rowView("RelativeToID")
            If Not IsDBNull(rowView("RelativeToValue")) Then
                intRelativeInt = rowView("RelativeToValue")
                intRelativeValue = intRelativeInt
                If intRelativeValue < 0 Then intRelativeValue = intRelativeValue * -1
                ' Each "/" gives a Double and Int floors it, so for the non-negative value the
                ' results are exact quotients. For 93784 seconds: 0 weeks and 1 day (86400) leave
                ' 7384; 2 hours (7200) leave 184; 3 mins (180) leave 4 secs.
                intWeeks = Int(intRelativeValue / 604800)
                intDays = Int((intRelativeValue - (intWeeks * 604800)) / 86400)
                intHours = Int((intRelativeValue - (intWeeks * 604800) - (intDays * 86400)) / 3600)
                intMins = Int((intRelativeValue - (intWeeks * 604800) - (intDays * 86400) - (intHours * 3600)) / 60)
                intSecs = intRelativeValue - (intWeeks * 604800) - (intDays * 86400) - (intHours * 3600) - (intMins * 60)
                strDateTime = intWeeks.ToString & " Weeks, " & intDays.ToString & " Days, " & intHours.ToString & " Hours, " & intMins.ToString & " Mins, " & intSecs.ToString & " Secs"
                ' The sign is taken from the raw value, not the absolute one. For -93784 the text
                ' starts " - 0 Weeks, 1 Days, 2 Hours…".
                If intRelativeInt < 0 Then
                    strDateTime = " - " & strDateTime
                Else
                    strDateTime = " + " & strDateTime
                End If
            End If

            ' RelativeToID 1 anchors on the logged date and 2 on the due date. Any other value,
            ' including a NULL read as 0, discards the offset text and shows Unassigned. The
            ' italic tags render as HTML because Label text is not encoded.
            Select Case intRelativeID
                Case 1
                    strDateTime = CType(oGlobalSettings.SysLabels("SysLabel1"), String) & " Logged Date " & strDateTime
                Case 2
                    strDateTime = CType(oGlobalSettings.SysLabels("SysLabel1"), String) & " Due Date " & strDateTime
                Case Else
                    strDateTime = "<i>Unassigned</i>"
            End Select

            lblTaskDueDate = objArgs.Item.FindControl("lblTaskDueDate")
            lblTaskDueDate.Text = strDateTime

        End If

    End Sub

    ''' <summary>
    ''' Appends one more instance of an action to a template and record type. The new InstanceID is
    ''' one above the current maximum for that exact triple, so the first copy gets 1. Existing
    ''' instances 1 and 3 give a new 4. MAX without GROUP BY always yields one row, so exactly one
    ''' row is inserted.
    ''' </summary>
    Function Add_ActionTemplate(ByVal intTemplateID As Integer, ByVal intRecordTypeID As Integer, ByVal intActionTemplateID As Integer) As Integer

        Dim intResult As Integer = 0

        strSQL = "INSERT INTO tbl_RecordTemplatesActions (" & _
                    "TemplateID, RecordTypeID, ActionTemplateID, InstanceID" & _
                ") SELECT " & _
                    intTemplateID.ToString & ", " & intRecordTypeID.ToString & ", " & intActionTemplateID.ToString & ", ISNULL(MAX(InstanceID), 0) + 1" & _
                " FROM tbl_RecordTemplatesActions WITH (UPDLOCK, HOLDLOCK) WHERE TemplateID = " & intTemplateID.ToString & " AND RecordTypeID = " & intRecordTypeID.ToString & " AND ActionTemplateID = " & intActionTemplateID.ToString

        Dim db As Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        intResult = db.ExecuteNonQuery(CommandType.Text, strSQL)
        db = Nothing

        ' ExecuteNonQuery's rows-affected count, which is 1 for a successful insert; Page_Load
        ' ignores it.
        Return intResult

    End Function


    ''' <summary>
    ''' Deletes only the single instance identified by all four IDs and returns the number of rows
    ''' removed, which is 0 if nothing matched. Other instances keep their numbers. Gaps left this
    ''' way are not reused, because Add_ActionTemplate always takes the maximum plus one.
    ''' </summary>
    Function Remove_ActionTemplate(ByVal intTemplateID As Integer, ByVal intRecordTypeID As Integer, ByVal intActionTemplateID As Integer, ByVal intInstanceID As Integer) As Integer

        Dim intResult As Integer = 0

        strSQL = "DELETE FROM tbl_RecordTemplatesActions WHERE ActionTemplateID = " & intActionTemplateID.ToString & _
                " AND RecordTypeID = " & intRecordTypeID.ToString & _
                " AND TemplateID = " & intTemplateID.ToString & _
                " AND InstanceID = " & intInstanceID.ToString

        Dim db As Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        intResult = db.ExecuteNonQuery(CommandType.Text, strSQL)
        db = Nothing

        Return intResult

    End Function
End Class

''' <summary>
''' Page with no logic of its own: Page_Load is empty, so whatever it shows comes from VersaCalendar
''' and the page markup.
''' </summary>
Public Class CalendarPage
    Inherits System.Web.UI.Page

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents VersaCalendar As CalendarModule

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

    End Sub


End Class
