<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="slasearch.aspx.vb" Inherits="BelroLor.slasearch" EnableEventValidation="false" %>
<%-- SLA mappings: search them (keywords within one field or all; txtUpdate=0 marks a search post, txtDir
     pages, txtOrderByID sorts), then give a row another SLA (its list and Set). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - SLAs</title>
    <script type="text/javascript">
        function cmdSearch(intDir) {
            var f = document.Form1;
            f.txtUpdate.value = "0";
            f.txtDir.value = intDir || 0;
            f.submit();
        }
        function cmdSort(intOrderByID) {
            document.Form1.txtOrderByID.value = intOrderByID;
            cmdSearch(0);
        }
        function cmdNewSLA() { window.open("sla.aspx", "_blank", "width=400,height=200"); }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="txtUpdate" runat="server" value="0" />
        <input type="hidden" id="txtOrderByID" runat="server" />
        <input type="hidden" id="txtMaxPages" runat="server" />
        <input type="hidden" id="txtDir" runat="server" value="0" />
        <div class="panel">
            <p class="headingText">SLAs</p>
            <asp:TextBox ID="txtKeywords" runat="server" CssClass="form-control" />
            Search within <asp:DropDownList ID="lstSearchWithin" runat="server" /> using <asp:DropDownList ID="lstSearchUsing" runat="server" />
            <input type="button" class="btn btn-primary" value="Search" onclick="cmdSearch(0);" />
            <input type="button" class="btn" value="New SLA" onclick="cmdNewSLA();" />
            <asp:Label ID="lblTemp" runat="server" />
            <asp:Literal ID="ltSysMsg" runat="server" />
            <table id="tblPager" runat="server"><tr><td>
                Page <asp:Label ID="lblPageNum" runat="server" /> of <asp:Label ID="lblNumPages" runat="server" />
                (<asp:Label ID="lblNumRecords" runat="server" /> records)
                <input type="button" id="btnPrev" runat="server" class="btn" value="&lt;" onclick="cmdSearch(-1);" />
                <input type="text" id="txtPageNum" runat="server" size="3" />
                <input type="button" id="btnNext" runat="server" class="btn" value="&gt;" onclick="cmdSearch(1);" />
            </td></tr></table>
            <asp:DataGrid ID="dgSLA" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckSLA">
                <Columns>
                    <asp:BoundColumn DataField="UID" />
                    <asp:BoundColumn DataField="Company" />
                    <asp:BoundColumn DataField="Site" />
                    <asp:BoundColumn DataField="CostCentre" />
                    <asp:BoundColumn DataField="BDivision" />
                    <asp:BoundColumn DataField="BDepartment" />
                    <asp:BoundColumn DataField="SLA" />
                    <asp:TemplateColumn HeaderText="New SLA"><ItemTemplate>
                        <input type="hidden" id="txtUID" runat="server" />
                        <asp:DropDownList ID="lstSLA" runat="server" />
                        <asp:Button ID="btnSetSLA" runat="server" Text="Set" CommandName="SetSLA" OnClick="UpdateSLA" />
                    </ItemTemplate></asp:TemplateColumn>
                </Columns>
            </asp:DataGrid>
            <select id="field2" runat="server" visible="false"></select><select id="field3" runat="server" visible="false"></select>
            <select id="field4" runat="server" visible="false"></select><select id="field5" runat="server" visible="false"></select>
            <select id="field6" runat="server" visible="false"></select><select id="field7" runat="server" visible="false"></select>
        </div>
    </form>
</body>
</html>
