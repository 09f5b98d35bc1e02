<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="crm_reporting_dashboard.aspx.vb" Inherits="BelroLor.crm_reporting_dashboard" ValidateRequest="false" %>
<%-- The CRM report viewer: ?reportid runs a stored CRM report (its query's tables and charts); without it, the
     free text, the date range, the CRM parameters (categories, organisation, function, organisation type, venue,
     contact type, account manager, rating, lead source, industry) and the report definition (txtReport, read-only
     but for administrators) to run from here, shown on screen or as a Word or Excel file. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - CRM Reporting Dashboard</title>
    <script type="text/javascript">
        // Runs the report with the chosen parameters; the dates come from the day, month and year lists.
        function cmdRunReport() {
            var f = document.Form1;
            f.startDate.value = f.field4.value + "-" + f.field3.value + "-" + f.field2.value;
            f.endDate.value = f.field7.value + "-" + f.field6.value + "-" + f.field5.value;
            f.txtPrint.value = "1";
            f.submit();
        }
        var gRow = null;
        function cmdSelect(objRow) {
            if (gRow) gRow.className = gRow.getAttribute("data-class") || "";
            objRow.setAttribute("data-class", objRow.className);
            objRow.className = "selected"; gRow = objRow;
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="txtPrint" runat="server" value="0" />
        <input type="hidden" id="startDate" runat="server" value="" />
        <input type="hidden" id="endDate" runat="server" value="" />
        <asp:Panel ID="pnlSection1" runat="server">
            <div id="tabBody" runat="server">
                <label for="txtFreeText">Text</label>
                <input type="text" id="txtFreeText" runat="server" />
                <p>
                    From
                    <select id="field2" runat="server"></select>
                    <select id="field3" runat="server"></select>
                    <select id="field4" runat="server"></select>
                    To
                    <select id="field5" runat="server"></select>
                    <select id="field6" runat="server"></select>
                    <select id="field7" runat="server"></select>
                </p>
                <table class="form">
                    <tr><td><asp:Label ID="lblCustLabel1" runat="server" Text="Primary category" /></td><td><asp:DropDownList ID="lstParam1" runat="server" /></td>
                        <td><asp:Label ID="lblCustLabel2" runat="server" Text="Secondary category" /></td><td><asp:DropDownList ID="lstParam2" runat="server" /></td></tr>
                    <tr><td>Organisation</td><td><asp:DropDownList ID="lstParam3" runat="server" /></td>
                        <td>Account manager</td><td><asp:DropDownList ID="lstParam4" runat="server" /></td></tr>
                    <tr><td><asp:Label ID="lblCustLabel3" runat="server" Text="Organisation type" /></td><td><asp:DropDownList ID="lstParam5" runat="server" /></td>
                        <td><asp:Label ID="lblCustLabel5" runat="server" Text="Lead source" /></td><td><asp:DropDownList ID="lstParam6" runat="server" /></td></tr>
                    <tr><td><asp:Label ID="lblCustLabel4" runat="server" Text="Contact type" /></td><td><asp:DropDownList ID="lstParam7" runat="server" /></td>
                        <td>Industry</td><td><asp:DropDownList ID="lstParam8" runat="server" /></td></tr>
                    <tr><td>Rating</td><td><asp:DropDownList ID="lstParam9" runat="server" /></td>
                        <td>Function</td><td><asp:DropDownList ID="lstParam10" runat="server" /></td></tr>
                    <tr><td>Venue</td><td><asp:DropDownList ID="lstParam11" runat="server" /></td></tr>
                </table>
                <textarea id="txtReport" runat="server" rows="12" cols="100"></textarea>
                <p>
                    <input type="radio" id="rbExport1" name="rbExport" runat="server" checked="true" /> Screen
                    <input type="radio" id="rbExport2" name="rbExport" runat="server" /> Word
                    <input type="radio" id="rbExport3" name="rbExport" runat="server" /> Excel
                </p>
                <input type="button" value="Run" onclick="cmdRunReport();" />
            </div>
        </asp:Panel>
        <div id="divReport">
            <asp:Literal ID="ltSysMsg" runat="server" />
            <asp:PlaceHolder ID="plcReport1" runat="server" />
            <asp:PlaceHolder ID="plcReport2" runat="server" />
        </div>
        <asp:Literal ID="ltDebug" runat="server" />
    </form>
</body>
</html>
