' Shows a properties panel for a single CRM record picked by query-string keys. Page_Load first
' runs a security check, then copies the keys into page fields and calls at most one loader,
' chosen in a fixed priority order. Most loaders set the key on a library details object, call its
' Get method, and only when it returns True fill the shared header controls (icon, title,
' created/modified names and dates) and append label/value rows to tblProperties. Document
' properties are read with a direct SQL query instead. The page fields carry the keys from
' Page_Load to the loaders, and oDateFormatTools must exist before any loader runs.
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports System.Web.UI

''' <summary>
''' A new instance serves each request, so every field below starts empty or zero and holds state
''' for one request only.
''' </summary>
Public Class FileProperties
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Declared before strConnect on purpose: VB runs field initializers in declaration order, so
    ''' this object must exist before the next line reads its CRMDSN.
    ''' </summary>
    Dim oGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' One connection string is shared by the security check, the date formatter and every loader.
    ''' </summary>
    Dim strConnect As String = oGlobalSettings.CRMDSN
    Dim strSQL As String
    Dim strParentID As String
    Dim intParentTypeID As Integer
    ''' <summary>
    ''' The string keys hold raw GUID text from the query string and stay Nothing when the key is
    ''' absent or empty.
    ''' </summary>
    Dim strOrganizationID As String
    Dim strContactID As String
    Dim strCorrespondenceID As String
    Dim strFunctionID As String
    Dim strVenueID As String
    Dim strNoteID As String
    ''' <summary>
    ''' The Integer keys use 0 as "not given", because an Integer field defaults to 0 and is only
    ''' overwritten by a numeric query value.
    ''' </summary>
    Dim intAddressNum As Integer
    Dim intOrganizationNum As Integer
    Dim intContractID As Integer
    Dim intDocumentID As Integer
    ''' <summary>
    ''' Created in Page_Load, after the security check and before any loader runs, because every
    ''' loader formats its dates through it.
    ''' </summary>
    Dim oDateFormatTools As DateFormatTools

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

    ''' <summary>
    ''' Runs the security check, then, on the first request only, reads the record keys and sends
    ''' control to the single matching loader.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        'Do Security Check
        If Not (New SecurityCheck() With {.ConnectionString = strConnect}).RunCheck() Then
            ' Response.Redirect with only a URL ends the response, so a denied user never reaches
            ' the loaders below.
            Response.Redirect("crm_denied.aspx")
        End If

        ' Must come before the loader dispatch, because every loader calls DisplayExtendedFormat
        ' on this object.
        oDateFormatTools = New DateFormatTools(strConnect)

        ' Keys are read and a loader runs only on the first GET. On a postback the key fields stay
        ' empty and no loader is called.
        If Not Page.IsPostBack Then

            ' A missing key makes QueryString return Nothing, and VB string comparison treats
            ' Nothing as "", so the field stays Nothing either way.
            If Request.QueryString("OrganizationID") <> "" Then strOrganizationID = Request.QueryString("OrganizationID")
            If Request.QueryString("ContactID") <> "" Then strContactID = Request.QueryString("ContactID")
            If Request.QueryString("CorrespondenceID") <> "" Then strCorrespondenceID = Request.QueryString("CorrespondenceID")
            ' IsNumeric screens out text before CInt. CInt rounds fractions to the nearest even
            ' integer, so "2.5" becomes 2 and "3.5" becomes 4.
            If (IsNumeric(Request.QueryString("AddressNum"))) Then intAddressNum = CInt(Request.QueryString("AddressNum"))
            If (IsNumeric(Request.QueryString("OrgNum"))) Then intOrganizationNum = CInt(Request.QueryString("OrgNum"))
            If Request.QueryString("FunctionID") <> "" Then strFunctionID = Request.QueryString("FunctionID")
            If Request.QueryString("VenueID") <> "" Then strVenueID = Request.QueryString("VenueID")
            If Request.QueryString("NoteID") <> "" Then strNoteID = Request.QueryString("NoteID")
            If (IsNumeric(Request.QueryString("ContractID"))) Then intContractID = CInt(Request.QueryString("ContractID"))
            If (IsNumeric(Request.QueryString("DocumentID"))) Then intDocumentID = CInt(Request.QueryString("DocumentID"))

            ' The order of this chain is the priority: organization, contact, correspondence,
            ' note, function, venue, contract, then document. Only the first key that is present
            ' is used; the others are ignored.
            If strOrganizationID <> "" Then
                ' With an organization, an AddressNum selects one of its addresses. For example,
                ' ?OrganizationID=<guid>&AddressNum=2 shows address 2 of that organization rather
                ' than the organization itself.
                If intAddressNum <> 0 Then
                    GetAddressProperties()
                Else
                    GetOrganizationProperties()
                End If
            ElseIf strContactID <> "" Then
                ' For a contact, AddressNum is checked before OrgNum, so a request that carries
                ' both shows the address.
                If intAddressNum <> 0 Then
                    GetAddressProperties()
                ElseIf intOrganizationNum <> 0 Then
                    ' OrgNum without AddressNum shows the contact's link to an organization,
                    ' loaded by contact GUID plus organization number.
                    GetContactOrgProperties()
                Else
                    GetContactProperties()
                End If
            ElseIf strCorrespondenceID <> "" Then
                GetCorrespondenceProperties()
            ElseIf strNoteID <> "" Then
                GetNotesProperties()
            ElseIf strFunctionID <> "" Then
                GetFunctionProperties()
            ElseIf strVenueID <> "" Then
                GetVenueProperties()
            ElseIf intContractID > 0 Then
                GetContractProperties()
            ElseIf intDocumentID > 0 Then
                GetDocumentProperties()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Shows a venue. It follows the pattern shared by the loaders: build a details object, set the
    ''' connection and key, load, and fill the header and ID row only on success.
    ''' </summary>
    Sub GetVenueProperties()

        Dim tmpVenueDetails As VenueDetails
        Dim trCreated As HtmlControls.HtmlTableRow
        Dim tcLabel As HtmlControls.HtmlTableCell
        Dim tcField As HtmlControls.HtmlTableCell
        Dim lblField As WebControls.Label
        Dim lblLabel As WebControls.Label

        tmpVenueDetails = New VenueDetails
        tmpVenueDetails.ConnectionString = strConnect
        ' New Guid throws a FormatException when the query text is not a valid GUID, so a
        ' malformed VenueID fails the request here.
        tmpVenueDetails.VenueID = New Guid(strVenueID)

        ' When the load returns False, nothing is written and the header controls keep what the
        ' markup gives them.
        If tmpVenueDetails.GetVenueDetails = True Then

            imgIcon.ImageUrl = "../../images/venue1.png"
            ' Names come from stored data and are HTML-encoded before they go into label text.
            lblFilename.Text = "Venue - " & Server.HtmlEncode(tmpVenueDetails.Name1)
            lblCreatedBy.Text = Server.HtmlEncode(tmpVenueDetails.CreatedByName)
            lblModifiedBy.Text = Server.HtmlEncode(tmpVenueDetails.LastUpdatedByName)
            lblDateEntered.Text = oDateFormatTools.DisplayExtendedFormat(tmpVenueDetails.DateEntered, True)
            lblLastUpdated.Text = oDateFormatTools.DisplayExtendedFormat(tmpVenueDetails.LastUpdated, True)

            'Venue ID
            trCreated = New HtmlControls.HtmlTableRow
            tblProperties.Rows.Add(trCreated)
            tcLabel = New HtmlControls.HtmlTableCell
            trCreated.Cells.Add(tcLabel)
            lblLabel = New WebControls.Label
            lblLabel.CssClass = "style1"
            lblLabel.Text = "VenueID"
            ' The caption cell spans two columns and the value goes into the next cell, so each
            ' added row takes three column positions.
            tcLabel.ColSpan = 2
            tcLabel.Controls.Add(lblLabel)
            tcField = New HtmlControls.HtmlTableCell
            trCreated.Cells.Add(tcField)
            lblField = New WebControls.Label
            lblField.CssClass = "style1"
            ' A GUID's text holds only hex digits and dashes, so it is written without encoding.
            lblField.Text = tmpVenueDetails.VenueID.ToString
            tcField.Controls.Add(lblField)

        End If

        ' Only drops the local reference. The values already copied into the controls stay.
        tmpVenueDetails = Nothing

    End Sub

    ''' <summary>
    ''' Shows an event record, keyed by the FunctionID GUID, with the same load-then-fill pattern as
    ''' the venue loader.
    ''' </summary>
    Sub GetFunctionProperties()

        Dim tmpFunctionDetails As FunctionDetails
        Dim trCreated As HtmlControls.HtmlTableRow
        Dim tcLabel As HtmlControls.HtmlTableCell
        Dim tcField As HtmlControls.HtmlTableCell
        Dim lblField As WebControls.Label
        Dim lblLabel As WebControls.Label

        tmpFunctionDetails = New FunctionDetails
        tmpFunctionDetails.ConnectionString = strConnect
        ' Throws a FormatException for text that does not parse as a GUID.
        tmpFunctionDetails.FunctionID = New Guid(strFunctionID)

        If tmpFunctionDetails.GetFunctionDetails = True Then

            imgIcon.ImageUrl = "../../images/event1.png"
            lblFilename.Text = "Event - " & Server.HtmlEncode(tmpFunctionDetails.FunctionName)
            lblCreatedBy.Text = Server.HtmlEncode(tmpFunctionDetails.CreatedByName)
            lblModifiedBy.Text = Server.HtmlEncode(tmpFunctionDetails.LastUpdatedByName)
            lblDateEntered.Text = oDateFormatTools.DisplayExtendedFormat(tmpFunctionDetails.DateEntered, True)
            lblLastUpdated.Text = oDateFormatTools.DisplayExtendedFormat(tmpFunctionDetails.LastUpdated, True)

            'Function ID
            trCreated = New HtmlControls.HtmlTableRow
            tblProperties.Rows.Add(trCreated)
            tcLabel = New HtmlControls.HtmlTableCell
            trCreated.Cells.Add(tcLabel)
            lblLabel = New WebControls.Label
            lblLabel.CssClass = "style1"
            lblLabel.Text = "FunctionID"
            tcLabel.ColSpan = 2
            tcLabel.Controls.Add(lblLabel)
            tcField = New HtmlControls.HtmlTableCell
            trCreated.Cells.Add(tcField)
            lblField = New WebControls.Label
            lblField.CssClass = "style1"
            lblField.Text = tmpFunctionDetails.FunctionID.ToString
            tcField.Controls.Add(lblField)

        End If

        tmpFunctionDetails = Nothing

    End Sub

    ''' <summary>
    ''' Shows the link between a contact and an organization, keyed by the contact GUID plus the
    ''' OrgNum number, and loaded through GetContactOrganization.
    ''' </summary>
    Sub GetContactOrgProperties()

        Dim tmpBusinessDetails As BusinessDetails
        Dim trCreated As HtmlControls.HtmlTableRow
        Dim tcLabel As HtmlControls.HtmlTableCell
        Dim tcField As HtmlControls.HtmlTableCell
        Dim lblField As WebControls.Label
        Dim lblLabel As WebControls.Label

        tmpBusinessDetails = New BusinessDetails
        tmpBusinessDetails.ConnectionString = strConnect
        tmpBusinessDetails.ContactID = New Guid(strContactID)
        ' The OrgNum value is non-zero here, because Page_Load calls this loader only in that
        ' case.
        tmpBusinessDetails.OrganizationNumber = intOrganizationNum

        If tmpBusinessDetails.GetContactOrganization = True Then

            imgIcon.ImageUrl = "../../images/building.png"
            ' The title prefix comes from the configurable SysLabels entry, and the same entry
            ' plus "ID" labels the organization row below.
            lblFilename.Text = oGlobalSettings.SysLabels("SysLabel101") & " - " & Server.HtmlEncode(tmpBusinessDetails.Name1)
            lblCreatedBy.Text = Server.HtmlEncode(tmpBusinessDetails.CreatedByName)
            lblModifiedBy.Text = Server.HtmlEncode(tmpBusinessDetails.LastUpdatedByName)
            lblDateEntered.Text = oDateFormatTools.DisplayExtendedFormat(tmpBusinessDetails.DateEntered, True) & " " & oDateFormatTools.DisplayExtendedFormat(tmpBusinessDetails.DateEntered, True)
            lblLastUpdated.Text = oDateFormatTools.DisplayExtendedFormat(tmpBusinessDetails.LastUpdated, True) & " " & oDateFormatTools.DisplayExtendedFormat(tmpBusinessDetails.LastUpdated, True)

            'Contact ID
            trCreated = New HtmlControls.HtmlTableRow
            tblProperties.Rows.Add(trCreated)
            tcLabel = New HtmlControls.HtmlTableCell
            trCreated.Cells.Add(tcLabel)
            lblLabel = New WebControls.Label
            lblLabel.CssClass = "style1"
            lblLabel.Text = "ContactID"
            tcLabel.ColSpan = 2
            tcLabel.Controls.Add(lblLabel)
            tcField = New HtmlControls.HtmlTableCell
            trCreated.Cells.Add(tcField)
            lblField = New WebControls.Label
            lblField.CssClass = "style1"
            lblField.Text = tmpBusinessDetails.ContactID.ToString
            tcField.Controls.Add(lblField)

            ' The organization row is added only when the loaded link has a non-empty organization
            ' GUID, so a link without one shows the contact row alone.
            If Not tmpBusinessDetails.OrganizationID.Equals(Guid.Empty) Then
                trCreated = New HtmlControls.HtmlTableRow
                tblProperties.Rows.Add(trCreated)
                tcLabel = New HtmlControls.HtmlTableCell
                trCreated.Cells.Add(tcLabel)
                lblLabel = New WebControls.Label
                lblLabel.CssClass = "style1"
                lblLabel.Text = oGlobalSettings.SysLabels("SysLabel101") & "ID"
                tcLabel.ColSpan = 2
                tcLabel.Controls.Add(lblLabel)
                tcField = New HtmlControls.HtmlTableCell
                trCreated.Cells.Add(tcField)
                lblField = New WebControls.Label
                lblField.CssClass = "style1"
                lblField.Text = tmpBusinessDetails.OrganizationID.ToString
                tcField.Controls.Add(lblField)
            End If

        End If

        tmpBusinessDetails = Nothing

    End Sub

    ''' <summary>
    ''' Shows a note, titled by its Subject, with the same load-then-fill pattern.
    ''' </summary>
    Sub GetNotesProperties()

        Dim tmpNotesDetails As NotesDetails
        Dim trCreated As HtmlControls.HtmlTableRow
        Dim tcLabel As HtmlControls.HtmlTableCell
        Dim tcField As HtmlControls.HtmlTableCell
        Dim lblField As WebControls.Label
        Dim lblLabel As WebControls.Label

        tmpNotesDetails = New NotesDetails()
        tmpNotesDetails.ConnectionString = strConnect
        ' A NoteID that is not valid GUID text throws here, before any database access.
        tmpNotesDetails.NoteID = New Guid(strNoteID)

        If tmpNotesDetails.GetNoteDetails = True Then

            imgIcon.ImageUrl = "../../images/notes.png"
            lblFilename.Text = "Notes - " & Server.HtmlEncode(tmpNotesDetails.Subject)
            lblCreatedBy.Text = Server.HtmlEncode(tmpNotesDetails.CreatedByName)
            lblModifiedBy.Text = Server.HtmlEncode(tmpNotesDetails.LastUpdatedByName)
            lblDateEntered.Text = oDateFormatTools.DisplayExtendedFormat(tmpNotesDetails.DateEntered, True) & " " & oDateFormatTools.DisplayExtendedFormat(tmpNotesDetails.DateEntered, True)
            lblLastUpdated.Text = oDateFormatTools.DisplayExtendedFormat(tmpNotesDetails.LastUpdated, True) & " " & oDateFormatTools.DisplayExtendedFormat(tmpNotesDetails.LastUpdated, True)

            'Note ID
            trCreated = New HtmlControls.HtmlTableRow
            tblProperties.Rows.Add(trCreated)
            tcLabel = New HtmlControls.HtmlTableCell
            trCreated.Cells.Add(tcLabel)
            lblLabel = New WebControls.Label
            lblLabel.CssClass = "style1"
            lblLabel.Text = "NoteID"
            tcLabel.ColSpan = 2
            tcLabel.Controls.Add(lblLabel)
            tcField = New HtmlControls.HtmlTableCell
            trCreated.Cells.Add(tcField)
            lblField = New WebControls.Label
            lblField.CssClass = "style1"
            lblField.Text = tmpNotesDetails.NoteID.ToString
            tcField.Controls.Add(lblField)

        End If

        tmpNotesDetails = Nothing

    End Sub

    ''' <summary>
    ''' Shows a correspondence item. The creator and updater names are built from separate first and
    ''' last name properties, not a single combined name.
    ''' </summary>
    Sub GetCorrespondenceProperties()

        Dim tmpCorrespondenceDetails As CorrespondenceDetails
        Dim trCreated As HtmlControls.HtmlTableRow
        Dim tcLabel As HtmlControls.HtmlTableCell
        Dim tcField As HtmlControls.HtmlTableCell
        Dim lblField As WebControls.Label
        Dim lblLabel As WebControls.Label

        tmpCorrespondenceDetails = New CorrespondenceDetails()
        tmpCorrespondenceDetails.ConnectionString = strConnect
        tmpCorrespondenceDetails.CorrespondenceID = New Guid(strCorrespondenceID)

        If tmpCorrespondenceDetails.GetCorrespondenceDetails = True Then

            imgIcon.ImageUrl = "../../images/email1.png"
            lblFilename.Text = "Correspondence - " & Server.HtmlEncode(tmpCorrespondenceDetails.Subject)
            ' The parts are joined with one space and then encoded. For example, "Ann" and "Lee"
            ' give "Ann Lee", and two empty parts give a single space.
            lblCreatedBy.Text = Server.HtmlEncode(tmpCorrespondenceDetails.CreatedByFirstName & " " & tmpCorrespondenceDetails.CreatedByLastName)
            lblModifiedBy.Text = Server.HtmlEncode(tmpCorrespondenceDetails.LastUpdatedByFirstName & " " & tmpCorrespondenceDetails.LastUpdatedByLastName)
            lblDateEntered.Text = oDateFormatTools.DisplayExtendedFormat(tmpCorrespondenceDetails.DateEntered, True) & " " & oDateFormatTools.DisplayExtendedFormat(tmpCorrespondenceDetails.DateEntered, True)
            lblLastUpdated.Text = oDateFormatTools.DisplayExtendedFormat(tmpCorrespondenceDetails.LastUpdated, True) & " " & oDateFormatTools.DisplayExtendedFormat(tmpCorrespondenceDetails.LastUpdated, True)

            'Correspondence ID
            trCreated = New HtmlControls.HtmlTableRow
            tblProperties.Rows.Add(trCreated)
            tcLabel = New HtmlControls.HtmlTableCell
            trCreated.Cells.Add(tcLabel)
            lblLabel = New WebControls.Label
            lblLabel.CssClass = "style1"
            lblLabel.Text = "CorrespondenceID"
            tcLabel.ColSpan = 2
            tcLabel.Controls.Add(lblLabel)
            tcField = New HtmlControls.HtmlTableCell
            trCreated.Cells.Add(tcField)
            lblField = New WebControls.Label
            lblField.CssClass = "style1"
            lblField.Text = tmpCorrespondenceDetails.CorrespondenceID.ToString
            tcField.Controls.Add(lblField)

        End If

        tmpCorrespondenceDetails = Nothing

    End Sub

    ''' <summary>
    ''' Shows one numbered address that belongs to either an organization or a contact, and labels
    ''' its row with the loaded AddressID.
    ''' </summary>
    Sub GetAddressProperties()

        Dim tmpAddressDetails As AddressDetails
        Dim trCreated As HtmlControls.HtmlTableRow
        Dim tcLabel As HtmlControls.HtmlTableCell
        Dim tcField As HtmlControls.HtmlTableCell
        Dim lblField As WebControls.Label
        Dim lblLabel As WebControls.Label

        tmpAddressDetails = New AddressDetails
        tmpAddressDetails.ConnectionString = strConnect
        tmpAddressDetails.AddressNumber = intAddressNum
        ' Sets the parent type to 1 for an organization or 2 for a contact. The organization is
        ' checked first, in the same order Page_Load uses, so it wins when both keys are present.
        If strOrganizationID <> "" Then
            tmpAddressDetails.ParentTypeID = 1
            tmpAddressDetails.ParentID = New Guid(strOrganizationID)
        ElseIf strContactID <> "" Then
            tmpAddressDetails.ParentTypeID = 2
            tmpAddressDetails.ParentID = New Guid(strContactID)
        End If


        ' The lookup uses AddressNumber together with ParentTypeID and ParentID, so the same
        ' address number can be shown for different parents.
        If tmpAddressDetails.Get_AddressDetails = True Then

            imgIcon.ImageUrl = "../../images/address1.png"
            lblFilename.Text = "Address - " & Server.HtmlEncode(tmpAddressDetails.AddressName)
            lblCreatedBy.Text = Server.HtmlEncode(tmpAddressDetails.CreatedByName)
            lblModifiedBy.Text = Server.HtmlEncode(tmpAddressDetails.LastUpdatedByName)
            lblDateEntered.Text = oDateFormatTools.DisplayExtendedFormat(tmpAddressDetails.DateEntered, True) & " " & oDateFormatTools.DisplayExtendedFormat(tmpAddressDetails.DateEntered, True)
            lblLastUpdated.Text = oDateFormatTools.DisplayExtendedFormat(tmpAddressDetails.LastUpdated, True) & " " & oDateFormatTools.DisplayExtendedFormat(tmpAddressDetails.LastUpdated, True)

            'Address ID
            trCreated = New HtmlControls.HtmlTableRow
            tblProperties.Rows.Add(trCreated)
            tcLabel = New HtmlControls.HtmlTableCell
            trCreated.Cells.Add(tcLabel)
            lblLabel = New WebControls.Label
            lblLabel.CssClass = "style1"
            lblLabel.Text = "AddressID"
            tcLabel.ColSpan = 2
            tcLabel.Controls.Add(lblLabel)
            tcField = New HtmlControls.HtmlTableCell
            trCreated.Cells.Add(tcField)
            lblField = New WebControls.Label
            lblField.CssClass = "style1"
            lblField.Text = tmpAddressDetails.AddressID.ToString
            tcField.Controls.Add(lblField)

        End If

        tmpAddressDetails = Nothing

    End Sub

    ''' <summary>
    ''' Shows an organization, keyed by its GUID, using the configurable SysLabels entry in the
    ''' title and the ID caption.
    ''' </summary>
    Sub GetOrganizationProperties()

        Dim tmpOrgDetails As OrganizationDetails
        Dim trCreated As HtmlControls.HtmlTableRow
        Dim tcLabel As HtmlControls.HtmlTableCell
        Dim tcField As HtmlControls.HtmlTableCell
        Dim lblField As WebControls.Label
        Dim lblLabel As WebControls.Label

        tmpOrgDetails = New OrganizationDetails
        tmpOrgDetails.ConnectionString = strConnect
        tmpOrgDetails.OrganizationID = New Guid(strOrganizationID)

        ' The load call takes an argument of 1, and the header is filled only when it returns
        ' True.
        If tmpOrgDetails.Get_OrganizationDetails(1) = True Then

            imgIcon.ImageUrl = "../../images/building.png"
            lblFilename.Text = oGlobalSettings.SysLabels("SysLabel101") & " - " & Server.HtmlEncode(tmpOrgDetails.Name1)
            lblCreatedBy.Text = Server.HtmlEncode(tmpOrgDetails.CreatedByName)
            lblModifiedBy.Text = Server.HtmlEncode(tmpOrgDetails.LastUpdatedByName)
            lblDateEntered.Text = oDateFormatTools.DisplayExtendedFormat(tmpOrgDetails.DateEntered, True)
            lblLastUpdated.Text = oDateFormatTools.DisplayExtendedFormat(tmpOrgDetails.LastUpdated, True)

            'Organization ID
            trCreated = New HtmlControls.HtmlTableRow
            tblProperties.Rows.Add(trCreated)
            tcLabel = New HtmlControls.HtmlTableCell
            trCreated.Cells.Add(tcLabel)
            lblLabel = New WebControls.Label
            lblLabel.CssClass = "style1"
            lblLabel.Text = oGlobalSettings.SysLabels("SysLabel101") & "ID"
            tcLabel.ColSpan = 2
            tcLabel.Controls.Add(lblLabel)
            tcField = New HtmlControls.HtmlTableCell
            trCreated.Cells.Add(tcField)
            lblField = New WebControls.Label
            lblField.CssClass = "style1"
            lblField.Text = tmpOrgDetails.OrganizationID.ToString
            tcField.Controls.Add(lblField)

        End If

        tmpOrgDetails = Nothing

    End Sub

    ''' <summary>
    ''' Shows a contact, builds the display name from the name parts, and adds an organization row
    ''' when the contact has one.
    ''' </summary>
    Sub GetContactProperties()

        Dim strContactName As String = ""
        Dim tmpContactDetails As ContactDetails
        Dim trCreated As HtmlControls.HtmlTableRow
        Dim tcLabel As HtmlControls.HtmlTableCell
        Dim tcField As HtmlControls.HtmlTableCell
        Dim lblField As WebControls.Label
        Dim lblLabel As WebControls.Label

        tmpContactDetails = New ContactDetails
        tmpContactDetails.ConnectionString = strConnect
        tmpContactDetails.ContactID = New Guid(strContactID)

        If tmpContactDetails.Get_ContactDetails = True Then

            imgIcon.ImageUrl = "../../images/contact1.png"

            ' Each part is appended with a leading space only when it is non-empty. "Ann", "",
            ' "Lee" gives "Ann Lee". "Ann", "B", "Lee" gives "Ann B Lee". An empty first name with
            ' "Lee" gives " Lee".
            If tmpContactDetails.FirstName <> "" Then strContactName = tmpContactDetails.FirstName
            If tmpContactDetails.MiddleName <> "" Then strContactName = strContactName & " " & tmpContactDetails.MiddleName
            If tmpContactDetails.LastName <> "" Then strContactName = strContactName & " " & tmpContactDetails.LastName
            lblFilename.Text = "Contact - " & Server.HtmlEncode(strContactName)
            lblCreatedBy.Text = Server.HtmlEncode(tmpContactDetails.CreatedByName)
            lblModifiedBy.Text = Server.HtmlEncode(tmpContactDetails.LastUpdatedByName)
            lblDateEntered.Text = oDateFormatTools.DisplayExtendedFormat(tmpContactDetails.DateEntered, True)
            lblLastUpdated.Text = oDateFormatTools.DisplayExtendedFormat(tmpContactDetails.LastUpdated, True) & " " & oDateFormatTools.DisplayExtendedFormat(tmpContactDetails.LastUpdated, True)

            'Contact ID
            trCreated = New HtmlControls.HtmlTableRow
            tblProperties.Rows.Add(trCreated)
            tcLabel = New HtmlControls.HtmlTableCell
            trCreated.Cells.Add(tcLabel)
            lblLabel = New WebControls.Label
            lblLabel.CssClass = "style1"
            lblLabel.Text = "ContactID"
            tcLabel.ColSpan = 2
            tcLabel.Controls.Add(lblLabel)
            tcField = New HtmlControls.HtmlTableCell
            trCreated.Cells.Add(tcField)
            lblField = New WebControls.Label
            lblField.CssClass = "style1"
            lblField.Text = tmpContactDetails.ContactID.ToString
            tcField.Controls.Add(lblField)

            ' The contact's organization GUID is shown only when it is not Guid.Empty.
            If Not tmpContactDetails.OrganizationID.Equals(Guid.Empty) Then
                trCreated = New HtmlControls.HtmlTableRow
                tblProperties.Rows.Add(trCreated)
                tcLabel = New HtmlControls.HtmlTableCell
                trCreated.Cells.Add(tcLabel)
                lblLabel = New WebControls.Label
                lblLabel.CssClass = "style1"
                lblLabel.Text = oGlobalSettings.SysLabels("SysLabel101") & "ID"
                tcLabel.ColSpan = 2
                tcLabel.Controls.Add(lblLabel)
                tcField = New HtmlControls.HtmlTableCell
                trCreated.Cells.Add(tcField)
                lblField = New WebControls.Label
                lblField.CssClass = "style1"
                lblField.Text = tmpContactDetails.OrganizationID.ToString
                tcField.Controls.Add(lblField)
            End If


        End If

        tmpContactDetails = Nothing

    End Sub

    ''' <summary>
    ''' Shows a contract, keyed by the positive integer ContractID from the query string rather than
    ''' a GUID.
    ''' </summary>
    Sub GetContractProperties()

        Dim tmpContractDetails As ContractDetails
        Dim trCreated As HtmlControls.HtmlTableRow
        Dim tcLabel As HtmlControls.HtmlTableCell
        Dim tcField As HtmlControls.HtmlTableCell
        Dim lblField As WebControls.Label
        Dim lblLabel As WebControls.Label

        tmpContractDetails = New ContractDetails
        tmpContractDetails.ConnectionString = strConnect
        tmpContractDetails.ContractID = intContractID

        ' The load call takes an argument of 1, and the header and ID row are filled only when it
        ' returns True.
        If tmpContractDetails.Get_ContractDetails(1) = True Then

            imgIcon.ImageUrl = "../../images/contract.png"
            lblFilename.Text = "Contract - " & Server.HtmlEncode(tmpContractDetails.ContractTitle)
            lblCreatedBy.Text = Server.HtmlEncode(tmpContractDetails.CreatedByName)
            lblModifiedBy.Text = Server.HtmlEncode(tmpContractDetails.LastUpdatedByName)
            lblDateEntered.Text = oDateFormatTools.DisplayExtendedFormat(tmpContractDetails.DateEntered, True) & " " & oDateFormatTools.DisplayExtendedFormat(tmpContractDetails.DateEntered, True)
            lblLastUpdated.Text = oDateFormatTools.DisplayExtendedFormat(tmpContractDetails.LastUpdated, True) & " " & oDateFormatTools.DisplayExtendedFormat(tmpContractDetails.LastUpdated, True)

            'Contract ID
            trCreated = New HtmlControls.HtmlTableRow
            tblProperties.Rows.Add(trCreated)
            tcLabel = New HtmlControls.HtmlTableCell
            trCreated.Cells.Add(tcLabel)
            lblLabel = New WebControls.Label
            lblLabel.CssClass = "style1"
            lblLabel.Text = "ContractID"
            tcLabel.ColSpan = 2
            tcLabel.Controls.Add(lblLabel)
            tcField = New HtmlControls.HtmlTableCell
            trCreated.Cells.Add(tcField)
            lblField = New WebControls.Label
            lblField.CssClass = "style1"
            lblField.Text = tmpContractDetails.ContractID.ToString
            tcField.Controls.Add(lblField)

        End If

        tmpContractDetails = Nothing

    End Sub

    ''' <summary>
    ''' Reads the document row directly and fills only the header labels. Unlike the other loaders,
    ''' it adds no rows to tblProperties.
    ''' </summary>
    Sub GetDocumentProperties()

        Dim strSQL As String = String.Empty
        ' A local SqlDatabase is built from the shared connection string for this one query.
        Dim dbsql As Database = New SqlDatabase(strConnect)
        Dim dr As SqlDataReader

        'File Type
        strSQL = "SELECT *, (SELECT FirstName + ' ' + LastName FROM tbl_Users WHERE tbl_Users.UserID = tbl_VCRMDocuments.CreatedBy) As CreatedByName, " _
            & "(SELECT FirstName + ' ' + LastName FROM tbl_Users WHERE tbl_Users.UserID = tbl_VCRMDocuments.LastUpdatedBy) As LastUpdatedByName " _
            & "FROM tbl_VCRMDocuments " _
            & "WHERE DocumentID = " & intDocumentID.ToString

        ' The command text is built by concatenation, but intDocumentID is an Integer above zero
        ' here, so only digits reach the SQL. ExecuteReader sits outside the Try, so if it throws
        ' there is no reader to close.
        dr = CType(dbsql.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
        Try

            ' Only the first matching row is read. When no row matches, every header control keeps
            ' its markup value.
            If dr.Read Then

                ' TypeID 1 is shown as a folder and 2 as a document. Any other type leaves the
                ' icon and title unchanged but still fills the names and dates below.
                If CInt(dr("TypeID")) = 1 Then
                    imgIcon.ImageUrl = "../../images/folder.png"
                    lblFilename.Text = "Folder - " & Server.HtmlEncode(CStr(dr("Title")))
                ElseIf CInt(dr("TypeID")) = 2 Then
                    imgIcon.ImageUrl = "../../images/documents1.png"
                    imgIcon.ImageAlign = WebControls.ImageAlign.Top
                    ' Title, Filename and FileSize must be non-null, because CStr and CInt throw
                    ' on DBNull. The database values are encoded, while the added br tags stay
                    ' raw, so they render as line breaks.
                    lblFilename.Text = "Document - " & Server.HtmlEncode(CStr(dr("Title"))) & "<br /><br />"
                    lblFilename.Text = lblFilename.Text & "File Name: " & Server.HtmlEncode(CStr(dr("Filename"))) & "<br />"
                    ' The "/" operator divides as Double, and FormatNumber rounds to whole
                    ' kilobytes. For example, 2048 bytes gives "2 KB", and 1048576 bytes gives
                    ' 1024, shown with the current culture's digit grouping.
                    lblFilename.Text = lblFilename.Text & "File Size: " & FormatNumber((CInt(dr("FileSize")) / 1024), 0).ToString & " KB <br />"
                End If

                ' In SQL Server, FirstName + ' ' + LastName is NULL by default when either part is
                ' NULL or no user row matches. ToString on the resulting DBNull gives an empty
                ' string.
                lblCreatedBy.Text = Server.HtmlEncode(dr("CreatedByName").ToString)
                lblModifiedBy.Text = Server.HtmlEncode(dr("LastUpdatedByName").ToString)
                ' CDate throws on a DBNull DateEntered or LastUpdated, and the Finally block below
                ' still closes the reader when that happens.
                lblDateEntered.Text = oDateFormatTools.DisplayExtendedFormat(CDate(dr("DateEntered")), True) & " " & oDateFormatTools.DisplayExtendedFormat(CDate(dr("DateEntered")), True)
                lblLastUpdated.Text = oDateFormatTools.DisplayExtendedFormat(CDate(dr("LastUpdated")), True) & " " & oDateFormatTools.DisplayExtendedFormat(CDate(dr("LastUpdated")), True)

            End If

        Finally
            ' Runs on every exit from the Try, including a cast failure, so the reader is closed
            ' before the exception leaves the method.
            dr.Close()
            dr = Nothing
        End Try

    End Sub

End Class
