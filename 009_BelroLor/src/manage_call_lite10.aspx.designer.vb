Partial Public Class manage_call_lite10

    '''<summary>
    '''ltDefaultKeyLabel control.
    '''</summary>
    Protected WithEvents ltDefaultKeyLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''Form1 control.
    '''</summary>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''txtAssignmentAlertStatus control.
    '''</summary>
    Protected WithEvents txtAssignmentAlertStatus As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtTemplateID control.
    '''</summary>
    Protected WithEvents txtTemplateID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtRecordLogDate control.
    '''</summary>
    Protected WithEvents txtRecordLogDate As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtQueueID control.
    '''</summary>
    Protected WithEvents txtQueueID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnGroupID control.
    '''</summary>
    Protected WithEvents hdnGroupID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnUserID control.
    '''</summary>
    Protected WithEvents hdnUserID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnPriorityID control.
    '''</summary>
    Protected WithEvents hdnPriorityID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnKey1ID control.
    '''</summary>
    Protected WithEvents hdnKey1ID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnKey2ID control.
    '''</summary>
    Protected WithEvents hdnKey2ID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnKey3ID control.
    '''</summary>
    Protected WithEvents hdnKey3ID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnCallID control.
    '''</summary>
    Protected WithEvents hdnCallID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''divDetails control.
    '''</summary>
    Protected WithEvents divDetails As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''headerText control.
    '''</summary>
    Protected WithEvents headerText As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lstQueue control.
    '''</summary>
    Protected WithEvents lstQueue As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstSkillGroup control.
    '''</summary>
    Protected WithEvents lstSkillGroup As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstUser control.
    '''</summary>
    Protected WithEvents lstUser As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstPriority control.
    '''</summary>
    Protected WithEvents lstPriority As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstKey1 control.
    '''</summary>
    Protected WithEvents lstKey1 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstKey2 control.
    '''</summary>
    Protected WithEvents lstKey2 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstKey3 control.
    '''</summary>
    Protected WithEvents lstKey3 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''txtDueDate control.
    '''</summary>
    Protected WithEvents txtDueDate As Global.System.Web.UI.HtmlControls.HtmlInputText
End Class
