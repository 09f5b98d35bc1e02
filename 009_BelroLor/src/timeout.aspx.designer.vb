Partial Public Class system_timeout


    '''<summary>
    '''Form1 control.
    '''</summary>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''lblTimeoutMsg control.
    '''</summary>
    Protected WithEvents lblTimeoutMsg As Global.System.Web.UI.WebControls.Label
End Class
