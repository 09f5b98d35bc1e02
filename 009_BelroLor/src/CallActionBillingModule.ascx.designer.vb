Option Strict On
Option Explicit On


Partial Public Class CallActionBillingModule

    '''<summary>
    '''txtNumTransactions control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents txtNumTransactions As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''lblCustLabel1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents lblCustLabel1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCustLabel2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents lblCustLabel2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCustLabel3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents lblCustLabel3 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblKey1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents lblKey1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblKey2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents lblKey2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblKey3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents lblKey3 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtHour1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents txtHour1 As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtMin1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents txtMin1 As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtSec1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents txtSec1 As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtHour2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents txtHour2 As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtMin2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents txtMin2 As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtSec2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents txtSec2 As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtHour4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents txtHour4 As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtMin4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents txtMin4 As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtSec4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents txtSec4 As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtCharge control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents txtCharge As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtQuote control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents txtQuote As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtRefNum control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents txtRefNum As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtNotes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents txtNotes As Global.System.Web.UI.HtmlControls.HtmlTextArea

    '''<summary>
    '''btnApplyAuditCumulative control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents btnApplyAuditCumulative As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnSetAsCharge control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents btnSetAsCharge As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''lstCompany control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents lstCompany As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''cboxBill control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents cboxBill As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

    '''<summary>
    '''cboxSetAsCumulative control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents cboxSetAsCumulative As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox
End Class
