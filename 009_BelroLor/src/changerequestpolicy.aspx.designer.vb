Option Strict On
Option Explicit On


Partial Public Class manage_changerequestpolicy

    '''<summary>
    '''Form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''hdnPolicyID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnPolicyID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnJSONApprovers control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnJSONApprovers As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtPolicyName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPolicyName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lstPolicyType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstPolicyType As Global.System.Web.UI.WebControls.ListBox

    '''<summary>
    '''cboxEnablePolicy control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboxEnablePolicy As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lblCustLabel4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCustLabel4 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lstChangeRequestType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstChangeRequestType As Global.System.Web.UI.WebControls.ListBox

    '''<summary>
    '''lblCustLabel8 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCustLabel8 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lstQueue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstQueue As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lblCustLabel9 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCustLabel9 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lstSkillGroup control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstSkillGroup As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lblCustLabel12 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCustLabel12 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lstKey1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstKey1 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lblCustLabel13 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCustLabel13 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lstKey2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstKey2 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lblCustLabel14 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCustLabel14 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lstKey3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstKey3 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lblCustLabel11 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCustLabel11 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lstPriority control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstPriority As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstProductType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstProductType As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstProduct control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstProduct As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstServiceArea control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstServiceArea As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstSymptomCode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstSymptomCode As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstWeeks control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstWeeks As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lstDays control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstDays As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lstHours control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstHours As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''cboxOnlyWorkingHours control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboxOnlyWorkingHours As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txtInstructions control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtInstructions As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lstMinApprovers control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstMinApprovers As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''btnAddApprover control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnAddApprover As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''lstCurrentApprovers control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstCurrentApprovers As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''ltJSON control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ltJSON As Global.System.Web.UI.WebControls.Literal
End Class
