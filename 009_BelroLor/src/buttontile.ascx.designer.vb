Option Strict On
Option Explicit On


Partial Public Class buttontile

    '''<summary>
    '''Control btnTitle.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
