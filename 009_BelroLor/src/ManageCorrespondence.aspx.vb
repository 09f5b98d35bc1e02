' Drives a CRM correspondence form: it shows a blank form, an existing record read-only, a reply
' or forward built from a stored record, or a correspondence template, and on postback saves
' either the template or one new correspondence record per recipient. Page_Load picks the path
' from the query string on first load and from hidden fields on postback. Hidden fields carry
' state between requests: hdnUpdateGuid keys attachments staged for this form, hdnTemplateID marks
' template mode, and hdnReadonly blocks saving. Staged attachment rows carry a negative SeqNum
' that ABS turns positive when committed. The fields intResponseType, intCategoryID, intHours and
' intMinutes must be set before the Setup_ methods run, because those methods use them to
' preselect list items.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Xml
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Partial Class ManageCorrespondence
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Field initializers run in declaration order, so this object must be created before the next
    ''' two lines read Region and CRMDSN from it.
    ''' </summary>
    Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Dim intRegion As Integer = oGlobalSettings.Region
    ''' <summary>
    ''' Connection string handed to every SqlDatabase and data object this page creates.
    ''' </summary>
    Dim strConnect As String = oGlobalSettings.CRMDSN
    ''' <summary>
    ''' Shared by many methods and overwritten by each query. SaveCorrespondenceToDistributionGroup,
    ''' CopyAttachments and DeleteTempAttachments declare a local of the same name that hides it.
    ''' </summary>
    Dim strSQL As String
    ''' <summary>
    ''' Set only on first load, from the rtype query string. In GetCorrespondence, 1, 2 and 3 pick
    ''' the reply, reply-to-all and forward branches. It stays 0 on every postback, which Page_Load
    ''' uses when choosing the title.
    ''' </summary>
    Dim intReplyType As Integer = 0
    ''' <summary>
    ''' CorrespondenceTypeID that Setup_CorrespondenceType preselects. It is filled from a template,
    ''' a loaded record's action, or the type just saved.
    ''' </summary>
    Dim intResponseType As Integer = 0
    ''' <summary>
    ''' CategoryID that Setup_CorrespondenceCategory preselects.
    ''' </summary>
    Dim intCategoryID As Integer = 0
    ''' <summary>
    ''' Hours value that Setup_LogTime preselects, taken from a stored duration in minutes by
    ''' SplitDuration.
    ''' </summary>
    Dim intHours As Integer = 0
    Dim intMinutes As Integer = 0
    Dim intSeconds As Integer = 0
    ''' <summary>
    ''' Created in Page_Load and released near its end. Anything that formats or parses
    ''' txtPerformedOn must run between those two points.
    ''' </summary>
    Dim objDateFormatTools As DateFormatTools
    Dim objSecurityProfile As New CRMSecurityProfile
    Dim objSecurityCheck As New SecurityCheck
    Public strPageTitle As String = ""
    ''' <summary>
    ''' Chooses between the view-rights and edit-rights checks in CheckSecurityProfile, so it must
    ''' be set before that call.
    ''' </summary>
    Dim blnIsNew As Boolean = False

    ''' <summary>
    ''' Order matters here: security, then loading or saving, then attachments, then lists built
    ''' from the loaded values, then the title, menu and DataBind.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        'Run security check
        objSecurityCheck.ConnectionString = strConnect
        ' Response.Redirect ends the response by default, so a failed check stops processing here
        ' with error 1001.
        If objSecurityCheck.RunCheck() = False Then
            objSecurityCheck = Nothing
            Response.Redirect("crm_denied.aspx?errorid=1001")
        Else
            'Set up security profile
            objSecurityProfile.ConnectionString = strConnect
            ' The profile works on behalf of the user the check identified. CheckSecurityProfile
            ' depends on this assignment.
            objSecurityProfile.UserID = objSecurityCheck.UserID


        End If
        ' Created before the first-load branch because both the default performed-on date and the
        ' save path's date parsing need it.
        objDateFormatTools = New DateFormatTools(strConnect)

        'Determine if form is new or not
        If Me.Page.IsPostBack = False Then

            ' DeleteAll mode ignores the UpdateGUID argument, so the empty string has no effect
            ' here.
            DeleteTempAttachments("", True)

            'Create new GUID
            hdnUpdateGuid.Value = System.Guid.NewGuid.ToString

            'Determine correspondence type
            If IsNumeric(Request.QueryString("TemplateID")) = True Then
                ' A numeric TemplateID switches to template mode. -99 means a new template, so no
                ' details are loaded for it.
                trTemplateName.Visible = True
                hdnTemplateID.Value = Request.QueryString("TemplateID")
                ' Only a real template ID is looked up. For -99 the form stays empty and the title
                ' is set further down.
                If CInt(hdnTemplateID.Value) <> -99 Then
                    GetTemplateDetails()
                End If
            Else

                ' Correspondence mode: OrganizationID and ContactID from the query string act as
                ' defaults for GetPrimaryContact and for reply targets.
                trTemplateName.Visible = False

                'Retrieve company ID
                If Request.QueryString("OrganizationID") <> "" Then
                    ' Kept in a hidden field so the value survives to GetPrimaryContact and
                    ' GetCorrespondence.
                    hdnOrganizationID.Value = Request.QueryString("OrganizationID")
                End If

                'Retrieve contact ID
                If Request.QueryString("ContactID") <> "" Then
                    ' When both IDs are present, GetPrimaryContact uses this contact ID ahead of
                    ' the organization.
                    hdnContactID.Value = Request.QueryString("ContactID")
                End If

                'Determine if reply or forward correspondence
                If Request.QueryString("PCorrespondenceID") <> "" Then
                    ' A non-numeric rtype leaves intReplyType at 0. The record is then loaded as a
                    ' plain copy that is neither readonly nor a reply, and the title logic below
                    ' renames it.
                    If IsNumeric(Request.QueryString("rtype")) = True Then intReplyType = CInt(Request.QueryString("rtype"))

                    'Get correspondence
                    GetCorrespondence(Request.QueryString("PCorrespondenceID"))
                ElseIf Request.QueryString("CorrespondenceID") <> "" Then

                    'Get correspondence
                    hdnCorrespondenceID.Value = Request.QueryString("CorrespondenceID")
                    ' A False result means no record was found. The form falls back to a new
                    ' correspondence addressed to the primary contact.
                    If GetCorrespondence(hdnCorrespondenceID.Value) = False Then
                        'Correspondence not found, display new form
                        blnIsNew = True
                        strPageTitle = "New Untitled Correspondence"
                        ' Can also overwrite hdnContactID with the organization's primary contact
                        ' (see GetPrimaryContact).
                        hdnTo.Value = GetPrimaryContact()
                    Else
                        'Existing correspondence opens in readonly mode
                        hdnReadonly.Value = "1"
                    End If
                Else

                    'Display new, blank correspondence
                    blnIsNew = True
                    ' Blank form: performed-on defaults to now, To defaults to the primary
                    ' contact, and the empty owner list makes CheckSecurityProfile use the user's
                    ' own group.
                    strPageTitle = "New Untitled Correspondence"

                    'Set default performedon date
                    txtPerformedOn.Value = objDateFormatTools.DisplayFormat(Now, True)

                    'Set default To contact
                    hdnTo.Value = GetPrimaryContact()

                    'Set default security profile
                    hdnGroupOwnerIDList.Value = ""
                End If

                'Check security permission
                CheckSecurityProfile()
            End If

        Else
            ' On postback, template mode is recognised only by a numeric hdnTemplateID, which
            ' first load set from the query string or SaveTemplateDetails set after a save.
            If IsNumeric(hdnTemplateID.Value) = True Then
                blnIsNew = True
                ' With blnIsNew True, edit rights are required before the template is written.
                CheckSecurityProfile()
                SaveTemplateDetails()
            Else
                'Save correspondence
                If CInt(hdnReadonly.Value) <> 1 Then
                    ' A record opened read-only (hdnReadonly "1") is never saved on postback.
                    ' Every other correspondence postback creates new records and doesn't update
                    ' an existing one.
                    blnIsNew = True
                    CheckSecurityProfile()
                    SaveCorrespondence()
                End If
            End If
        End If

        'Display attachments
        DisplayAttachments()

        'Set up form
        Setup_CorrespondenceType()
        ' Runs after loading or saving, so intCategoryID already holds the value to preselect.
        Setup_CorrespondenceCategory()
        ' Uses intHours and intMinutes as set by a forward or by the last saved record.
        Setup_LogTime()

        'Set up page title
        If CInt(hdnReadonly.Value) = 1 Then
            ' Read-only titles keep the subject-based title from GetCorrespondence and add a
            ' suffix.
            strPageTitle += " - READONLY Correspondence"
        ElseIf IsNumeric(hdnTemplateID.Value) = True Then
            ' -99 is the new-template marker used throughout this page.
            If CInt(hdnTemplateID.Value) = -99 Then
                blnIsNew = True
                strPageTitle = "Add New Correspondence Template"
            ElseIf CInt(hdnTemplateID.Value) > 0 Then
                ' For a loaded template, strPageTitle holds the template name. After a save it is
                ' empty, giving just "Edit - ".
                strPageTitle = "Edit - " & strPageTitle
            End If
        ElseIf intReplyType = 0 Then
            blnIsNew = True
            strPageTitle = "New Untitled Correspondence"
        End If

        'Clean up
        objSecurityProfile = Nothing
        ' Released before BuildMenu and DataBind, neither of which uses these objects.
        objSecurityCheck = Nothing
        objDateFormatTools = Nothing

        ' The menu is loaded dynamically, so it has to be added again on every request, postbacks
        ' included.
        BuildMenu()

        ' Binds the whole page, which makes data-binding expressions see the final strPageTitle.
        Me.Page.DataBind()

    End Sub

    ''' <summary>
    ''' Loads the correspondence menu definition from the menus folder next to this page and hands
    ''' its XML to a versaMenu control placed in plc1.
    ''' </summary>
    Sub BuildMenu()

        'Setup VersaMenuControl
        Dim ctrlVersaMenu As AlreRen.versaMenuDN2.versaMenuControl = Me.LoadControl("~/Controls/versaMenu/VersaMenuControl.ascx")
        ' A fixed ID keeps the control's identity the same across postbacks.
        ctrlVersaMenu.ID = "VCRMGM1"

        'Create & Populate the XMLDocument
        Dim strPath As String = Request.PhysicalPath
        Dim xmlDoc As New XmlDocument()
        ' Left up to the last backslash keeps that backslash. For example,
        ' "C:\site\ManageCorrespondence.aspx" becomes "C:\site\", and
        ' "menus\Correspondence_Menu.xml" is appended to it.
        xmlDoc.Load(Left(strPath, InStrRev(strPath, "\")) & "menus\Correspondence_Menu.xml")
        Dim ndcXMLMenuList As XmlNodeList = xmlDoc.GetElementsByTagName("MenuItem")

        'add the menu
        ctrlVersaMenu.xmlDoc = xmlDoc.OuterXml
        ' The control receives the XML text, not the XmlDocument.
        ctrlVersaMenu.Visible = True
        plc1.Controls.Add(ctrlVersaMenu)

    End Sub

    ''' <summary>
    ''' With an owner group list, the user must belong to it and then needs view rights for existing
    ''' records or edit rights for new ones. Without a list, the user's own group is used and edit
    ''' rights are always required. Every failure redirects with errorid 1002. This runs on the first
    ''' load of a correspondence page and before each postback save; template first loads don't reach it.
    ''' </summary>
    Sub CheckSecurityProfile()

        'Check security profile
        If hdnGroupOwnerIDList.Value <> "" Then

            'Add record to correct group
            If objSecurityProfile.UserInSecurityGroup(hdnGroupOwnerIDList.Value) = False Then
                Response.Redirect("crm_denied.aspx?errorid=1002")
                Exit Sub
            Else

                'Confirm permission to view correspondence
                If objSecurityProfile.CanViewCorrespondence = False And blnIsNew = False Then
                    Response.Redirect("crm_denied.aspx?errorid=1002")
                    Exit Sub
                End If

                'Confirm permission to add correspondence
                If objSecurityProfile.CanEditRecords = False And blnIsNew = True Then
                    Response.Redirect("crm_denied.aspx?errorid=1002")
                    Exit Sub
                End If

            End If
        Else

            Dim strGroupID As String = ""

            'Check to see if user is attached to a security group
            strGroupID = objSecurityProfile.UserHasSecurityGroup()

            'Check to see if user is attached to a security group
            If strGroupID = "" Then
                Response.Redirect("crm_denied.aspx?errorid=1002")
                Exit Sub
            End If

            If objSecurityProfile.UserInSecurityGroup(strGroupID) = False Then
                Response.Redirect("crm_denied.aspx?errorid=1002")
                Exit Sub
            Else

                'Confirm permission to add correspondence
                If objSecurityProfile.CanEditRecords = False Then
                    Response.Redirect("crm_denied.aspx?errorid=1002")
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Copies a stored template into the form controls and preselection fields, then takes over the
    ''' template's attachment UpdateGUID, so earlier attachments stay listed and new uploads are
    ''' staged under the same key.
    ''' </summary>
    Sub GetTemplateDetails()

        'Define template object
        Dim objTemplate As New CorrespondenceTemplateDetails
        objTemplate.ConnectionString = strConnect
        objTemplate.TemplateID = CInt(hdnTemplateID.Value)

        'Get template details
        If objTemplate.GetTemplateDetails = True Then
            ' This name becomes the "Edit - " title in Page_Load.
            strPageTitle = objTemplate.TemplateName
            intCategoryID = objTemplate.CorrespondenceCategoryID
            intResponseType = objTemplate.CorrespondenceTypeID
            hdnTo.Value = objTemplate.MailTo
            hdnCc.Value = objTemplate.MailCc
            hdnBcc.Value = objTemplate.MailBcc
            txtTemplateName.Value = objTemplate.TemplateName
            txtSubject.Value = objTemplate.Subject
            txtHTMLDocument.Value = objTemplate.Message

            'Get CorrespondenceGUID
            strSQL = "SELECT DISTINCT UpdateGUID " _
             & "FROM tbl_VCRMTemplateAttachments " _
             & "WHERE TemplateID = " & hdnTemplateID.Value
            Dim cmd As SqlDataReader
            cmd = New Sql.SqlDatabase(strConnect).ExecuteReader(CommandType.Text, strSQL)
            ' Only the first row is used when DISTINCT returns several GUIDs. With no attachment
            ' rows, the fresh GUID from Page_Load is kept.
            If cmd.Read Then
                If IsDBNull(cmd("UpdateGUID")) = False Then
                    hdnUpdateGuid.Value = cmd("UpdateGUID")
                End If
            End If
            cmd.Close()
            cmd = Nothing

        End If

        objTemplate = Nothing

    End Sub

    ''' <summary>
    ''' Creates or updates a template from the form, then commits this form's staged template
    ''' attachments to the resulting ID and removes what is still staged.
    ''' </summary>
    Sub SaveTemplateDetails()

        'Determine how to save
        Dim intTemplateID As Integer = 0
        ' Always numeric when called from Page_Load's template branch.
        If IsNumeric(hdnTemplateID.Value) = True Then intTemplateID = CInt(hdnTemplateID.Value)

        'Save template details
        Dim objTemplate As New CorrespondenceTemplateDetails
        objTemplate.ConnectionString = strConnect
        ' 0 and -99 both mean "create". Any other ID is loaded first, so properties this method
        ' doesn't assign keep their stored values.
        If intTemplateID <> -99 And intTemplateID <> 0 Then
            objTemplate.TemplateID = intTemplateID
            objTemplate.GetTemplateDetails()
        End If
        objTemplate.TemplateName = txtTemplateName.Value
        ' The "{Select Below}" placeholder has value "0", so an unchosen list saves 0.
        objTemplate.CorrespondenceCategoryID = CInt(selCategory.Value)
        objTemplate.CorrespondenceTypeID = CInt(selType.Value)
        objTemplate.Subject = txtSubject.Value
        objTemplate.Message = txtHTMLDocument.Value
        objTemplate.MailTo = hdnTo.Value
        objTemplate.MailCc = hdnCc.Value
        objTemplate.MailBcc = hdnBcc.Value
        ' CType of a missing session entry gives Nothing, so reading UserID then throws. Both this
        ' and the next line need a UserDetails in Session("HD_USER").
        objTemplate.CreatedBy = CType(Session("HD_USER"), UserDetails).UserID
        objTemplate.LastUpdatedBy = CType(Session("HD_USER"), UserDetails).UserID
        objTemplate.SetTemplateDetails()
        ' Writing the saved ID back keeps later postbacks on this template and yields the "Edit -
        ' " title.
        hdnTemplateID.Value = objTemplate.TemplateID
        objTemplate = Nothing

        'Insert attachments
        CommitTempAttachments("", CInt(hdnTemplateID.Value))

        'Delete temp attachments
        DeleteTempAttachments(hdnUpdateGuid.Value)

    End Sub

    ''' <summary>
    ''' Returns the first email address of address number 1 for the page's contact or, failing that,
    ''' for the organization's primary contact. It also sets hdnContactID to the contact found. The
    ''' result is an empty string when neither ID is set or no row matches.
    ''' </summary>
    Function GetPrimaryContact() As String

        Dim strEmail As String = ""
        Dim strParentID As String = ""

        'Set up SQL
        If hdnContactID.Value <> "" Then
            strParentID = hdnContactID.Value
            ' The contact branch wins when both hidden IDs are present.
            strSQL = "SELECT tbl_VCRMAddresses.EmailAddress1, tbl_VCRMContact.ContactID As PrimaryContactID " _
              & "FROM tbl_VCRMContact " _
              & "INNER JOIN tbl_VCRMAddresses " _
              & "ON tbl_VCRMAddresses.ParentID = tbl_VCRMContact.ContactID " _
              & "WHERE tbl_VCRMContact.ContactID = @ParentID AND tbl_VCRMAddresses.AddressNumber = 1"

        ElseIf hdnOrganizationID.Value <> "" Then

            strParentID = hdnOrganizationID.Value
            ' For an organization, the address is joined on its PrimaryContactID, so the email
            ' returned belongs to that contact.
            strSQL = "SELECT tbl_VCRMAddresses.EmailAddress1, tbl_VCRMOrganization.PrimaryContactID As PrimaryContactID " _
              & "FROM tbl_VCRMOrganization " _
              & "INNER JOIN tbl_VCRMAddresses " _
              & "ON tbl_VCRMAddresses.ParentID = tbl_VCRMOrganization.PrimaryContactID " _
              & "WHERE tbl_VCRMOrganization.OrganizationID = @ParentID AND tbl_VCRMAddresses.AddressNumber = 1"
        Else
            strSQL = ""
        End If

        'Check SQL
        If strSQL <> "" Then

            'Set up command
            Dim DB As New Sql.SqlDatabase(strConnect)
            Dim dbCmd As DbCommand = DB.GetSqlStringCommand(strSQL)
            ' The ID is passed as a string, and SQL Server converts it when comparing with a
            ' uniqueidentifier column.
            DB.AddInParameter(dbCmd, "@ParentID", DbType.String, strParentID)
            Dim cmd As SqlDataReader
            cmd = DB.ExecuteReader(dbCmd)

            'Read record
            If cmd.Read Then
                If IsDBNull(cmd("EmailAddress1")) = False Then strEmail = cmd("EmailAddress1")
                ' The cast to Guid requires this column to be a uniqueidentifier. Overwriting
                ' hdnContactID makes later steps treat the primary contact as the page's contact.
                If IsDBNull(cmd("PrimaryContactID")) = False Then hdnContactID.Value = CType(cmd("PrimaryContactID"), Guid).ToString
            End If

            'Clean up
            cmd.Close()
            cmd = Nothing

        End If

        Return strEmail

    End Function

    ''' <summary>
    ''' Looks up the contact-organization link whose address has this email, and returns a
    ''' two-element array: index 0 is the OrganizationID and index 1 is the ContactID.
    ''' </summary>
    Function GetContactOrganizationIDByEmail(ByVal EmailAddress As String) As String()

        ' strID(1) declares indices 0 and 1. Both stay Nothing when no row matches.
        Dim strID(1) As String

        'Populate SQL
        strSQL = "SELECT tbl_VCRMAddresses.EmailAddress1, tbl_VCRMContactOrganization.ContactID, tbl_VCRMContactOrganization.OrganizationID " _
       & "FROM tbl_VCRMContactOrganization " _
       & "INNER JOIN tbl_VCRMAddresses " _
       & "ON tbl_VCRMAddresses.AddressID = tbl_VCRMContactOrganization.AddressID " _
       & "WHERE tbl_VCRMAddresses.EmailAddress1 = @EmailAddress"

        'Set up command
        Dim DB As New Sql.SqlDatabase(strConnect)
        Dim dbCmd As DbCommand = DB.GetSqlStringCommand(strSQL)
        DB.AddInParameter(dbCmd, "@EmailAddress", DbType.String, If(EmailAddress, ""))
        Dim cmd As SqlDataReader
        cmd = DB.ExecuteReader(dbCmd)

        'Read record
        If cmd.Read Then
            ' Only the first matching row is read. Duplicate emails aren't reported here, unlike
            ' in GetContactOrgIDByEmailAddress.
            strID(0) = CType(cmd("OrganizationID"), Guid).ToString
            strID(1) = CType(cmd("ContactID"), Guid).ToString
        End If

        'Clean up
        cmd.Close()
        cmd = Nothing

        Return strID

    End Function

    ''' <summary>
    ''' Loads a stored correspondence by its GUID string into hidden fields and preselection fields,
    ''' and rebuilds the form for a reply, a reply to all or a forward. It also stages the record's
    ''' attachments under this form's UpdateGUID and fills the owner-group list. It returns False
    ''' only when the record isn't found.
    ''' </summary>
    Function GetCorrespondence(ByVal CorrespondenceID As String) As Boolean

        Dim blnReturn As Boolean = False

        'Retrieve correspondence
        Dim oCorrespondence As New CorrespondenceDetails
        oCorrespondence.ConnectionString = strConnect
        ' New Guid throws on a malformed ID string, so a bad query-string value fails here and not
        ' with a False result.
        oCorrespondence.CorrespondenceID = New Guid(CorrespondenceID)
        If oCorrespondence.GetCorrespondenceDetails = True Then
            blnReturn = True

            'Retrieve contactid
            If oCorrespondence.ContactID.Equals(System.Guid.Empty) = False Then hdnContactID.Value = oCorrespondence.ContactID.ToString

            'Retrieve organizationid
            If oCorrespondence.OrganizationID.Equals(System.Guid.Empty) = False Then hdnOrganizationID.Value = oCorrespondence.OrganizationID.ToString

            'Set response type
            Select Case oCorrespondence.CorrespondenceActionID
                ' Maps the stored action back to a selectable type. Actions 1 and 2 both become
                ' type 4. An action outside 1 to 7 leaves intResponseType unchanged.
                Case 1 : intResponseType = 4
                Case 2 : intResponseType = 4
                Case 3 : intResponseType = 3
                Case 4 : intResponseType = 5
                Case 5 : intResponseType = 2
                Case 6 : intResponseType = 6
                Case 7 : intResponseType = 7
            End Select
            'Determine if correspondence is a reply or forward
            If intReplyType = 1 Then
                intResponseType = 4

                'Set default contact
                If hdnContactID.Value <> "" Then oCorrespondence.ContactID = New Guid(hdnContactID.Value)
                If hdnOrganizationID.Value <> "" Then oCorrespondence.OrganizationID = New Guid(hdnOrganizationID.Value)
                intCategoryID = oCorrespondence.CorrespondenceCategoryID

                'Set performedon date
                txtPerformedOn.Value = objDateFormatTools.DisplayFormat(Now, True)

                'Set subject
                If Trim(oCorrespondence.Subject).StartsWith("re:", StringComparison.OrdinalIgnoreCase) Then
                    txtSubject.Value = Trim(oCorrespondence.Subject)
                Else
                    txtSubject.Value = "RE: " & Trim(oCorrespondence.Subject)
                End If

                'Set message
                txtHTMLDocument.Value = Trim(oCorrespondence.Message)

                'Set To address
                hdnTo.Value = Replace(oCorrespondence.MailFrom, CType(Session("HD_USER"), UserDetails).Email, "")

                'Set Cc address
                hdnCc.Value = Replace(oCorrespondence.MailCc, CType(Session("HD_USER"), UserDetails).Email, "")

                'Add signature
                txtHTMLDocument.Value = CType(Session("HD_USER"), UserDetails).Signature & "<br /><hr />" & txtHTMLDocument.Value

                strPageTitle = txtSubject.Value & " - Correspondence"

            ElseIf intReplyType = 2 Then
                intResponseType = 4

                'Set default contact
                If hdnContactID.Value <> "" Then oCorrespondence.ContactID = New Guid(hdnContactID.Value)
                If hdnOrganizationID.Value <> "" Then oCorrespondence.OrganizationID = New Guid(hdnOrganizationID.Value)
                intCategoryID = oCorrespondence.CorrespondenceCategoryID

                'Set performedon date
                txtPerformedOn.Value = objDateFormatTools.DisplayFormat(Now, True)

                'Set subject
                If Trim(oCorrespondence.Subject).StartsWith("re:", StringComparison.OrdinalIgnoreCase) Then
                    txtSubject.Value = Trim(oCorrespondence.Subject)
                Else
                    txtSubject.Value = "RE: " & Trim(oCorrespondence.Subject)
                End If

                'Set message
                txtHTMLDocument.Value = Trim(oCorrespondence.Message)

                'Set To address
                hdnTo.Value = Replace(oCorrespondence.MailTo, CType(Session("HD_USER"), UserDetails).Email, "")

                'Set Cc address
                hdnCc.Value = Replace(oCorrespondence.MailCc, CType(Session("HD_USER"), UserDetails).Email, "")

                'Add to field
                If oCorrespondence.MailFrom <> "" Then hdnTo.Value = oCorrespondence.MailFrom & "; " & hdnTo.Value

                'Add signature
                txtHTMLDocument.Value = CType(Session("HD_USER"), UserDetails).Signature & "<br /><hr />" & txtHTMLDocument.Value

                strPageTitle = txtSubject.Value & " - Correspondence"

            ElseIf intReplyType = 3 Then
                intResponseType = 4

                'Set default contact
                If hdnContactID.Value <> "" Then oCorrespondence.ContactID = New Guid(hdnContactID.Value)
                If hdnOrganizationID.Value <> "" Then oCorrespondence.OrganizationID = New Guid(hdnOrganizationID.Value)
                intCategoryID = oCorrespondence.CorrespondenceCategoryID

                'Set duration
                intHours = SplitDuration(oCorrespondence.Duration, 1)
                intMinutes = SplitDuration(oCorrespondence.Duration, 2)

                'Set performedon date
                txtPerformedOn.Value = oCorrespondence.PerformedOn

                'Set subject
                If Trim(oCorrespondence.Subject).StartsWith("fw:", StringComparison.OrdinalIgnoreCase) Then
                    txtSubject.Value = Trim(oCorrespondence.Subject)
                Else
                    txtSubject.Value = "FW: " & Trim(oCorrespondence.Subject)
                End If

                'Set message
                txtHTMLDocument.Value = Trim(oCorrespondence.Message)

                'Add signature
                txtHTMLDocument.Value = CType(Session("HD_USER"), UserDetails).Signature & "<br /><hr />" & txtHTMLDocument.Value

                strPageTitle = txtSubject.Value & " - Correspondence"
            Else
                ' Plain view (intReplyType 0): the stored subject becomes the title. Page_Load
                ' adds the read-only suffix or replaces the title.
                strPageTitle = oCorrespondence.Subject & " - Correspondence"
            End If

            'Copy attachments to temp area
            If oCorrespondence.UpdateGUID <> "" Then
                CopyAttachments(CorrespondenceID, oCorrespondence.UpdateGUID.ToString, True)
            End If

            'Set default group owner
            If oCorrespondence.ContactID.Equals(System.Guid.Empty) = False Then
                ' The contact's owner groups take precedence over the organization's. The list
                ' feeds the first branch of CheckSecurityProfile.
                hdnGroupOwnerIDList.Value = objSecurityProfile.GetCRMRecordSecurityProfiles(2, oCorrespondence.ContactID)
            ElseIf oCorrespondence.OrganizationID.Equals(System.Guid.Empty) = False Then
                hdnGroupOwnerIDList.Value = objSecurityProfile.GetCRMRecordSecurityProfiles(1, oCorrespondence.OrganizationID)
            End If
        End If

        'Clean up
        oCorrespondence = Nothing

        Return blnReturn

    End Function

    ''' <summary>
    ''' Splits the To field on ";" and saves one new correspondence record per entry, copying Cc,
    ''' Bcc, subject, message and attachments onto each. Bracketed entries expand to many recipients
    ''' through SaveCorrespondenceToDistributionGroup. Plain addresses are saved only when they
    ''' match exactly one contact. Staged attachments are cleared once all entries are done.
    ''' </summary>
    Sub SaveCorrespondence()

        Dim arrTo() As String = Split(hdnTo.Value, ";")
        Dim i As Integer = 0
        ' Holds the numeric distribution group ID taken from a bracketed entry.
        Dim intContactID As Integer = -1

        Dim strDistGroupID As String = ""

        Dim intStart As Integer = -1
        Dim intEnd As Integer = -1

        ' This local hides the field of the same name. The field is updated explicitly through Me
        ' after each save.
        Dim intResponseType As Integer = CInt(selType.Value)

        'Save to records in To area
        For i = 0 To UBound(arrTo)

            'Reset organizationid & contactid
            hdnContactID.Value = ""
            hdnOrganizationID.Value = ""

            Dim strEmailAddress As String = String.Empty
            strEmailAddress = Trim(arrTo(i))

            'Check to see if correspondence to be sent to distribution group
            intStart = InStr(strEmailAddress, "[", CompareMethod.Text)

            ' A bracketed entry names a distribution target. For "Sales [12]", "[" is at 7, so
            ' intStart is 8; "]" is at 10, giving a Mid length of 2 and the text "12". A number
            ' selects distribution group members; any other text is taken as an OrganizationID.
            ' An entry without a closing "]" after the "[" is handled as a plain address.
            If intStart > 0 AndAlso InStr(intStart, strEmailAddress, "]", CompareMethod.Text) > 0 Then
                intStart += 1
                intEnd = InStr(intStart, strEmailAddress, "]", CompareMethod.Text)
                strDistGroupID = Mid(strEmailAddress, intStart, (intEnd - intStart))

                'If strDistGroupID is a number, send to distribution group
                'Else send to contact/company
                If IsNumeric(strDistGroupID) = True Then
                    ' The method takes a String, so this Integer is converted back to text and the
                    ' method decides again with IsNumeric. Both calls end in the same code.
                    intContactID = CInt(strDistGroupID)
                    SaveCorrespondenceToDistributionGroup(intContactID)
                Else
                    SaveCorrespondenceToDistributionGroup(strDistGroupID)
                End If
            Else

                'Correspondence sent to individual email
                If strEmailAddress <> "" Then

                    'Validate email address, and retrieve contactid
                    If GetContactOrgIDByEmailAddress(strEmailAddress) = 1 Then

                        'Set up correspondence object
                        Dim objCorrespondence As New CorrespondenceDetails

                        objCorrespondence.ConnectionString = strConnect
                        ' A fresh GUID per recipient gives each address its own record and its own
                        ' committed attachment rows.
                        objCorrespondence.CorrespondenceID = System.Guid.NewGuid
                        If hdnContactID.Value <> "" Then objCorrespondence.ContactID = New Guid(hdnContactID.Value)
                        If hdnOrganizationID.Value <> "" Then objCorrespondence.OrganizationID = New Guid(hdnOrganizationID.Value)
                        objCorrespondence.CorrespondenceCategoryID = CInt(selCategory.Value)
                        objCorrespondence.CreatedBy = CType(Session("HD_USER"), UserDetails).UserID
                        objCorrespondence.Duration = CalculateDuration()
                        objCorrespondence.LastUpdatedBy = CType(Session("HD_USER"), UserDetails).UserID
                        objCorrespondence.SendMail = False
                        objCorrespondence.IsUnread = True

                        ' Types 3, 4 and 5 send mail and mark the record read. Types 2, 6 and 7
                        ' only log it as unread. Type 1 or any other value leaves
                        ' CorrespondenceActionID unset.
                        Select Case intResponseType
                            Case 2
                                objCorrespondence.CorrespondenceActionID = 5
                            Case 3
                                objCorrespondence.CorrespondenceActionID = 3
                                objCorrespondence.SendMail = True
                                objCorrespondence.IsUnread = False
                            Case 4
                                objCorrespondence.CorrespondenceActionID = 1
                                objCorrespondence.SendMail = True
                                objCorrespondence.IsUnread = False
                            Case 5
                                objCorrespondence.CorrespondenceActionID = 5
                                objCorrespondence.SendMail = True
                                objCorrespondence.IsUnread = False
                            Case 6
                                objCorrespondence.CorrespondenceActionID = 6
                            Case 7
                                objCorrespondence.CorrespondenceActionID = 7
                            Case 1
                                'Blank
                        End Select

                        ' The sender is the configured CRM SMTP address, not the current user.
                        objCorrespondence.MailFrom = oGlobalSettings.CRMSMTPAddress
                        objCorrespondence.MailTo = strEmailAddress
                        objCorrespondence.MailCc = hdnCc.Value
                        objCorrespondence.MailBcc = hdnBcc.Value
                        'Save correspondence; this also sends the email
                        objCorrespondence.PerformedOn = CDate(objDateFormatTools.CorrectFormat(txtPerformedOn.Value, True))
                        objCorrespondence.UpdateGUID = hdnUpdateGuid.Value
                        ' Tags are expanded per recipient, so "[FIRSTNAME]" gets each contact's
                        ' own name. hdnContactID must hold a GUID here, or ParseCRMTags throws.
                        objCorrespondence.Subject = ParseCRMTags(txtSubject.Value, hdnContactID.Value, objCorrespondence.OrganizationID.ToString)
                        objCorrespondence.Message = ParseCRMTags(txtHTMLDocument.Value, hdnContactID.Value, objCorrespondence.OrganizationID.ToString)
                        objCorrespondence.SetCorrepondenceDetails()

                        'Preset fields
                        'Setup forward/new correspondence
                        Me.intResponseType = intResponseType
                        intCategoryID = objCorrespondence.CorrespondenceCategoryID
                        intHours = SplitDuration(objCorrespondence.Duration, 1)
                        intMinutes = SplitDuration(objCorrespondence.Duration, 2)
                        'Move attachments from Temp to Permanent holding
                        CommitTempAttachments(objCorrespondence.CorrespondenceID.ToString)
                        objCorrespondence = Nothing

                    End If
                End If

            End If

        Next i

        'Show message
        If hdnSysMsg.Value <> "" Then
            ' hdnSysMsg gathered one line per skipped address in GetContactOrgIDByEmailAddress.
            ' This only adds the heading.
            hdnSysMsg.Value = "The following email addresses were detected either with multiple contacts or were not a vaild velveRex contact. No email was sent to these recipients.<br /><br />" & hdnSysMsg.Value
        End If

        'Delete temp attachments
        DeleteTempAttachments(hdnUpdateGuid.Value)

    End Sub


    ''' <summary>
    ''' A numeric ID selects the members of that distribution group. Any other text is taken as an
    ''' OrganizationID and selects the contacts linked to it. Both queries read address number 1.
    ''' One correspondence record is saved per row, addressed to that row's email, with no duplicate
    ''' or validity check.
    ''' </summary>
    Sub SaveCorrespondenceToDistributionGroup(ByVal DistGroupID As String)

        Dim ds As New DataSet
        Dim strSQL As String = String.Empty

        'Contact correspondence
        If IsNumeric(DistGroupID) = True Then
            strSQL = "SELECT OrganizationID, CC.ContactID, EmailAddress1 " _
              & "FROM vew_VCRMCompanyAndContactDetails CC " _
              & "INNER JOIN tbl_VCRMDistributionGroupMembers DGM " _
              & "ON DGM.ContactID = CC.ContactID AND AddressNumber = 1 " _
              & "WHERE DGM.DistributionGroupID = " & DistGroupID.ToString
        Else
            strSQL = "SELECT CC.OrganizationID, CC.ContactID, EmailAddress1 " _
              & "FROM vew_VCRMCompanyAndContactDetails CC " _
              & "INNER JOIN tbl_VCRMContactOrganization CO " _
              & "ON CO.ContactID = CC.ContactID AND AddressNumber = 1 " _
              & "WHERE CO.OrganizationID = @OrganizationID"
        End If

        'Get datset
        Dim DB As New Sql.SqlDatabase(strConnect)
        Dim dbCmd As DbCommand = DB.GetSqlStringCommand(strSQL)
        DB.AddInParameter(dbCmd, "@OrganizationID", DbType.String, If(DistGroupID, ""))
        ds = DB.ExecuteDataSet(dbCmd)

        Dim i As Integer = 0
        Dim intSavedToCorrespondenceDivision As Integer = 0

        'Determine correspondencetypeid for save
        Dim intResponseType As Integer = CInt(selType.Value)

        For i = 0 To ds.Tables(0).Rows.Count - 1
            Dim strEmailAddress As String = ""

            ' A row without an email still produces a record, with an empty MailTo.
            If IsDBNull(ds.Tables(0).Rows(i)("EmailAddress1")) = False Then strEmailAddress = ds.Tables(0).Rows(i)("EmailAddress1")

            'Set up correspondence object
            Dim objCorrespondence As New CorrespondenceDetails

            objCorrespondence.ConnectionString = strConnect
            objCorrespondence.CorrespondenceID = System.Guid.NewGuid
            ' Assigned straight from the row, so these columns must hold GUIDs for the properties
            ' to accept them.
            If IsDBNull(ds.Tables(0).Rows(i)("ContactID")) = False Then objCorrespondence.ContactID = ds.Tables(0).Rows(i)("ContactID")
            If IsDBNull(ds.Tables(0).Rows(i)("OrganizationID")) = False Then objCorrespondence.OrganizationID = ds.Tables(0).Rows(i)("OrganizationID")
            objCorrespondence.CorrespondenceCategoryID = CInt(selCategory.Value)
            objCorrespondence.CreatedBy = CType(Session("HD_USER"), UserDetails).UserID
            objCorrespondence.Duration = CalculateDuration()
            objCorrespondence.LastUpdatedBy = CType(Session("HD_USER"), UserDetails).UserID
            objCorrespondence.SendMail = False
            objCorrespondence.IsUnread = True

            ' Same type-to-action and SendMail mapping as in SaveCorrespondence.
            Select Case intResponseType
                Case 2
                    objCorrespondence.CorrespondenceActionID = 5
                Case 3
                    objCorrespondence.CorrespondenceActionID = 3
                    objCorrespondence.SendMail = True
                    objCorrespondence.IsUnread = False
                Case 4
                    objCorrespondence.CorrespondenceActionID = 1
                    objCorrespondence.SendMail = True
                    objCorrespondence.IsUnread = False
                Case 5
                    objCorrespondence.CorrespondenceActionID = 5
                    objCorrespondence.SendMail = True
                    objCorrespondence.IsUnread = False
                Case 6
                    objCorrespondence.CorrespondenceActionID = 6
                Case 7
                    objCorrespondence.CorrespondenceActionID = 7
                Case 1
                    'Blank
            End Select

            objCorrespondence.MailFrom = oGlobalSettings.CRMSMTPAddress
            objCorrespondence.MailTo = strEmailAddress
            objCorrespondence.MailCc = hdnCc.Value
            objCorrespondence.MailBcc = hdnBcc.Value
            ' ContactID.ToString is passed on, so a row with a null ContactID reaches ParseCRMTags
            ' with the property's unset value.
            objCorrespondence.Message = ParseCRMTags(txtHTMLDocument.Value, objCorrespondence.ContactID.ToString, objCorrespondence.OrganizationID.ToString)
            objCorrespondence.PerformedOn = CDate(objDateFormatTools.CorrectFormat(txtPerformedOn.Value, True))
            objCorrespondence.Subject = ParseCRMTags(txtSubject.Value, objCorrespondence.ContactID.ToString, objCorrespondence.OrganizationID.ToString)

            objCorrespondence.UpdateGUID = hdnUpdateGuid.Value
            objCorrespondence.SetCorrepondenceDetails()

            'Preset fields in case correspondence is replied or forwarded
            'Setup forward/new correspondence
            Me.intResponseType = intResponseType
            intCategoryID = objCorrespondence.CorrespondenceCategoryID
            intHours = SplitDuration(objCorrespondence.Duration, 1)
            intMinutes = SplitDuration(objCorrespondence.Duration, 2)

            'Move attachments from Temp to Permanent holding
            CommitTempAttachments(objCorrespondence.CorrespondenceID.ToString)
            objCorrespondence = Nothing

        Next i

        'Clean up
        ds.Dispose()
        ds = Nothing

    End Sub

    Function GetContactOrgIDByEmailAddress(ByVal EmailAddress As String) As Integer

        'Set up fields
        Dim intReturn As Integer = 0
        strSQL = "SELECT OrganizationID, ContactID " _
                     & "FROM vew_VCRMCompanyAndContactDetails " _
                     & "WHERE (AddressNumber = 1) AND (EmailAddress1 = @EmailAddress OR EmailAddress2 = @EmailAddress OR EmailAddress3 = @EmailAddress)"

        Dim DB As New Sql.SqlDatabase(strConnect)
        Dim dbCmd As DbCommand = DB.GetSqlStringCommand(strSQL)
        DB.AddInParameter(dbCmd, "@EmailAddress", DbType.String, If(EmailAddress, ""))

        'Populate dataset
        Dim ds As New DataSet
        ds = DB.ExecuteDataSet(dbCmd)

        intReturn = ds.Tables(0).Rows.Count

        ' Null columns leave the hidden fields as the caller cleared them.
        If intReturn > 0 Then
            'Set orgid
            If IsDBNull(ds.Tables(0).Rows(0)("OrganizationID")) = False Then hdnOrganizationID.Value = CType(ds.Tables(0).Rows(0)("OrganizationID"), Guid).ToString

            'Set contactid
            If IsDBNull(ds.Tables(0).Rows(0)("ContactID")) = False Then hdnContactID.Value = CType(ds.Tables(0).Rows(0)("ContactID"), Guid).ToString

            'Flagged duplicate email
            If intReturn > 1 Then hdnSysMsg.Value = hdnSysMsg.Value & EmailAddress & "<br />"

        End If

        'Clean up
        ds.Dispose()
        ds = Nothing

        Return intReturn

    End Function

    ''' <summary>
    ''' Commits staged attachments. For a template, the rows are updated in place. For a
    ''' correspondence, the temp rows are copied into the permanent table under the given
    ''' correspondence ID.
    ''' </summary>
    Sub CommitTempAttachments(ByVal CorrespondenceID As String, Optional ByVal TemplateID As Integer = 0)

        Dim DB As New Sql.SqlDatabase(strConnect)

        If TemplateID <> 0 Then
            ' Only template rows (TemplateTypeID 4) under this form's GUID are touched. ABS turns
            ' a staged -3 into 3 and leaves committed rows unchanged, so DeleteTempAttachments no
            ' longer matches them.
            strSQL = "UPDATE tbl_VCRMTemplateAttachments " _
           & "SET TemplateID = " & TemplateID & ", SeqNum = ABS(SeqNum) " _
           & "WHERE TemplateTypeID = 4 AND UpdateGUID = @UpdateGUID"
            Dim dbCmd As DbCommand = DB.GetSqlStringCommand(strSQL)
            DB.AddInParameter(dbCmd, "@UpdateGUID", DbType.String, hdnUpdateGuid.Value)
            DB.ExecuteNonQuery(dbCmd)
        Else
            ' Goes to CopyAttachments' non-forward branch, which reads the temp rows by
            ' hdnUpdateGuid.
            CopyAttachments(CorrespondenceID, hdnUpdateGuid.Value)
        End If

        'Clean up db object
        DB = Nothing


    End Sub

    ''' <summary>
    ''' Lists the names of the attachments for the current form in lblAttachments, separated by ";
    ''' ".
    ''' </summary>
    Sub DisplayAttachments()

        'Create SQL
        Dim intTemplateID As Integer = 0
        If IsNumeric(hdnTemplateID.Value) = True Then intTemplateID = CInt(hdnTemplateID.Value)

        ' Source precedence: an existing correspondence reads the permanent rows for its ID.
        ' A new template (-99) reads this session's uncommitted template rows,
        ' and a saved template reads all its rows. Otherwise the temp table for this UpdateGUID is
        ' read. Both parameters are always added, even when the chosen query uses one or none.
        If hdnUpdateGuid.Value <> "" And hdnCorrespondenceID.Value <> "" Then
            strSQL = "SELECT FileName " _
                   & "FROM tbl_VCRMCorrespondenceAttachments " _
                   & " WHERE CorrespondenceID = @CorrespondenceID " _
                   & "ORDER BY ABS(SeqNum)"
        ElseIf intTemplateID <> 0 Then
            If intTemplateID = -99 Then
                strSQL = "SELECT FileName " _
                       & "FROM tbl_VCRMTemplateAttachments " _
                       & " WHERE TemplateTypeID = 4 AND TemplateID = " & intTemplateID.ToString _
                       & " AND UpdateGUID = @UpdateGUID " _
                       & "ORDER BY ABS(SeqNum)"
            Else
                strSQL = "SELECT FileName " _
                       & "FROM tbl_VCRMTemplateAttachments " _
                       & " WHERE TemplateTypeID = 4 AND TemplateID = " & intTemplateID.ToString _
                       & " ORDER BY ABS(SeqNum)"
            End If

        ElseIf hdnUpdateGuid.Value <> "" Then
            strSQL = "SELECT FileName " _
                   & "FROM tbl_VCRMCorrespondenceAttachmentTemp " _
                   & "WHERE UpdateGUID = @UpdateGUID " _
                   & "ORDER BY ABS(SeqNum)"
        End If

        'Set up command
        Dim DB As New Sql.SqlDatabase(strConnect)
        Dim dbCmd As DbCommand = DB.GetSqlStringCommand(strSQL)
        DB.AddInParameter(dbCmd, "@CorrespondenceID", DbType.String, hdnCorrespondenceID.Value)
        DB.AddInParameter(dbCmd, "@UpdateGUID", DbType.String, hdnUpdateGuid.Value)
        Dim cmd As SqlDataReader
        cmd = DB.ExecuteReader(dbCmd)

        'Display attachments
        While cmd.Read
            ' Each name is followed by "; ", and the last separator is cut afterwards.
            lblAttachments.Value = lblAttachments.Value & CStr(cmd("FileName")) & "; "
        End While

        ' "a.pdf; b.doc; " loses its last two characters and becomes "a.pdf; b.doc". An empty list
        ' stays empty.
        If lblAttachments.Value <> "" Then lblAttachments.Value = Left(lblAttachments.Value, Len(lblAttachments.Value) - 2)

        'Clean up
        cmd.Close()
        cmd = Nothing

    End Sub

    ''' <summary>
    ''' Moves attachments in one of two directions. With CopyForward, a stored record's files are
    ''' staged in the temp table under this form's GUID with a negated SeqNum. Otherwise staged
    ''' files are copied into the permanent table for a correspondence with a positive SeqNum and
    ''' today's date. For example, SeqNum 2 is staged as -2 and committed as 2 again.
    ''' </summary>
    Sub CopyAttachments(ByVal CorrespondenceID As String, ByVal UpdateGUID As String, Optional ByVal CopyForward As Boolean = False)

        Dim strSQL As String = String.Empty

        If CopyForward = True Then
            ' Matching both the record ID and its stored UpdateGUID limits the copy to that
            ' record's attachment set.
            strSQL = "INSERT INTO tbl_VCRMCorrespondenceAttachmentTemp " _
                   & "(SeqNum, FileName, FileSize, FileObject, UpdateGUID) " _
                   & "SELECT (SeqNum * -1) As SeqNum, FileName, FileSize, FileObject, @NewUpdateGUID As UpdateGUID " _
                   & "FROM tbl_VCRMCorrespondenceAttachments " _
                   & "WHERE CorrespondenceID = @CorrespondenceID " _
                   & "AND UpdateGUID = @UpdateGUID"
        Else
            ' CorrespondenceID comes from a parameter, so one staged set can be committed to
            ' several records.
            strSQL = "INSERT INTO tbl_VCRMCorrespondenceAttachments " _
                   & "(CorrespondenceID, SeqNum, FileName, FileSize, FileObject, UpdateGUID, DateEntered) " _
                   & "SELECT @CorrespondenceID As CorrespondenceID, ABS(SeqNum) As SeqNum, FileName, FileSize, FileObject, @UpdateGUID As UpdateGUID, GETDATE() As DateEntered " _
                   & "FROM tbl_VCRMCorrespondenceAttachmentTemp " _
                   & "WHERE UpdateGUID = @UpdateGUID"
        End If

        Dim DB As New Sql.SqlDatabase(strConnect)
        Dim dbCmd As DbCommand = DB.GetSqlStringCommand(strSQL)
        DB.AddInParameter(dbCmd, "@CorrespondenceID", DbType.String, If(CorrespondenceID, ""))
        DB.AddInParameter(dbCmd, "@UpdateGUID", DbType.String, If(UpdateGUID, ""))
        ' Always bound to the form's GUID. Only the forward query reads it.
        DB.AddInParameter(dbCmd, "@NewUpdateGUID", DbType.String, hdnUpdateGuid.Value)
        Dim intRecordCount As Integer = DB.ExecuteNonQuery(dbCmd)

    End Sub

    ''' <summary>
    ''' Removes attachment rows that are still staged. In normal mode, only this GUID's rows with a
    ''' negative SeqNum are removed from both the temp and template tables, and committed template
    ''' rows survive because ABS made them positive. DeleteAll mode instead purges old rows
    ''' regardless of GUID.
    ''' </summary>
    Sub DeleteTempAttachments(ByVal UpdateGUID As String, Optional ByVal DeleteAll As Boolean = False)

        Dim strSQL As String = String.Empty
        Dim DB As New Sql.SqlDatabase(strConnect)
        Dim dbCmd As DbCommand

        If DeleteAll = True Then
            ' This runs on each first load. Temp rows, and template rows not yet committed
            ' (negative SeqNum), whose DateEntered is more than 14 days back are removed,
            ' whatever their UpdateGUID. DATEDIFF(DAY) counts date
            ' boundaries crossed, so a row entered 15 calendar days ago qualifies.
            strSQL = "DELETE FROM tbl_VCRMCorrespondenceAttachmentTemp " _
                   & "WHERE DATEDIFF(DAY, DateEntered, GETDATE()) > 14"
            ' Plain text overload, since these purge queries take no parameters.
            DB.ExecuteNonQuery(CommandType.Text, strSQL)

            strSQL = "DELETE FROM tbl_VCRMTemplateAttachments " _
                   & "WHERE SeqNum < 0 AND DATEDIFF(DAY, DateEntered, GETDATE()) > 14"
            DB.ExecuteNonQuery(CommandType.Text, strSQL)
        Else
            strSQL = "DELETE FROM tbl_VCRMCorrespondenceAttachmentTemp " _
                    & "WHERE SeqNum < 0 AND UpdateGUID = @UpdateGUID"
            dbCmd = DB.GetSqlStringCommand(strSQL)
            DB.AddInParameter(dbCmd, "@UpdateGUID", DbType.String, If(UpdateGUID, ""))
            DB.ExecuteNonQuery(dbCmd)

            strSQL = "DELETE FROM tbl_VCRMTemplateAttachments " _
                   & "WHERE SeqNum < 0 AND UpdateGUID = @UpdateGUID"
            dbCmd = DB.GetSqlStringCommand(strSQL)
            DB.AddInParameter(dbCmd, "@UpdateGUID", DbType.String, If(UpdateGUID, ""))
            DB.ExecuteNonQuery(dbCmd)

        End If

        'Clean up db object
        DB = Nothing

    End Sub

    ''' <summary>
    ''' Refills the type list from the database in name order and preselects intResponseType.
    ''' </summary>
    Sub Setup_CorrespondenceType()

        ' Cleared first because this runs on every request, including postbacks, and would
        ' otherwise repeat items.
        selType.Items.Clear()

        strSQL = "SELECT * " _
         & "FROM tbl_VCRMCorrespondenceType " _
         & "ORDER BY CorrespondenceType "

        Dim cmd As SqlDataReader
        cmd = New Sql.SqlDatabase(strConnect).ExecuteReader(CommandType.Text, strSQL)

        'Populate lookup table
        Dim i As Integer = 0
        While cmd.Read()
            selType.Items.Add(New ListItem(cmd("CorrespondenceType"), cmd("CorrespondenceTypeID")))
            ' The index i matches the item just added because the placeholder is only inserted
            ' after the loop.
            If intResponseType = CInt(cmd("CorrespondenceTypeID")) Then selType.Items(i).Selected = True
            i += 1
        End While
        cmd.Close()

        'Set to default
        selType.Items.Insert(0, New ListItem("{Select Below}", "0"))

    End Sub

    ''' <summary>
    ''' Same pattern as Setup_CorrespondenceType, for categories and intCategoryID.
    ''' </summary>
    Sub Setup_CorrespondenceCategory()

        selCategory.Items.Clear()
        strSQL = "SELECT * FROM tbl_VCRMCorrespondenceCategory ORDER BY CategoryName"

        Dim cmd As SqlDataReader
        cmd = New Sql.SqlDatabase(strConnect).ExecuteReader(CommandType.Text, strSQL)

        'Populate lookup table
        Dim i As Integer = 0
        While cmd.Read()
            selCategory.Items.Add(New ListItem(cmd("CategoryName"), cmd("CategoryID")))
            ' Index i matches row order because the placeholder is added only after the loop.
            If intCategoryID = CInt(cmd("CategoryID")) Then selCategory.Items(i).Selected = True
            i += 1
        End While
        cmd.Close()

        'Set to default
        selCategory.Items.Insert(0, New ListItem("{Select Below}", "0"))

    End Sub

    ''' <summary>
    ''' Builds two-digit hour, minute and second lists. The value at each index equals the index, so
    ''' Items(i) is the item for i. Hours run from 0 to 12, so an intHours above 12 preselects
    ''' nothing. Seconds are never preselected.
    ''' </summary>
    Sub Setup_LogTime()

        'Set up log time fields
        lstHours.Items.Clear()
        lstMins.Items.Clear()
        lstSec.Items.Clear()
        Dim i As Integer = 0
        ' The 0 is converted to the string "0" on assignment.
        Dim strDuration As String = 0

        'Hours list (00 - 12)
        For i = 0 To 12
            strDuration = i
            ' Pads single digits, so 7 gives "07".
            If CInt(strDuration) < 10 Then strDuration = "0" & i
            lstHours.Items.Add(New ListItem(strDuration, strDuration))
            If i = intHours Then lstHours.Items(i).Selected = True
        Next

        'Minutes list (00 - 59)
        For i = 0 To 59
            strDuration = i
            If CInt(strDuration) < 10 Then strDuration = "0" & i
            lstMins.Items.Add(New ListItem(strDuration, strDuration))
            If i = intMinutes Then lstMins.Items(i).Selected = True
        Next

        'Seconds list (00 - 59)
        For i = 0 To 59
            strDuration = i
            If CInt(strDuration) < 10 Then strDuration = "0" & i
            lstSec.Items.Add(New ListItem(strDuration, strDuration))
        Next
    End Sub

    ''' <summary>
    ''' Splits a duration in minutes. Selector 1 gives whole hours by integer division and 2 gives
    ''' the remaining minutes. Any other selector returns 0. For example, 135 gives 2 and 15.
    ''' </summary>
    Function SplitDuration(ByVal Duration As Integer, ByVal Selector As Integer) As Integer

        Dim intReturn As Integer

        'Determine type
        Select Case Selector
            Case 1 'Hours
                intReturn = Duration \ 60
            Case 2 'Minutes
                intReturn = Duration Mod 60
        End Select

        Return intReturn

    End Function

    ''' <summary>
    ''' Turns the three duration lists into whole minutes.
    ''' </summary>
    Function CalculateDuration() As Integer

        'Update duration time
        Dim intReturn As Integer = 0
        ' This local hides the intHours field, so the preselection field isn't changed here.
        Dim intHours As Integer = CInt(lstHours.Items(lstHours.SelectedIndex).Value)
        Dim intMins As Integer = CInt(lstMins.Items(lstMins.SelectedIndex).Value)
        Dim intSecs As Integer = CInt(lstSec.Items(lstSec.SelectedIndex).Value)

        'Calculate duration
        intReturn = ((intHours) * 60) + intMins + CInt(intSecs / 60)

        Return intReturn

    End Function

    ''' <summary>
    ''' Tags match regardless of case, so "[firstname]" is replaced too. ContactID must be a GUID
    ''' string; a contact with no organization (OrganizationID empty) gets empty organization tags.
    ''' If the contact isn't found, the text comes back with its tags untouched.
    ''' </summary>
    Function ParseCRMTags(ByVal InputString As String, ByVal ContactID As String, ByVal OrganizationID As String) As String
        ' Replaced so the New Guid calls below always get a parseable string.
        If OrganizationID = "" Then OrganizationID = Guid.Empty.ToString

        'Get Contact Details
        Dim objContact As New ContactDetails
        objContact.ConnectionString = strConnect
        ' New Guid throws on an empty or malformed ContactID, so callers must pass a real GUID
        ' string.
        objContact.ContactID = New Guid(ContactID)
        If objContact.Get_ContactDetails = True Then

            'Set up company object
            Dim objBusiness As New OrganizationDetails
            objBusiness.ConnectionString = strConnect
            objBusiness.OrganizationID = New Guid(OrganizationID)
            ' The result isn't checked. Organization tags take whatever the object's properties
            ' hold after the call.
            objBusiness.Get_OrganizationDetails(1)

            'Replace crm tags
            InputString = Replace(InputString, "[COMPANYNAME1]", objBusiness.Name1.ToString, , , vbTextCompare)
            InputString = Replace(InputString, "[COMPANYNAME2]", objBusiness.Name2.ToString, , , vbTextCompare)
            InputString = Replace(InputString, "[CompanyIDGUID]", objBusiness.OrganizationID.ToString, , , vbTextCompare)

            ' The ID passed in is used as the text, in the caller's format.
            InputString = Replace(InputString, "[ContactIDGUID]", ContactID, , , vbTextCompare)
            InputString = Replace(InputString, "[KNOWNAS]", objContact.KnownAs, , , vbTextCompare)
            InputString = Replace(InputString, "[FIRSTNAME]", objContact.FirstName, , , vbTextCompare)
            InputString = Replace(InputString, "[MIDDLENAME]", objContact.MiddleName, , , vbTextCompare)
            InputString = Replace(InputString, "[LASTNAME]", objContact.LastName, , , vbTextCompare)
            ' SURNAME is an alias for LASTNAME.
            InputString = Replace(InputString, "[SURNAME]", objContact.LastName, , , vbTextCompare)

            'Set up business object
            Dim objContactOrg As New BusinessDetails
            objContactOrg.ConnectionString = strConnect
            ' The contact-organization link supplies job, level, assistant and manager tags for
            ' this pair of IDs.
            objContactOrg.ContactID = New Guid(ContactID)
            objContactOrg.OrganizationID = New Guid(OrganizationID)
            objContactOrg.GetContactOrganization()

            'Replace crm tags
            InputString = Replace(InputString, "[JOBTITLE]", objContactOrg.JobTitle, , , vbTextCompare)
            InputString = Replace(InputString, "[EMPLOYEEID]", objContactOrg.EmployeeID, , , vbTextCompare)
            InputString = Replace(InputString, "[ORGLEVEL1]", objContactOrg.OrganizationLevel1, , , vbTextCompare)
            InputString = Replace(InputString, "[ORGLEVEL2]", objContactOrg.OrganizationLevel2, , , vbTextCompare)
            InputString = Replace(InputString, "[ORGLEVEL3]", objContactOrg.OrganizationLevel3, , , vbTextCompare)
            InputString = Replace(InputString, "[ORGLEVEL4]", objContactOrg.OrganizationLevel4, , , vbTextCompare)
            InputString = Replace(InputString, "[ASSISTANTNAME]", objContactOrg.AssistantName, , , vbTextCompare)
            InputString = Replace(InputString, "[ASSISTANTPHONE]", objContactOrg.AssistantPhone, , , vbTextCompare)
            InputString = Replace(InputString, "[MANAGERNAME]", objContactOrg.ManagerName, , , vbTextCompare)
            InputString = Replace(InputString, "[MANAGERPHONE]", objContactOrg.ManagerPhone, , , vbTextCompare)

            'Set up objects
            Dim objAddress As New AddressDetails
            objAddress.ConnectionString = strConnect
            ' Parent type 2 with the contact's ID as parent selects the contact's addresses.
            ' Number 1 feeds the B-prefixed tags.
            objAddress.ParentTypeID = 2
            objAddress.ParentID = New Guid(ContactID)
            objAddress.AddressNumber = 1
            objAddress.Get_AddressDetails()

            'Replace crm tags
            InputString = Replace(InputString, "[BADDRESSIDGUID]", objAddress.AddressID.ToString, , , vbTextCompare)
            InputString = Replace(InputString, "[BADDRESS1]", objAddress.Address1, , , vbTextCompare)
            InputString = Replace(InputString, "[BADDRESS2]", objAddress.Address2, , , vbTextCompare)
            InputString = Replace(InputString, "[BADDRESS3]", objAddress.Address3, , , vbTextCompare)
            InputString = Replace(InputString, "[BCITY]", objAddress.City, , , vbTextCompare)
            InputString = Replace(InputString, "[BCOUNTRYNAME]", objAddress.CountryName, , , vbTextCompare)
            InputString = Replace(InputString, "[BSTATENAME]", objAddress.StateName, , , vbTextCompare)
            InputString = Replace(InputString, "[BZIP]", objAddress.Zip, , , vbTextCompare)
            InputString = Replace(InputString, "[BEMAIL1]", objAddress.EmailAddress1, , , vbTextCompare)
            InputString = Replace(InputString, "[BEMAIL2]", objAddress.EmailAddress2, , , vbTextCompare)
            InputString = Replace(InputString, "[BEMAIL3]", objAddress.EmailAddress3, , , vbTextCompare)
            InputString = Replace(InputString, "[BPHONE1]", objAddress.Telephone1, , , vbTextCompare)
            InputString = Replace(InputString, "[BPHONE2]", objAddress.Telephone2, , , vbTextCompare)
            InputString = Replace(InputString, "[BPHONE3]", objAddress.Telephone3, , , vbTextCompare)
            InputString = Replace(InputString, "[BFAX1]", objAddress.Fax1, , , vbTextCompare)
            InputString = Replace(InputString, "[BFAX2]", objAddress.Fax2, , , vbTextCompare)
            InputString = Replace(InputString, "[BWEBSITE]", objAddress.WebSiteURL, , , vbTextCompare)
            InputString = Replace(InputString, "[BFTPSITE]", objAddress.FTPSiteURL, , , vbTextCompare)

            ' Address number 2 is the contact's home address; the cleared AddressID makes the read go
            ' by number again.
            objAddress.AddressID = Guid.Empty
            objAddress.AddressNumber = 2
            objAddress.Get_AddressDetails()

            'Replace crm tags
            InputString = Replace(InputString, "[HADDRESSIDGUID]", objAddress.AddressID.ToString, , , vbTextCompare)
            InputString = Replace(InputString, "[HADDRESS1]", objAddress.Address1, , , vbTextCompare)
            InputString = Replace(InputString, "[HADDRESS2]", objAddress.Address2, , , vbTextCompare)
            InputString = Replace(InputString, "[HADDRESS3]", objAddress.Address3, , , vbTextCompare)
            InputString = Replace(InputString, "[HCITY]", objAddress.City, , , vbTextCompare)
            InputString = Replace(InputString, "[HCOUNTRYNAME]", objAddress.CountryName, , , vbTextCompare)
            InputString = Replace(InputString, "[HSTATENAME]", objAddress.StateName, , , vbTextCompare)
            InputString = Replace(InputString, "[HZIP]", objAddress.Zip, , , vbTextCompare)
            InputString = Replace(InputString, "[HEMAIL1]", objAddress.EmailAddress1, , , vbTextCompare)
            InputString = Replace(InputString, "[HEMAIL2]", objAddress.EmailAddress2, , , vbTextCompare)
            InputString = Replace(InputString, "[HEMAIL3]", objAddress.EmailAddress3, , , vbTextCompare)
            InputString = Replace(InputString, "[HPHONE1]", objAddress.Telephone1, , , vbTextCompare)
            InputString = Replace(InputString, "[HPHONE2]", objAddress.Telephone2, , , vbTextCompare)
            InputString = Replace(InputString, "[HPHONE3]", objAddress.Telephone3, , , vbTextCompare)
            InputString = Replace(InputString, "[HFAX1]", objAddress.Fax1, , , vbTextCompare)
            InputString = Replace(InputString, "[HFAX2]", objAddress.Fax2, , , vbTextCompare)
            InputString = Replace(InputString, "[HWEBSITE]", objAddress.WebSiteURL, , , vbTextCompare)
            InputString = Replace(InputString, "[HFTPSITE]", objAddress.FTPSiteURL, , , vbTextCompare)

        End If

        ' Tags not listed here are left in the text as typed.
        Return InputString

    End Function
End Class
