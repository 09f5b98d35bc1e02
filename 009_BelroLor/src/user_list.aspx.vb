' Lists system users in a data grid, filtered by surname initial and by archived state. On a first
' load it can also delete one user before listing, when the query string asks for it. Page_Load
' gives the security check its connection string. It runs the delete only for an administrator who
' passes that check, then calls Set_SystemUsers to build the query and bind the grid. CheckUser
' handles each grid item as it is bound: it fills the name label, swaps in the archived icon and
' attaches a click handler that passes the user ID and name to cmdSelect.
#Region "Imports"

Imports Microsoft.VisualBasic
Imports System.Configuration
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

#End Region

Partial Public Class user_list
    Inherits System.Web.UI.Page

#Region "Local variables"
    Private strSQL As String
    ''' <summary>
    ''' Connection string for the delete and listing queries; the security check gets its own string
    ''' from oGlobalSettings in Page_Load.
    ''' </summary>
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim oSecurityCheck As New SecurityCheck
#End Region

    Public oGlobalSettings As New GlobalSettings

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Assigned on every load so the security check has a connection before RunCheck is called
        ' below.
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        ' Deleting and listing happen only on the first request; on a postback neither runs, so
        ' the grid is not rebound.
        If Not Page.IsPostBack Then

            ' The delete needs del=1, a numeric userid, a passing security check and administrator
            ' rights; if any of these fails, the delete is skipped silently and the list is still
            ' shown.
            If IsNumeric(Request.QueryString("del")) Then
                If CInt(Request.QueryString("del")) = 1 Then
                    If IsNumeric(Request.QueryString("userid")) Then
                        If oSecurityCheck.RunCheck Then
                            If oSecurityCheck.IsAdministrator Then
                                Delete_SystemUser(CInt(Request.QueryString("userid")))
                            End If
                        End If
                    End If
                End If
            End If

            Set_SystemUsers()

        End If

    End Sub

    ''' <summary>
    ''' Removes the tbl_Users row with the given UserID and returns True whether or not a row
    ''' matched; a database error is not caught here and reaches Page_Load.
    ''' </summary>
    Function Delete_SystemUser(ByVal intUserID As Integer) As Boolean

        'This function deletes a Systemuser

        Dim strSQL As String = ""
        Dim db As Database

        db = New SqlDatabase(strConnect)
        strSQL = "DELETE FROM tbl_Users WHERE UserID = " & intUserID.ToString

        db.ExecuteNonQuery(CommandType.Text, strSQL)

        Return True

    End Function

    ''' <summary>
    ''' Reads alpha and archived from the query string, builds the SELECT with an optional WHERE,
    ''' and binds the rows ordered by LastName to dgUsers.
    ''' </summary>
    Function Set_SystemUsers() As Boolean

        Dim intAlpha As Integer = 1
        Dim strAlpha As String = ""

        Dim bArchived As Boolean = False

        Dim db As Database

        'Check if a surname initial has been set
        If IsNumeric(Request.QueryString("alpha")) Then
            intAlpha = CInt(Request.QueryString("alpha"))

            ' alpha=27 means no initial filter, so strAlpha stays empty and no LastName condition
            ' is added.
            If intAlpha = 27 Then
                strAlpha = ""
            Else

                ' Any other number outside 1 to 26 falls back to 1, so alpha=40 lists surnames
                ' starting with A.
                If intAlpha < 1 Or intAlpha > 26 Then
                    intAlpha = 1
                End If

                ' Maps 1 to 26 onto A to Z; for example alpha=3 gives Chr(67) = "C" and the filter
                ' LastName Like 'C%'.
                strAlpha = Chr(intAlpha + 64)

            End If

        Else
            ' A missing or non-numeric alpha also defaults to A.
            intAlpha = 1
            strAlpha = Chr(intAlpha + 64)
        End If

        ' Only archived=1 includes archived users; any other value hides them.
        If IsNumeric(Request.QueryString("archived")) Then
            If CInt(Request.QueryString("archived")) = 1 Then
                bArchived = True
            End If
        End If

        strSQL = "SELECT  tbl_Users.UserID, tbl_Users.Archived, tbl_Users.Username, tbl_Users.FirstName, tbl_Users.LastName, tbl_Users.Email " &
                 "FROM tbl_Users "

        If Not bArchived Then
            ' Rows whose Archived is NULL count as not archived.
            strSQL = strSQL & "WHERE (Archived = 0 OR Archived IS NULL)"
        End If

        ' When archived users are hidden, a WHERE already exists, so the initial filter joins it
        ' with AND; otherwise the initial filter opens the WHERE. With archived=1 and alpha=27
        ' there is no WHERE at all and every user is listed.
        If strAlpha <> "" Then
            If Not bArchived Then
                strSQL = strSQL & " AND LastName Like '" & strAlpha & "%'"
            Else
                strSQL = strSQL & " WHERE LastName Like '" & strAlpha & "%'"
            End If
        End If

        strSQL = strSQL & " ORDER BY LastName"

        db = New SqlDatabase(strConnect)

        Dim ds As DataSet = New DataSet
        ds = db.ExecuteDataSet(CommandType.Text, strSQL)

        ' Binds the first table's default view; the DataSet is disposed only after binding.
        dgUsers.DataSource = ds.Tables(0).DefaultView
        dgUsers.DataBind()


        ds.Dispose()
        ds = Nothing

        Return True

    End Function


    ''' <summary>
    ''' Acts only on Item and AlternatingItem rows, so header, footer and other item types are
    ''' untouched. Builds the display name from whichever name columns are non-null; a NULL
    ''' FirstName with LastName Smith gives " Smith" with a leading space.
    ''' </summary>
    Sub CheckUser(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)

        ' Fill in the user's row

        If objArgs.Item.ItemType = ListItemType.Item Or _
                              objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            Dim drvUser As DataRowView = CType(objArgs.Item.DataItem, DataRowView)
            Dim lblControl As Label = objArgs.Item.FindControl("lblUserFullName")
            Dim imgControl As HtmlControls.HtmlImage = DirectCast(objArgs.Item.FindControl("imgPeople"), System.Web.UI.HtmlControls.HtmlImage)

            Dim intUserID As Integer = 0
            Dim strUserDesc As String

            strUserDesc = ""

            ' A NULL UserID leaves 0, and that 0 is what reaches cmdSelect.
            If Not IsDBNull(drvUser("UserID")) Then
                intUserID = drvUser("UserID")
            End If
            strUserDesc = ""

            ' Show fullname
            If Not IsDBNull(drvUser("FirstName")) Then
                strUserDesc = drvUser("FirstName")
            End If

            If Not IsDBNull(drvUser("LastName")) Then
                strUserDesc = strUserDesc & " " & drvUser("LastName")
            End If

            ' see if the user is archived
            If Not IsDBNull(drvUser("Archived")) Then
                ' Only archived rows get the alternate icon and tooltips; other rows keep the
                ' image as the markup defines it.
                If CBool(drvUser("Archived")) Then
                    imgControl.Src = "images/people5.png"
                    imgControl.Alt = "Archived"
                    imgControl.Attributes.Add("title", "Archived")
                    objArgs.Item.Attributes.Add("title", "User has been archived")
                End If
            End If

            ' The name is encoded for two contexts: JavaScript string encoding for the inline
            ' onclick argument, HTML encoding for the label text.
            Dim strUser As String = System.Web.HttpUtility.JavaScriptStringEncode(strUserDesc)

            lblControl.Text = Server.HtmlEncode(strUserDesc)

            ' A click anywhere in the row calls cmdSelect with the row element, the ID and the
            ' name; user 12 named Ann Lee yields cmdSelect(this, '12', 'Ann Lee');
            objArgs.Item.Attributes("onclick") = "cmdSelect(this, '" + intUserID.ToString + "', '" + strUser + "');"

        End If

    End Sub


End Class
