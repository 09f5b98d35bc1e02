' Lets a signed-in user clear edit locks on calls, problems and change requests, and lets
' administrators clear locks on CRM contacts and organizations. Each request runs the security
' check first, which also decides admin status. A first load can unlock one CRM record named in
' the query string. A postback unlocks ticket records using the record type and unlock scope
' chosen in the two lists. Every request then rebuilds both lists, shows locked CRM records to
' admins only, and data-binds the page.
Imports Microsoft.VisualBasic
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Diagnostics
Imports AlreRen.belroLor.Library

Public Class unlock_records
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shared by every query on the page; each method opens its own SqlDatabase with it.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim oSecurityCheck As New SecurityCheck
    Dim oSecurityProfile As New SecurityProfile
    ''' <summary>
    ''' Set only in Page_Load from the security check, so it is False in every method called before
    ''' that point.
    ''' </summary>
    Dim blnAdmin As Boolean = False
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
        Dim intRecordTypeID As Integer = 0
        Dim intRecordID As Integer = 0
        Dim blnAllow As Boolean = False
        ' Starts True and is handed to Unlock_Records as its blnAllow argument, which gates all
        ' ticket unlocking there.
        Dim blnCancel As Boolean = True
        Dim ParentID As Object
        Dim ParentTypeID As Object

        ' Both helpers need the connection string before RunCheck or any later check runs.
        oSecurityCheck.ConnectionString = strConnect
        oSecurityProfile.ConnectionString = strConnect
        If oSecurityCheck.RunCheck Then
            If oSecurityCheck.IsAdministrator Then
                blnAdmin = True
            End If

        Else
            ' Redirect ends the response here, so a failed check never reaches the unlocking code
            ' below.
            Response.Redirect("denied.aspx")
        End If

        If Not Page.IsPostBack() Then
            If blnAdmin Or blnCancel Then
                btnOK.Disabled = False
            Else
                btnOK.Disabled = True
            End If

            ' Only parenttypeid must be numeric; parentid just has to be non-empty, because it is
            ' bound as a string parameter later.
            If IsNumeric(Request.QueryString("parenttypeid")) Then
                If (Request.QueryString("parentid") <> "") Then
                    hdnParentID.Value = Request.QueryString("parentid")
                    hdnParentTypeID.Value = Request.QueryString("parenttypeid")
                End If
            End If

            ' The hidden fields carry the CRM target. They are filled above only from the query
            ' string on this first load.
            If hdnParentID.Value <> "" And IsNumeric(hdnParentTypeID.Value) = True Then
                blnCancel = True
                ParentID = hdnParentID.Value
                ParentTypeID = CInt(hdnParentTypeID.Value)
                ' UnlockCRMRecord repeats the permission test itself, so a non-owner who is not a
                ' type-1 user reaches this line but nothing is changed.
                UnlockCRMRecord(CStr(ParentID), CInt(ParentTypeID))
            End If
        Else
            If blnAdmin Or blnCancel Then
                ' Scope 4 unlocks every record of the type, so no record number is needed; -1
                ' fills the slot. The admin test for this scope is made inside Unlock_Records.
                If CInt(lstUnlockRecordType.Value) = 4 Then
                    intRecordID = -1
                    blnAllow = True
                ElseIf hdnUnlockAllCRM.Value = "-1" AndAlso blnAdmin Then
                    hdnUnlockAllCRM.Value = CStr(UnlockAllCRM())
                Else
                    ' A non-numeric record number leaves blnAllow False, and the postback changes
                    ' nothing.
                    If IsNumeric(txtRecordNumber.Value) Then
                        intRecordID = CInt(txtRecordNumber.Value)
                        blnAllow = True
                    End If
                End If
                intRecordTypeID = CInt(lstRecordType.Items(lstRecordType.SelectedIndex).Value)
                If blnAllow Then
                    Unlock_Records(intRecordTypeID, intRecordID, blnCancel)
                End If
            End If
        End If

        ' Runs on first loads and postbacks alike, after any unlocking, so the lists and the admin
        ' grid reflect the new lock state.
        Setup_RecordTypes()
        Setup_UnlockRecordTypes()
        If blnAdmin Then
            GetLockedCRMRecords()
        End If
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Builds at most one UPDATE and runs it. The table comes from intRecordTypeID: 1 calls, 4
    ''' problems, 8 change requests. The scope comes from the posted lstUnlockRecordType value, not
    ''' from a parameter: 1 one record, 2 the user's own, 3 records in the user's queues, 4 all
    ''' (admin only). Any other type or scope leaves strSQL empty, so nothing executes. Always
    ''' returns True, whether or not a row changed.
    ''' </summary>
    Public Function Unlock_Records(intRecordTypeID As Integer, intRecordID As Integer, blnAllow As Boolean) As Boolean
        Dim strSQL As String = ""
        Dim intUserID As Integer
        Dim lngReturnValue As Integer

        If blnAllow Then
            intUserID = oSecurityCheck.UserID
            Select Case intRecordTypeID

                Case 1
                    Dim Selectvalue As Integer = CInt(lstUnlockRecordType.Value)
                    If Selectvalue = 1 Then  'Single Locked Record
                        ' The single-record unlock goes ahead only when CheckCall returns -1. Any
                        ' other result leaves strSQL empty.
                        lngReturnValue = oSecurityCheck.CheckCall(intRecordID, intUserID)
                        If lngReturnValue = -1 Then ' Then security check passed
                            strSQL = "UPDATE tbl_Calls SET CallLocked = 0 " & _
                              "WHERE CallID = " & intRecordID.ToString
                        End If
                    ElseIf Selectvalue = 2 Then '  "All My Locked Records"
                        strSQL = "UPDATE tbl_Calls SET CallLocked = 0 " & _
                                "WHERE " & "(CallLocked <> 0) AND (CallLocked IS NOT NULL) AND " & _
                                "(UserID = " & intUserID.ToString & ")"
                    ElseIf Selectvalue = 3 Then ' unlock--- “All My Locked ” & CallsLabel & “Records”
                        ' Queue scope: the subquery gathers every queue the user is a member of in
                        ' tbl_QueueUsers, so locks on other users' calls in those queues are
                        ' cleared too.
                        strSQL = "UPDATE tbl_Calls SET CallLocked = 0 " & _
                                    "WHERE " & "(CallLocked <> 0) AND (CallLocked IS NOT NULL) AND " & _
                                    "(QueueID IN (SELECT QueueID FROM tbl_QueueUsers WHERE UserID = " & _
                                    intUserID.ToString & "))"
                    ElseIf Selectvalue = 4 AndAlso blnAdmin Then  ' “All Locked ” & CallsLabel & “Records”
                        strSQL = "UPDATE tbl_Calls SET CallLocked = 0 " & _
                                "WHERE " & _
                                "(CallLocked <> 0) AND (CallLocked IS NOT NULL)"
                    End If
                    Exit Select

                Case 4
                    Dim Selectvalue As Integer = CInt(lstUnlockRecordType.Value)
                    If Selectvalue = 1 Then  'Single Locked Record
                        ' Same rule as for calls: CheckProblem must return -1 before the single
                        ' problem is unlocked.
                        lngReturnValue = oSecurityCheck.CheckProblem(intRecordID, intUserID)
                        If lngReturnValue = -1 Then ' Then security check passed
                            strSQL = "UPDATE tbl_Problems SET ProblemLocked = 0 " & _
                              "WHERE ProblemID = " & intRecordID.ToString
                        End If
                    ElseIf Selectvalue = 2 Then '  "All My Locked Records"
                        strSQL = "UPDATE tbl_Problems SET ProblemLocked = 0 " & _
                                "WHERE " & "(ProblemLocked <> 0) AND (ProblemLocked IS NOT NULL) AND " & _
                                "(UserID = " & intUserID.ToString & ")"
                    ElseIf Selectvalue = 3 Then ' unlock--- “All My Locked ” & CallsLabel & “Records”
                        strSQL = "UPDATE tbl_Problems SET ProblemLocked = 0 " & _
                                    "WHERE " & "(ProblemLocked <> 0) AND (ProblemLocked IS NOT NULL) AND " & _
                                    "(QueueID IN (SELECT QueueID FROM tbl_QueueUsers WHERE UserID = " & _
                                    intUserID.ToString & "))"
                    ElseIf Selectvalue = 4 AndAlso blnAdmin Then  ' “All Locked ” & CallsLabel & “Records”
                        strSQL = "UPDATE tbl_Problems SET ProblemLocked = 0 " & _
                                "WHERE " & _
                                "(ProblemLocked <> 0) AND (ProblemLocked IS NOT NULL)"
                    End If
                    Exit Select

                Case 8
                    Dim Selectvalue As Integer = CInt(lstUnlockRecordType.Value)
                    If Selectvalue = 1 Then  'Single Locked Record
                        ' CheckChangeRequest must return -1, as with the other two record types.
                        lngReturnValue = oSecurityCheck.CheckChangeRequest(intRecordID, intUserID)
                        If lngReturnValue = -1 Then ' Then security check passed
                            strSQL = "UPDATE tbl_ChangeRequests SET ChangeRequestLocked = 0 " & _
                              "WHERE ChangeRequestID = " & intRecordID.ToString
                        End If
                    ElseIf Selectvalue = 2 Then '  "All My Locked Records"
                        strSQL = "UPDATE tbl_ChangeRequests SET ChangeRequestLocked = 0 " & _
                                "WHERE " & "(ChangeRequestLocked <> 0) AND (ChangeRequestLocked IS NOT NULL) AND " & _
                                "(UserID = " & intUserID.ToString & ")"
                    ElseIf Selectvalue = 3 Then ' unlock--- “All My Locked ” & CallsLabel & “Records”
                        strSQL = "UPDATE tbl_ChangeRequests SET ChangeRequestLocked = 0 " & _
                                    "WHERE " & "(ChangeRequestLocked <> 0) AND (ChangeRequestLocked IS NOT NULL) AND " & _
                                    "(QueueID IN (SELECT QueueID FROM tbl_QueueUsers WHERE UserID = " & _
                                    intUserID.ToString & "))"
                    ElseIf Selectvalue = 4 AndAlso blnAdmin Then  ' “All Locked ” & CallsLabel & “Records”
                        strSQL = "UPDATE tbl_ChangeRequests SET ChangeRequestLocked = 0 " & _
                                "WHERE " & _
                                "(ChangeRequestLocked <> 0) AND (ChangeRequestLocked IS NOT NULL)"
                    End If
                    Exit Select

            End Select

        End If

        If strSQL <> "" Then
            Dim oDatabase As Database = New SqlDatabase(strConnect)
            oDatabase.ExecuteNonQuery(CommandType.Text, strSQL)
        End If

        Return True
    End Function
    

    Public Sub Setup_RecordTypes()
        lstRecordType.Items.Clear()
        ' The item values 1, 4 and 8 are the record type IDs that Unlock_Records selects on; the
        ' shown text comes from configurable system labels.
        lstRecordType.Items.Add(New ListItem(CStr(oGlobalSettings.SysLabels("SysLabel21")), CStr(1)))
        lstRecordType.Items.Add(New ListItem(CStr(oGlobalSettings.SysLabels("SysLabel36")), CStr(4)))
        lstRecordType.Items.Add(New ListItem(CStr(oGlobalSettings.SysLabels("SysLabel44")), CStr(8)))
    End Sub

    Public Sub Setup_UnlockRecordTypes()
        ' Clearing first stops items from doubling on postbacks. The values 1 to 4 are the scopes
        ' Unlock_Records reads.
        lstUnlockRecordType.Items.Clear()
        lstUnlockRecordType.Items.Add(New ListItem("Single Locked Record", CStr(1)))
        lstUnlockRecordType.Items.Add(New ListItem("All My Locked Records", CStr(2)))
        lstUnlockRecordType.Items.Add(New ListItem("All My " & CStr(oGlobalSettings.SysLabels("SysLabel22")) & " Locked Records", CStr(3)))
        ' Scope 4 is offered only to administrators, matching the admin test inside
        ' Unlock_Records.
        If blnAdmin Then
            lstUnlockRecordType.Items.Add(New ListItem("All Locked Records", CStr(4)))
        End If
    End Sub

#Region " CRM Variables and Functions"

    ''' <summary>
    ''' Lists every locked contact (ParentTypeID 2) and organization (ParentTypeID 1) in one UNION
    ''' sorted by name. Contact names include the middle name only when it is neither NULL nor
    ''' empty. The locking user's first and last names come from tbl_Users subqueries.
    ''' </summary>
    Public Sub GetLockedCRMRecords()
        Dim strSQL As String
        Dim objDatabase As Database
        Dim objResults As DataSet

        strSQL = "SELECT 2 As ParentTypeID, ContactID As ParentID, (CASE WHEN MiddleName IS NULL OR MiddleName = '' " & _
                 "THEN FirstName + ' ' + LastName ELSE FirstName + ' ' + MiddleName + ' ' + LastName END) " & _
                 "As Name, RecordLockedBy, (SELECT FirstName FROM tbl_Users WHERE tbl_Users.UserID = RecordLockedBy) " & _
                 "As LockedFN, (SELECT LastName FROM tbl_Users WHERE tbl_Users.UserID = RecordLockedBy) As LockedLN " & _
                 "FROM tbl_VCRMContact WHERE RecordLockedBy <> 0 " & _
                 "UNION SELECT 1 As ParentTypeID, OrganizationID As ParentID, Name1 As Name, RecordLockedBy, " & _
                 "(SELECT FirstName FROM tbl_Users WHERE tbl_Users.UserID = RecordLockedBy) As LockedFN, " & _
                 "(SELECT LastName FROM tbl_Users WHERE tbl_Users.UserID = RecordLockedBy) As LockedLN " & _
                 "FROM tbl_VCRMOrganization WHERE RecordLockedBy <> 0 ORDER BY Name"

        objDatabase = New SqlDatabase(strConnect)
        objResults = New DataSet
        objResults = objDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        gvLockedRecords.DataSource = objResults.Tables(0).DefaultView
        gvLockedRecords.DataBind()

        ' With no locked rows the grid is hidden and lblSysMsg is shown in its place.
        If objResults.Tables(0).Rows.Count = 0 Then
            gvLockedRecords.Visible = False
            lblSysMsg.Visible = True
        Else
            gvLockedRecords.Visible = True
            lblSysMsg.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Clears every CRM lock in two separate statements, contacts first and then organizations.
    ''' Returns the sum of rows affected by both.
    ''' </summary>
    Public Function UnlockAllCRM() As Integer
        Dim strSQL As String
        Dim intReturnValue As Integer = 0
        Dim objDatabase As Database
        Dim intContacts As Integer
        Dim intFirms As Integer


        objDatabase = New SqlDatabase(strConnect)

        strSQL = "UPDATE tbl_VCRMContact SET RecordLockedBy = 0 WHERE RecordLockedBy <> 0"
        intReturnValue = objDatabase.ExecuteNonQuery(CommandType.Text, strSQL)
        intContacts = intReturnValue

        strSQL = "UPDATE tbl_VCRMOrganization SET RecordLockedBy = 0 WHERE RecordLockedBy <> 0"
        intReturnValue = objDatabase.ExecuteNonQuery(CommandType.Text, strSQL)
        intFirms = intReturnValue

        Return intContacts + intFirms
    End Function

    ''' <summary>
    ''' Unlocks one organization (type 1) or contact (type 2). It acts only when the current lock
    ''' owner matches the session user's ID or the session user has UserType 1. Always returns True.
    ''' </summary>
    Public Function UnlockCRMRecord(ParentID As String, ParentTypeID As Integer) As Boolean
        Dim strSQL As String
        Dim objDatabase As Database
        Dim objCommand As DbCommand

        ' VB's Or does not short-circuit, so CRMLock_Lookup runs even for a type-1 user. An
        ' unlocked record returns 0, which matches only a user ID of 0.
        If CRMLock_Lookup(ParentID, ParentTypeID) = CType(Session("HD_USER"), UserDetails).UserID Or CType(Session("HD_USER"), UserDetails).UserType = 1 Then

            If ParentTypeID = 1 Then
                strSQL = "Update tbl_VCRMOrganization SET RecordLockedBy = 0  " & _
                 "Where OrganizationID = @ParentID"
            ElseIf ParentTypeID = 2 Then
                strSQL = "Update tbl_VCRMContact SET RecordLockedBy = 0  " & _
                 "Where ContactID = @ParentID"
            End If
            objDatabase = New SqlDatabase(strConnect)
            objCommand = objDatabase.GetSqlStringCommand(strSQL)
            objDatabase.AddInParameter(objCommand, "@ParentID", DbType.String, ParentID)
            objDatabase.ExecuteNonQuery(objCommand)

        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns the RecordLockedBy user ID for the record. The result is 0 when no row matches, the
    ''' column is NULL, or the type is neither 1 nor 2.
    ''' </summary>
    Public Function CRMLock_Lookup(ParentID As String, ParentTypeID As Integer) As Integer
        Dim strSQL As String
        Dim objDatabase As Database
        Dim objCommand As DbCommand
        Dim dtrResults As SqlDataReader
        Dim intReturnValue As Integer = 0
        ' check lock:

        If ParentTypeID = 1 Then
            strSQL = "SELECT RecordLockedBy" & _
            " FROM tbl_VCRMOrganization WHERE OrganizationID = @ParentID"
        ElseIf ParentTypeID = 2 Then
            strSQL = "SELECT RecordLockedBy" & _
            " FROM tbl_VCRMContact WHERE ContactID = @ParentID"
        End If

        ' For an unknown type strSQL stays Nothing, which VB compares as equal to "", so no query
        ' runs and 0 is returned.
        If strSQL <> "" Then
            objDatabase = New SqlDatabase(strConnect)
            objCommand = objDatabase.GetSqlStringCommand(strSQL)
            objDatabase.AddInParameter(objCommand, "@ParentID", DbType.String, ParentID)
            dtrResults = objDatabase.ExecuteReader(objCommand)
            If dtrResults.Read Then
                If Not IsDBNull(dtrResults.Item("RecordLockedBy")) Then
                    intReturnValue = CInt(dtrResults.Item("RecordLockedBy"))
                End If
            End If
            ' The reader is closed as soon as the single value is read, so its connection is not
            ' held.
            dtrResults.Close()
            dtrResults = Nothing
        End If
        Return intReturnValue

    End Function

    ''' <summary>
    ''' Decorates each grid row as it binds. The row click calls CmdRecordClick. A locked row gets a
    ''' clickable unlock icon that passes its type and ID to CmdUnlockCRMRecord. A type icon tells
    ''' organizations from contacts.
    ''' </summary>
    Public Sub BoundCRMLockedRecords(objSender As Object, objArgs As GridViewRowEventArgs) Handles gvLockedRecords.RowDataBound
        Dim drwTemp As DataRowView
        Dim imgType As Image
        Dim imgLock As Image

        If objArgs.Row.RowType = DataControlRowType.DataRow Or objArgs.Row.RowType = DataControlRowType.Separator Then
            drwTemp = CType(objArgs.Row.DataItem, DataRowView)
            imgType = CType(objArgs.Row.FindControl("imgType"), Image)
            imgLock = CType(objArgs.Row.FindControl("imgLock"), Image)
            objArgs.Row.Attributes("onclick") = "CmdRecordClick(this);"

            If Not IsDBNull(drwTemp.Item("RecordLockedBy")) Then
                If IsNumeric(drwTemp.Item("RecordLockedBy")) Then
                    ' Zero means unlocked. Those rows keep the template's lock icon and get no
                    ' unlock handler.
                    If CInt(drwTemp.Item("RecordLockedBy")) <> 0 Then

                        imgLock.Attributes("onmouseover") = "this.style.cursor='pointer'"
                        imgLock.Attributes("onclick") = "CmdUnlockCRMRecord('" & CStr(drwTemp.Item("ParentTypeID")) & "', '" & drwTemp.Item("ParentID").ToString & "');"
                        imgLock.ImageUrl = "images/unlock.png"
                        imgLock.ImageAlign = ImageAlign.AbsMiddle
                        imgLock.Visible = True

                        ' AlternateText is built as "Locked By: First Last" and ToolTip the same
                        ' way. If the first name is NULL, each one holds only the last name part.
                        If Not IsDBNull(drwTemp.Item("LockedFN")) Then
                            imgLock.AlternateText = "Locked By: " & CStr(drwTemp.Item("LockedFN")) & " "
                            imgLock.ToolTip = "Locked By: " & CStr(drwTemp.Item("LockedFN"))
                        End If
                        If Not IsDBNull(drwTemp.Item("LockedLN")) Then
                            imgLock.AlternateText = imgLock.AlternateText & CStr(drwTemp.Item("LockedLN"))
                            imgLock.ToolTip = imgLock.ToolTip & " " & CStr(drwTemp.Item("LockedLN"))
                        End If
                    End If
                End If
            End If

            If Not IsDBNull(drwTemp.Item("ParentTypeID")) Then
                ' Type 1 shows the building icon with a configurable label. Type 2 shows the
                ' people icon labeled "Contact". Other values leave imgType as the template set
                ' it.
                Select Case CInt(drwTemp.Item("ParentTypeID"))
                    Case 1
                        imgType.ImageUrl = "images/building.png"
                        imgType.AlternateText = CStr(oGlobalSettings.SysLabels("SysLabel100"))
                        imgType.ToolTip = CStr(oGlobalSettings.SysLabels("SysLabel100"))
                        imgType.Visible = True
                    Case 2
                        imgType.ImageUrl = "images/people3.png"
                        imgType.AlternateText = "Contact"
                        imgType.ToolTip = "Contact"
                        imgType.Visible = True
                End Select
            End If
        End If

    End Sub

#End Region

End Class
