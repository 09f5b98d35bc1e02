// belroLor: scripts of the call pages (record form, update form, lists).

// Empties a select but for its "{ Select Below }" entry.
function clearSelect(lst) {
    lst.options.length = 0;
    lst.options[0] = new Option("{ Select Below }", "0");
}

// Fills a select from an asmx method that answers XML entries <strItem><text/><value/></strItem>
// (HDAssignment.asmx/Assignment, HDKeys.asmx/Keys): posts the parameters, keeps the selection if it
// is still offered.
function fillSelect(lst, strUrl, oParams, strItem) {
    var body = [];
    for (var k in oParams) body.push(encodeURIComponent(k) + "=" + encodeURIComponent(oParams[k]));
    var req = new XMLHttpRequest();
    req.open("POST", strUrl, true);
    req.setRequestHeader("Content-Type", "application/x-www-form-urlencoded");
    req.onreadystatechange = function () {
        if (req.readyState != 4 || req.status != 200 || !req.responseXML) return;
        var strOld = lst.value;
        var items = req.responseXML.getElementsByTagName(strItem);
        lst.options.length = 0;
        for (var i = 0; i < items.length; i++) {
            var t = items[i].getElementsByTagName("text")[0], v = items[i].getElementsByTagName("value")[0];
            lst.options[lst.options.length] = new Option(t ? t.textContent : "", v ? v.textContent : "");
            if (v && v.textContent == strOld) lst.selectedIndex = i;
        }
    };
    req.send(body.join("&"));
}

// fillSelect, then selects the given value.
function fillSelectValue(lst, strUrl, oParams, strItem, strValue) {
    lst.options.length = 0;
    lst.options[0] = new Option("", strValue);
    lst.value = strValue;
    fillSelect(lst, strUrl, oParams, strItem);
}

// Reads a template from an asmx method that answers <TemplateData> (calltemplate.asmx/CallTemplate,
// updatetemplate.asmx/UpdateTemplate, actiontemplate.asmx/ActionTemplate) and hands fnFill a reader of its
// elements' text ("" for one that is missing or holds only the white space of the service's indenting).
function getTemplate(strUrl, oParams, fnFill) {
    var body = [];
    for (var k in oParams) body.push(encodeURIComponent(k) + "=" + encodeURIComponent(oParams[k]));
    var req = new XMLHttpRequest();
    req.open("POST", strUrl, true);
    req.setRequestHeader("Content-Type", "application/x-www-form-urlencoded");
    req.onreadystatechange = function () {
        if (req.readyState != 4 || req.status != 200 || !req.responseXML) return;
        var doc = req.responseXML;
        fnFill(function (strTag) { var n = doc.getElementsByTagName(strTag)[0], t = n ? n.textContent : ""; return /^\s*$/.test(t) ? "" : t; });
    };
    req.send(body.join("&"));
}

// Sets a form field from a template value: a select is set only to an option it offers, a 0 id leaves it.
function setField(o, strValue) {
    if (!o) return;
    if (o.tagName == "SELECT") {
        if (strValue == "" || strValue == "0") return;
        for (var i = 0; i < o.options.length; i++) if (o.options[i].value == strValue) { o.selectedIndex = i; return; }
    } else o.value = strValue;
}
