' Lists call update templates in a grid, filtered by the first letter of the template name, and on
' a first request can delete one template before listing. Page_Load reads the region and
' connection settings and runs the delete only when del=1, templateid is numeric, and the security
' check passes for an administrator. It then calls Set_Templates, which builds the query and binds
' dgTemplates. CheckTemplate handles each bound grid item and uses intRegion, which Page_Load must
' set before binding.
Option Strict On
Option Explicit On

Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Public Class updatetemplate_list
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

#Region " Public Declarations "

    Private strSQL As String
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Holds 0 until Page_Load copies the region from the global settings. CheckTemplate reads it
    ''' during DataBind to choose the date format.
    ''' </summary>
    Private intRegion As Integer = 0
    Dim oSecurityCheck As New SecurityCheck

#End Region

    Public oGlobalSettings As New GlobalSettings

#Region " Page Code "

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Set Region
        intRegion = oGlobalSettings.Region
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        ' Postbacks skip both the delete and the query, so the grid is only rebound on a first
        ' request.
        If NOT Page.IsPostBack Then

            'Check for delete
            If IsNumeric(Request.QueryString("del")) Then
                If CType(Request.QueryString("del"), Integer) = 1 Then

                    If IsNumeric(Request.QueryString("templateid")) Then
                        ' AndAlso means IsAdministrator is not called when RunCheck returns False.
                        If oSecurityCheck.RunCheck() AndAlso oSecurityCheck.IsAdministrator() Then
                            Delete_Template(CType(Request.QueryString("templateid"), Integer))
                        End If
                    End If

                End If
            End If

            'Set Templates
            Set_Templates()

        End If

    End Sub


#End Region

#Region " Template Code "

    ''' <summary>
    ''' Returns True whether or not a row matched the id.
    ''' </summary>
    Public Function Delete_Template(ByVal intTemplateID As Integer) As Boolean

        Dim dbNec As New SqlDatabase(strConnect)
        Dim strSQL As String = "DELETE FROM tbl_CallUpdateTemplates WHERE TemplateID = " & intTemplateID.ToString
        dbNec.ExecuteNonQuery(CommandType.Text, strSQL)

        Return True

    End Function

    Public Function Set_Templates() As Boolean

        Dim intAlpha As Integer = 0
        Dim strAlpha As String = ""

        'Check for alpha
        If IsNumeric(Request.QueryString("alpha")) Then

            intAlpha = CType(Request.QueryString("alpha"), Integer)
            ' An alpha value of 27 means no filter, and 1 to 26 select a letter. Any other number,
            ' or a missing or non-numeric value, falls back to 1, which is "A".
            If intAlpha = 27 Then
                strAlpha = ""
            Else
                If intAlpha < 1 Or intAlpha > 26 Then
                    intAlpha = 1
                End If
                ' Adding 64 turns 1 to 26 into the character codes for A to Z, so 3 gives Chr(67),
                ' which is "C".
                strAlpha = Chr(intAlpha + 64)
            End If

        Else
            'None so default to first letter
            intAlpha = 1
            strAlpha = Chr(intAlpha + 64)
        End If

        'Now set sql
        strSQL = "SELECT TemplateID, TemplateName, LastUpdated FROM tbl_CallUpdateTemplates"

        ' With alpha=27 strAlpha stays empty, so every template is listed.
        If Not (strAlpha = "") Then
            strSQL += " WHERE TemplateName Like '" & strAlpha & "%'"
        End If

        strSQL += " ORDER BY TemplateName"

        'execute
        Dim tDB As New SqlDatabase(strConnect)
        Dim tDS As New DataSet()
        tDS = tDB.ExecuteDataSet(CommandType.Text, strSQL)

        'Bind to datagrid
        dgTemplates.DataSource = tDS.Tables(0).DefaultView
        dgTemplates.DataBind()

        'Destroy dataset
        tDS.Dispose()
        tDS = Nothing

        Return True

    End Function

    Public Sub CheckTemplate(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)

        ' Header, footer and other item types carry no DataRowView, so they are skipped.
        If objArgs.Item.ItemType = ListItemType.Item Or _
            objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            Dim oRow As DataRowView = CType(objArgs.Item.DataItem, DataRowView)

            Dim intTemplateID As Integer = 0
            Dim strTemplateName As String = ""

            If Not IsDBNull(oRow("TemplateID")) Then intTemplateID = CType(oRow("TemplateID"), Integer)
            If Not IsDBNull(oRow("TemplateName")) Then
                strTemplateName = CType(oRow("TemplateName"), String)
                ' Apostrophes are escaped so the name can sit inside the single-quoted script
                ' argument built below.
                strTemplateName = Replace(strTemplateName, "'", "\'")
            End If

            ' A null id is passed as '0' and a null name as an empty string.
            objArgs.Item.Attributes("onclick") = "cmdSelect(this, '" & intTemplateID.ToString & "', '" & strTemplateName & "');"

            'Set last date
            Dim lblDate As Label = CType(objArgs.Item.FindControl("lastdate"), Label)

            ' When LastUpdated is null, the label is left with whatever text the markup gives it.
            If Not IsDBNull(oRow("LastUpdated")) Then
                Dim dteLast As Date = CType(oRow("LastUpdated"), Date)
                Dim strDate As String

                ' Negative regions use a 24-hour clock and positive ones a 12-hour clock with
                ' AM/PM. Regions -1 and 1 put the month first, and -2 and 2 put the day first. Any
                ' other value, including the default 0, uses the day-first 12-hour format.
                Select Case intRegion
                    Case -1
                        strDate = Format(dteLast, "MM/dd/yyyy HH:mm:ss")
                    Case -2
                        strDate = Format(dteLast, "dd/MM/yyyy HH:mm:ss")
                    Case 1
                        strDate = Format(dteLast, "MM/dd/yyyy h:mm:ss tt")
                    Case 2
                        strDate = Format(dteLast, "dd/MM/yyyy h:mm:ss tt")
                    Case Else
                        strDate = Format(dteLast, "dd/MM/yyyy h:mm:ss tt")
                End Select

                lblDate.Text = strDate
            End If

        End If

    End Sub

#End Region

End Class
