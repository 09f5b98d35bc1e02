Option Strict On
Option Explicit On


Partial Public Class mainlite

    '''<summary>
    '''form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''hdnChgPwd control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnChgPwd As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''belroLorLiteHeader1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents belroLorLiteHeader1 As Global.BelroLor.belroLorLiteHeader

    '''<summary>
    '''belroLorLiteRecords1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents belroLorLiteRecords1 As Global.BelroLor.belroLorLiteRecords

    '''<summary>
    '''belroLorLiteRecordsFilter1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents belroLorLiteRecordsFilter1 As Global.BelroLor.belroLorLiteRecordsFilter

    '''<summary>
    '''belroLorLiteFooter1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents belroLorLiteFooter1 As Global.BelroLor.belroLorLiteFooter
End Class
