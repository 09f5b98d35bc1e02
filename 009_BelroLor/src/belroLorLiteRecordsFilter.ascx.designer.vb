Option Strict On
Option Explicit On


Partial Public Class belroLorLiteRecordsFilter

    '''<summary>
    '''calEntries control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents calEntries As Global.System.Web.UI.WebControls.Calendar

    '''<summary>
    '''repQueues control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents repQueues As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''repStatus control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents repStatus As Global.System.Web.UI.WebControls.Repeater
End Class
