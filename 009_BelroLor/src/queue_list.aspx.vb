' Lists queues in the dgQueues grid and, on request, deletes one first. Page_Load runs the access
' check and sends failing users to denied.aspx. On a first load it deletes a queue only when the
' query string asks for it and the user is an administrator. It then rebinds the list, so a
' deleted queue no longer shows. Users of type 4 see only the queues linked to them in
' tbl_QueueUsers. CheckQueue runs for each bound row and wires a click handler that passes the
' row's ID and name to the client-side cmdSelect.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Partial Public Class queue_list
    Inherits System.Web.UI.Page

    Public Sub New()
        MyBase.New()
    End Sub

    Dim strSQL As String = String.Empty
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim oSecurityCheck As New SecurityCheck()
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        If oSecurityCheck.RunCheck() = False Then
            ' The single-argument Redirect ends the response, so nothing below runs for a denied
            ' user.
            Response.Redirect("denied.aspx")
        End If
        If Not Page.IsPostBack Then
            ' AndAlso short-circuits, so CInt is reached only after IsNumeric passes; for example,
            ' ?del=1&queueid=7 from an administrator deletes queue 7, while del=2 or a
            ' non-administrator skips it.
            If IsNumeric(Request.QueryString("del")) AndAlso CInt(Request.QueryString("del")) = 1 AndAlso IsNumeric(Request.QueryString("queueid")) AndAlso oSecurityCheck.IsAdministrator() = True Then
                Call Delete_Queue(CInt(Request.QueryString("queueid")))
            End If
            Call Set_SystemQueues()
        End If
    End Sub
    Function Delete_Queue(ByVal intQueueID As Integer) As Boolean
        Dim strQuery As String = String.Empty
        Dim db As New SqlDatabase(strConnect)
        strQuery = "DELETE FROM tbl_Queues WHERE QueueID = @QueueID"
        Dim cmd As DbCommand = db.GetSqlStringCommand(strQuery)
        db.AddInParameter(cmd, "@QueueID", DbType.Int32, intQueueID)
        db.ExecuteNonQuery(cmd)
        Return True
    End Function

    Function Set_SystemQueues() As Boolean
        Dim db As New SqlDatabase(strConnect)
        Dim rTemp As New DataSet
        'DO INIT DG QUERY
        strSQL = "SELECT tbl_Queues.QueueID, tbl_Queues.QueueName From tbl_Queues "
        If oSecurityCheck.UserType = 4 Then
            ' The leading "INNER" follows the trailing space left after tbl_Queues.
            strSQL &= "INNER JOIN tbl_QueueUsers ON tbl_QueueUsers.QueueID = tbl_Queues.QueueID WHERE tbl_QueueUsers.UserID = @UserID"
        End If
        ' The leading space keeps ORDER BY apart from the table name or the @UserID clause.
        strSQL &= " ORDER BY QueueName"
        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
        ' This must match the check at 55, because @UserID exists in the SQL only for type 4.
        If oSecurityCheck.UserType = 4 Then
            Dim prmUserID As New SqlParameter()
            prmUserID.ParameterName = "@UserID"
            prmUserID.Value = oSecurityCheck.UserID
            cmd.Parameters.Add(prmUserID)
        End If
        rTemp = db.ExecuteDataSet(cmd)
        dgQueues.GridLines = GridLines.None
        dgQueues.DataSource = rTemp.Tables(0).DefaultView
        dgQueues.DataBind()
        'clean up
        rTemp.Dispose()
        rTemp = Nothing
        Return True
    End Function

    Public Sub CheckQueue(ByVal objSender As System.Object, ByVal objArgs As System.Web.UI.WebControls.DataGridItemEventArgs)
        ' Header, footer and separator rows carry no DataItem, so only data rows are handled.
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            Dim QueueID As Integer = 0
            Dim QueueName As String = String.Empty
            Dim QueueNameJS As String = String.Empty
            Dim drv As DataRowView = CType(objArgs.Item.DataItem, DataRowView)
            Dim lblQueueName As Label = CType(objArgs.Item.FindControl("lblQueueName"), Label)
            QueueID = 0
            QueueName = ""
            ' A NULL QueueID leaves 0.
            If Not IsDBNull(drv("QueueID")) Then QueueID = CInt(drv("QueueID"))
            If Not IsDBNull(drv("QueueName")) Then QueueName = CStr(drv("QueueName")) Else QueueName = ""
            ' The name is encoded twice, for a JavaScript string inside onclick and for HTML in
            ' the label.
            QueueNameJS = System.Web.HttpUtility.JavaScriptStringEncode(QueueName)
            lblQueueName.Text = System.Web.HttpUtility.HtmlEncode(QueueName)
            objArgs.Item.Attributes("onclick") = "cmdSelect(this, '" & QueueID.ToString() & "', '" & QueueNameJS & "');"
        End If
    End Sub
End Class
