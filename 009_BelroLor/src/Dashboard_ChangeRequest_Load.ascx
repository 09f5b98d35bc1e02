<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="Dashboard_ChangeRequest_Load.ascx.vb" Inherits="BelroLor.Dashboard_ChangeRequest_Load" %>
<%-- Open change requests per assignee for a queue ({ All } = every queue), by the query in belroLorChangeRequestData.xml. --%>
<asp:DropDownList ID="lstQueues" runat="server" AutoPostBack="true" />
<asp:DataGrid ID="dgChangeRequestLoad" runat="server" AutoGenerateColumns="False" CssClass="grid" Width="100%">
    <Columns>
        <asp:BoundColumn DataField="Label" HeaderText="Assigned To" />
        <asp:BoundColumn DataField="Value" />
    </Columns>
</asp:DataGrid>
