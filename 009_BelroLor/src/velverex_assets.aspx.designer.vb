Option Strict On
Option Explicit On


Partial Public Class velverex_assets

    '''<summary>
    '''Form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''hdnAssetModule control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnAssetModule As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtCompanyIDGUID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCompanyIDGUID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtContactIDGUID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtContactIDGUID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtOrderByID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtOrderByID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtMaxPages control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtMaxPages As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtDir control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDir As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''lblPageNum control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblPageNum As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblNumPages control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblNumPages As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblNumRecords control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblNumRecords As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''btnPrev control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnPrev As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''txtPageNum control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPageNum As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''btnNext control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnNext As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''dgAssets control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dgAssets As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''dgIxvadorAssets control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dgIxvadorAssets As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''ltSysMsg control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ltSysMsg As Global.System.Web.UI.WebControls.Literal
End Class
