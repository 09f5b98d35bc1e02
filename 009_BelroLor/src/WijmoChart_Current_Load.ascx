<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="WijmoChart_Current_Load.ascx.vb" Inherits="BelroLor.WijmoChart_Current_Load" %>
<%-- Current load per assignee of the chosen queue (Request.Form lstQueues): calls, and problems and change requests
     when their modules are licensed; the grids are the data of the page's charts. Nothing without a valid licence. --%>
<asp:DataGrid ID="dgCallLoad" runat="server" AutoGenerateColumns="False" CssClass="grid chartData" Width="100%">
    <Columns>
        <asp:BoundColumn DataField="Label" HeaderText="Assigned To" />
        <asp:BoundColumn DataField="Value" />
    </Columns>
</asp:DataGrid>
<div id="divCallMsg" runat="server" class="systemtext" visible="false"></div>
<asp:DataGrid ID="dgProblemLoad" runat="server" AutoGenerateColumns="False" CssClass="grid chartData" Width="100%">
    <Columns>
        <asp:BoundColumn DataField="Label" HeaderText="Assigned To" />
        <asp:BoundColumn DataField="Value" />
    </Columns>
</asp:DataGrid>
<div id="divProblemMsg" runat="server" class="systemtext" visible="false"></div>
<asp:DataGrid ID="dgChangeRequestLoad" runat="server" AutoGenerateColumns="False" CssClass="grid chartData" Width="100%">
    <Columns>
        <asp:BoundColumn DataField="Label" HeaderText="Assigned To" />
        <asp:BoundColumn DataField="Value" />
    </Columns>
</asp:DataGrid>
<div id="divChangeRequestMsg" runat="server" class="systemtext" visible="false"></div>
