' Declares the per-request state of an ASP.NET page class: integer fields that start at zero,
' Boolean flags that start False, strings that start empty, a set of library detail and helper
' objects, and protected WithEvents references to the page's hidden inputs, literals, labels, text
' boxes, divs and inline frame. ASP.NET builds a new page instance for each request, so every
' field here begins again from its initial value on each request. Values that must survive a
' postback therefore have to travel in controls such as the hidden inputs. The constructor body is
' empty, so all setup shown comes from the field initializers.
Imports System.Data.SqlClient

Partial Public Class manage_problem_rich
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' A Dim at class level declares a Private field, so these fields are visible only inside this
    ''' class and its other partial parts.
    ''' </summary>
    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Evaluated while the page instance is being constructed, before any page event handler runs,
    ''' so the setting is read again on every request.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' The integer fields in this block all start at 0, so code that reads one before assigning it
    ''' gets 0 rather than a stored value.
    ''' </summary>
    Dim intRegionID As Integer = 0
    Dim intSiteID As Integer = 0
    ''' <summary>
    ''' The Boolean fields in this block start False, and the string fields start empty, on every
    ''' request.
    ''' </summary>
    Dim blnPriorityDueDateChangedPrompt As Boolean = False
    Dim intEmailRequestors As Integer = 0
    Dim intListValue As Integer = 0
    Dim intProblemID As Integer = 0
    Dim intProblemPID As Integer = 0
    Dim intProblemTypeID As Integer = 0
    Dim intReceivedByID As Integer = 0
    Dim intUrgencyID As Integer = 0
    Dim intRiskID As Integer = 0
    Dim intProductTypeID As Integer = 0
    Dim intProductID As Integer = 0
    Dim intImpactID As Integer = 0
    Dim intServiceAreaID As Integer = 0
    Dim intSymptomCodeID As Integer = 0
    Dim intCauseCodeID As Integer = 0
    Dim intRootCauseDeterminedByID As Integer = 0
    Dim intRootCauseCodeID As Integer = 0
    Dim intWorkaroundCreatedByID As Integer = 0
    Dim intWorkaroundCategoryID As Integer = 0
    Dim intPriorityID As Integer = 0
    Dim intSolutionTypeID As Integer = 0
    Dim intQueueID As Integer = 0
    Dim intSkillGroupID As Integer = 0
    Dim intUserID As Integer = 0
    Dim intUpdate As Integer = 0
    Dim intHDUserID As Integer = 0
    Dim strHDUserFullName As String = String.Empty
    Dim intMode As Integer = 0
    Dim intActionID As Integer = 0
    Dim strActionDesc As String = String.Empty
    Dim intKey1 As Integer = 0
    Dim intKey2 As Integer = 0
    Dim intKey3 As Integer = 0
    Dim blnDueDateChange As Boolean = False
    Dim blnEstSolDateChange As Boolean = False
    Dim blnNewProblem As Boolean = False
    Dim strReadOnly As String = String.Empty
    Dim strGeoLocation As String = String.Empty

    ''' <summary>
    ''' Each New creates its own object when the page instance is built, so the two problem detail
    ''' fields refer to two different instances.
    ''' </summary>
    Dim oProblemDetails1 As New AlreRen.belroLor.Library.ProblemDetails
    Dim oProblemDetails2 As New AlreRen.belroLor.Library.ProblemDetails
    Dim oQueueDetails1 As New AlreRen.belroLor.Library.QueueDetails
    Dim oProblemTemplateDetails As New AlreRen.belroLor.Library.ProblemTemplateDetails
    Dim oUserDetails As New AlreRen.belroLor.Library.UserDetails

    ''' <summary>
    ''' The only field with an explicit Private modifier and an underscore prefix. It starts empty
    ''' on each request.
    ''' </summary>
    Private _strDefaultTab As String = String.Empty

    ''' <summary>
    ''' These objects are constructed together with the page, so their constructors run on every
    ''' request, whether or not that request uses them.
    ''' </summary>
    Dim oUtils1 As New AlreRen.belroLor.Library.utils1
    Dim oSystemTools As New AlreRen.belroLor.Library.SystemTools
    Dim oSecurityCheck As New SecurityCheck
    Dim oSecurityProfile As New AlreRen.belroLor.Library.SecurityProfile
    Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

    ''' <summary>
    ''' ASP.NET assigns each WithEvents field the server control from the markup that has the same
    ''' ID. A field with no matching control stays Nothing. WithEvents also lets Handles clauses in
    ''' the class attach to the control's events.
    ''' </summary>
    Protected WithEvents ltDefaultKeyLabel As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents ltProblemText As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents ltQueueText As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents ltSkillGroupText As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents ltUserText As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents ltNotifyOnClose As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents Literal1 As Global.System.Web.UI.WebControls.Literal
    ''' <summary>
    ''' Hidden inputs post their values back with the form, so they can carry values from one
    ''' request to the next. The fields above cannot, because the page instance is rebuilt each
    ''' time.
    ''' </summary>
    Protected WithEvents hdnReadOnly As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnTS As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtTemplateID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnSaveMode As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtUpdateGuid As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtAssignmentAlertComments As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtDueDateNotificationComments As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnDueDateChangeNotification As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtAssignmentAlertStatus As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtReqTemplateID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnVersaAssets As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnPriorityDueDateChangedPrompt As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnFormsModule As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnCRMModuleID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnDisplayMode As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents MB1_ As Global.AlreRen.versaMenuDN2.versaMenuControl
    Protected WithEvents divChildProblem As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divLinkToChild As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divCalTask As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divUpdateProblem As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divUnreadEmail As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divArchiveSpacer As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divArchive As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divRowTemplateName As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtTemplateName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblCustLabel3 As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' A server-side reference to an inline frame, so code can set its attributes before the page
    ''' renders.
    ''' </summary>
    Protected WithEvents VersaEditFrame As Global.System.Web.UI.HtmlControls.HtmlIframe
    Protected WithEvents divCustomSettings As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' The custom labels and text boxes below are numbered from 501 upward, and each label is
    ''' followed by the text box with the same number.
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

    ''' <summary>
    ''' Visual Basic runs the field initializers above inside this constructor, after the base Page
    ''' constructor, so this empty body still performs all of that setup.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
