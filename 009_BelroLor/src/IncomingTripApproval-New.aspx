<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="IncomingTripApproval-New.aspx.vb" Inherits="BelroLor.JourneyManagementTrips" %>
<%-- The journeys' trips (sp_ST_Get_JMT_By_Page) by the status of their task (lstStatus, "Current" = 0), sorted
     by cmdSort and paged; a trip under way is marked completed or in duress on its own page. --%>
<!DOCTYPE html>
<html lang="en">
<head>
    <title>Trips</title>
    <link href="css/belrolor.css" rel="stylesheet" type="text/css" />
    <script type="text/javascript">
        function cmdSort(intOrderByID) {
            document.Form1.txtOrderByID.value = intOrderByID;
            document.Form1.submit();
        }

        function cmdPage(intDir) {
            document.Form1.txtDir.value = intDir;
            document.Form1.submit();
        }

        function cmdStatus() {
            document.Form1.txtRecordStatusID.value = document.Form1.lstStatus.value;
            document.Form1.txtPageNum.value = "1";
            document.Form1.submit();
        }

        function cmdRecordClick(objRow, intRecordID, intTripID) { }

        function cmdRecordDblClick(objRow, intRecordID, intTripID) {
            window.open("JourneyManagementRecord.aspx?recordid=" + intRecordID);
        }

        function cmdMarkAsCompleted(intRecordID, intTripID) {
            window.open("JourneyManagementTrip_Completed.aspx?recordid=" + intRecordID + "&tripid=" + intTripID);
        }

        function cmdMarkAsDuress(intRecordID, intTripID) {
            window.open("JourneyManagementTrip_Duress.aspx?recordid=" + intRecordID + "&tripid=" + intTripID);
        }
    </script>
</head>
<body>
    <form id="Form1" method="post" runat="server">
        <input type="hidden" id="txtRecordStatusID" runat="server" value="0" />
        <input type="hidden" id="txtOrderByID" runat="server" value="1" />
        <input type="hidden" id="txtMaxPages" runat="server" value="0" />
        <input type="hidden" id="txtDir" runat="server" value="0" />
        <table id="tblHeader" runat="server" width="100%">
            <tr>
                <td><div id="divStatus" runat="server">Status <select id="lstStatus" runat="server" class="Textbox" onchange="cmdStatus();"></select></div></td>
                <td align="right">
                    <input type="button" id="btnPrev" runat="server" value="&lt;" onclick="cmdPage(-1);" />
                    <input type="text" id="txtPageNum" runat="server" size="3" class="Textbox" />
                    <input type="button" id="btnNext" runat="server" value="&gt;" onclick="cmdPage(1);" />
                    Page <asp:Label ID="lblPageNum" runat="server" /> of <asp:Label ID="lblNumPages" runat="server" />
                    (<asp:Label ID="lblNumRecords" runat="server" /> trips)
                </td>
            </tr>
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
                <asp:TemplateColumn><ItemTemplate>
                    <asp:Button ID="btnCompleted" runat="server" Text="Completed" UseSubmitBehavior="false" />
                    <asp:Button ID="btnDuress" runat="server" Text="Duress" UseSubmitBehavior="false" />
                </ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
        <asp:Literal ID="ltSysMsg" runat="server" />
    </form>
</body>
</html>
