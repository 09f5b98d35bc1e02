' Shows each user who is not archived, with a count of their calls whose CallStatusID is 1, 2, 4
' or 7, in a grid sorted by last name. Page_Load runs the query only on the first request, and
' Call_Load binds the result and then relabels the grid's second column.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Public Class call_load
    Inherits Global.System.Web.UI.Page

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
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Public oGlobalSettings As New GlobalSettings

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If Not Page.IsPostBack = True Then

            'display title
            LiteralTitle.Text = CStr(oGlobalSettings.SysLabels("SysLabel1")) & " Load"

            'get load data
            Call_Load()

        End If

        Page.DataBind()

    End Sub

    Public Function Call_Load() As Boolean

        ' A user counts as archived only when Archived holds a value other than 0 or NULL. The
        ' count is a subquery per user, so a user with no matching calls shows 0.
        strSQL = "SELECT tbl_Users.UserID, tbl_Users.FirstName AS UFN, tbl_Users.LastName AS ULN, " & _
                 "(SELECT COUNT(CallID) FROM tbl_calls WHERE UserID = tbl_Users.UserID AND (" & _
                 "CallStatusID = 1 OR CallStatusID = 2 OR CallStatusID = 4 OR CallStatusID = 7)) AS CallLoad " & _
                 "FROM tbl_Users WHERE Archived = 0 OR Archived IS NULL ORDER BY LastName"

        Dim oDB As Database = New SqlDatabase(strConnect)
        Dim oDataSet As New DataSet
        oDataSet = oDB.ExecuteDataSet(CommandType.Text, strSQL)

        dgCallLoad.DataSource = oDataSet.Tables(0).DefaultView
        dgCallLoad.DataBind()

        'apply sys labels
        dgCallLoad.Columns(1).HeaderText = CStr(oGlobalSettings.SysLabels("SysLabel1")) & " Load"

        oDataSet.Dispose()
        oDataSet = Nothing

        Return True

    End Function

End Class
