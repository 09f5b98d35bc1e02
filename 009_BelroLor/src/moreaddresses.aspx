<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="moreaddresses.aspx.vb" Inherits="BelroLor.MoreAddresses" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Addresses</title>
    <script type="text/javascript">
        // The addresses of an organisation or contact: paging (hdnDir -1/+1, lstPageNum), sort (hdnSortBy,
        // negative descending), hdnDelete 1 deletes the ticked rows; a double click opens crm_Address_Manage.
        var objRow = null;
        function CmdPage(intDir) { document.Form1.hdnDir.value = intDir; document.Form1.submit(); }
        function CmdSort(intSortBy) { document.Form1.hdnSortBy.value = intSortBy; document.Form1.submit(); }
        function CmdRecordClick(o) { if (objRow) objRow.style.backgroundColor = ""; objRow = o; o.style.backgroundColor = "#ddeeff"; }
        function CmdOpenAddress(strQuery) {
            var f = document.Form1;
            window.open("crm_Address_Manage.aspx?ParentTypeID=" + f.hdnParentTypeID.value + "&ParentID=" + f.hdnParentID.value + strQuery, "_blank", "width=800,height=600");
        }
        // A new address takes the number after the highest listed (3 on for a contact, 2 on for an organisation).
        function CmdNewAddress() {
            var intNum = (document.Form1.hdnParentTypeID.value == "1") ? 1 : 2;
            var rows = document.getElementById("gvAddresses") ? document.getElementById("gvAddresses").rows : [];
            for (var i = 0; i < rows.length; i++) {
                var m = /CmdEditAddress\((\d+)/.exec(rows[i].getAttribute("ondblclick") || "");
                if (m && parseInt(m[1], 10) > intNum) intNum = parseInt(m[1], 10);
            }
            CmdOpenAddress("&AddressNum=" + (intNum + 1));
        }
        function CmdEditAddress(intNum, intType) { CmdOpenAddress("&AddressNum=" + intNum + "&AddressType=" + intType); }
        function CmdDelete() {
            if (!confirm("Delete the ticked addresses?")) return;
            document.Form1.hdnDelete.value = "1";
            document.Form1.submit();
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnSortBy" runat="server" />
        <input type="hidden" id="hdnMaxPages" runat="server" value="1" />
        <input type="hidden" id="hdnDir" runat="server" value="0" />
        <input type="hidden" id="hdnParentID" runat="server" />
        <input type="hidden" id="hdnParentTypeID" runat="server" />
        <input type="hidden" id="hdnDelete" runat="server" />
        <table id="Table1" runat="server"><tr><td>
            <input type="button" value="New address" onclick="CmdNewAddress();" />
            <input type="button" id="btnDelete" runat="server" value="Delete" onclick="CmdDelete();" />
        </td></tr></table>
        <table id="tblPager" runat="server"><tr><td>
            <input type="button" id="btnPrev" runat="server" value="&lt;" onclick="CmdPage(-1);" />
            Page <select id="lstPageNum" runat="server" onchange="CmdPage(0);"></select>
            <input type="button" id="btnNext" runat="server" value="&gt;" onclick="CmdPage(1);" />
            <asp:Label ID="lblPageNum" runat="server" /> of <asp:Label ID="lblNumPages" runat="server" />
            (<asp:Label ID="lblNumRecords" runat="server" /> addresses)
        </td></tr></table>
        <asp:GridView ID="gvAddresses" runat="server" AutoGenerateColumns="false" GridLines="None">
            <Columns>
                <asp:TemplateField><ItemTemplate><asp:Label ID="lblAddressName" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Label ID="lblAddress" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Label ID="lblPhone" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:HyperLink ID="hypEmail" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:CheckBox ID="chkDelete" runat="server" />
                    <input type="hidden" id="hdnAddressID" runat="server" value='<%# Eval("AddressID").ToString() %>' /></ItemTemplate></asp:TemplateField>
            </Columns>
        </asp:GridView>
        <asp:Label ID="lblSysMsg" runat="server" />
    </form>
</body>
</html>
