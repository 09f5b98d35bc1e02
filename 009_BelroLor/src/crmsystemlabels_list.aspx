<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="crmsystemlabels_list.aspx.vb" Inherits="BelroLor.CRMSystemLabels_List" %>
<%-- The CRM's system labels (tbl_VCRMSystemLabels): Edit / Update / Cancel change a label's custom text. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>System labels</title>
    <script type="text/javascript">
        var oSelectedRow = null;
        function CmdRecordClick(row) {
            if (oSelectedRow) oSelectedRow.className = "";
            row.className = "selectedRow";
            oSelectedRow = row;
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <asp:DataGrid ID="dgSystemLabels" runat="server" AutoGenerateColumns="false" CssClass="table" DataKeyField="LabelID"
            OnEditCommand="DoItemEdit" OnCancelCommand="DoItemCancel" OnUpdateCommand="DoItemUpdate">
            <Columns>
                <asp:BoundColumn DataField="SystemLabel" HeaderText="Label" ReadOnly="true" />
                <asp:BoundColumn DataField="DefaultLabel" HeaderText="Default" ReadOnly="true" />
                <asp:TemplateColumn HeaderText="Custom">
                    <ItemTemplate><%# Server.HtmlEncode("" & Eval("CustomLabel")) %></ItemTemplate>
                    <EditItemTemplate><asp:TextBox ID="txtCustomLabel" runat="server" Text='<%# "" & Eval("CustomLabel") %>' MaxLength="255" /></EditItemTemplate>
                </asp:TemplateColumn>
                <asp:EditCommandColumn ButtonType="PushButton" EditText="Edit" UpdateText="Update" CancelText="Cancel" />
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
