' Serves the sheet page by first requiring a licensed module and a passing security check, then
' working out which template, record, sheet and instance the page is about. On the first request
' those values come from the query string. On postbacks they come back from hidden fields, which
' the end of Page_Load refills every time, so the hidden fields carry the page's state between
' requests. A nonzero sheet id must match a stored sheet or the user is sent to the denied page,
' and the sheet id also decides which button bar is visible.
Imports System.Web.UI

Public Class versaSheetMain
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Supplies the connection string for the security check and for the template and sheet
    ''' lookups.
    ''' </summary>
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    ''' <summary>
    ''' RunCheck must succeed before UserID holds the current user.
    ''' </summary>
    Dim oSecurityCheck As New SecurityCheck
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim bIsExistingSheet As Boolean = False
        Dim intUserID As Integer = 0
        Dim intTemplateID As Integer = 0
        Dim intRecordID As Integer = 0
        Dim intRecordTypeID As Integer = 0
        Dim intSeqNum As Integer = 0
        Dim intSheetID As Integer = 0
        Dim strSheetName As String = String.Empty
        Dim intInstanceID As Integer = 0
        Dim strOrgID As String = String.Empty
        Dim strContactID As String = String.Empty
        'make sure we have a valid license for this module
        Dim bHasModule As Boolean = False
        ' The module check runs only when the license key check passes, so a failed key leaves
        ' bHasModule False and leads to the redirect below.
        Dim oAppLicense As New AlreRen.belroLor.Library.ApplicationLicense
        oAppLicense.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        If oAppLicense.CheckLicenseKey("") Then
            bHasModule = oAppLicense.CheckModule(AlreRen.belroLor.Library.ApplicationLicense.BELROLOR_MODULES.VERSASHEET)
        End If
        oAppLicense = Nothing
        If bHasModule = False Then
            ' Response.Redirect with one argument ends the response, so nothing below runs for an
            ' unlicensed module.
            Response.Redirect("../../LicenseRestriction.aspx?moduleid=11")
        End If
        'get the current userid
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        If oSecurityCheck.RunCheck Then
            intUserID = oSecurityCheck.UserID
        Else
            ' The -1 is stored only briefly, because the redirect ends the request.
            intUserID = -1
            Response.Redirect("../../denied.aspx")
        End If
        ' Query-string values are read only on the first request; postbacks rebuild the same
        ' values from the hidden fields in the Else branch.
        If Page.IsPostBack = False Then
            ' The loaded control is cast to versaMenuControl so its XML source and empty role can
            ' be set before it goes into plc1.
            Dim oVM As UserControl = CType(LoadControl("~/Controls/versaMenu/VersaMenuControl.ascx"), UserControl)

            CType(oVM, AlreRen.versaMenuDN2.versaMenuControl).xmlsrc = "menus\versaSheet_Menu.xml"
            CType(oVM, AlreRen.versaMenuDN2.versaMenuControl).role = ""
            oVM.ID = "VM1"
            oVM.Visible = True
            plc1.Controls.Add(oVM)
            oVM = Nothing
            ' Each numeric parameter falls back to 0 when it is missing or not numeric; IsNumeric
            ' also accepts decimals, which CInt rounds, so "4.6" becomes 5.
            If IsNumeric(Request.QueryString("reqtemplateid")) Then
                intTemplateID = CInt(Request.QueryString("reqtemplateid"))
            Else
                intTemplateID = 0
            End If
            If IsNumeric(Request.QueryString("recordid")) Then
                intRecordID = CInt(Request.QueryString("recordid"))
            Else
                intRecordID = 0
            End If
            If IsNumeric(Request.QueryString("recordtypeid")) Then
                intRecordTypeID = CInt(Request.QueryString("recordtypeid"))
            Else
                intRecordTypeID = 0
            End If
            If IsNumeric(Request.QueryString("seqnum")) Then
                intSeqNum = CInt(Request.QueryString("seqnum"))
            Else
                intSeqNum = 0
            End If
            If IsNumeric(Request.QueryString("sheetid")) Then
                intSheetID = CInt(Request.QueryString("sheetid"))
            Else
                intSheetID = 0  'new sheet...no save yet
            End If
            If IsNumeric(Request.QueryString("instanceid")) Then
                intInstanceID = CInt(Request.QueryString("instanceid"))
            Else
                intInstanceID = 0
            End If
            strOrgID = Request.QueryString("organizationid")
            strContactID = Request.QueryString("contactid")
            ' A failed template lookup leaves hdnTemplateName as it was.
            If intTemplateID > 0 Then
                Dim oTemplate As New AlreRen.belroLor.Library.versaSheetTemplateDetails
                oTemplate.ConnectionString = oGlobalSettings.ConnectionString
                oTemplate.SheetTemplateID = intTemplateID
                If oTemplate.GetSheetTemplateDetails = True Then
                    hdnTemplateName.Value = oTemplate.SheetTemplateName
                End If
                oTemplate = Nothing
            End If
        Else
            ' TryParse leaves 0 when a hidden field is empty or not a number, which matches the
            ' query-string defaults.
            Integer.TryParse(Me.hdnTemplateID.Value, intTemplateID)
            Integer.TryParse(Me.hdnRecordID.Value, intRecordID)
            Integer.TryParse(Me.hdnRecordTypeID.Value, intRecordTypeID)
            Integer.TryParse(Me.hdnSeqNum.Value, intSeqNum)
            Integer.TryParse(Me.hdnSheetID.Value, intSheetID)
            Integer.TryParse(Me.hdnInstanceID.Value, intInstanceID)
            strOrgID = Me.hdnOrganizationID.Value
            strContactID = Me.hdnContactID.Value
        End If
        ' Zero shows the template bar, and any other value shows the sheet bar, so a negative id
        ' shows the sheet bar but skips the lookup below.
        If intSheetID = 0 Then
            buttonbarTemplates.Visible = True
            divbuttonbar.Visible = False
        Else
            buttonbarTemplates.Visible = False
            divbuttonbar.Visible = True
        End If
        If intSheetID > 0 Then
            Dim oSheet As New AlreRen.belroLor.Library.versaSheetDetails
            oSheet.ConnectionString = oGlobalSettings.ConnectionString
            ' The sheet only counts as existing when record, record type, sheet and instance all
            ' match together.
            If oSheet.GetSheetDetails(intRecordID, intRecordTypeID, intSheetID, intInstanceID) = True Then
                bIsExistingSheet = True
                strSheetName = oSheet.SheetName
            End If
            oSheet = Nothing
            If bIsExistingSheet = False Then
                Response.Redirect("../../denied.aspx")
            End If
        End If

        ' All values are written back on every request so the next postback can recover them.
        Me.hdnUserID.Value = intUserID.ToString
        Me.hdnRecordID.Value = intRecordID.ToString
        Me.hdnRecordTypeID.Value = intRecordTypeID.ToString
        Me.hdnSeqNum.Value = intSeqNum.ToString
        Me.hdnTemplateID.Value = intTemplateID.ToString
        Me.hdnSheetID.Value = intSheetID.ToString
        Me.hdnSheetName.Value = strSheetName
        Me.hdnInstanceID.Value = intInstanceID.ToString
        Me.hdnOrganizationID.Value = strOrgID
        Me.hdnContactID.Value = strContactID

        ' Binding runs after the hidden fields are set, so page binding expressions see the final
        ' values.
        Page.DataBind()

    End Sub

End Class
