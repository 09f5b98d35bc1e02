<%@ Page Language="vb" AutoEventWireup="false" %>
<%-- A stored report of the report builder (tbl_versaReports; ?reportid, ?print=1 as a home widget shows it, with the
     widget's parameters): its name and, when its data holds a query (<Query> or <SQL>), the query's rows, both read
     through versaReportBuilderService.asmx (GetReportData, GetLookup). --%>
<!DOCTYPE html>
<html lang="en">
<head>
    <meta charset="utf-8" />
    <link href="../../css/belrolor.css" rel="stylesheet" type="text/css" />
    <script type="text/javascript" src="../../scripts/belrolor.js"></script>
    <title>belroLor - Report builder</title>
    <script type="text/javascript">
        var gService = "../../versaReportBuilderService.asmx/";

        function getXml(strUrl, fnDone) {
            var xhr = new XMLHttpRequest();
            xhr.open("GET", strUrl);
            xhr.onload = function () { fnDone(xhr.status == 200 ? xhr.responseXML : null); };
            xhr.send();
        }
        function text(s) { return String(s).replace(/&/g, "&amp;").replace(/</g, "&lt;"); }

        // The lookup's rows (a data set: one element a row, one child a column) as a table.
        function showRows(oXml) {
            var div = document.getElementById("divReport"), rows = [], html = "";
            if (oXml && oXml.documentElement) for (var n = oXml.documentElement.firstChild; n; n = n.nextSibling) if (n.nodeType == 1) rows.push(n);
            if (rows.length == 0) { div.innerHTML = '<p class="systemtext">No records to display</p>'; return; }
            var cols = [];
            for (var c = rows[0].firstChild; c; c = c.nextSibling) if (c.nodeType == 1) cols.push(c.nodeName);
            html = '<table class="grid"><tr>';
            for (var i = 0; i < cols.length; i++) html += "<th>" + text(cols[i]) + "</th>";
            html += "</tr>";
            for (var r = 0; r < rows.length; r++) {
                html += "<tr>";
                for (var i = 0; i < cols.length; i++) {
                    var v = rows[r].getElementsByTagName(cols[i]);
                    html += "<td>" + (v.length ? text(v[0].textContent) : "") + "</td>";
                }
                html += "</tr>";
            }
            div.innerHTML = html + "</table>";
        }

        function init() {
            var m = /[?&]reportid=(\d+)/i.exec(location.search);
            if (!m) { document.getElementById("divReport").innerHTML = '<p class="systemtext">No report chosen.</p>'; return; }
            getXml(gService + "GetReportData?ReportID=" + m[1], function (oXml) {
                var root = oXml && oXml.documentElement, name = root ? root.getElementsByTagName("ReportName") : [];
                if (!name.length) { document.getElementById("divReport").innerHTML = '<p class="systemtext">The report was not found.</p>'; return; }
                document.getElementById("spnReportName").textContent = name[0].textContent;
                var q = root.getElementsByTagName("Query");
                if (!q.length) q = root.getElementsByTagName("SQL");
                if (!q.length) { document.getElementById("divReport").innerHTML = ""; return; }
                getXml(gService + "GetLookup?LookupQuery=" + encodeURIComponent(q[0].textContent.replace(/\+/g, "|PLUS|")), showRows);
            });
        }
    </script>
</head>
<body onload="init();">
    <div class="panel">
        <p class="headingText"><span id="spnReportName"></span></p>
        <div id="divReport"></div>
    </div>
</body>
</html>
