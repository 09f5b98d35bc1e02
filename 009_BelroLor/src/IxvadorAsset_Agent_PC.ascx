<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="IxvadorAsset_Agent_PC.ascx.vb" Inherits="BelroLor.IxvadorAsset_Agent_PC" %>
<%-- An agent-found PC's details and a Remote Desktop button (RDPConnection.aspx with its computer name). With more
     agent PCs in the database than the licence's agent-PC count, the licence message shows instead. --%>
<div id="divLicenseError" runat="server" visible="false" class="statusbar">
    More agent PCs have been found than the licence allows; the PC's details are not shown.
</div>
<div id="divPCDetails" runat="server">
    <table class="table">
            <tr><td>Computer</td><td><asp:TextBox ID="txtComputerNumber" runat="server" ReadOnly="true" /></td></tr>
            <tr><td>Type</td><td><asp:TextBox ID="txtComputerType" runat="server" ReadOnly="true" /></td></tr>
            <tr><td>Operating system</td><td><asp:TextBox ID="txtOperatingSystem" runat="server" ReadOnly="true" /></td></tr>
            <tr><td>Description</td><td><asp:TextBox ID="txtOSDescription" runat="server" ReadOnly="true" /></td></tr>
            <tr><td>Roles</td><td><asp:TextBox ID="txtSystemRoles" runat="server" ReadOnly="true" /></td></tr>
            <tr><td>BIOS</td><td><asp:TextBox ID="txtBiosVersion" runat="server" ReadOnly="true" /></td></tr>
            <tr><td>System type</td><td><asp:TextBox ID="txtSystemType" runat="server" ReadOnly="true" /></td></tr>
            <tr><td>Processors</td><td><asp:TextBox ID="txtNumProcessors" runat="server" ReadOnly="true" /></td></tr>
            <tr><td>Memory</td><td><asp:TextBox ID="txtPhysicalMemory" runat="server" ReadOnly="true" /></td></tr>
            <tr><td>Sound card</td><td><asp:TextBox ID="txtSoundCard" runat="server" ReadOnly="true" /></td></tr>
            <tr><td>Last user</td><td><asp:TextBox ID="txtLastLoggedOnUsername" runat="server" ReadOnly="true" /></td></tr>
            <tr><td>Domain</td><td><asp:TextBox ID="txtDomain" runat="server" ReadOnly="true" /></td></tr>
    </table>
    <input type="button" id="btnRemoteDesktop" runat="server" class="btn" value="Remote Desktop"
        onclick='<%# "window.open(""RDPConnection.aspx?computername="" + encodeURIComponent(document.getElementById(""" & txtComputerNumber.ClientID & """).value), ""_blank"");" %>' />
        <p>Anti-virus</p><asp:DataGrid ID="dgAntiVirus" runat="server" CssClass="table" />
        <p>Processors</p><asp:DataGrid ID="dgProcessors" runat="server" CssClass="table" />
        <p>Network</p><asp:DataGrid ID="dgNetwork" runat="server" CssClass="table" />
        <p>Disks</p><asp:DataGrid ID="dgDisk" runat="server" CssClass="table" />
        <p>Logical disks</p><asp:DataGrid ID="dgLDisk" runat="server" CssClass="table" />
        <p>Video</p><asp:DataGrid ID="dgVideo" runat="server" CssClass="table" />
</div>
