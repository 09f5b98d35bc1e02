Partial Public Class manage_tagroute_rule

    '''<summary>
    '''Form1 control.
    '''</summary>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''hdnSave control.
    '''</summary>
    Protected WithEvents hdnSave As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnRuleID control.
    '''</summary>
    Protected WithEvents hdnRuleID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnEditTaskID control.
    '''</summary>
    Protected WithEvents hdnEditTaskID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnDeleteTaskID control.
    '''</summary>
    Protected WithEvents hdnDeleteTaskID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnCallTemplateID control.
    '''</summary>
    Protected WithEvents hdnCallTemplateID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''tab2 control.
    '''</summary>
    Protected WithEvents tab2 As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''txtName control.
    '''</summary>
    Protected WithEvents txtName As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''cbApplyRule control.
    '''</summary>
    Protected WithEvents cbApplyRule As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''cbOpenConfirmation control.
    '''</summary>
    Protected WithEvents cbOpenConfirmation As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txtCallTag control.
    '''</summary>
    Protected WithEvents txtCallTag As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''lstCallTemplate control.
    '''</summary>
    Protected WithEvents lstCallTemplate As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''ScriptManager1 control.
    '''</summary>
    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager

    '''<summary>
    '''UpdatePanel1 control.
    '''</summary>
    Protected WithEvents UpdatePanel1 As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''lstTaskTemplate control.
    '''</summary>
    Protected WithEvents lstTaskTemplate As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''txtTaskTagStart control.
    '''</summary>
    Protected WithEvents txtTaskTagStart As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtTaskRepeaterStart control.
    '''</summary>
    Protected WithEvents txtTaskRepeaterStart As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtTaskTagEnd control.
    '''</summary>
    Protected WithEvents txtTaskTagEnd As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtTaskRepeaterEnd control.
    '''</summary>
    Protected WithEvents txtTaskRepeaterEnd As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''lstTaskRelativeTo control.
    '''</summary>
    Protected WithEvents lstTaskRelativeTo As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''txtTaskRelativeTime control.
    '''</summary>
    Protected WithEvents txtTaskRelativeTime As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''btnAddTask control.
    '''</summary>
    Protected WithEvents btnAddTask As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''gvTaskList control.
    '''</summary>
    Protected WithEvents gvTaskList As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''btnDeleteTask control.
    '''</summary>
    Protected WithEvents btnDeleteTask As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnOK control.
    '''</summary>
    Protected WithEvents btnOK As Global.System.Web.UI.HtmlControls.HtmlInputButton
End Class
