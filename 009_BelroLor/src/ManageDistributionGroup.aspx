<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ManageDistributionGroup.aspx.vb" Inherits="BelroLor.ManageDistributionGroup" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title><%# _strPageTitle %></title>
    <script type="text/javascript">
        // A distribution group of contacts: every postback saves the name (txtName) and the members
        // (hdnMemberList: contact IDs joined by ";"). The contact picker adds members through CmdAddMember.
        var objRow = null;
        function CmdRecordClick(o) { if (objRow) objRow.style.backgroundColor = ""; objRow = o; o.style.backgroundColor = "#ddeeff"; }
        function CmdSave(intMode) {
            var f = document.form1;
            if (f.txtName.value == "") { alert("Please enter a name."); return; }
            f.hdnSave.value = intMode;
            f.submit();
        }
        function CmdClose() { window.close(); }
        function CmdAddContacts() { window.open("ContactSelection.aspx?ParentTypeID=3&selMode=2", "_blank", "width=700,height=500"); }
        function CmdAddMember(strContactID) {
            var f = document.form1, a = f.hdnMemberList.value == "" ? [] : f.hdnMemberList.value.split(";");
            if (a.indexOf(strContactID) < 0) a.push(strContactID);
            f.hdnMemberList.value = a.join(";");
            CmdSave(1);
        }
        function CmdRemoveMember(strContactID) {
            var f = document.form1, a = f.hdnMemberList.value.split(";"), b = [];
            for (var i = 0; i < a.length; i++) if (a[i] != strContactID) b.push(a[i]);
            f.hdnMemberList.value = b.join(";");
            CmdSave(1);
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <input type="hidden" id="hdnReadonly" runat="server" value="0" />
        <input type="hidden" id="hdnSave" runat="server" />
        <input type="hidden" id="hdnDistGroupID" runat="server" value="0" />
        <input type="hidden" id="hdnMemberList" runat="server" />
        <asp:PlaceHolder ID="plc1" runat="server" />
        <h3><%# _strPageTitle %></h3>
        <p>Name <input type="text" id="txtName" runat="server" size="50" /> <input type="button" value="Add contacts" onclick="CmdAddContacts();" /></p>
        <asp:GridView ID="gvGroupMembers" runat="server" AutoGenerateColumns="false" GridLines="None" OnRowDataBound="gvGroupMembers_RowDataBound">
            <Columns>
                <asp:TemplateField HeaderText="Name"><ItemTemplate><asp:Label ID="lblName" runat="server" /><input type="hidden" id="hdnContactID" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField HeaderText="E-mail"><ItemTemplate><asp:Label ID="lblEmail" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><input type="button" id="btnRemove" runat="server" value="Remove" /></ItemTemplate></asp:TemplateField>
            </Columns>
        </asp:GridView>
    </form>
</body>
</html>
