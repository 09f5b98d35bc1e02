Partial Public Class CRM_Search

    '''<summary>
    '''Form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''hdnCRMModule control.
    ''',</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnCRMModule As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtMode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtMode As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtRec control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtRec As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnEmailLookup control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnEmailLookup As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtKeyWords control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtKeyWords As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''btnSearch control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnSearch As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnAdd control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnAdd As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''cboxArea1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboxArea1 As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

    Protected WithEvents lblArea1 As Global.System.Web.UI.WebControls.Label
    '''<summary>
    '''cboxArea2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboxArea2 As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

    Protected WithEvents lblArea2 As Global.System.Web.UI.WebControls.Label
    '''<summary>
    '''cboxArea3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboxArea3 As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

    Protected WithEvents lblArea3 As Global.System.Web.UI.WebControls.Label
    '''<summary>
    '''cboxArea4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboxArea4 As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

    Protected WithEvents lblArea4 As Global.System.Web.UI.WebControls.Label
    '''<summary>
    '''cboxArea5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboxArea5 As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

    Protected WithEvents lblArea5 As Global.System.Web.UI.WebControls.Label
    '''<summary>
    '''cboxArea6 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboxArea6 As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

    Protected WithEvents lblArea6 As Global.System.Web.UI.WebControls.Label
    '''<summary>
    '''cboxArea7 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboxArea7 As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

    Protected WithEvents lblArea7 As Global.System.Web.UI.WebControls.Label
    '''<summary>
    '''cboxArea8 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboxArea8 As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

    Protected WithEvents lblArea8 As Global.System.Web.UI.WebControls.Label
    '''<summary>
    '''cboxArea9 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboxArea9 As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

    Protected WithEvents lblArea9 As Global.System.Web.UI.WebControls.Label
    '''<summary>
    '''btnClose control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnClose As Global.System.Web.UI.HtmlControls.HtmlInputButton
End Class
