' Declares the server-side fields through which a Web Forms page reaches the controls in its
' markup, such as literals, labels, text boxes, images, a panel, iframes, div sections, hidden
' inputs, a menu control and a billing module control. When the page is built, ASP.NET assigns
' each Protected field the control with the same ID, so code in this partial class works with
' controls through these names. Hidden inputs carry state between the browser and the server
' across postbacks, and the div fields let the server show or hide sections. The one plain Date
' field lives only for one request, because a new page instance is created for each request.
Imports AlreRen.belroLor.Library.ValidationTools
Imports AlreRen.belroLor.Library
Imports System.Web.UI

Partial Public Class manage_call_rich
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Each field from here down is bound by ID to a control in the page markup. If a field's name
    ''' stops matching a control ID, the field stays Nothing, so rename both together. WithEvents
    ''' lets Handles clauses in this class attach to the control's events.
    ''' </summary>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    ''' <summary>
    ''' A Literal writes its Text into the page as given, with no enclosing tag, so any text
    ''' assigned to it becomes markup rather than displayed text.
    ''' </summary>
    Protected WithEvents Literal1 As Global.System.Web.UI.WebControls.Literal
    ''' <summary>
    ''' A hidden input's Value comes back as whatever string the browser posts. Numeric IDs, flags
    ''' and dates held in these inputs must be parsed and range-checked before use, and a missing
    ''' value must be handled.
    ''' </summary>
    Protected WithEvents hdnReadOnly As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Hidden inputs keep their Value across a postback only because the browser posts the field
    ''' back and ASP.NET loads it into Value before Page_Load runs. On a first GET request, Value
    ''' holds only what the markup sets.
    ''' </summary>
    Protected WithEvents hdnTS As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Despite the txt prefix, this field and every other txt field typed HtmlInputHidden is a
    ''' hidden input, not a visible text box. Read and write them through Value, not Text, and
    ''' expect users never to see or type into them.
    ''' </summary>
    Protected WithEvents txtTemplateID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnSaveMode As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtRecordLogDate As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtUpdateGuid As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtAssignmentAlertComments As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtDueDateNotificationComments As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnDueDateChangeNotification As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtAssignmentAlertStatus As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtReqTemplateID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnVersaAssets As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnPriorityDueDateChangedPrompt As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnFormsModule As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnPhoneRouteTemplate As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnShowContacts As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnShowKBKeySets As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnCRMModuleID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnDisplayMode As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents MB1_ As Global.AlreRen.versaMenuDN2.versaMenuControl
    ''' <summary>
    ''' Setting Visible to False on one of these div controls leaves its element and everything
    ''' inside it out of the rendered HTML. Client script that looks the element up by ID will then
    ''' find nothing, so use a style instead when script still needs the element.
    ''' </summary>
    Protected WithEvents divChildCall As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divLinkToChild As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divCalTask As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divAttachmentSpacer As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divAttachment As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divUpdateCall As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divUnreadEmail As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divArchiveSpacer As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divArchive As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divRowTemplateName As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Unlike txtTemplateID, this is a real TextBox, so its content is read through Text and comes
    ''' back as whatever the user typed.
    ''' </summary>
    Protected WithEvents txtTemplateName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblCustLabel3 As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Attributes set on this iframe are rendered on the iframe tag. The framed page is loaded by
    ''' the browser as a separate request, so it shares none of this page instance's fields.
    ''' </summary>
    Protected WithEvents VersaEditFrame As Global.System.Web.UI.HtmlControls.HtmlIframe
    Protected WithEvents divCustomSettings As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' The custom label and text box pairs from 501 to 520 share one number per pair. Keep a label
    ''' and its text box on the same number when adding or removing a pair.
    ''' </summary>
    Protected WithEvents lblCustLabel501 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtCustomText501 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblCustLabel502 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtCustomText502 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblCustLabel503 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtCustomText503 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblCustLabel504 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtCustomText504 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblCustLabel505 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtCustomText505 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblCustLabel506 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtCustomText506 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblCustLabel507 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtCustomText507 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblCustLabel508 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtCustomText508 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblCustLabel509 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtCustomText509 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblCustLabel510 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtCustomText510 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblCustLabel511 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtCustomText511 As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Labels 15 to 24, together with 1, 3, 5, 6 and 7, have no txtCustomText field with the same
    ''' number in this class, so the pairing rule above does not cover them.
    ''' </summary>
    Protected WithEvents lblCustLabel15 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCustLabel16 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCustLabel17 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCustLabel18 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCustLabel19 As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' An Image control renders an img tag and raises no server click event. Any action started
    ''' from these images therefore happens in client script, not in a Handles clause here.
    ''' </summary>
    Protected WithEvents imgSLALookup1 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents imgLinkReqOrganization As Global.System.Web.UI.WebControls.Image
    Protected WithEvents imgLinkReqContact As Global.System.Web.UI.WebControls.Image
    Protected WithEvents lblCustLabel20 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCustLabel21 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCustLabel22 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCustLabel23 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCustLabel24 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents imgSLALookup2 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents VersaEditFrameSolution As Global.System.Web.UI.HtmlControls.HtmlIframe
    Protected WithEvents lblCustLabel6 As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' A Panel renders as a div, and hiding it on the server drops all of its child controls from
    ''' the output as well.
    ''' </summary>
    Protected WithEvents pnlConf As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblcboxNotify1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblcboxNotify2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ltDefaultKeyLabel As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents ltNumTabs1 As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents ltNotifyOnClose As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents ltProblemText As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents ltQueueText As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents ltSkillGroupText As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents ltUserText As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents txtElapsedTime As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Literal3 As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents Literal4 As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCustLabel1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCustLabel5 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCustLabel7 As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Because this field is typed as the control's own class, its public members are reachable
    ''' directly from the page. Its Load event runs after this page's Load, so values it sets during
    ''' its own Load are not yet available while the page's Load runs.
    ''' </summary>
    Protected WithEvents vBillingModule As Global.BelroLor.BillingModule

#Region "Global Variables"


    ''' <summary>
    ''' Date is a value type and is never Nothing. Until assigned, it holds Date.MinValue, which a
    ''' comparison or a save will treat as a real date.
    ''' </summary>
    Dim datDateEntered As Date



#End Region

End Class
