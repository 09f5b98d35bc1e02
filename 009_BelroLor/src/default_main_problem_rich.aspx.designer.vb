Option Strict On
Option Explicit On


Partial Public Class manage_problem_rich

    '''<summary>
    '''hdnProblemID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnProblemID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtDetails control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDetails As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtProblem control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtProblem As Global.System.Web.UI.WebControls.TextBox

End Class
