<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="sysinfo.aspx.vb" Inherits="BelroLor.sysinfo" %>
<%-- System information (administrators): licence, heartbeats of the back-end services with their restart
     links (cmdRestartService posts hdnRestart; the service reads the flag and restarts itself), mails waiting,
     spell-checker words; each service's name opens its log (getlogfile.aspx). hdnReload 1 reloads the settings and the theme, 2 the spell-check dictionary. --%>
<!DOCTYPE html>
<html lang="en">
<head>
    <title>belroLor - System Information</title>
    <link href="css/belrolor.css" rel="stylesheet" type="text/css" />
    <script type="text/javascript">
        function cmdRestartService(intService) {
            document.Form1.hdnRestart.value = intService;
            document.Form1.submit();
        }

        function cmdReload(intMode) {
            document.Form1.hdnReload.value = intMode;
            document.Form1.submit();
        }
    </script>
</head>
<body>
    <form id="Form1" method="post" runat="server">
        <input type="hidden" id="hdnReload" runat="server" />
        <input type="hidden" id="hdnRestart" runat="server" />
        <input type="hidden" id="hdnAppTheme" runat="server" />
        <table class="datagrid" cellpadding="4" cellspacing="0">
            <tr><td class="datagridHeader" colspan="3">Licence</td></tr>
            <tr><td>Licence key</td><td colspan="2"><asp:Label ID="lblLicenseKey" runat="server" /></td></tr>
            <tr><td>Licence type</td><td colspan="2"><asp:Label ID="lblLicenseType" runat="server" /></td></tr>
            <tr><td>Days until expiry</td><td colspan="2"><asp:Label ID="lblDaysUntilExpiry" runat="server" /></td></tr>
            <tr><td>Users</td><td colspan="2"><asp:Label ID="lblLicenseUsers" runat="server" /></td></tr>
            <tr><td>Queues</td><td colspan="2"><asp:Label ID="lblLicenseQueues" runat="server" /></td></tr>
            <tr><td>Portals</td><td colspan="2"><asp:Label ID="lblLicenseConnects" runat="server" /></td></tr>
            <tr><td>Agent assets</td><td colspan="2"><asp:Label ID="lblAssetsNodes" runat="server" /></td></tr>
            <tr><td class="datagridHeader" colspan="3">Services (last report)</td></tr>
            <tr><td>Server date and time</td><td colspan="2"><asp:Label ID="lblServerDateTime" runat="server" /></td></tr>
            <tr><td><a href="getlogfile.aspx?serviceid=9" target="_blank" title="Log">Service monitor</a></td><td colspan="2"><asp:Label ID="lblBelroLorServiceMonitor" runat="server" /></td></tr>
            <tr><td><a href="getlogfile.aspx?serviceid=1" target="_blank" title="Log">Mail-in (dalvaRia)</a></td><td><asp:Label ID="lblDalvaRia" runat="server" /></td><td><asp:Label ID="lblDalvaRiaRestart" runat="server" /></td></tr>
            <tr><td><a href="getlogfile.aspx?serviceid=2" target="_blank" title="Log">Mail-out (obnoTia)</a></td><td><asp:Label ID="lblObnoTia" runat="server" /></td><td><asp:Label ID="lblObnoTiaRestart" runat="server" /></td></tr>
            <tr><td><a href="getlogfile.aspx?serviceid=3" target="_blank" title="Log">Scheduler</a></td><td><asp:Label ID="lblBelroLorScheduler" runat="server" /></td><td><asp:Label ID="lblBelroLorSchedulerRestart" runat="server" /></td></tr>
            <tr><td><a href="getlogfile.aspx?serviceid=4" target="_blank" title="Log">Replication</a></td><td colspan="2"><asp:Label ID="lblBelroLorReplication" runat="server" /></td></tr>
            <tr><td><a href="getlogfile.aspx?serviceid=5" target="_blank" title="Log">CRM mail-in (velveRex)</a></td><td><asp:Label ID="lblVelveRexMailIn" runat="server" /></td><td><asp:Label ID="lblVelveRexMailInRestart" runat="server" /></td></tr>
            <tr><td><a href="getlogfile.aspx?serviceid=6" target="_blank" title="Log">CRM mail-out (briteLio)</a></td><td><asp:Label ID="lblBriteLio" runat="server" /></td><td><asp:Label ID="lblBriteLioRestart" runat="server" /></td></tr>
            <tr><td><a href="getlogfile.aspx?serviceid=7" target="_blank" title="Log">obdeZo</a></td><td colspan="2"><asp:Label ID="lblObdeZo" runat="server" /></td></tr>
            <tr><td><a href="getlogfile.aspx?serviceid=8" target="_blank" title="Log">Assets agent</a></td><td colspan="2"><asp:Label ID="lblVersaAssetsAgent" runat="server" /></td></tr>
            <tr><td>Mails waiting</td><td colspan="2"><span id="spnWaitingEmail"><%# intWaitingEmail %></span> (CRM: <span id="spnCRMWaitingEmail"><%# intCRMWaitingEmail %></span>)</td></tr>
            <tr><td>Spell checker words</td><td><asp:Label ID="lblWordCount" runat="server" /></td><td><a href="javascript:cmdReload(2);">Reload</a></td></tr>
            <tr><td>Settings and theme</td><td><a href="javascript:cmdReload(1);">Reload</a></td><td></td></tr>
        </table>
        <table>
            <tr><td id="tab1_2" runat="server"><asp:Label ID="lblDebug" runat="server" Visible="false" /></td></tr>
        </table>
    </form>
</body>
</html>
