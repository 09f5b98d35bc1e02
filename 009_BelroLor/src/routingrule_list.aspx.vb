' Lists routing rules in a data grid, either filtered by the first letter of the rule name or
' shown in evaluation order. On a first request, a query string can ask for a rule to be deleted,
' which happens only when the security check passes and the user is an administrator. On a
' postback, hidden fields carrying two rules' ids and orders cause their RuleOrder values to be
' exchanged, under the same check. Either way Page_Load then calls Set_Rules to rebind the grid.
' CheckRule, whose signature fits a DataGrid item event, fills each row's click script, status
' image and date text, using the region read in Page_Load to pick the date format.
Imports System
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls



Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Data

Public Class routingrule_list
    Inherits System.Web.UI.Page
    Private strSQL As String
    ''' <summary>
    ''' Read once per page instance; each data method builds its own SqlDatabase from it.
    ''' </summary>
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Stays 0 until Page_Load overwrites it, which happens before Set_Rules binds the grid, so
    ''' CheckRule sees the loaded region.
    ''' </summary>
    Private intRegion As Integer = 0
    Private oSecurityCheck As New SecurityCheck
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
        intRegion = oGlobalSettings.Region

        ' Must be set before RunCheck or IsAdministrator is called below.
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        If Not Page.IsPostBack Then  'first time through?
            'get rule list
            If IsNumeric(Request.QueryString("del")) Then
                If CInt(Request.QueryString("del")) = 1 Then  'delete
                    If IsNumeric(Request.QueryString("ruleid")) Then
                        If oSecurityCheck.RunCheck() AndAlso CBool(oSecurityCheck.IsAdministrator()) Then
                            Call Delete_Rule(CInt(Request.QueryString("ruleid"))) 'let's do it
                        End If
                    End If
                End If
            End If
        Else  'we are re-loading page
            ' A numeric hidden-field value means the client picked a second rule to swap with the
            ' first.
            If IsNumeric(swapruleid.Value) Then
                If oSecurityCheck.RunCheck() AndAlso CBool(oSecurityCheck.IsAdministrator()) Then
                    SwapRulePosition()
                End If
            End If
        End If

        ' Runs on every request, after any delete or swap, so the grid shows the current table.
        Call Set_Rules()

    End Sub

    ''' <summary>
    ''' Both updates go in one batch, each rule taking the other's order. Example: if rule 5 has
    ''' order 2 and rule 8 has order 3, rule 5 gets 3 and rule 8 gets 2. The hidden-field values are
    ''' passed as strings.
    ''' </summary>
    Public Sub SwapRulePosition()
        Dim strSQL As String = ""

        strSQL = "UPDATE tbl_RoutingRules SET RuleOrder = @SwapRuleOrder WHERE RuleID = @RuleID;"
        strSQL += "UPDATE tbl_RoutingRules SET RuleOrder = @RuleOrder WHERE RuleID = @SwapRuleID"

        Dim sqldb As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim cmdSwap As System.Data.Common.DbCommand = sqldb.GetSqlStringCommand(strSQL)
        sqldb.AddInParameter(cmdSwap, "@SwapRuleOrder", DbType.String, swapruleorder.Value)
        sqldb.AddInParameter(cmdSwap, "@RuleID", DbType.String, ruleid.Value)
        sqldb.AddInParameter(cmdSwap, "@RuleOrder", DbType.String, ruleorder.Value)
        sqldb.AddInParameter(cmdSwap, "@SwapRuleID", DbType.String, swapruleid.Value)
        sqldb.ExecuteNonQuery(cmdSwap)

    End Sub

    ''' <summary>
    ''' Removes the rule row first, then its type-data rows. It returns True whenever no exception
    ''' is raised. Because intRuleID is an Integer, only digits reach the SQL text.
    ''' </summary>
    Public Function Delete_Rule(ByVal intRuleID As Integer) As Boolean
        Dim strSQL As String = ""
        Dim sqldb As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

        strSQL = "DELETE FROM tbl_RoutingRules WHERE RuleID = " + intRuleID.ToString
        sqldb.ExecuteNonQuery(CommandType.Text, strSQL)

        strSQL = "DELETE FROM tbl_RoutingRuleTypeData WHERE RuleID = " + intRuleID.ToString
        sqldb.ExecuteNonQuery(CommandType.Text, strSQL)

        Return True
    End Function

    Public Function Set_Rules() As Boolean
        ' The alpha values 1 to 26 map to letters through Chr(n + 64), so 3 gives Chr(67) = "C".
        ' The value 27 means no filter. Other numbers, and non-numeric or missing values, fall
        ' back to "A".
        Dim intAlpha As Integer = 0
        Dim strAlpha As String = ""

        'get the constraint
        If IsNumeric(Request.QueryString("alpha")) Then
            intAlpha = CInt(Request.QueryString("alpha"))

            If intAlpha = 27 Then
                strAlpha = ""
            Else
                If intAlpha < 1 Or intAlpha > 26 Then
                    intAlpha = 1 '1 = A
                End If

                strAlpha = Chr(intAlpha + 64)
            End If
        Else
            intAlpha = 1 '1 = A
            strAlpha = Chr(intAlpha + 64)
        End If

        strSQL = "SELECT RuleID, RuleOrder, RuleName, Status, LastUpdated FROM tbl_RoutingRules"
        ' With a letter filter, rows are sorted by name; without one, they are sorted by
        ' RuleOrder.
        If strAlpha <> "" Then
            strSQL = strSQL + " WHERE RuleName Like '" + strAlpha + "%'"
            strSQL += " ORDER BY RuleName"
        Else
            strSQL += " ORDER BY RuleOrder" 'order the rules in the order in which they are evaluated
        End If

        Dim sqldb As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim dsRules As DataSet = New DataSet
        dsRules = sqldb.ExecuteDataSet(CommandType.Text, strSQL)

        dgRules.DataSource = dsRules.Tables(0).DefaultView()
        dgRules.DataBind()

        dsRules.Dispose()
        dsRules = Nothing

        ' The sixth grid column appears only in the unfiltered view, which is sorted by RuleOrder.
        If strAlpha <> "" Then
            dgRules.Columns(5).Visible = False
        End If
        Return True
    End Function

    Public Sub CheckRule(ByVal objSender As Object, ByVal objArgs As System.Web.UI.WebControls.DataGridItemEventArgs)
        ' Header, footer and other item types are skipped; only data rows carry a DataRowView.
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            Dim dgrows As DataRowView = CType(objArgs.Item.DataItem, DataRowView)

            Dim dtmdate As Date
            Dim strloaded As String = ""

            Dim intRuleOrder As Integer = 0
            Dim intRuleID As Integer = 0
            Dim strRuleName As String = ""

            intRuleOrder = 0
            intRuleID = 0
            strRuleName = ""

            If Not IsDBNull(dgrows("RuleOrder")) Then
                intRuleOrder = CInt(dgrows("RuleOrder"))
            End If
            If Not IsDBNull(dgrows("RuleID")) Then
                intRuleID = CInt(dgrows("RuleID"))
            End If
            If Not IsDBNull(dgrows("RuleName")) Then
                strRuleName = CStr(dgrows("RuleName"))
                ' The backslash is escaped first so the backslashes added by later replacements
                ' aren't doubled. The result fits inside a single-quoted JavaScript string: O'Neil
                ' becomes O\'Neil.
                strRuleName = Replace(strRuleName, "\", "\\")
                strRuleName = Replace(strRuleName, "'", "\'")
                strRuleName = Replace(strRuleName, vbCr, "\r")
                strRuleName = Replace(strRuleName, vbLf, "\n")
            End If

            ' Clicking a row passes its id, escaped name and order to the client function
            ' cmdSelect. Null columns become 0 or an empty name.
            objArgs.Item.Attributes("onclick") = "cmdSelect(this, '" + intRuleID.ToString() + "', '" + strRuleName + "', '" + intRuleOrder.ToString() + "');"

            ''Handle the status
            Dim img As Image = CType(objArgs.Item.FindControl("imgStatus"), Image)
            ' The icon shows only when Status is true; a false or null status hides it.
            If Not IsDBNull(dgrows("Status")) Then
                If CBool(dgrows("Status")) Then
                    img.ImageUrl = "../../images/true1.png"
                    img.AlternateText = "Active"
                Else
                    img.Visible = False
                End If
            Else
                img.Visible = False
            End If
            ''Handle the status

            ''Handle the date
            Dim lbl As Label = CType(objArgs.Item.FindControl("lastdate"), Label)
            If Not IsDBNull(dgrows("LastUpdated")) Then
                dtmdate = CDate(dgrows("LastUpdated"))
                ' Negative region codes give 24-hour time and positive codes give 12-hour time
                ' with AM/PM. Only 1 and -1 put the month first. Any other code, including 0, uses
                ' day-first 12-hour time. A null date leaves the label untouched.
                Select Case intRegion
                    Case -1
                        strloaded = Format(dtmdate, "MM/dd/yyyy HH:mm:ss")
                    Case -2
                        strloaded = Format(dtmdate, "dd/MM/yyyy HH:mm:ss")
                    Case 1
                        strloaded = Format(dtmdate, "MM/dd/yyyy h:mm:ss tt")
                    Case 2
                        strloaded = Format(dtmdate, "dd/MM/yyyy h:mm:ss tt")
                    Case Else
                        strloaded = Format(dtmdate, "dd/MM/yyyy h:mm:ss tt")
                End Select
                lbl.Text = strloaded
            End If
            ''Handle the date


        End If
    End Sub
End Class
