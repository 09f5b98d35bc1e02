Partial Public Class sysinfo

    '''<summary>
    '''Form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''hdnReload control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnReload As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnRestart control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnRestart As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnAppTheme control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnAppTheme As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''tab1_2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab1_2 As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''lblLicenseKey control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblLicenseKey As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblLicenseType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblLicenseType As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblDaysUntilExpiry control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDaysUntilExpiry As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblLicenseUsers control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblLicenseUsers As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblLicenseQueues control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblLicenseQueues As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblLicenseConnects control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblLicenseConnects As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblAssetsNodes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAssetsNodes As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblServerDateTime control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblServerDateTime As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblBelroLorServiceMonitor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblBelroLorServiceMonitor As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblDalvaRia control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDalvaRia As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblDalvaRiaRestart control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDalvaRiaRestart As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblObnoTia control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblObnoTia As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblObnoTiaRestart control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblObnoTiaRestart As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblBelroLorScheduler control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblBelroLorScheduler As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblBelroLorSchedulerRestart control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblBelroLorSchedulerRestart As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblBelroLorReplication control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblBelroLorReplication As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblVelveRexMailIn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblVelveRexMailIn As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblVelveRexMailInRestart control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblVelveRexMailInRestart As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblBriteLio control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblBriteLio As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblBriteLioRestart control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblBriteLioRestart As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblObdeZo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblObdeZo As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblVersaAssetsAgent control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblVersaAssetsAgent As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblWordCount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblWordCount As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblDebug control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDebug As Global.System.Web.UI.WebControls.Label
End Class
