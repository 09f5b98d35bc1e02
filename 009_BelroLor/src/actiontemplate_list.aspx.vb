' Shows the action templates whose names start with a chosen letter, and can delete one template
' before listing. On the first request only, Page_Load may delete a template named in the query
' string, then calls Set_Templates, which builds a SELECT and binds it to dgTemplates.
' CheckTemplate takes each bound grid row and adds a click script and a region-formatted
' last-updated date. intRegion is set in Page_Load and read in CheckTemplate, so Page_Load must
' run before the grid is bound.
Imports System.Web
Imports System.Web.Mail
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports System.Math
Imports System.Web.UI.WebControls
Imports AlreRen.belroLor.Library
Imports System.Drawing.Color

Public Class actiontemplate_list
    Inherits System.Web.UI.Page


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

    Dim strSQL As String
    Dim strConnect As String = appConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Stays 0 until Page_Load reads the region, and 0 falls to the Case Else format in
    ''' CheckTemplate.
    ''' </summary>
    Dim intRegion As Integer = 0
    Dim oSecurityCheck As New SecurityCheck

    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Identify the users regional settings
        intRegion = oGlobalSettings.Region
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        If Page.IsPostBack = False Then
            ' Deletion needs del to be numeric and equal to 1, templateid to be numeric, RunCheck
            ' to pass and the user to be an administrator; if any test fails the delete is skipped
            ' without a message and the list still loads.
            If IsNumeric(Request.QueryString("del")) Then
                If CInt(Request.QueryString("del")) = 1 Then
                    If IsNumeric(Request.QueryString("templateid")) Then
                        If (oSecurityCheck.RunCheck) Then
                            If (oSecurityCheck.IsAdministrator) Then
                                ' Runs before Set_Templates, so the deleted row is already gone
                                ' from the list shown.
                                Call Delete_Template(CInt(Request.QueryString("templateid")))
                            End If
                        End If
                    End If
                End If
            End If

            'Load Template
            Call Set_Templates()
        End If

    End Sub

    Public Function Delete_Template(ByVal intTemplateID As Integer) As Boolean

        'CALLED FROM: PAGE LOAD
        'PURPOSE: response to user clicking delete icon

        Dim strSQL As String = ""
        Dim objDB As New SqlDatabase(strConnect)

        strSQL = "DELETE FROM tbl_ActionTemplates WHERE TemplateID = " & intTemplateID.ToString

        objDB.ExecuteNonQuery(CommandType.Text, strSQL)

        Return True

    End Function

    Public Function Set_Templates() As Boolean

        'purpose to display template list

        Dim intLetter As Integer
        Dim strLetter As String

        ' alpha 1 to 26 maps to a letter through Chr(n + 64), so 3 gives Chr(67) = "C"; 27 clears
        ' the filter to show all templates; other numbers, and a missing or non-numeric value,
        ' fall back to 1, which is "A".
        If IsNumeric(Request.QueryString("alpha")) Then
            intLetter = CInt(Request.QueryString("alpha"))
            If intLetter = 27 Then
                strLetter = ""
            Else
                If intLetter < 1 Or intLetter > 26 Then
                    intLetter = 1
                End If
                strLetter = Chr(intLetter + 64)
            End If
        Else
            intLetter = 1
            strLetter = Chr(intLetter + 64)
        End If

        'Build SQL Statement
        strSQL = "SELECT TemplateID, TemplateName, LastUpdated FROM tbl_ActionTemplates"

        If Not strLetter = "" Then
            ' With strLetter "C" the clause is WHERE TemplateName Like 'C%', so it matches names
            ' beginning with C.
            strSQL = strSQL & " WHERE TemplateName Like '" & strLetter & "%'"
        End If

        'Always order by template name
        strSQL = strSQL & " ORDER BY TemplateName"

        'Adds our data from query to data table
        Dim objDB As New SqlDatabase(strConnect)
        Dim ds As New DataSet()

        ds = objDB.ExecuteDataSet(CommandType.Text, strSQL)

        dgTemplates.DataSource = ds.Tables(0).DefaultView
        ' Binding raises the grid's per-row item events, which is where a handler like
        ' CheckTemplate gets each DataRowView.
        dgTemplates.DataBind()
        ds.Dispose()
        ds = Nothing

        Return True

    End Function

    Sub CheckTemplate(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)

        Dim dtmLastUpdated As DateTime
        Dim strLastUpdated As String

        ' Only data rows carry a DataRowView, so header, footer and other row types are skipped.
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            Dim dv As DataRowView = CType(objArgs.Item.DataItem, DataRowView)

            Dim intTemplateID As Integer = 0
            Dim strTemplateName As String = ""

            If Not IsDBNull(dv("TemplateID")) Then
                intTemplateID = CInt(dv("TemplateID"))
            End If

            If Not IsDBNull(dv("TemplateName")) Then
                strTemplateName = dv("TemplateName")
                ' Escapes quotes and backslashes so the name can sit inside the single-quoted
                ' argument built below.
                strTemplateName = HttpUtility.JavaScriptStringEncode(strTemplateName)
            End If

            ' For ID 12 and name Weekly this gives cmdSelect(this, '12', 'Weekly'); a null ID is
            ' sent as '0' and a null name as ''.
            objArgs.Item.Attributes("onclick") = "cmdSelect(this, '" & intTemplateID.ToString & "', '" & strTemplateName & "');"

            Dim [Date] As Label = CType(objArgs.Item.FindControl("lastdate"), Label)

            If Not IsDBNull(dv("LastUpdated")) Then
                dtmLastUpdated = CDate(dv("LastUpdated"))
                ' Negative region codes use 24-hour time and positive ones 12-hour time with
                ' AM/PM; 0 and any unlisted code use the day-first 12-hour format.
                Select Case intRegion
                    Case -1 'EN-US
                        strLastUpdated = Format(dtmLastUpdated, "MM/dd/yyyy HH:mm:ss")
                    Case -2 'EN-GB
                        strLastUpdated = Format(dtmLastUpdated, "dd/MM/yyyy HH:mm:ss")
                    Case 1 'EN-US
                        strLastUpdated = Format(dtmLastUpdated, "MM/dd/yyyy h:mm:ss tt")
                    Case 2 'EN-GB
                        strLastUpdated = Format(dtmLastUpdated, "dd/MM/yyyy h:mm:ss tt")
                    Case Else
                        strLastUpdated = Format(dtmLastUpdated, "dd/MM/yyyy h:mm:ss tt")
                End Select
                ' When LastUpdated is null the label keeps whatever text the page markup gave it.
                [Date].Text = strLastUpdated
            End If

        End If

    End Sub

End Class
