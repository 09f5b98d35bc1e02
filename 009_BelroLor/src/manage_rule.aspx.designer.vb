Partial Public Class manage_rule

    '''<summary>
    '''Form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''hdnRuleID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnRuleID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''tab1_2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab1_2 As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''txtName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtName As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''cbApplyRule control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cbApplyRule As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lstCallTemplates control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstCallTemplates As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstQueue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstQueue As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lstCallType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstCallType As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lstGroup control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstGroup As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lstProductType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstProductType As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lstUser control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstUser As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lstProduct control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstProduct As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lstUrgency control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstUrgency As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lstImpact control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstImpact As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lstPriority control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstPriority As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lstServiceArea control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstServiceArea As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lstRisk control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstRisk As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lstSymptomCode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstSymptomCode As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lstKey1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstKey1 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lstCauseCode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstCauseCode As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lstKey2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstKey2 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lstKey3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstKey3 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''cbOpenConfirmation control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cbOpenConfirmation As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''cbRule1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cbRule1 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''cbRule2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cbRule2 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''cbRule3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cbRule3 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txtRule1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtRule1 As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtRule2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtRule2 As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''hdnRule3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnRule3 As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''lstWords control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstWords As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''btnOK control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnOK As Global.System.Web.UI.HtmlControls.HtmlInputButton
End Class
