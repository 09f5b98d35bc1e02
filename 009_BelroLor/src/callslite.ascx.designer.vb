Option Strict On
Option Explicit On


Partial Public Class callslite

    '''<summary>
    '''Control lblCallTitle.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCallTitle As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control plcStatus.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents plcStatus As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''Control rptCalls.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rptCalls As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''Control QueueFilter1.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents QueueFilter1 As Global.BelroLor.queuefilter
End Class
