<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="record_forms.aspx.vb" Inherits="BelroLor.Record_Forms" %>
<%-- The forms attached to a record or a record template (module 4; ?recordtypeid&recordid&organizationid&contactid,
     ?templateid): New picks a form (FormMain.aspx?dmode=1, which hands it back to cmdFormSelected: hdnFormID posted),
     a double-click removes one (hdnDelFormID). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Forms</title>
    <script type="text/javascript">
        var objRow = null;
        function cmdRecordClick(o, intFormID, intInstanceID, strFormName) {
            if (objRow) objRow.style.backgroundColor = ""; objRow = o; o.style.backgroundColor = "#ddeeff";
            document.Form1.hdnInstanceID.value = intInstanceID;
        }
        function cmdRecordDblClick(o, intFormID, intInstanceID, strFormName) {
            if (!confirm("Remove the form " + strFormName + "?")) return;
            document.Form1.hdnInstanceID.value = intInstanceID; document.Form1.hdnDelFormID.value = intFormID; document.Form1.submit();
        }
        function cmdNew() { window.open("FormMain.aspx?dmode=1", "_blank", "width=600,height=500"); }
        function cmdFormSelected(intFormID, strFormName) { document.Form1.hdnFormID.value = intFormID; document.Form1.submit(); }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnRecordID" runat="server" />
        <input type="hidden" id="hdnRecordTypeID" runat="server" />
        <input type="hidden" id="hdnFormID" runat="server" />
        <input type="hidden" id="hdnInstanceID" runat="server" />
        <input type="hidden" id="hdnOrganizationID" runat="server" />
        <input type="hidden" id="hdnContactID" runat="server" />
        <input type="hidden" id="hdnTemplateID" runat="server" />
        <input type="hidden" id="hdnDelFormID" runat="server" />
        <input type="button" id="btnNew" runat="server" class="btn" value="New" onclick="cmdNew();" />
        <asp:DataGrid ID="dgForms" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckForm">
            <Columns>
                <asp:BoundColumn DataField="FormID" HeaderText="Form" />
                <asp:BoundColumn DataField="FormName" HeaderText="Name" />
                <asp:BoundColumn DataField="InstanceID" HeaderText="Instance" />
                <asp:TemplateColumn HeaderText="Last Updated"><ItemTemplate><asp:Label ID="lastdate" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
        <asp:DataGrid ID="dgRecordTemplateForms" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckForm">
            <Columns>
                <asp:BoundColumn DataField="FormID" HeaderText="Form" />
                <asp:BoundColumn DataField="FormName" HeaderText="Name" />
                <asp:BoundColumn DataField="InstanceID" HeaderText="Instance" />
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="lastdate" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
