Partial Public Class VersaAsset_search

'''<summary>
'''Form1 control.
'''</summary>
'''<remarks>
'''Auto-generated field.
'''To modify move field declaration from designer file to code-behind file.
'''</remarks>
Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

'''<summary>
'''divManageAssets control.
'''</summary>
'''<remarks>
'''Auto-generated field.
'''To modify move field declaration from designer file to code-behind file.
'''</remarks>
Protected WithEvents divManageAssets As Global.System.Web.UI.HtmlControls.HtmlGenericControl

'''<summary>
'''lstNewAssetType control.
'''</summary>
'''<remarks>
'''Auto-generated field.
'''To modify move field declaration from designer file to code-behind file.
'''</remarks>
Protected WithEvents lstNewAssetType As Global.System.Web.UI.WebControls.DropDownList

'''<summary>
'''divAssetDiagramSpacer control.
'''</summary>
'''<remarks>
'''Auto-generated field.
'''To modify move field declaration from designer file to code-behind file.
'''</remarks>
Protected WithEvents divAssetDiagramSpacer As Global.System.Web.UI.HtmlControls.HtmlGenericControl

'''<summary>
'''divAssetDiagram control.
'''</summary>
'''<remarks>
'''Auto-generated field.
'''To modify move field declaration from designer file to code-behind file.
'''</remarks>
Protected WithEvents divAssetDiagram As Global.System.Web.UI.HtmlControls.HtmlGenericControl

'''<summary>
'''divNoiseFilterSpacer control.
'''</summary>
'''<remarks>
'''Auto-generated field.
'''To modify move field declaration from designer file to code-behind file.
'''</remarks>
Protected WithEvents divNoiseFilterSpacer As Global.System.Web.UI.HtmlControls.HtmlGenericControl

'''<summary>
'''divNoiseFilter control.
'''</summary>
'''<remarks>
'''Auto-generated field.
'''To modify move field declaration from designer file to code-behind file.
'''</remarks>
Protected WithEvents divNoiseFilter As Global.System.Web.UI.HtmlControls.HtmlGenericControl

'''<summary>
'''txtKeywords control.
'''</summary>
'''<remarks>
'''Auto-generated field.
'''To modify move field declaration from designer file to code-behind file.
'''</remarks>
Protected WithEvents txtKeywords As Global.System.Web.UI.WebControls.TextBox

'''<summary>
'''lstSearchUsing control.
'''</summary>
'''<remarks>
'''Auto-generated field.
'''To modify move field declaration from designer file to code-behind file.
'''</remarks>
Protected WithEvents lstSearchUsing As Global.System.Web.UI.WebControls.DropDownList

'''<summary>
'''lstSearchWithin control.
'''</summary>
'''<remarks>
'''Auto-generated field.
'''To modify move field declaration from designer file to code-behind file.
'''</remarks>
Protected WithEvents lstSearchWithin As Global.System.Web.UI.WebControls.DropDownList

'''<summary>
'''lstStatus control.
'''</summary>
'''<remarks>
'''Auto-generated field.
'''To modify move field declaration from designer file to code-behind file.
'''</remarks>
Protected WithEvents lstStatus As Global.System.Web.UI.WebControls.DropDownList

'''<summary>
'''lstAssetType control.
'''</summary>
'''<remarks>
'''Auto-generated field.
'''To modify move field declaration from designer file to code-behind file.
'''</remarks>
Protected WithEvents lstAssetType As Global.System.Web.UI.WebControls.DropDownList

'''<summary>
'''lblTemp control.
'''</summary>
'''<remarks>
'''Auto-generated field.
'''To modify move field declaration from designer file to code-behind file.
'''</remarks>
Protected WithEvents lblTemp As Global.System.Web.UI.WebControls.Label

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
'''tblPager control.
'''</summary>
'''<remarks>
'''Auto-generated field.
'''To modify move field declaration from designer file to code-behind file.
'''</remarks>
Protected WithEvents tblPager As Global.System.Web.UI.HtmlControls.HtmlTable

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
'''lstPageNum control.
'''</summary>
'''<remarks>
'''Auto-generated field.
'''To modify move field declaration from designer file to code-behind file.
'''</remarks>
Protected WithEvents lstPageNum As Global.System.Web.UI.HtmlControls.HtmlSelect

'''<summary>
'''btnNext control.
'''</summary>
'''<remarks>
'''Auto-generated field.
'''To modify move field declaration from designer file to code-behind file.
'''</remarks>
Protected WithEvents btnNext As Global.System.Web.UI.HtmlControls.HtmlInputButton

'''<summary>
'''divAssets control.
'''</summary>
'''<remarks>
'''Auto-generated field.
'''To modify move field declaration from designer file to code-behind file.
'''</remarks>
Protected WithEvents divAssets As Global.System.Web.UI.HtmlControls.HtmlGenericControl

'''<summary>
'''dgAssets control.
'''</summary>
'''<remarks>
'''Auto-generated field.
'''To modify move field declaration from designer file to code-behind file.
'''</remarks>
Protected WithEvents dgAssets As Global.System.Web.UI.WebControls.DataGrid

'''<summary>
'''ltSysMsg control.
'''</summary>
'''<remarks>
'''Auto-generated field.
'''To modify move field declaration from designer file to code-behind file.
'''</remarks>
Protected WithEvents ltSysMsg As Global.System.Web.UI.WebControls.Literal

'''<summary>
'''lstQueue control.
'''</summary>
'''<remarks>
'''Auto-generated field.
'''To modify move field declaration from designer file to code-behind file.
'''</remarks>
Protected WithEvents lstQueue As Global.System.Web.UI.WebControls.DropDownList

'''<summary>
'''lstDateField control.
'''</summary>
'''<remarks>
'''Auto-generated field.
'''To modify move field declaration from designer file to code-behind file.
'''</remarks>
Protected WithEvents lstDateField As Global.System.Web.UI.WebControls.DropDownList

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
'''startDate control.
'''</summary>
'''<remarks>
'''Auto-generated field.
'''To modify move field declaration from designer file to code-behind file.
'''</remarks>
Protected WithEvents startDate As Global.System.Web.UI.HtmlControls.HtmlInputHidden

'''<summary>
'''endDate control.
'''</summary>
'''<remarks>
'''Auto-generated field.
'''To modify move field declaration from designer file to code-behind file.
'''</remarks>
Protected WithEvents endDate As Global.System.Web.UI.HtmlControls.HtmlInputHidden
End Class
