<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="FunctionList.aspx.vb" Inherits="BelroLor.FunctionList" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Functions</title>
    <script type="text/javascript">
        // CRM functions (events) at the venues: paging (hdnDir -1/+1, lstPageNum), sort (hdnSortBy, negative
        // descending), first-letter filter (?AFilter=); administrators archive the ticked rows (hdnDelete 1).
        var objRow = null;
        function CmdPage(intDir) { document.Form1.hdnDir.value = intDir; document.Form1.submit(); }
        function CmdSort(intSortBy) { document.Form1.hdnSortBy.value = intSortBy; document.Form1.submit(); }
        function CmdRecordClick(o) { if (objRow) objRow.style.outline = ""; objRow = o; o.style.outline = "2px solid #336699"; }
        function CmdEditFunction(strID) { window.open("Correspondences.aspx?ParentTypeID=3&FunctionID=" + strID, "_blank", "width=900,height=600"); }
        function CmdDelete() {
            if (!confirm("Archive the ticked functions (and bring back the unticked)?")) return;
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
        <input type="hidden" id="hdnDelete" runat="server" />
        <input type="hidden" id="hdnAFilter" runat="server" />
        <input type="hidden" id="hdnKeywords" runat="server" />
        <input type="hidden" id="hdnUsing" runat="server" />
        <input type="hidden" id="hdnSearchWithin" runat="server" />
        <input type="hidden" id="hdnDateField" runat="server" />
        <input type="hidden" id="hdnSDate" runat="server" />
        <input type="hidden" id="hdnEDate" runat="server" />
        <input type="hidden" id="hdnCategory1" runat="server" />
        <p>
            <input type="button" id="btnPrev" runat="server" value="&lt;" onclick="CmdPage(-1);" />
            Page <select id="lstPageNum" runat="server" onchange="CmdPage(0);"></select>
            <input type="button" id="btnNext" runat="server" value="&gt;" onclick="CmdPage(1);" />
            <asp:Label ID="lblPageNum" runat="server" /> of <asp:Label ID="lblNumPages" runat="server" />
            (<asp:Label ID="lblNumRecords" runat="server" /> functions)
            <input type="checkbox" id="chkShowArchive" runat="server" onclick="document.Form1.submit();" /> <span id="lblShowArchive" runat="server">Show archived</span>
        </p>
        <asp:DataGrid ID="dgFunctions" runat="server" AutoGenerateColumns="false" GridLines="None" OnItemDataBound="Bound_Functions">
            <Columns>
                <asp:BoundColumn DataField="FunctionName" />
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="lblVenue" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="lblFunctionDate" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="lblDateEntered" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="lblLastUpdated" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkDelete" runat="server" /><input type="hidden" id="hdnFunctionID" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
        <asp:Label ID="lblSysMsg" runat="server" />
    </form>
</body>
</html>
