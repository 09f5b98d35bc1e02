<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="../../versaBoard.aspx.vb" Inherits="BelroLor.versaBoard" %>
<%@ Register TagPrefix="vb" TagName="Settings" Src="versaBoardSettings.ascx" %>
<%@ Register TagPrefix="vb" TagName="Tools" Src="versaBoardTools.ascx" %>
<%-- A versaBoard (?versaboardid&pageid; 0 a new board, none the board -1): its page's header, footer and report
     tiles, each a frame of the report over its dates. Administrators in the designer (hdnDesigner, kept in the
     session) get the toolbox: the boards (new, open, edit, delete) and the reports to drag onto the page; tiles are
     moved, edited and removed, pages added and removed, through api/Report/UpdateVersaBoard. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <meta charset="utf-8" />
    <link href="../../css/belrolor.css" rel="stylesheet" type="text/css" />
    <script type="text/javascript" src="../../scripts/belrolor.js"></script>
    <title>belroLor - versaBoard</title>
    <style type="text/css">
        #versaBoard { position: relative; min-height: 600px; }
        .versaBoardReport, .versaBoardDesign, .versaBoardReportBorder-Default { position: absolute; }
        .versaBoardDesign { border: 1px dashed #888; }
        .versaBoardDesign.over { border-color: #06c; }
        #divToolbarItems { float: right; width: 240px; position: relative; z-index: 1; }
        .toolboxItemOver { background: #cce8ff; cursor: pointer; }
        .toolboxItem { cursor: pointer; }
        .versaBoardSettings { position: absolute; right: 260px; top: 40px; z-index: 1000; background: #fff; border: 1px solid #888; padding: 8px; }
        #divDrag { position: absolute; z-index: 1001; opacity: 0.7; background: #cce8ff; padding: 4px; }
    </style>
    <script type="text/javascript">
        var gSecurityToken = "<%# gSecurityToken %>";

        var versaBoard = {
            form: function () { return document.forms["form1"]; },
            el: function (strID) { return document.getElementById(strID); },
            board: function () { return parseInt(this.form().hdnBoardID.value, 10) || 0; },
            page: function () { return parseInt(this.form().hdnPageID.value, 10) || 1; },
            Open: function (intBoardID, intPageID) { location.href = "versaBoard.aspx?versaboardid=" + intBoardID + "&pageid=" + intPageID; },

            // A change of the board (api/Report/UpdateVersaBoard): the page is drawn again, a new board opened.
            Update: function (oData) {
                var f = this.form(), oDefaults = { BoardID: this.board(), PageID: this.page(), ReportID: 0, OldPosition: "", NewPosition: "", BorderStyle: "", ChartWidth: "300",
                    ChartHeight: "300", ChartEngine: 2, ChartType: "", ChartSeriesColours: "", ChartSettings: "", Enable3D: "false", StartDate: "THISMONTH-3", EndDate: "TODAY",
                    ShowTable: "none", ShowHeader: "false", ShowFooter: "false", ShowTitle: "true", ShowHeading: "true", ShowDescription: "false", Parameters: "1", PageHeader: "", PageFooter: "" };
                for (var k in oDefaults) if (oData[k] === undefined || oData[k] === null) oData[k] = oDefaults[k];
                var xhr = new XMLHttpRequest(), me = this;
                xhr.open("POST", "../../api/Report/UpdateVersaBoard/" + encodeURIComponent(gSecurityToken));
                xhr.setRequestHeader("Content-Type", "application/x-www-form-urlencoded");
                xhr.onload = function () {
                    var a = [];
                    try { a = JSON.parse(xhr.responseText); } catch (e) { }
                    var s = String(a[0] || xhr.status);
                    if (s.indexOf("OK") != 0) { alert(s.replace(/<br\s*\/?>/g, "\n")); return; }
                    var p = s.split(",");
                    me.Open(p.length > 1 && parseInt(p[1], 10) > 0 ? p[1] : oData.BoardID, oData.PageID);
                };
                xhr.send("versaBoardData=" + encodeURIComponent(JSON.stringify(oData)));
            },

            // The toolbox's boards.
            EditBoard: function (intBoardID) { this.Open(intBoardID < 0 ? 0 : intBoardID, 1); },
            BoardEditMode: function (objImg, intBoardID) {
                if (window.event) window.event.cancelBubble = true;
                var h = this.el("hdnBoardData_" + intBoardID), d = h ? JSON.parse(h.value) : { versaBoardID: intBoardID };
                this.gBoard = d;
                this.el("txtBoardName").value = d.BoardName || "";
                this.el("cboxBoardActive").checked = !!d.Active;
                this.el("cboxBoardPublic").checked = !!d.AllowPublic;
                var aryQueues = JSON.parse(this.form().hdnQueueList.value || "[]"), aryMine = String(d.QueueList || "").split(","), html = "";
                for (var i = 0; i < aryQueues.length; i++) {
                    var q = aryQueues[i], blnOn = aryMine.indexOf(String(q.QueueID)) >= 0;
                    html += '<label><input type="checkbox" name="cboxBoardQueue" value="' + q.QueueID + '"' + (blnOn ? " checked" : "") + " /> " + String(q.QueueName).replace(/</g, "&lt;") + "</label><br />";
                }
                this.el("divBoardQueues").innerHTML = html;
                this.CloseSettings();
                this.el("divBoardSettings").style.display = "";
            },
            SaveBoard: function () {
                var d = this.gBoard, aryQueues = [], c = document.getElementsByName("cboxBoardQueue");
                for (var i = 0; i < c.length; i++) if (c[i].checked) aryQueues.push(c[i].value);
                d.BoardName = this.el("txtBoardName").value; d.Active = this.el("cboxBoardActive").checked; d.AllowPublic = this.el("cboxBoardPublic").checked;
                d.QueueList = aryQueues.join(",");
                var xhr = new XMLHttpRequest(), me = this;
                xhr.open("POST", "../../api/Report/SaveVersaBoardDetails/" + encodeURIComponent(gSecurityToken));
                xhr.setRequestHeader("Content-Type", "application/json");
                xhr.onload = function () {
                    var a = [];
                    try { a = JSON.parse(xhr.responseText); } catch (e) { }
                    if (a[0] != "OK") { alert(String(a[0] || xhr.status).replace(/<br\s*\/?>/g, "\n")); return; }
                    me.Open(me.board(), me.page());
                };
                xhr.send(JSON.stringify(d));
            },
            RemoveBoard: function (intBoardID) {
                if (window.event) window.event.cancelBubble = true;
                if (!confirm("Delete this versaBoard?")) return;
                var f = this.form();
                f.hdnBoardID.value = intBoardID; f.hdnDelete.value = "1"; f.submit();
            },
            CloseSettings: function () { this.el("divBoardSettings").style.display = "none"; this.el("divReportSettings").style.display = "none"; },

            // A report dragged from the toolbox onto the page becomes a tile there.
            StartItemMove: function (e, strDivID, intReportID) {
                var d = document.createElement("div");
                d.id = "divDrag"; d.innerHTML = this.el(strDivID).innerText || this.el(strDivID).textContent;
                document.body.appendChild(d);
                this.gDrag = { ReportID: intReportID, div: d };
                this.Follow(e);
                var me = this;
                document.onmousemove = function (ev) { me.Follow(ev || window.event); return false; };
                document.onmouseup = function (ev) { me.StopItemMove(ev || window.event); };
                return false;
            },
            Follow: function (e) { if (this.gDrag) { this.gDrag.div.style.left = (e.pageX + 4) + "px"; this.gDrag.div.style.top = (e.pageY + 4) + "px"; } },
            Position: function (e) {
                var r = this.el("versaBoard").getBoundingClientRect();
                return { x: Math.round(e.clientX - r.left), y: Math.round(e.clientY - r.top), inside: e.clientX >= r.left && e.clientX <= r.right && e.clientY >= r.top && e.clientY <= r.bottom };
            },
            StopItemMove: function (e) {
                var d = this.gDrag;
                document.onmousemove = null; document.onmouseup = null;
                if (!d) return;
                this.gDrag = null;
                d.div.parentNode.removeChild(d.div);
                if (!e) return;
                var p = this.Position(e);
                if (p.inside) this.Update({ ActionType: "ADD_REPORT", ReportID: d.ReportID, NewPosition: p.x + "," + p.y });
            },

            // Tiles in the designer: moved, edited, removed.
            Data: function (strDivID) { var h = this.el("hdnReportData_" + strDivID); return h ? JSON.parse(h.value) : {}; },
            MouseOver: function (obj) { obj.className = "versaBoardDesign over"; },
            MouseOut: function (obj) { obj.className = "versaBoardDesign"; },
            StartMove: function (e, strDivID, intReportID) {
                var t = e.target || e.srcElement;
                if (t && t.tagName == "IMG") return;
                var obj = this.el(strDivID);
                this.gMove = { div: obj, id: strDivID, dx: e.clientX - obj.offsetLeft, dy: e.clientY - obj.offsetTop };
                var me = this;
                document.onmousemove = function (ev) { ev = ev || window.event; obj.style.left = (ev.clientX - me.gMove.dx) + "px"; obj.style.top = (ev.clientY - me.gMove.dy) + "px"; return false; };
                document.onmouseup = function () { me.StopMove(); };
                return false;
            },
            StopMove: function () {
                var m = this.gMove;
                document.onmousemove = null; document.onmouseup = null;
                if (!m) return;
                this.gMove = null;
                var d = this.Data(m.id), strNew = m.div.offsetLeft + "," + m.div.offsetTop;
                if (strNew == d.OldPosition) return;
                d.ActionType = "MOVE_REPORT"; d.NewPosition = strNew;
                this.Update(d);
            },
            EditMode: function (strDivID, intReportID) {
                var d = this.Data(strDivID), on = function (v) { return String(v).toLowerCase() == "true" || v == "1"; };
                this.gReport = d;
                this.el("txtChartWidth").value = String(d.ChartWidth || "").replace("px", ""); this.el("txtChartHeight").value = String(d.ChartHeight || "").replace("px", "");
                this.el("txtStartDate").value = d.StartDate || ""; this.el("txtEndDate").value = d.EndDate || "";
                this.el("lstChartType").value = d.ChartType || ""; this.el("lstBorderStyle").value = d.BorderStyle || "";
                this.el("lstShowTable").value = d.ShowTable || "none"; this.el("cboxEnable3D").checked = on(d.Enable3D);
                this.el("cboxShowHeading").checked = on(d.ShowHeading); this.el("cboxShowDescription").checked = on(d.ShowDescription);
                this.el("cboxShowTitle").checked = on(d.ShowTitle); this.el("cboxShowHeader").checked = on(d.ShowHeader); this.el("cboxShowFooter").checked = on(d.ShowFooter);
                this.el("txtParameters").value = d.Parameters || "";
                this.CloseSettings();
                this.el("divReportSettings").style.display = "";
            },
            SaveReport: function () {
                var d = this.gReport, b = function (id) { return document.getElementById(id).checked ? "true" : "false"; };
                d.ActionType = "UPDATE_REPORT";
                d.ChartWidth = this.el("txtChartWidth").value; d.ChartHeight = this.el("txtChartHeight").value;
                d.StartDate = this.el("txtStartDate").value; d.EndDate = this.el("txtEndDate").value;
                d.ChartType = this.el("lstChartType").value; d.BorderStyle = this.el("lstBorderStyle").value; d.ShowTable = this.el("lstShowTable").value;
                d.Enable3D = b("cboxEnable3D"); d.ShowHeading = b("cboxShowHeading"); d.ShowDescription = b("cboxShowDescription");
                d.ShowTitle = b("cboxShowTitle"); d.ShowHeader = b("cboxShowHeader"); d.ShowFooter = b("cboxShowFooter");
                d.Parameters = this.el("txtParameters").value;
                this.Update(d);
            },
            Remove: function (strDivID, intReportID) {
                if (window.event) window.event.cancelBubble = true;
                if (!confirm("Remove this report from the page?")) return;
                var d = this.Data(strDivID);
                d.ActionType = "REM_REPORT";
                this.Update(d);
            },

            // The page's header and footer, and the pages.
            EditHTML: function (strHiddenID, strDivID) {
                var strHtml = prompt("HTML of the page's " + (strHiddenID == "hdnPageHeader" ? "header" : "footer"), this.el(strDivID).innerHTML);
                if (strHtml === null) return;
                this.el(strDivID).innerHTML = strHtml;
                var h = this.el("divPageHeader"), f = this.el("divPageFooter");
                this.Update({ ActionType: "UPDATE_PAGE", PageHeader: (strHiddenID == "hdnPageHeader" ? strHtml : (h ? h.innerHTML : "")).replace(/</g, "&lt;").replace(/>/g, "&gt;"),
                    PageFooter: (strHiddenID == "hdnPageFooter" ? strHtml : (f ? f.innerHTML : "")).replace(/</g, "&lt;").replace(/>/g, "&gt;") });
            },
            AddPage: function () { var me = this; this.Update({ ActionType: "ADD_PAGE" }); },
            RemovePage: function () { if (confirm("Remove this page?")) this.Update({ ActionType: "REM_PAGE" }); },
            GotoPage: function (intStep) { var p = this.page() + intStep; this.Open(this.board(), p < 1 ? -1 : p); },
            DesignMode: function (strMode) { var f = this.form(); f.hdnDesigner.value = strMode; f.submit(); },

            // Outside the designer the pages turn every minute, unless paused.
            Pause: function (objButton) { this.gPaused = !this.gPaused; objButton.value = this.gPaused ? "Play" : "Pause"; },
            Init: function () {
                var me = this;
                if (this.form().hdnDesigner.value != "1") setInterval(function () { if (!me.gPaused) me.GotoPage(1); }, 60000);
            }
        };
    </script>
</head>
<body onload="versaBoard.Init();">
    <form id="form1" runat="server">
        <input type="hidden" id="hdnDesigner" runat="server" value="0" />
        <input type="hidden" id="hdnBoardID" runat="server" />
        <input type="hidden" id="hdnPageID" runat="server" />
        <input type="hidden" id="hdnDelete" runat="server" />
        <input type="hidden" id="hdnQueueList" runat="server" />
        <vb:Tools ID="versaBoardTools1" runat="server" />
        <vb:Settings ID="versaBoardSettings1" runat="server" />
        <div id="divToolbarItems" runat="server">
            <p class="heading3">versaBoards</p>
            <div id="divAvailableBoards" runat="server"></div>
            <p class="heading3">Toolbox</p>
            <div id="divAvilableReports" runat="server"></div>
        </div>
        <div id="versaBoard" runat="server"></div>
    </form>
</body>
</html>
