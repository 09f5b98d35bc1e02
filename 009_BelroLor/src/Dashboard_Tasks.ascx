<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="Dashboard_Tasks.ascx.vb" Inherits="BelroLor.Dashboard_Tasks" %>
<%-- The dashboard's open tasks: the user's (PageMode 1), all (2) or the user's queues' (3), a page at a time. --%>
<input type="hidden" id="txtOrderByID" runat="server" value="0" />
<input type="hidden" id="txtMaxPages" runat="server" value="0" />
<input type="hidden" id="txtDir" runat="server" value="0" />
<input type="hidden" id="hdnPageMode" runat="server" value="0" />
<table id="tblPager" runat="server" class="pager">
    <tr>
        <td>Page <asp:Label ID="lblPageNum" runat="server" /> of <asp:Label ID="lblNumPages" runat="server" /> (<asp:Label ID="lblNumRecords" runat="server" /> records)</td>
        <td>
            <asp:Button ID="btnPrev" runat="server" Text="&lt;" OnCommand="btnPrev_Command" />
            <select id="lstPageNum" runat="server" onchange="this.form.submit();"></select>
            <asp:Button ID="btnNext" runat="server" Text="&gt;" OnCommand="btnNext_Command" />
        </td>
    </tr>
</table>
<asp:DataGrid ID="dgActions" runat="server" AutoGenerateColumns="False" OnItemDataBound="CheckAction" CssClass="grid" Width="100%">
    <Columns>
        <asp:TemplateColumn><ItemTemplate><asp:Image ID="imgGotoRecord" runat="server" ImageUrl="images/goto.png" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn><ItemTemplate><asp:Image ID="imgEmailUpdate" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn><ItemTemplate><asp:Image ID="imgAttachment" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="TaskID" />
        <asp:BoundColumn DataField="ActionTitle" />
        <asp:BoundColumn DataField="RecordStatus" />
        <asp:TemplateColumn><ItemTemplate><%# Server.HtmlEncode(Trim(DataBinder.Eval(Container.DataItem, "CFN") & " " & DataBinder.Eval(Container.DataItem, "CLN"))) %></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn><ItemTemplate><asp:Label ID="datedue" runat="server" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
</asp:DataGrid>
<asp:Literal ID="ltSysMsg" runat="server" />
