<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="JourneyManagementRecords.aspx.vb" Inherits="BelroLor.JourneyManagementRecords" %>
<%-- The journeys (sp_ST_Get_JMR_By_Page) by status (lstStatus, "Current" = 0), sorted by cmdSort (txtOrderByID,
     signed) and paged with btnPrev / btnNext (txtDir) or a page number; a double click opens the journey. --%>
<!DOCTYPE html>
<html lang="en">
<head>
    <title>Journey Management Records</title>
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

        function cmdRecordClick(objRow, intRecordID) { }

        function cmdRecordDblClick(objRow, intRecordID) {
            window.open("JourneyManagementRecord.aspx?recordid=" + intRecordID);
        }

        function cmdCancelJourney(intRecordID) { }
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
                    (<asp:Label ID="lblNumRecords" runat="server" /> journeys)
                </td>
            </tr>
        </table>
        <asp:DataGrid ID="dgRecords" runat="server" AutoGenerateColumns="false" EnableViewState="false" CssClass="datagrid" OnItemDataBound="CheckRecord" Width="100%">
            <HeaderStyle CssClass="datagridHeader" />
            <Columns>
                <asp:TemplateColumn><ItemTemplate><asp:Image ID="imgActions" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="RecordID" />
                <asp:TemplateColumn><ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("Company"))) %></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("FirstName")) & " " & Convert.ToString(Eval("LastName"))) %></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("State"))) %></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("VehicleRego"))) %></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("UnitNumber"))) %></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="CallStatusTitle" />
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="DueDate" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="LoggedDate" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:Button ID="btnCancel" runat="server" Text="Cancel" UseSubmitBehavior="false" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
        <asp:Literal ID="ltSysMsg" runat="server" />
    </form>
</body>
</html>
