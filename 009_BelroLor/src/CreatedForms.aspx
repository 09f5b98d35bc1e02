<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="CreatedForms.aspx.vb" Inherits="BelroLor.CreatedForms" %>
<%-- The forms, a page at a time (sp_Get_Forms_By_Page; administrators): New and the pencil open formedit.aspx, the
     copy icon clones a form with its questions (hdnClone=1, hdnFormID), Delete removes one (hdnDelete=1), a double-click
     reads its responses (FormResponses.aspx). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Forms</title>
    <script type="text/javascript">
        var objRow = null;
        function CmdRecordClick(o, intFormID) { if (objRow) objRow.style.backgroundColor = ""; objRow = o; o.style.backgroundColor = "#ddeeff"; document.Form1.hdnFormID.value = intFormID; }
        function cmdPage(intDir) { document.Form1.hdnDir.value = intDir; document.Form1.submit(); }
        function cmdNew() { window.open("formedit.aspx", "_blank"); }
        function cmdRefresh() { location.href = "CreatedForms.aspx"; }
        function cmdEditForm(intFormID) { window.open("formedit.aspx?FormID=" + intFormID, "_blank"); }
        function cmdViewForm(intFormID) { window.open("FormResponses.aspx?formid=" + intFormID, "_blank"); }
        function cmdClone(intFormID, strName) {
            if (!confirm("Clone the form " + strName + "?")) return;
            document.Form1.hdnFormID.value = intFormID; document.Form1.hdnClone.value = "1"; document.Form1.submit();
        }
        function cmdDeleteForm(intFormID, strName) {
            if (!confirm("Delete the form " + strName + "?")) return;
            document.Form1.hdnFormID.value = intFormID; document.Form1.hdnDelete.value = "1"; document.Form1.submit();
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnClone" runat="server" />
        <input type="hidden" id="hdnFormID" runat="server" />
        <input type="hidden" id="hdnMaxPages" runat="server" />
        <input type="hidden" id="hdnDir" runat="server" value="0" />
        <input type="hidden" id="hdnDelete" runat="server" />
        <table id="tblPager" runat="server"><tr><td>Page <asp:Label ID="lblPageNum" runat="server" /> of <asp:Label ID="lblNumPages" runat="server" /> (<asp:Label ID="lblNumRecords" runat="server" /> records)</td></tr></table>
        <table id="Table1" runat="server"><tr><td>
            <input type="button" id="btnPrev" runat="server" class="btn" value="&lt;" onclick="cmdPage(-1);" />
            <input type="text" id="txtPageNum" runat="server" size="3" value="1" />
            <input type="button" id="btnNext" runat="server" class="btn" value="&gt;" onclick="cmdPage(1);" /></td></tr></table>
        <asp:DataGrid ID="dgCreatedForms" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="Bound_Forms">
            <Columns>
                <asp:TemplateColumn><ItemTemplate><asp:Image ID="Image1" runat="server" ImageUrl="images/edit.png" AlternateText="Edit" /> <asp:Image ID="Image2" runat="server" ImageUrl="images/copy.png" AlternateText="Clone" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="FormName" HeaderText="Name" />
                <asp:TemplateColumn HeaderText="Published"><ItemTemplate><asp:Image ID="imgPublish" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Created"><ItemTemplate><asp:Label ID="lblCreatedDate" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Last Updated"><ItemTemplate><asp:Label ID="lblLastUpdated" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><input type="button" id="btnDelete" runat="server" class="btn" value="Delete" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
        <table id="tblSysMsg" runat="server"><tr><td><asp:Label ID="lblSysMsg" runat="server" /></td></tr></table>
        <asp:DataGrid ID="dgSurveys" runat="server" Visible="false" />
        <input type="button" id="btnNew" runat="server" class="btn" value="New" onclick="cmdNew();" />
        <input type="button" id="btnDisable" runat="server" class="btn" value="Refresh" onclick="cmdRefresh();" />
    </form>
</body>
</html>
