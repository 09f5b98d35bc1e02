' Adds a new SLA value. On postback it inserts a tbl_SLAMapping row holding the text box value,
' with all five keys set to the literal <Unassigned>, and then closes the window through
' ClientUtils. manage_sla_sets builds its SLA list from the distinct SLA values in the same table,
' so this row makes the new value selectable there.
#Region " Option Statements "

Option Explicit On
Option Strict On

#End Region

#Region " Imports "

Imports AlreRen.belroLor.Library

Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Exchange.WebServices.Data
Imports System.Core
Imports System.Data.Common
Imports System.Data.Sql
Imports System.Data.SqlClient

#End Region

Partial Public Class sla
    Inherits System.Web.UI.Page

#Region " Global Variables "

    Private strSQL As String
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString

    Private oSecurityCheck As SecurityCheck = New SecurityCheck()
    Public oGlobalSettings As GlobalSettings = New GlobalSettings()

    Private oClientUtils As New ClientUtils

#End Region

#Region " Windows Form Designer generated code "

    'Required by the Web Form Designer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim strSLA As String = ""

        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        ' The first request only renders the form; the insert and the close happen only on
        ' postback.
        If Page.IsPostBack Then

            strSLA = txtSLA.Text

            Call Set_SLA(strSLA)

            oClientUtils.CloseThisWindow(Me)

        End If
    End Sub

    ''' <summary>
    ''' Inserts one mapping row for strSLA and returns the ExecuteNonQuery row count, which
    ''' Page_Load ignores.
    ''' </summary>
    Function Set_SLA(ByVal strSLA As String) As Integer
        Dim strSQL As String = ""
        Dim strSQLFields As String = ""
        Dim strSQLValues As String = ""
        Dim rtnValue As Integer = 0

        strSQLFields = "(Company, Site, CostCentre, BDivision, BDepartment, SLA)"
        ' <Unassigned> is stored as an ordinary value rather than a sentinel, so in
        ' manage_sla_sets it appears as a normal key item and is matched through a parameter.
        strSQLValues = "(N'<Unassigned>', N'<Unassigned>', N'<Unassigned>', N'<Unassigned>', N'<Unassigned>', @SLA)"

        strSQL = "INSERT INTO tbl_SLAMapping " & strSQLFields & " VALUES " & strSQLValues

        Dim db As Database = New SqlDatabase(strConnect)
        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)

        db.AddInParameter(cmd, "@SLA", DbType.String, If(strSLA, ""))

        rtnValue = db.ExecuteNonQuery(cmd)

        Set_SLA = rtnValue
    End Function

End Class
