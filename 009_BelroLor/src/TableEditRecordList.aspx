<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="TableEditRecordList.aspx.vb" Inherits="BelroLor.TableEditRecordList" %>
<%-- The entries of one lookup list registered in tbl_SystemTables (?systableid=RecID), shown in
     TableEditMain.aspx: Add puts txtNewListItem in the list; each row can be edited or removed. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - List entries</title>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnSysTableID" runat="server" />
        <div class="panel">
            <input type="text" id="txtNewListItem" runat="server" class="form-control" />
            <asp:Button ID="btnAdd" runat="server" CssClass="btn btn-primary" Text="Add" />
            <asp:DataGrid ID="dgTableRecords" runat="server" AutoGenerateColumns="false" DataKeyField="RecordID" CssClass="table"
                OnEditCommand="DoItemEdit" OnCancelCommand="DoItemCancel" OnUpdateCommand="DoItemUpdate" OnDeleteCommand="DoItemDelete">
                <Columns>
                    <asp:BoundColumn DataField="RecordID" HeaderText="ID" ReadOnly="true" />
                    <asp:TemplateColumn HeaderText="Entry">
                        <ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("RecordValue"))) %></ItemTemplate>
                        <EditItemTemplate><asp:TextBox ID="txtListItem" runat="server" CssClass="form-control" Text='<%# Eval("RecordValue") %>' /></EditItemTemplate>
                    </asp:TemplateColumn>
                    <asp:TemplateColumn>
                        <ItemTemplate><asp:LinkButton ID="btnEdit" runat="server" CommandName="Edit" Text="Edit" /></ItemTemplate>
                        <EditItemTemplate><asp:LinkButton ID="btnUpdate" runat="server" CommandName="Update" Text="Save" /> <asp:LinkButton ID="btnCancel" runat="server" CommandName="Cancel" Text="Cancel" /></EditItemTemplate>
                    </asp:TemplateColumn>
                    <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="btnDelete" runat="server" CommandName="Delete" Text="Remove" /></ItemTemplate></asp:TemplateColumn>
                </Columns>
            </asp:DataGrid>
        </div>
    </form>
</body>
</html>
