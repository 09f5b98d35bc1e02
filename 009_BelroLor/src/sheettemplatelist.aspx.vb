' Lists sheet templates whose names start with a chosen letter and lets an administrator delete
' one through a query-string request. Page_Load checks the module license, sets the shared
' intRegion field and, on the first request only, handles any delete before calling
' Set_SystemTemplates. That method turns the alpha parameter into a name prefix, runs the query
' and binds the grid. CheckTemplate then runs for each bound grid row, adding a click handler and
' formatting the update time. Because it reads intRegion, that field must be set before the grid
' is bound.
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Partial Class versaSheetTemplateList
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Reused by Set_SystemTemplates to build the list query.
    ''' </summary>
    Dim strSQL As String = String.Empty
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Read by CheckTemplate while the grid binds, so Page_Load sets it first.
    ''' </summary>
    Dim intRegion As Integer = 0
    Dim oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        intRegion = oGlobalSettings.Region
        'make sure we have a valid license for this module
        Dim bHasModule As Boolean = False
        Dim oAppLicense As New AlreRen.belroLor.Library.ApplicationLicense
        oAppLicense.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        If oAppLicense.CheckLicenseKey("") Then
            bHasModule = oAppLicense.CheckModule(AlreRen.belroLor.Library.ApplicationLicense.BELROLOR_MODULES.VERSASHEET)
        End If
        oAppLicense = Nothing
        If bHasModule = False Then
            ' The redirect ends the response, so an unlicensed module never reaches the delete or
            ' list code.
            Response.Redirect("../../LicenseRestriction.aspx?moduleid=11")
        End If
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        ' The list is built only on the first request, and a delete always happens before the list
        ' is loaded, so a removed template does not appear.
        If Page.IsPostBack = False Then
            ' A delete needs del=1, a numeric templateid, a passing security check and an
            ' administrator. If any of these is missing the delete is skipped without notice and
            ' the list still shows.
            If IsNumeric(Request.QueryString("del")) Then
                If CInt(Request.QueryString("del")) = 1 Then
                    If IsNumeric(Request.QueryString("templateid")) Then 'if we got the id, then we can delete the template
                        If oSecurityCheck.RunCheck Then
                            If oSecurityCheck.IsAdministrator Then
                                Me.Delete_SystemTemplate(CInt(Request.QueryString("templateid")))
                            End If
                        End If
                    End If
                End If
            End If
            Me.Set_SystemTemplates()
        End If
    End Sub

    ''' <summary>
    ''' Returns True whether or not any row matched the id.
    ''' </summary>
    Public Function Delete_SystemTemplate(ByVal intTemplateID As Integer) As Boolean
        Dim strInnerSQL As String = String.Empty
        Dim db As New SqlDatabase(strConnect)
        strInnerSQL = "DELETE FROM tbl_versaSheetTemplates WHERE SheetTemplateID = " & intTemplateID.ToString
        db.ExecuteNonQuery(CommandType.Text, strInnerSQL)
        Return True
    End Function

    Public Function Set_SystemTemplates() As Boolean
        Dim intAlpha As Integer = 0
        Dim strAlpha As String = String.Empty
        ' An alpha of 27 removes the filter, and 1 to 26 map to letters through Chr(n + 64), so 3
        ' gives "C". Values out of range, missing or not numeric fall back to "A", and a decimal
        ' such as 2.6 is rounded by CInt to 3.
        If IsNumeric(Request.QueryString("alpha")) Then
            intAlpha = CInt(Request.QueryString("alpha"))
            If intAlpha = 27 Then
                strAlpha = ""
            Else
                If intAlpha < 1 Or intAlpha > 26 Then
                    intAlpha = 1
                End If
                strAlpha = CStr(Chr(intAlpha + 64))
            End If
        Else
            intAlpha = 1
            strAlpha = CStr(Chr(intAlpha + 64))
        End If

        Dim db As New SqlDatabase(strConnect)
        Dim ds As New DataSet
        strSQL = "SELECT tbl_versaSheetTemplates.SheetTemplateID, tbl_versaSheetTemplates.SheetTemplateName, tbl_versaSheetTemplates.LastUpdated" & _
            " FROM tbl_versaSheetTemplates"
        ' The letter becomes a LIKE prefix, and an empty prefix lists every template.
        If strAlpha <> "" Then
            strSQL &= " WHERE SheetTemplateName Like '" & strAlpha & "%'"
        End If
        strSQL &= " ORDER BY SheetTemplateName, LastUpdated"

        ' Only the first result table is bound.
        ds = db.ExecuteDataSet(CommandType.Text, strSQL)
        dgTemplates.DataSource = ds.Tables(0).DefaultView
        dgTemplates.DataBind()
        ds.Dispose()
        ds = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Only data rows are changed; header and footer rows pass through untouched.
    ''' </summary>
    Public Sub CheckTemplate(objSender As Object, objArgs As DataGridItemEventArgs)
        'Here we look at the DataItem that is getting evaluated and databound.
        'We modify its rendering by hooking in an attribute.
        Dim drvData As DataRowView
        Dim dteLastUpdated As Date = Nothing
        Dim strLastDate As String = String.Empty
        Dim intTemplateID As Integer = 0
        Dim strTemplateName As String = String.Empty

        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            drvData = CType(objArgs.Item.DataItem, DataRowView)
            intTemplateID = 0
            strTemplateName = ""
            ' A null id becomes 0 and a null name becomes an empty string in the click call.
            If IsDBNull(drvData("SheetTemplateID")) = False Then
                intTemplateID = CInt(drvData("SheetTemplateID"))
            End If
            If IsDBNull(drvData("SheetTemplateName")) = False Then
                strTemplateName = CStr(drvData("SheetTemplateName"))
                strTemplateName = System.Web.HttpUtility.JavaScriptStringEncode(strTemplateName) 'javascript escape the quotes
            End If

            ' The encoded name keeps its quotes from ending the single-quoted script argument, so
            ' O'Neil is passed as O\'Neil.
            objArgs.Item.Attributes("onclick") = "cmdSelect(this, '" & intTemplateID.ToString & "', '" & strTemplateName & "');"
            ' A null LastUpdated leaves the lastdate label as it was.
            Dim lbldate As Label = CType(objArgs.Item.FindControl("lastdate"), Label)
            If IsDBNull(drvData("LastUpdated")) = False Then
                dteLastUpdated = CDate(drvData("LastUpdated"))
                ' The region picks the pattern. UnitedStates2Digit puts the day first, and Case
                ' Else matches England_12HR, so 14:07:09 shows as 2:07:09 PM in those 12-hour
                ' cases.
                Select Case intRegion
                    Case AlreRen.belroLor.Library.GlobalSettings.REGION_IDS.UnitedStates
                        strLastDate = Format(dteLastUpdated, "MM/dd/yyyy HH:mm:ss")
                    Case AlreRen.belroLor.Library.GlobalSettings.REGION_IDS.UnitedStates2Digit
                        strLastDate = Format(dteLastUpdated, "dd/MM/yyyy HH:mm:ss")
                    Case AlreRen.belroLor.Library.GlobalSettings.REGION_IDS.UnitedStates_12HR
                        strLastDate = Format(dteLastUpdated, "MM/dd/yyyy h:mm:ss tt")
                    Case AlreRen.belroLor.Library.GlobalSettings.REGION_IDS.England_12HR
                        strLastDate = Format(dteLastUpdated, "dd/MM/yyyy h:mm:ss tt")
                    Case Else
                        strLastDate = Format(dteLastUpdated, "dd/MM/yyyy h:mm:ss tt")
                End Select
                lbldate.Text = strLastDate
            End If
        End If
    End Sub

End Class
