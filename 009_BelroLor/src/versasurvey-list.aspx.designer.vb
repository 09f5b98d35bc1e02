Option Strict On
Option Explicit On


Partial Public Class versasurvey_list

    '''<summary>
    '''dgSurveys control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dgSurveys As Global.System.Web.UI.WebControls.DataGrid
End Class
