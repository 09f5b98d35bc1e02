<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Record_VersaAssets.aspx.vb" Inherits="BelroLor.Record_VersaAssets" %>
<%-- VersaAssets and records (module 5), a page at a time. ?recordid=N&recordtypeid=T (&templateid): the assets of the
     record (or of its template); Add links the asset whose asset ID, computer name, asset tag, serial number or number
     is typed, Choose picks one from VersaAsset_search.aspx?dmode=1, a row's Remove unlinks it. ?assetid=N
     (manage_VersaAsset's frame): the records the asset is on. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Assets</title>
    <script type="text/javascript">
        var gRow = null;
        function select(row) { if (gRow) gRow.className = ""; gRow = row; row.className = "selected"; }
        function cmdAssetRecordClick(row, intID, strName) { select(row); }
        function cmdAssetRecordDblClick(row, intID, strName) { window.open("manage_VersaAsset.aspx?assetid=" + intID, "_blank"); }
        function cmdRecordClick(row, intRecordID, intRecordTypeID) { select(row); }
        function cmdRecordDblClick(row, intRecordID, intRecordTypeID) {
            var p = { "1": "manage_call_rich.aspx?callid=", "4": "manage_problem_rich.aspx?problemid=", "8": "manage_changerequest_rich.aspx?changerequestid=" }[intRecordTypeID];
            if (p) window.open(p + intRecordID, "_blank");
        }
        function cmdPage(intDir) { document.getElementById("txtDir").value = intDir; document.Form1.submit(); }
        function cmdSort(n) { document.getElementById("txtOrderByID").value = n; document.Form1.submit(); }
        function cmdChoose() { window.open("VersaAsset_search.aspx?dmode=1", "_blank"); }
        // VersaAsset_search's chooser hands the chosen asset here: added by its number.
        function cmdApplyAsset(intID, strName) {
            document.getElementById("lstAssetHandle").value = "5";
            document.getElementById("txtAssetHandle").value = intID;
            document.getElementById("btnAdd").click();
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="txtRecordID" runat="server" />
        <input type="hidden" id="txtRecordTypeID" runat="server" />
        <input type="hidden" id="txtAssetID" runat="server" />
        <input type="hidden" id="hdnTemplateID" runat="server" />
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
                <select id="lstPageNum" runat="server" onchange="cmdPage(0);"></select>
                <input type="button" id="btnNext" runat="server" class="btn" value="&gt;" onclick="cmdPage(1);" /></td></tr>
        </table>
        <asp:Literal ID="ltSysMsg" runat="server" />
        <asp:DataGrid ID="dgAssets" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckAsset">
            <Columns>
                <asp:TemplateColumn HeaderText="Asset ID"><ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("AssetDisplayID"))) %></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="AssetID" HeaderText="No." />
                <asp:TemplateColumn HeaderText="Last Updated"><ItemTemplate><asp:Label ID="lastdate" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
                <asp:ButtonColumn CommandName="RemoveAsset" Text="Remove" ButtonType="PushButton" />
            </Columns>
        </asp:DataGrid>
        <asp:DataGrid ID="dgTemplateAssets" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckTemplateAsset">
            <Columns>
                <asp:TemplateColumn HeaderText="Asset ID"><ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("AssetDisplayID"))) %></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="AssetID" HeaderText="No." />
                <asp:TemplateColumn HeaderText="Last Updated"><ItemTemplate><asp:Label ID="lastdate" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
                <asp:ButtonColumn CommandName="RemoveAsset" Text="Remove" ButtonType="PushButton" />
            </Columns>
        </asp:DataGrid>
        <asp:DataGrid ID="dgRecords" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckRecord">
            <Columns>
                <asp:BoundColumn DataField="RecordID" HeaderText="No." />
                <asp:TemplateColumn HeaderText="Status"><ItemTemplate><asp:Label ID="recordStatus" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Logged"><ItemTemplate><asp:Label ID="dateEntered" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Due"><ItemTemplate><asp:Label ID="alert" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
