' Lists tag routing rules from tbl_TagRoutingRules in a data grid, either filtered by a leading
' letter and sorted by name, or unfiltered and sorted by routing order. On first load the page can
' delete a rule named in the query string. On postback it can swap the order of two rules using
' values posted back from the page. Both changes need the security check to pass and the user to
' be an administrator. Set_Rules then rebinds the grid on every load, so the list shows any change
' just made. CheckRule formats each data row as it binds.
Option Strict On
Option Explicit On
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data
Imports AlreRen.belroLor.Library
Public Class tagroutingrule_list
    Inherits System.Web.UI.Page

    Dim strSQL As String
    ''' <summary>
    ''' Used by every database call on this page. The security check instead gets its connection
    ''' string from oGlobalSettings in Page_Load.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Set in Page_Load before Set_Rules binds the grid, so CheckRule sees the region when it picks
    ''' a date format.
    ''' </summary>
    Dim intRegion As Integer = 0
    Dim oSecurityCheck As New SecurityCheck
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
        'Put user code to initialize the page here
        intRegion = oGlobalSettings.Region
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        If Not Page.IsPostBack Then
            ' A delete runs only on a non-postback request with del=1 and a numeric ruleid, and
            ' only for an administrator. Any other request just shows the list.
            If IsNumeric(Request.QueryString("del")) Then
                If CInt(Request.QueryString("del")) = 1 AndAlso IsNumeric(Request.QueryString("ruleid")) Then
                    If oSecurityCheck.RunCheck = True AndAlso oSecurityCheck.IsAdministrator = True Then
                        Delete_Rule(CInt(Request.QueryString("ruleid")))
                    End If
                End If
            End If
        Else
            ' A swap runs only when swapruleid is numeric. swapruleorder and ruleid are converted
            ' with CInt without a check, so they must hold numbers too.
            If IsNumeric(swapruleid.Value) AndAlso oSecurityCheck.RunCheck = True AndAlso oSecurityCheck.IsAdministrator = True Then
                SwapRulePosition()
            End If
        End If

        Set_Rules()
    End Sub
    Public Sub SwapRulePosition()
        Dim strInsert As String = ""
        Dim oDatabase As Database = New SqlDatabase(strConnect)

        ' The CASE gives the chosen rule the posted order and gives the other rule the chosen
        ' rule's current order, which the subquery reads before the update. Example: rule 5 at
        ' order 3 and rule 8 with swapruleorder 7 end with rule 5 at 7 and rule 8 at 3.
        strInsert = "UPDATE tbl_TagRoutingRules SET TagRoutingOrder = CASE WHEN TagRoutingID = @TagRoutingID THEN @TagRoutingOrder ELSE (SELECT TagRoutingOrder FROM tbl_TagRoutingRules WHERE TagRoutingID = @TagRoutingID) END WHERE TagRoutingID IN (@TagRoutingID, @SwapRuleID)"
        Dim oCommand As System.Data.Common.DbCommand = oDatabase.GetSqlStringCommand(strInsert)
        oDatabase.AddInParameter(oCommand, "@TagRoutingOrder", DbType.Int32, CInt(swapruleorder.Value))
        oDatabase.AddInParameter(oCommand, "@TagRoutingID", DbType.Int32, CInt(ruleid.Value))
        oDatabase.AddInParameter(oCommand, "@SwapRuleID", DbType.Int32, CInt(swapruleid.Value))
        oDatabase.ExecuteNonQuery(oCommand)
    End Sub
    Public Function Delete_Rule(ByVal intRuleID As Integer) As Boolean
        Dim strSQL As String = ""
        Dim oDatabase As Database = New SqlDatabase(strConnect)

        ' The id is an Integer, so only digits go into the SQL text. If no row matches, nothing is
        ' deleted and True is still returned.
        strSQL = "DELETE FROM tbl_TagRoutingRules WHERE TagRoutingID = " & intRuleID.ToString
        oDatabase.ExecuteNonQuery(CommandType.Text, strSQL)

        Return True
    End Function
    Public Function Set_Rules() As Boolean
        Dim intAlpha As Integer = 0
        Dim strAlpha As String = ""
        Dim oDatabase As Database
        Dim oDataset As DataSet
        ' alpha values 1 to 26 map to letters through Chr(n + 64), so 3 gives Chr(67), which is
        ' "C". The value 27 means no filter. Other numbers, and a missing or non-numeric alpha,
        ' fall back to 1, which is "A".
        If IsNumeric(Request.QueryString("alpha")) Then
            intAlpha = CInt(Request.QueryString("alpha"))
            If intAlpha = 27 Then
                strAlpha = ""
            Else
                If intAlpha < 1 Or intAlpha > 26 Then
                    intAlpha = 1
                End If
                strAlpha = Chr(intAlpha + 64)
            End If
        Else
            intAlpha = 1
            strAlpha = Chr(intAlpha + 64)
        End If

        strSQL = "SELECT TagRoutingID, TagRoutingOrder, TagRoutingName, TagRoutingStatus, LastUpdated FROM tbl_TagRoutingRules"
        ' Only the unfiltered list is sorted by TagRoutingOrder, so only there does the order
        ' shown match the stored routing order.
        If strAlpha <> "" Then
            strSQL = strSQL & " WHERE TagRoutingName Like '" & strAlpha & "%'"
            strSQL = strSQL & " ORDER BY TagRoutingName"
        Else
            strSQL = strSQL & " ORDER BY TagRoutingOrder"
        End If

        oDatabase = New SqlDatabase(strConnect)
        oDataset = New DataSet
        oDataset = oDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        dgRules.DataSource = oDataset.Tables(0).DefaultView
        dgRules.DataBind()

        oDataset.Dispose()
        oDataset = Nothing

        'hide the ordering column if the alpha is populated because the order can't be changed
        'if the alpha is blank any refresh/change won't even show the letter on the list page
        If strAlpha <> "" Then
            ' This uses a fixed column index, so it depends on where the ordering column sits in
            ' the grid's column layout.
            dgRules.Columns(5).Visible = False
        End If

        Return True
    End Function

    Public Sub CheckRule(ByVal objSender As System.Object, ByVal objArgs As DataGridItemEventArgs)
        ' Header, footer and other non-data items are skipped. Only bound rows carry a
        ' DataRowView.
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            Dim objDRV As DataRowView
            Dim strHistory As String = ""
            Dim dateHistory As Date
            Dim intOrder As Integer = 0
            Dim intRuleID As Integer = 0
            Dim strRuleName As String = ""
            objDRV = CType(objArgs.Item.DataItem, DataRowView)

            intOrder = 0
            intRuleID = 0
            strRuleName = ""

            If Not IsDBNull(objDRV("TagRoutingOrder")) Then
                intOrder = CInt(objDRV("TagRoutingOrder"))
            End If
            If Not IsDBNull(objDRV("TagRoutingID")) Then
                intRuleID = CInt(objDRV("TagRoutingID"))
            End If
            If Not IsDBNull(objDRV("TagRoutingName")) Then
                strRuleName = CStr(objDRV("TagRoutingName"))
                ' The backslash is escaped first so the escapes added after it are not doubled.
                ' The name can then sit inside a single-quoted script string. Example: O'Neil
                ' becomes O\'Neil.
                strRuleName = Replace(strRuleName, "\", "\\")
                strRuleName = Replace(strRuleName, "'", "\'")
                strRuleName = Replace(strRuleName, vbCr, "\r")
                strRuleName = Replace(strRuleName, vbLf, "\n")
            End If

            ' A null id or order is passed as 0, and a null name as an empty string.
            objArgs.Item.Attributes("onclick") = "cmdSelect(this, '" & intRuleID.ToString & "', '" & strRuleName & "', '" & intOrder.ToString & "');"

            Dim imgActive As Image = CType(objArgs.Item.FindControl("imgStatus"), Image)
            ' The image shows only when the status is true. A false or null status hides it.
            If Not IsDBNull(objDRV("TagRoutingStatus")) Then
                If CBool(objDRV("TagRoutingStatus")) = True Then
                    imgActive.ImageUrl = "../../images/true1.png"
                    imgActive.AlternateText = "Active"
                Else
                    imgActive.Visible = False
                End If
            Else
                imgActive.Visible = False
            End If

            Dim lblDate As Label = CType(objArgs.Item.FindControl("lastdate"), Label)
            If Not IsDBNull(objDRV("LastUpdated")) Then
                dateHistory = CDate(objDRV("LastUpdated"))
                ' Negative regions use a 24-hour clock and positive regions use 12-hour time with
                ' AM/PM. Regions -1 and 1 put the month first. Regions -2, 2 and any other value
                ' put the day first.
                Select Case intRegion
                    Case -1
                        strHistory = Format(dateHistory, "MM/dd/yyyy HH:mm:ss")
                    Case -2
                        strHistory = Format(dateHistory, "dd/MM/yyyy HH:mm:ss")
                    Case 1
                        strHistory = Format(dateHistory, "MM/dd/yyyy h:mm:ss tt")
                    Case 2
                        strHistory = Format(dateHistory, "dd/MM/yyyy h:mm:ss tt")
                    Case Else
                        strHistory = Format(dateHistory, "dd/MM/yyyy h:mm:ss tt")
                End Select
                lblDate.Text = strHistory
            End If

        End If
    End Sub

End Class
