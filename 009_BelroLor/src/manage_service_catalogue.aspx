<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="manage_service_catalogue.aspx.vb" Inherits="BelroLor.manage_service_catalogue" EnableEventValidation="false" %>
<%-- The portal's service catalogue (administrators only): each service's name, portal instance, icon, call
     template and update template. "Add New" posts hdnAdd=1 (a new service opens for editing); a row's
     Edit / Save / Cancel / Remove are grid commands. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Service catalogue</title>
    <script type="text/javascript">
        function CmdRecordClick(row) { }
        function cmdAddNew() {
            document.form1.hdnAdd.value = "1";
            document.form1.submit();
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <input type="hidden" id="hdnAdd" runat="server" />
        <div class="panel">
            <p class="headingText">Service catalogue</p>
            <asp:GridView ID="gvServiceCatalogues" runat="server" AutoGenerateColumns="false" CssClass="table" ShowFooter="true"
                DataKeyNames="ServiceID,InstanceID" OnRowDataBound="DoRowBinding" OnRowEditing="DoItemEdit"
                OnRowCancelingEdit="DoItemCancel" OnRowUpdating="DoItemUpdate" OnRowDeleting="DoItemDelete">
                <Columns>
                    <asp:TemplateField>
                        <ItemTemplate><asp:LinkButton ID="btnEdit" runat="server" CommandName="Edit" Text="Edit" /></ItemTemplate>
                        <EditItemTemplate><asp:LinkButton ID="btnUpdate" runat="server" CommandName="Update" Text="Save" /> <asp:LinkButton ID="btnCancel" runat="server" CommandName="Cancel" Text="Cancel" /></EditItemTemplate>
                    </asp:TemplateField>
                    <asp:TemplateField HeaderText="Service">
                        <ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("ServiceName"))) %></ItemTemplate>
                        <EditItemTemplate><asp:TextBox ID="txtServiceName" runat="server" Text='<%# Eval("ServiceName") %>' CssClass="form-control" /></EditItemTemplate>
                    </asp:TemplateField>
                    <asp:TemplateField HeaderText="Portal">
                        <ItemTemplate><%# Eval("InstanceID") %></ItemTemplate>
                        <EditItemTemplate><input type="hidden" id="hdnInstanceID" runat="server" value='<%# Eval("InstanceID") %>' /><asp:DropDownList ID="lstPortalInstance" runat="server" /></EditItemTemplate>
                    </asp:TemplateField>
                    <asp:TemplateField HeaderText="Icon">
                        <ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("ServiceIcon"))) %></ItemTemplate>
                        <EditItemTemplate><input type="hidden" id="hdnServiceIconID" runat="server" value='<%# Eval("ServiceIconID") %>' /><asp:DropDownList ID="lstServiceIcon" runat="server" /></EditItemTemplate>
                    </asp:TemplateField>
                    <asp:TemplateField HeaderText="Call template">
                        <ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("CallTemplateName"))) %></ItemTemplate>
                        <EditItemTemplate><input type="hidden" id="hdnCallTemplateID" runat="server" value='<%# Eval("CallTemplateID") %>' /><asp:DropDownList ID="lstCallTemplate" runat="server" /></EditItemTemplate>
                    </asp:TemplateField>
                    <asp:TemplateField HeaderText="Update template">
                        <ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("UpdateTemplateName"))) %></ItemTemplate>
                        <EditItemTemplate><input type="hidden" id="hdnUpdateTemplateID" runat="server" value='<%# Eval("UpdateTemplateID") %>' /><asp:DropDownList ID="lstUpdateTemplate" runat="server" /></EditItemTemplate>
                    </asp:TemplateField>
                    <asp:TemplateField>
                        <ItemTemplate><asp:LinkButton ID="btnDelete" runat="server" CommandName="Delete" Text="Remove" /></ItemTemplate>
                    </asp:TemplateField>
                </Columns>
                <EmptyDataTemplate><a href="javascript:cmdAddNew();">Add New</a></EmptyDataTemplate>
            </asp:GridView>
        </div>
    </form>
</body>
</html>
