Option Strict On
Option Explicit On


Partial Public Class WijmoChart_Current_Load

    '''<summary>
    '''dgCallLoad control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dgCallLoad As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''divCallMsg control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divCallMsg As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''dgProblemLoad control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dgProblemLoad As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''divProblemMsg control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divProblemMsg As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''dgChangeRequestLoad control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dgChangeRequestLoad As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''divChangeRequestMsg control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divChangeRequestMsg As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
