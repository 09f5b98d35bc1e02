Option Strict On
Option Explicit On


Partial Public Class tagroutingrule_list

    '''<summary>
    '''dgRules control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dgRules As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''sysroute control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sysroute As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''ruleRowIndex control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ruleRowIndex As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''ruleid control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ruleid As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''rulename control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rulename As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''ruleorder control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ruleorder As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''swapruleid control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents swapruleid As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''swapruleorder control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents swapruleorder As Global.System.Web.UI.HtmlControls.HtmlInputHidden
End Class
