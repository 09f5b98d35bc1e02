// belroLor: scripts the sign-in pages, the main frame and the system pages share.

// Reads a cookie's value, or null.
function getCookie(c_name) {
    var parts = document.cookie.split(";");
    for (var i = 0; i < parts.length; i++) {
        var kv = parts[i].replace(/^\s+/, "");
        if (kv.indexOf(c_name + "=") == 0) return decodeURI(kv.substring(c_name.length + 1));
    }
    return null;
}

// Posts the application's logout service, then opens the given page (the sign-in page by default).
function cmdSystemLogout(strNext) {
    var req = new XMLHttpRequest();
    req.open("POST", "user_service.asmx/SystemLogout", true);
    req.setRequestHeader("Content-Type", "application/x-www-form-urlencoded");
    req.onreadystatechange = function () {
        if (req.readyState == 4) window.top.location = strNext || "logout.aspx";
    };
    req.send("");
}
