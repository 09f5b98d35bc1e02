<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Call_Assets.aspx.vb" Inherits="BelroLor.Call_Assets" %>
<%-- Assets and calls (module 5). ?callid=N: the assets linked to the call; Add chooses one from the register
     (assetmain.aspx?dmode=1), Add by handle links the asset whose asset ID, computer name, asset tag or serial
     number is typed, Remove unlinks the chosen one. ?assetid=N (manage_asset's Calls tab): the calls of the asset. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Assets</title>
    <script type="text/javascript">
        var gID = 0, gRow = null;
        function cmdRecordClick(row, intID, strName) {
            if (gRow) gRow.className = "";
            gRow = row; row.className = "selected"; gID = intID;
        }
        function cmdRecordDblClick(row, intID, strName) { window.open("manage_asset.aspx?assetid=" + intID, "_blank"); }
        function cmdChoose() { window.open("assetmain.aspx?dmode=1", "_blank"); }
        // assetmain's Apply in choose mode hands the chosen asset here.
        function cmdApplyAsset(intID, strName) {
            document.getElementById("txtAssetID").value = intID;
            document.getElementById("txtRemove").value = "";
            document.Form1.submit();
        }
        function cmdAddByHandle() {
            if (document.getElementById("txtAssetHandle").value == "") return;
            document.getElementById("txtAssetID").value = "-99";
            document.getElementById("txtRemove").value = "";
            document.Form1.submit();
        }
        function cmdRemove() {
            if (gID == 0) return;
            document.getElementById("txtAssetID").value = gID;
            document.getElementById("txtRemove").value = "1";
            document.Form1.submit();
        }
        function cmdCallDblClick(intCallID) { window.open("manage_call_rich.aspx?callid=" + intCallID, "_blank"); }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="txtCallID" runat="server" />
        <input type="hidden" id="txtAssetID" runat="server" />
        <input type="hidden" id="txtRemove" runat="server" />
        <table id="tblAssetHeader" runat="server" class="table">
            <tr><td>
                <input type="button" class="btn" value="Add" onclick="cmdChoose();" />
                <input type="button" class="btn" value="Remove" onclick="cmdRemove();" />
                &nbsp; By <select id="lstAssetHandle" runat="server">
                    <option value="1" selected="selected">Asset ID</option>
                    <option value="2">Computer Name</option>
                    <option value="3">Asset Tag</option>
                    <option value="4">Serial No.</option>
                </select>
                <input type="text" id="txtAssetHandle" runat="server" />
                <input type="button" class="btn" value="Add by handle" onclick="cmdAddByHandle();" />
            </td></tr>
        </table>
        <asp:DataGrid ID="dgAssets" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckAsset">
            <Columns>
                <asp:BoundColumn DataField="AssetDisplayID" HeaderText="Asset ID" />
                <asp:TemplateColumn HeaderText="Last Updated"><ItemTemplate><asp:Label ID="lastdate" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
        <asp:DataGrid ID="dgCalls" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckCall">
            <Columns>
                <asp:HyperLinkColumn DataTextField="CallID" DataNavigateUrlField="CallID" DataNavigateUrlFormatString="javascript:cmdCallDblClick({0});" />
                <asp:BoundColumn DataField="Subject" HeaderText="Subject" />
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="callStatus" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Logged"><ItemTemplate><asp:Label ID="dateEntered" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="QueueName" />
                <asp:BoundColumn DataField="GroupName" />
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="alert" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
