<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="Dashboard_HighChart.ascx.vb" Inherits="BelroLor.Dashboard_HighChart" %>
<%-- The current load of a queue (the user's default queue, or the page's lstQueues when posted back): open calls,
     problems and change requests per assignee (sp_Chart_GetCurrentAssignee_By_Queue); problems and change
     requests where the licence holds their modules. --%>
<asp:DataGrid ID="dgCallLoad" runat="server" AutoGenerateColumns="False" CssClass="grid" Width="100%">
    <Columns>
        <asp:BoundColumn DataField="Label" HeaderText="Assigned To" />
        <asp:BoundColumn DataField="Value" />
    </Columns>
</asp:DataGrid>
<div id="divCallMsg" runat="server" class="systemtext" visible="false"></div>
<asp:DataGrid ID="dgProblemLoad" runat="server" AutoGenerateColumns="False" CssClass="grid" Width="100%">
    <Columns>
        <asp:BoundColumn DataField="Label" HeaderText="Assigned To" />
        <asp:BoundColumn DataField="Value" />
    </Columns>
</asp:DataGrid>
<div id="divProblemMsg" runat="server" class="systemtext" visible="false"></div>
<asp:DataGrid ID="dgChangeRequestLoad" runat="server" AutoGenerateColumns="False" CssClass="grid" Width="100%">
    <Columns>
        <asp:BoundColumn DataField="Label" HeaderText="Assigned To" />
        <asp:BoundColumn DataField="Value" />
    </Columns>
</asp:DataGrid>
<div id="divChangeRequestMsg" runat="server" class="systemtext" visible="false"></div>
