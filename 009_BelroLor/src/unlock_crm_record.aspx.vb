' Releases edit locks on CRM contact and organization records, where a nonzero RecordLockedBy
' column holds the ID of the user who has the record locked. Page_Load runs the security check
' first. On a postback, an administrator can clear every lock by setting the hidden unlock-all
' field to -1; the field then receives the number of rows changed. With a numeric ParentTypeID in
' the query string, the page unlocks the single record named by ParentID; otherwise administrators
' see a grid of all locked records. Unlock_Record asks Lock_Lookup who holds the lock, and
' BoundLockedRecords gives each grid row client-side script that carries its record type and ID.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls

Imports AlreRen.belroLor.Library

Public Class unlock_crm_record
    Inherits System.Web.UI.Page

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

    Dim oGlobalSettings As New GlobalSettings
    Dim strSQL As String
    ''' <summary>
    ''' Read once per page instance as the fields initialize, then shared by the security check and
    ''' every query on the page.
    ''' </summary>
    Dim strConnect As String = oGlobalSettings.CRMDSN()

    Dim strParentID As String = ""
    ''' <summary>
    ''' Stays at 1 unless the query string supplies a numeric ParentTypeID.
    ''' </summary>
    Dim intParentTypeID As Integer = 1 ' can only be 1=Org or 2=Contact

    Dim objSecurityCheck As New SecurityCheck

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        objSecurityCheck.ConnectionString = strConnect
        If objSecurityCheck.RunCheck() = False Then
            Response.Redirect("crm_denied.aspx")
            objSecurityCheck = Nothing
        End If

        If Page.IsPostBack Then
            ' Both the -1 flag and administrator status are needed. The field is then overwritten
            ' with a row count, so a later postback repeats the bulk unlock only if the field is
            ' set back to -1.
            If hdnUnlockAll.Value = "-1" AndAlso objSecurityCheck.IsAdministrator Then
                hdnUnlockAll.Value = UnlockAll()
            End If
        End If

        If IsNumeric(Request.QueryString("ParentTypeID")) Then
            intParentTypeID = Request.QueryString("ParentTypeID")
            hdnParentTypeID.Value = intParentTypeID.ToString
            If Request.QueryString("ParentID") <> "" Then
                strParentID = Request.QueryString("ParentID")
                hdnParentID.Value = strParentID
                ' The Boolean result is not used here.
                Unlock_Record(strParentID, intParentTypeID)
            End If
        Else
            If objSecurityCheck.IsAdministrator Then
                GetLockedRecords()
            End If
        End If

        objSecurityCheck = Nothing ' release the object

        Page.DataBind()
    End Sub

    Sub GetLockedRecords()
        ' Both halves of the UNION return the same column shape. The constant ParentTypeID is 2
        ' for contacts and 1 for organizations, the same codes Unlock_Record expects. A contact's
        ' middle name is included only when it is non-empty, giving "Ann Lee" or "Ann B Lee". The
        ' locker's names come from correlated subqueries and are NULL when no user matches. ORDER
        ' BY sorts the combined result.
        strSQL = "SELECT 2 As ParentTypeID, ContactID As ParentID, " & _
                "(CASE WHEN MiddleName IS NULL OR MiddleName = '' THEN FirstName + ' ' + LastName ELSE FirstName + ' ' + MiddleName + ' ' + LastName END) As Name, " & _
                "RecordLockedBy, " & _
                "(SELECT FirstName FROM tbl_Users WHERE tbl_Users.UserID = RecordLockedBy) As LockedFN, " & _
                "(SELECT LastName FROM tbl_Users WHERE tbl_Users.UserID = RecordLockedBy) As LockedLN " & _
                 "FROM tbl_VCRMContact " & _
                 "WHERE RecordLockedBy <> 0 " & _
                 "UNION " & _
                 "SELECT 1 As ParentTypeID, OrganizationID As ParentID, " & _
                "Name1 As Name, " & _
                "RecordLockedBy, " & _
                "(SELECT FirstName FROM tbl_Users WHERE tbl_Users.UserID = RecordLockedBy) As LockedFN, " & _
                "(SELECT LastName FROM tbl_Users WHERE tbl_Users.UserID = RecordLockedBy) As LockedLN " & _
                 "FROM tbl_VCRMOrganization " & _
                 "WHERE RecordLockedBy <> 0 " & _
                 "ORDER BY Name"

        Dim objDatabase As New SqlDatabase(strConnect)
        Dim dsLocked As New DataSet()

        dsLocked = objDatabase.ExecuteDataSet(CommandType.Text, strSQL)
        gvLockedRecords.DataSource = dsLocked.Tables(0).DefaultView
        gvLockedRecords.DataBind()

        ' An empty result hides the grid and shows the message label instead.
        If dsLocked.Tables(0).Rows.Count = 0 Then
            gvLockedRecords.Visible = False
            lblSysMsg.Visible = True
        Else
            gvLockedRecords.Visible = True
            lblSysMsg.Visible = False
        End If
    End Sub

    Function UnlockAll() As Integer
        Dim ret As Integer = 0
        Dim objDatabase As New SqlDatabase(strConnect)

        ' contact mode
        strSQL = "UPDATE tbl_VCRMContact SET RecordLockedBy = 0 WHERE RecordLockedBy <> 0"
        ' ExecuteNonQuery returns the number of rows affected. The two counts are summed, so 3
        ' contacts plus 2 organizations returns 5.
        ret = objDatabase.ExecuteNonQuery(CommandType.Text, strSQL)

        ' org mode
        strSQL = "UPDATE tbl_VCRMOrganization SET RecordLockedBy = 0 WHERE RecordLockedBy <> 0"
        ret += objDatabase.ExecuteNonQuery(CommandType.Text, strSQL)

        Return ret
    End Function

    Function Unlock_Record(ByVal ParentID As String, ByVal ParentTypeID As Integer) As Boolean

        ' Lock_Lookup returns 0 for an unlocked or missing record. VB's Or evaluates both sides,
        ' so the lookup runs even for type-1 users. The Session entry is cast to UserDetails on
        ' both sides of the test.
        If Lock_Lookup(ParentID, ParentTypeID) = CType(Session("HD_USER"), UserDetails).UserID Or CType(Session("HD_USER"), UserDetails).UserType = 1 Then ' Admin 
            If ParentTypeID = 1 Then
                ' org mode
                strSQL = "Update tbl_VCRMOrganization SET RecordLockedBy = 0 " & _
                            " Where OrganizationID = @ParentID"
            ElseIf ParentTypeID = 2 Then
                ' contact mode
                strSQL = "Update tbl_VCRMContact SET RecordLockedBy = 0 " & _
                         " Where ContactID = @ParentID"
            End If
            Dim objDatabase As New SqlDatabase(strConnect)
            Dim cmdUnlock As DbCommand = objDatabase.GetSqlStringCommand(strSQL)
            objDatabase.AddInParameter(cmdUnlock, "@ParentID", DbType.String, ParentID)
            objDatabase.ExecuteNonQuery(cmdUnlock)
        End If
        ' The result is True on every path, including when the permission test skips the update.
        Unlock_Record = True
    End Function

    ''' <summary>
    ''' Returns the user ID holding the lock, or 0 when no row matches or the column is NULL.
    ''' </summary>
    Function Lock_Lookup(ByVal ParentID As String, ByVal ParentTypeID As Integer) As Integer
        Dim rtrn As Integer = 0
        If ParentTypeID = 1 Then
            ' org mode
            strSQL = "SELECT RecordLockedBy FROM tbl_VCRMOrganization " & _
                     "WHERE OrganizationID = @ParentID"
        ElseIf ParentTypeID = 2 Then
            ' contact mode
            strSQL = "SELECT RecordLockedBy FROM tbl_VCRMContact " & _
                     "WHERE ContactID = @ParentID"
        End If
        ' The lookup runs only when one of the two branches above has supplied a query.
        If strSQL <> "" Then
            Dim objDatabase As New SqlDatabase(strConnect)
            Dim cmdLookup As DbCommand = objDatabase.GetSqlStringCommand(strSQL)
            objDatabase.AddInParameter(cmdLookup, "@ParentID", DbType.String, ParentID)
            Dim mdrLock As SqlDataReader = objDatabase.ExecuteReader(cmdLookup)
            If mdrLock.Read Then
                If Not IsDBNull(mdrLock.Item("RecordLockedBy")) Then
                    rtrn = CInt(mdrLock.Item("RecordLockedBy"))
                End If
            End If
            mdrLock.Close()
            mdrLock = Nothing
        End If
        Return rtrn
    End Function

    Sub BoundLockedRecords(ByVal objSender As Object, ByVal objArgs As GridViewRowEventArgs) Handles gvLockedRecords.RowDataBound
        ' Header and footer rows are skipped, so DataRowView access below only happens on rows
        ' that carry data.
        If objArgs.Row.RowType = DataControlRowType.DataRow Or objArgs.Row.RowType = DataControlRowType.Separator Then
            Dim dvData As DataRowView = objArgs.Row.DataItem
            Dim imgType As Image = objArgs.Row.FindControl("imgType")
            Dim img As Image = objArgs.Row.FindControl("imgLock")

            ' Every handled row gets this row-level click script, whether or not it is locked.
            objArgs.Row.Attributes("onclick") = "CmdRecordClick(this);"

            ' The query already filters on RecordLockedBy <> 0, which also excludes NULL, so every
            ' listed row passes this test.
            If Not IsDBNull(dvData("RecordLockedBy")) AndAlso IsNumeric(dvData("RecordLockedBy")) AndAlso CInt(dvData("RecordLockedBy")) <> 0 Then
                img.Attributes("onmouseover") = "this.style.cursor='pointer'"
                ' For contact 1234 this renders CmdUnlockRecord('2', '1234'); the type code comes
                ' first, matching the query-string order Page_Load reads.
                img.Attributes("onclick") = "CmdUnlockRecord('" & CStr(dvData("ParentTypeID")) & "', '" & dvData("ParentID").ToString & "');"

                img.ImageUrl = "../../images/unlock1.png"
                img.ImageAlign = ImageAlign.AbsMiddle
                img.Visible = True
                ' The two name parts are appended separately. Both present give "Locked By: Ann
                ' Lee". With only a last name, AlternateText is "Lee" and ToolTip is " Lee".
                If Not IsDBNull(dvData("LockedFN")) Then
                    img.AlternateText = "Locked By: " & CStr(dvData("LockedFN")) & " "
                    img.ToolTip = "Locked By: " & CStr(dvData("LockedFN"))
                End If
                If Not IsDBNull(dvData("LockedLN")) Then
                    img.AlternateText = img.AlternateText & CStr(dvData("LockedLN"))
                    img.ToolTip = img.ToolTip & " " & CStr(dvData("LockedLN"))
                End If
            End If

            If Not IsDBNull(dvData("ParentTypeID")) Then
                ' Type codes other than 1 and 2 leave the type image with its markup defaults.
                Select Case CInt(dvData("ParentTypeID"))
                    Case 1 'Org
                        imgType.ImageUrl = "../../images/building.png"
                        imgType.AlternateText = CStr(oGlobalSettings.SysLabels("SysLabel100")) ' Organization
                        imgType.ToolTip = CStr(oGlobalSettings.SysLabels("SysLabel100"))
                        imgType.Visible = True
                    Case 2 ' Person
                        imgType.ImageUrl = "../../images/people3.png"
                        imgType.AlternateText = "Contact"
                        imgType.ToolTip = "Contact"
                        imgType.Visible = True
                End Select
            End If

        End If
    End Sub

End Class
