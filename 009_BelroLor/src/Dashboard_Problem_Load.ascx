<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="Dashboard_Problem_Load.ascx.vb" Inherits="BelroLor.Dashboard_Problem_Load" %>
<%-- Open problems per assignee for a queue ({ All } = every queue), by the query in belroLorProblemData.xml. --%>
<asp:DropDownList ID="lstQueues" runat="server" AutoPostBack="true" />
<asp:DataGrid ID="dgProblemLoad" runat="server" AutoGenerateColumns="False" CssClass="grid" Width="100%">
    <Columns>
        <asp:BoundColumn DataField="Label" HeaderText="Assigned To" />
        <asp:BoundColumn DataField="Value" />
    </Columns>
</asp:DataGrid>
