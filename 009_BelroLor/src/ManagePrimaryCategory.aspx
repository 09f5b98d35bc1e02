<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ManagePrimaryCategory.aspx.vb" Inherits="BelroLor.ManagePrimaryCategory" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Primary categories</title>
    <script type="text/javascript">
        // Adds (hdnSave 1, txtPrimaryCategory) or removes (hdnDelete 1, hdnPrimaryCategoryID picked in the list)
        // a primary category of organisations (ParentTypeID 1) or contacts (2).
        function CmdSelectCategory(strID, strName) {
            document.Form1.hdnPrimaryCategoryID.value = strID;
            document.Form1.hdnPrimaryCategory.value = strName;
        }
        function CmdAdd() {
            if (document.Form1.txtPrimaryCategory.value == "") { alert("Please enter a category."); return; }
            document.Form1.hdnSave.value = "1";
            document.Form1.submit();
        }
        function CmdRemove() {
            var f = document.Form1;
            if (f.hdnPrimaryCategoryID.value == "") { alert("Please select a category."); return; }
            if (!confirm("Remove the category '" + f.hdnPrimaryCategory.value + "'?")) return;
            f.hdnDelete.value = "1";
            f.submit();
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnParentTypeID" runat="server" />
        <input type="hidden" id="hdnPrimaryCategoryID" runat="server" />
        <input type="hidden" id="hdnPrimaryCategory" runat="server" />
        <input type="hidden" id="hdnDelete" runat="server" />
        <input type="hidden" id="hdnSave" runat="server" />
        <h3><asp:Label ID="lblTabTitle" runat="server" /> primary categories</h3>
        <iframe src="PrimaryCategoryList.aspx?ParentTypeID=<%# hdnParentTypeID.Value %>" width="100%" height="250"></iframe>
        <p>
            <input type="text" id="txtPrimaryCategory" runat="server" />
            <input type="button" id="btnAdd" runat="server" value="Add" onclick="CmdAdd();" />
            <input type="button" id="btnRemove" runat="server" value="Remove" onclick="CmdRemove();" />
            <input type="button" id="btnRefresh" runat="server" value="Refresh" onclick="document.Form1.submit();" />
            <input type="button" id="btnClose" runat="server" value="Close" onclick="window.close();" />
        </p>
    </form>
</body>
</html>
