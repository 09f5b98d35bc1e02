Option Strict On
Option Explicit On


Partial Public Class IxvadorAsset_Agent_PC

    '''<summary>
    '''divPCDetails control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divPCDetails As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtComputerNumber control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtComputerNumber As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtComputerType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtComputerType As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''btnRemoteDesktop control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnRemoteDesktop As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''txtOperatingSystem control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtOperatingSystem As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtOSDescription control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtOSDescription As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtSystemRoles control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtSystemRoles As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtBiosVersion control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtBiosVersion As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtSystemType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtSystemType As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtNumProcessors control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNumProcessors As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtPhysicalMemory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPhysicalMemory As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtSoundCard control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtSoundCard As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtLastLoggedOnUsername control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtLastLoggedOnUsername As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtDomain control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDomain As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''dgAntiVirus control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dgAntiVirus As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''dgProcessors control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dgProcessors As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''dgNetwork control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dgNetwork As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''dgDisk control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dgDisk As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''dgLDisk control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dgLDisk As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''dgVideo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dgVideo As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''divLicenseError control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divLicenseError As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
