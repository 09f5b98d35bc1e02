' Shows all groups from tbl_Groups in the dgGroups grid, sorted by name, and can delete one group
' first. On first load, a query string with del=1 and a numeric groupid deletes that group, but
' only when the security check passes and the user is an administrator. Set_SystemGroups runs
' after any delete, so a removed group no longer appears. CheckGroup handles each bound grid row:
' it fills the name label and attaches a click handler that passes the group's id and escaped name
' to the client-side cmdSelect.
Option Strict On
Option Explicit On

Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Public Class group_list
    Inherits System.Web.UI.Page


    ' =============================================================================================================
    ' System   : belroLor Container Application
    ' Module   : Management
    ' Form     : group_list.aspx
    ' Date     : 04/03/2007
    ' Purpose  : List system groups.
    ' =============================================================================================================

    ' Declarations
    ' -------------
    Dim strSQL          As String
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Page_Load gives this its connection string before RunCheck is called.
    ''' </summary>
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
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        If Not Page.IsPostBack Then
            ' If any of these nested conditions fails, the delete is skipped without a message and
            ' the list is still shown.
            If IsNumeric(Request.QueryString.Item("del")) Then
                If CInt(Request.QueryString.Item("del")) = 1 Then
                    If IsNumeric(Request.QueryString.Item("groupid")) Then
                        If oSecurityCheck.RunCheck() Then
                            If oSecurityCheck.IsAdministrator Then
                                Delete_SystemGroup(CInt(Request.QueryString.Item("groupid")))
                            End If
                        End If
                    End If
                End If
            End If
            Set_SystemGroups()
        End If

    End Sub 

    Public Function Delete_SystemGroup(ByVal intGroupID As Integer) As Boolean
        ' Purpose: Delete Group 
        Dim strSQL As String = ""
        Dim db As Database = New SqlDatabase(strConnect)
        ' The id is an Integer, so only its digits reach the SQL text.
        strSQL = "DELETE FROM tbl_Groups WHERE GroupID = " & intGroupID.ToString

        db.ExecuteNonQuery(CommandType.Text, strSQL)
        ' This returns True whatever the number of rows affected, for example when the id matches
        ' no group.
        Return True

    End Function
    Public Function Set_SystemGroups() As Boolean
        ' Purpose: List of System Groups
        ' Return Value: True or False

        ' Initialisation
        Dim db As Database = New SqlDatabase(strConnect)


        strSQL = "Select GroupID, GroupName From tbl_Groups " & _
                "Order By GroupName"
        Dim ds As DataSet = New DataSet
        ' This replaces the empty DataSet created on the line above.
        ds = db.ExecuteDataSet(CommandType.Text, strSQL)

        dgGroups.GridLines = GridLines.None
        ' The rows are already sorted by GroupName in the SQL; the grid only binds to the first
        ' table's default view.
        dgGroups.DataSource = ds.Tables(0).DefaultView
        dgGroups.DataBind()

        ds.Dispose()
        ds = Nothing
        Set_SystemGroups = True

    End Function
    Public Sub CheckGroup(ByVal objSender As System.Object, ByVal objArgs As System.Web.UI.WebControls.DataGridItemEventArgs)

        ' Mouse overs and display.

        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            ' Variables
            Dim drvList As DataRowView = CType(objArgs.Item.DataItem, DataRowView)
            Dim dglabel As Label = CType(objArgs.Item.FindControl("lblGroupName"), Label)
            
            ' If GroupID is null, the row's click passes 0.
            Dim intGroupID  As Integer = 0
            Dim strGroupName As String = ""
            Dim strGroupNameJS  As String

            If Not IsDBNull(drvList.Item("GroupID")) Then
                intGroupID = CInt(drvList.Item("GroupID"))
            End If
            If Not IsDBNull(drvList.Item("GroupName")) Then
                strGroupName = CStr(drvList.Item("GroupName"))
            Else
                strGroupName = ""
            End If
            ' Backslashes are doubled first, so the backslashes added for quotes are not doubled
            ' again. For example, O'Neil\A becomes O\'Neil\\A.
            strGroupNameJS      = Replace(Replace(strGroupName, "\", "\\"), "'", "\'")
            ' Line breaks, and on the next line the Unicode line and paragraph separators, would
            ' end a JavaScript string literal, so they are written as escapes.
            strGroupNameJS      = Replace(Replace(strGroupNameJS, vbCr, "\r"), vbLf, "\n")
            strGroupNameJS      = Replace(Replace(strGroupNameJS, ChrW(&H2028), "\u2028"), ChrW(&H2029), "\u2029")

            ' The label shows the HTML-encoded original name, not the JavaScript-escaped copy.
            dglabel.Text = Server.HtmlEncode(strGroupName)

            objArgs.Item.Attributes("onclick") = "cmdSelect(this, '" & _
                    intGroupID.ToString & "', '" & _
                    strGroupNameJS & "');"
        End If

    End Sub
End Class
