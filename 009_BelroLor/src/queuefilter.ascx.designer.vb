Option Strict On
Option Explicit On


Partial Public Class queuefilter

    '''<summary>
    '''repQueues control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents repQueues As Global.System.Web.UI.WebControls.Repeater
End Class
