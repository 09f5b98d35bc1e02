Partial Public Class ManageCorrespondence

    '''<summary>
    '''editor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents editor As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''hdnParentTypeID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnParentTypeID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnCorrespondenceID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnCorrespondenceID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnOrganizationID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnOrganizationID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnContactID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnContactID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnUpdateGuid control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnUpdateGuid As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnSave control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnSave As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnReadonly control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnReadonly As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnGroupOwnerIDList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnGroupOwnerIDList As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnTemplateID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnTemplateID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnSysMsg control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnSysMsg As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''plc1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents plc1 As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''tdSpacer1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tdSpacer1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''imgAttachment control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgAttachment As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''imgAttachmentSpacer control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgAttachmentSpacer As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''divButtonSurvey control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divButtonSurvey As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''selType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents selType As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''txtPerformedOn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPerformedOn As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''selCategory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents selCategory As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstHours control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstHours As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstMins control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstMins As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstSec control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstSec As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''imgStartStopClock control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgStartStopClock As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''btnTo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnTo As Global.System.Web.UI.HtmlControls.HtmlButton

    '''<summary>
    '''hdnTo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnTo As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''btnCc control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnCc As Global.System.Web.UI.HtmlControls.HtmlButton

    '''<summary>
    '''hdnCc control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnCc As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''btnBcc control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnBcc As Global.System.Web.UI.HtmlControls.HtmlButton

    '''<summary>
    '''hdnBcc control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnBcc As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''trTemplateName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trTemplateName As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''txtTemplateName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTemplateName As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtSubject control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtSubject As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''lblAttachments control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAttachments As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtHTMLDocument control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtHTMLDocument As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''VersaEditFrame control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents VersaEditFrame As Global.System.Web.UI.HtmlControls.HtmlIframe
End Class
