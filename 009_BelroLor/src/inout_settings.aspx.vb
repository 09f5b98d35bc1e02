' Lets an administrator keep the list of call templates, each with a type, in the XML file
' inout_settings.xml in the page's folder, and shows that list in a grid. Each request runs the
' access check, then applies any add or delete posted through the hidden action field by rewriting
' the XML file. Only after that does it rebuild the grid from the file joined with
' tbl_CallTemplates. LoadSettings fills a comma list of configured IDs that
' SetupAvailableTemplates reads to leave those templates out of the dropdown, so the two must run
' in that order.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Microsoft.VisualBasic
Imports AlreRen.belroLor.Library

Partial Class inout_settings
    Inherits System.Web.UI.Page
    Public oGlobalSettings As GlobalSettings = New GlobalSettings
    Private strConnectionString As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Comma-separated template IDs found in the settings file, with the trailing comma trimmed,
    ''' for example "5,3". It starts empty on each request and is filled only by LoadSettings.
    ''' </summary>
    Private strCallTemplateIDs As String = String.Empty
    Dim oSecurityCheck As SecurityCheck = New SecurityCheck()
    Dim intReqUserID As Integer = -1

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Check for access
        oSecurityCheck.ConnectionString = strConnectionString
        ' Response.Redirect ends the response by default, so users who fail the check or are not
        ' administrators never reach the code below.
        If oSecurityCheck.RunCheck Then
            If oSecurityCheck.IsAdministrator = True Then
                intReqUserID = oSecurityCheck.UserID
            Else
                Response.Redirect("../../denied.aspx")
            End If
        Else
            Response.Redirect("../../denied.aspx")
        End If
        oSecurityCheck = Nothing
        'ok to continue

        'Set the connection string
        oGlobalSettings.ConnectionString = strConnectionString

        ' A hidden field value of 1 adds a template and 2 deletes one; any other value changes
        ' nothing.
        If Page.IsPostBack Then
            If hdnAction.Value = "1" Then
                AddNew()
            End If
            If hdnAction.Value = "2" Then
                DeleteExisting()
            End If
            ' Resetting to 0 keeps a later postback from another control from repeating the same
            ' add or delete.
            hdnAction.Value = "0"
        End If

        ' The grid and dropdown are reloaded after any change, so they show the file as just
        ' rewritten.
        LoadSettings()
        SetupAvailableTemplates()
    End Sub

    ''' <summary>
    ''' Builds the grid rows from Template elements in the settings file whose id also exists in
    ''' tbl_CallTemplates; the names come from the database. Any exception is written into the page
    ''' instead of being raised.
    ''' </summary>
    Public Sub LoadSettings()
        Try
            Dim strSettingsArr(10, 2) As String
            Dim intAddIDX As Integer = 0
            Dim intThisTemplateID As Integer = 0
            Dim intThisTemplateTypeID As Integer = 0

            Dim oXMLOverallConfig As System.Xml.XmlDocument = New System.Xml.XmlDocument
            oXMLOverallConfig.Load(Server.MapPath("inout_settings.xml"))

            Dim nodeList As System.Xml.XmlNodeList = oXMLOverallConfig.GetElementsByTagName("Template")
            Dim intCount As Integer = nodeList.Count
            ' ReDim takes upper bounds, so 4 Template nodes give rows 0 to 4 and columns 0 to 2;
            ' only columns 0 and 1 are used.
            ReDim strSettingsArr(intCount, 2)
            Dim intIDX As Integer = 0

            For Each oNodeSettings As System.Xml.XmlNode In nodeList
                ' The type is kept only when typeid is read after a positive id and is the last
                ' attribute; any other attribute that follows sets it back to 2. AddNew writes id
                ' before typeid, so that order holds for entries it creates.
                For Each attr As System.Xml.XmlAttribute In oNodeSettings.Attributes
                    If String.Compare(attr.Name, "id", True) = 0 Then
                        If IsNumeric(attr.InnerText) Then
                            intThisTemplateID = attr.InnerText
                            strCallTemplateIDs &= attr.InnerText & ","
                        Else
                            intThisTemplateID = 0
                        End If
                    End If
                    If String.Compare(attr.Name, "typeid", True) = 0 And intThisTemplateID > 0 Then
                        If IsNumeric(attr.InnerText) Then
                            intThisTemplateTypeID = attr.InnerText
                        Else
                            intThisTemplateTypeID = 2
                        End If
                    Else
                        intThisTemplateTypeID = 2
                    End If
                Next
                ' Column 0 holds the template ID and column 1 its type, stored as strings.
                strSettingsArr(intIDX, 0) = intThisTemplateID
                strSettingsArr(intIDX, 1) = intThisTemplateTypeID
                intIDX = intIDX + 1
            Next oNodeSettings
            ' Drops the final comma, so "5,3," becomes "5,3".
            If Len(strCallTemplateIDs) > 0 Then
                strCallTemplateIDs = Left(strCallTemplateIDs, Len(strCallTemplateIDs) - 1)
            End If
            Dim strSQL As String = String.Empty
            Dim db As Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnectionString)
            Dim oData As SqlDataReader
            strSQL = "SELECT TemplateID, TemplateName FROM tbl_CallTemplates ORDER BY TemplateName "
            oData = db.ExecuteReader(CommandType.Text, strSQL)
            Dim datRecordset As New DataTable
            With datRecordset
                .Columns.Add(New DataColumn("TemplateID", GetType(Integer)))
                .Columns.Add(New DataColumn("TemplateTypeID", GetType(Integer)))
                .Columns.Add(New DataColumn("TemplateName", GetType(String)))
            End With
            'ok now loop the result and see if any of these criteria matched the set. If so, add to a datatable.
            intIDX = 0
            While oData.Read = True
                If IsDBNull(oData("TemplateID")) = False Then
                    ' Every settings entry is compared with each database row, so an ID listed
                    ' twice in the file produces two grid rows.
                    For intIDX = 0 To intCount
                        If CInt(oData("TemplateID")) = strSettingsArr(intIDX, 0) Then
                            Dim datThisRow As DataRow = datRecordset.NewRow()
                            datThisRow.Item("TemplateID") = strSettingsArr(intIDX, 0)
                            datThisRow.Item("TemplateTypeID") = strSettingsArr(intIDX, 1)
                            datThisRow.Item("TemplateName") = CStr(oData("TemplateName"))
                            datRecordset.Rows.Add(datThisRow)
                        End If
                    Next
                End If
            End While
            oData.Close()
            oData = Nothing
            'sort by TemplateType (Opening, Regular, Closing) than TemplateID.
            datRecordset.DefaultView.Sort = "TemplateTypeID, TemplateID"
            gvCurrentTemplates.DataSource = datRecordset.DefaultView
            gvCurrentTemplates.DataBind()
        Catch ex As Exception
            Response.Write(ex.Source & "<br />" & ex.Message & "<br />" & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Must run after LoadSettings in the same request, since it depends on the ID list that
    ''' LoadSettings fills.
    ''' </summary>
    Public Sub SetupAvailableTemplates()
        'Loads the available templates. Looks at the array for settings and call template IDs, then builds the select statement for the
        'template name dropdown list so that you can't add two templates that are duplicates.
        lstTemplateName.Items.Clear()
        Dim strSQL As String = String.Empty
        Dim db As Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnectionString)
        If strCallTemplateIDs <> "" Then
            'We have previously saved settings
            strSQL = "SELECT TemplateID, TemplateName FROM tbl_CallTemplates WHERE TemplateID NOT IN (" & strCallTemplateIDs & ") ORDER BY TemplateName "
        Else
            'No saved records in settings of call template names
            strSQL = "SELECT TemplateID, TemplateName FROM tbl_CallTemplates ORDER BY TemplateName "
        End If
        Dim oDataSet As DataSet = New DataSet
        oDataSet = db.ExecuteDataSet(CommandType.Text, strSQL)
        lstTemplateName.DataSource = oDataSet.Tables(0).DefaultView
        lstTemplateName.DataValueField = "TemplateID"
        lstTemplateName.DataTextField = "TemplateName"
        lstTemplateName.DataBind()
        ' The placeholder has value 0, which AddNew treats as nothing selected.
        lstTemplateName.Items.Insert(0, New ListItem("{ Select Below }", "0"))
        ' The type selector goes back to its first option after each load.
        lstTemplateType.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Appends a Template element for the selected template and type to the first Templates element
    ''' in the settings file, then overwrites the file.
    ''' </summary>
    Public Sub AddNew()
        Dim intTemplateType As Integer = 0
        Dim intTemplateID As Integer = 0
        intTemplateID = lstTemplateName.SelectedValue
        intTemplateType = lstTemplateType.Value
        ' Zero means the placeholder is still selected, so nothing is written.
        If intTemplateID = 0 Then
            Exit Sub
        End If

        Dim oXMLOverallConfig As System.Xml.XmlDocument = New System.Xml.XmlDocument
        oXMLOverallConfig.Load(Server.MapPath("inout_settings.xml"))
        'create a new call time setting
        Dim nodeCallTimeNew As System.Xml.XmlElement
        ' The id attribute is set before typeid, which is the order LoadSettings needs to read the
        ' type.
        nodeCallTimeNew = oXMLOverallConfig.CreateElement("Template")
        nodeCallTimeNew.SetAttribute("id", intTemplateID.ToString)
        nodeCallTimeNew.SetAttribute("typeid", intTemplateType.ToString)
        'Find the node to append the new template info
        oXMLOverallConfig.GetElementsByTagName("Templates")(0).AppendChild(nodeCallTimeNew)
        ' PreserveWhitespace is set after loading, so whitespace was already dropped at load time
        ' and the indented writer lays out the whole file again.
        oXMLOverallConfig.PreserveWhitespace = True
        oXMLOverallConfig.Normalize()

        ' Overwrites the file in the UTF-8 its declaration names (UTF-16 under it was read back as UTF-8).
        Dim oWriter As New System.Xml.XmlTextWriter(Server.MapPath("inout_settings.xml"), System.Text.Encoding.UTF8)
        oWriter.Formatting = System.Xml.Formatting.Indented
        oXMLOverallConfig.WriteTo(oWriter)
        oWriter.Close()
        oWriter.Close()
    End Sub

    ''' <summary>
    ''' Removes the first Template element whose id matches hdnTemplateID and saves the file; a
    ''' non-numeric or non-positive value changes nothing.
    ''' </summary>
    Public Sub DeleteExisting()
        If IsNumeric(hdnTemplateID.Value) Then
            If CInt(hdnTemplateID.Value) > 0 Then
                Dim oXMLOverallConfig As System.Xml.XmlDocument = New System.Xml.XmlDocument
                oXMLOverallConfig.Load(Server.MapPath("inout_settings.xml"))

                Dim nodeList As System.Xml.XmlNodeList = oXMLOverallConfig.GetElementsByTagName("Template")
                Dim intID As Integer = 0
                For Each thisItem As System.Xml.XmlNode In nodeList
                    For Each attr As System.Xml.XmlAttribute In thisItem.Attributes
                        If String.Compare(attr.Name, "id", True) = 0 Then
                            If IsNumeric(attr.InnerText) Then
                                intID = attr.InnerText
                            Else
                                intID = 0
                            End If

                        End If
                    Next attr
                    ' The match compares text, so a stored id must read exactly as its integer
                    ' form; for example "05" in the file never equals "5".
                    If intID.ToString = hdnTemplateID.Value Then
                        ' The Template must be a direct child of the first /Settings/Templates
                        ' node, or RemoveChild will fail.
                        Dim oXMLNodeRemove As System.Xml.XmlNode = oXMLOverallConfig.SelectNodes("/Settings/Templates").Item(0)
                        oXMLNodeRemove.RemoveChild(thisItem)
                        ' Only the first matching entry is removed, so if an ID is listed twice,
                        ' one copy stays.
                        Exit For
                    End If
                Next thisItem
                'Reset the hidden values
                hdnTemplateID.Value = "0"
                oXMLOverallConfig.PreserveWhitespace = True

                Dim oWriter As New System.Xml.XmlTextWriter(Server.MapPath("inout_settings.xml"), System.Text.Encoding.UTF8)
                oWriter.Formatting = System.Xml.Formatting.Indented
                oXMLOverallConfig.WriteTo(oWriter)
                oWriter.Close()
                oXMLOverallConfig = Nothing

                oWriter.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets each data row's delete button to call the client function cmdRemove with that row's
    ''' template ID and name.
    ''' </summary>
    Public Sub Template_Bind(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gvCurrentTemplates.RowDataBound
        Dim rowView As DataRowView
        Dim btn As HtmlInputButton
        If e.Row.RowType = DataControlRowType.DataRow Then
            rowView = CType(e.Row.DataItem, DataRowView)
            btn = CType(e.Row.FindControl("btnDelete"), HtmlInputButton)
            Dim intTemplateID As Integer = 0
            Dim strTemplateName As String = ""
            If IsDBNull(rowView("TemplateID")) = False Then
                intTemplateID = rowView("TemplateID")
            End If
            If IsDBNull(rowView("TemplateName")) = False Then
                strTemplateName = rowView("TemplateName")
            End If
            ' JavaScriptStringEncode escapes quotes in the name, so a name such as O'Neil does not
            ' break the single-quoted script argument.
            btn.Attributes("onclick") = "cmdRemove('" & intTemplateID.ToString & "', '" & System.Web.HttpUtility.JavaScriptStringEncode(strTemplateName) & "');"
        End If
    End Sub

End Class
