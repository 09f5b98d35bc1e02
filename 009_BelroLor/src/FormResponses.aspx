<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="FormResponses.aspx.vb" Inherits="BelroLor.FormResponses" %>
<%-- A form's responses (?formid), a page at a time (sp_Get_FormResponses_By_Page); opened from CreatedForms.aspx. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Form Responses</title>
    <script type="text/javascript">
        var objRow = null;
        function CmdRecordClick(o) { if (objRow) objRow.style.backgroundColor = ""; objRow = o; o.style.backgroundColor = "#ddeeff"; }
        function cmdPage(intDir) { document.Form1.hdnDir.value = intDir; document.Form1.submit(); }
        // The response's form is filled in and shown by the forms module (versaFCT), not part of this site.
        function cmdViewForm(strResponseID, strInstanceID) { }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnFormID" runat="server" />
        <input type="hidden" id="hdnMaxPages" runat="server" />
        <input type="hidden" id="hdnDir" runat="server" value="0" />
        <table id="tblPager" runat="server"><tr><td>Page <asp:Label ID="lblPageNum" runat="server" /> of <asp:Label ID="lblNumPages" runat="server" /> (<asp:Label ID="lblNumRecords" runat="server" /> responses)
            <input type="button" id="btnPrev" runat="server" class="btn" value="&lt;" onclick="cmdPage(-1);" />
            <input type="text" id="txtPageNum" runat="server" size="3" value="1" />
            <input type="button" id="btnNext" runat="server" class="btn" value="&gt;" onclick="cmdPage(1);" /></td></tr></table>
        <asp:DataGrid ID="dgFormResponses" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="Bound_FormResponses">
            <Columns>
                <asp:BoundColumn DataField="ResponseID" HeaderText="Response" />
                <asp:TemplateColumn HeaderText="Entered"><ItemTemplate><asp:Label ID="lblDateEntered" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Last Updated"><ItemTemplate><asp:Label ID="lblLastUpdated" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
        <table id="tblSysMsg" runat="server"><tr><td><asp:Label ID="lblSysMsg" runat="server" /></td></tr></table>
    </form>
</body>
</html>
