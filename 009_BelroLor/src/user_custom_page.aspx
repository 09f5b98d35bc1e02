<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="user_custom_page.aspx.vb" Inherits="BelroLor.user_custom_page" %>
<%@ Register TagPrefix="uc" TagName="home" Src="home.ascx" %>
<%-- My Home (?iwidth=N the photo's width): the user's photo (a CRM contact of the user's e-mail with a photo), the
     links and reports the user chose in user_custom_settings.aspx (tbl_Users.Customisation), each opened in its
     target (a panel of main_panels.aspx, a modal window or a window), and the user's records as home tiles. --%>
<!DOCTYPE html>
<html lang="en">
<head>
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>My Home</title>
    <script type="text/javascript">
        // A link aimed at a panel: that panel of main_panels.aspx when this page is in it, else a window.
        function cmdOpenWinFrame(strURL, strTarget) {
            if (window.parent != window && window.parent.cmdOpenWinFrame) window.parent.cmdOpenWinFrame(strURL, strTarget);
            else window.open(strURL, strTarget);
        }
        function cmdOpenModalWin(strURL, strTitle) { window.open(strURL, "_blank", "width=800,height=600"); }
        function init() {
            var f = document.form1;
            if (f.hdnHasPhoto.value == "1") {
                var img = document.getElementById("imgPhoto");
                img.src = "GetContactPhoto.aspx?ContactID=" + f.hdnContactID.value + "&iWidth=" + f.hdnImgWidth.value;
                if (f.hdnImgWidth.value != "") img.width = parseInt(f.hdnImgWidth.value, 10);
                img.style.display = "";
            }
        }
    </script>
</head>
<body onload="init();">
    <form id="form1" runat="server">
        <input type="hidden" id="hdnImgWidth" runat="server" />
        <input type="hidden" id="hdnHasPhoto" runat="server" />
        <input type="hidden" id="hdnContactID" runat="server" />
        <img id="imgPhoto" alt="" style="display:none" />
        <h3><%# Server.HtmlEncode(oUserDetails.UserFirstName & " " & oUserDetails.UserLastName) %></h3>
        <h4>My links</h4>
        <asp:GridView ID="gvMyLinks" runat="server" AutoGenerateColumns="false" ShowHeader="false" GridLines="None" EmptyDataText="No links yet.">
            <Columns><asp:TemplateField><ItemTemplate><asp:HyperLink ID="custLink" runat="server" /></ItemTemplate></asp:TemplateField></Columns>
        </asp:GridView>
        <h4>My reports</h4>
        <asp:GridView ID="gvMyReports" runat="server" AutoGenerateColumns="false" ShowHeader="false" GridLines="None" EmptyDataText="No reports yet.">
            <Columns><asp:TemplateField><ItemTemplate><asp:HyperLink ID="hypReport" runat="server" /></ItemTemplate></asp:TemplateField></Columns>
        </asp:GridView>
        <h4>My records</h4>
        <uc:home ID="Home1" runat="server" />
    </form>
</body>
</html>
