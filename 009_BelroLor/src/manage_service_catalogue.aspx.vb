' Administrators edit the service catalogue in a GridView on this page. Page_Load sends anyone who
' fails the security checks to denied.aspx. It then binds the grid on first load, or on a postback
' inserts a placeholder row when the hidden field hdnAdd holds "1". The edit, cancel, update and
' delete handlers each change EditIndex or the database, then call BindGridView again. During
' binding, DoRowBinding fills the row dropdowns from lookup tables and preselects them from hidden
' inputs, and puts an Add New link in the footer.
Imports System.Data.Common
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Partial Class manage_service_catalogue
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Read once for each page instance; every method builds its own SqlDatabase from this string.
    ''' </summary>
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim blnReturn As Boolean
        Dim sc As SecurityCheck = New SecurityCheck()

        sc.ConnectionString = strConnect

        ' RunCheck must pass before IsAdministrator is asked, and failing either redirects.
        ' Response.Redirect(url) ends the response, so nothing below runs for a refused user.
        blnReturn = sc.RunCheck()

        If Not blnReturn Then
            Response.Redirect("denied.aspx")
        Else
            blnReturn = sc.IsAdministrator()

            If Not blnReturn Then
                Response.Redirect("denied.aspx")
            End If
        End If

        If Not Page.IsPostBack Then
            BindGridView()
        Else
            ' Only the exact value "1" triggers an insert; an empty value fails IsNumeric and is
            ' ignored. The field is cleared afterwards so a later postback does not insert another
            ' row.
            If IsNumeric(hdnAdd.Value) = True Then
                If hdnAdd.Value = "1" Then
                    DoItemAdd()

                    hdnAdd.Value = ""
                End If
            End If
        End If
    End Sub

    Public Sub BindGridView()
        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim ds As DataSet = New DataSet
        Dim strSQL As String

        ' The correlated subqueries turn template ids into names. The LEFT OUTER JOIN keeps
        ' services whose ServiceIconID has no icon row, such as the 0 that DoItemAdd writes; for
        ' those, ServiceIcon comes back null.
        strSQL = "Select ServiceID, InstanceID, ServiceName, SC.ServiceIconID, ServiceIcon, CallTemplateID, UpdateTemplateID, " + _
                 "(SELECT TemplateName FROM tbl_CallTemplates CT WHERE CT.TemplateID = SC.CallTemplateID) As CallTemplateName, " + _
                 "(SELECT TemplateName FROM tbl_CallUpdateTemplates CUT WHERE CUT.TemplateID = SC.UpdateTemplateID) As UpdateTemplateName " + _
                 "FROM tbl_ServiceCatalogue SC LEFT OUTER JOIN tbl_ServiceCatalogueIcons SCI ON SCI.ServiceIconID = SC.ServiceIconID " + _
                 "ORDER BY ServiceName"

        ds = db.ExecuteDataSet(CommandType.Text, strSQL)

        gvServiceCatalogues.DataSource = ds.Tables(0).DefaultView
        gvServiceCatalogues.DataBind()

        ' DataBind has already built the rows by this point, so the DataSet is no longer needed.
        ds.Dispose()
        ds = Nothing
    End Sub

    Protected Sub DoItemAdd()
        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim strSQL As String = String.Empty

        ' Placeholder values are fixed: instance 1, category 1, published, and icon and template
        ' ids of 0. Those zeros match the "{ Select Below }" entries that DoRowBinding adds to
        ' each list.
        strSQL = "INSERT INTO tbl_ServiceCatalogue (InstanceID, ServiceName, ServiceIconID, ServiceCategoryID, UpdateTemplateID, CallTemplateID, IsPublished) Values(1, N'*** New Service Name ***', 0, 1, 0, 0, 1)"

        db.ExecuteNonQuery(CommandType.Text, strSQL)

        ' Row 0 opens for editing, which relies on the placeholder name sorting first under ORDER
        ' BY ServiceName. If another name sorts ahead of it, that other row opens instead.
        gvServiceCatalogues.EditIndex = 0
        BindGridView()
    End Sub

    Protected Sub DoItemDelete(ByVal objSource As Object, ByVal objArgs As GridViewDeleteEventArgs)
        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        ' The delete matches on both grid keys. Keys(0) is used as ServiceID and Keys(1) as
        ' InstanceID, so the grid's key order must stay in that sequence.
        Dim strSQL As String = "DELETE FROM tbl_ServiceCatalogue WHERE ServiceID = @ServiceID AND InstanceID = @InstanceID"
        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)

        db.AddInParameter(cmd, "@ServiceID", DbType.String, CStr(objArgs.Keys(0)))
        db.AddInParameter(cmd, "@InstanceID", DbType.String, CStr(objArgs.Keys(1)))

        db.ExecuteNonQuery(cmd)
        BindGridView()
    End Sub

    Protected Sub DoItemEdit(ByVal objSource As Object, ByVal objArgs As GridViewEditEventArgs)
        Dim NewIndex As Integer = objArgs.NewEditIndex

        ' The rebind renders the chosen row with its edit controls, and DoRowBinding then fills
        ' that row's dropdowns.
        gvServiceCatalogues.EditIndex = NewIndex
        BindGridView()
    End Sub

    Protected Sub DoItemCancel(ByVal objSource As Object, ByVal objArgs As GridViewCancelEditEventArgs)
        gvServiceCatalogues.EditIndex = -1
        BindGridView()
    End Sub

    Protected Sub DoItemUpdate(ByVal objSource As Object, ByVal objArgs As GridViewUpdateEventArgs)
        Dim objRow As GridViewRow = gvServiceCatalogues.Rows(objArgs.RowIndex)
        Dim strSQL As String
        Dim txtServiceName As TextBox = objRow.FindControl("txtServiceName")
        Dim lstPortalInstance As DropDownList = objRow.FindControl("lstPortalInstance")
        Dim lstServiceIcon As DropDownList = objRow.FindControl("lstServiceIcon")
        Dim lstCallTemplate As DropDownList = objRow.FindControl("lstCallTemplate")
        Dim lstUpdateTemplate As DropDownList = objRow.FindControl("lstUpdateTemplate")

        ' Saving needs a non-empty name and an icon index above 0, because index 0 is taken to be
        ' the placeholder. The template lists may stay at 0. VB's And evaluates both sides. If the
        ' check fails, nothing is written, but the row still leaves edit mode below.
        If txtServiceName.Text <> "" And lstServiceIcon.SelectedIndex > 0 Then
            Dim db As SqlDatabase = New SqlDatabase(strConnect)

            ' InstanceID is both a value being set and part of the key. The WHERE clause matches
            ' on @KeyInstanceID, the original value, so the row can be moved to another instance
            ' and still be found.
            strSQL = "UPDATE tbl_ServiceCatalogue SET " + _
                     "InstanceID = @InstanceID, " + _
                     "ServiceName = @ServiceName , " + _
                     "ServiceIconID = @ServiceIconID, " + _
                     "CallTemplateID = @CallTemplateID, " + _
                     "UpdateTemplateID = @UpdateTemplateID " + _
                     "WHERE ServiceID = @ServiceID AND " + _
                     "InstanceID = @KeyInstanceID"

            Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)

            db.AddInParameter(cmd, "@InstanceID", DbType.String, lstPortalInstance.Items(lstPortalInstance.SelectedIndex).Value)
            db.AddInParameter(cmd, "@ServiceName", DbType.String, txtServiceName.Text)
            db.AddInParameter(cmd, "@ServiceIconID", DbType.String, lstServiceIcon.Items(lstServiceIcon.SelectedIndex).Value)
            db.AddInParameter(cmd, "@CallTemplateID", DbType.String, lstCallTemplate.Items(lstCallTemplate.SelectedIndex).Value)
            db.AddInParameter(cmd, "@UpdateTemplateID", DbType.String, lstUpdateTemplate.Items(lstUpdateTemplate.SelectedIndex).Value)
            ' Both key values come from the grid's stored DataKeys, not from the edited controls,
            ' so they hold the values the row had when it was bound.
            db.AddInParameter(cmd, "@ServiceID", DbType.String, CStr(gvServiceCatalogues.DataKeys(objArgs.RowIndex)(0)))
            db.AddInParameter(cmd, "@KeyInstanceID", DbType.String, CStr(gvServiceCatalogues.DataKeys(objArgs.RowIndex)(1)))

            db.ExecuteNonQuery(cmd)

            db = Nothing
        End If

        gvServiceCatalogues.EditIndex = -1
        BindGridView()
    End Sub

    Protected Sub DoRowBinding(ByVal objSource As Object, ByVal objArgs As System.Web.UI.WebControls.GridViewRowEventArgs)
        If objArgs.Row.RowType = DataControlRowType.DataRow Then
            Dim lstPortalInstance As DropDownList = objArgs.Row.FindControl("lstPortalInstance")
            Dim lstServiceIcon As DropDownList = objArgs.Row.FindControl("lstServiceIcon")
            Dim lstCallTemplate As DropDownList = objArgs.Row.FindControl("lstCallTemplate")
            Dim lstUpdateTemplate As DropDownList = objArgs.Row.FindControl("lstUpdateTemplate")

            ' Every data row gets the default cursor and a client click handler, edit row
            ' included.
            objArgs.Row.Attributes("style") = "cursor:default;"
            objArgs.Row.Attributes("onclick") = "CmdRecordClick(this);"

            ' Only rows containing both lstPortalInstance and lstServiceIcon do the four lookup
            ' queries; other rows skip the database.
            If Not IsNothing(lstPortalInstance) And Not IsNothing(lstServiceIcon) Then
                Dim hiddenInstanceID As HtmlInputHidden = objArgs.Row.FindControl("hdnInstanceID")
                Dim hiddenServiceIconID As HtmlInputHidden = objArgs.Row.FindControl("hdnServiceIconID")
                Dim hiddenCallTemplateID As HtmlInputHidden = objArgs.Row.FindControl("hdnCallTemplateID")
                Dim hiddenUpdateTemplateID As HtmlInputHidden = objArgs.Row.FindControl("hdnUpdateTemplateID")
                Dim strSQL As String = String.Empty

                ' Grouping on InstanceID and Value1 lists each pair once. Both text and value are
                ' bound to InstanceID, so the list shows the id rather than InstanceName.
                strSQL = "SELECT InstanceID, Value1 As InstanceName FROM tbl_PortalSettings WHERE ID = 3 GROUP BY InstanceID, Value1 ORDER BY Value1"

                Dim db As SqlDatabase = New SqlDatabase(strConnect)
                Dim ds As DataSet = New DataSet
                ds = db.ExecuteDataSet(CommandType.Text, strSQL)
                lstPortalInstance.DataTextField = "InstanceID"
                lstPortalInstance.DataValueField = "InstanceID"
                lstPortalInstance.DataSource = ds.Tables(0).DefaultView
                lstPortalInstance.DataBind()
                ds.Dispose()

                ' The hidden input carries the row's current value. Anything non-numeric,
                ' including empty, falls back to 0. SelectedValue must match an item in the list;
                ' for example, "5" works only if instance 5 was loaded above.
                If IsNumeric(hiddenInstanceID.Value) Then
                    lstPortalInstance.SelectedValue = hiddenInstanceID.Value
                Else
                    lstPortalInstance.SelectedValue = 0
                End If

                ' The UNION adds a row with id 0 and text "{ Select Below }" next to the real
                ' icons. A row saved by DoItemAdd with icon 0 therefore preselects this entry.
                strSQL = "SELECT 0 As ServiceIconID, '{ Select Below }' As ServiceIcon  UNION SELECT ServiceIconID, ServiceIcon FROM tbl_ServiceCatalogueIcons ORDER BY ServiceIcon"
                ds = New DataSet
                ds = db.ExecuteDataSet(CommandType.Text, strSQL)
                lstServiceIcon.DataTextField = "ServiceIcon"
                lstServiceIcon.DataValueField = "ServiceIconID"
                lstServiceIcon.DataSource = ds.Tables(0).DefaultView
                lstServiceIcon.DataBind()
                ds.Dispose()

                ' Same fallback as the instance list: a non-numeric hidden value selects id 0, the
                ' placeholder.
                If IsNumeric(hiddenServiceIconID.Value) Then
                    lstServiceIcon.SelectedValue = hiddenServiceIconID.Value
                Else
                    lstServiceIcon.SelectedValue = 0
                End If

                ' Same pattern for call templates. The id 0 placeholder covers rows whose
                ' CallTemplateID is still 0 from DoItemAdd.
                strSQL = "SELECT 0 As TemplateID, '{ Select Below }' As TemplateName  UNION SELECT TemplateID, TemplateName FROM tbl_CallTemplates ORDER BY TemplateName"
                ds = New DataSet
                ds = db.ExecuteDataSet(CommandType.Text, strSQL)
                lstCallTemplate.DataTextField = "TemplateName"
                lstCallTemplate.DataValueField = "TemplateID"
                lstCallTemplate.DataSource = ds.Tables(0).DefaultView
                lstCallTemplate.DataBind()
                ds.Dispose()

                If IsNumeric(hiddenCallTemplateID.Value) Then
                    lstCallTemplate.SelectedValue = hiddenCallTemplateID.Value
                Else
                    lstCallTemplate.SelectedValue = 0
                End If

                ' Same pattern again for update templates, read from tbl_CallUpdateTemplates, the
                ' table BindGridView uses for UpdateTemplateName.
                strSQL = "SELECT 0 As TemplateID, '{ Select Below }' As TemplateName  UNION SELECT TemplateID, TemplateName FROM tbl_CallUpdateTemplates ORDER BY TemplateName"
                ds = New DataSet
                ds = db.ExecuteDataSet(CommandType.Text, strSQL)
                lstUpdateTemplate.DataTextField = "TemplateName"
                lstUpdateTemplate.DataValueField = "TemplateID"
                lstUpdateTemplate.DataSource = ds.Tables(0).DefaultView
                lstUpdateTemplate.DataBind()
                ds.Dispose()

                If IsNumeric(hiddenUpdateTemplateID.Value) Then
                    lstUpdateTemplate.SelectedValue = hiddenUpdateTemplateID.Value
                Else
                    lstUpdateTemplate.SelectedValue = 0
                End If
            End If
        ElseIf objArgs.Row.RowType = DataControlRowType.Footer Then
            ' The footer's seventh cell (index 6) holds a link that runs the client-side
            ' cmdAddNew, so the grid must render at least seven columns.
            objArgs.Row.Cells(6).HorizontalAlign = HorizontalAlign.Left
            objArgs.Row.Cells(6).Text = "<a href=""javascript:cmdAddNew();"">Add New</a>"
        End If
    End Sub

End Class
