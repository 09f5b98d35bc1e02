' Edit form for one group: it fills the fields from an existing group or prepares a blank form for
' a new one. The hidden txtGroupID holds the group's id, or 0 for a new group. On save,
' Update_Click reads that value to choose between INSERT and UPDATE, then redirects to close.htm.
' The save button reads Apply when editing and OK when creating, and is enabled only for
' administrators who pass the security check.
Option Strict On
Option Explicit On

Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Public Class groups
    Inherits System.Web.UI.Page


    ' =============================================================================================================
    ' System   : belroLor Container Application
    ' Module   : Management
    ' Form     : groups.aspx
    ' Date     : 04/03/2007
    ' Purpose  : Update system group details (Access Rights)
    ' =============================================================================================================

    ' Declarations
    ' -------------
    Dim strSQL As String
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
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
        ' The security check needs this connection string before RunCheck below.
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        ' Set Page Label
        LiteralTitle.Text = "Manage System " & CStr(oGlobalSettings.SysLabels.Item("SysLabel23"))

        If Not Page.IsPostBack Then
            If IsNumeric(Request.QueryString.Item("groupid")) Then
                Dim intGroupID As Integer = CInt(Request.QueryString.Item("groupid"))
                ' Set_SkillGroup returns False when no row matches. A numeric id with no row
                ' therefore falls back to new-group mode with id 0, just like a missing or
                ' non-numeric id.
                If Set_SkillGroup(intGroupID) Then
                    txtGroupID.Value = intGroupID.ToString
                    btnUpdate.Text = "Apply"
                Else
                    txtGroupID.Value = "0"
                    btnUpdate.Text = "OK"
                End If
            Else
                txtGroupID.Value = "0"
                btnUpdate.Text = "OK"
            End If
            ' The button starts disabled and is enabled only when both checks pass.
            btnUpdate.Enabled = False
            If oSecurityCheck.RunCheck() Then
                If oSecurityCheck.IsAdministrator Then
                    btnUpdate.Enabled = True
                End If
            End If
        End If
        Page.DataBind()

    End Sub 
    Public Sub Update_Click(ByVal objSender As System.Object, ByVal objArgs As System.EventArgs)

        Dim strCols As String
        Dim strValues As String
        Dim strSQL As String
        Dim strStatus As String
        Dim intGroupID As Integer

        ' The checkbox becomes the literal 1 or 0 in the SQL text.
        If cboxGroupStatus.Checked Then
            strStatus = "1"
        Else
            strStatus = "0"
        End If

        ' Creat qyery
        If IsNumeric(txtGroupID.Value) Then
            intGroupID = CInt(txtGroupID.Value)
        Else
            intGroupID = 0
        End If
        If intGroupID = 0 Then
            strCols = "(GroupName, GroupDesc, GroupStatus)"
            ' Only the numeric status and the id are concatenated into the SQL; the name and
            ' description go in as parameters.
            strValues = "(@GroupName, @GroupDesc, " & strStatus & ")"
            strSQL = "INSERT INTO tbl_Groups " & strCols & " VALUES " & strValues
        Else
            strSQL = "UPDATE tbl_Groups " & _
                    "Set GroupName = @GroupName, " & _
                    "GroupDesc = @GroupDesc, " & _
                    "GroupStatus = " & strStatus & " " & _
                    "WHERE GroupID = " & intGroupID
        End If


        Dim db As Database = New SqlDatabase(strConnect)
        Dim oCommand As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(oCommand, "@GroupName", DbType.String, txtGroupName.Text)
        db.AddInParameter(oCommand, "@GroupDesc", DbType.String, txtGroupDesc.Text)
        db.ExecuteNonQuery(oCommand)

        ' Redirect
        Response.Redirect("close.htm")

    End Sub
    Public Function Set_SkillGroup(ByVal intGroupID As Integer) As Boolean
        ' Purpose: Set the skill group data using GroupID

        ' Initialisation
        Dim oData As SqlClient.SqlDataReader
        Dim db As Database = New SqlDatabase(strConnect)
        Dim blnResult As Boolean = False

        ' Query Group record
        strSQL = "Select GroupID, GroupName, GroupDesc, GroupStatus From tbl_Groups " & _
                "Where GroupID = " & intGroupID.ToString

        ' Perform Query
        oData = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)

        ' Only the first row read is used to fill the form.
        If oData.Read() Then
            blnResult = True

            ' Set Description
            If Not IsDBNull(oData("GroupName")) Then
                txtGroupName.Text = CStr(oData("GroupName"))
            Else
                txtGroupName.Text = ""
            End If
            If Not IsDBNull(oData("GroupDesc")) Then
                txtGroupDesc.Text = CStr(oData("GroupDesc"))
            Else
                txtGroupDesc.Text = ""
            End If
            If Not IsDBNull(oData("GroupStatus")) Then
                ' CBool turns a bit or any nonzero numeric value into a checked box.
                cboxGroupStatus.Checked = CBool(oData("GroupStatus"))
            Else
                cboxGroupStatus.Checked = False
            End If

        End If
        oData.Close()
        oData = Nothing
        ' Assigning to the function name sets the value this function returns.
        Set_SkillGroup = blnResult

    End Function
End Class
