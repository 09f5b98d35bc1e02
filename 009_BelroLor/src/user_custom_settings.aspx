<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="user_custom_settings.aspx.vb" Inherits="BelroLor.user_custom_settings" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>My Home settings</title>

    <script type="text/javascript">

        // Report parameters the lists can hold: properties and their lookups (system labels of this site).
        var arySRSProperties = <asp:Literal ID="ltrSRSProperties" runat="server" />;
        var arySRSLookupQueries = <asp:Literal ID="ltrSRSLookupQueries" runat="server" />;
        var aryCRMProperties = <asp:Literal ID="ltrCRMProperties" runat="server" />;
        var aryCRMLookupQueries = <asp:Literal ID="ltrCRMLookupQueries" runat="server" />;

        function cmdTab(intTab) {
            document.Form1.hdnTabID.value = intTab;
            document.getElementById("divLinks").style.display = intTab == 2 ? "none" : "";
            document.getElementById("divReports").style.display = intTab == 2 ? "" : "none";
        }

        function cmdAddLink() {
            var f = document.Form1;
            if (f.txtTitle.value == "" || f.txtURL.value == "" || f.txtURL.value == "http://") {
                alert("Please enter a title and an address.");
                return;
            }
            f.submit();
        }

        // The rows' Remove buttons (the code behind sets their onclick): intType 1 = a link, 2 = a report.
        function cmdRemoveItem(intRow, intType) {
            var f = document.Form1;
            (intType == "1" ? f.hdnRemLink : f.hdnRemReport).value = intRow;
            f.submit();
        }

        // The row tooltips and row click the code behind sets.
        function Tip(strText) { window.status = strText; }
        function UnTip() { window.status = ""; }
        function CmdRecordClick(objRow) { }

        // A report with its date range (months before/after today) and free text as its parameters.
        function cmdAddReport() {
            var f = document.Form1, lst = f.lstReport;
            if (lst.value == "0" || lst.value == "") {
                alert("Please select a report.");
                return;
            }
            f.hdnReportName.value = lst.options[lst.selectedIndex].text;
            f.hdnParameters.value = "startdate=" + encodeURIComponent(f.lstStartDate.value + ":" + f.lstStartDateValues.value) +
                "&enddate=" + encodeURIComponent(f.lstEndDate.value + ":" + f.lstEndDateValues.value) +
                "&freetext=" + encodeURIComponent(f.txtFreeText.value);
            if (f.txtReportTitle.value == "") f.txtReportTitle.value = f.hdnReportName.value;
            f.submit();
        }

        function init() {
            cmdTab(document.Form1.hdnTabID.value == "2" ? 2 : 1);
        }

    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnTabID" runat="server" />
        <input type="hidden" id="hdnReportName" runat="server" />
        <input type="hidden" id="hdnParameters" runat="server" />
        <input type="hidden" id="hdnRemReport" runat="server" />
        <input type="hidden" id="hdnRemLink" runat="server" />
        <p class="headingText">My Home</p>
        <span class="tab" onclick="cmdTab(1);">My links</span> | <span class="tab" onclick="cmdTab(2);">My reports</span>

        <div id="divLinks">
            <table class="form-table">
                <tr><td><label for="txtTitle">Title</label></td><td><input type="text" id="txtTitle" runat="server" /></td></tr>
                <tr><td><label for="txtURL">Address</label></td><td><input type="text" id="txtURL" runat="server" value="http://" /></td></tr>
                <tr><td><label for="lstTarget">Open in</label></td><td><select id="lstTarget" runat="server"><option value="_blank">A new window</option><option value="_self">My Home</option></select></td></tr>
            </table>
            <input type="button" value="Add link" onclick="cmdAddLink();" />
            <asp:GridView ID="gvMyLinks" runat="server" AutoGenerateColumns="false" CssClass="datagrid" GridLines="None">
                <Columns>
                    <asp:TemplateField HeaderText="Title"><ItemTemplate><%# Server.HtmlEncode(Eval("Title").ToString) %></ItemTemplate></asp:TemplateField>
                    <asp:TemplateField HeaderText="Address"><ItemTemplate><%# Server.HtmlEncode(Eval("URL").ToString) %></ItemTemplate></asp:TemplateField>
                    <asp:TemplateField><ItemTemplate><input type="button" id="btnRemoveLink" runat="server" value="Remove" /></ItemTemplate></asp:TemplateField>
                </Columns>
            </asp:GridView>
        </div>

        <div id="divReports" style="display:none">
            <table class="form-table">
                <tr><td><label for="lstReport">Report</label></td><td><select id="lstReport" runat="server"></select></td></tr>
                <tr><td><label for="txtReportTitle">Title</label></td><td><input type="text" id="txtReportTitle" runat="server" /></td></tr>
                <tr><td><label for="lstReportTarget">Open in</label></td><td><select id="lstReportTarget" runat="server"><option value="_blank">A new window</option><option value="_self">My Home</option></select></td></tr>
                <tr><td><label for="lstStartDate">From</label></td><td><select id="lstStartDate" runat="server"><option value="m">Months from today</option><option value="d">Days from today</option></select>
                    <select id="lstStartDateValues" runat="server"></select></td></tr>
                <tr><td><label for="lstEndDate">To</label></td><td><select id="lstEndDate" runat="server"><option value="m">Months from today</option><option value="d">Days from today</option></select>
                    <select id="lstEndDateValues" runat="server"></select></td></tr>
                <tr><td><label for="txtFreeText">Free text</label></td><td><input type="text" id="txtFreeText" runat="server" /></td></tr>
            </table>
            <input type="button" id="btnAddReport" runat="server" value="Add report" onclick="cmdAddReport();" />
            <asp:GridView ID="gvMyReports" runat="server" AutoGenerateColumns="false" CssClass="datagrid" GridLines="None">
                <Columns>
                    <asp:TemplateField HeaderText="Report"><ItemTemplate><%# Server.HtmlEncode(Eval("Name").ToString) %></ItemTemplate></asp:TemplateField>
                    <asp:TemplateField HeaderText="Parameters"><ItemTemplate><%# Server.HtmlEncode(Eval("Parameters").ToString) %></ItemTemplate></asp:TemplateField>
                    <asp:TemplateField><ItemTemplate><input type="button" id="btnRemoveReport" runat="server" value="Remove" /></ItemTemplate></asp:TemplateField>
                </Columns>
            </asp:GridView>
        </div>
    </form>
</body>
</html>
