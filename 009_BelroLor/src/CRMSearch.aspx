<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="CRMSearch.aspx.vb" Inherits="BelroLor.CRMSearch" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>CRM search</title>

    <script type="text/javascript">

        // The search of a CRM list (?ParentTypeID: 1 organisations, 2 contacts, 3 functions, 4 correspondence,
        // 6 maintenance, 7 contracts; keywords "contact: name" pick the list, quoted text an exact search): the
        // keywords, any or exact words, the field searched, a date range and the categories, posted to the list
        // (its hidden fields hdnKeywords ... hdnCategory2).
        function cmdSearch() {
            var f = document.Form1, r = document.FRMSearch;
            r.hdnKeywords.value = f.txtKeywords.value;
            r.hdnUsing.value = f.radExact.checked ? "1" : "0";
            r.hdnSearchWithin.value = f.selSearchWithin.value;
            r.hdnDateField.value = f.selDateField.value;
            r.hdnSDate.value = f.txtSDate.value;
            r.hdnEDate.value = f.txtEDate.value;
            r.hdnCategory1.value = f.selCategory1.value;
            r.hdnCategory2.value = f.selCategory2.value;
            r.submit();
        }

        // The secondary categories that belong with the chosen primary one (category_service.asmx).
        function cmdCategory1Change() {
            var f = document.Form1, s = f.selCategory2;
            if (s.disabled) return;
            s.options.length = 1;
            if (f.selCategory1.value == "") return;
            var req = new XMLHttpRequest();
            req.open("GET", "category_service.asmx/GetSecondaryCategories?intPrimaryCategoryID=" + encodeURIComponent(f.selCategory1.value) +
                "&intParentTypeID=<%# intParentTypeID %>", false);
            req.send(null);
            var rows = req.responseXML ? req.responseXML.getElementsByTagName("Table") : [];
            for (var i = 0; i < rows.length; i++) {
                var id = rows[i].getElementsByTagName("SecondaryCategoryID")[0], n = rows[i].getElementsByTagName("SecondaryCategory")[0];
                if (id && n) s.options[s.options.length] = new Option(n.textContent, id.textContent);
            }
        }

        function init() {
            if (document.Form1.hdnAutoSearch.value == "1") cmdSearch();
        }

    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server" onsubmit="cmdSearch(); return false;">
        <input type="hidden" id="hdnAutoSearch" runat="server" />
        <table class="form-table">
            <tr><td>Keywords</td><td><input type="text" id="txtKeywords" runat="server" />
                <input type="radio" id="radAny" name="radUsing" runat="server" checked /> Any words
                <input type="radio" id="radExact" name="radUsing" runat="server" /> Exact phrase</td></tr>
            <tr><td>Search within</td><td><select id="selSearchWithin" runat="server"></select></td></tr>
            <tr><td>Date</td><td><select id="selDateField" runat="server"></select>
                from <input type="text" id="txtSDate" runat="server" size="10" /> to <input type="text" id="txtEDate" runat="server" size="10" /></td></tr>
            <tr><td>Categories</td><td><select id="selCategory1" runat="server" onchange="cmdCategory1Change();"></select>
                <select id="selCategory2" runat="server"></select></td></tr>
            <tr><td></td><td><input type="button" value="Search" onclick="cmdSearch();" /></td></tr>
        </table>
    </form>
    <form name="FRMSearch" method="post" action="<%= strActionForm %>">
        <input type="hidden" name="hdnKeywords" />
        <input type="hidden" name="hdnUsing" />
        <input type="hidden" name="hdnSearchWithin" />
        <input type="hidden" name="hdnDateField" />
        <input type="hidden" name="hdnSDate" />
        <input type="hidden" name="hdnEDate" />
        <input type="hidden" name="hdnCategory1" />
        <input type="hidden" name="hdnCategory2" />
    </form>
</body>
</html>
