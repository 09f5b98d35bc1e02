<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="categorysets.aspx.vb" Inherits="BelroLor.categorysets" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Category sets</title>

    <script type="text/javascript">

        // The category sets of organisations (ParentTypeID 1) or contacts (2): which secondary category goes with
        // which primary one (category_service.asmx offers a record's secondary categories by them). A set is
        // chosen in the list (double click) or made from a primary and a secondary category picked in the two
        // lists below; Save posts ParentTypeID, Category1, Category2 and CategorySetID (0: a new set), Delete
        // posts delmode 1.
        var objRow = null;
        function CmdRecordClick(o) {
            if (objRow) objRow.className = objRow.className.replace(" selectedRow", "");
            objRow = o;
            o.className += " selectedRow";
        }

        function cmdRecordDblClick(o, strParentTypeID, strCategorySetID, strPrimaryID, strSecondaryID) {
            var f = document.Form1;
            f.CategorySetID.value = strCategorySetID;
            f.Category1.value = strPrimaryID;
            f.Category2.value = strSecondaryID;
            document.getElementById("spnCategory1").innerHTML = o.cells[0].innerHTML;
            document.getElementById("spnCategory2").innerHTML = o.cells[1].innerHTML;
        }

        // The category lists below call this with the category clicked; the list the click came from has the focus.
        function CmdSelectCategory(strID, strName) {
            var n = document.activeElement && document.activeElement.id == "frmSecondary" ? "2" : "1";
            document.Form1["Category" + n].value = strID;
            document.getElementById("spnCategory" + n).textContent = strName;
        }

        function cmdNew() {
            var f = document.Form1;
            f.CategorySetID.value = "0"; f.Category1.value = ""; f.Category2.value = "";
            document.getElementById("spnCategory1").innerHTML = document.getElementById("spnCategory2").innerHTML = "";
        }

        function cmdSave() {
            var f = document.Form1;
            if (f.Category1.value == "" || f.Category2.value == "") { alert("Please choose a primary and a secondary category."); return; }
            f.delmode.value = "0";
            f.submit();
        }

        function cmdDelete() {
            var f = document.Form1;
            if (f.CategorySetID.value == "0") { alert("Please choose a category set."); return; }
            if (!confirm("Delete this category set?")) return;
            f.delmode.value = "1";
            f.submit();
        }

    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" name="ParentTypeID" value="<%= Server.HtmlEncode(Request.QueryString("ParentTypeID")) %>" />
        <input type="hidden" name="CategorySetID" value="0" />
        <input type="hidden" name="Category1" />
        <input type="hidden" name="Category2" />
        <input type="hidden" name="delmode" value="0" />

        <asp:GridView ID="gvCategorySets" runat="server" AutoGenerateColumns="false" CssClass="datagrid" GridLines="None" Width="100%">
            <Columns>
                <asp:BoundField DataField="PrimaryCategory" HeaderText="Primary category" />
                <asp:BoundField DataField="SecondaryCategory" HeaderText="Secondary category" />
            </Columns>
            <EmptyDataTemplate>No category sets.</EmptyDataTemplate>
        </asp:GridView>
        <asp:DataGrid ID="dgKeySets" runat="server" Visible="false" />

        <table class="form-table" style="width:100%">
            <tr><td>Primary category: <span id="spnCategory1"></span></td><td>Secondary category: <span id="spnCategory2"></span></td></tr>
            <tr><td><iframe id="frmPrimary" src="PrimaryCategoryList.aspx?ParentTypeID=<%= Server.UrlEncode(Request.QueryString("ParentTypeID")) %>" style="width:100%;height:200px;border:0"></iframe></td>
                <td><iframe id="frmSecondary" src="SecondaryCategoryList.aspx?ParentTypeID=<%= Server.UrlEncode(Request.QueryString("ParentTypeID")) %>" style="width:100%;height:200px;border:0"></iframe></td></tr>
        </table>
        <div class="toolbar">
            <input type="button" value="New" onclick="cmdNew();" />
            <input type="button" value="Save" onclick="cmdSave();" />
            <input type="button" value="Delete" onclick="cmdDelete();" />
            <input type="button" value="Close" onclick="window.close();" />
        </div>
    </form>
</body>
</html>
