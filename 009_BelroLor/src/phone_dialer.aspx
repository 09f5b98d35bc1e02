<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="phone_dialer.aspx.vb" Inherits="BelroLor.phone_dialer" %>
<%@ Register TagPrefix="bl" Namespace="System.Web.UI.HtmlControls" Assembly="BelroLor" %>
<%-- Click to dial (?telephone; opened by the phone icons of the organisation and contact lists): with 3CX
     integration on (web.config), the web server sends the make-call request of the user's 3CX extension to the 3CX
     server web.config names; otherwise the message says why nothing is dialled. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Phone Dialer</title>
</head>
<body>
    <form id="form1" runat="server">
        <input type="hidden" id="hdnTelephone" runat="server" />
        <div class="panel">
            <p class="headingText">Phone Dialer</p>
            <p><asp:Label ID="lblMessage" runat="server" /></p>
            <bl:HtmlIframe runat="server" id="CallingFrame" style="width:0; height:0; border:0" />
            <input type="button" value="Close" onclick="window.close();" />
        </div>
    </form>
</body>
</html>
