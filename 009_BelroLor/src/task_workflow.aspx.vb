' Runs a drag-and-drop editor that puts the tasks of either a task template (chosen by template
' and record type) or a single record (chosen by record id and record type) into one linear
' workflow. On a first, non-postback request the context comes from the query string. On every
' postback it comes back from hidden fields, and SaveWorkflow rewrites the stored chain from the
' ordered list posted in hdnWorkflowTasks before anything is rendered. SetSourceTasks then fills
' divSourceArea with unchained tasks, SetTargetTasks fills divDropArea with the chained tasks in
' WorkflowOrder, and the context is written back to the hidden fields for the next round trip. A
' grid path also exists: GetAllTasks must load the shared dsWorkflowTasks before dgActions is
' bound, because CheckAction fills each row's predecessor and successor lists from it.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Class task_workflow
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shared SQL text buffer. Each method assigns it fresh just before executing, so its value
    ''' never carries meaning from one call to the next.
    ''' </summary>
    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Read when the page object is created. Every SqlDatabase built in this class uses this
    ''' string, while oGlobalSettings.ConnectionString only goes to oSecurityCheck.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString

    ''' <summary>
    ''' Chooses the date format in CheckAction. Page_Load reloads it from oGlobalSettings on each
    ''' request.
    ''' </summary>
    Dim intRegion As Integer = 0
    Dim intSiteID As Integer = 0
    ''' <summary>
    ''' A new page object serves each request, so these context fields start at 0 and Page_Load must
    ''' reload them from the query string or the hidden fields every time. CheckAction reads these
    ''' fields, not parameters.
    ''' </summary>
    Dim intTemplateID As Integer = 0
    Dim intRecordID As Integer = 0
    Dim intRecordTypeID As Integer = 0
    Dim oSecurityCheck As New SecurityCheck
    ''' <summary>
    ''' Written by GetAllTasks and read by Set_PredecessorSuccessorList. Tables(0) exists only after
    ''' GetAllTasks has run in the same request, so the lists cannot be filled before that.
    ''' </summary>
    Dim dsWorkflowTasks As New DataSet

    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Only set from hdnSaveMode on a postback, so a first request never takes the close branch
        ' below.
        Dim intSaveMode As Integer = 0
        intRegion = oGlobalSettings.Region
        intSiteID = oGlobalSettings.SiteID
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        'Check Module Package
        Dim bModule As Boolean = False
        Dim oAppLicense As New AlreRen.belroLor.Library.ApplicationLicense
        oAppLicense.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        ' CheckModule is only consulted when CheckLicenseKey succeeds. Otherwise bModule stays
        ' False and the request is redirected.
        If oAppLicense.CheckLicenseKey("") = True Then bModule = oAppLicense.CheckModule(AlreRen.belroLor.Library.License.Module.Tasks)
        oAppLicense = Nothing
        If bModule = False Then
            ' Response.Redirect with one argument ends the response, so none of the code below
            ' runs when the module check fails.
            Response.Redirect("LicenseRestriction.aspx?moduleid=18")
        End If

        If (Me.Page.IsPostBack = False) Then
            'Set Initial page values from URL parameters
            If IsNumeric(Request.QueryString("templateid")) Then
                ' IsNumeric also accepts values such as "3.5". The implicit conversion rounds half
                ' to even (2.5 gives 2, 3.5 gives 4), and a numeric string outside the Integer
                ' range makes the conversion throw.
                intTemplateID = Request.QueryString("templateid")
            Else
                intTemplateID = 0
            End If
            If IsNumeric(Request.QueryString("recordid")) Then
                intRecordID = Request.QueryString("recordid")
            Else
                intRecordID = 0
            End If
            If IsNumeric(Request.QueryString("recordtypeid")) Then
                intRecordTypeID = Request.QueryString("recordtypeid")
            Else
                intRecordTypeID = 0
            End If
        Else
            'Set Context from Postback Hidden Fields
            If IsNumeric(hdnSaveMode.Value) Then
                ' The hidden fields hold whatever the end of the previous Page_Load wrote, so a
                ' postback sees the same template, record and record type the page was rendered
                ' with.
                intSaveMode = CInt(hdnSaveMode.Value)
            Else
                intSaveMode = 0
            End If
            If IsNumeric(hdnTemplateID.Value) Then
                intTemplateID = CInt(hdnTemplateID.Value)
            Else
                intTemplateID = 0
            End If
            If IsNumeric(hdnRecordID.Value) Then
                intRecordID = CInt(hdnRecordID.Value)
            Else
                intRecordID = 0
            End If
            ' After these reads every postback saves, whatever hdnSaveMode holds. The posted order
            ' is therefore stored before the source and target lists are rebuilt from the
            ' database, and the rebuilt lists show the saved state.
            If IsNumeric(hdnRecordTypeID.Value) Then
                intRecordTypeID = CInt(hdnRecordTypeID.Value)
            Else
                intRecordTypeID = 0
            End If
            'Save Workflow
            Call SaveWorkflow(intTemplateID, intRecordID, intRecordTypeID)
        End If 'Is PostBack

        'Close Page
        If (intSaveMode = 2) Then
            ' Save mode 2 ends editing after the save just done: the browser is sent to close.htm
            ' and no lists are built for this response.
            Response.Redirect("close.htm")
            Exit Sub
        End If

        'Get Record Source and Target Tasks (with workflow)
        If (intRecordID <> 0 Or intTemplateID <> 0) And intRecordTypeID <> 0 Then
            ' Both lists need a record type plus either a template or a record id. Inside each
            ' method a nonzero template id wins. For example, templateid 5 with recordid 0 and
            ' recordtypeid 8 uses the template queries, while templateid 0 with recordid 120 uses
            ' the record queries.
            Call SetSourceTasks(intTemplateID, intRecordID, intRecordTypeID)
            Call SetTargetTasks(intTemplateID, intRecordID, intRecordTypeID)
        End If

        'Set Context to Hidden Fields
        Me.hdnTemplateID.Value = intTemplateID.ToString
        ' Writing the context back after the lists are built lets the next postback read it from
        ' hdnTemplateID, hdnRecordID and hdnRecordTypeID instead of the query string.
        Me.hdnRecordID.Value = intRecordID.ToString
        Me.hdnRecordTypeID.Value = intRecordTypeID.ToString

    End Sub

#Region "Private Functions"

    ''' <summary>
    ''' Builds one draggable DIV in divSourceArea for each task that is not in the stored chain. It
    ''' always returns True; a failing query surfaces as an exception from ExecuteDataSet.
    ''' </summary>
    Public Function SetSourceTasks(ByVal intTemplateID As Integer, _
                                   ByVal intRecordID As Integer, _
                                   ByVal intRecordTypeID As Integer) As Boolean

        'Collect Values for Record and assign to variables
        Dim intCnt As Integer = 0
        Dim intTaskID As Integer = 0
        Dim intInstanceID As Integer = 0
        Dim strActionTitle As String = String.Empty

        'SQL Statement
        If intTemplateID <> 0 Then
            ' The LEFT JOIN matches a workflow row on all four keys, and the WorkflowOrder IS NULL
            ' filter keeps only template actions with no such row. SaveWorkflow writes a
            ' WorkflowOrder on every row it inserts, so chained actions drop out here.
            strSQL = "SELECT dbo.tbl_RecordTemplatesActions.TemplateID, dbo.tbl_RecordTemplatesActions.RecordTypeID, dbo.tbl_RecordTemplatesActions.ActionTemplateID AS TaskID, dbo.tbl_RecordTemplatesActions.InstanceID, dbo.tbl_ActionTemplates.ActionTitle, dbo.tbl_ActionTemplateWorkflows.PredecessorID, dbo.tbl_ActionTemplateWorkflows.PredecessorInstanceID, dbo.tbl_ActionTemplateWorkflows.SuccessorID, dbo.tbl_ActionTemplateWorkflows.SuccessorInstanceID, dbo.tbl_ActionTemplateWorkflows.WorkflowOrder FROM dbo.tbl_RecordTemplatesActions INNER JOIN dbo.tbl_ActionTemplates ON dbo.tbl_RecordTemplatesActions.ActionTemplateID = dbo.tbl_ActionTemplates.TemplateID LEFT OUTER JOIN dbo.tbl_ActionTemplateWorkflows ON dbo.tbl_RecordTemplatesActions.TemplateID = dbo.tbl_ActionTemplateWorkflows.TemplateID AND dbo.tbl_RecordTemplatesActions.RecordTypeID = dbo.tbl_ActionTemplateWorkflows.RecordTypeID AND dbo.tbl_RecordTemplatesActions.ActionTemplateID = dbo.tbl_ActionTemplateWorkflows.ActionTemplateID AND dbo.tbl_RecordTemplatesActions.InstanceID = dbo.tbl_ActionTemplateWorkflows.InstanceID WHERE (dbo.tbl_RecordTemplatesActions.TemplateID = " & intTemplateID.ToString & ") And (dbo.tbl_RecordTemplatesActions.RecordTypeID = " & intRecordTypeID.ToString & ") AND (dbo.tbl_ActionTemplateWorkflows.WorkflowOrder Is NULL) ORDER BY dbo.tbl_ActionTemplateWorkflows.WorkflowOrder"
        Else
            ' In SQL, AND binds tighter than OR, so this WHERE is four groups, each repeating the
            ' record filter. A task qualifies if it has no workflow row (NULL) or if its row has a
            ' 0 predecessor or successor. The chain ends that SaveWorkflow writes are -1 and -2,
            ' not 0.
            strSQL = "SELECT dbo.tbl_Actions.TaskID, 0 AS InstanceID, dbo.tbl_Actions.ActionTitle FROM dbo.tbl_Actions LEFT OUTER JOIN dbo.tbl_ActionWorkflows ON dbo.tbl_Actions.TaskID = dbo.tbl_ActionWorkflows.TaskID WHERE (dbo.tbl_Actions.RecordID = " & intRecordID.ToString & ") AND (dbo.tbl_Actions.RecordTypeID = " & intRecordTypeID.ToString & ") AND (dbo.tbl_ActionWorkflows.PredecessorID = 0) OR (dbo.tbl_Actions.RecordID = " & intRecordID.ToString & ") AND (dbo.tbl_Actions.RecordTypeID = " & intRecordTypeID.ToString & ") AND (dbo.tbl_ActionWorkflows.PredecessorID IS NULL) OR (dbo.tbl_Actions.RecordID = " & intRecordID.ToString & ") AND (dbo.tbl_Actions.RecordTypeID = " & intRecordTypeID.ToString & ") AND (dbo.tbl_ActionWorkflows.SuccessorID = 0) OR (dbo.tbl_Actions.RecordID = " & intRecordID.ToString & ") AND (dbo.tbl_Actions.RecordTypeID = " & intRecordTypeID.ToString & ") AND (dbo.tbl_ActionWorkflows.SuccessorID IS NULL)"
        End If

        Dim sqlDB As New SqlDatabase(strConnect)
        Dim dsContact As New DataSet
        ' The query yields one table, and each of its rows becomes one DIV, in the order the rows
        ' are returned.
        dsContact = sqlDB.ExecuteDataSet(CommandType.Text, strSQL)

        'CREATE DIV ELEMENTS

        For intCnt = 0 To dsContact.Tables(0).Rows.Count - 1

            ' A null TaskID leaves the previous row's value in intTaskID, whereas InstanceID and
            ' ActionTitle are reset for every row.
            If IsDBNull(dsContact.Tables(0).Rows(intCnt).Item("TaskID")) = False Then intTaskID = CInt(dsContact.Tables(0).Rows(intCnt).Item("TaskID"))
            If IsDBNull(dsContact.Tables(0).Rows(intCnt).Item("InstanceID")) = False Then
                intInstanceID = CInt(dsContact.Tables(0).Rows(intCnt).Item("InstanceID"))
            Else
                intInstanceID = 0
            End If
            If IsDBNull(dsContact.Tables(0).Rows(intCnt).Item("ActionTitle")) = False Then
                strActionTitle = CStr(dsContact.Tables(0).Rows(intCnt).Item("ActionTitle"))
            Else
                strActionTitle = ""
            End If

            ' The container is looked up on every pass. The DirectCast throws if the control found
            ' is not an HtmlGenericControl.
            Dim divOptionGroups As HtmlControls.HtmlGenericControl = DirectCast(FindControl("divSourceArea"), HtmlControls.HtmlGenericControl)

            Dim ctlDiv As New HtmlControls.HtmlGenericControl()
            ' The ID is the row position (divSource0, divSource1, …). It is unique within this
            ' list and distinct from the divTarget IDs built by SetTargetTasks.
            ctlDiv.ID = "divSource" & intCnt.ToString
            ctlDiv.TagName = "DIV"
            ctlDiv.Attributes.Add("draggable", "true")
            ctlDiv.Attributes.Add("class", "item")
            ctlDiv.Attributes.Add("ondragover", "itemOver(event);")
            ctlDiv.Attributes.Add("ondragstart", "itemDrag(event);")
            ctlDiv.Attributes.Add("ondragend", "itemDragEnd(event);")
            ' In template mode TaskID is the ActionTemplateID aliased by the query. Together with
            ' data-instanceid this is the same id and instance pair that each hdnWorkflowTasks
            ' entry starts with.
            ctlDiv.Attributes.Add("data-recordid", intTaskID.ToString)
            ctlDiv.Attributes.Add("data-instanceid", intInstanceID.ToString)
            If intTemplateID <> 0 Then
                ' Template mode shows the instance. Action template 12, instance 2, titled Review
                ' gives "12 (2) : Review"; in record mode task 40 gives "40: Review".
                ctlDiv.InnerText = intTaskID.ToString & " (" & intInstanceID.ToString & ") : " & strActionTitle
                ctlDiv.Attributes.Add("title", intTaskID.ToString & " (" & intInstanceID.ToString & ") : " & strActionTitle)
            Else
                ctlDiv.InnerText = intTaskID.ToString & ": " & strActionTitle
                ctlDiv.Attributes.Add("title", intTaskID.ToString & ": " & strActionTitle)
            End If
            ' The click handlers receive only the task id, as a quoted string. The instance id
            ' reaches the client only through data-instanceid.
            ctlDiv.Attributes.Add("onclick", "cmdRecordClick(this, '" & intTaskID.ToString & "');")
            ctlDiv.Attributes.Add("ondblclick", "cmdRecordDblClick(this, '" & intTaskID.ToString & "');")
            divOptionGroups.Controls.Add(ctlDiv)
            ctlDiv.Dispose()
            ctlDiv = Nothing

        Next

        dsContact.Dispose()
        dsContact = Nothing
        Return True

    End Function

    ''' <summary>
    ''' Builds DIVs in divDropArea for the tasks that are in the stored chain. It mirrors
    ''' SetSourceTasks except for the queries, the container and the ID prefix, so items from either
    ''' area have the same shape and handlers.
    ''' </summary>
    Public Function SetTargetTasks(ByVal intTemplateID As Integer, _
                                   ByVal intRecordID As Integer, _
                                   ByVal intRecordTypeID As Integer) As Boolean

        'Collect Values for Record and assign to variables
        Dim intCnt As Integer = 0
        Dim intTaskID As Integer = 0
        Dim intInstanceID As Integer = 0
        Dim strActionTitle As String = String.Empty

        'SQL Statement
        If intTemplateID <> 0 Then
            ' The INNER JOIN keeps only template actions that have a workflow row. Sorting by
            ' WorkflowOrder shows them in the order the last save assigned.
            strSQL = "SELECT dbo.tbl_RecordTemplatesActions.TemplateID, dbo.tbl_RecordTemplatesActions.RecordTypeID, dbo.tbl_RecordTemplatesActions.ActionTemplateID AS TaskID, dbo.tbl_RecordTemplatesActions.InstanceID, dbo.tbl_ActionTemplates.ActionTitle, dbo.tbl_ActionTemplateWorkflows.PredecessorID, dbo.tbl_ActionTemplateWorkflows.PredecessorInstanceID, dbo.tbl_ActionTemplateWorkflows.SuccessorID, dbo.tbl_ActionTemplateWorkflows.SuccessorInstanceID, dbo.tbl_ActionTemplateWorkflows.WorkflowOrder FROM dbo.tbl_RecordTemplatesActions INNER JOIN dbo.tbl_ActionTemplates ON dbo.tbl_RecordTemplatesActions.ActionTemplateID = dbo.tbl_ActionTemplates.TemplateID INNER JOIN dbo.tbl_ActionTemplateWorkflows ON dbo.tbl_RecordTemplatesActions.TemplateID = dbo.tbl_ActionTemplateWorkflows.TemplateID AND dbo.tbl_RecordTemplatesActions.RecordTypeID = dbo.tbl_ActionTemplateWorkflows.RecordTypeID AND dbo.tbl_RecordTemplatesActions.ActionTemplateID = dbo.tbl_ActionTemplateWorkflows.ActionTemplateID AND dbo.tbl_RecordTemplatesActions.InstanceID = dbo.tbl_ActionTemplateWorkflows.InstanceID WHERE (dbo.tbl_RecordTemplatesActions.TemplateID = " & intTemplateID.ToString & ") And (dbo.tbl_RecordTemplatesActions.RecordTypeID = " & intRecordTypeID.ToString & ") ORDER BY dbo.tbl_ActionTemplateWorkflows.WorkflowOrder"
        Else
            ' The INNER JOIN drops tasks without a workflow row. The nonzero predecessor or
            ' successor test is the opposite of the zero tests in SetSourceTasks, so a task with a
            ' workflow row appears in only one of the two areas.
            strSQL = "SELECT dbo.tbl_Actions.TaskID, 0 AS InstanceID, dbo.tbl_Actions.ActionTitle FROM dbo.tbl_Actions INNER JOIN dbo.tbl_ActionWorkflows ON dbo.tbl_Actions.TaskID = dbo.tbl_ActionWorkflows.TaskID WHERE (dbo.tbl_Actions.RecordID = " & intRecordID.ToString & ") AND (dbo.tbl_Actions.RecordTypeID = " & intRecordTypeID.ToString & ") AND (dbo.tbl_ActionWorkflows.PredecessorID <> 0) OR (dbo.tbl_Actions.RecordID = " & intRecordID.ToString & ") AND (dbo.tbl_Actions.RecordTypeID = " & intRecordTypeID.ToString & ") AND (dbo.tbl_ActionWorkflows.SuccessorID <> 0) ORDER BY dbo.tbl_ActionWorkflows.WorkflowOrder"
        End If

        Dim sqlDB As New SqlDatabase(strConnect)
        Dim dsContact As New DataSet
        dsContact = sqlDB.ExecuteDataSet(CommandType.Text, strSQL)

        'CREATE DIV ELEMENTS

        For intCnt = 0 To dsContact.Tables(0).Rows.Count - 1

            If IsDBNull(dsContact.Tables(0).Rows(intCnt).Item("TaskID")) = False Then intTaskID = CInt(dsContact.Tables(0).Rows(intCnt).Item("TaskID"))
            If IsDBNull(dsContact.Tables(0).Rows(intCnt).Item("InstanceID")) = False Then
                intInstanceID = CInt(dsContact.Tables(0).Rows(intCnt).Item("InstanceID"))
            Else
                intInstanceID = 0
            End If
            If IsDBNull(dsContact.Tables(0).Rows(intCnt).Item("ActionTitle")) = False Then
                strActionTitle = CStr(dsContact.Tables(0).Rows(intCnt).Item("ActionTitle"))
            Else
                strActionTitle = ""
            End If

            ' Same element shape as the source items, so the client handlers treat items in both
            ' areas alike.
            Dim divOptionGroups As HtmlControls.HtmlGenericControl = DirectCast(FindControl("divDropArea"), HtmlControls.HtmlGenericControl)

            Dim ctlDiv As New HtmlControls.HtmlGenericControl()
            ' Row positions again give divTarget0, divTarget1 and so on, so target IDs never clash
            ' with source IDs.
            ctlDiv.ID = "divTarget" & intCnt.ToString
            ctlDiv.TagName = "DIV"
            ctlDiv.Attributes.Add("draggable", "true")
            ctlDiv.Attributes.Add("class", "item")
            ctlDiv.Attributes.Add("ondragover", "itemOver(event);")
            ctlDiv.Attributes.Add("ondragstart", "itemDrag(event);")
            ctlDiv.Attributes.Add("ondragend", "itemDragEnd(event);")
            ctlDiv.Attributes.Add("data-recordid", intTaskID.ToString)
            ctlDiv.Attributes.Add("data-instanceid", intInstanceID.ToString)
            If intTemplateID <> 0 Then
                ctlDiv.InnerText = intTaskID.ToString & " (" & intInstanceID.ToString & ") : " & strActionTitle
                ctlDiv.Attributes.Add("title", intTaskID.ToString & " (" & intInstanceID.ToString & ") : " & strActionTitle)
            Else
                ctlDiv.InnerText = intTaskID.ToString & ": " & strActionTitle
                ctlDiv.Attributes.Add("title", intTaskID.ToString & ": " & strActionTitle)
            End If
            ctlDiv.Attributes.Add("onclick", "cmdRecordClick(this, '" & intTaskID.ToString & "');")
            ctlDiv.Attributes.Add("ondblclick", "cmdRecordDblClick(this, '" & intTaskID.ToString & "');")
            divOptionGroups.Controls.Add(ctlDiv)
            ctlDiv.Dispose()
            ctlDiv = Nothing

        Next

        dsContact.Dispose()
        dsContact = Nothing
        Return True

    End Function


    ''' <summary>
    ''' Binds the tasks of the template or record to dgActions. Both queries return the TaskID,
    ''' ActionTemplateID, InstanceID, predecessor and successor id and instance, DateEntered and
    ''' DueDate columns that CheckAction reads for each row.
    ''' </summary>
    Public Function Get_RecordTasks(ByVal intTemplateID As Integer, _
                                    ByVal intRecordID As Integer, _
                                    ByVal intRecordTypeID As Integer) As Boolean

        'Get Record
        Select Case intRecordTypeID
            Case 1
                Dim oRecord As New AlreRen.belroLor.Library.CallDetails
                oRecord.ConnectionString = strConnect
                oRecord.CallID = intRecordID
                '==========================================================================

            Case 4
                Dim oRecord As New AlreRen.belroLor.Library.ProblemDetails
                oRecord.ConnectionString = strConnect
                oRecord.ProblemID = intRecordID
                '==========================================================================

            Case 8
                Dim oRecord As New AlreRen.belroLor.Library.ChangeRequestDetails
                oRecord.ConnectionString = strConnect
                oRecord.ChangeRequestID = intRecordID
                '==========================================================================

        End Select

        'Get Records
        If intTemplateID > 0 Then
            ' TaskID is fixed at 0 and the title comes from TemplateName. The RIGHT OUTER JOIN
            ' onto tbl_RecordTemplatesActions keeps every template action even when template
            ' details, status, risk or a workflow row are missing. No ORDER BY is given.
            strSQL = "SELECT 0 AS TaskID, dbo.tbl_RecordTemplatesActions.ActionTemplateID, dbo.tbl_RecordTemplatesActions.InstanceID, dbo.tbl_ActionTemplates.TemplateName AS ActionTitle, dbo.tbl_ActionTemplateWorkflows.PredecessorID, dbo.tbl_ActionTemplateWorkflows.PredecessorInstanceID, dbo.tbl_ActionTemplateWorkflows.SuccessorID, dbo.tbl_ActionTemplateWorkflows.SuccessorInstanceID, dbo.tbl_ActionTemplates.PercentComplete, dbo.tbl_ActionTemplates.DateEntered, dbo.tbl_ActionTemplates.DueDate, dbo.tbl_ActionStatus.ActionStatus, dbo.tbl_ActionRisk.Risk, dbo.tbl_ActionTemplates.AssignedToFirstName + ' ' + dbo.tbl_ActionTemplates.AssignedToLastName AS AssignedTo FROM dbo.tbl_ActionRisk RIGHT OUTER JOIN dbo.tbl_ActionTemplates ON dbo.tbl_ActionRisk.RiskID = dbo.tbl_ActionTemplates.RiskID LEFT OUTER JOIN  dbo.tbl_ActionStatus ON dbo.tbl_ActionTemplates.ActionStatusID = dbo.tbl_ActionStatus.ActionStatusID RIGHT OUTER JOIN dbo.tbl_RecordTemplatesActions LEFT OUTER JOIN dbo.tbl_ActionTemplateWorkflows ON dbo.tbl_RecordTemplatesActions.RecordTypeID = dbo.tbl_ActionTemplateWorkflows.RecordTypeID AND dbo.tbl_RecordTemplatesActions.TemplateID = dbo.tbl_ActionTemplateWorkflows.TemplateID AND dbo.tbl_RecordTemplatesActions.InstanceID = dbo.tbl_ActionTemplateWorkflows.InstanceID AND dbo.tbl_RecordTemplatesActions.ActionTemplateID = dbo.tbl_ActionTemplateWorkflows.ActionTemplateID ON dbo.tbl_ActionTemplates.TemplateID = dbo.tbl_RecordTemplatesActions.ActionTemplateID WHERE (dbo.tbl_RecordTemplatesActions.TemplateID = " & intTemplateID.ToString & ") AND (dbo.tbl_RecordTemplatesActions.RecordTypeID = " & intRecordTypeID.ToString & ")"
        Else
            ' Template and instance columns are forced to 0, so predecessor and successor
            ' instances are always 0 here. LEFT JOINs keep tasks that lack a workflow row, risk or
            ' status, and rows are sorted by DueDate ascending.
            strSQL = "SELECT tbl_Actions.TaskID, 0 AS ActionTemplateID, 0 AS InstanceID, tbl_Actions.ActionTitle, tbl_ActionStatus.ActionStatus, tbl_Actions.PercentComplete, tbl_Actions.AssignedToFirstName + ' ' + tbl_Actions.AssignedToLastName AS AssignedTo, tbl_ActionRisk.Risk, tbl_Actions.DateEntered, tbl_Actions.DueDate, dbo.tbl_ActionWorkflows.PredecessorID, 0 AS PredecessorInstanceID, dbo.tbl_ActionWorkflows.SuccessorID, 0 AS SuccessorInstanceID FROM tbl_Actions LEFT OUTER JOIN dbo.tbl_ActionWorkflows ON dbo.tbl_Actions.TaskID = dbo.tbl_ActionWorkflows.TaskID LEFT OUTER JOIN tbl_ActionRisk ON tbl_Actions.RiskID = tbl_ActionRisk.RiskID LEFT OUTER JOIN tbl_ActionStatus ON tbl_Actions.ActionStatusID = tbl_ActionStatus.ActionStatusID WHERE tbl_Actions.RecordID = " & intRecordID.ToString & " AND tbl_Actions.RecordTypeID = " & intRecordTypeID.ToString & " ORDER BY DueDate ASC"
        End If

        Dim sqlDB As New SqlDatabase(strConnect)
        Dim dsRecord As New DataSet
        dsRecord = sqlDB.ExecuteDataSet(CommandType.Text, strSQL)

        ' dsRecord can be disposed after DataBind, since binding has already created the grid
        ' items.
        dgActions.Visible = True
        dgActions.DataSource = dsRecord.Tables(0).DefaultView
        dgActions.DataBind()
        If intTemplateID > 0 Then
            ' The indexes are positions in dgActions.Columns. Reordering the grid's columns
            ' changes which column each mode hides: column 1 in template mode, columns 2 and 3 in
            ' record mode.
            dgActions.Columns(1).Visible = False
        Else
            dgActions.Columns(2).Visible = False
            dgActions.Columns(3).Visible = False
        End If

        dsRecord.Dispose()
        dsRecord = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Formats each bound grid item. Only Item and AlternatingItem rows are processed, so header,
    ''' footer and pager rows are skipped. It relies on the class-level context that Page_Load set
    ''' and on dsWorkflowTasks already holding a table.
    ''' </summary>
    Public Sub CheckAction(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)

        If objArgs.Item.ItemType = ListItemType.Item Or _
                objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            'Process Each Record
            Dim drViewItem As DataRowView = DirectCast(objArgs.Item.DataItem, DataRowView)
            ' Nothing gives DateTime.MinValue here. It is always overwritten before use.
            Dim dtmDateTime As DateTime = Nothing
            Dim strDateTime As String = String.Empty

            Dim intTaskID As Integer = 0
            Dim intTaskTemplateID As Integer = 0
            Dim intInstanceID As Integer = 0
            Dim intPredecessorID As Integer = 0
            Dim intPredecessorInstanceID As Integer = 0
            Dim intSuccessorID As Integer = 0
            Dim intSuccessorInstanceID As Integer = 0

            ' Null columns leave 0. For example, a task with no workflow row gets predecessor 0
            ' and successor 0, which selects the None entry that GetAllTasks adds.
            If IsDBNull(drViewItem("TaskID")) = False Then intTaskID = CInt(drViewItem("TaskID"))
            If IsDBNull(drViewItem("ActionTemplateID")) = False Then intTaskTemplateID = CInt(drViewItem("ActionTemplateID"))
            If IsDBNull(drViewItem("InstanceID")) = False Then intInstanceID = CInt(drViewItem("InstanceID"))

            If IsDBNull(drViewItem("PredecessorID")) = False Then intPredecessorID = CInt(drViewItem("PredecessorID"))
            If IsDBNull(drViewItem("PredecessorInstanceID")) = False Then intPredecessorInstanceID = CInt(drViewItem("PredecessorInstanceID"))
            If IsDBNull(drViewItem("SuccessorID")) = False Then intSuccessorID = CInt(drViewItem("SuccessorID"))
            If IsDBNull(drViewItem("SuccessorInstanceID")) = False Then intSuccessorInstanceID = CInt(drViewItem("SuccessorInstanceID"))

            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & intTaskID.ToString & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & intTaskID.ToString & "');"

            ' Storing the ids in hidden inputs inside the row lets a later pass over
            ' dgActions.Items (as in SaveWorkflowOLD) tell which task and instance each row stands
            ' for.
            Dim hdnTaskID As HtmlControls.HtmlInputHidden = DirectCast(objArgs.Item.FindControl("hdnTaskID"), HtmlControls.HtmlInputHidden)
            hdnTaskID.Value = intTaskID.ToString
            Dim hdnTaskTemplateID As HtmlControls.HtmlInputHidden = DirectCast(objArgs.Item.FindControl("hdnTaskTemplateID"), HtmlControls.HtmlInputHidden)
            hdnTaskTemplateID.Value = intTaskTemplateID.ToString
            Dim hdnInstanceID As HtmlControls.HtmlInputHidden = DirectCast(objArgs.Item.FindControl("hdnInstanceID"), HtmlControls.HtmlInputHidden)
            hdnInstanceID.Value = intInstanceID.ToString

            'DATE ENTERED
            Dim lblDateEntered As Label = DirectCast(objArgs.Item.FindControl("dateentered"), Label)
            If IsDBNull(drViewItem("DateEntered")) = False Then
                dtmDateTime = CDate(drViewItem("DateEntered"))
                ' Regions -1 and 1 put the month first; -2, 2 and any other value put the day
                ' first. Regions -1 and -2 use 24-hour time; the rest use 12-hour time with an
                ' AM/PM designator.
                Select Case intRegion
                    Case -1 'jp
                        strDateTime = Format(dtmDateTime, "MM/dd/yyyy HH:mm:ss")
                    Case -2 'uk
                        strDateTime = Format(dtmDateTime, "dd/MM/yyyy HH:mm:ss")
                    Case 1 'us
                        strDateTime = Format(dtmDateTime, "MM/dd/yyyy h:mm:ss tt")
                    Case 2 'za
                        strDateTime = Format(dtmDateTime, "dd/MM/yyyy h:mm:ss tt")
                    Case Else
                        strDateTime = Format(dtmDateTime, "dd/MM/yyyy h:mm:ss tt")
                End Select
                lblDateEntered.Text = strDateTime
            End If

            'DATE DUE
            lblDateEntered = DirectCast(objArgs.Item.FindControl("datedue"), Label)
            ' lblDateEntered is reused here to hold the due date label, so this block writes to
            ' datedue, not dateentered.
            If IsDBNull(drViewItem("DueDate")) = False Then
                dtmDateTime = CDate(drViewItem("DueDate"))
                Select Case intRegion
                    Case -1 'jp
                        strDateTime = Format(dtmDateTime, "MM/dd/yyyy HH:mm:ss")
                    Case -2 'uk
                        strDateTime = Format(dtmDateTime, "dd/MM/yyyy HH:mm:ss")
                    Case 1 'us
                        strDateTime = Format(dtmDateTime, "MM/dd/yyyy h:mm:ss tt")
                    Case 2 'za
                        strDateTime = Format(dtmDateTime, "dd/MM/yyyy h:mm:ss tt")
                    Case Else
                        strDateTime = Format(dtmDateTime, "dd/MM/yyyy h:mm:ss tt")
                End Select
                lblDateEntered.Text = strDateTime
            End If

            'PREDECESSOR
            Dim lstTemp As DropDownList = DirectCast(objArgs.Item.FindControl("lstPredecessor"), DropDownList)
            ' Passes the class-level context with this row's predecessor pair, so the list selects
            ' the matching task. The successor call below does the same with the successor pair.
            Set_PredecessorSuccessorList(intTemplateID, intRecordID, intRecordTypeID, lstTemp, intPredecessorID, intPredecessorInstanceID)

            'SUCCESSOR
            lstTemp = DirectCast(objArgs.Item.FindControl("lstSuccessor"), DropDownList)
            Set_PredecessorSuccessorList(intTemplateID, intRecordID, intRecordTypeID, lstTemp, intSuccessorID, intSuccessorInstanceID)

        End If

    End Sub


    ''' <summary>
    ''' Loads every selectable option for the predecessor and successor lists into dsWorkflowTasks.
    ''' This must run before CheckAction is reached for any row.
    ''' </summary>
    Public Function GetAllTasks(ByVal intTemplateID As Integer, _
                                    ByVal intRecordID As Integer, _
                                    ByVal intRecordTypeID As Integer) As Boolean

        Dim sqlDB As New SqlDatabase(strConnect)
        ' Clear empties the old data set's tables, and the ExecuteDataSet result below then
        ' replaces the object entirely.
        dsWorkflowTasks.Clear()

        'Get Task Records
        If intTemplateID > 0 Then
            ' Gives one option per template action labelled "ActionTemplateID:InstanceID Title",
            ' for example "12:2 Review", plus Start (-1), End (-2) and None (0) rows. UNION
            ' removes duplicate rows, and sorting by ActionTemplateID puts End, Start and None
            ' ahead of any action with a positive id.
            strSQL = "SELECT 0 AS TaskID, dbo.tbl_RecordTemplatesActions.ActionTemplateID, dbo.tbl_RecordTemplatesActions.InstanceID, CAST(dbo.tbl_RecordTemplatesActions.ActionTemplateID AS nvarchar) + ':' + CAST(dbo.tbl_RecordTemplatesActions.InstanceID AS nvarchar) + ' ' + dbo.tbl_ActionTemplates.ActionTitle AS TaskLabel FROM dbo.tbl_RecordTemplatesActions LEFT OUTER JOIN dbo.tbl_ActionTemplates ON dbo.tbl_RecordTemplatesActions.ActionTemplateID = dbo.tbl_ActionTemplates.TemplateID WHERE (dbo.tbl_RecordTemplatesActions.TemplateID = " & intTemplateID.ToString & ") AND (dbo.tbl_RecordTemplatesActions.RecordTypeID = " & intRecordTypeID.ToString & ") UNION SELECT -1 AS TaskID, -1 AS ActionTemplateID, 0 AS InstanceID, 'Start' AS TaskLabel UNION SELECT -2 AS TaskID, -2 AS ActionTemplateID, 0 AS InstanceID, 'End' AS TaskLabel UNION SELECT 0 AS TaskID, 0 AS ActionTemplateID, 0 AS InstanceID, 'None' AS TaskLabel ORDER BY dbo.tbl_RecordTemplatesActions.ActionTemplateID, dbo.tbl_RecordTemplatesActions.InstanceID"
        Else
            ' Each task is labelled "TaskID: Title", for example "40: Review". The Start, End and
            ' None rows carry TaskIDs -1, -2 and 0, and sorting by TaskID puts them first in that
            ' order: End, Start, None.
            strSQL = "SELECT tbl_Actions.TaskID, 0 AS ActionTemplateID, 0 AS InstanceID, (CAST(tbl_Actions.TaskID AS nvarchar) + ': ' + tbl_Actions.ActionTitle) AS TaskLabel FROM tbl_Actions WHERE tbl_Actions.RecordID = " & intRecordID.ToString & " AND tbl_Actions.RecordTypeID = " & intRecordTypeID.ToString & "UNION SELECT -1 AS TaskID, 0 AS ActionTemplateID, 0 AS InstanceID, 'Start' AS TaskLabel UNION SELECT -2 AS TaskID, 0 AS ActionTemplateID, 0 AS InstanceID, 'End' AS TaskLabel UNION SELECT 0 AS TaskID, 0 AS ActionTemplateID, 0 AS InstanceID, 'None' AS TaskLabel ORDER BY TaskID ASC"
        End If
        dsWorkflowTasks = sqlDB.ExecuteDataSet(CommandType.Text, strSQL)

        sqlDB = Nothing
        Return True

    End Function

    ''' <summary>
    ''' Replaces the stored chain completely. It deletes every workflow row in scope, parses the
    ''' posted hdnWorkflowTasks list, then inserts one row per entry, linking each entry to its
    ''' neighbours by list position. It always returns True.
    ''' </summary>
    Public Function SaveWorkflow(intTemplateID As Integer, intRecordID As Integer, intRecordTypeID As Integer) As Boolean

        Dim i As Integer = 0
        Dim strList As String = String.Empty
        Dim intTaskID As Integer = 0
        Dim intActionTemplateID As Integer = 0
        Dim intInstanceID As Integer = 0
        Dim intPredecessorID As Integer = 0
        Dim intPredecessorInstanceID As Integer = 0
        Dim intSuccessorID As Integer = 0
        Dim intSuccessorInstanceID As Integer = 0
        Dim intWorkflowOrder As Integer = 0
        Dim dsTmp As New DataSet
        ' An in-memory staging table. It holds the parsed entries in posted order, because that
        ' order defines the links.
        Dim dtTmp As New DataTable("Workflow")
        dtTmp.Columns.Add("TaskID", System.Type.GetType("System.Int32"))
        dtTmp.Columns.Add("InstanceID", System.Type.GetType("System.Int32"))
        dtTmp.Columns.Add("WorkflowOrder", System.Type.GetType("System.Int32"))

        Dim sqlDB As New SqlDatabase(strConnect)

        'Delete Workflow Records
        If intTemplateID <> 0 Then
            ' Every workflow row for this template and record type is removed, so the posted list
            ' must hold the whole new chain. An empty list leaves the template with no workflow.
            strSQL = "DELETE FROM tbl_ActionTemplateWorkflows WHERE TemplateID = " & intTemplateID.ToString & " AND RecordTypeID = " & intRecordTypeID.ToString
            sqlDB.ExecuteNonQuery(CommandType.Text, strSQL)
        Else
            ' Removes the workflow rows of every task that belongs to this record and record type,
            ' whether or not that task is posted again.
            strSQL = "DELETE FROM tbl_ActionWorkflows WHERE TaskID IN (SELECT dbo.tbl_Actions.TaskID FROM dbo.tbl_Actions INNER JOIN dbo.tbl_ActionWorkflows ON dbo.tbl_Actions.TaskID = dbo.tbl_ActionWorkflows.TaskID WHERE(dbo.tbl_Actions.RecordID = " & intRecordID.ToString & ") And (dbo.tbl_Actions.RecordTypeID = " & intRecordTypeID.ToString & "))"
            sqlDB.ExecuteNonQuery(CommandType.Text, strSQL)
        End If

        'Read Workflow List
        strList = hdnWorkflowTasks.Value
        If strList <> "" Then
            ' Entries are separated by ";" and each entry is "TaskID,InstanceID,WorkflowOrder".
            ' For example, "12,2,1;15,1,2" gives two rows in that order.
            Dim arrWorkflowTasks As Array = Split(strList, ";")
            Dim arrTaskFields As Array
            For i = 0 To arrWorkflowTasks.Length - 1
                arrTaskFields = Split(arrWorkflowTasks(i), ",")
                ' Entries without exactly three fields are skipped, such as the empty entry left
                ' by a trailing ";". Non-numeric fields become 0 rather than failing.
                If arrTaskFields.Length = 3 Then
                    'TaskID
                    If IsNumeric(arrTaskFields(0)) Then intTaskID = CInt(arrTaskFields(0)) Else intTaskID = 0
                    'InstanceID
                    If IsNumeric(arrTaskFields(1)) Then intInstanceID = CInt(arrTaskFields(1)) Else intInstanceID = 0
                    'WorkflowOrder
                    If IsNumeric(arrTaskFields(2)) Then intWorkflowOrder = CInt(arrTaskFields(2)) Else intWorkflowOrder = 0
                    Dim drTmp As DataRow = dtTmp.NewRow()
                    drTmp("TaskID") = intTaskID
                    drTmp("InstanceID") = intInstanceID
                    drTmp("WorkflowOrder") = intWorkflowOrder
                    dtTmp.Rows.Add(drTmp)
                End If
                arrTaskFields = Nothing
            Next
            arrWorkflowTasks = Nothing
        End If

        dsTmp.Clear()
        dsTmp.Tables.Add(dtTmp)

        If intTemplateID <> 0 Then
            ' Links follow row position. For entries 12, 15, 20, task 12 gets predecessor -1 and
            ' successor 15, task 15 gets 12 and 20, and task 20 gets 15 and -2. The -1 and -2
            ' match the Start and End options from GetAllTasks.
            For i = 0 To dsTmp.Tables(0).Rows.Count - 1
                intActionTemplateID = CInt(dsTmp.Tables(0).Rows(i)("TaskID"))
                intWorkflowOrder = CInt(dsTmp.Tables(0).Rows(i)("WorkflowOrder"))
                intInstanceID = CInt(dsTmp.Tables(0).Rows(i)("InstanceID"))
                ' A single row is both first and last, so it gets Start as predecessor and End as
                ' successor, each with instance 0.
                If dsTmp.Tables(0).Rows.Count = 1 Then
                    intPredecessorID = -1
                    intSuccessorID = -2
                    intPredecessorInstanceID = 0
                    intSuccessorInstanceID = 0
                Else
                    If i = 0 Then
                        intPredecessorID = -1
                        intPredecessorInstanceID = 0
                    Else
                        intPredecessorID = CInt(dsTmp.Tables(0).Rows(i - 1)("TaskID"))
                        intPredecessorInstanceID = CInt(dsTmp.Tables(0).Rows(i - 1)("InstanceID"))
                    End If
                    If i = dsTmp.Tables(0).Rows.Count - 1 Then
                        intSuccessorID = -2
                        intSuccessorInstanceID = 0
                    Else
                        intSuccessorID = CInt(dsTmp.Tables(0).Rows(i + 1)("TaskID"))
                        intSuccessorInstanceID = CInt(dsTmp.Tables(0).Rows(i + 1)("InstanceID"))
                    End If
                End If
                ' WorkflowOrder is stored exactly as posted and is not derived from position.
                ' SetTargetTasks sorts by it, so the client must send values that agree with the
                ' list order.
                strSQL = "INSERT INTO tbl_ActionTemplateWorkflows (TemplateID, RecordTypeID, ActionTemplateID, InstanceID, PredecessorID, PredecessorInstanceID, SuccessorID, SuccessorInstanceID, WorkflowOrder) VALUES (" & intTemplateID.ToString & ", " & intRecordTypeID.ToString & ", " & intActionTemplateID.ToString & ", " & intInstanceID.ToString & ", " & intPredecessorID.ToString & ", " & intPredecessorInstanceID.ToString & ", " & intSuccessorID.ToString & ", " & intSuccessorInstanceID.ToString & ", " & intWorkflowOrder & ")"
                sqlDB.ExecuteNonQuery(CommandType.Text, strSQL)
            Next
        Else
            ' Record mode builds the same position-based chain from TaskID alone. Instances are
            ' not stored in tbl_ActionWorkflows.
            For i = 0 To dsTmp.Tables(0).Rows.Count - 1
                intTaskID = CInt(dsTmp.Tables(0).Rows(i)("TaskID"))
                intWorkflowOrder = CInt(dsTmp.Tables(0).Rows(i)("WorkflowOrder"))
                If dsTmp.Tables(0).Rows.Count = 1 Then
                    intPredecessorID = -1
                    intSuccessorID = -2
                Else
                    If i = 0 Then
                        intPredecessorID = -1
                    Else
                        intPredecessorID = CInt(dsTmp.Tables(0).Rows(i - 1)("TaskID"))
                    End If
                    If i = dsTmp.Tables(0).Rows.Count - 1 Then
                        intSuccessorID = -2
                    Else
                        intSuccessorID = CInt(dsTmp.Tables(0).Rows(i + 1)("TaskID"))
                    End If
                End If
                strSQL = "INSERT INTO tbl_ActionWorkflows (TaskID, PredecessorID, SuccessorID, WorkflowOrder) VALUES (" & intTaskID.ToString & ", " & intPredecessorID.ToString & ", " & intSuccessorID.ToString & ", " & intWorkflowOrder & ")"
                sqlDB.ExecuteNonQuery(CommandType.Text, strSQL)
            Next
        End If

        dsTmp.Dispose()
        dsTmp = Nothing

        sqlDB = Nothing
        Return True

    End Function

    ''' <summary>
    ''' Saves links read from the bound dgActions rows instead of the posted list. For each row it
    ''' reads the hidden ids and the selected predecessor and successor, then deletes and reinserts
    ''' that task's workflow row. It writes no WorkflowOrder, so rows saved this way are ordered
    ''' differently by SetTargetTasks.
    ''' </summary>
    Public Function SaveWorkflowOLD(intTemplateID As Integer, intRecordID As Integer, intRecordTypeID As Integer) As Boolean

        Dim sqlDB As New SqlDatabase(strConnect)
        Dim intCnt As Integer = 0
        Dim lstTemp As New DropDownList
        Dim hdnTemp As New HtmlControls.HtmlInputHidden
        Dim intTaskID As Integer = 0
        Dim intTaskTemplateID As Integer = 0
        Dim intInstanceID As Integer = 0
        Dim intPredcessorTaskID As Integer = 0
        Dim intPredcessorInstanceID As Integer = 0
        Dim intSuccessorTaskID As Integer = 0
        Dim intSuccessorInstanceID As Integer = 0


        'ITERATE THROUGH ALL WORKFLOW TABLE RECORDS
        '--------------------------------------------------
        For intCnt = 0 To dgActions.Items.Count - 1

            ' A template id above 0 selects the template tables and the "id:instance" list values;
            ' otherwise the record tables and plain TaskID values are used.
            If intTemplateID > 0 Then

                'Get ActionTemplateID Value
                intTaskTemplateID = 0
                hdnTemp = DirectCast(dgActions.Items(intCnt).FindControl("hdnTaskTemplateID"), HtmlControls.HtmlInputHidden)
                If Not IsNothing(hdnTemp) Then
                    If IsNumeric(hdnTemp.Value) = True Then intTaskTemplateID = CInt(hdnTemp.Value)
                End If

                'Get InstanceID Value
                intInstanceID = 0
                hdnTemp = DirectCast(dgActions.Items(intCnt).FindControl("hdnInstanceID"), HtmlControls.HtmlInputHidden)
                If Not IsNothing(hdnTemp) Then
                    If IsNumeric(hdnTemp.Value) = True Then intInstanceID = CInt(hdnTemp.Value)
                End If

                'Get Predcessor Values
                intPredcessorTaskID = 0
                intPredcessorInstanceID = 0
                lstTemp = DirectCast(dgActions.Items(intCnt).FindControl("lstPredecessor"), DropDownList)
                If Not IsNothing(lstTemp) Then
                    ' Template list values come from Set_PredecessorSuccessorList as
                    ' "ActionTemplateID:InstanceID". For example, "-1:0" gives predecessor -1 with
                    ' instance 0; a value that does not split into two parts leaves both at 0.
                    Dim arrWorkflow As Array = Split(lstTemp.SelectedItem.Value, ":")
                    If arrWorkflow.Length = 2 Then
                        If IsNumeric(arrWorkflow(0)) Then
                            intPredcessorTaskID = CInt(arrWorkflow(0))
                        End If
                        If IsNumeric(arrWorkflow(1)) Then
                            intPredcessorInstanceID = CInt(arrWorkflow(1))
                        End If
                    End If
                    arrWorkflow = Nothing
                End If


                'Get Successor Values
                intSuccessorTaskID = 0
                intSuccessorInstanceID = 0
                lstTemp = DirectCast(dgActions.Items(intCnt).FindControl("lstSuccessor"), DropDownList)
                If Not IsNothing(lstTemp) Then
                    Dim arrWorkflow As Array = Split(lstTemp.SelectedItem.Value, ":")
                    If arrWorkflow.Length = 2 Then
                        If IsNumeric(arrWorkflow(0)) Then
                            intSuccessorTaskID = CInt(arrWorkflow(0))
                        End If
                        If IsNumeric(arrWorkflow(1)) Then
                            intSuccessorInstanceID = CInt(arrWorkflow(1))
                        End If
                    End If
                    arrWorkflow = Nothing
                End If

                'Save Workflow Links for Task
                If intTaskTemplateID <> 0 And intInstanceID <> 0 Then

                    'Delete Existing Workflow Link Details for Task
                    strSQL = "DELETE FROM tbl_ActionTemplateWorkflows WHERE TemplateID = " & intTemplateID.ToString & " AND RecordTypeID = " & intRecordTypeID.ToString & " AND ActionTemplateID = " & intTaskTemplateID.ToString & " AND InstanceID = " & intInstanceID.ToString
                    ' Only rows whose template id and instance are both nonzero are saved, so a
                    ' row carrying instance 0 is skipped. Deleting by all four keys first keeps
                    ' one workflow row per action instance.
                    sqlDB.ExecuteNonQuery(CommandType.Text, strSQL)

                    'Add New Workflow Link Record for Task
                    strSQL = "INSERT INTO tbl_ActionTemplateWorkflows (TemplateID, RecordTypeID, ActionTemplateID, InstanceID, PredecessorID, PredecessorInstanceID, SuccessorID, SuccessorInstanceID) VALUES (" & intTemplateID.ToString & ", " & intRecordTypeID.ToString & ", " & intTaskTemplateID.ToString & ", " & intInstanceID.ToString & ", " & intPredcessorTaskID.ToString & ", " & intPredcessorInstanceID.ToString & ", " & intSuccessorTaskID.ToString & ", " & intSuccessorInstanceID.ToString & ")"
                    sqlDB.ExecuteNonQuery(CommandType.Text, strSQL)

                End If

            Else

                'Get TaskID Value
                intTaskID = 0
                hdnTemp = DirectCast(dgActions.Items(intCnt).FindControl("hdnTaskID"), HtmlControls.HtmlInputHidden)
                If Not IsNothing(hdnTemp) Then
                    If IsNumeric(hdnTemp.Value) = True Then intTaskID = CInt(hdnTemp.Value)
                End If

                'Get Predcessor Value
                intPredcessorTaskID = 0
                lstTemp = DirectCast(dgActions.Items(intCnt).FindControl("lstPredecessor"), DropDownList)
                If Not IsNothing(lstTemp) Then
                    ' Record lists are bound with TaskID as the value, so the selected value
                    ' converts directly; None gives 0.
                    If IsNumeric(lstTemp.SelectedItem.Value) = True Then intPredcessorTaskID = CInt(lstTemp.SelectedItem.Value)
                End If

                'Get Successor Value
                intSuccessorTaskID = 0
                lstTemp = DirectCast(dgActions.Items(intCnt).FindControl("lstSuccessor"), DropDownList)
                If Not IsNothing(lstTemp) Then
                    If IsNumeric(lstTemp.SelectedItem.Value) = True Then intSuccessorTaskID = CInt(lstTemp.SelectedItem.Value)
                End If

                'Save Workflow Links for Task
                If intTaskID <> 0 Then

                    ' The delete-then-insert pair keeps one workflow row per task. A task id of 0
                    ' never gets a row.
                    strSQL = "DELETE FROM tbl_ActionWorkflows WHERE TaskID = " & intTaskID.ToString
                    sqlDB.ExecuteNonQuery(CommandType.Text, strSQL)

                    strSQL = "INSERT INTO tbl_ActionWorkflows (TaskID, PredecessorID, SuccessorID) VALUES (" & intTaskID.ToString & ", " & intPredcessorTaskID.ToString & ", " & intSuccessorTaskID.ToString & ")"
                    sqlDB.ExecuteNonQuery(CommandType.Text, strSQL)

                End If

            End If

        Next

        sqlDB = Nothing
        Return True

    End Function

    ''' <summary>
    ''' Fills one DropDownList from dsWorkflowTasks and selects the option matching intListValue
    ''' (plus intInstanceID in template mode). It needs GetAllTasks to have run first, and it always
    ''' returns True.
    ''' </summary>
    Public Function Set_PredecessorSuccessorList(intTemplateID As Integer, _
                                                 intRecordID As Integer, _
                                                 intRecordTypeID As Integer, _
                                                 ByRef objDDList As DropDownList, _
                                                 intListValue As Integer, _
                                                 intInstanceID As Integer) As Boolean

        Dim intCnt As Integer = 0

        If intTemplateID > 0 Then
            For intCnt = 0 To dsWorkflowTasks.Tables(0).Rows.Count - 1
                Dim itmTask As New ListItem
                itmTask.Text = CStr(dsWorkflowTasks.Tables(0).Rows(intCnt).Item("TaskLabel"))
                ' The value joins ActionTemplateID and InstanceID with ":". For example, action 12
                ' instance 2 gives "12:2", Start gives "-1:0" and None "0:0", which
                ' SaveWorkflowOLD splits back apart.
                itmTask.Value = CStr(dsWorkflowTasks.Tables(0).Rows(intCnt).Item("ActionTemplateID") & ":" & dsWorkflowTasks.Tables(0).Rows(intCnt).Item("InstanceID"))
                objDDList.Items.Add(itmTask)
                itmTask = Nothing
            Next
            objDDList.DataBind()
            ' The key is built the same way, so a predecessor of 15 with instance 1 looks for
            ' "15:1". When nothing matches, IndexOf returns -1 and the list keeps its default
            ' first item.
            intCnt = objDDList.Items.IndexOf(objDDList.Items.FindByValue(intListValue.ToString & ":" & intInstanceID.ToString))
            If intCnt <> -1 Then objDDList.SelectedIndex = intCnt
        Else
            ' Record mode binds TaskID as the value and TaskLabel as the text, so matching uses
            ' the task id alone. A predecessor of -1 selects Start.
            objDDList.DataSource = dsWorkflowTasks.Tables(0).DefaultView
            objDDList.DataValueField = "TaskID"
            objDDList.DataTextField = "TaskLabel"
            objDDList.DataBind()
            intCnt = objDDList.Items.IndexOf(objDDList.Items.FindByValue(intListValue.ToString))
            If intCnt <> -1 Then objDDList.SelectedIndex = intCnt
        End If

        Return True

    End Function

#End Region

End Class
