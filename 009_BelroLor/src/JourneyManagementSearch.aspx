<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="JourneyManagementSearch.aspx.vb" Inherits="BelroLor.JourneyManagementSearch" %>
<%-- Search of the journeys' trips (sp_ST_Record_Search_By_Page): keywords (any words / exact phrase) within one
     or all of the journey's fields, the trip task's status and a departure or arrival date range (startDate /
     endDate from the day, month and year lists); sorted by cmdSort and paged. --%>
<!DOCTYPE html>
<html lang="en">
<head>
    <title>Journey Search</title>
    <link href="css/belrolor.css" rel="stylesheet" type="text/css" />
    <script type="text/javascript">
        function cmdDate(d, m, y, strTime) {
            var f = document.Form1;
            return f[y].value + "-" + ("0" + f[m].value).slice(-2) + "-" + ("0" + f[d].value).slice(-2) + " " + strTime;
        }

        function cmdSubmit() {
            var f = document.Form1;
            f.startDate.value = cmdDate("field2", "field3", "field4", "00:00:00");
            f.endDate.value = cmdDate("field5", "field6", "field7", "23:59:59");
            f.submit();
        }

        function cmdSearch() {
            if (document.Form1.txtPageNum) document.Form1.txtPageNum.value = "1";
            document.Form1.txtDir.value = "0";
            cmdSubmit();
        }

        function cmdSort(intOrderByID) {
            document.Form1.txtOrderByID.value = intOrderByID;
            cmdSubmit();
        }

        function cmdPage(intDir) {
            document.Form1.txtDir.value = intDir;
            cmdSubmit();
        }

        function cmdRecordClick(objRow, intRecordID, intTripID) { }

        function cmdRecordDblClick(objRow, intRecordID, intTripID) {
            window.open("JourneyManagementRecord.aspx?recordid=" + intRecordID);
        }
    </script>
</head>
<body>
    <form id="Form1" method="post" runat="server" onsubmit="cmdSearch(); return false;">
        <input type="hidden" id="startDate" runat="server" />
        <input type="hidden" id="endDate" runat="server" />
        <input type="hidden" id="txtUnlockCallID" runat="server" />
        <input type="hidden" id="txtOrderByID" runat="server" value="0" />
        <input type="hidden" id="txtMaxPages" runat="server" value="1" />
        <input type="hidden" id="txtDir" runat="server" value="0" />
        <table cellpadding="3" cellspacing="0">
            <tr><td>Keywords</td><td><asp:TextBox ID="txtKeywords" runat="server" CssClass="Textbox" />
                <asp:DropDownList ID="lstSearchUsing" runat="server" CssClass="Textbox" /></td></tr>
            <tr><td>Search within</td><td><asp:DropDownList ID="lstSearchWithin" runat="server" CssClass="Textbox" /></td></tr>
            <tr><td>Status</td><td><asp:DropDownList ID="lstStatus" runat="server" CssClass="Textbox" /></td></tr>
            <tr><td><asp:DropDownList ID="lstDateField" runat="server" CssClass="Textbox" /></td>
                <td>from <select id="field2" runat="server"></select> <select id="field3" runat="server"></select> <select id="field4" runat="server"></select>
                    to <select id="field5" runat="server"></select> <select id="field6" runat="server"></select> <select id="field7" runat="server"></select></td></tr>
            <tr><td></td><td><input type="button" value="Search" onclick="cmdSearch();" /> <asp:Label ID="lblTemp" runat="server" /></td></tr>
        </table>
        <table id="tblPager" runat="server" width="100%">
            <tr><td align="right">
                <input type="button" id="btnPrev" runat="server" value="&lt;" onclick="cmdPage(-1);" />
                <input type="text" id="txtPageNum" runat="server" size="3" class="Textbox" />
                <input type="button" id="btnNext" runat="server" value="&gt;" onclick="cmdPage(1);" />
                Page <asp:Label ID="lblPageNum" runat="server" /> of <asp:Label ID="lblNumPages" runat="server" />
                (<asp:Label ID="lblNumRecords" runat="server" /> trips)
            </td></tr>
        </table>
        <asp:DataGrid ID="dgRecords" runat="server" AutoGenerateColumns="false" EnableViewState="false" CssClass="datagrid" OnItemDataBound="CheckRecord" Width="100%">
            <HeaderStyle CssClass="datagridHeader" />
            <Columns>
                <asp:BoundColumn DataField="RecordID" HeaderText="Journey" />
                <asp:BoundColumn DataField="TripID" />
                <asp:TemplateColumn><ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("Company"))) %></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("FirstName")) & " " & Convert.ToString(Eval("LastName"))) %></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("State"))) %></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("VehicleRego"))) %></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("UnitNumber"))) %></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="ActionStatus" />
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="lblDeparture" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="lblDestination" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="DueDate" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="LoggedDate" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
        <asp:Literal ID="ltSysMsg" runat="server" />
    </form>
</body>
</html>
