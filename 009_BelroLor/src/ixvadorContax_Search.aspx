<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ixvadorContax_Search.aspx.vb" Inherits="BelroLor.ixvadorContax_Search" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Contact lookup</title>

    <script type="text/javascript">

        // The search fields of the CRM module (hdnSearchFields, from settings.xml): a box to tick for each in the
        // keywords area (divSearchArea1), a text box for each in the field-by-field area (divSearchArea2).
        function drawFields() {
            var f = document.Form1, o = JSON.parse(f.hdnSearchFields.value || '{"NumColumns":"2","SearchFields":[]}');
            var a1 = "", a2 = "", n = parseInt(o.NumColumns, 10) || 2;
            for (var i = 0; i < o.SearchFields.length; i++) {
                var s = o.SearchFields[i], c = String(s.status).toLowerCase() == "true" ? " checked" : "";
                a1 += '<span style="display:inline-block;width:' + Math.floor(100 / n) + '%"><input type="checkbox" name="cboxArea' + s.index + '" id="cboxArea' + s.index + '"' + c + ' /> ' + s.label + '</span>';
                a2 += '<span style="display:inline-block;width:' + Math.floor(100 / n) + '%">' + s.label + ' <input type="text" name="txtArea' + s.index + '" id="txtArea' + s.index + '" /></span>';
            }
            document.getElementById("divSearchArea1").innerHTML = a1;
            document.getElementById("divSearchArea2").innerHTML = a2;
        }

        function cmdSearchMode() {
            var blnFields = document.Form1.lstSearchMode.value == "2";
            document.getElementById("divSearchArea1").style.display = blnFields ? "none" : "";
            document.getElementById("divSearchArea2").style.display = blnFields ? "" : "none";
            document.Form1.txtKeyWords.disabled = blnFields;
        }

        // Posts the search to the results panel (versaContax_Search_Panel1.aspx): keywords with the ticked fields,
        // or field by field the text of each filled field (keywords joined by ";", in the order of the fields).
        function cmdSearch() {
            var f = document.Form1, r = document.FRM2, o = JSON.parse(f.hdnSearchFields.value || '{"SearchFields":[]}');
            var areas = [], words = [];
            for (var i = 0; i < o.SearchFields.length; i++) {
                var n = o.SearchFields[i].index;
                if (f.lstSearchMode.value == "2") {
                    var t = document.getElementById("txtArea" + n);
                    if (t && t.value != "") { areas.push(n); words.push(t.value.replace(/;/g, " ")); }
                } else {
                    var c = document.getElementById("cboxArea" + n);
                    if (c && c.checked) areas.push(n);
                }
            }
            if (areas.length == 0) { alert("Choose a field to search in."); return; }
            r.txtFRM2Mode.value = f.txtMode.value;
            r.txtFRM2Rec.value = f.txtRec.value;
            r.txtFRM2KeyWords.value = f.lstSearchMode.value == "2" ? words.join(";") : f.txtKeyWords.value;
            r.txtFRM2SearchAreas.value = areas.join(",");
            r.txtFRM2SearchMode.value = f.lstSearchMode.value;
            r.txtFRM2SearchUsing.value = f.lstUsing.value;
            r.submit();
        }

        function cmdAdd() {
            if (document.Form1.hdnCRMModule.value == "1") window.open("versaContax_Contact.aspx?ContactMode=1", "_blank", "width=700,height=500");
            else window.open("ManageContact.aspx?ContactMode=1", "_blank");
        }

        function cmdAddCompany() {
            window.open("ManageOrganization.aspx", "_blank");
        }

        function cmdClose() {
            window.close();
        }

        // Opened with the requester's e-mail address (reqemail), the lookup searches the e-mail field for it.
        function init() {
            var f = document.Form1;
            drawFields();
            cmdSearchMode();
            if (f.hdnEmailLookup.value != "" && "<%# strEmailTextField %>" != "") {
                f.lstSearchMode.value = "2";
                cmdSearchMode();
                document.getElementById("<%# strEmailTextField %>").value = f.hdnEmailLookup.value;
                document.getElementById("<%# strEmailCheckField %>").checked = true;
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
        <input type="hidden" id="hdnSearchFields" runat="server" />
        <div class="panel">
            <select id="lstSearchMode" runat="server" onchange="cmdSearchMode();"><option value="1">Keywords</option><option value="2">Field by field</option></select>
            <select id="lstUsing" runat="server"><option value="1">All words</option><option value="2">Any word</option></select>
            <input type="text" id="txtKeyWords" runat="server" />
            <input type="button" id="btnSearch" runat="server" value="Search" onclick="cmdSearch();" />
            <input type="button" id="btnAdd" runat="server" value="New contact" onclick="cmdAdd();" />
            <input type="button" id="btnAddCompany" runat="server" value="New organisation" onclick="cmdAddCompany();" />
            <input type="button" id="btnClose" runat="server" value="Close" onclick="cmdClose();" />
            <div id="divSearchArea1" runat="server"></div>
            <div id="divSearchArea2" runat="server"></div>
        </div>
    </form>
    <form name="FRM2" method="post" action="versaContax_Search_Panel1.aspx" target="frmResults">
        <input type="hidden" name="txtFRM2Mode" />
        <input type="hidden" name="txtFRM2Rec" />
        <input type="hidden" name="txtFRM2KeyWords" />
        <input type="hidden" name="txtFRM2SearchAreas" />
        <input type="hidden" name="txtFRM2SearchMode" />
        <input type="hidden" name="txtFRM2SearchUsing" />
    </form>
    <iframe name="frmPanels" id="frmPanels" src="versaContax_Search_Panels.aspx?mode=<%= txtMode.Value %>&amp;rec=<%= txtRec.Value %>" style="width:100%;height:500px;border:0"></iframe>
</body>
</html>
