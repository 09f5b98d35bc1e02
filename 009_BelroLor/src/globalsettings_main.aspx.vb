' Lets an administrator see how many portal setting instances exist and clone a new one. Page_Load
' turns away anyone whose security check fails or who is not an administrator. On a postback
' flagged by hdnAddInstance, it copies every setting row of instance 1 under the next instance
' number. GetPortalMaxInstance then counts the instances into hdnMaxTabs and gConnectTitles before
' Page.DataBind, and that posted count is what AddPortalInstance numbers the next instance from.
Imports System.Security
Imports System.Security.Permissions
Imports System.Security.Principal
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.SqlClient

Public Class globalsettings_main
    Inherits System.Web.UI.Page

    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString

    Dim oSecurityCheck As New SecurityCheck
    Dim intReqUserID As Integer = -1
    ''' <summary>
    ''' Semicolon-joined titles from the ID 3 setting rows, in InstanceID order; it stays empty
    ''' until GetPortalMaxInstance runs.
    ''' </summary>
    Public gConnectTitles As String = String.Empty

#Region " Web Form Designer Generated Code "

    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents hdnTypeID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnTabID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnMaxTabs As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnAddInstance As System.Web.UI.HtmlControls.HtmlInputHidden

#End Region


    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Run security check to see if user is logged in
        oSecurityCheck.ConnectionString = strConnect
        Dim blnIsAdmin As Boolean = False
        If oSecurityCheck.RunCheck() = True Then
            intReqUserID = oSecurityCheck.UserID
            blnIsAdmin = oSecurityCheck.IsAdministrator
            If blnIsAdmin = False Then
                oSecurityCheck = Nothing
                ' Redirect with one argument ends the response, so a denied user never reaches the
                ' add or count steps below.
                HttpContext.Current.Response.Redirect("../../denied.aspx")
            End If
        Else
            oSecurityCheck = Nothing
            HttpContext.Current.Response.Redirect("../../denied.aspx")
        End If

        If Page.IsPostBack Then
            If hdnAddInstance.Value = "1" Then
                ' Adding runs before the count, so hdnMaxTabs and the titles already include the
                ' new instance.
                AddPortalInstance()
            End If
        End If
        hdnMaxTabs.Value = CStr(GetPortalMaxInstance())
        Page.DataBind()
    End Sub

    Function GetPortalMaxInstance() As Integer
        Dim intMax As Integer = 0
        Dim strSQL As String = String.Empty
        ' Each instance is expected to own one ID 3 row, so counting rows counts instances; a null
        ' title is left out of the join but still counted.
        strSQL = "SELECT DISTINCT InstanceID, Value1 As AppTitle FROM tbl_PortalSettings WHERE ID = 3 ORDER BY InstanceID"
        Dim data As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strconnect)
        Dim dataReader As System.Data.SqlClient.SqlDataReader = data.ExecuteReader(CommandType.Text, strSQL)
        While dataReader.Read() = True
            If IsDBNull(dataReader.Item("AppTitle")) = False Then
                If gConnectTitles <> "" Then
                    gConnectTitles = gConnectTitles & ";"
                End If
                gConnectTitles = gConnectTitles & CType(dataReader.Item("AppTitle"), String)
            End If
            intMax = intMax + 1
        End While
        dataReader.Close()
        dataReader = Nothing
        ' This is a count, which matches the highest InstanceID only while instances run from 1 to
        ' n without gaps; for example, instances 1, 2 and 3 give 3.
        Return intMax
    End Function

    Public Sub AddPortalInstance()
        Dim strSQL As String = String.Empty
        Dim data As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

        ' Falls back to 2 when the posted count is missing or not numeric.
        Dim intInstanceID As Integer = 2
        If IsNumeric(hdnMaxTabs.Value) Then
            ' The count posted from the last render plus one, so "3" gives instance 4; the Double
            ' is narrowed to Integer on assignment.
            intInstanceID = CType(hdnMaxTabs.Value, Double) + 1
        End If
        strSQL = "INSERT INTO tbl_PortalSettings " & _
            "(ID, Name, Description, TypeID, GroupID, InstanceID, Value1, Value2, Value3, Value4, Status) " & _
            "SELECT ID, Name, Description, TypeID, GroupID, " & intInstanceID.ToString & ", Value1, Value2, Value3, Value4, Status " & _
            "FROM tbl_PortalSettings " & _
            "WHERE InstanceID = 1"

        data.ExecuteNonQuery(CommandType.Text, strSQL)

        ' Must follow the insert, since it renames the title row just copied from instance 1, for
        ' example to SRSConnect 4.
        strSQL = "UPDATE tbl_PortalSettings SET Value1 = N'SRSConnect " & intInstanceID.ToString & "' WHERE ID = 3 AND InstanceID = " & intInstanceID.ToString
        data.ExecuteNonQuery(CommandType.Text, strSQL)

    End Sub

End Class
