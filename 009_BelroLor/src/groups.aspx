<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="groups.aspx.vb" Inherits="BelroLor.groups" %>
<%-- A skill group (?groupid=N; none = new group). OK (administrators only) saves it and closes. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Skill group</title>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="txtGroupID" runat="server" />
        <div class="panel">
            <p class="headingText"><asp:Literal ID="LiteralTitle" runat="server" /></p>
            <label for="txtGroupName">Name</label>
            <asp:TextBox ID="txtGroupName" runat="server" MaxLength="50" CssClass="form-control" />
            <label for="txtGroupDesc">Description</label>
            <asp:TextBox ID="txtGroupDesc" runat="server" CssClass="form-control" />
            <asp:CheckBox ID="cboxGroupStatus" runat="server" Text="Active" /><br />
            <asp:Button ID="btnUpdate" runat="server" CssClass="btn btn-primary" OnClick="Update_Click" />
            <input type="button" class="btn" value="Cancel" onclick="window.close();" />
        </div>
    </form>
</body>
</html>
