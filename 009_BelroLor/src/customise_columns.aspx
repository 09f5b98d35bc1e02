<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="customise_columns.aspx.vb" Inherits="BelroLor.customise_columns" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title><%# CustomiseTitle %></title>
    <style type="text/css">
        .area { min-height: 200px; width: 240px; border: 1px solid #999; padding: 4px; display: inline-block; vertical-align: top; }
        .item { border: 1px solid #ccc; margin: 2px; padding: 2px 4px; cursor: move; background: #fff; }
        .item.selected { background: #def; }
    </style>

    <script type="text/javascript">

        var objDragged = null;

        // Columns move between the two areas by drag and drop (or a double-click); the order in the
        // "shown" area is the list's column order.
        function itemDrag(e) { objDragged = e.target; e.dataTransfer.setData("text", e.target.id); }
        function itemDragEnd(e) { objDragged = null; }
        function itemOver(e) {
            e.preventDefault();
            var t = e.target;
            if (objDragged && t != objDragged && t.className.indexOf("item") >= 0) t.parentNode.insertBefore(objDragged, t);
        }
        function areaOver(e) { e.preventDefault(); }
        function areaDrop(e, strArea) {
            e.preventDefault();
            if (objDragged && (e.target.id == strArea)) document.getElementById(strArea).appendChild(objDragged);
            fillSortBy();
        }
        function itemDblClick(o) {
            var src = document.getElementById("divSourceArea"), dst = document.getElementById("divDropArea");
            (o.parentNode == src ? dst : src).appendChild(o);
            fillSortBy();
        }
        function cmdRecordClick(o) {
            var items = document.querySelectorAll(".item");
            for (var i = 0; i < items.length; i++) items[i].className = "item";
            o.className = "item selected";
        }

        // The default sort: one of the shown columns, ascending (+) or descending (-).
        function fillSortBy() {
            var f = document.form1, lst = f.lstSortBy, intSort = Math.abs(parseInt(f.hdnDefaultSortID.value, 10) || 0);
            lst.options.length = 0;
            var items = document.getElementById("divDropArea").children;
            for (var i = 0; i < items.length; i++) {
                var o = new Option(items[i].innerText || items[i].textContent, items[i].getAttribute("data-sortid"));
                lst.options[lst.options.length] = o;
                if (o.value == String(intSort)) o.selected = true;
            }
            f.lstOrderBy.value = (parseInt(f.hdnDefaultSortID.value, 10) < 0) ? "-1" : "1";
        }

        function serialise(strArea, strVisible) {
            var s = "", items = document.getElementById(strArea).children;
            for (var i = 0; i < items.length; i++) {
                var o = items[i];
                s += [o.getAttribute("data-sortid"), strVisible, o.getAttribute("data-datafield"), o.getAttribute("data-prefix"),
                      o.getAttribute("data-systemlabel"), o.getAttribute("data-columnheader"), o.getAttribute("data-columnwidth")].join("||") + ";";
            }
            return s;
        }

        // Saves the layout (1) or saves and closes (2).
        function cmdSave(intMode) {
            var f = document.form1;
            f.hdnCustomisedColumns.value = serialise("divDropArea", "True") + serialise("divSourceArea", "False");
            if (f.lstSortBy.value != "") f.hdnDefaultSortID.value = parseInt(f.lstSortBy.value, 10) * parseInt(f.lstOrderBy.value, 10);
            f.hdnSaveMode.value = intMode;
            f.submit();
        }

        function init() {
            fillSortBy();
        }

    </script>
</head>
<body onload="init();">
    <form id="form1" runat="server">
        <input type="hidden" id="hdnSaveMode" runat="server" />
        <input type="hidden" id="hdnRecordTypeID" runat="server" />
        <input type="hidden" id="hdnCustomisedColumns" runat="server" />
        <input type="hidden" id="hdnDefaultSortID" runat="server" />
        <p class="headingText"><%# CustomiseTitle %></p>
        <table>
            <tr><td>Available columns</td><td>Shown columns (in this order)</td></tr>
            <tr>
                <td><div id="divSourceArea" runat="server" class="area" ondragover="areaOver(event);" ondrop="areaDrop(event, 'divSourceArea');"></div></td>
                <td><div id="divDropArea" runat="server" class="area" ondragover="areaOver(event);" ondrop="areaDrop(event, 'divDropArea');"></div></td>
            </tr>
        </table>
        <p>Sort by <select id="lstSortBy" runat="server"></select>
            <select id="lstOrderBy" runat="server"><option value="1">Ascending</option><option value="-1">Descending</option></select></p>
        <input type="button" class="btn btn-primary" value="Save" onclick="cmdSave(1);" />
        <input type="button" class="btn" value="Close" onclick="window.close();" />
    </form>
</body>
</html>
