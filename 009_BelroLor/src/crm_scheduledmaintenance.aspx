<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="crm_scheduledmaintenance.aspx.vb" Inherits="BelroLor.ScheduledMaintenance" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Scheduled maintenance</title>
    <script type="text/javascript">
        // Organisations and contacts with maintenance due (from today on, or as searched): paging (hdnDir
        // -1/+1, lstPageNum), sort (hdnSortBy, negative descending); a double click opens the record.
        var objRow = null;
        function CmdPage(intDir) { document.Form1.hdnDir.value = intDir; document.Form1.submit(); }
        function CmdSort(intSortBy) { document.Form1.hdnSortBy.value = intSortBy; document.Form1.submit(); }
        function CmdRecordClick(o) { if (objRow) objRow.style.backgroundColor = ""; objRow = o; o.style.backgroundColor = "#ddeeff"; }
        function CmdViewDetails(intParentTypeID, strParentID) {
            window.open(intParentTypeID == 1 ? "ManageOrganization.aspx?organizationid=" + strParentID : "ManageContact.aspx?contactid=" + strParentID, "_blank", "width=900,height=700");
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnMaxPages" runat="server" value="1" />
        <input type="hidden" id="hdnDir" runat="server" value="0" />
        <input type="hidden" id="hdnSortBy" runat="server" />
        <input type="hidden" id="hdnKeywords" runat="server" />
        <input type="hidden" id="hdnUsing" runat="server" />
        <input type="hidden" id="hdnSearchWithin" runat="server" />
        <input type="hidden" id="hdnDateField" runat="server" />
        <input type="hidden" id="hdnSDate" runat="server" />
        <input type="hidden" id="hdnEDate" runat="server" />
        <input type="hidden" id="hdnCategory1" runat="server" />
        <input type="hidden" id="hdnCategory2" runat="server" />
        <p>
            <input type="button" id="btnPrev" runat="server" value="&lt;" onclick="CmdPage(-1);" />
            Page <select id="lstPageNum" runat="server" onchange="CmdPage(0);"></select>
            <input type="button" id="btnNext" runat="server" value="&gt;" onclick="CmdPage(1);" />
            <asp:Label ID="lblPageNum" runat="server" /> of <asp:Label ID="lblNumPages" runat="server" />
            (<asp:Label ID="lblNumRecords" runat="server" /> records)
        </p>
        <asp:GridView ID="gvMaintenance" runat="server" AutoGenerateColumns="false" GridLines="None">
            <Columns>
                <asp:TemplateField><ItemTemplate><asp:Image ID="imgStatus" runat="server" /> <asp:Label ID="lblTitle" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Label ID="lblScheduleMaintenance" runat="server" /></ItemTemplate></asp:TemplateField>
            </Columns>
        </asp:GridView>
        <asp:Label ID="lblSysMsg" runat="server" />
    </form>
</body>
</html>
