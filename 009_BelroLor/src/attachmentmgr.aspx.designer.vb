Option Strict On
Option Explicit On


Partial Public Class AttachmentMgr

    '''<summary>
    '''Form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''hdnrecordid control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnrecordid As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnrecordtypeid control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnrecordtypeid As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnattactioncount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnattactioncount As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnupdateguid control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnupdateguid As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnMaxFileSize control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnMaxFileSize As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''tab1_2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab1_2 As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''lblTab2Title control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblTab2Title As Global.System.Web.UI.WebControls.Label
End Class
