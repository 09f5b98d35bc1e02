<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="call_load.aspx.vb" Inherits="BelroLor.call_load" %>
<%-- Open calls (new, open, pending, reopened) per active user. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title><asp:Literal ID="LiteralTitle" runat="server" /></title>
</head>
<body>
    <form id="Form1" runat="server">
        <div class="panel">
            <asp:DataGrid ID="dgCallLoad" runat="server" AutoGenerateColumns="False" CssClass="grid" Width="100%">
                <Columns>
                    <asp:TemplateColumn HeaderText="User">
                        <ItemTemplate><%# Server.HtmlEncode(Trim(DataBinder.Eval(Container.DataItem, "UFN") & " " & DataBinder.Eval(Container.DataItem, "ULN"))) %></ItemTemplate>
                    </asp:TemplateColumn>
                    <asp:BoundColumn DataField="CallLoad" />
                </Columns>
            </asp:DataGrid>
        </div>
    </form>
</body>
</html>
