<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ManageSecondaryCategory.aspx.vb" Inherits="BelroLor.ManageSecondaryCategory" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Secondary categories</title>
    <script type="text/javascript">
        // Adds (hdnSave 1, txtSecondaryCategory) or removes (hdnDelete 1, hdnSecondaryCategoryID picked in the list)
        // a secondary category of organisations (ParentTypeID 1) or contacts (2).
        function CmdSelectCategory(strID, strName) {
            document.Form1.hdnSecondaryCategoryID.value = strID;
            document.Form1.hdnSecondaryCategory.value = strName;
        }
        function CmdAdd() {
            if (document.Form1.txtSecondaryCategory.value == "") { alert("Please enter a category."); return; }
            document.Form1.hdnSave.value = "1";
            document.Form1.submit();
        }
        function CmdRemove() {
            var f = document.Form1;
            if (f.hdnSecondaryCategoryID.value == "") { alert("Please select a category."); return; }
            if (!confirm("Remove the category '" + f.hdnSecondaryCategory.value + "'?")) return;
            f.hdnDelete.value = "1";
            f.submit();
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnParentTypeID" runat="server" />
        <input type="hidden" id="hdnSecondaryCategoryID" runat="server" />
        <input type="hidden" id="hdnSecondaryCategory" runat="server" />
        <input type="hidden" id="hdnDelete" runat="server" />
        <input type="hidden" id="hdnSave" runat="server" />
        <h3><asp:Label ID="lblTabTitle" runat="server" /> secondary categories</h3>
        <iframe src="SecondaryCategoryList.aspx?ParentTypeID=<%# hdnParentTypeID.Value %>" width="100%" height="250"></iframe>
        <p>
            <input type="text" id="txtSecondaryCategory" runat="server" />
            <input type="button" id="btnAdd" runat="server" value="Add" onclick="CmdAdd();" />
            <input type="button" id="btnRemove" runat="server" value="Remove" onclick="CmdRemove();" />
            <input type="button" id="btnClose" runat="server" value="Close" onclick="window.close();" />
        </p>
    </form>
</body>
</html>
