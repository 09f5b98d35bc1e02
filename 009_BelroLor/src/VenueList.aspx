<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="VenueList.aspx.vb" Inherits="BelroLor.VenueList" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Venues</title>
    <script type="text/javascript">
        // The venues (shown in MainVenues): paging (hdnDir -1/+1, lstPageNum), sort (hdnSortBy, negative
        // descending); a click hands the venue and its to-be-deleted mark to MainVenues, a double click edits it.
        var objRow = null;
        function CmdPage(intDir) { document.Form1.hdnDir.value = intDir; document.Form1.submit(); }
        function CmdSort(intSortBy) { document.Form1.hdnSortBy.value = intSortBy; document.Form1.submit(); }
        function CmdRecordClick(o, strVenueID, blnToBeDeleted) {
            if (objRow) objRow.style.outline = ""; objRow = o; o.style.outline = "2px solid #336699";
            if (parent && parent.CmdSelectVenue) parent.CmdSelectVenue(strVenueID, blnToBeDeleted);
        }
        function CmdDoubleClick() { if (parent && parent.CmdEdit) parent.CmdEdit(); }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnSortBy" runat="server" />
        <input type="hidden" id="hdnMaxPages" runat="server" value="1" />
        <input type="hidden" id="hdnDir" runat="server" value="0" />
        <table id="Table1" runat="server"><tr><td>
            <input type="checkbox" id="chkShowArchive" runat="server" onclick="document.Form1.submit();" /> <span id="lblShowArchive" runat="server">Show venues marked for deletion</span>
        </td></tr></table>
        <table id="tblPager" runat="server"><tr><td>
            <input type="button" id="btnPrev" runat="server" value="&lt;" onclick="CmdPage(-1);" />
            Page <select id="lstPageNum" runat="server" onchange="CmdPage(0);"></select>
            <input type="button" id="btnNext" runat="server" value="&gt;" onclick="CmdPage(1);" />
            <asp:Label ID="lblPageNum" runat="server" /> of <asp:Label ID="lblNumPages" runat="server" />
            (<asp:Label ID="lblNumRecords" runat="server" /> venues)
        </td></tr></table>
        <asp:DataGrid ID="dgVenues" runat="server" AutoGenerateColumns="false" GridLines="None" OnItemDataBound="Bound_Venues">
            <Columns>
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="lblVenue" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="lblLocation" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="lblLastUpdated" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
        <asp:Label ID="lblSysMsg" runat="server" />
    </form>
</body>
</html>
