Imports Microsoft.VisualBasic
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports AlreRen.belroLor.Library                       ' Declare the belroLor classes

Partial Class DueDate_Comments
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Read once per page instance, when the page object is created.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Public oGlobalSettings As New GlobalSettings

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' intCallID stays 0 when callid is missing or not numeric, so the check then
    ''' runs for CallPID 0.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Check if the option was checked before.
        ' Show the Override box as unchecked, but disabled if it's not valid.
        Dim intCallID As Integer = 0

        If Not Me.Page.IsPostBack Then
            If IsNumeric(Request.QueryString("callid")) Then                    ' Get the Value from the Query String
                intCallID = CInt(Request.QueryString("callid"))
            End If
            ViewState("CallID") = intCallID
        Else
            intCallID = CInt(ViewState("CallID"))
        End If

        ' Always recheck for children
        If CheckForChildren(intCallID) Then
            ' Enable the Checkbox
            cbOverride.Enabled = True
        Else
            ' Uncheck it and Disable it
            cbOverride.Checked = False
            ' Unchecking before disabling keeps a disabled box from keeping a checked value.
            cbOverride.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' True when at least one call has this call as its parent and has one of the listed status
    ''' IDs.
    ''' </summary>
    Function CheckForChildren(ByVal intCallID As Integer) As Boolean

        Dim bolFoundChildren As Boolean = False
        Dim intNumRec As Integer = 0
        Dim SQLStatement As String = ""

        ' Initialize the database and Reader
        Dim db As New SqlDatabase(strConnect)

        ' Generate the SQL to pull the children
        SQLStatement = "SELECT COUNT(CallID) AS NumRec FROM tbl_Calls WHERE CallPID = @CallPID"
        ' Only children in these status IDs count; a new status must be added here to be counted.
        SQLStatement += " AND CallStatusID IN (1, 2, 4, 5, 7)"           ' Hard-coded I know, but
        ' only the 'Highest Revision'
        '  With the other Status's
        Dim cmdSelect As DbCommand = db.GetSqlStringCommand(SQLStatement)
        db.AddInParameter(cmdSelect, "@CallPID", DbType.Int32, intCallID)
        ' COUNT always returns exactly one row, which is 0 when there are no children.
        Dim drReader As SqlDataReader = db.ExecuteReader(cmdSelect)

        ' If it exists
        If drReader.Read Then
            ' If the value isn't empty, retrieve the data
            If Not IsDBNull(drReader("NumRec")) Then
                ' Get the number of children
                intNumRec = CInt(drReader("NumRec"))
            End If
        End If

        ' Close things down
        drReader.Close()                ' Close the Reader
        drReader = Nothing

        ' Any count of one or more enables the override.
        If intNumRec > 0 Then           ' one or more children
            bolFoundChildren = True
        End If

        Return bolFoundChildren         ' if one or one more records, we found children


    End Function


End Class
