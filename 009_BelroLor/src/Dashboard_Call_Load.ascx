<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="Dashboard_Call_Load.ascx.vb" Inherits="BelroLor.Dashboard_Call_Load" %>
<%-- Open calls per assignee for a queue ({ All } = every queue), by the query in belroLorCallData.xml. --%>
<asp:DropDownList ID="lstQueues" runat="server" AutoPostBack="true" />
<asp:DataGrid ID="dgCallLoad" runat="server" AutoGenerateColumns="False" CssClass="grid" Width="100%">
    <Columns>
        <asp:BoundColumn DataField="Label" HeaderText="Assigned To" />
        <asp:BoundColumn DataField="Value" />
    </Columns>
</asp:DataGrid>
