<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Dashboard.aspx.vb" Inherits="BelroLor.Dashboard" %>
<%@ Register TagPrefix="dash" TagName="Records" Src="Dashboard_Records.ascx" %>
<%@ Register TagPrefix="dash" TagName="Tasks" Src="Dashboard_Tasks.ascx" %>
<%@ Register TagPrefix="dash" TagName="CallLoad" Src="Dashboard_Call_Load.ascx" %>
<%@ Register TagPrefix="dash" TagName="ProblemLoad" Src="Dashboard_Problem_Load.ascx" %>
<%@ Register TagPrefix="dash" TagName="ChangeRequestLoad" Src="Dashboard_ChangeRequest_Load.ascx" %>
<%@ Register TagPrefix="dash" TagName="GlobalSummary" Src="WijmoChart_GlobalSummary.ascx" %>
<%@ Register TagPrefix="dash" TagName="CurrentLoad" Src="WijmoChart_Current_Load.ascx" %>
<%@ Register TagPrefix="dash" TagName="RecordStatistics" Src="WijmoChart_Record_Statistics.ascx" %>
<%-- "My Home": ?pagemode 1 my summary, 2 global summary, 3 my queues' summary; ?recordtypeid the records shown;
     ?charttype 1 the load charts, else the record statistics. The counters come from api/SummaryCounters. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - <%# PageHeading %></title>

    <script type="text/javascript">

        var UserSecurityToken = "<%# UserSecurityToken %>";

        function cmdPageMode(intPageMode) {
            location.href = "Dashboard.aspx?pagemode=" + intPageMode + "&recordtypeid=" + document.Form1.hdnRecordTypeID.value + "&charttype=" + document.Form1.hdnChartType.value;
        }

        function cmdRefresh() {
            document.Form1.submit();
        }

        function cmdSort(intOrderByID) {
            location.href = "Dashboard.aspx?pagemode=" + document.Form1.hdnPageMode.value + "&recordtypeid=" + document.Form1.hdnRecordTypeID.value + "&sortbyid=" + intOrderByID;
        }

        function cmdRecordClick(objRow, strRecordID, strRecordTypeID) {
        }

        function cmdRecordDblClick(objRow, strRecordID, strRecordTypeID, strTaskID) {
            if (strTaskID) { window.open("manage_action_rich.aspx?taskid=" + strTaskID, "task" + strTaskID, "width=900,height=700"); return; }
            cmdGotoRecord(strRecordID, strRecordTypeID);
        }

        // The record in the frame's content area (calls here; the other record pages by their type).
        function cmdGotoRecord(strRecordID, strRecordTypeID) {
            var aryPages = { "1": "manage_call_rich.aspx?callid=", "4": "manage_problem_rich.aspx?problemid=", "8": "manage_changerequest_rich.aspx?changerequestid=" };
            window.open((aryPages[strRecordTypeID] || aryPages["1"]) + strRecordID, "record" + strRecordID);
        }

        function cmdGotoTaskParentRecord(strRecordID, strRecordTypeID) {
            cmdGotoRecord(strRecordID, strRecordTypeID);
        }

        function Tip() { }
        function UnTip() { }

        // The summary counters (api/SummaryCounters): one box per counter.
        function loadCounters() {
            var f = document.Form1, xhr = new XMLHttpRequest();
            var div = document.getElementById("divCounters");
            if (!div || UserSecurityToken == "") return;
            xhr.open("GET", "api/SummaryCounters/GetSummaryCounters/" + encodeURIComponent(UserSecurityToken) + "/" + f.hdnRecordTypeID.value + "/" + f.hdnPageMode.value);
            xhr.onload = function () {
                if (xhr.status != 200) return;
                var oData = JSON.parse(xhr.responseText), aryCounts = oData.versaCounters || [], html = "";
                for (var i = 0; i < aryCounts.length; i++) {
                    html += '<div class="counterTile"><div class="counterValue">' + aryCounts[i].CounterValue + '</div><div class="counterLabel">' +
                        String(aryCounts[i].CounterLabel).replace(/&/g, "&amp;").replace(/</g, "&lt;") + "</div></div>";
                }
                if (oData.SystemMessage) html += oData.SystemMessage;
                div.innerHTML = html;
            };
            xhr.send();
        }

        function init() {
            loadCounters();
            var intMinutes = parseInt(document.Form1.lstPageRefresh.value, 10);
            if (intMinutes > 0) setTimeout(cmdRefresh, intMinutes * 60000);
        }

    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnPageMode" runat="server" value="1" />
        <input type="hidden" id="hdnRecordTypeID" runat="server" value="1" />
        <input type="hidden" id="hdnChartType" runat="server" value="1" />
        <div class="dashHeader">
            <span class="headingText"><%# PageHeading %></span>
            <a href="javascript:cmdPageMode(1);">My Summary</a> |
            <a href="javascript:cmdPageMode(3);">My Queues</a> |
            <a href="javascript:cmdPageMode(2);">Global Summary</a>
            Refresh
            <select id="lstPageRefresh" runat="server" onchange="init();">
                <option value="0">Never</option>
                <option value="1">1 minute</option>
                <option value="5">5 minutes</option>
                <option value="15">15 minutes</option>
            </select>
        </div>
        <div id="divCounters" class="dashCounters"></div>
        <div id="divMySummary" runat="server">
            <dash:Records ID="myCalls" runat="server" PageMode="1" />
            <dash:Tasks ID="myTasks" runat="server" PageMode="1" />
        </div>
        <div id="divMyQueueSummary" runat="server">
            <dash:Records ID="DashboardRecords1" runat="server" PageMode="3" />
            <dash:Tasks ID="Dashboardtasks1" runat="server" PageMode="3" />
        </div>
        <div id="divGlobalSummary" runat="server">
            <dash:GlobalSummary ID="globaldashcount" runat="server" />
            <select id="lstQueues" runat="server" onchange="cmdRefresh();"></select>
            <dash:CallLoad ID="globalcallload" runat="server" />
            <dash:ProblemLoad ID="globalproblemload" runat="server" />
            <dash:ChangeRequestLoad ID="globalchangerequestload" runat="server" />
            <dash:CurrentLoad ID="globaldashchart" runat="server" />
            <dash:RecordStatistics ID="globaldashchartstats" runat="server" />
        </div>
    </form>
</body>
</html>
