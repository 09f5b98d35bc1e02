' Creates or edits a note attached to a parent record, where parent type 1 is an organization and
' 2 is a contact. Page_Load runs the security check on every request. On first load it reads the
' parent and the optional note from the query string into hidden fields. On a save postback it
' reloads the parent from the stored note, rechecks permissions and the record lock, and saves
' unless the page is readonly. Hidden fields carry all state between requests, and either
' CheckSecurityProfile or CheckRecordLocked can set hdnReadonly to "1", which blocks SaveNewNote.
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Xml
Imports AlreRen.ixvadorMenuDN4
Imports AlreRen.belroLor.Library

Public Class ManageNote
    Inherits System.Web.UI.Page

    Public strPageTitle As String = "New Note"

    Private oGlobalSettings As New GlobalSettings

    ''' <summary>
    ''' Field initializers run in declaration order, so oGlobalSettings must stay declared above
    ''' this line or CRMDSN would be read from Nothing.
    ''' </summary>
    Private strConnect As String = oGlobalSettings.CRMDSN
    Private strSQL As String
    Private objSecurityCheck As New SecurityCheck
    Private objSecurityProfile As New CRMSecurityProfile
    Private objNotesDetails As New NotesDetails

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

        objSecurityCheck.ConnectionString = strConnect
        If Not objSecurityCheck.RunCheck Then
            objSecurityCheck = Nothing
            ' Response.Redirect with one argument ends the response, so a denied user never
            ' reaches the code below.
            Response.Redirect("crm_denied.aspx?errorid=1001")
        Else
            objSecurityProfile.ConnectionString = strConnect
            ' Session("HD_USER") must hold a UserDetails; the same cast is repeated wherever the
            ' current user's ID is needed.
            objSecurityProfile.UserID = DirectCast(Session("HD_USER"), UserDetails).UserID
        End If


        If Not Page.IsPostBack Then
            ' A non-numeric or missing ParentTypeID sends the user to the denied page, and so does
            ' an empty ParentID.
            If IsNumeric(Request.QueryString("ParentTypeID")) Then
                hdnParentTypeID.Value = Request.QueryString("ParentTypeID")
                If Request.QueryString("ParentID") <> "" Then
                    hdnParentID.Value = Request.QueryString("ParentID")
                Else
                    Response.Redirect("crm_denied.aspx")
                End If

                If Request.QueryString("NoteID") <> "" Then
                    hdnNoteID.Value = Request.QueryString("NoteID")
                    ' GetExistingNote overwrites hdnParentID and hdnParentTypeID with the stored
                    ' note's values, so the checks below use the note's real parent rather than
                    ' the query string's.
                    GetExistingNote()

                    ' Only existing notes get an edit title; a new note keeps "New Note".
                    If CInt(hdnParentTypeID.Value) = 1 Then
                        strPageTitle = "Edit Organization Note"
                    ElseIf CInt(hdnParentTypeID.Value) = 2 Then
                        strPageTitle = "Edit Contact Note"
                    End If

                End If
            Else
                Response.Redirect("crm_denied.aspx")
            End If

            ' CheckSecurityProfile may redirect away, and CheckRecordLocked only ever raises
            ' hdnReadonly to "1".
            CheckSecurityProfile()
            CheckRecordLocked()

        Else

            ' A numeric hdnSave marks a save postback; any other postback skips loading, checks
            ' and saving.
            If IsNumeric(hdnSave.Value) Then
                If hdnNoteID.Value <> "" Then
                    ' Only the parent fields come from storage, so the posted subject and body are
                    ' what gets saved.
                    LoadNoteParent()
                End If
                ' Resetting to "0" makes readonly depend only on this request's checks, not on the
                ' value posted back from the previous render.
                hdnReadonly.Value = "0"
                CheckSecurityProfile()
                CheckRecordLocked()

                If CInt(hdnReadonly.Value) <> 1 Then
                    SaveNewNote()
                End If


                ' After SaveNewNote the note has a key in hdnNoteID, so even a new note now shows
                ' an edit title.
                If CInt(hdnParentTypeID.Value) = 1 Then
                    strPageTitle = "Edit Organization Note"
                ElseIf CInt(hdnParentTypeID.Value) = 2 Then
                    strPageTitle = "Edit Contact Note"
                End If


            End If
        End If

        ' CInt needs hdnReadonly to hold an integer string on every path that reaches here.
        If CInt(hdnReadonly.Value) = 1 Then
            strPageTitle &= " - READONLY"
        End If
        objSecurityCheck = Nothing
        objSecurityProfile = Nothing
        BuildMenu()
        Page.DataBind()


    End Sub
    Sub BuildMenu()
        Dim objMenu As System.Web.UI.UserControl = CType(LoadControl("~/Controls/ixvadorMenu/IxvadorMenuControl.ascx"), System.Web.UI.UserControl) '--- important to cast the return value as a user control!
        Dim objXmlDoc As XmlDocument
        objMenu.ID = "VCRMM1"
        Dim strPhysicalPath As String = Request.PhysicalPath
        objXmlDoc = New XmlDocument
        ' The menu file sits in a "menus" folder beside the current page, e.g.
        ' C:\site\ManageNote.aspx gives C:\site\menus\general_Menu.xml.
        objXmlDoc.Load(Left(strPhysicalPath, InStrRev(strPhysicalPath, "\")) & "menus\" & "general_Menu.xml")
        Dim nodes As XmlNodeList = objXmlDoc.GetElementsByTagName("MenuItem")
        ' The cast to IxvadorMenuControl is needed to set xmlDoc, which takes the whole menu as an
        ' XML string.
        CType(objMenu, IxvadorMenuControl).xmlDoc = objXmlDoc.OuterXml
        objMenu.Visible = True
        plc1.Controls.Add(objMenu)
    End Sub

    ''' <summary>
    ''' Returns True when the parent organization or contact has CreatedBy equal to the current
    ''' user, and False when hdnParentID is empty or the parent type is neither 1 nor 2.
    ''' </summary>
    Function UserCreated() As Boolean
        'Build Query String
        Dim blnCreated As Boolean = False
        strSQL = ""
        If hdnParentID.Value <> "" Then
            If CInt(hdnParentTypeID.Value) = 1 Then
                strSQL = "Select CreatedBy From tbl_VCRMOrganization Where OrganizationID = @ParentID And CreatedBy = " & DirectCast(Session("HD_USER"), UserDetails).UserID
            ElseIf CInt(hdnParentTypeID.Value) = 2 Then
                strSQL = "Select CreatedBy From tbl_VCRMContact Where ContactID = @ParentID And CreatedBy = " & DirectCast(Session("HD_USER"), UserDetails).UserID
            End If

            If strSQL <> "" Then
                Dim cn As SqlDatabase = New SqlDatabase(strConnect)
                Dim cmd As System.Data.Common.DbCommand = cn.GetSqlStringCommand(strSQL)
                cn.AddInParameter(cmd, "@ParentID", DbType.String, hdnParentID.Value)
                Dim sdr As SqlClient.SqlDataReader

                sdr = CType(cn.ExecuteReader(cmd), SqlClient.SqlDataReader)

                If sdr.Read Then
                    blnCreated = True
                End If

                sdr.Close()
            End If

        End If

        Return blnCreated
    End Function

    Sub CheckSecurityProfile()
        ' New Guid throws a FormatException if hdnParentID is not in GUID format; the returned
        ' owner group list is kept in a hidden field for the checks below.
        hdnGroupOwnerIDList.Value = objSecurityProfile.GetCRMRecordSecurityProfiles(CInt(hdnParentTypeID.Value), New System.Guid(hdnParentID.Value))

        If hdnNoteID.Value <> "" Then
            'We're dealing with an existing note
            If Not objSecurityProfile.UserInSecurityGroup(hdnGroupOwnerIDList.Value) Then
                'We're dealing with a record that is in a team we aren't a part of.
                Response.Redirect("crm_denied.aspx")
                Exit Sub
            Else
                ' An existing note the user may see but not edit is shown readonly instead of
                ' being denied.
                If Not objSecurityProfile.CanEditNotes Then 'You can view it but not edit!
                    hdnReadonly.Value = "1"
                End If
            End If

        Else
            'We're dealing with a new note
            Dim strGroupOwnerID As String = ""
            ' An empty result means the user belongs to no security group at all.
            strGroupOwnerID = objSecurityProfile.UserHasSecurityGroup()

            If strGroupOwnerID = "" Then
                'User Not In Security Group
                Response.Redirect("crm_denied.aspx?errorid=1002")
                Exit Sub

            Else

                'User Is In Security Group, Lets Check Permissions
                ' A record with no owner groups belongs to the default profile, as on its own page.
                Dim strOwnerIDList As String = hdnGroupOwnerIDList.Value
                ' For example, an owner list of "" or "0" becomes the default profile ID, so the
                ' user must be in that default group.
                If strOwnerIDList = "" Or strOwnerIDList = "0" Then strOwnerIDList = CStr(oGlobalSettings.DefaultCRMSecurityProfileID)
                If Not objSecurityProfile.UserInSecurityGroup(strOwnerIDList) Then
                    'We're dealing with a record that is in a team we aren't a part of.
                    Response.Redirect("crm_denied.aspx?errorid=1002")
                    Exit Sub
                End If

                ' Adding a note needs CanEditRecords, while editing an existing one is governed by
                ' CanEditNotes above.
                If Not objSecurityProfile.CanEditRecords Then
                    Response.Redirect("crm_denied.aspx?errorid=1002")
                    Exit Sub
                End If

            End If
        End If
    End Sub

    Sub GetExistingNote()
        'Get Note Details
        objNotesDetails.ConnectionString = strConnect
        ' GetNoteDetails loads by this key, and the parent, subject and body are copied into the
        ' form.
        objNotesDetails.NoteID = New System.Guid(hdnNoteID.Value)
        objNotesDetails.GetNoteDetails()

        hdnParentID.Value = objNotesDetails.ParentID.ToString
        hdnParentTypeID.Value = CStr(objNotesDetails.ParentTypeID)
        txtSubject.Value = objNotesDetails.Subject
        txtMessage.Text = objNotesDetails.Body
    End Sub

    Private Sub LoadNoteParent()
        objNotesDetails.ConnectionString = strConnect
        objNotesDetails.NoteID = New System.Guid(hdnNoteID.Value)
        objNotesDetails.GetNoteDetails()

        hdnParentID.Value = objNotesDetails.ParentID.ToString
        hdnParentTypeID.Value = CStr(objNotesDetails.ParentTypeID)
    End Sub

    Sub SaveNewNote()
        'Set PK
        If hdnNoteID.Value <> "" Then
            ' A new note leaves NoteID as this request's NotesDetails instance holds it; only an
            ' edit supplies the existing key.
            objNotesDetails.NoteID = New Guid(hdnNoteID.Value)
        End If

        'Set Note Details
        objNotesDetails.ConnectionString = strConnect
        objNotesDetails.Body = txtMessage.Text
        objNotesDetails.CreatedBy = DirectCast(Session("HD_USER"), UserDetails).UserID

        objNotesDetails.IsDisabled = False

        objNotesDetails.LastUpdatedBy = DirectCast(Session("HD_USER"), UserDetails).UserID
        objNotesDetails.ParentID = New Guid(hdnParentID.Value)
        objNotesDetails.ParentTypeID = CInt(hdnParentTypeID.Value)
        objNotesDetails.Subject = txtSubject.Value

        'Save Record
        objNotesDetails.SetNoteDetails()

        'Set Hidden Field to Primary Key ID
        hdnNoteID.Value = objNotesDetails.NoteID.ToString
    End Sub

    Sub CheckRecordLocked()

        ' This local variable hides the strSQL field of the same name.
        Dim strSQL As String = String.Empty

        ' The parent type is compared as text here, so a value such as "01" matches neither branch
        ' and no lock check runs.
        If hdnParentTypeID.Value = "1" Then
            strSQL = "Select RecordLockedBy From tbl_VCRMOrganization  WHERE (RecordLockedBy IS NOT NULL AND RecordLockedBy <> 0) AND (OrganizationID = @ParentID)"

        End If

        If hdnParentTypeID.Value = "2" Then
            strSQL = "Select RecordLockedBy From tbl_VCRMContact  WHERE (RecordLockedBy IS NOT NULL AND RecordLockedBy <> 0) AND (ContactID = @ParentID)"
        End If

        If strSQL <> "" Then
            Dim db As New SqlDatabase(strConnect)
            Dim ds As New DataSet
            Dim cmd As System.Data.Common.DbCommand = db.GetSqlStringCommand(strSQL)
            db.AddInParameter(cmd, "@ParentID", DbType.String, hdnParentID.Value)
            ds = db.ExecuteDataSet(cmd)
            ' A row means the parent is locked by someone; e.g. locked by user 7, current user 12
            ' gives readonly "1", while current user 7 leaves the value unchanged.
            If ds.Tables(0).Rows.Count > 0 Then
                If CType(ds.Tables(0).Rows(0)("RecordLockedBy"), Integer) <> DirectCast(Session("HD_USER"), UserDetails).UserID Then
                    hdnReadonly.Value = "1"
                End If
            End If
            ds.Dispose()
        End If
    End Sub

End Class
