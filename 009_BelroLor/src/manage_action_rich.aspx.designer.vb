Partial Public Class manage_action_rich

    '''<summary>
    '''LiteralTitle control.
    '''</summary>
    Protected WithEvents LiteralTitle As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''Form1 control.
    '''</summary>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''hdnReadOnly control.
    '''</summary>
    Protected WithEvents hdnReadOnly As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtRecordID control.
    '''</summary>
    Protected WithEvents txtRecordID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtRecordTypeID control.
    '''</summary>
    Protected WithEvents txtRecordTypeID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtTemplateID control.
    '''</summary>
    Protected WithEvents txtTemplateID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtTaskID control.
    '''</summary>
    Protected WithEvents txtTaskID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnAttActionCount control.
    '''</summary>
    Protected WithEvents hdnAttActionCount As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnSaveMode control.
    '''</summary>
    Protected WithEvents hdnSaveMode As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnNew control.
    '''</summary>
    Protected WithEvents hdnNew As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnDisplayMode control.
    '''</summary>
    Protected WithEvents hdnDisplayMode As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''MB1_ control.
    '''</summary>
    Protected WithEvents MB1_ As Global.AlreRen.versaMenuDN2.versaMenuControl

    '''<summary>
    '''divGotoCallButton control.
    '''</summary>
    Protected WithEvents divGotoCallButton As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divCalTask control.
    '''</summary>
    Protected WithEvents divCalTask As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divAttachmentSpacer control.
    '''</summary>
    Protected WithEvents divAttachmentSpacer As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divAttachment control.
    '''</summary>
    Protected WithEvents divAttachment As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divUpdateTask control.
    '''</summary>
    Protected WithEvents divUpdateTask As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divUnreadEmail control.
    '''</summary>
    Protected WithEvents divUnreadEmail As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divArchiveSpacer control.
    '''</summary>
    Protected WithEvents divArchiveSpacer As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divArchive control.
    '''</summary>
    Protected WithEvents divArchive As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''spanWorkflowTask control.
    '''</summary>
    Protected WithEvents spanWorkflowTask As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtDetails control.
    '''</summary>
    Protected WithEvents txtDetails As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''divRowTemplateName control.
    '''</summary>
    Protected WithEvents divRowTemplateName As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtTemplateName control.
    '''</summary>
    Protected WithEvents txtTemplateName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtTitle control.
    '''</summary>
    Protected WithEvents txtTitle As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''VersaEditFrame control.
    '''</summary>
    Protected WithEvents VersaEditFrame As Global.System.Web.UI.HtmlControls.HtmlIframe

    '''<summary>
    '''lblLoggedBy control.
    '''</summary>
    Protected WithEvents lblLoggedBy As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lstActionType control.
    '''</summary>
    Protected WithEvents lstActionType As Global.System.Web.UI.WebControls.ListBox

    '''<summary>
    '''lstStatus control.
    '''</summary>
    Protected WithEvents lstStatus As Global.System.Web.UI.WebControls.ListBox

    '''<summary>
    '''lstPercentComplete control.
    '''</summary>
    Protected WithEvents lstPercentComplete As Global.System.Web.UI.WebControls.ListBox

    '''<summary>
    '''lstRisk control.
    '''</summary>
    Protected WithEvents lstRisk As Global.System.Web.UI.WebControls.ListBox

    '''<summary>
    '''txtDueDate control.
    '''</summary>
    Protected WithEvents txtDueDate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblCustLabel1 control.
    '''</summary>
    Protected WithEvents lblCustLabel1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lstActionCustom1 control.
    '''</summary>
    Protected WithEvents lstActionCustom1 As Global.System.Web.UI.WebControls.ListBox

    '''<summary>
    '''lblCustLabel2 control.
    '''</summary>
    Protected WithEvents lblCustLabel2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lstActionCustom2 control.
    '''</summary>
    Protected WithEvents lstActionCustom2 As Global.System.Web.UI.WebControls.ListBox

    '''<summary>
    '''lblCustLabel3 control.
    '''</summary>
    Protected WithEvents lblCustLabel3 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lstActionCustom3 control.
    '''</summary>
    Protected WithEvents lstActionCustom3 As Global.System.Web.UI.WebControls.ListBox

    '''<summary>
    '''cboxCustom1 control.
    '''</summary>
    Protected WithEvents cboxCustom1 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''cboxActionNotification control.
    '''</summary>
    Protected WithEvents cboxActionNotification As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

    '''<summary>
    '''cboxIncludeAttachments control.
    '''</summary>
    Protected WithEvents cboxIncludeAttachments As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

    '''<summary>
    '''txtCompanyID control.
    '''</summary>
    Protected WithEvents txtCompanyID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtContactID control.
    '''</summary>
    Protected WithEvents txtContactID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtCompanyIDGUID control.
    '''</summary>
    Protected WithEvents txtCompanyIDGUID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtContactIDGUID control.
    '''</summary>
    Protected WithEvents txtContactIDGUID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''lstDistributionGroup control.
    '''</summary>
    Protected WithEvents lstDistributionGroup As Global.System.Web.UI.WebControls.ListBox

    '''<summary>
    '''txtCompanyName control.
    '''</summary>
    Protected WithEvents txtCompanyName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtJobTitle control.
    '''</summary>
    Protected WithEvents txtJobTitle As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtFirstName control.
    '''</summary>
    Protected WithEvents txtFirstName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtLastName control.
    '''</summary>
    Protected WithEvents txtLastName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtEmail control.
    '''</summary>
    Protected WithEvents txtEmail As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtPhone control.
    '''</summary>
    Protected WithEvents txtPhone As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblCustLabel15 control.
    '''</summary>
    Protected WithEvents lblCustLabel15 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtDivision control.
    '''</summary>
    Protected WithEvents txtDivision As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblCustLabel16 control.
    '''</summary>
    Protected WithEvents lblCustLabel16 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtDepartment control.
    '''</summary>
    Protected WithEvents txtDepartment As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblCustLabel17 control.
    '''</summary>
    Protected WithEvents lblCustLabel17 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtLocation control.
    '''</summary>
    Protected WithEvents txtLocation As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblCustLabel18 control.
    '''</summary>
    Protected WithEvents lblCustLabel18 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtComputer control.
    '''</summary>
    Protected WithEvents txtComputer As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblCustLabel19 control.
    '''</summary>
    Protected WithEvents lblCustLabel19 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtUsername control.
    '''</summary>
    Protected WithEvents txtUsername As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''imgSLALookup1 control.
    '''</summary>
    Protected WithEvents imgSLALookup1 As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''txtNotes control.
    '''</summary>
    Protected WithEvents txtNotes As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtResolution control.
    '''</summary>
    Protected WithEvents txtResolution As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''VersaEditFrameNotes control.
    '''</summary>
    Protected WithEvents VersaEditFrameNotes As Global.System.Web.UI.HtmlControls.HtmlIframe

    '''<summary>
    '''VersaEditFrameResolution control.
    '''</summary>
    Protected WithEvents VersaEditFrameResolution As Global.System.Web.UI.HtmlControls.HtmlIframe

    '''<summary>
    '''txtReasonForRejection control.
    '''</summary>
    Protected WithEvents txtReasonForRejection As Global.System.Web.UI.HtmlControls.HtmlTextArea

    '''<summary>
    '''txtTrigger1 control.
    '''</summary>
    Protected WithEvents txtTrigger1 As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''hdnTrigger1RelTo control.
    '''</summary>
    Protected WithEvents hdnTrigger1RelTo As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnTrigger1RelTime control.
    '''</summary>
    Protected WithEvents hdnTrigger1RelTime As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtRecipients1 control.
    '''</summary>
    Protected WithEvents txtRecipients1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtTrigger2 control.
    '''</summary>
    Protected WithEvents txtTrigger2 As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''hdnTrigger2RelTo control.
    '''</summary>
    Protected WithEvents hdnTrigger2RelTo As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnTrigger2RelTime control.
    '''</summary>
    Protected WithEvents hdnTrigger2RelTime As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtRecipients2 control.
    '''</summary>
    Protected WithEvents txtRecipients2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtTrigger3 control.
    '''</summary>
    Protected WithEvents txtTrigger3 As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''hdnTrigger3RelTo control.
    '''</summary>
    Protected WithEvents hdnTrigger3RelTo As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnTrigger3RelTime control.
    '''</summary>
    Protected WithEvents hdnTrigger3RelTime As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtRecipients3 control.
    '''</summary>
    Protected WithEvents txtRecipients3 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtTrigger4 control.
    '''</summary>
    Protected WithEvents txtTrigger4 As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''hdnTrigger4RelTo control.
    '''</summary>
    Protected WithEvents hdnTrigger4RelTo As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnTrigger4RelTime control.
    '''</summary>
    Protected WithEvents hdnTrigger4RelTime As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtRecipients4 control.
    '''</summary>
    Protected WithEvents txtRecipients4 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtTrigger5 control.
    '''</summary>
    Protected WithEvents txtTrigger5 As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''hdnTrigger5RelTo control.
    '''</summary>
    Protected WithEvents hdnTrigger5RelTo As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnTrigger5RelTime control.
    '''</summary>
    Protected WithEvents hdnTrigger5RelTime As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtRecipients5 control.
    '''</summary>
    Protected WithEvents txtRecipients5 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''vCallActionBillingModule control.
    '''</summary>
    Protected WithEvents vCallActionBillingModule As Global.BelroLor.ActionBillingModule
End Class
