' Creates or edits a distribution group (a name plus a set of contacts) and shows its members in a
' grid. On first load, a numeric dgroupid from the query string is copied into hdnDistGroupID. On
' postback, SaveDistributionGroup writes the posted name and members before anything else. Every
' request then reloads the group, builds the menu and binds the page. The two hidden fields carry
' state between browser and server: hdnDistGroupID holds the group key, and hdnMemberList holds
' contact IDs separated by semicolons.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports AlreRen.belroLor.Library

Public Class ManageDistributionGroup
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents hdnReadonly As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnSave As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnDistGroupID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnMemberList As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents plc1 As Global.System.Web.UI.WebControls.PlaceHolder
    Protected WithEvents txtName As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents gvGroupMembers As Global.System.Web.UI.WebControls.GridView

    Private oGlobalSettings As New GlobalSettings
    Private strConnect As String = oGlobalSettings.ConnectionString
    Dim objSecurityCheck As New SecurityCheck
    Public _strPageTitle As String = String.Empty

    ''' <summary>
    ''' The security check runs before any data work, and failure redirects to the denied page.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        objSecurityCheck.ConnectionString = strConnect
        If objSecurityCheck.RunCheck = False Then
            Response.Redirect("crm_denied.aspx?errorid=1001")
        End If

        ' Saving happens before GetDistributionGroup below, so the title, name box and grid show
        ' what was just stored.
        If Page.IsPostBack = False Then
            ' check if this is a new load not a post back then define the page title accordingly.
            _strPageTitle = "Manage Distribution Group - New"

            'set The Distribution group ID var
            If IsNumeric(Request.QueryString("dgroupid")) Then
                ' A missing or non-numeric dgroupid leaves the field empty, so no rows match and
                ' the title stays "New".
                hdnDistGroupID.Value = Request.QueryString("dgroupid")
            End If
        Else
            'CALLS TO ADDITIONAL PROCEDURES
            SaveDistributionGroup()
        End If

        ' This runs on every request; after an insert, hdnDistGroupID already holds the new key.
        GetDistributionGroup()
        BuildMenu()
        ' Binds the grid to the DataSource set in GetDistributionGroup, along with any binding
        ' expressions on the page.
        Page.DataBind()
    End Sub
    ''' <summary>
    ''' Loads the general menu XML and removes the first MenuItem whose Text attribute is
    ''' "Properties", together with the node right after it. It then passes the resulting XML string
    ''' to the menu user control in plc1.
    ''' </summary>
    Public Sub BuildMenu()
        Dim objMenu As System.Web.UI.UserControl
        objMenu = LoadControl("~/Controls/versaMenu/VersaMenuControl.ascx")
        objMenu.ID = "VCRMM1"
        Dim ScriptPath As String = Request.PhysicalPath
        Dim doc As New XmlDocument()
        ' InStrRev keeps the trailing backslash: "C:\site\Page.aspx" becomes "C:\site\", and the
        ' path resolves to "C:\site\menus\general_Menu.xml".
        doc.Load(Microsoft.VisualBasic.Left(ScriptPath, InStrRev(ScriptPath, "\")) & "menus\general_Menu.xml")
        Dim xmlMenuNodes As XmlNodeList = doc.GetElementsByTagName("MenuItem")

        Dim blnWasFound As Boolean = False
        For Each node As XmlNode In xmlMenuNodes
            Dim oAttribute As XmlAttribute
            For Each oAttribute In node.Attributes
                If oAttribute.Name = "Text" Then
                    If oAttribute.Value = "Properties" Then
                        blnWasFound = True
                        ' This leaves only the attribute loop; the check below removes the node
                        ' and ends the outer loop.
                        Exit For
                    End If
                End If
            Next

            If blnWasFound = True Then
                Dim oParent As XmlNode = node.ParentNode
                ' The sibling is read before any removal, because a detached node has no
                ' NextSibling.
                Dim oSibling As XmlNode = node.NextSibling

                If Not IsNothing(oSibling) Then
                    oParent.RemoveChild(oSibling)
                End If

                oParent.RemoveChild(node)
                ' Leaving right after the removal means only the first matching item is removed.
                Exit For
            End If
        Next

        ' The cast throws if the loaded control is not a versaMenuControl.
        CType(objMenu, AlreRen.versaMenuDN2.versaMenuControl).xmlDoc = doc.OuterXml
        objMenu.Visible = True
        plc1.Controls.Add(objMenu)
    End Sub
    ''' <summary>
    ''' Left joins keep one row for a group with no members, with ContactID null, so the name and
    ''' title still load. Null-member rows are skipped when building the list and hidden from the
    ''' grid.
    ''' </summary>
    Public Sub GetDistributionGroup()
        Dim strSQL As String = String.Empty
        Dim sdb As New SqlDatabase(strConnect)
        Dim strMemberList As String = String.Empty


        ' Address data comes from the row where AddressNumber is 1 and ParentTypeID is 2, when
        ' one exists.
        strSQL = "SELECT C.ContactID, " &
                "(CASE WHEN MiddleName = '' OR MiddleName IS NULL THEN CONVERT(nvarchar(255), FirstName + ' ' + LastName) " &
                "ELSE CONVERT(nvarchar(255), FirstName + ' ' + MiddleName + ' ' + LastName) END) As FullName, " &
                "EmailAddress1, DG.DistributionGroup, DG.DistributionGroupID " &
                "FROM tbl_VCRMDistributionGroups DG " &
                "LEFT OUTER JOIN tbl_VCRMDistributionGroupMembers DGM ON DGM.DistributionGroupID = DG.DistributionGroupID " &
                "LEFT OUTER JOIN tbl_VCRMContact C ON C.ContactID = DGM.ContactID " &
                "LEFT OUTER JOIN tbl_VCRMAddresses A ON A.AddressNumber = 1 AND A.ParentTypeID = 2 AND A.ParentID = C.ContactID " &
                "WHERE DG.DistributionGroupID = @DistributionGroupID"
        Dim strOrdered As String = String.Empty
        Dim dsGroup As New DataSet
        Dim cmdGroup As DbCommand = sdb.GetSqlStringCommand(strSQL)
        sdb.AddInParameter(cmdGroup, "@DistributionGroupID", DbType.String, hdnDistGroupID.Value)
        dsGroup = sdb.ExecuteDataSet(cmdGroup)

        If dsGroup.Tables(0).Rows.Count > 0 Then

            _strPageTitle = "Manage Distribution Group - " & HttpUtility.HtmlEncode(CStr(dsGroup.Tables(0).Rows(0)("DistributionGroup")))

            txtName.Value = dsGroup.Tables(0).Rows(0)("DistributionGroup")
            Dim intCounter As Integer = 0
            For intCounter = 0 To dsGroup.Tables(0).Rows.Count - 1
                If Not IsDBNull(dsGroup.Tables(0).Rows(intCounter)("ContactID")) Then
                    ' ContactID is read as a Guid. With two members the list is "guidA;guidB;"
                    ' before it is trimmed below.
                    strMemberList &= CType(dsGroup.Tables(0).Rows(intCounter)("ContactID"), Guid).ToString & ";"
                End If
            Next
        End If

        ' With no members the hidden field is left as posted, not cleared.
        If strMemberList <> "" Then
            ' Drops the trailing semicolon: "a;b;" (length 4) becomes Mid(…,1,3) = "a;b".
            strMemberList = Mid(strMemberList, 1, Len(strMemberList) - 1)
            hdnMemberList.Value = strMemberList
        End If

        ' The filter removes the single null row of a memberless group, so the grid shows no blank
        ' member.
        dsGroup.Tables(0).DefaultView.RowFilter = "ContactID IS NOT NULL"
        gvGroupMembers.DataSource = dsGroup.Tables(0).DefaultView
        dsGroup.Dispose()
        dsGroup = Nothing

    End Sub
    ''' <summary>
    ''' A key above zero updates the name; otherwise it inserts a new group and reads its key back.
    ''' Membership is then replaced wholesale from hdnMemberList, and the key is written back to the
    ''' field for the reload that follows.
    ''' </summary>
    Public Sub SaveDistributionGroup()
        Dim strSQL As String = String.Empty
        Dim sdb As New SqlDatabase(strConnect)

        Dim intGroupID As Integer = 0
        ' An empty, zero, negative or non-numeric value takes the insert path.
        If IsNumeric(hdnDistGroupID.Value) = True Then
            If CInt(hdnDistGroupID.Value) > 0 Then
                intGroupID = CInt(hdnDistGroupID.Value)
            End If
        End If

        If intGroupID > 0 Then
            strSQL = "UPDATE tbl_VCRMDistributionGroups " &
                    "SET DistributionGroup = @DistributionGroup " &
                    "WHERE DistributionGroupID = " & intGroupID.ToString

            Dim cmdUpdate As DbCommand = sdb.GetSqlStringCommand(strSQL)
            sdb.AddInParameter(cmdUpdate, "@DistributionGroup", DbType.String, txtName.Value)
            sdb.ExecuteNonQuery(cmdUpdate)
        Else
            ' This is one batch: the insert, then a select of the identity value it produced. If
            ' the reader returns no row, intGroupID stays 0.
            strSQL = "INSERT INTO tbl_VCRMDistributionGroups " &
                "(DistributionGroup) " &
                "Values (@DistributionGroup); " &
                "SELECT DistributionGroupID FROM tbl_VCRMDistributionGroups WHERE DistributionGroupID = @@IDENTITY"

            Dim cmdInsert As DbCommand = sdb.GetSqlStringCommand(strSQL)
            sdb.AddInParameter(cmdInsert, "@DistributionGroup", DbType.String, txtName.Value)
            Dim IDbr As SqlDataReader = sdb.ExecuteReader(cmdInsert)
            If IDbr.Read Then
                intGroupID = IDbr("DistributionGroupID")
            End If

            IDbr.Close()
            IDbr = Nothing
        End If

        ' Drop all the existing members.
        strSQL = "DELETE FROM tbl_VCRMDistributionGroupMembers " &
                "WHERE DistributionGroupID = " & intGroupID.ToString
        ' Because every row is deleted first, hdnMemberList must hold the full membership, not
        ' only the changes.
        sdb.ExecuteNonQuery(CommandType.Text, strSQL)

        If hdnMemberList.Value <> "" Then

            Dim strMemberList As String() = Split(hdnMemberList.Value, ";")
            Dim intFor As Integer = 0

            For intFor = 0 To strMemberList.Length - 1
                ' Blank entries, as from "a;;b", are skipped, and every entry is trimmed before it
                ' is inserted.
                If Trim(strMemberList(intFor)) <> "" Then
                    strSQL = "INSERT INTO tbl_VCRMDistributionGroupMembers " &
                        "(DistributionGroupID, ContactID) " &
                        "VALUES " &
                        "(" & intGroupID.ToString & ", @ContactID)"

                    Dim cmdMember As DbCommand = sdb.GetSqlStringCommand(strSQL)
                    sdb.AddInParameter(cmdMember, "@ContactID", DbType.String, Trim(strMemberList(intFor)))
                    sdb.ExecuteNonQuery(cmdMember)
                End If
            Next

            sdb = Nothing
        End If

        ' Storing the new key means later postbacks update this group instead of inserting another
        ' one.
        hdnDistGroupID.Value = intGroupID.ToString

    End Sub

#Region "Grid View Group Members Events"
    ''' <summary>
    ''' For each data or separator row, this wires the client click handlers, stores the contact ID
    ''' in the row's hidden input, and fills the name and email labels with HTML-encoded text.
    ''' </summary>
    Protected Sub gvGroupMembers_RowDataBound(sender As Object, e As GridViewRowEventArgs)
        If (e.Row.RowType = DataControlRowType.DataRow) Or (e.Row.RowType = DataControlRowType.Separator) Then
            Dim drw As DataRowView = e.Row.DataItem
            Dim hdnContactID As HtmlControls.HtmlInputHidden = e.Row.FindControl("hdnContactID")
            Dim lblName As Label = e.Row.FindControl("lblName")
            Dim lblEmail As Label = e.Row.FindControl("lblEmail")
            Dim btnRemove As HtmlControls.HtmlInputButton = e.Row.FindControl("btnRemove")

            e.Row.Attributes("style") = "cursor:default;"
            e.Row.Attributes("onclick") = "CmdRecordClick(this);"

            ' The contact's GUID string becomes the argument of the remove call. Rows reach here
            ' only after the IS NOT NULL filter.
            btnRemove.Attributes("onclick") = "CmdRemoveMember('" & drw("ContactID").ToString & "');"

            hdnContactID.Value = drw("ContactID").ToString

            ' FullName is null when the SQL concatenation yields null, and the label is then left
            ' empty.
            If Not IsDBNull(drw("FullName")) Then
                lblName.Text = HttpUtility.HtmlEncode(CStr(drw("FullName")))
            Else
                lblName.Text = ""
            End If

            If Not IsDBNull(drw("EmailAddress1")) Then
                lblEmail.Text = HttpUtility.HtmlEncode(CStr(drw("EmailAddress1")))
            Else
                lblEmail.Text = ""
            End If

        End If
    End Sub
#End Region

End Class
