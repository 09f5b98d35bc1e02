Partial Public Class asset_list

    '''<summary>
    '''dgAssets control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dgAssets As Global.System.Web.UI.WebControls.DataGrid
End Class
