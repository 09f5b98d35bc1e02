' Loads, creates and edits one tag routing rule stored as a row in tbl_TagRoutingRules. The row's
' TagRoutingData column holds an XML document with one CallTag section and a TaskTags list of Task
' elements. Page_Load admits only administrators. It then either reads the rule named by the
' ruleid query value into the form and task grid, or, when the hidden save flag is posted, writes
' the row through SaveRuleDBData. Every change ends in SaveRuleXmlData, which reloads the XML,
' alters it by a mode number, writes it back and calls GetRuleData so the grid shows the stored
' state, while the hidden fields hdnRuleID, hdnEditTaskID and hdnDeleteTaskID carry the rule and
' task being worked on between postbacks.
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Xml

Partial Class manage_tagroute_rule
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Built for each page instance; its ConnectionString is the connection string that every query
    ''' method here hands to SqlDatabase.
    ''' </summary>
    Dim oGlobalSettings As AlreRen.belroLor.Library.GlobalSettings = New AlreRen.belroLor.Library.GlobalSettings
    Dim strConnect As String = oGlobalSettings.ConnectionString

    ''' <summary>
    ''' Used once in Page_Load and then set to Nothing, so no later method can call it.
    ''' </summary>
    Dim oSecurityCheck As SecurityCheck = New SecurityCheck()
    ''' <summary>
    ''' Stays -1 unless the check passes and reports an administrator; -1 triggers the redirect in
    ''' Page_Load, and any other value is written as CreatedBy and LastUpdatedBy.
    ''' </summary>
    Dim intReqUserID As Integer = -1

    ''' <summary>
    ''' Filled from the CallTemplate element in GetRuleData and copied into hdnCallTemplateID; it
    ''' keeps 0 when that element is absent or not numeric.
    ''' </summary>
    Dim intCallTemplateID As Integer = 0

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        oSecurityCheck.ConnectionString = strConnect

        ' Both conditions must hold to get a user ID; a signed-in user who is not an administrator
        ' leaves intReqUserID at -1 and is turned away below.
        If oSecurityCheck.RunCheck = True Then
            If oSecurityCheck.IsAdministrator = True Then
                intReqUserID = oSecurityCheck.UserID
            End If
        End If
        oSecurityCheck = Nothing

        ' Response.Redirect with only a URL ends the response, so nothing after this runs for a
        ' denied request.
        If intReqUserID = -1 Then
            Response.Redirect("../../denied.aspx")
        End If


        If Page.IsPostBack = False Then
            ' The query value is taken only when numeric, because later code converts hdnRuleID
            ' with CDbl; an absent or non-numeric value leaves the field empty, GetRuleData then
            ' does nothing, and a later save inserts a new rule.
            If IsNumeric(Request.QueryString("ruleid")) Then hdnRuleID.Value = Request.QueryString("ruleid")
            GetRuleData()
        Else
            ' Without the save flag a postback, such as one from the task buttons, changes no rule
            ' row here and leaves the work to the button handlers, which run after Page_Load.
            If hdnSave.Value = "1" Then SaveRuleDBData()
        End If

        ' Runs on every request, after any save, and clears and rebinds both lists before the
        ' click handlers run, which is why SaveRuleXmlData takes the chosen template and
        ' relative-to values straight from Request.Form.
        SetupCallTemplates()
        SetupTaskTemplates()

        Page.DataBind()

    End Sub


    ''' <summary>
    ''' Fills the form from the stored rule: the name and two flags from columns, the call tag and
    ''' call template from the CallTag XML, and the task grid from the Task elements under TaskTags.
    ''' It runs on first load and at the end of SaveRuleXmlData, so after a change the grid reflects
    ''' what was written.
    ''' </summary>
    Sub GetRuleData()
        Dim strSQL As String = String.Empty
        Dim strXML As String
        ' An empty hdnRuleID, as for a rule not yet saved, skips the whole load and leaves the
        ' form and grid as they are.
        If IsNumeric(hdnRuleID.Value) Then
            'get rule data
            strXML = String.Empty
            strSQL = "SELECT * FROM tbl_TagRoutingRules WHERE TagRoutingID = @TagRoutingID"
            Dim oDB As SqlDatabase = New SqlDatabase(strConnect)
            Dim oCmdRule As DbCommand = oDB.GetSqlStringCommand(strSQL)
            ' The ID is sent as Float after CDbl, so callers must keep hdnRuleID numeric before
            ' reaching this.
            oDB.AddInParameter(oCmdRule, "TagRoutingID", SqlDbType.Float, CDbl(hdnRuleID.Value))
            Dim oDataReader As SqlDataReader = oDB.ExecuteReader(oCmdRule)
            Try
                If oDataReader.Read Then
                    txtName.Value = oDataReader("TagRoutingName")
                    ' A NULL flag column shows as unchecked instead of failing the Boolean
                    ' assignment.
                    If IsDBNull(oDataReader("TagRoutingStatus")) = False Then
                        cbApplyRule.Checked = oDataReader("TagRoutingStatus")
                    Else
                        cbApplyRule.Checked = False
                    End If
                    If IsDBNull(oDataReader("OpenConfirmation")) = False Then
                        cbOpenConfirmation.Checked = oDataReader("OpenConfirmation")
                    Else
                        cbOpenConfirmation.Checked = False
                    End If
                    ' When TagRoutingData is NULL neither the call tag fields nor the grid are
                    ' touched, so the grid is not rebound.
                    If IsDBNull(oDataReader("TagRoutingData")) = False Then
                        strXML = oDataReader("TagRoutingData")

                        Dim oXmlDoc As New System.Xml.XmlDocument

                        oXmlDoc.LoadXml(strXML)

                        ' Only the first CallTag element is read; Item(0) gives Nothing when there
                        ' is none, which the check below guards.
                        Dim nodeCallTag As XmlNode = oXmlDoc.GetElementsByTagName("CallTag").Item(0)
                        Dim nodeCallTagValue As XmlNode
                        If nodeCallTag Is Nothing = False Then
                            nodeCallTagValue = nodeCallTag.SelectSingleNode("Tag")
                            If nodeCallTagValue Is Nothing = False Then
                                txtCallTag.Value = nodeCallTagValue.InnerText
                            End If
                            nodeCallTagValue = nodeCallTag.SelectSingleNode("CallTemplate")
                            If nodeCallTagValue Is Nothing = False Then
                                ' An empty or non-numeric CallTemplate, as in a new rule's
                                ' skeleton XML, leaves intCallTemplateID at 0 and
                                ' hdnCallTemplateID unchanged.
                                If IsNumeric(nodeCallTagValue.InnerText) Then
                                    intCallTemplateID = nodeCallTagValue.InnerText
                                    hdnCallTemplateID.Value = intCallTemplateID.ToString
                                End If
                            End If
                        End If

                        ' The table is built fresh on each call with one column per task field, so
                        ' the grid shows only tasks parsed in this call.
                        Dim dsTaskList As New DataSet
                        Dim dtTaskList As New DataTable
                        dtTaskList.TableName = "TaskTags"
                        dtTaskList.Columns.Add("id", Type.GetType("System.Int32"))
                        dtTaskList.Columns.Add("TagStart", Type.GetType("System.String"))
                        dtTaskList.Columns.Add("TagEnd", Type.GetType("System.String"))
                        dtTaskList.Columns.Add("RepeaterStart", Type.GetType("System.String"))
                        dtTaskList.Columns.Add("RepeaterEnd", Type.GetType("System.String"))
                        dtTaskList.Columns.Add("TaskTemplate", Type.GetType("System.Int32"))
                        dtTaskList.Columns.Add("RelativeTo", Type.GetType("System.Int32"))
                        dtTaskList.Columns.Add("RelativeTime", Type.GetType("System.Int32"))
                        dsTaskList.Tables.Clear()
                        dsTaskList.Tables.Add(dtTaskList)

                        Dim TaskTags As XmlNodeList
                        Dim Tasks As XmlNodeList
                        ' Every TaskTags element is scanned, and within it every child whose name,
                        ' compared in upper case, is TASK; any other child falls through the
                        ' Select.
                        TaskTags = oXmlDoc.GetElementsByTagName("TaskTags")
                        For Each tasktag As XmlNode In TaskTags
                            Tasks = tasktag.ChildNodes
                            For Each task As XmlNode In Tasks
                                Dim strTagStart As String = String.Empty
                                Dim strTagEnd As String = String.Empty
                                Dim strNodeName As String = task.Name.ToUpper
                                Select Case strNodeName
                                    Case "TASK"
                                        Dim intID As Integer = 0
                                        Dim attribCollection As XmlAttributeCollection = task.Attributes
                                        ' Attribute names are compared case-sensitively, so only a
                                        ' lowercase id counts; a missing or non-numeric id leaves
                                        ' intID at 0.
                                        For Each objAttrib As XmlAttribute In attribCollection
                                            If String.Compare(objAttrib.Name, "id") = 0 Then
                                                If IsNumeric(objAttrib.InnerXml.ToString) Then
                                                    intID = CInt(objAttrib.InnerXml.ToString)
                                                Else : intID = 0
                                                End If
                                            End If
                                        Next

                                        ' Each child element is optional; a missing one keeps its
                                        ' default of empty string or 0.
                                        Dim strTaskTagStart As String = String.Empty
                                        Dim strTaskTagEnd As String = String.Empty
                                        Dim strTaskRepeaterStart As String = String.Empty
                                        Dim strTaskRepeaterEnd As String = String.Empty
                                        Dim intTaskTemplateID As Integer = 0
                                        Dim intTaskRelativeTo As Integer = 0
                                        Dim intTaskRelativeTime As Integer = 0

                                        Dim tempTaskNode As XmlNode
                                        tempTaskNode = task.SelectSingleNode("TagStart")
                                        If tempTaskNode Is Nothing = False Then
                                            strTaskTagStart = tempTaskNode.InnerText
                                        End If
                                        tempTaskNode = task.SelectSingleNode("TagEnd")
                                        If tempTaskNode Is Nothing = False Then
                                            strTaskTagEnd = tempTaskNode.InnerText
                                        End If
                                        tempTaskNode = task.SelectSingleNode("RepeaterStart")
                                        If tempTaskNode Is Nothing = False Then
                                            strTaskRepeaterStart = tempTaskNode.InnerText
                                        End If
                                        tempTaskNode = task.SelectSingleNode("RepeaterEnd")
                                        If tempTaskNode Is Nothing = False Then
                                            strTaskRepeaterEnd = tempTaskNode.InnerText
                                        End If

                                        tempTaskNode = task.SelectSingleNode("TaskTemplate")
                                        If tempTaskNode Is Nothing = False Then
                                            If IsNumeric(tempTaskNode.InnerText) = True Then
                                                intTaskTemplateID = CInt(tempTaskNode.InnerText)
                                            End If
                                        End If
                                        ' Due-date settings are the relativeto and relativetime
                                        ' attributes of TaskDueDate, again matched
                                        ' case-sensitively; CheckTask shows relativetime as a
                                        ' number of seconds.
                                        tempTaskNode = task.SelectSingleNode("TaskDueDate")
                                        If tempTaskNode Is Nothing = False Then
                                            attribCollection = tempTaskNode.Attributes
                                            For Each objAttrib As XmlAttribute In attribCollection
                                                If String.Compare(objAttrib.Name, "relativeto") = 0 Then
                                                    If IsNumeric(objAttrib.InnerXml.ToString) Then
                                                        intTaskRelativeTo = CInt(objAttrib.InnerXml.ToString)
                                                    Else : intTaskRelativeTo = 0
                                                    End If
                                                End If
                                                If String.Compare(objAttrib.Name, "relativetime") = 0 Then
                                                    If IsNumeric(objAttrib.InnerXml.ToString) Then
                                                        intTaskRelativeTime = CInt(objAttrib.InnerXml.ToString)
                                                    Else : intTaskRelativeTime = 0
                                                    End If
                                                End If
                                            Next
                                        End If

                                        ' A task is listed only with a nonzero id, both tag texts,
                                        ' a nonzero template and a nonzero relativeto, while
                                        ' RelativeTime and the repeater texts may be 0 or empty.
                                        ' For example id 2, TagStart [a], TagEnd [/a],
                                        ' TaskTemplate 5, relativeto 1, relativetime 0 is shown,
                                        ' but the same task with TaskTemplate 0, the list
                                        ' placeholder, stays in the XML and is left out of the
                                        ' grid.
                                        If intID <> 0 And strTaskTagStart <> "" And strTaskTagEnd <> "" And intTaskTemplateID <> 0 And _
                                            intTaskRelativeTo <> 0 Then
                                            Dim drTask As DataRow = dsTaskList.Tables(0).NewRow()
                                            drTask("id") = intID
                                            drTask("TagStart") = Trim(strTaskTagStart)
                                            drTask("TagEnd") = Trim(strTaskTagEnd)
                                            drTask("RepeaterStart") = Trim(strTaskRepeaterStart)
                                            drTask("RepeaterEnd") = Trim(strTaskRepeaterEnd)
                                            drTask("TaskTemplate") = intTaskTemplateID
                                            drTask("RelativeTo") = intTaskRelativeTo
                                            drTask("RelativeTime") = intTaskRelativeTime
                                            dsTaskList.Tables(0).Rows.Add(drTask)
                                        End If
                                End Select
                            Next
                        Next
                        ' CheckTask has the grid row event signature and reads the id, RelativeTo
                        ' and RelativeTime columns filled above.
                        gvTaskList.DataSource = dsTaskList.Tables(0).DefaultView
                        gvTaskList.DataBind()
                    End If

            End If
            Finally
            ' Closing in Finally releases the reader even when LoadXml throws on stored text that
            ' is not well-formed XML.
            oDataReader.Close()
            oDataReader = Nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Writes the rule row: an UPDATE when hdnRuleID names an existing row, otherwise an INSERT
    ''' that seeds an empty XML skeleton and puts the new ID into hdnRuleID. It ends with
    ''' SaveRuleXmlData(1), which stores the call tag and call template in the XML and reloads the
    ''' form.
    ''' </summary>
    Sub SaveRuleDBData()
        Dim strSQL As String = String.Empty
        Dim strXMLColumns As String = String.Empty
        Dim strXMLValues As String = String.Empty
        Dim intTRO As Integer = 0
        Dim oDB As SqlDatabase = New SqlDatabase(strConnect)
        Dim oCmd As DbCommand = Nothing
        Dim bIsUpdate As Boolean = False
        ' A numeric ID with no matching row falls through to the insert path just as an empty ID
        ' does.
        If IsNumeric(hdnRuleID.Value) Then
            If IsUpdate() = True Then
                bIsUpdate = True
                ' TagRoutingData is not touched here; the XML is written separately by
                ' SaveRuleXmlData.
                strSQL = "UPDATE tbl_TagRoutingRules SET TagRoutingName = @TagRoutingName, " & _
                                                        "LastUpdated = @LastUpdated, " & _
                                                        "LastUpdatedBy = @LastUpdatedBy, " & _
                                                        "TagRoutingStatus = @TagRoutingStatus, " & _
                                                        "OpenConfirmation = @OpenConfirmation " & _
                                                        "WHERE TagRoutingID = @TagRoutingID"

                oCmd = oDB.GetSqlStringCommand(strSQL)
                oDB.AddInParameter(oCmd, "TagRoutingName", SqlDbType.NVarChar, txtName.Value)
                oDB.AddInParameter(oCmd, "LastUpdated", SqlDbType.DateTime, Format(Now, "yyyy/MM/dd HH:mm:ss"))
                oDB.AddInParameter(oCmd, "LastUpdatedBy", SqlDbType.Int, intReqUserID)
                oDB.AddInParameter(oCmd, "TagRoutingStatus", SqlDbType.Bit, cbApplyRule.Checked)
                oDB.AddInParameter(oCmd, "OpenConfirmation", SqlDbType.Bit, cbOpenConfirmation.Checked)
                oDB.AddInParameter(oCmd, "TagRoutingID", SqlDbType.Float, CDbl(hdnRuleID.Value))
                oDB.ExecuteNonQuery(oCmd)
            End If
        End If

        If bIsUpdate = False Then
            'get next display order value
            intTRO = GetNextRuleID()

            ' TagRoutingOrder for a new rule comes from GetNextRuleID, so it sorts after every
            ' existing rule.
            strXMLColumns = "(TagRoutingName, " & _
                            "TagRoutingData, " & _
                            "DateEntered, " & _
                            "LastUpdated, " & _
                            "CreatedBy, " & _
                            "LastUpdatedBy, " & _
                            "TagRoutingOrder, " & _
                            "TagRoutingStatus, " & _
                            "OpenConfirmation)"

            strXMLValues = "(@TagRoutingName, " & _
                            "@TagRoutingData, " & _
                            "@DateEntered, " & _
                            "@LastUpdated, " & _
                            "@CreatedBy, " & _
                            "@LastUpdatedBy, " & _
                            "@TagRoutingOrder, " & _
                            "@TagRoutingStatus, " & _
                            "@OpenConfirmation)"

            ' The batch inserts and then selects the identity value the insert produced, so the
            ' reader below returns the new rule's ID.
            strSQL = "INSERT INTO tbl_TagRoutingRules " & strXMLColumns & " VALUES " & strXMLValues & "; SELECT TagRoutingID FROM tbl_TagRoutingRules WHERE TagRoutingID = @@IDENTITY"

            oCmd = oDB.GetSqlStringCommand(strSQL)

            Dim strXML As String = String.Empty
            ' The skeleton gives the new rule one empty CallTag with Tag and CallTemplate children
            ' and an empty TaskTags element, the shape that mode 1 and the task modes of
            ' SaveRuleXmlData look for.
            strXML = "<TagRouting>" & Chr(13) & Chr(10) & _
                     "  <CallTag>" & Chr(13) & Chr(10) & _
                     "     <Tag></Tag>" & Chr(13) & Chr(10) & _
                     "     <CallTemplate></CallTemplate>" & Chr(13) & Chr(10) & _
                     "  </CallTag>" & Chr(13) & Chr(10) & _
                     "  <TaskTags>" & Chr(13) & Chr(10) & _
                     "  </TaskTags>" & Chr(13) & Chr(10) & _
                     "</TagRouting>" & Chr(13) & Chr(10)
            oDB.AddInParameter(oCmd, "TagRoutingName", SqlDbType.NVarChar, txtName.Value)
            oDB.AddInParameter(oCmd, "TagRoutingData", SqlDbType.NVarChar, strXML)
            ' Both timestamps are the same local time, sent as a formatted string for a DateTime
            ' parameter.
            oDB.AddInParameter(oCmd, "DateEntered", SqlDbType.DateTime, Format(Now, "yyyy/MM/dd HH:mm:ss"))
            oDB.AddInParameter(oCmd, "LastUpdated", SqlDbType.DateTime, Format(Now, "yyyy/MM/dd HH:mm:ss"))
            oDB.AddInParameter(oCmd, "CreatedBy", SqlDbType.Int, intReqUserID)
            oDB.AddInParameter(oCmd, "LastUpdatedBy", SqlDbType.Int, intReqUserID)
            oDB.AddInParameter(oCmd, "TagRoutingOrder", SqlDbType.Int, intTRO)
            oDB.AddInParameter(oCmd, "TagRoutingStatus", SqlDbType.Bit, cbApplyRule.Checked)
            oDB.AddInParameter(oCmd, "OpenConfirmation", SqlDbType.Bit, cbOpenConfirmation.Checked)
            ' If no row or a NULL ID comes back, hdnRuleID keeps its prior value, and the XML step
            ' below does nothing while that value is not numeric.
            Dim dataReader As SqlDataReader = oDB.ExecuteReader(oCmd)
            If dataReader.Read Then
                If IsDBNull(dataReader("TagRoutingID")) = False Then
                    hdnRuleID.Value = CInt(dataReader("TagRoutingID")).ToString
                End If
            End If
            dataReader.Close()
            dataReader = Nothing
        End If
        ' oCmd is always assigned here, since a false bIsUpdate always takes the insert path.
        oCmd.Dispose()

        ' Mode 1 copies the posted call tag and call template into the XML of the new or updated
        ' row and then calls GetRuleData.
        SaveRuleXmlData(1)
    End Sub

    ''' <summary>
    ''' Reads the stored XML, changes it according to mode, writes it back and calls GetRuleData to
    ''' refresh the page. Mode 1 sets the CallTag values, 2 appends a new Task, -2 removes the task
    ''' whose id is in hdnDeleteTaskID and 3 overwrites the task whose id is in hdnEditTaskID; any
    ''' other mode writes nothing but still reloads.
    ''' </summary>
    Sub SaveRuleXmlData(mode As Integer)
        Dim strSQL As String = String.Empty
        ' Nothing happens, not even the reload, until the rule has a numeric ID, so tasks can be
        ' added only after the rule row exists.
        If IsNumeric(hdnRuleID.Value) Then
            'get fields
            Dim strXML As String = String.Empty
            strSQL = "SELECT * FROM tbl_TagRoutingRules WHERE TagRoutingID = @TagRoutingID"
            Dim oDB As SqlDatabase = New SqlDatabase(strConnect)
            Dim oCmdRule As DbCommand = oDB.GetSqlStringCommand(strSQL)
            oDB.AddInParameter(oCmdRule, "TagRoutingID", SqlDbType.Float, CDbl(hdnRuleID.Value))
            Dim oDataReader As SqlDataReader = oDB.ExecuteReader(oCmdRule)
            If oDataReader.Read Then
                If IsDBNull(oDataReader("TagRoutingData")) = False Then
                    strXML = oDataReader("TagRoutingData")
                    Dim oXmlDoc As New System.Xml.XmlDocument
                    oXmlDoc.LoadXml(strXML)
                    ' The task modes share one pass over each TaskTags element, which finds the
                    ' highest id for an add and the matching Task for a delete or edit.
                    If mode = 2 Or mode = -2 Or mode = 3 Then
                        Dim nodeTaskTagList As XmlNodeList
                        nodeTaskTagList = oXmlDoc.GetElementsByTagName("TaskTags")
                        For Each nodeTaskTag As XmlNode In nodeTaskTagList
                            Dim nodeTaskTagListSingle As XmlNodeList = nodeTaskTag.ChildNodes
                            Dim nodeTaskTagSingle As XmlNode
                            ' intLastID tracks the highest Task id seen so far in this TaskTags
                            ' element, and intID holds the id of the Task just read.
                            Dim intLastID As Integer = 0
                            Dim intID As Integer = 0
                            For Each nodeTaskTagSingle In nodeTaskTagListSingle
                                Dim strTagStart As String = String.Empty
                                Dim strTagEnd As String = String.Empty
                                Dim strNodeName As String = nodeTaskTagSingle.Name.ToUpper
                                Select Case strNodeName
                                    Case "TASK"
                                        Dim attribCollection As XmlAttributeCollection = nodeTaskTagSingle.Attributes
                                        For Each objAttrib As XmlAttribute In attribCollection
                                            If String.Compare(objAttrib.Name, "id") = 0 Then
                                                If IsNumeric(objAttrib.InnerXml.ToString) Then
                                                    intID = CInt(objAttrib.InnerXml.ToString)
                                                Else : intID = 0
                                                End If
                                            End If
                                        Next
                                        ' Example: Task ids 1, 4 and 2 give intLastID 4, so an
                                        ' added task gets id 5; with no tasks it stays 0 and the
                                        ' first task gets id 1.
                                        If intID > intLastID Then intLastID = intID
                                End Select

                                'remove matching task node from task list
                                If mode = -2 Then
                                    ' Leaving the loop right after RemoveChild stops at the first
                                    ' match and keeps the enumeration from going on over a list
                                    ' that has just changed.
                                    If IsNumeric(hdnDeleteTaskID.Value) Then
                                        If CInt(hdnDeleteTaskID.Value) = intID Then
                                            nodeTaskTag.RemoveChild(nodeTaskTagSingle)
                                            Exit For
                                        End If
                                    End If
                                End If

                                'edit matching task node
                                If mode = 3 Then
                                    ' btnAddTask_Click picks this mode whenever hdnEditTaskID
                                    ' holds a number.
                                    If IsNumeric(hdnEditTaskID.Value) Then
                                        If CInt(hdnEditTaskID.Value) = intID Then
                                            ' A Task node may lack the repeater elements, so they
                                            ' are created first; the assignments below index the
                                            ' children by name.
                                            If nodeTaskTagSingle("RepeaterStart") Is Nothing = True Then
                                                Dim tempNode As XmlNode = oXmlDoc.CreateElement("RepeaterStart")
                                                nodeTaskTagSingle.AppendChild(tempNode)
                                            End If
                                            If nodeTaskTagSingle("RepeaterEnd") Is Nothing = True Then
                                                Dim tempNode As XmlNode = oXmlDoc.CreateElement("RepeaterEnd")
                                                nodeTaskTagSingle.AppendChild(tempNode)
                                            End If
                                            nodeTaskTagSingle("TagStart").InnerText = txtTaskTagStart.Value
                                            nodeTaskTagSingle("TagEnd").InnerText = txtTaskTagEnd.Value
                                            nodeTaskTagSingle("RepeaterStart").InnerText = txtTaskRepeaterStart.Value
                                            nodeTaskTagSingle("RepeaterEnd").InnerText = txtTaskRepeaterEnd.Value
                                            ' Posted values are stored as text without a numeric
                                            ' check; GetRuleData later reads a non-numeric or zero
                                            ' template as 0 and leaves that task out of the grid.
                                            nodeTaskTagSingle("TaskTemplate").InnerText = Request.Form("lstTaskTemplate")
                                            nodeTaskTagSingle("TaskDueDate").Attributes("relativeto").InnerText = Request.Form("lstTaskRelativeTo")
                                            nodeTaskTagSingle("TaskDueDate").Attributes("relativetime").InnerText = txtTaskRelativeTime.Value
                                            Exit For
                                        End If
                                    End If
                                End If
                            Next

                            If mode = 2 Then
                                'add task node
                                Dim nodeTempTask As XmlNode = oXmlDoc.CreateElement("Task")
                                ' The new Task gets every child element up front so later edits in
                                ' mode 3 can find each one by name, and it is appended after the
                                ' existing children.
                                nodeTempTask.InnerXml = "<TagStart></TagStart>" & _
                                                        "<TagEnd></TagEnd>" & _
                                                        "<RepeaterStart></RepeaterStart>" & _
                                                        "<RepeaterEnd></RepeaterEnd>" & _
                                                        "<TaskTemplate></TaskTemplate>" & _
                                                        "<TaskDueDate></TaskDueDate>"

                                Dim xmlAttrib As XmlAttribute = oXmlDoc.CreateAttribute("id")
                                ' The id is one more than the highest present, not the count, so
                                ' ids below the highest are never reused after a deletion.
                                xmlAttrib.InnerText = (intLastID + 1).ToString
                                nodeTempTask.Attributes.Append(xmlAttrib)

                                nodeTempTask("TagStart").InnerText = txtTaskTagStart.Value
                                nodeTempTask("TagEnd").InnerText = txtTaskTagEnd.Value
                                nodeTempTask("RepeaterStart").InnerText = txtTaskRepeaterStart.Value
                                nodeTempTask("RepeaterEnd").InnerText = txtTaskRepeaterEnd.Value
                                nodeTempTask("TaskTemplate").InnerText = Request.Form("lstTaskTemplate")

                                xmlAttrib = oXmlDoc.CreateAttribute("relativeto")
                                xmlAttrib.InnerText = Request.Form("lstTaskRelativeTo")
                                nodeTempTask("TaskDueDate").Attributes.Append(xmlAttrib)

                                xmlAttrib = oXmlDoc.CreateAttribute("relativetime")
                                xmlAttrib.InnerText = txtTaskRelativeTime.Value
                                nodeTempTask("TaskDueDate").Attributes.Append(xmlAttrib)

                                nodeTaskTag.AppendChild(nodeTempTask)
                            End If


                            'save xml data
                            oXmlDoc.PreserveWhitespace = True
                            ' The whole document is written back once for each TaskTags element
                            ' inside this loop, so a rule with one such element gets one UPDATE.
                            Dim strSQLTaskUpdate As String = String.Empty
                            strSQLTaskUpdate = "UPDATE tbl_TagRoutingRules SET TagRoutingData = @TagRoutingData " & _
                                           "WHERE TagRoutingID = @TagRoutingID"
                            Dim oCmd As DbCommand = oDB.GetSqlStringCommand(strSQLTaskUpdate)
                            oDB.AddInParameter(oCmd, "TagRoutingData", SqlDbType.NVarChar, oXmlDoc.InnerXml)
                            oDB.AddInParameter(oCmd, "TagRoutingID", SqlDbType.Float, CDbl(hdnRuleID.Value))
                            oDB.ExecuteNonQuery(oCmd)
                            oCmd.Dispose()
                        Next
                    ElseIf mode = 1 Then
                        ' Mode 1 edits only the first CallTag; if there is none, no UPDATE is
                        ' sent.
                        Dim nodeCallTag As XmlNode = oXmlDoc.GetElementsByTagName("CallTag").Item(0)
                        If nodeCallTag Is Nothing = False Then
                            nodeCallTag.SelectSingleNode("Tag").InnerText = txtCallTag.Value
                            ' Like the task fields, the call template is taken from the posted
                            ' form value named lstCallTemplate.
                            nodeCallTag.SelectSingleNode("CallTemplate").InnerText = Request.Form("lstCallTemplate")

                            'save xml data
                            oXmlDoc.PreserveWhitespace = True
                            Dim strSQLTaskUpdate As String = String.Empty
                            strSQLTaskUpdate = "UPDATE tbl_TagRoutingRules SET TagRoutingData = @TagRoutingData " & _
                                           "WHERE TagRoutingID = @TagRoutingID"
                            Dim oCmd As DbCommand = oDB.GetSqlStringCommand(strSQLTaskUpdate)
                            oDB.AddInParameter(oCmd, "TagRoutingData", SqlDbType.NVarChar, oXmlDoc.InnerXml)
                            oDB.AddInParameter(oCmd, "TagRoutingID", SqlDbType.Float, CDbl(hdnRuleID.Value))

                            oDB.ExecuteNonQuery(oCmd)
                            oCmd.Dispose()

                        End If

                    End If
                End If
            End If
            oDataReader.Close()
            oDataReader = Nothing

            ' Reloading from the database makes the grid and call fields show the XML exactly as
            ' saved.
            GetRuleData()
        End If

    End Sub

    ''' <summary>
    ''' Returns True when a row with the ID in hdnRuleID exists; the caller checks that the value is
    ''' numeric first, since CDbl would otherwise throw.
    ''' </summary>
    Function IsUpdate() As Boolean
        Dim bReturn As Boolean = False
        Dim strSQL As String = String.Empty

        Dim oDB As SqlDatabase = New SqlDatabase(strConnect)

        strSQL = "SELECT * FROM tbl_TagRoutingRules WHERE TagRoutingID = @TagRoutingID"

        Dim oCmdRule As DbCommand = oDB.GetSqlStringCommand(strSQL)
        oDB.AddInParameter(oCmdRule, "TagRoutingID", SqlDbType.Float, CDbl(hdnRuleID.Value))
        Dim oDataReader As SqlDataReader = oDB.ExecuteReader(oCmdRule)
        If oDataReader.Read Then
            bReturn = True
        End If
        oDataReader.Close()

        Return bReturn
    End Function

    ''' <summary>
    ''' Returns the next TagRoutingOrder value, not an ID: a largest order of 7 gives 8, and an
    ''' empty table, where MAX is NULL, gives 1.
    ''' </summary>
    Function GetNextRuleID() As Integer
        Dim intOrder As Integer = 1
        Dim strSQL As String = String.Empty
        Dim oDB As SqlDatabase = New SqlDatabase(strConnect)
        strSQL = "SELECT MAX(TagRoutingOrder) As MaxOrder FROM tbl_TagRoutingRules"
        Dim oDataReader As SqlDataReader = oDB.ExecuteReader(CommandType.Text, strSQL)
        If oDataReader.Read Then
            If IsDBNull(oDataReader("MaxOrder")) = False Then
                intOrder = CInt(oDataReader("MaxOrder")) + 1
            End If
        End If
        oDataReader.Close()
        oDataReader = Nothing
        Return intOrder
    End Function

    ''' <summary>
    ''' Rebuilds the call template list with a placeholder row whose TemplateID is 0, so choosing
    ''' nothing stores 0 as the CallTemplate text.
    ''' </summary>
    Sub SetupCallTemplates()
        lstCallTemplate.Items.Clear()

        Dim strSQL As String = String.Empty
        Dim oDB As SqlDatabase = New SqlDatabase(strConnect)

        ' UNION merges the placeholder with the table rows and drops duplicate rows; ORDER BY
        ' applies to the combined result, so the placeholder is sorted by its name among the
        ' templates.
        strSQL = "SELECT 0 As TemplateID, '{ Select Below }' As TemplateName UNION SELECT TemplateID, TemplateName FROM tbl_CallTemplates ORDER BY TemplateName"

        Dim oDS As New DataSet
        oDS = oDB.ExecuteDataSet(CommandType.Text, strSQL)
        lstCallTemplate.DataSource = oDS.Tables(0).DefaultView
        lstCallTemplate.DataTextField = "TemplateName"
        lstCallTemplate.DataValueField = "TemplateID"
        lstCallTemplate.DataBind()

        oDS.Dispose()
    End Sub

    Sub SetupTaskTemplates()
        lstTaskTemplate.Items.Clear()

        Dim strSQL As String = String.Empty
        Dim oDB As SqlDatabase = New SqlDatabase(strConnect)

        ' Choosing this placeholder stores TaskTemplate 0, and GetRuleData leaves any task with
        ' template 0 out of the grid.
        strSQL = "SELECT 0 As TemplateID, '{ Select Below }' As TemplateName UNION SELECT TemplateID, TemplateName FROM tbl_ActionTemplates ORDER BY TemplateName"

        Dim oDS As New DataSet
        oDS = oDB.ExecuteDataSet(CommandType.Text, strSQL)
        lstTaskTemplate.DataSource = oDS.Tables(0).DefaultView
        lstTaskTemplate.DataTextField = "TemplateName"
        lstTaskTemplate.DataValueField = "TemplateID"
        lstTaskTemplate.DataBind()

        oDS.Dispose()
    End Sub

    ''' <summary>
    ''' One button serves add and edit: a numeric hdnEditTaskID means an edit of that task, after
    ''' which the field is cleared so the next click adds.
    ''' </summary>
    Protected Sub btnAddTask_Click(sender As Object, e As System.EventArgs) Handles btnAddTask.Click
        If IsNumeric(hdnEditTaskID.Value) Then
            SaveRuleXmlData(3)
            hdnEditTaskID.Value = ""
        Else
            SaveRuleXmlData(2)
        End If

        ' The inputs are cleared after either path so the next task starts blank.
        ClearTask()
    End Sub

    ''' <summary>
    ''' SelectedIndex 0 selects the first item of each list.
    ''' </summary>
    Sub ClearTask()
        lstTaskTemplate.SelectedIndex = 0
        lstTaskRelativeTo.SelectedIndex = 0
        txtTaskRelativeTime.Value = ""
        txtTaskTagStart.Value = ""
        txtTaskTagEnd.Value = ""
        txtTaskRepeaterStart.Value = ""
        txtTaskRepeaterEnd.Value = ""
    End Sub

    ''' <summary>
    ''' Formats one grid row from its DataRowView: it sets the click scripts from the row's id and
    ''' due-date settings and fills the two labels.
    ''' </summary>
    Public Sub CheckTask(ByVal objSender As Object, ByVal objArgs As GridViewRowEventArgs)
        ' Header and footer rows carry no data item, so only data and separator rows are handled.
        If objArgs.Row.RowType = DataControlRowType.DataRow Or objArgs.Row.RowType = DataControlRowType.Separator Then
            Dim drData As DataRowView = objArgs.Row.DataItem
            Dim btnDelete As HtmlControls.HtmlInputButton = objArgs.Row.FindControl("btnDelete")
            Dim imgEdit As HtmlControls.HtmlImage = objArgs.Row.FindControl("imgEdit")
            Dim lblInfo As Label

            Dim intID As Integer = 0
            ' The columns are typed Int32 in GetRuleData and every listed row has all three set,
            ' so these reads do not meet DBNull.
            intID = drData("id")

            Dim intRelativeTo As Integer = 0
            intRelativeTo = drData("RelativeTo")

            Dim intRelativeTime As Integer = 0
            intRelativeTime = drData("RelativeTime")

            objArgs.Row.Attributes("onclick") = "CmdRecordClick(this);"
            ' The edit image's script gets this row's relative-to code and its seconds as
            ' arguments.
            imgEdit.Attributes("onclick") = "cmdEditTask(this, " & intRelativeTo & ", " & intRelativeTime & ");"

            lblInfo = objArgs.Row.FindControl("lblRelativeTo")
            ' Codes 1 to 3 name the date the due date is measured from; any other code leaves the
            ' label's text as it was.
            Select Case intRelativeTo
                Case 1
                    lblInfo.Text = "Parent Logged Date"
                Case 2
                    lblInfo.Text = "Parent Due Date"
                Case 3
                    lblInfo.Text = "Task Logged Date"
            End Select

            lblInfo = objArgs.Row.FindControl("lblRelativeTime")
            ' RelativeTime is read as seconds: 90061 becomes 1.01:01:01, that is 1 day, 1 hour, 1
            ' minute and 1 second.
            lblInfo.Text = New TimeSpan(0, 0, intRelativeTime).ToString()

            ' The delete button passes this row's id to the page script, and btnDeleteTask_Click
            ' removes the task whose id is posted in hdnDeleteTaskID.
            btnDelete.Attributes("onclick") = "cmdSetTaskToDelete(" & intID.ToString & ");"
        End If
    End Sub

    ''' <summary>
    ''' Mode -2 removes the matching Task from the XML and reloads the grid; clearing the field
    ''' afterwards stops a later postback from deleting again.
    ''' </summary>
    Protected Sub btnDeleteTask_Click(sender As Object, e As System.EventArgs)
        SaveRuleXmlData(-2)
        hdnDeleteTaskID.Value = ""
    End Sub

End Class
