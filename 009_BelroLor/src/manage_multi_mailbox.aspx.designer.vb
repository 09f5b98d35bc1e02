Option Strict On
Option Explicit On


Partial Public Class manage_multi_mailbox

    '''<summary>
    '''form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''hdnAdd control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnAdd As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnAlertMsg control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnAlertMsg As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnPasswordChange control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnPasswordChange As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''gvMailboxes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gvMailboxes As Global.System.Web.UI.WebControls.GridView
End Class
