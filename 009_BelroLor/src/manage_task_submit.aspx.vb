' Fills the queue page's template drop-downs and its two watcher grids from the database. One
' action ID list splits the system actions between the grids: gvWatcherType receives the actions
' not in the list, and gvTaskWatcherType receives the actions in it. For gvWatcherType, the
' template list is loaded into the shared dsUpdateTemplates field before the grid binds, because
' the per-row RowDataBound handler reuses that table for every row's drop-down. The row handlers
' turn NULL columns from the outer joins into 0 or unchecked boxes. A separate check compares the
' current queue count with the license's queue limit.
Imports Microsoft.Exchange.WebServices.Data
Imports MailBee.Pop3Mail
Imports System.Data.SqlClient
Imports AlreRen.belroLor.Library
Imports System.Net.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Class manage_queue
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Loads tbl_CallUpdateTemplates and binds it to the drop-down picked by index: 1 update, 2
    ''' reply, 3 forward, 4 close; any other index binds nothing. The three record-type cases run
    ''' the same query, and any other intRecordTypeID leaves strSQL with whatever it last held.
    ''' </summary>
    Public Function Set_UpdateTemplate_List(ByVal index As Int32, ByVal intRecordTypeID As Int32) As Boolean

        Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim ds As New DataSet

        Select Case intRecordTypeID
            Case 1 'Contact
                strSQL = "SELECT TemplateID, TemplateName FROM tbl_CallUpdateTemplates ORDER BY TemplateName"
            Case 4 'Task
                strSQL = "SELECT TemplateID, TemplateName FROM tbl_CallUpdateTemplates ORDER BY TemplateName"
            Case 8 'Company
                strSQL = "SELECT TemplateID, TemplateName FROM tbl_CallUpdateTemplates ORDER BY TemplateName"
        End Select

        ds = db.ExecuteDataSet(CommandType.Text, strSQL)

        Select Case index
            Case 1
                'Set the record update template for the specified record parameter
                lstUpdateTemplate.DataSource = ds.Tables(0).DefaultView
                lstUpdateTemplate.DataValueField = "TemplateID"
                lstUpdateTemplate.DataTextField = "TemplateName"
                lstUpdateTemplate.DataBind()
                ' Inserted after DataBind because binding replaces the item list; this first entry
                ' has value "0" and serves as the placeholder.
                lstUpdateTemplate.Items.Insert(0, New ListItem("{ Select Below }", "0"))
            Case 2
                'Set the reply template for the specified record parameter
                lstReplyTemplate.DataSource = ds.Tables(0).DefaultView
                lstReplyTemplate.DataValueField = "TemplateID"
                lstReplyTemplate.DataTextField = "TemplateName"
                lstReplyTemplate.DataBind()
                lstReplyTemplate.Items.Insert(0, New ListItem("{ Select Below }", "0"))
            Case 3
                'Set the forward template for the specified record parameter
                lstForwardTemplate.DataSource = ds.Tables(0).DefaultView
                lstForwardTemplate.DataValueField = "TemplateID"
                lstForwardTemplate.DataTextField = "TemplateName"
                lstForwardTemplate.DataBind()
                lstForwardTemplate.Items.Insert(0, New ListItem("{ Select Below }", "0"))
            Case 4
                lstCloseTemplate.DataSource = ds.Tables(0).DefaultView
                lstCloseTemplate.DataValueField = "TemplateID"
                lstCloseTemplate.DataTextField = "TemplateName"
                lstCloseTemplate.DataBind()
                lstCloseTemplate.Items.Insert(0, New ListItem("{ Select Below }", "0"))
        End Select

        'Release Resources
        ds.Dispose()
        ds = Nothing

        db = Nothing
        Return True

    End Function

    ''' <summary>
    ''' Loads the template list first and then binds gvWatcherType, because binding the grid runs
    ''' Bind_Watchers for each row and that handler reads the template list.
    ''' </summary>
    Public Function Get_WatcherTemplates(ByVal intQueueID As Int32)

        'Get the possible watcher templates that can be assigned
        Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim ds As DataSet

        ' The UNION adds a row with TemplateID 0, so each watcher row's drop-down has an entry for
        ' rows with no template. The result goes into dsUpdateTemplates, which Bind_Watchers reads
        ' during the DataBind below.
        strSQL = "SELECT TemplateID, TemplateName FROM tbl_CallUpdateTemplates UNION SELECT 0 As TemplateID, '{Select Below}' As TemplateName ORDER BY TemplateName"
        dsUpdateTemplates = db.ExecuteDataSet(CommandType.Text, strSQL)

        'Get the potential Watchers with templates
        ds = New DataSet
        ' The LEFT OUTER JOIN keeps each action even when it has no template row for this queue or
        ' a row with NULL QueueID; the template columns then come back NULL. The CASE takes the
        ' template row's Watchers when set and otherwise the action's own value. Get_TaskWatchers
        ' uses this same ID list with IN, so an action appears in only one of the two grids.
        strSQL = "SELECT tbl_SystemActions.ActionID, tbl_SystemActions.ActionName, tbl_SystemActionTemplates.QueueID, tbl_SystemActionTemplates.TemplateID, " & _
                 "(CASE WHEN tbl_SystemActionTemplates.Watchers IS NULL THEN tbl_SystemActions.Watchers ELSE tbl_SystemActionTemplates.Watchers END) As Watchers, tbl_SystemActionTemplates.PrimaryIsWatcher, " & _
                 "tbl_SystemActionTemplates.SecondaryIsWatcher FROM tbl_SystemActions LEFT OUTER JOIN tbl_SystemActionTemplates ON tbl_SystemActionTemplates.ActionID = tbl_SystemActions.ActionID AND " & _
                 "(tbl_SystemActionTemplates.QueueID = " & intQueueID.ToString & " OR tbl_SystemActionTemplates.QueueID IS NULL)  WHERE (tbl_SystemActions.ActionID NOT IN (50,51,52,53,54,55,56,57,58,59,60,61,62,63,64,65,66,67,68,69,70,71,72,73,74," & _
                 "75,76,77,83,84,85,86,87,88,90,91,262,266,269,270)) " & _
                 " ORDER BY tbl_SystemActions.ActionName"

        ds = db.ExecuteDataSet(CommandType.Text, strSQL)

        ' Binding raises RowDataBound for each row, which runs Bind_Watchers.
        gvWatcherType.DataSource = ds.Tables(0).DefaultView
        gvWatcherType.DataBind()


        'Release Resources
        ds.Dispose()
        ds = Nothing
        db = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Binds gvTaskWatcherType with the actions in the ID list that Get_WatcherTemplates excludes.
    ''' It uses the same join and Watchers fallback but returns no template, primary or secondary
    ''' columns.
    ''' </summary>
    Public Function Get_TaskWatchers(ByVal intQueueID As Int32)

        'Get the possible watcher templates that can be assigned
        Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)


        'Get the potential Watchers with templates
        Dim ds As New DataSet
        strSQL = "SELECT tbl_SystemActions.ActionID, tbl_SystemActions.ActionName, tbl_SystemActionTemplates.QueueID, " & _
                 "(CASE WHEN tbl_SystemActionTemplates.Watchers IS NULL THEN tbl_SystemActions.Watchers ELSE tbl_SystemActionTemplates.Watchers END) As Watchers FROM tbl_SystemActions LEFT OUTER JOIN tbl_SystemActionTemplates ON tbl_SystemActionTemplates.ActionID = tbl_SystemActions.ActionID AND " & _
                 "(tbl_SystemActionTemplates.QueueID = " & intQueueID.ToString & " OR tbl_SystemActionTemplates.QueueID IS NULL)  WHERE (tbl_SystemActions.ActionID IN (50,51,52,53,54,55,56,57,58,59,60,61,62,63,64,65,66,67,68,69,70,71,72,73,74," & _
                 "75,76,77,83,84,85,86,87,88,90,91,262,266,269,270)) " & _
                 " ORDER BY tbl_SystemActions.ActionName"

        ds = db.ExecuteDataSet(CommandType.Text, strSQL)

        gvTaskWatcherType.DataSource = ds.Tables(0).DefaultView
        gvTaskWatcherType.DataBind()


        'Release Resources
        ds.Dispose()
        ds = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Starts at True and returns that value unchanged when CheckLicenseKey returns False;
    ''' otherwise the test below decides.
    ''' </summary>
    Public Function CheckNumQueuesForLicense() As Boolean
        Dim blnAllow As Boolean = True
        Dim objLicense As New ApplicationLicense

        'Check for free license first
        objLicense.ConnectionString = strConnect
        If objLicense.CheckLicenseKey("") Then

            ' True only if adding one queue would exceed MaxQueues and MaxQueues is below 255.
            ' With MaxQueues 5 and 5 existing queues, 6 > 5 gives True; with 2 existing queues, 3
            ' > 5 is false and the result is False.
            If (objLicense.Get_QueueCount() + 1) > objLicense.MaxQueues And objLicense.MaxQueues < 255 Then
                blnAllow = True 'Always allow User to have one record over for entry if at max minus 1
            Else
                blnAllow = False
            End If
        End If

        objLicense = Nothing

        Return blnAllow

    End Function

    'Bind Update Template DropDownList to Current Value for Each Update Command Row
    Public Sub Bind_Watchers(ByVal objSender As Object, ByVal objArgs As GridViewRowEventArgs) Handles gvWatcherType.RowDataBound

        ' Header, footer and pager rows are skipped; only data rows carry a DataRowView.
        If objArgs.Row.RowType = DataControlRowType.DataRow Then

            Dim drv As DataRowView = CType(objArgs.Row.DataItem, DataRowView)
            ' These controls are found by ID in the row's template; FindControl returns Nothing
            ' for an absent ID, and the assignments below would then fail.
            Dim currentActionID As HtmlControls.HtmlInputHidden = CType(objArgs.Row.FindControl("hdnActionID"), HtmlControls.HtmlInputHidden)
            Dim currentWatcher As CheckBox = CType(objArgs.Row.FindControl("chkWatcher"), CheckBox)
            Dim currentPrimaryWatcher As CheckBox = CType(objArgs.Row.FindControl("chkPrimaryWatcher"), CheckBox)
            Dim currentSecondaryWatcher As CheckBox = CType(objArgs.Row.FindControl("chkSecondaryWatcher"), CheckBox)
            Dim currentTemplateList As DropDownList = CType(objArgs.Row.FindControl("lstUpdateTemplate"), DropDownList)
            '   Set the Action ID for this record in the Data Grid (hidden)
            If Not IsDBNull(drv("ActionID")) Then
                currentActionID.Value = drv("ActionID")
            Else
                currentActionID.Value = 0
            End If

            '   Set thie Watcher Checkbox according to database values
            If Not IsDBNull(drv("Watchers")) Then
                ' Watchers is already the template value or the action value from the query's
                ' CASE; it is NULL only when both are NULL.
                currentWatcher.Checked = drv("Watchers")
            Else
                currentWatcher.Checked = False
            End If
            '   Set thie Primary Watcher Checkbox according to database values
            If Not IsDBNull(drv("PrimaryIsWatcher")) Then
                ' PrimaryIsWatcher and SecondaryIsWatcher are NULL when the action has no matching
                ' template row, which leaves both boxes unchecked.
                currentPrimaryWatcher.Checked = drv("PrimaryIsWatcher")
            Else
                currentPrimaryWatcher.Checked = False
            End If
            '   Set thie Secondary Watcher Checkbox according to database values
            If Not IsDBNull(drv("SecondaryIsWatcher")) Then
                currentSecondaryWatcher.Checked = drv("SecondaryIsWatcher")
            Else
                currentSecondaryWatcher.Checked = False
            End If
            'Set the CallUpdateTemplates to the dsUpdateTemplates
            'created on each postback
            currentTemplateList.DataSource = dsUpdateTemplates.Tables(0)
            ' Every row binds the same table, the one Get_WatcherTemplates placed in
            ' dsUpdateTemplates before binding the grid.
            currentTemplateList.DataTextField = "TemplateName"
            currentTemplateList.DataValueField = "TemplateID"
            currentTemplateList.DataBind()

            If Not IsDBNull(drv("TemplateID")) Then
                ' A row with no template selects 0, the placeholder row added by the UNION; a
                ' stored TemplateID must also be present in the loaded list to be selected.
                currentTemplateList.SelectedValue = CInt(drv("TemplateID"))
            Else
                currentTemplateList.SelectedValue = 0
            End If

        End If


    End Sub
    'Bind Update Template DropDownList to Current Value for Each Update Command Row
    Public Sub Bind_TaskWatchers(ByVal objSender As Object, ByVal objArgs As GridViewRowEventArgs) Handles gvTaskWatcherType.RowDataBound

        ' Same per-row setup as Bind_Watchers for the task grid, limited to the action ID and the
        ' watcher checkbox because Get_TaskWatchers returns no template columns.
        If objArgs.Row.RowType = DataControlRowType.DataRow Then

            Dim drv As DataRowView = CType(objArgs.Row.DataItem, DataRowView)
            Dim currentActionID As HtmlControls.HtmlInputHidden = CType(objArgs.Row.FindControl("hdnTaskActionID"), HtmlControls.HtmlInputHidden)
            Dim currentWatcher As CheckBox = CType(objArgs.Row.FindControl("chkTaskWatcher"), CheckBox)
            '   Set the Action ID for this record in the Data Grid (hidden)
            If Not IsDBNull(drv("ActionID")) Then
                currentActionID.Value = drv("ActionID")
            Else
                currentActionID.Value = 0
            End If

            '   Set thie Watcher Checkbox according to database values
            If Not IsDBNull(drv("Watchers")) Then
                ' Checked comes from the template or default Watchers value chosen by the query;
                ' NULL leaves the box unchecked.
                currentWatcher.Checked = drv("Watchers")
            Else
                currentWatcher.Checked = False
            End If

        End If


    End Sub
End Class
