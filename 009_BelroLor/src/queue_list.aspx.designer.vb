Partial Public Class queue_list

    '''<summary>
    '''dgQueues control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dgQueues As Global.System.Web.UI.WebControls.DataGrid
End Class
