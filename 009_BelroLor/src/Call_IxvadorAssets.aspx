<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Call_IxvadorAssets.aspx.vb" Inherits="BelroLor.Call_IxvadorAssets" %>
<%-- Agent-found PCs and calls (module 5), a page at a time. ?callid=N: the PCs linked to the call; Add links the PC
     whose asset ID, computer name, asset tag, serial number or number is typed, Choose picks one from
     IxvadorAssetmain.aspx?dmode=1, Remove unlinks a row's PC. ?assetid=N: the calls of the PC. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - PCs</title>
    <script type="text/javascript">
        var gRow = null;
        function select(row) { if (gRow) gRow.className = ""; gRow = row; row.className = "selected"; }
        function cmdRecordClick(row, intID, strName) { select(row); }
        function cmdRecordDblClick(row, intID, strName) { window.open("IxvadorAssetAttachments.aspx?pagemode=1&assetid=" + intID, "_blank"); }
        function cmdCallRecordClick(row, intCallID) { select(row); }
        function cmdCallRecordDblClick(row, intCallID) { window.open("manage_call_rich.aspx?callid=" + intCallID, "_blank"); }
        function cmdPage(intDir) { document.getElementById("txtDir").value = intDir; document.Form1.submit(); }
        function cmdSort(n) { document.getElementById("txtOrderByID").value = n; document.Form1.submit(); }
        function cmdChoose() { window.open("IxvadorAssetmain.aspx?dmode=1", "_blank"); }
        // IxvadorAssetmain's Apply in choose mode hands the chosen PC here: added by its asset ID.
        function cmdApplyAsset(intID, strName) {
            document.getElementById("lstAssetHandle").value = "1";
            document.getElementById("txtAssetHandle").value = strName;
            document.getElementById("btnAdd").click();
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="txtCallID" runat="server" />
        <input type="hidden" id="txtAssetID" runat="server" />
        <input type="hidden" id="txtRemove" runat="server" />
        <input type="hidden" id="txtOrderByID" runat="server" />
        <input type="hidden" id="txtMaxPages" runat="server" />
        <input type="hidden" id="txtDir" runat="server" value="0" />
        <table id="tblAssetHeader" runat="server" class="table">
            <tr><td>
                <select id="lstAssetHandle" runat="server">
                    <option value="1" selected="selected">Asset ID</option>
                    <option value="2">Computer Name</option>
                    <option value="3">Asset Tag</option>
                    <option value="4">Serial No.</option>
                    <option value="5">Number</option>
                </select>
                <input type="text" id="txtAssetHandle" runat="server" />
                <asp:Button ID="btnAdd" runat="server" CssClass="btn" Text="Add" />
                <asp:Button ID="btnAddAsset" runat="server" CssClass="btn" Text="Choose" OnClientClick="cmdChoose(); return false;" />
            </td></tr>
        </table>
        <table id="tblPager" runat="server" class="table">
            <tr><td>Page <asp:Label ID="lblPageNum" runat="server" /> of <asp:Label ID="lblNumPages" runat="server" />
                (<asp:Label ID="lblNumRecords" runat="server" /> records)
                <input type="button" id="btnPrev" runat="server" class="btn" value="&lt;" onclick="cmdPage(-1);" />
                <input type="text" id="txtPageNum" runat="server" size="3" />
                <input type="button" id="btnNext" runat="server" class="btn" value="&gt;" onclick="cmdPage(1);" /></td></tr>
        </table>
        <asp:Literal ID="ltSysMsg" runat="server" />
        <asp:DataGrid ID="dgAssets" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckAsset">
            <Columns>
                <asp:TemplateColumn HeaderText="Asset ID"><ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("AssetDisplayID"))) %></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="AssetID" HeaderText="No." />
                <asp:TemplateColumn HeaderText="Last Updated"><ItemTemplate><asp:Label ID="lastdate" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="CallStatusTitle" HeaderText="Status" />
                <asp:ButtonColumn CommandName="RemoveAsset" Text="Remove" ButtonType="PushButton" />
            </Columns>
        </asp:DataGrid>
        <asp:DataGrid ID="dgCalls" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckCall">
            <Columns>
                <asp:BoundColumn DataField="CallID" />
                <asp:TemplateColumn HeaderText="PC"><ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("AssetDisplayID"))) %></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="callStatus" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Logged"><ItemTemplate><asp:Label ID="dateEntered" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="LastUpdated" />
                <asp:BoundColumn DataField="CallStatusID" />
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="alert" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
