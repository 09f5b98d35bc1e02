' Declares the server-side fields of a partial class derived from Page, through which its
' code-behind reaches the page's markup controls. Hidden inputs carry identifiers and flags across
' postbacks. Text boxes, list boxes and HtmlSelect lists hold the record's editable values, while
' labels and literals carry display text. Iframes, generic elements, a panel, check boxes and a
' billing module control fill out the form. ASP.NET assigns each WithEvents field when it builds
' the control tree from the markup, before the code-behind's load handlers run. Two non-control
' fields remain, a Date and a public DateFormatTools, which no control binding ever fills.
Imports System
Imports BelroLor.Data
Imports AlreRen.belroLor.Library
Imports AlreRen.belroLor.Library.DBUtils
Imports MailBee.Mime
Imports MailBee
Imports MailBee.Pop3Mail
Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Configuration.ConfigurationManager
Imports System.Web.Configuration
Imports System.Net.Configuration
Imports System.Net.Mail
Imports BelroLor.CFW
Imports System.Web.Security.Membership
Imports System.Web.Configuration.WebConfigurationManager
Imports Microsoft.Practices
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports System.Security.Cryptography
Imports Microsoft.Exchange.WebServices.Data
Imports Microsoft.Exchange.WebServices.Autodiscover
Imports Microsoft.Exchange.WebServices.Validations
Imports Spire.Doc
Imports Spire.Doc.Documents
Imports Parse
Imports Newtonsoft
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports BelroLor.Utils
Imports BelroLor.Web.Utils
Imports System.Web.Services
Imports AlreRen.belroLor.Library.StringMethods


Partial Public Class manage_call_lite
    Inherits System.Web.UI.Page


#Region "Variables"
    ''' <summary>
    ''' Each WithEvents field must share its name with a runat=server control ID in the markup
    ''' so the page can bind it. A field with no matching control stays Nothing. Because these
    ''' are WithEvents, any Handles clause on a field is moved to the new object whenever that
    ''' field is reassigned.
    ''' </summary>
    Protected WithEvents Form1 As HtmlControls.HtmlForm
    ''' <summary>
    ''' Literal renders its Text with no surrounding element, so whatever string is assigned appears
    ''' at this spot in the page output exactly as the Mode setting allows.
    ''' </summary>
    Protected WithEvents Literal1 As WebControls.Literal
    ''' <summary>
    ''' The HtmlInputHidden fields from here on hold state that the browser posts back on every
    ''' request. Their Value is always a String, and empty when nothing was set. Numeric IDs and
    ''' flags read from them must be parsed, with the empty case handled, before use.
    ''' </summary>
    Protected WithEvents hdnReadOnly As HtmlControls.HtmlInputHidden
    Protected WithEvents hdnTS As HtmlControls.HtmlInputHidden
    Protected WithEvents txtTemplateID As HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' The txt prefix does not make this a TextBox: txtCallID and txtCallPID are HtmlInputHidden,
    ''' so they are read through Value and never through Text.
    ''' </summary>
    Protected WithEvents txtCallID As HtmlControls.HtmlInputHidden
    Protected WithEvents txtCallPID As HtmlControls.HtmlInputHidden
    Protected WithEvents hdnSaveMode As HtmlControls.HtmlInputHidden
    Protected WithEvents hdnUpdate As HtmlControls.HtmlInputHidden
    Protected WithEvents seccount As HtmlControls.HtmlInputHidden
    Protected WithEvents txtRecordLogDate As HtmlControls.HtmlInputHidden
    Protected WithEvents txtUpdateGuid As HtmlControls.HtmlInputHidden
    Protected WithEvents txtAssignmentAlertComments As HtmlControls.HtmlInputHidden
    Protected WithEvents txtDueDateNotificationComments As HtmlControls.HtmlInputHidden
    Protected WithEvents hdnDueDateChangeNotification As HtmlControls.HtmlInputHidden
    Protected WithEvents txtAssignmentAlertStatus As HtmlControls.HtmlInputHidden
    Protected WithEvents txtReqTemplateID As HtmlControls.HtmlInputHidden
    Protected WithEvents hdnVersaAssets As HtmlControls.HtmlInputHidden
    Protected WithEvents hdnOverrideLoggedDate As HtmlControls.HtmlInputHidden
    Protected WithEvents hdnPriorityDueDateChangedPrompt As HtmlControls.HtmlInputHidden
    Protected WithEvents hdnFormsModule As HtmlControls.HtmlInputHidden
    Protected WithEvents hdnPhoneRouteTemplate As HtmlControls.HtmlInputHidden
    Protected WithEvents hdnShowContacts As HtmlControls.HtmlInputHidden
    Protected WithEvents hdnShowKBKeySets As HtmlControls.HtmlInputHidden
    Protected WithEvents hdnCRMModuleID As HtmlControls.HtmlInputHidden
    Protected WithEvents txtStartTime As HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' An iframe's contents form a separate document and are not posted with this form, so only
    ''' inputs inside the form, such as hidden fields, reach the server on postback.
    ''' </summary>
    Protected WithEvents txtDetails As HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Setting Visible to False on an HtmlGenericControl renders neither the element nor any of its
    ''' children, which differs from hiding it with CSS on the client.
    ''' </summary>
    Protected WithEvents divRowTemplateName As HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' On postback a TextBox restores its Text from the posted form data, so values set in code
    ''' before that point are replaced by what the browser sent.
    ''' </summary>
    Protected WithEvents txtTemplateName As WebControls.TextBox
    ''' <summary>
    ''' A Label renders as a span and is never posted back; its Text survives between requests only
    ''' through view state.
    ''' </summary>
    Protected WithEvents lblLoggedBy As WebControls.Label
    Protected WithEvents lblCustLabel4 As WebControls.Label
    ''' <summary>
    ''' With no item selected, ListBox.SelectedValue returns an empty String. In multiple-selection
    ''' mode it returns only the first selected item, so reading every selection needs a loop over
    ''' Items.
    ''' </summary>
    Protected WithEvents lstCallType As WebControls.ListBox
    Protected WithEvents lstReceivedBy As WebControls.ListBox
    ''' <summary>
    ''' The lblCustLabel numbers do not follow declaration order, so match a label to its input by
    ''' the markup rather than by its number.
    ''' </summary>
    Protected WithEvents lblCustLabel3 As WebControls.Label
    Protected WithEvents txtProblem As WebControls.TextBox
    Protected WithEvents VersaEditFrame As HtmlControls.HtmlIframe
    Protected WithEvents lblCustLabel8 As WebControls.Label
    ''' <summary>
    ''' lstQueue, lstSkillGroup, lstUser, lstPriority, the lstKey lists and lstSolutionType are
    ''' HtmlSelect, unlike the ListBox fields around them. They are read through Value and Items
    ''' rather than SelectedValue. Changing one of these types here means changing every place
    ''' that reads it.
    ''' </summary>
    Protected WithEvents lstQueue As HtmlControls.HtmlSelect
    Protected WithEvents lblCustLabel9 As WebControls.Label
    Protected WithEvents lstSkillGroup As HtmlControls.HtmlSelect
    Protected WithEvents lblCustLabel10 As WebControls.Label
    ''' <summary>
    ''' HtmlSelect.Value holds only one selected value; reading several selections means walking
    ''' Items and checking each Selected flag.
    ''' </summary>
    Protected WithEvents lstUser As HtmlControls.HtmlSelect
    Protected WithEvents lstUrgency As WebControls.ListBox
    Protected WithEvents lstRisk As WebControls.ListBox
    Protected WithEvents lblCustLabel11 As WebControls.Label
    Protected WithEvents lstPriority As HtmlControls.HtmlSelect
    Protected WithEvents lblCustLabel12 As WebControls.Label
    Protected WithEvents lstKey1 As HtmlControls.HtmlSelect
    Protected WithEvents lblCustLabel13 As WebControls.Label
    Protected WithEvents lstKey2 As HtmlControls.HtmlSelect
    Protected WithEvents lblCustLabel14 As WebControls.Label
    Protected WithEvents lstKey3 As HtmlControls.HtmlSelect
    ''' <summary>
    ''' Due and estimated-solution dates arrive as plain text. Parsing them depends on the expected
    ''' format, and empty text must be treated as no date rather than converted.
    ''' </summary>
    Protected WithEvents txtDueDate As WebControls.TextBox
    Protected WithEvents txtEstSolDate As WebControls.TextBox
    Protected WithEvents lblCustLabel25 As WebControls.Label
    Protected WithEvents lstProductType As WebControls.ListBox
    Protected WithEvents lblCustLabel26 As WebControls.Label
    Protected WithEvents lstProduct As WebControls.ListBox
    Protected WithEvents lblCustLabel27 As WebControls.Label
    Protected WithEvents lstImpact As WebControls.ListBox
    Protected WithEvents lblCustLabel28 As WebControls.Label
    Protected WithEvents lstServiceArea As WebControls.ListBox
    Protected WithEvents lblCustLabel29 As WebControls.Label
    Protected WithEvents lstSymptomCode As WebControls.ListBox
    Protected WithEvents lblCustLabel30 As WebControls.Label
    Protected WithEvents lstCauseCode As WebControls.ListBox
    ''' <summary>
    ''' Company and contact are each kept as a numeric ID plus a GUID, and the Req-prefixed fields
    ''' below repeat the same four-field pattern for a second party.
    ''' </summary>
    Protected WithEvents txtCompanyID As HtmlControls.HtmlInputHidden
    Protected WithEvents txtContactID As HtmlControls.HtmlInputHidden
    Protected WithEvents txtCompanyIDGUID As HtmlControls.HtmlInputHidden
    Protected WithEvents txtContactIDGUID As HtmlControls.HtmlInputHidden
    Protected WithEvents txtReqCompanyID As HtmlControls.HtmlInputHidden
    Protected WithEvents txtReqContactID As HtmlControls.HtmlInputHidden
    Protected WithEvents txtReqCompanyIDGUID As HtmlControls.HtmlInputHidden
    Protected WithEvents txtReqContactIDGUID As HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Browsers post nothing for an unchecked box, so on postback Checked reads False whenever the
    ''' box was left clear.
    ''' </summary>
    Protected WithEvents cboxOverride1 As HtmlControls.HtmlInputCheckBox
    Protected WithEvents txtCompanyName As WebControls.TextBox
    Protected WithEvents txtJobTitle As WebControls.TextBox
    Protected WithEvents txtFirstName As WebControls.TextBox
    Protected WithEvents txtLastName As WebControls.TextBox
    Protected WithEvents txtEmail As WebControls.TextBox
    Protected WithEvents txtPhone As WebControls.TextBox
    Protected WithEvents lblCustLabel15 As WebControls.Label
    Protected WithEvents txtDivision As WebControls.TextBox
    Protected WithEvents lblCustLabel16 As WebControls.Label
    Protected WithEvents txtDepartment As WebControls.TextBox
    Protected WithEvents lblCustLabel17 As WebControls.Label
    Protected WithEvents txtLocation As WebControls.TextBox
    Protected WithEvents lblCustLabel18 As WebControls.Label
    Protected WithEvents txtComputer As WebControls.TextBox
    Protected WithEvents lblCustLabel19 As WebControls.Label
    Protected WithEvents txtUsername As WebControls.TextBox
    ''' <summary>
    ''' An Image renders a plain img element and raises no server event; any click on it is handled
    ''' in the browser.
    ''' </summary>
    Protected WithEvents imgSLALookup1 As WebControls.Image
    Protected WithEvents txtReqCompanyName As WebControls.TextBox
    Protected WithEvents txtReqJobTitle As WebControls.TextBox
    Protected WithEvents txtReqFirstName As WebControls.TextBox
    Protected WithEvents txtReqLastName As WebControls.TextBox
    Protected WithEvents txtReqEmail As WebControls.TextBox
    Protected WithEvents txtReqPhone As WebControls.TextBox
    Protected WithEvents lblCustLabel20 As WebControls.Label
    Protected WithEvents txtReqDivision As WebControls.TextBox
    Protected WithEvents lblCustLabel21 As WebControls.Label
    Protected WithEvents txtReqDepartment As WebControls.TextBox
    Protected WithEvents lblCustLabel22 As WebControls.Label
    Protected WithEvents txtReqLocation As WebControls.TextBox
    Protected WithEvents lblCustLabel23 As WebControls.Label
    Protected WithEvents txtReqComputer As WebControls.TextBox
    Protected WithEvents lblCustLabel24 As WebControls.Label
    Protected WithEvents txtReqUsername As WebControls.TextBox
    Protected WithEvents imgSLALookup2 As WebControls.Image
    ''' <summary>
    ''' Like txtDetails, this hidden input is declared next to an iframe, and it is the field here
    ''' that can carry text to the server, since the iframe's content is not posted.
    ''' </summary>
    Protected WithEvents txtSolution As HtmlControls.HtmlInputHidden
    Protected WithEvents VersaEditFrameSolution As HtmlControls.HtmlIframe
    Protected WithEvents lblCustLabel6 As WebControls.Label
    Protected WithEvents lstSolutionType As HtmlControls.HtmlSelect
    ''' <summary>
    ''' A Panel renders as a div, and setting Visible to False drops it along with every control
    ''' inside it from the output.
    ''' </summary>
    Protected WithEvents pnlConf As WebControls.Panel
    ''' <summary>
    ''' The notify check boxes obey the same rule as cboxOverride1: an unchecked box posts nothing,
    ''' so Checked is False after postback.
    ''' </summary>
    Protected WithEvents cboxNotify1 As HtmlControls.HtmlInputCheckBox
    Protected WithEvents lblcboxNotify1 As WebControls.Label
    Protected WithEvents cboxNotify2 As HtmlControls.HtmlInputCheckBox
    Protected WithEvents lblcboxNotify2 As WebControls.Label
    Protected WithEvents ltDefaultKeyLabel As WebControls.Literal
    Protected WithEvents ltNumTabs1 As WebControls.Literal
    Protected WithEvents ltNotifyOnClose As WebControls.Literal
    Protected WithEvents ltProblemText As WebControls.Literal
    Protected WithEvents ltQueueText As WebControls.Literal
    Protected WithEvents ltSkillGroupText As WebControls.Literal
    Protected WithEvents ltUserText As WebControls.Literal
    ''' <summary>
    ''' Elapsed time is free text in a TextBox, so any arithmetic on it needs parsing first, with
    ''' the empty case handled.
    ''' </summary>
    Protected WithEvents txtElapsedTime As WebControls.TextBox
    Protected WithEvents Literal3 As WebControls.Literal
    Protected WithEvents Literal4 As WebControls.Literal
    Protected WithEvents Label2 As WebControls.Label
    Protected WithEvents lblCustLabel1 As WebControls.Label
    Protected WithEvents lblCustLabel5 As WebControls.Label
    Protected WithEvents lblCustLabel7 As WebControls.Label
    ''' <summary>
    ''' ActionsFrame is a generic server element whose attributes, visibility and children can all
    ''' be set from code.
    ''' </summary>
    Protected WithEvents ActionsFrame As HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' BillingModule is not a System.Web type, so the markup has to register that control, and its
    ''' ID must be vBillingModule for this field to be filled.
    ''' </summary>
    Protected WithEvents vBillingModule As BillingModule

    ''' <summary>
    ''' Holds Date.MinValue until assigned, so an unassigned value must not be shown or saved as
    ''' a logged date.
    ''' </summary>
    Dim datDateEntered As Date


    ''' <summary>
    ''' Unlike the fields above, oDateFormat is Public and bound to no control. It stays Nothing
    ''' until code assigns it, so any use before then throws a NullReferenceException.
    ''' </summary>
    Public oDateFormat As DateFormatTools
#End Region
End Class
