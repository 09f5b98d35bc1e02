' Lets an administrator replace the set of security profiles assigned to one user, identified by
' the UserID query string. The first request stores UserID in the hidden field hdnUserID so it
' survives the postback. It also lists every profile in lstAvailable and the user's current
' profiles in lstCurrent, and enables btnOK only for administrators. On postback, the
' comma-separated profile IDs in the memlist hidden field replace the user's stored rows: all of
' them are deleted first, then one row is inserted per ID, and the browser is sent to close.htm.
Imports System.Data.Common
Imports System.Web.UI
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql


Public Class apply_security_profile
    Inherits System.Web.UI.Page

    Private aryMemList() As String
    Private strConnect As String
    Private strSQL As String

    Private oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

    Dim objSecurityCheck As New SecurityCheck

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        strConnect = oGlobalSettings.CRMDSN

        If Not Page.IsPostBack Then
            hdnUserID.Value = Request.QueryString.Item("UserID")

            Set_SecurityProfiles()
            ' Set_UserProfiles runs only for a numeric UserID because it converts the value with
            ' CInt; any other value is stored as "0".
            If IsNumeric(hdnUserID.Value) Then
                Set_UserProfiles()
            Else
                hdnUserID.Value = "0"
            End If

            Me.btnOK.Disabled = True
            objSecurityCheck.ConnectionString = strConnect
            If objSecurityCheck.RunCheck Then
                If objSecurityCheck.IsAdministrator Then
                    Me.btnOK.Disabled = False
                End If
            End If
        Else

            Dim memberlist As String

            memberlist = Me.memlist.Value

            objSecurityCheck.ConnectionString = strConnect
            ' The administrator check is repeated on postback rather than relying on the disabled
            ' button, so a non-administrator's postback changes no rows.
            If IsNumeric(hdnUserID.Value) AndAlso objSecurityCheck.RunCheck AndAlso objSecurityCheck.IsAdministrator Then
                ' "3,7" splits into {"3","7"} and gives one delete followed by two inserts; an
                ' empty list only deletes, leaving the user with no profiles.
                If memberlist <> "" Then
                    aryMemList = Split(memberlist, ",")
                    Delete_UserSecurityProfiles()
                    Assign_UserSecurityProfiles()
                Else
                    'Database is cleaned here
                    Delete_UserSecurityProfiles()
                End If
            End If

            ' The redirect happens whether or not any rows changed.
            Response.Redirect("close.htm")

        End If
        objSecurityCheck = Nothing
    End Sub

    ''' <summary>
    ''' Removes every profile row for the user, so the inserts that follow leave only the submitted
    ''' set and no earlier rows.
    ''' </summary>
    Sub Delete_UserSecurityProfiles()
        strSQL = "Delete From tbl_VCRMUserSecurityProfiles Where UserID = @UserID"

        Dim Database As Database
        Dim cmd As DbCommand
        Database = New SqlDatabase(strConnect)
        cmd = Database.GetSqlStringCommand(strSQL)
        Database.AddInParameter(cmd, "@UserID", DbType.String, hdnUserID.Value)
        Database.ExecuteNonQuery(cmd)
    End Sub

    Sub Assign_UserSecurityProfiles()
        Dim s As Integer
        Dim strValues As String                                     'Holds the Values clause
        Dim strColumns As String

        Dim Database As Database
        Dim cmd As DbCommand

        'Build the static portion of the Sql statement.
        strColumns = "(UserID, SecProfileID)"

        'Loop through the array of values that were selected and insert into the table
        For s = 0 To aryMemList.Length - 1
            ' Each ID gets its own command, with the value sent as an Int32 parameter, giving one
            ' INSERT per array element.
            strValues = "(@UserID, @SecProfileID )"
            strSQL = "INSERT INTO tbl_VCRMUserSecurityProfiles " & strColumns & " VALUES " & strValues

            Database = New SqlDatabase(strConnect)
            cmd = Database.GetSqlStringCommand(strSQL)
            Database.AddInParameter(cmd, "@UserID", DbType.String, hdnUserID.Value)
            Database.AddInParameter(cmd, "@SecProfileID", DbType.Int32, aryMemList(s))
            Database.ExecuteNonQuery(cmd)
        Next

    End Sub

    Sub Set_SecurityProfiles()
        Dim dr As SqlClient.SqlDataReader

        ' Profiles are sorted by name, and each list item carries its SecProfileID as the value.
        strSQL = "Select SecProfileID, ProfileName From tbl_VCRMSecurityProfiles Order By ProfileName"

        Dim Database As Database
        Database = New SqlDatabase(strConnect)
        dr = Database.ExecuteReader(CommandType.Text, strSQL)

        Do While dr.Read()
            Me.lstAvailable.Items.Add(New WebControls.ListItem(CType(dr.Item("ProfileName"), String), CType(dr.Item("SecProfileID"), String)))
        Loop

        Me.lstAvailable.DataBind()

        dr.Close()
        dr = Nothing
    End Sub

    Sub Set_UserProfiles()
        Dim dr As SqlClient.SqlDataReader

        ' UserID is inlined after CInt conversion, so this part of the query text is always an
        ' integer literal.
        strSQL = "Select tbl_VCRMSecurityProfiles.SecProfileID, tbl_VCRMSecurityProfiles.ProfileName From tbl_VCRMSecurityProfiles " & _
            "Inner Join tbl_VCRMUserSecurityProfiles ON tbl_VCRMUserSecurityProfiles.SecProfileID = tbl_VCRMSecurityProfiles.SecProfileID " & _
            " Where UserID = " & CInt(hdnUserID.Value) & _
            " Order By ProfileName"

        Dim Database As Database
        Database = New SqlDatabase(strConnect)
        dr = Database.ExecuteReader(CommandType.Text, strSQL)

        Do While dr.Read()
            Me.lstCurrent.Items.Add(New WebControls.ListItem(CType(dr.Item("ProfileName"), String), CType(dr.Item("SecProfileID"), String)))
        Loop

        Me.lstCurrent.DataBind()

        dr.Close()
        dr = Nothing
    End Sub

End Class
