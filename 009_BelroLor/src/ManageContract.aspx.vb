' Shows, creates and edits one CRM contract record. On the first request it takes the contact,
' organization, parent type and contract IDs from the query string. It then loads the contract or
' reserves a new ID, and applies security-profile and record-lock checks that either redirect or
' mark the page read-only. On postback it rebuilds the read-only flag from the stored contract and
' saves the posted form unless read-only. Both paths then refill the dropdowns from the database,
' point the document and transaction iframes at the contract ID, add the menu and data-bind.
' Hidden fields carry the IDs, owner groups and read-only flag between requests.
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class ManageContract
    Inherits System.Web.UI.Page
    Public strPageTitle As String
    Public oGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' Instance field initializers run in declaration order, so oGlobalSettings must stay declared
    ''' above the fields that read from it.
    ''' </summary>
    Dim strConnect As String = oGlobalSettings.CRMDSN, strSQL As String
    Dim intDefaultSecurityProfileID As Integer = oGlobalSettings.DefaultCRMSecurityProfileID
    Dim objSecurityCheck As New SecurityCheck, objSecurityProfile As New CRMSecurityProfile, objContractDetails As New ContractDetails
    Dim objDateFormatTools As DateFormatTools

    ''' <summary>
    ''' Set only on the first request from the ParentTypeID query value: 1 disables the organization
    ''' dropdown and 2 disables the contact dropdown. On postbacks it stays 0.
    ''' </summary>
    Dim intParentTypeID As Integer = 0

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Check Security
        ' This is not a controlled page but we need to check if there is an override
        objSecurityCheck.ConnectionString = strConnect
        ' The one-argument Response.Redirect ends the request, so nothing below runs for a denied
        ' user.
        If Not objSecurityCheck.RunCheck Then
            objSecurityCheck = Nothing
            Response.Redirect("crm_denied.aspx?errorid=1001")
        Else
            objSecurityProfile.ConnectionString = strConnect
            ' The session's UserDetails supplies the user whose groups and rights every later
            ' security call checks.
            objSecurityProfile.UserID = CType(Session("HD_USER"), UserDetails).UserID
        End If

        objDateFormatTools = New DateFormatTools(strConnect)
        hdnRegionID.Value = oGlobalSettings.Region

        ' These hidden fields only pass settings through to the page's client script.
        hdnContractNotifyTemplateID.Value = oGlobalSettings.ContractNotificationTemplateID

        'Load Custom Scripts
        If oGlobalSettings.EnableCustomScripts Then
            Dim customScript As New LiteralControl
            customScript.Text = "<script type=""text/javascript"" src=""../../scripts/custom_manage_contract.js""></script>"
            Me.Page.Header.Controls.Add(customScript)
        End If

        ' First request: gather IDs, load or reserve the contract, then run the permission and
        ' lock checks in that order.
        If Not Page.IsPostBack = True Then
            ' Set Default Values
            hdnContactID.Value = Request.QueryString("ContactID")
            hdnOrganizationID.Value = Request.QueryString("OrganizationID")
            ' GROUP OWNER ID'S
            If IsNumeric(Request.QueryString("ParentTypeID")) Then
                intParentTypeID = CType(Request.QueryString("ParentTypeID"), Integer)
                If intParentTypeID = 1 Then
                    hdnGroupOwnerIDList.Value = objSecurityProfile.GetCRMRecordSecurityProfiles(intParentTypeID, New Guid(hdnOrganizationID.Value))
                Else
                    hdnGroupOwnerIDList.Value = objSecurityProfile.GetCRMRecordSecurityProfiles(intParentTypeID, New Guid(hdnContactID.Value))
                End If
            End If

            ' For an existing contract, Get_ContractDetails fills the form and replaces
            ' hdnGroupOwnerIDList with groups from the stored record's own organization or
            ' contact.
            If IsNumeric(Request.QueryString("ContractID")) Then
                hdnContractID.Value = Request.QueryString("ContractID")
                Call Get_ContractDetails()
            Else

                ' A new contract only gets its connection string here, so the Setup_ routines
                ' select whatever values a fresh ContractDetails starts with.
                objContractDetails.ConnectionString = strConnect

                strPageTitle = "New Contract"
            End If

            ' This runs before an ID is reserved, so a new contract still takes the new-record
            ' branch of CheckSecurityProfile rather than the owner-group branch.
            Call CheckSecurityProfile()
            ' The reserved ID goes into both hidden fields, so the later save and the iframe URLs
            ' use the same number.
            If CInt(hdnContractID.Value) = 0 Then
                hdnContractID.Value = objContractDetails.Get_Next_ContractID
                hdnRecordID.Value = hdnContractID.Value
            End If

            ' CheckRecordLocked can only raise hdnReadonly to "1", so it can't undo a read-only
            ' decision made above.
            Call CheckRecordLocked()

        Else
            ' On postback the read-only flag is rebuilt from the database rather than taken from
            ' the posted hidden value.
            hdnReadonly.Value = "0"
            Dim objStoredContract As New ContractDetails
            objStoredContract.ConnectionString = strConnect
            objStoredContract.ContractID = hdnContractID.Value
            ' If the contract exists, owner groups come from its organization first, else its
            ' contact. If both are empty GUIDs, the empty string is what gets checked.
            If objStoredContract.Get_ContractDetails(1) = True Then
                Dim strOwnerGroups As String = ""
                If Not objStoredContract.OrganizationID.Equals(Guid.Empty) Then
                    strOwnerGroups = objSecurityProfile.GetCRMRecordSecurityProfiles(1, objStoredContract.OrganizationID)
                ElseIf Not objStoredContract.ContactID.Equals(Guid.Empty) Then
                    strOwnerGroups = objSecurityProfile.GetCRMRecordSecurityProfiles(2, objStoredContract.ContactID)
                End If
                ' Example: a member of the owner group with view rights but no edit rights gets
                ' "1". Missing group membership alone is also enough.
                If objSecurityProfile.UserInSecurityGroup(strOwnerGroups) = False OrElse objSecurityProfile.CanViewContracts = False OrElse objSecurityProfile.CanEditContracts = False Then hdnReadonly.Value = "1"
            Else
                ' A contract not yet stored is judged like a new record in CheckSecurityProfile:
                ' the user's own groups plus CanEditRecords.
                If objSecurityProfile.UserInSecurityGroup(objSecurityProfile.UserHasSecurityGroup()) = False OrElse objSecurityProfile.CanEditRecords = False Then hdnReadonly.Value = "1"
            End If
            objStoredContract = Nothing
            ' Locks are checked after permissions, so either a permission gap or another user's
            ' lock blocks the save below.
            Call CheckRecordLocked()
            If hdnReadonly.Value <> "1" Then
                Call Save_ContractDetails()
            End If
            ' A save value of "2" closes the window after the save; any other value re-renders the
            ' page.
            If hdnSave.Value = "2" Then
                Response.Redirect("close.htm")
            End If
        End If
        ' For a new contract these URLs carry the reserved ID, so child records attach to it
        ' before the contract row is saved.
        ifmDocument.Attributes("src") = "ContractDocumentList.aspx?RecordID=" & hdnContractID.Value
        ifmTransaction.Attributes("src") = "ManageTransaction.aspx?ContractID=" & hdnContractID.Value


        ' Dropdowns are rebuilt on every request and after any save, so their selections follow
        ' the hidden IDs and the objContractDetails values just loaded or posted.
        Call Setup_Contacts()
        Call Setup_Organizations()
        Call Setup_ContractTypes()
        Call Setup_ContractStatus()
        Call Setup_NotifyDays()

        If CInt(hdnReadonly.Value) = 1 Then strPageTitle &= " - READONLY"
        ' Page.DataBind runs last, so binding expressions see the final title and hidden-field
        ' values.
        objSecurityProfile = Nothing
        objSecurityCheck = Nothing
        objDateFormatTools = Nothing
        BuildMenu()
        Page.DataBind()
    End Sub

    Sub BuildMenu()
        ' Loads the shared menu user control and gives it the whole menu XML as one string.
        Dim menuControl4 As AlreRen.versaMenuDN2.versaMenuControl = LoadControl("~/Controls/ixvadorMenu/IxvadorMenuControl.ascx")

        menuControl4.ID = "VCRMGM1"

        Dim strPhysicalPath As String = Request.PhysicalPath
        ' With XML Document get list the menu
        Dim xMenuDoc As New System.Xml.XmlDocument
        ' Keeps the page path up to its last backslash. For example,
        ' "C:\site\crm\ManageContract.aspx" becomes "C:\site\crm\menus\general_Menu.xml", so the
        ' menu file must sit in a "menus" folder beside the page.
        xMenuDoc.Load(Left(strPhysicalPath, InStrRev(strPhysicalPath, "\")) & "menus\general_Menu.xml")
        Dim mnuElemList As System.Xml.XmlNodeList = xMenuDoc.GetElementsByTagName("MenuItem")
        ' END XML MENU

        menuControl4.xmlDoc = xMenuDoc.OuterXml
        menuControl4.Visible = True

        Me.plc1.Controls.Add(menuControl4)
    End Sub

    Sub CheckSecurityProfile()
        ' A positive ID means an existing contract checked against its owner groups; zero means a
        ' new one checked against the user's own groups and CanEditRecords.
        If CInt(hdnContractID.Value) > 0 Then
            ' Check user is in correct group
            If objSecurityProfile.UserInSecurityGroup(hdnGroupOwnerIDList.Value) = False Then
                Response.Redirect("crm_denied.aspx")
            Else
                ' View without edit gives read-only; view with edit stays editable; no view right
                ' is denied whatever the edit right.
                If objSecurityProfile.CanViewContracts = True And objSecurityProfile.CanEditContracts = False Then
                    hdnReadonly.Value = "1"
                Else
                    If objSecurityProfile.CanViewContracts = False Then
                        Response.Redirect("crm_denied.aspx")
                    End If
                End If
            End If

        Else

            Dim strAllowedGroups As String = ""
            strAllowedGroups = objSecurityProfile.UserHasSecurityGroup()
            ' An empty group string means the user has no group, so new contracts are refused.
            If strAllowedGroups = "" Then
                Response.Redirect("crm_denied.aspx?errorid=1002")
            Else
                ' Check user is in correct group
                If objSecurityProfile.UserInSecurityGroup(strAllowedGroups) = False Then
                    Response.Redirect("crm_denied.aspx?errorid=1002")
                Else
                    If objSecurityProfile.CanEditRecords = False Then
                        Response.Redirect("crm_denied.aspx?errorid=1002")
                    End If

                End If
            End If
        End If
    End Sub

    Sub Get_ContractDetails()
        objContractDetails.ConnectionString = strConnect
        objContractDetails.ContractID = hdnContractID.Value
        ' Get_ContractDetails(1) returns True only when the record is found; otherwise the form
        ' keeps its defaults and the owner-group list is left unchanged.
        If objContractDetails.Get_ContractDetails(1) = True Then

            hdnRecordID.Value = objContractDetails.ContractID
            txtContractTitle.Value = objContractDetails.ContractTitle
            hdnContactID.Value = objContractDetails.ContactID.ToString
            hdnOrganizationID.Value = objContractDetails.OrganizationID.ToString
            ' Italic styling marks owner and signed-by fields that already hold a linked person.
            If objContractDetails.OwnerID > 0 Then txtOwner.Attributes("style") = "font-style: italic"
            hdnOwnerID.Value = objContractDetails.OwnerID
            txtOwner.Value = objContractDetails.OwnerName
            If objContractDetails.SignedByID > 0 Then txtSignedBy.Attributes("style") = "font-style: italic"
            hdnSignedByID.Value = objContractDetails.SignedByID
            txtSignedBy.Value = objContractDetails.SignedByName

            txtStartDate.Value = objDateFormatTools.DisplayFormat(objContractDetails.StartDate, True)
            txtEndDate.Value = objDateFormatTools.DisplayFormat(objContractDetails.EndDate, True)
            ' FormatCurrency and FormatPercent use the current culture; FormatPercent scales by
            ' 100, so 0.15 shows as "15.00%". Save_ContractDetails removes only "$", "," and "%"
            ' before assigning the text back.
            txtContractAmount.Value = FormatCurrency(objContractDetails.ContractAmount)
            txtContractRef.Value = objContractDetails.ContractRef
            txtPONumber.Value = objContractDetails.PONumber
            txtInvoiceNo.Value = objContractDetails.InvoiceNumber
            txtContractNo.Value = objContractDetails.ContractNum
            txtMonthlyCost.Value = FormatCurrency(objContractDetails.MonthlyCost)
            txtCurrentCost.Value = FormatCurrency(objContractDetails.CurrentCost)
            txtDiscount.Value = FormatPercent(objContractDetails.Discount)

            ' An unset date is Date.MinValue, which formats as "0001-01-01", so those boxes stay
            ' empty instead of showing year 1.
            If Format(objContractDetails.RevDate, "yyyy-MM-dd") <> "0001-01-01" Then txtReviewDate.Value = objDateFormatTools.DisplayShortFormat(objContractDetails.RevDate, True)
            If Format(objContractDetails.PriceRevDate, "yyyy-MM-dd") <> "0001-01-01" Then txtPriceRevDate.Value = objDateFormatTools.DisplayShortFormat(objContractDetails.PriceRevDate, True)
            If Format(objContractDetails.InsCertDate, "yyyy-MM-dd") <> "0001-01-01" Then txtInsCertDate.Value = objDateFormatTools.DisplayShortFormat(objContractDetails.InsCertDate, True)
            txtDescription.Text = objContractDetails.Description
            txtNotes.Text = objContractDetails.Notes
            txtTerms.Text = objContractDetails.Terms
            txtTermination.Text = objContractDetails.Termination
            txtLicense.Text = objContractDetails.License
            txtOwnership.Text = objContractDetails.Ownership
            txtWarranty.Text = objContractDetails.Warranty
            txtConfidentiality.Text = objContractDetails.Confidentiality
            txtIndemnification.Text = objContractDetails.Indemnification


            strPageTitle = objContractDetails.ContractTitle
            ' The organization takes precedence over the contact, matching the postback rebuild in
            ' Page_Load.
            If Not objContractDetails.OrganizationID.Equals(Guid.Empty) Then
                hdnGroupOwnerIDList.Value = objSecurityProfile.GetCRMRecordSecurityProfiles(1, objContractDetails.OrganizationID)
            Else
                If Not objContractDetails.ContactID.Equals(Guid.Empty) Then
                    hdnGroupOwnerIDList.Value = objSecurityProfile.GetCRMRecordSecurityProfiles(2, objContractDetails.ContactID)
                End If
            End If

        End If
    End Sub

    Sub Save_ContractDetails()

        objContractDetails.ConnectionString = strConnect
        ' Both audit fields get the current user on every save.
        objContractDetails.CreatedBy = CType(Session("HD_USER"), UserDetails).UserID
        objContractDetails.LastUpdatedBy = CType(Session("HD_USER"), UserDetails).UserID

        objContractDetails.ContractID = hdnContractID.Value
        objContractDetails.ContractTitle = txtContractTitle.Value
        ' "0" is the placeholder value the Setup_ routines insert at index 0, so choosing it
        ' clears the link to an empty GUID.
        If selContact.Items(selContact.SelectedIndex).Value = "0" Then
            objContractDetails.ContactID = Guid.Empty
        Else
            objContractDetails.ContactID = New Guid(selContact.Items(selContact.SelectedIndex).Value)
        End If
        ' Writing the chosen IDs back lets Setup_Contacts and Setup_Organizations filter and
        ' select from the new choice on this same request.
        hdnContactID.Value = objContractDetails.ContactID.ToString
        If selOrganization.Items(selOrganization.SelectedIndex).Value = "0" Then
            objContractDetails.OrganizationID = Guid.Empty
        Else
            objContractDetails.OrganizationID = New Guid(selOrganization.Items(selOrganization.SelectedIndex).Value)
        End If
        hdnOrganizationID.Value = objContractDetails.OrganizationID.ToString
        ' Owner and signed-by IDs are only assigned when numeric, so an empty hidden field keeps
        ' the object's current value.
        If IsNumeric(hdnOwnerID.Value) Then
            objContractDetails.OwnerID = hdnOwnerID.Value
        End If
        If IsNumeric(hdnSignedByID.Value) Then
            objContractDetails.SignedByID = hdnSignedByID.Value
        End If

        ' An empty date box stores Nothing, which Get_ContractDetails later shows as an empty box
        ' again.
        If Not txtStartDate.Value = "" Then
            objContractDetails.StartDate = objDateFormatTools.CorrectFormat(txtStartDate.Value, True)
        Else
            objContractDetails.StartDate = Nothing
        End If
        If Not txtEndDate.Value = "" Then
            objContractDetails.EndDate = objDateFormatTools.CorrectFormat(txtEndDate.Value, True)
        Else
            objContractDetails.EndDate = Nothing
        End If
        ' The selected index is used as the day count; Setup_NotifyDays puts value i at index i,
        ' so they match.
        objContractDetails.NotifyDays = selNotifyDays.SelectedIndex
        ' Example: "$1,250.00" becomes "1250.00" before conversion to the property's type.
        objContractDetails.ContractAmount = Replace(Replace(txtContractAmount.Value, "$", ""), ",", "")
        objContractDetails.ContractRef = txtContractRef.Value
        ' The placeholder item posts "0" as the type or status ID.
        objContractDetails.ContractTypeID = selContractType.Items(selContractType.SelectedIndex).Value
        objContractDetails.ContractStatusID = selContractStatus.Items(selContractStatus.SelectedIndex).Value
        objContractDetails.PONumber = txtPONumber.Value
        objContractDetails.InvoiceNumber = txtInvoiceNo.Value
        objContractDetails.ContractNum = txtContractNo.Value
        objContractDetails.MonthlyCost = Replace(Replace(txtMonthlyCost.Value, "$", ""), ",", "")
        objContractDetails.CurrentCost = Replace(Replace(txtCurrentCost.Value, "$", ""), ",", "")
        objContractDetails.Discount = Replace(txtDiscount.Value, "%", "")

        If Not txtReviewDate.Value = "" Then
            objContractDetails.RevDate = objDateFormatTools.CorrectFormat(txtReviewDate.Value, True)
        Else
            objContractDetails.RevDate = Nothing
        End If
        objContractDetails.RevNDays = selRevNDays.SelectedIndex

        If Not txtPriceRevDate.Value = "" Then
            objContractDetails.PriceRevDate = objDateFormatTools.CorrectFormat(txtPriceRevDate.Value, True)
        Else
            objContractDetails.PriceRevDate = Nothing
        End If
        objContractDetails.PriceRevNDays = selPriceRevNDays.SelectedIndex

        If Not txtInsCertDate.Value = "" Then
            objContractDetails.InsCertDate = objDateFormatTools.CorrectFormat(txtInsCertDate.Value, True)
        Else
            objContractDetails.InsCertDate = Nothing
        End If
        objContractDetails.InsCertNDays = selInsCertNDays.SelectedIndex

        objContractDetails.Description = txtDescription.Text
        objContractDetails.Notes = txtNotes.Text
        objContractDetails.Terms = txtTerms.Text
        objContractDetails.Termination = txtTermination.Text
        objContractDetails.License = txtLicense.Text
        objContractDetails.Ownership = txtOwnership.Text
        objContractDetails.Warranty = txtWarranty.Text
        objContractDetails.Confidentiality = txtConfidentiality.Text
        objContractDetails.Indemnification = txtIndemnification.Text

        objContractDetails.Set_ContractDetails()

        ' The ID is read back after Set_ContractDetails, so the iframes and later requests use
        ' whatever ID the save leaves.
        hdnContractID.Value = objContractDetails.ContractID

    End Sub

    Sub Setup_Contacts()
        selContact.Items.Clear()
        ' The inner join means a contact is listed only if it has at least one
        ' contact-organization link row.
        strSQL = "SELECT DISTINCT tbl_VCRMContact.ContactID, LastName + ', ' + FirstName As FullName FROM tbl_VCRMContact INNER JOIN tbl_VCRMContactOrganization ON tbl_VCRMContactOrganization.ContactID = tbl_VCRMContact.ContactID "
        Dim strRecordID As String
        ' If an organization is set, list its linked contacts; otherwise list only the current
        ' contact, which may give an empty list.
        If hdnOrganizationID.Value <> "" AndAlso hdnOrganizationID.Value <> Guid.Empty.ToString Then
            strSQL &= "WHERE tbl_VCRMContactOrganization.OrganizationID = @RecordID"
            strRecordID = hdnOrganizationID.Value
        Else
            strSQL &= "WHERE tbl_VCRMContact.ContactID = @RecordID"
            strRecordID = hdnContactID.Value
        End If
        strSQL &= " ORDER BY FullName"

        Dim db As New SqlDatabase(strConnect)
        Dim intCount As Integer = 0
        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmd, "@RecordID", DbType.String, strRecordID)
        Dim dr As SqlDataReader = db.ExecuteReader(cmd)

        Try
            While dr.Read
                ' intCount tracks the item's index while the list has no placeholder yet.
                ' Inserting the placeholder afterwards shifts positions, but the Selected flag
                ' stays with the matching item.
                selContact.Items.Add(New ListItem(CType(dr("FullName"), String), CType(dr("ContactID"), Guid).ToString))
                If hdnContactID.Value = CType(dr("ContactID"), Guid).ToString Then
                    selContact.Items(intCount).Selected = True
                End If
                intCount += 1
            End While
        Finally
            dr.Close()
        End Try
        dr = Nothing

        selContact.Items.Insert(0, New ListItem("{ Select Below }", "0"))
        If intParentTypeID = 2 Then
            selContact.Disabled = True
        End If
    End Sub

    Sub Setup_Organizations()
        selOrganization.Items.Clear()
        ' Mirrors Setup_Contacts with roles swapped: the contact, when set, decides which linked
        ' organizations are listed.
        strSQL = "SELECT DISTINCT tbl_VCRMOrganization.OrganizationID, tbl_VCRMOrganization.Name1 FROM tbl_VCRMOrganization INNER JOIN tbl_VCRMContactOrganization ON tbl_VCRMContactOrganization.OrganizationID = tbl_VCRMOrganization.OrganizationID "
        Dim strRecordID As String
        If hdnContactID.Value <> "" AndAlso hdnContactID.Value <> Guid.Empty.ToString Then
            strSQL &= "WHERE tbl_VCRMContactOrganization.ContactID = @RecordID"
            strRecordID = hdnContactID.Value
        Else
            strSQL &= "WHERE tbl_VCRMOrganization.OrganizationID = @RecordID"
            strRecordID = hdnOrganizationID.Value
        End If
        strSQL &= " ORDER BY tbl_VCRMOrganization.Name1"

        Dim db As New SqlDatabase(strConnect)
        Dim intCount As Integer = 0
        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmd, "@RecordID", DbType.String, strRecordID)
        Dim dr As SqlDataReader = db.ExecuteReader(cmd)

        Try
            While dr.Read
                selOrganization.Items.Add(New ListItem(CType(dr("Name1"), String), CType(dr("OrganizationID"), Guid).ToString))
                If hdnOrganizationID.Value = CType(dr("OrganizationID"), Guid).ToString Then
                    selOrganization.Items(intCount).Selected = True
                End If
                intCount += 1
            End While
        Finally
            dr.Close()
        End Try
        dr = Nothing

        selOrganization.Items.Insert(0, New ListItem("{ Select Below }", "0"))
        If intParentTypeID = 1 Then
            selOrganization.Disabled = True
        End If
    End Sub

    Sub Setup_ContractTypes()
        selContractType.Items.Clear()
        ' Lists every contract type in database order and selects the one matching
        ' objContractDetails.ContractTypeID.
        strSQL = "SELECT * From tbl_VCRMContractTypes "

        Dim db As New SqlDatabase(strConnect)
        Dim dr As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)
        Dim intCount As Integer = 0

        While dr.Read
            selContractType.Items.Add(New ListItem(CType(dr("ContractType"), String), CType(dr("ContractTypeID"), String)))
            If objContractDetails.ContractTypeID = CType(dr("ContractTypeID"), Integer) Then
                selContractType.Items(intCount).Selected = True
            End If
            intCount += 1
        End While
        dr.Close()
        dr = Nothing

        selContractType.Items.Insert(0, New ListItem("{ Select Below }", "0"))
    End Sub

    Sub Setup_ContractStatus()
        selContractStatus.Items.Clear()
        ' Same pattern as Setup_ContractTypes for statuses.
        strSQL = "SELECT * From tbl_VCRMContractStatus "

        Dim db As New SqlDatabase(strConnect)
        Dim dr As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)
        Dim intCount As Integer = 0

        While dr.Read
            selContractStatus.Items.Add(New ListItem(CType(dr("ContractStatus"), String), CType(dr("ContractStatusID"), String)))
            If objContractDetails.ContractStatusID = CType(dr("ContractStatusID"), Integer) Then
                selContractStatus.Items(intCount).Selected = True
            End If
            intCount += 1
        End While
        dr.Close()
        dr = Nothing

        selContractStatus.Items.Insert(0, New ListItem("{ Select Below }", "0"))
    End Sub

    Sub Setup_NotifyDays()
        selNotifyDays.Items.Clear()
        selRevNDays.Items.Clear()
        selPriceRevNDays.Items.Clear()
        selInsCertNDays.Items.Clear()

        ' Builds 101 items, 0 to 100, each at the index equal to its value, so SelectedIndex
        ' equals the day count. A stored count outside 0–100 leaves no item selected.
        For i As Integer = 0 To 100

            selNotifyDays.Items.Add(New ListItem(CType(i, String), CType(i, String)))
            selRevNDays.Items.Add(New ListItem(CType(i, String), CType(i, String)))
            selPriceRevNDays.Items.Add(New ListItem(CType(i, String), CType(i, String)))
            selInsCertNDays.Items.Add(New ListItem(CType(i, String), CType(i, String)))

            If objContractDetails.NotifyDays = i Then
                selNotifyDays.Items(i).Selected = True
            End If
            If objContractDetails.RevNDays = i Then
                selRevNDays.Items(i).Selected = True
            End If
            If objContractDetails.PriceRevNDays = i Then
                selPriceRevNDays.Items(i).Selected = True
            End If
            If objContractDetails.InsCertNDays = i Then
                selInsCertNDays.Items(i).Selected = True
            End If
        Next


    End Sub

    Sub CheckRecordLocked()
        ' This local strSQL hides the class field, so the Setup_ queries are unaffected.
        Dim strSQL As String = String.Empty
        Dim db As New SqlDatabase(strConnect)
        Dim ds As New DataSet

        ' The organization lock is checked first; an empty hidden ID skips that query.
        If hdnOrganizationID.Value <> "" Then
            strSQL = "Select RecordLockedBy From tbl_VCRMOrganization " & _
                    " WHERE (RecordLockedBy IS NOT NULL AND RecordLockedBy <> 0) AND (OrganizationID = @OrganizationID)"
        End If

        If strSQL <> "" Then
            Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
            db.AddInParameter(cmd, "@OrganizationID", DbType.String, hdnOrganizationID.Value)
            ds = db.ExecuteDataSet(cmd)
            If ds.Tables(0).Rows.Count > 0 Then
                ' Only the first row is checked. Example: RecordLockedBy 7 and current user 12
                ' gives read-only; RecordLockedBy 12 leaves the flag unchanged.
                If CInt(ds.Tables(0).Rows(0)("RecordLockedBy")) <> CType(Session("HD_USER"), UserDetails).UserID Then
                    hdnReadonly.Value = "1"
                End If
            End If
            ds.Dispose()
        End If

        ' The contact lock is queried only if the organization lock hasn't already made the page
        ' read-only.
        If hdnReadonly.Value <> "1" Then
            strSQL = ""
            If hdnContactID.Value <> "" Then
                strSQL = "Select RecordLockedBy From tbl_VCRMContact " & _
                    " WHERE (RecordLockedBy IS NOT NULL AND RecordLockedBy <> 0) AND (ContactID = @ContactID)"
            End If

            If strSQL <> "" Then
                Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
                db.AddInParameter(cmd, "@ContactID", DbType.String, hdnContactID.Value)
                ds = db.ExecuteDataSet(cmd)
                If ds.Tables(0).Rows.Count > 0 Then
                    If CInt(ds.Tables(0).Rows(0)("RecordLockedBy")) <> CType(Session("HD_USER"), UserDetails).UserID Then
                        hdnReadonly.Value = "1"
                    End If
                End If
                ds.Dispose()
            End If
        End If
    End Sub
End Class
