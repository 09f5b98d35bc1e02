<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="SecondaryCategoryList.aspx.vb" Inherits="BelroLor.SecondaryCategoryList" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Secondary categories</title>
    <script type="text/javascript">
        // The secondary categories of organisations or contacts, shown in ManageSecondaryCategory: a click hands
        // the picked category to the page around it.
        var objRow = null;
        function CmdRecordClick(o) { if (objRow) objRow.style.backgroundColor = ""; objRow = o; o.style.backgroundColor = "#ddeeff"; }
        function CmdSelectRecord(strID, strName) { if (parent && parent.CmdSelectCategory) parent.CmdSelectCategory(strID, strName); }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <asp:GridView ID="gvSecondaryCategory" runat="server" AutoGenerateColumns="false" GridLines="None" ShowHeader="false">
            <Columns><asp:BoundField DataField="SecondaryCategory" /></Columns>
        </asp:GridView>
    </form>
</body>
</html>
