<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="inout_settings.aspx.vb" Inherits="BelroLor.inout_settings" %>
<%-- In/out board settings (administrators): the call templates of inout_settings.xml that set a user in or out;
     Add posts hdnAction 1 with the chosen template and type, a row's Remove posts hdnAction 2 with its hdnTemplateID. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - In/Out Board Settings</title>

    <script type="text/javascript">

        function cmdAdd() {
            var f = document.form1;
            if (f.lstTemplateName.value == "0") {
                alert("Please select a template.");
                return;
            }
            f.hdnAction.value = "1";
            f.submit();
        }

        function cmdRemove(strTemplateID, strTemplateName) {
            var f = document.form1;
            if (!confirm("Remove the template '" + strTemplateName + "' from the in/out board?")) {
                return;
            }
            f.hdnTemplateID.value = strTemplateID;
            f.hdnAction.value = "2";
            f.submit();
        }

    </script>
</head>
<body>
    <form id="form1" runat="server">
        <input type="hidden" id="hdnAction" runat="server" value="0" />
        <input type="hidden" id="hdnTemplateID" runat="server" value="0" />
        <div class="panel">
            <p class="headingText">In/Out Board Settings</p>
            <label for="lstTemplateName">Template</label>
            <asp:DropDownList ID="lstTemplateName" runat="server" />
            <label for="lstTemplateType">Sets the user</label>
            <select id="lstTemplateType" runat="server">
                <option value="1">In (available)</option>
                <option value="2">Out (away)</option>
            </select>
            <input type="button" id="btnAdd" value="Add" onclick="cmdAdd();" />
            <asp:GridView ID="gvCurrentTemplates" runat="server" AutoGenerateColumns="false" CssClass="table" GridLines="None"
                EmptyDataText="No templates are set.">
                <Columns>
                    <asp:BoundField DataField="TemplateName" HeaderText="Template" />
                    <asp:TemplateField HeaderText="Sets the user">
                        <ItemTemplate><%# IIf(Eval("TemplateTypeID") = 1, "In", "Out") %></ItemTemplate>
                    </asp:TemplateField>
                    <asp:TemplateField>
                        <ItemTemplate><input type="button" id="btnDelete" runat="server" value="Remove" /></ItemTemplate>
                    </asp:TemplateField>
                </Columns>
            </asp:GridView>
            <input type="button" value="Close" onclick="window.close();" />
        </div>
    </form>
</body>
</html>
