<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="CRM_Search.aspx.vb" Inherits="BelroLor.CRM_Search" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Contact lookup</title>

    <script type="text/javascript">

        // Posts the keywords and the checked search areas to the results panel (CRM_Search_Panel1.aspx).
        function cmdSearch() {
            var f = document.Form1, r = document.FRM2, areas = "";
            for (var i = 1; i <= 9; i++) {
                var c = f["cboxArea" + i];
                if (c && c.checked) areas += (areas == "" ? "" : ",") + i;
            }
            if (areas == "") areas = "2,3";
            r.txtFRM2Mode.value = f.txtMode.value;
            r.txtFRM2Rec.value = f.txtRec.value;
            r.txtFRM2KeyWords.value = f.txtKeyWords.value;
            r.txtFRM2SearchAreas.value = areas;
            r.txtFRM2SearchUsing.value = f.lstSearchUsing.value;
            r.submit();
        }

        function cmdAdd() {
            window.open("ManageContact.aspx?ContactMode=1", "_blank");
        }

        function cmdClose() {
            window.close();
        }

        function init() {
            var f = document.Form1;
            if (f.hdnEmailLookup.value != "") {
                f.txtKeyWords.value = f.hdnEmailLookup.value;
                cmdSearch();
            }
        }

    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server" onsubmit="cmdSearch(); return false;">
        <input type="hidden" id="hdnCRMModule" runat="server" />
        <input type="hidden" id="txtMode" runat="server" />
        <input type="hidden" id="txtRec" runat="server" />
        <input type="hidden" id="hdnEmailLookup" runat="server" />
        <div class="panel">
            <input type="text" id="txtKeyWords" runat="server" />
            <select name="lstSearchUsing"><option value="1">Any word</option><option value="2">All words</option></select>
            <input type="button" id="btnSearch" runat="server" value="Search" onclick="cmdSearch();" />
            <input type="button" id="btnAdd" runat="server" value="New contact" onclick="cmdAdd();" />
            <input type="button" id="btnClose" runat="server" value="Close" onclick="cmdClose();" />
            <div>
                <input type="checkbox" id="cboxArea1" runat="server" /><asp:Label ID="lblArea1" runat="server" />
                <input type="checkbox" id="cboxArea2" runat="server" /><asp:Label ID="lblArea2" runat="server" />
                <input type="checkbox" id="cboxArea3" runat="server" /><asp:Label ID="lblArea3" runat="server" />
                <input type="checkbox" id="cboxArea4" runat="server" /><asp:Label ID="lblArea4" runat="server" />
                <input type="checkbox" id="cboxArea5" runat="server" /><asp:Label ID="lblArea5" runat="server" />
                <input type="checkbox" id="cboxArea6" runat="server" /><asp:Label ID="lblArea6" runat="server" />
                <input type="checkbox" id="cboxArea7" runat="server" /><asp:Label ID="lblArea7" runat="server" />
                <input type="checkbox" id="cboxArea8" runat="server" /><asp:Label ID="lblArea8" runat="server" />
                <input type="checkbox" id="cboxArea9" runat="server" /><asp:Label ID="lblArea9" runat="server" />
            </div>
        </div>
    </form>
    <form name="FRM2" method="post" action="CRM_Search_Panel1.aspx" target="frmResults">
        <input type="hidden" name="txtFRM2Mode" />
        <input type="hidden" name="txtFRM2Rec" />
        <input type="hidden" name="txtFRM2KeyWords" />
        <input type="hidden" name="txtFRM2SearchAreas" />
        <input type="hidden" name="txtFRM2SearchUsing" />
    </form>
    <iframe name="frmResults" id="frmResults" src="CRM_Search_Panel1.aspx?mode=<%= txtMode.Value %>&amp;rec=<%= txtRec.Value %>" style="width:100%;height:260px;border:0"></iframe>
    <iframe name="frmDetails" id="frmDetails" src="about:blank" style="width:100%;height:220px;border:0"></iframe>
</body>
</html>
