<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="manage_campaign.aspx.vb" Inherits="BelroLor.manage_campaign" %>
<%-- CRM campaign target lists (?campaignid), built like an ixvador report: a base table, fields (hdnReportFields
     "name,field,alias,cast;..."), filters (hdnAppliedFilters "idx,field,operator 1-4,value:...") and a date range.
     Run posts the form; Save (hdnSave=1) stores it in tbl_ixvadorCampaigns under hdnCampaignName. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Campaigns</title>

    <script type="text/javascript">

        var gCampaignID = "", gRow = null;

        function CmdRecordClick(objRow) {
            if (gRow) gRow.style.backgroundColor = "";
            gRow = objRow;
            objRow.style.backgroundColor = "#cce8ff";
        }

        function CmdRowSelected(intCampaignID) { gCampaignID = intCampaignID; }

        function CmdEditRecord() {
            if (gCampaignID != "") location.href = "manage_campaign.aspx?campaignid=" + gCampaignID;
        }

        // The hidden start and end dates from the day, month and year lists.
        function cmdSetDates() {
            var f = document.forms[0];
            f.startDate.value = f.field4.value + "-" + f.field3.value + "-" + f.field2.value;
            f.endDate.value = f.field7.value + "-" + f.field6.value + "-" + f.field5.value;
        }

        function cmdRun() {
            cmdSetDates();
            document.forms[0].hdnSave.value = "0";
            document.forms[0].submit();
        }

        function cmdSave() {
            var strName = prompt("Campaign name", document.forms[0].hdnCampaignName.value);
            if (!strName) return;
            cmdSetDates();
            document.forms[0].hdnCampaignName.value = strName;
            document.forms[0].hdnSave.value = "1";
            document.forms[0].submit();
        }

    </script>
</head>
<body>
    <form id="form1" runat="server">
        <input type="hidden" id="hdnMode" runat="server" />
        <input type="hidden" id="hdnCampaignID" runat="server" value="0" />
        <input type="hidden" id="hdnCampaignName" runat="server" />
        <input type="hidden" id="hdnSave" runat="server" value="0" />
        <input type="hidden" id="hdnBrowse" runat="server" />
        <input type="hidden" id="hdnTabID" runat="server" value="1" />
        <input type="hidden" id="hdnReportTemplateID" runat="server" value="0" />
        <input type="hidden" id="hdnBaseTable" runat="server" />
        <input type="hidden" id="hdnReportCategory" runat="server" />
        <input type="hidden" id="hdnReportChart" runat="server" />
        <input type="hidden" id="hdnReportFields" runat="server" />
        <input type="hidden" id="hdnAppliedFilters" runat="server" />
        <input type="hidden" id="hdnDateField" runat="server" value="0" />
        <input type="hidden" id="hdnSortBy" runat="server" />
        <input type="hidden" id="hdnMaxPages" runat="server" />
        <input type="hidden" id="hdnDir" runat="server" />
        <asp:PlaceHolder ID="plc1" runat="server" />

        <h3>Campaigns (<asp:Label ID="lblNumRecords" runat="server" />)</h3>
        <asp:GridView ID="gvCampaignListing" runat="server" AutoGenerateColumns="False" CssClass="grid" Width="100%">
            <Columns>
                <asp:BoundField DataField="CampaignName" HeaderText="Campaign" />
                <asp:BoundField DataField="CreatedByName" HeaderText="Created by" />
                <asp:BoundField DataField="LastUpdated" HeaderText="Last updated" />
            </Columns>
        </asp:GridView>
        <asp:Label ID="lblSysMsg" runat="server" Text="No campaigns yet." />

        <h3>Target list</h3>
        <table class="form">
            <tr><td>Type</td><td><select id="lstReportType" runat="server"></select></td>
                <td>Category</td><td><select id="lstReportCategory" runat="server"></select></td>
                <td>Chart</td><td><select id="lstChartType" runat="server"></select></td></tr>
            <tr><td>Show</td><td><select id="lstShow" runat="server">
                    <option value="0">All</option><option value="10">Top 10</option><option value="50">Top 50</option><option value="100">Top 100</option>
                </select></td>
                <td>Table</td><td><input type="checkbox" id="cboxShowTable" runat="server" checked="checked" /></td></tr>
            <tr><td>From</td><td colspan="5"><input type="hidden" id="startDate" runat="server" />
                <select id="field2" runat="server"></select> <select id="field3" runat="server"></select> <select id="field4" runat="server"></select></td></tr>
            <tr><td>To</td><td colspan="5"><input type="hidden" id="endDate" runat="server" />
                <select id="field5" runat="server"></select> <select id="field6" runat="server"></select> <select id="field7" runat="server"></select></td></tr>
        </table>
        <div id="divSourceArea" runat="server" class="sourceArea"></div>
        <div id="divDropArea" runat="server" class="dropArea"></div>
        <input type="button" value="Run" onclick="cmdRun();" />
        <input type="button" value="Save" onclick="cmdSave();" />

        <asp:Label ID="lblReportError" runat="server" Visible="False" />
        <asp:GridView ID="gvReportResults" runat="server" AutoGenerateColumns="True" AllowSorting="True" CssClass="grid" Width="100%" />
    </form>
</body>
</html>
