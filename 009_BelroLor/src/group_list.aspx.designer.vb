Option Strict On
Option Explicit On


Partial Public Class group_list
    
    '''<summary>
    '''dgGroups control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dgGroups As Global.System.Web.UI.WebControls.DataGrid
End Class
