<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="crmsecprofilemain.aspx.vb" Inherits="BelroLor.CRMSecProfileMain" %>
<%-- CRM security profiles: the list (crmsecprofile_list.aspx) and the chosen profile's rights (crmsecprofile_settings.aspx);
     Add opens CRMSecProfile.aspx, Remove posts hdnDelete = 1 with hdnSPID (administrators only). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>CRM security profiles</title>
    <script type="text/javascript">
        function cmdProfileSelected(strSPID) {
            document.Form1.hdnSPID.value = strSPID;
            frames["frmSettings"].location = "crmsecprofile_settings.aspx?spid=" + strSPID;
        }
        function cmdAdd() { window.open("CRMSecProfile.aspx", "_blank"); }
        function cmdRemove() {
            var f = document.Form1;
            if (f.hdnSPID.value == "" || !confirm("Remove this security profile?")) return;
            f.hdnDelete.value = "1";
            f.submit();
        }
        function cmdOK() { frames["frmSettings"].cmdSave && frames["frmSettings"].cmdSave(); }
        function cmdRefresh() {
            frames["frmList"].location = "crmsecprofile_list.aspx";
            frames["frmSettings"].location = "crmsecprofile_settings.aspx";
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnDelete" runat="server" />
        <input type="hidden" id="hdnSPID" runat="server" />
        <table style="width: 100%">
            <tr>
                <td style="width: 40%"><iframe name="frmList" class="mainframe" src="crmsecprofile_list.aspx"></iframe></td>
                <td><iframe name="frmSettings" class="mainframe" src="crmsecprofile_settings.aspx"></iframe></td>
            </tr>
        </table>
        <input type="button" id="btnAdd" runat="server" class="btn" value="Add" onclick="cmdAdd();" />
        <input type="button" id="btnRemove" runat="server" class="btn" value="Remove" onclick="cmdRemove();" />
        <input type="button" id="btnOK" runat="server" class="btn" value="Save rights" onclick="cmdOK();" />
    </form>
</body>
</html>
