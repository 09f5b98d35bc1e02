Option Strict On
Option Explicit On

Partial Public Class Dashboard_Call_Load

    '''<summary>
    '''lstQueues control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstQueues As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''dgCallLoad control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dgCallLoad As Global.System.Web.UI.WebControls.DataGrid
End Class
