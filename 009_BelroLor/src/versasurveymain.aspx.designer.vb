Option Strict On
Option Explicit On


Partial Public Class versasurveymain

    '''<summary>
    '''Form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''hdnVersaSurveyURL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnVersaSurveyURL As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''dmode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dmode As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''cellIFRAME control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cellIFRAME As Global.System.Web.UI.HtmlControls.HtmlTableCell
End Class
