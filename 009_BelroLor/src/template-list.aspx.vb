' Lists the system templates of one record type (1, 4 or 8 in the code's branches) in a data grid.
' The list can be filtered by first letter, and an administrator can delete a template. Page_Load
' checks access, builds the date formatter and reads recordtypeid into a field. It then optionally
' deletes a template and calls Set_SystemTemplates, which queries the database and binds the grid.
' Binding drives CheckTemplate for each row, and CheckTemplate uses the date formatter, so the
' formatter must exist before Set_SystemTemplates runs. Delete_SystemTemplate reads the record
' type from the field, so Page_Load must set the field first.
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System
Imports System.Data
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports AlreRen.belroLor.Library

Partial Class template_list
    Inherits System.Web.UI.Page

    Private strSQL As String = String.Empty
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Private intRegion As Integer = 0

    ''' <summary>
    ''' Set from the query string in Page_Load on the first request and read by
    ''' Delete_SystemTemplate. Set_SystemTemplates takes a parameter of the same name, which hides
    ''' this field.
    ''' </summary>
    Private intRecordTypeID As Integer = 0

    Private oSecurityCheck As New SecurityCheck
    ''' <summary>
    ''' Created in each Page_Load with the region. CheckTemplate uses it to format the last-updated
    ''' date of every row.
    ''' </summary>
    Private oDateFormatTools As DateFormatTools

    Public oGlobalSettings As New GlobalSettings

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

        intRegion = oGlobalSettings.Region

        '** SECURITY CHECK : ON PAGE

        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        ' Response.Redirect with one argument ends the response, so a failed check stops the rest
        ' of Page_Load.
        If Not oSecurityCheck.RunCheck() Then

            Response.Redirect("denied.aspx")
        End If

        oDateFormatTools = New DateFormatTools(strConnect)
        oDateFormatTools.Region = intRegion

        ' The delete and the list building run only on the first request, not on postbacks.
        If Not Page.IsPostBack Then

            If IsNumeric(Request.QueryString("recordtypeid")) Then
                intRecordTypeID = CInt(Request.QueryString("recordtypeid"))
            Else
                ' A missing or non-numeric recordtypeid falls back to 1. Other numbers are kept as
                ' given. Set_SystemTemplates lists them as 1, but Delete_SystemTemplate deletes
                ' nothing for them.
                intRecordTypeID = 1
            End If

            ' A delete needs del=1, a numeric templateid and a passing check by an administrator,
            ' e.g. ?del=1&templateid=12&recordtypeid=4. It runs before the list is built, so the
            ' grid no longer shows the removed row.
            If IsNumeric(Request.QueryString("del")) AndAlso CInt(Request.QueryString("del")) = 1 AndAlso IsNumeric(Request.QueryString("templateid")) Then
                ' Delete call template
                If oSecurityCheck.RunCheck AndAlso oSecurityCheck.IsAdministrator Then
                    Call Me.Delete_SystemTemplate(CInt(Request.QueryString("templateid")))
                End If
            End If

            ' Create template list
            Call Me.Set_SystemTemplates(intRecordTypeID)

        End If

    End Sub

    Public Function Delete_SystemTemplate(ByVal intTemplateID As Integer) As Boolean

        '** PURPOSE: Delete_SystemTemplate(intTemplateID)
        '**          Delete call template from system
        '** RECEIVE: intTemplateID = integer (template to be deleted)
        '** RETURN: boolean

        Dim strSQL As String = String.Empty
        Dim objDataConn As New SqlDatabase(strConnect)

        ' Picks the table from the record-type field. For any value other than 1, 4 or 8, no case
        ' matches and strSQL stays empty, so the guard below skips the query.
        Select Case intRecordTypeID
            Case 1
                '** CALLS GET COMPATIBLE INFO
                strSQL = "DELETE FROM tbl_CallTemplates WHERE TemplateID = " & intTemplateID.ToString
            Case 4
                '** PROBLEM
                strSQL = "DELETE FROM tbl_ProblemTemplates WHERE TemplateID = " & intTemplateID.ToString
            Case 8
                '** CHANGE REQUEST
                strSQL = "DELETE FROM tbl_ChangeRequestTemplates WHERE TemplateID = " & intTemplateID.ToString
        End Select

        If strSQL <> "" Then
            objDataConn.ExecuteNonQuery(CommandType.Text, strSQL)
        End If

        objDataConn = Nothing

        ' Returns True whether or not a row was deleted.
        Return True

    End Function

    Public Function Set_SystemTemplates(ByVal intRecordTypeID As Integer) As Boolean

        '** PURPOSE: Set_SystemTemplates()
        '**          set system call template listing for given record type
        '** RECEIVE: intRecordTypeID = type of template being listed
        '**           defaults to call
        '** RETURN: boolean

        Dim intAlpha As Integer = 0
        Dim strAlpha As String = String.Empty

        ' Any type other than 4 or 8 is listed as 1, e.g. 5 or 0 gives call templates. The hidden
        ' field then carries the normalized value.
        If intRecordTypeID <> 4 AndAlso intRecordTypeID <> 8 Then intRecordTypeID = 1

        hdnRecordTypeID.Value = intRecordTypeID.ToString

        ' Maps alpha to a first-letter filter. Values 1 to 26 become 'A' to 'Z' through character
        ' code n+64, so 3 gives 'C'. A value of 27 removes the filter, and any other number or a
        ' missing value gives 'A'.
        If IsNumeric(Request.QueryString("alpha")) Then
            intAlpha = CInt(Request.QueryString("alpha"))
            If intAlpha = 27 Then
                ' Clear all
                strAlpha = ""
            Else
                If intAlpha < 1 Or intAlpha > 26 Then intAlpha = 1
                strAlpha = Chr(intAlpha + 64)
            End If
        Else
            intAlpha = 1
            strAlpha = Chr(intAlpha + 64)
        End If

        Dim objDataConn As New SqlDatabase(strConnect)
        Dim objDataSet As New DataSet

        Select Case intRecordTypeID
            Case 1
                '** CALLS GET COMPATIBLE INFO
                strSQL = "SELECT " & _
                    "tbl_CallTemplates.TemplateID, " & _
                    "tbl_CallTemplates.TemplateName, " & _
                    "tbl_CallTemplates.LastUpdated, " & _
                    "(Select Count(ScheduleID) From tbl_CallSchedules Where tbl_CallSchedules.TemplateID = tbl_CallTemplates.TemplateID) As NumSchedules, " & _
                    "(Select Count(FormID) From tbl_RecordTemplatesForms Where tbl_RecordTemplatesForms.TemplateID = tbl_CallTemplates.TemplateID AND tbl_RecordTemplatesForms.RecordTypeID = 1) As NumForms, " & _
                    "(Select Count(ActionTemplateID) From tbl_RecordTemplatesActions Where tbl_RecordTemplatesActions.TemplateID = tbl_CallTemplates.TemplateID AND tbl_RecordTemplatesActions.RecordTypeID = 1) As NumTasks " & _
                    "FROM tbl_CallTemplates"
            ' Problem and change-request templates get a literal 0 for NumSchedules, so
            ' CheckTemplate keeps their schedule icon hidden.
            Case 4
                '** PROBLEM
                strSQL = "SELECT " & _
                    "tbl_ProblemTemplates.TemplateID, " & _
                    "tbl_ProblemTemplates.TemplateName, " & _
                    "tbl_ProblemTemplates.LastUpdated, " & _
                    "0 As NumSchedules, " & _
                    "(Select Count(FormID) From tbl_RecordTemplatesForms Where tbl_RecordTemplatesForms.TemplateID = tbl_ProblemTemplates.TemplateID AND tbl_RecordTemplatesForms.RecordTypeID = 4) As NumForms, " & _
                    "(Select Count(ActionTemplateID) From tbl_RecordTemplatesActions Where tbl_RecordTemplatesActions.TemplateID = tbl_ProblemTemplates.TemplateID AND tbl_RecordTemplatesActions.RecordTypeID = 4) As NumTasks " & _
                    "FROM tbl_ProblemTemplates"
            Case 8
                '** CHANGE REQUEST
                strSQL = "SELECT " & _
                    "tbl_ChangeRequestTemplates.TemplateID, " & _
                    "tbl_ChangeRequestTemplates.TemplateName, " & _
                    "tbl_ChangeRequestTemplates.LastUpdated, " & _
                    "0 As NumSchedules, " & _
                    "(Select Count(FormID) From tbl_RecordTemplatesForms Where tbl_RecordTemplatesForms.TemplateID = tbl_ChangeRequestTemplates.TemplateID AND tbl_RecordTemplatesForms.RecordTypeID = 8) As NumForms, " & _
                    "(Select Count(ActionTemplateID) From tbl_RecordTemplatesActions Where tbl_RecordTemplatesActions.TemplateID = tbl_ChangeRequestTemplates.TemplateID AND tbl_RecordTemplatesActions.RecordTypeID = 8) As NumTasks " & _
                    "FROM tbl_ChangeRequestTemplates"
        End Select

        ' DISPLAY ONLY SELECT ALPHA ITEMS
        If strAlpha <> "" Then
            ' Each SELECT above ends at its FROM with no outer WHERE, so appending one is valid.
            ' With 'C' the query ends in WHERE TemplateName Like 'C%' ORDER BY TemplateName.
            strSQL = strSQL & " WHERE TemplateName Like '" & strAlpha & "%'"
        End If

        ' TERMINATE SQL USING ORDER BY TEMPLATE NAME
        strSQL = strSQL & " ORDER BY TemplateName"

        ' GET RECORDSET
        objDataSet = objDataConn.ExecuteDataSet(CommandType.Text, strSQL)

        ' BIND DATA SET TO DATA GRID
        dgTemplates.DataSource = objDataSet.Tables(0).DefaultView
        ' Binding raises the grid's per-row events, which is when CheckTemplate fills in the click
        ' scripts, icons and dates.
        dgTemplates.DataBind()

        ' CLOSE RECORDSET
        objDataSet.Dispose()
        objDataSet = Nothing

        objDataConn = Nothing

        Return True

    End Function

    Public Sub CheckTemplate(ByVal objSender As Object, ByVal objArgs As System.Web.UI.WebControls.DataGridItemEventArgs)
        '***************************************************************************************************************************************
        '** PURPOSE: set row click script and show-hide the template item icons.
        '***************************************************************************************************************************************
        If objArgs.Item.ItemType = ListItemType.Item Or _
            objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            ' Only item and alternating rows are handled; header, footer and other row types are
            ' skipped by the test above.
            Dim dbvRow As DataRowView = CType(objArgs.Item.DataItem, DataRowView)
            Dim dtDate As Date
            Dim strDate As String = String.Empty

            Dim intTemplateID As Integer = 0
            Dim strTemplateName As String = String.Empty

            intTemplateID = 0
            strTemplateName = String.Empty

            ' Force data for rows with null data to avoid hard coding the javascript
            If Not IsDBNull(dbvRow("TemplateID")) Then
                intTemplateID = CInt(dbvRow("TemplateID"))
            End If
            If Not IsDBNull(dbvRow("TemplateName")) Then
                strTemplateName = CStr(dbvRow("TemplateName"))
                ' Escapes quotes and backslashes, so a name containing an apostrophe cannot break
                ' the single-quoted argument in the onclick script.
                strTemplateName = System.Web.HttpUtility.JavaScriptStringEncode(strTemplateName)
            End If

            ' A null ID or name still gives a well-formed call, with 0 and an empty string.
            objArgs.Item.Attributes("onclick") = "cmdSelect(this, '" & intTemplateID.ToString & "', '" & strTemplateName & "');"


            '** SHOW-HIDE ITEM ICON
            Dim lblThis As Label
            Dim imgThis As Image

            imgThis = CType(objArgs.Item.FindControl("imgForm"), Image)
            ' Each icon is hidden first and shown only when its count is non-null and above zero.
            ' For example, NumForms 2 shows imgForm, while 0 or null hides it.
            imgThis.Visible = False
            If Not IsDBNull(dbvRow("NumForms")) AndAlso CInt(dbvRow("NumForms")) > 0 Then
                imgThis.Visible = True
            End If

            imgThis = CType(objArgs.Item.FindControl("imgTask"), Image)
            imgThis.Visible = False
            If Not IsDBNull(dbvRow("NumTasks")) AndAlso CInt(dbvRow("NumTasks")) > 0 Then
                imgThis.Visible = True
            End If

            imgThis = CType(objArgs.Item.FindControl("imgSchedule"), Image)
            imgThis.Visible = False
            If Not IsDBNull(dbvRow("NumSchedules")) AndAlso CInt(dbvRow("NumSchedules")) > 0 Then
                imgThis.Visible = True
            End If


            lblThis = CType(objArgs.Item.FindControl("lastdate"), Label)
            ' A null LastUpdated leaves the label's text as it was. Otherwise the date is
            ' formatted by DisplayFormat using the region set in Page_Load.
            If Not IsDBNull(dbvRow("LastUpdated")) Then
                dtDate = CDate(dbvRow("LastUpdated"))
                strDate = oDateFormatTools.DisplayFormat(dtDate, True)
                lblThis.Text = strDate
            End If

        End If

    End Sub

End Class
