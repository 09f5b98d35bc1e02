' Declares the server-side controls of a Web Forms page as fields of a partial class that inherits
' Page, along with two plain fields for a date and a date-formatting helper. When the page is
' built from its markup, each control whose ID matches a field name is assigned to that field, so
' page code can read and set labels, text boxes, hidden inputs, panels and frames through these
' names.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Management
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Data.Common
Imports AlreRen.belroLor.Library
Imports System.Net.Mail
Imports MailBee.Global
Imports AlreRen.versaMenuDN2
Imports System.Web.HttpApplication
Partial Class manage_changerequest_rich
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' WithEvents lets methods of this class attach to a control's events with a Handles clause,
    ''' and the Protected access lets the page class generated from the markup assign the control
    ''' instance. Literal controls write their Text into the response without a wrapping element.
    ''' </summary>
    Protected WithEvents ltDefaultKeyLabel As System.Web.UI.WebControls.Literal
    Protected WithEvents ltChangeRequestText As System.Web.UI.WebControls.Literal
    Protected WithEvents ltQueueText As System.Web.UI.WebControls.Literal
    Protected WithEvents ltSkillGroupText As System.Web.UI.WebControls.Literal
    Protected WithEvents ltUserText As System.Web.UI.WebControls.Literal
    Protected WithEvents ltNotifyOnClose As System.Web.UI.WebControls.Literal
    ''' <summary>
    ''' Web Forms allows only one server-side form per page, and every posted control value below
    ''' travels through it.
    ''' </summary>
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents Literal1 As System.Web.UI.WebControls.Literal
    ''' <summary>
    ''' Hidden inputs send their Value back with each postback, and it is restored on the server
    ''' before event handlers run. This carries state between browser and server across requests,
    ''' and page script in the browser can change the value before it is sent.
    ''' </summary>
    Protected WithEvents hdnReadOnly As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnSaving As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnTS As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtTemplateID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnChangeRequestID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtChangeRequestPID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnSaveMode As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnUpdate As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents seccount As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtRecordLogDate As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtUpdateGuid As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtAssignmentAlertComments As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtDueDateNotificationComments As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnDueDateChangeNotification As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtAssignmentAlertStatus As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtReqTemplateID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnVersaAssets As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnOverrideLoggedDate As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnPriorityDueDateChangedPrompt As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnFormsModule As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnCRMModuleID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnDisplayMode As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' This control's type comes from the imported AlreRen.versaMenuDN2 namespace.
    ''' </summary>
    Protected WithEvents MB1_ As AlreRen.versaMenuDN2.versaMenuControl
    ''' <summary>
    ''' Generic HTML elements marked runat="server" expose Visible, so page code can drop a whole
    ''' section from the output by setting it to False.
    ''' </summary>
    Protected WithEvents divChildChangeRequest As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divLinkToChild As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divAttachmentSpacer As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divAttachment As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divCalTask As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divUpdateChangeRequest As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divUnreadEmail As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divArchiveSpacer As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divArchive As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtDetails As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents divRowTemplateName As System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' TextBox values also come back from the posted form on each postback, so text typed by the
    ''' user replaces whatever was set before.
    ''' </summary>
    Protected WithEvents txtTemplateName As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtChangeRequest As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblCustLabel3 As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Page code can set an iframe's Src and other attributes on the server before it is rendered.
    ''' </summary>
    Protected WithEvents VersaEditFrame As System.Web.UI.HtmlControls.HtmlIframe
    Protected WithEvents divCustomSettings As System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Labels and text boxes 501 through 509 come in pairs that share a numeric suffix, and that
    ''' suffix is how each label is matched to its box.
    ''' </summary>
    Protected WithEvents lblCustLabel501 As System.Web.UI.WebControls.Label
    Protected WithEvents txtCustomText501 As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblCustLabel502 As System.Web.UI.WebControls.Label
    Protected WithEvents txtCustomText502 As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblCustLabel503 As System.Web.UI.WebControls.Label
    Protected WithEvents txtCustomText503 As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblCustLabel504 As System.Web.UI.WebControls.Label
    Protected WithEvents txtCustomText504 As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblCustLabel505 As System.Web.UI.WebControls.Label
    Protected WithEvents txtCustomText505 As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblCustLabel506 As System.Web.UI.WebControls.Label
    Protected WithEvents txtCustomText506 As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblCustLabel507 As System.Web.UI.WebControls.Label
    Protected WithEvents txtCustomText507 As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblCustLabel508 As System.Web.UI.WebControls.Label
    Protected WithEvents txtCustomText508 As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblCustLabel509 As System.Web.UI.WebControls.Label
    Protected WithEvents txtCustomText509 As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' These are further server-side iframes like VersaEditFrame, each named with its own suffix.
    ''' </summary>
    Protected WithEvents VersaEditFrameBIA As System.Web.UI.HtmlControls.HtmlIframe
    Protected WithEvents VersaEditFrameTR As System.Web.UI.HtmlControls.HtmlIframe
    Protected WithEvents VersaEditFrameJ As System.Web.UI.HtmlControls.HtmlIframe
    Protected WithEvents VersaEditFramePIR As System.Web.UI.HtmlControls.HtmlIframe
    ''' <summary>
    ''' A class-level Dim is Private. Because DateTime is a value type, this field holds
    ''' DateTime.MinValue until it is assigned. A new page instance is created for each request, so
    ''' the value does not carry over to the next postback.
    ''' </summary>
    Dim datDateEntered As DateTime
    ''' <summary>
    ''' This field is Nothing until some code assigns it, so calling any of its members before then
    ''' throws a NullReferenceException.
    ''' </summary>
    Public oDateFormat As DateFormatTools
End Class
