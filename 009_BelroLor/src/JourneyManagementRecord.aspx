<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="JourneyManagementRecord.aspx.vb" Inherits="BelroLor.JourneyManagementRecord" %>
<%-- A journey (travel safety record; its number is a call's): who travels in which vehicle, saved with btnSave,
     and its legs (each a task) added or updated with btnTripSave; a leg's edit / delete icon posts hdnEditTripID /
     hdnDeleteTripID. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <title>Journey Management Record</title>
    <link href="css/belrolor.css" rel="stylesheet" type="text/css" />
    <script type="text/javascript">
        function cmdEdit(intTripID) {
            document.Form1.hdnEditTripID.value = intTripID;
            document.Form1.submit();
        }

        function cmdDelete(intTripID) {
            if (!confirm("Remove this trip from the journey?")) return;
            document.Form1.hdnDeleteTripID.value = intTripID;
            document.Form1.submit();
        }

        function cmdRecordClick(objRow, intTripID) { }

        function cmdRecordDblClick(objRow, intTripID) { cmdEdit(intTripID); }

        function init() {
            document.Form1.hdnDeleteTripID.value = "0";
            document.Form1.hdnEditTripID.value = "0";
        }
    </script>
</head>
<body onload="init();">
    <form id="Form1" method="post" runat="server">
        <input type="hidden" id="hdnRecordID" runat="server" />
        <input type="hidden" id="hdnTripID" runat="server" value="0" />
        <input type="hidden" id="txtCompanyIDGUID" runat="server" />
        <input type="hidden" id="txtContactIDGUID" runat="server" />
        <input type="hidden" id="hdnDeleteTripID" runat="server" value="0" />
        <input type="hidden" id="hdnEditTripID" runat="server" value="0" />
        <div class="errortext"><asp:Label ID="lblErrorMsg" runat="server" /></div>
        <table cellpadding="3" cellspacing="0">
            <tr><td>Company</td><td><asp:TextBox ID="txtCompany" runat="server" CssClass="Textbox" /></td>
                <td>Logged by</td><td><asp:Label ID="lblLoggedBy" runat="server" /></td></tr>
            <tr><td>First name</td><td><asp:TextBox ID="txtFirstName" runat="server" CssClass="Textbox" /></td>
                <td>Last name</td><td><asp:TextBox ID="txtLastName" runat="server" CssClass="Textbox" /></td></tr>
            <tr><td>State</td><td><asp:TextBox ID="txtState" runat="server" CssClass="Textbox" /></td>
                <td>Vehicle registration</td><td><asp:TextBox ID="txtVehicleRego" runat="server" CssClass="Textbox" /></td></tr>
            <tr><td>Unit number</td><td><asp:TextBox ID="txtUnitNumber" runat="server" CssClass="Textbox" /></td>
                <td></td><td><asp:Button ID="btnSave" runat="server" Text="Save" /></td></tr>
        </table>
        <p class="headingText">Trips</p>
        <table cellpadding="3" cellspacing="0">
            <tr><td>Departure</td><td><select id="lstDepartureLocation" runat="server" class="Textbox"></select></td>
                <td>Departure time</td><td><asp:TextBox ID="txtDepartureTime" runat="server" CssClass="Textbox" /></td></tr>
            <tr><td>Destination</td><td><select id="lstDestinationLocation" runat="server" class="Textbox"></select></td>
                <td>Arrival time</td><td><asp:TextBox ID="txtArrivalTime" runat="server" CssClass="Textbox" /></td></tr>
            <tr><td colspan="4"><asp:Button ID="btnTripSave" runat="server" Text="Save" />
                <asp:Button ID="btnTripCancel" runat="server" Text="Cancel" /></td></tr>
        </table>
        <asp:DataGrid ID="dgTrips" runat="server" AutoGenerateColumns="false" EnableViewState="false" CssClass="datagrid" OnItemDataBound="CheckTrip" Width="100%">
            <HeaderStyle CssClass="datagridHeader" />
            <Columns>
                <asp:BoundColumn DataField="SeqNum" HeaderText="#" />
                <asp:TemplateColumn HeaderText="Departure"><ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("DepartureLocation"))) %></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Departure time"><ItemTemplate><asp:Label ID="DepartureTime" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Destination"><ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("DestinationLocation"))) %></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Arrival time"><ItemTemplate><asp:Label ID="DestinationTime" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Duration"><ItemTemplate><asp:Label ID="TripDuration" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="ActionStatus" HeaderText="Status" />
                <asp:TemplateColumn><ItemTemplate><asp:Image ID="imgTripEdit" runat="server" AlternateText="Edit" />
                    <asp:Image ID="imgTripDelete" runat="server" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
        <p><input type="button" id="btnClose" runat="server" value="Close" onclick="window.close();" /></p>
    </form>
</body>
</html>
