Option Strict On
Option Explicit On


Partial Public Class crm_reporting_dashboard

    '''<summary>
    '''Form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''txtPrint control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPrint As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''pnlSection1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlSection1 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''tabBody control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tabBody As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtFreeText control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtFreeText As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''startDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents startDate As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''field2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents field2 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''field3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents field3 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''field4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents field4 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstParam1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstParam1 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''endDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents endDate As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''field5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents field5 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''field6 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents field6 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''field7 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents field7 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''lstParam2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstParam2 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lstParam3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstParam3 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lstParam4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstParam4 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lstParam5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstParam5 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lstParam6 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstParam6 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lstParam7 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstParam7 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lstParam8 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstParam8 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lstParam9 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstParam9 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lstParam10 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstParam10 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lstParam11 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstParam11 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''txtReport control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtReport As Global.System.Web.UI.HtmlControls.HtmlTextArea

    '''<summary>
    '''rbExport1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rbExport1 As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''rbExport2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rbExport2 As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''rbExport3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rbExport3 As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''ltSysMsg control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ltSysMsg As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''plcReport1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents plcReport1 As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''ltDebug control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ltDebug As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''plcReport2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents plcReport2 As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''lblCustLabel1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCustLabel1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCustLabel2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCustLabel2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCustLabel3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCustLabel3 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCustLabel4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCustLabel4 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCustLabel5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCustLabel5 As Global.System.Web.UI.WebControls.Label
End Class
