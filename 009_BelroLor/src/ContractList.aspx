<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ContractList.aspx.vb" Inherits="BelroLor.ContractList" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Contracts</title>
    <script type="text/javascript">
        // The contracts of a contact or organisation, by status (hdnStatusIDs: the ticked statuses as a
        // comma list): paging (hdnDir -1/+1, lstPageNum), sort (hdnSortBy, negative descending); a double
        // click opens ManageContract.
        var objRow = null;
        function CmdPage(intDir) { document.Form1.hdnDir.value = intDir; document.Form1.submit(); }
        function CmdSort(intSortBy) { document.Form1.hdnSortBy.value = intSortBy; document.Form1.submit(); }
        function CmdRecordClick(o) { if (objRow) objRow.style.backgroundColor = ""; objRow = o; o.style.backgroundColor = "#ddeeff"; }
        function CmdStatus() {
            var o = document.Form1.lstStatus, ids = [];
            for (var i = 0; i < o.options.length; i++) if (o.options[i].selected) ids.push(o.options[i].value);
            location.href = "ContractList.aspx?StatusIDs=" + ids.join(",") + "&ContactID=" + document.Form1.hdnContactID.value +
                "&OrganizationID=" + document.Form1.hdnOrganizationID.value;
        }
        function CmdOpenContract(strQuery) {
            var f = document.Form1;
            window.open("ManageContract.aspx?ContactID=" + f.hdnContactID.value + "&OrganizationID=" + f.hdnOrganizationID.value +
                "&ParentTypeID=" + (f.hdnContactID.value != "" ? 2 : 1) + strQuery, "_blank", "width=900,height=700");
        }
        function CmdNewContract() { CmdOpenContract(""); }
        function CmdEditContract(strID) { CmdOpenContract("&ContractID=" + strID); }
        window.onload = function () {
            var o = document.Form1.lstStatus, ids = "," + document.Form1.hdnStatusIDs.value + ",";
            for (var i = 0; i < o.options.length; i++) o.options[i].selected = ids.indexOf("," + o.options[i].value + ",") >= 0;
        };
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnContactID" runat="server" />
        <input type="hidden" id="hdnOrganizationID" runat="server" />
        <input type="hidden" id="hdnSortBy" runat="server" />
        <input type="hidden" id="hdnMaxPages" runat="server" value="1" />
        <input type="hidden" id="hdnDir" runat="server" value="0" />
        <input type="hidden" id="hdnKeywords" runat="server" />
        <input type="hidden" id="hdnUsing" runat="server" />
        <input type="hidden" id="hdnSearchWithin" runat="server" />
        <input type="hidden" id="hdnDateField" runat="server" />
        <input type="hidden" id="hdnSDate" runat="server" />
        <input type="hidden" id="hdnEDate" runat="server" />
        <input type="hidden" id="hdnCategory1" runat="server" />
        <input type="hidden" id="hdnCategory2" runat="server" />
        <input type="hidden" id="hdnStatusIDs" runat="server" />
        <table id="Table1" runat="server"><tr><td>
            <input type="button" value="New contract" onclick="CmdNewContract();" />
            Status <select id="lstStatus" runat="server" multiple="true" size="3"></select>
            <input type="button" value="Show" onclick="CmdStatus();" />
        </td></tr></table>
        <table id="tblPager" runat="server"><tr><td>
            <input type="button" id="btnPrev" runat="server" value="&lt;" onclick="CmdPage(-1);" />
            Page <select id="lstPageNum" runat="server" onchange="CmdPage(0);"></select>
            <input type="button" id="btnNext" runat="server" value="&gt;" onclick="CmdPage(1);" />
            <asp:Label ID="lblPageNum" runat="server" /> of <asp:Label ID="lblNumPages" runat="server" />
            (<asp:Label ID="lblNumRecords" runat="server" /> contracts)
        </td></tr></table>
        <asp:GridView ID="gvContracts" runat="server" AutoGenerateColumns="false" GridLines="None">
            <Columns>
                <asp:TemplateField><ItemTemplate><asp:Label ID="lblContractNum" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Label ID="lblContractTitle" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Label ID="lblStartDate" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Label ID="lblEndDate" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Label ID="lblContractStatus" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Label ID="lblLastUpdated" runat="server" /></ItemTemplate></asp:TemplateField>
            </Columns>
        </asp:GridView>
        <asp:Label ID="lblSysMsg" runat="server" />
    </form>
</body>
</html>
