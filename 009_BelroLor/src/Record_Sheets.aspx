<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Record_Sheets.aspx.vb" Inherits="BelroLor.Record_Sheets" %>
<%-- The sheets of a record or a record template (module 11; ?recordtypeid&recordid&organizationid&contactid,
     ?templateid): New adds a sheet from a template chosen in sheettemplatelist.aspx (hdnSheetID), and a click opens it in sheetmain.aspx, a click opens the chosen one, a double-click removes it
     (hdnDelSheetID, hdnInstanceID). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Sheets</title>
    <script type="text/javascript">
        var objRow = null;
        function qs() { var f = document.Form1; return "recordid=" + f.hdnRecordID.value + "&recordtypeid=" + f.hdnRecordTypeID.value + "&organizationid=" + f.hdnOrganizationID.value + "&contactid=" + f.hdnContactID.value; }
        function cmdRecordClick(o, intSheetID, intInstanceID, strSheetName) {
            if (objRow) objRow.style.backgroundColor = ""; objRow = o; o.style.backgroundColor = "#ddeeff";
            window.open("sheetmain.aspx?" + qs() + "&sheetid=" + intSheetID + "&instanceid=" + intInstanceID, "_blank");
        }
        function cmdRecordDblClick(o, intSheetID, intInstanceID, strSheetName) {
            if (!confirm("Remove the sheet " + strSheetName + "?")) return;
            document.Form1.hdnInstanceID.value = intInstanceID; document.Form1.hdnDelSheetID.value = intSheetID; document.Form1.submit();
        }
        function cmdNew() { window.open("sheettemplatelist.aspx?alpha=27", "_blank", "width=500,height=400"); }
        function cmdTemplateSelected(intTemplateID, strName) { document.Form1.hdnSheetID.value = intTemplateID; document.Form1.submit(); }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnRecordID" runat="server" />
        <input type="hidden" id="hdnRecordTypeID" runat="server" />
        <input type="hidden" id="hdnSheetID" runat="server" />
        <input type="hidden" id="hdnInstanceID" runat="server" />
        <input type="hidden" id="hdnOrganizationID" runat="server" />
        <input type="hidden" id="hdnContactID" runat="server" />
        <input type="hidden" id="hdnTemplateID" runat="server" />
        <input type="hidden" id="hdnDelSheetID" runat="server" />
        <input type="button" id="btnNew" runat="server" class="btn" value="New" onclick="cmdNew();" />
        <asp:DataGrid ID="dgSheets" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckSheet">
            <Columns>
                <asp:BoundColumn DataField="SheetID" HeaderText="Sheet" />
                <asp:BoundColumn DataField="SheetName" HeaderText="Name" />
                <asp:BoundColumn DataField="InstanceID" HeaderText="Instance" />
                <asp:TemplateColumn HeaderText="Last Updated"><ItemTemplate><asp:Label ID="lastdate" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
        <asp:DataGrid ID="dgRecordTemplateSheets" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckSheet">
            <Columns>
                <asp:BoundColumn DataField="SheetID" HeaderText="Sheet" />
                <asp:BoundColumn DataField="SheetName" HeaderText="Name" />
                <asp:BoundColumn DataField="InstanceID" HeaderText="Instance" />
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="lastdate" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
