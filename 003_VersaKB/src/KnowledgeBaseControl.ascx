<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="KnowledgeBaseControl.ascx.vb" Inherits="VersaKB.KnowledgeBaseControl" %>
<div class="kbSearch">
    <asp:TextBox ID="txtSearch" runat="server" Columns="40" />
    <asp:Button ID="btnSearch" runat="server" Text="Search" />
    <p><asp:Label ID="lblResults" runat="server" /></p>
    <asp:DataGrid ID="dgResults" runat="server" AutoGenerateColumns="false" GridLines="None" CellPadding="3" Visible="false">
        <Columns>
            <asp:BoundColumn DataField="ArticleNum" HeaderText="Article" />
            <asp:TemplateColumn HeaderText="Title">
                <ItemTemplate>
                    <a href='kbview.aspx?kbaid=<%# Eval("ArticleID") %>'><%# HttpUtility.HtmlEncode(Eval("ArticleTitle").ToString()) %></a>
                </ItemTemplate>
            </asp:TemplateColumn>
            <asp:BoundColumn DataField="ArticleUpdate" HeaderText="Updated" DataFormatString="{0:d}" />
        </Columns>
    </asp:DataGrid>
</div>
