<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="manage_queue.aspx.vb" Inherits="BelroLor.manage_queue" EnableEventValidation="false" ValidateRequest="false" %>
<%-- A queue (?queueid=N[&clone=1]; none = new queue): names and addresses, alert levels, working hours,
     default assignment (lstSkillGroup/lstUser refilled from HDAssignment.asmx), mail texts, update
     templates, watcher notifications per system action and the queue's own SMTP server. OK posts the
     form (administrators only); the page then closes, or comes back with errorcode 1 when the licence
     allows no more queues. --%>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Queue</title>
    <script type="text/javascript" src="scripts/belrolor_calls.js"></script>
    <script type="text/javascript">

        function cmdOK() { document.Form1.submit(); }

        function cmdSkillGroupChange() {
            var f = document.Form1;
            fillSelect(f.lstUser, "HDAssignment.asmx/Assignment", { intAssignmentLevel: 3, intParent1ID: f.txtQueueID.value, intParent2ID: f.lstSkillGroup.value }, "assignmentdata");
        }

        function cmdPWDChange() { document.Form1.hdnSMTPPWDChange.value = "1"; }

        function init() {
            if (document.Form1.errorcode.value == "1")
                document.getElementById("divMessage").innerHTML = "The licence allows no more queues: the queue was not added.";
        }

    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server">
        <input type="hidden" id="txtQueueID" runat="server" />
        <input type="hidden" id="errorcode" runat="server" />
        <input type="hidden" id="hdnSMTPPWDChange" runat="server" />
        <div class="panel">
        <p class="headingText"><%= Me.Title %></p>
        <p id="divMessage" class="errortext"></p>
        <table class="table">
            <tr><td><label for="txtQueueName">Queue name</label></td><td><asp:TextBox ID="txtQueueName" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtQueueDesc">Queue desc</label></td><td><asp:TextBox ID="txtQueueDesc" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtPrimaryDisplayName">Primary display name</label></td><td><asp:TextBox ID="txtPrimaryDisplayName" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtPrimaryAdd">Primary add</label></td><td><asp:TextBox ID="txtPrimaryAdd" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtSecondaryDisplayName">Secondary display name</label></td><td><asp:TextBox ID="txtSecondaryDisplayName" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtSecondaryAdd">Secondary add</label></td><td><asp:TextBox ID="txtSecondaryAdd" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtTertiaryDisplayName">Tertiary display name</label></td><td><asp:TextBox ID="txtTertiaryDisplayName" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtTertiaryAdd">Tertiary add</label></td><td><asp:TextBox ID="txtTertiaryAdd" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtQueueSignature">Queue signature</label></td><td><asp:TextBox ID="txtQueueSignature" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="lstQueuePriority">Queue priority</label></td><td><asp:DropDownList ID="lstQueuePriority" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="lstSkillGroup">Skill group</label></td><td><select id="lstSkillGroup" runat="server" class="form-control" onchange="cmdSkillGroupChange();"></select></td></tr>
            <tr><td><label for="lstUser">User</label></td><td><select id="lstUser" runat="server" class="form-control"></select></td></tr>
            <tr><td><label for="lstTimeShift">Time shift</label></td><td><asp:DropDownList ID="lstTimeShift" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="lstTimezone">Timezone</label></td><td><asp:DropDownList ID="lstTimezone" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="cboxClientAccess">Client access</label></td><td><asp:CheckBox ID="cboxClientAccess" runat="server" /></td></tr>
            <tr><td><label for="cboxQueueStatus">Queue status</label></td><td><asp:CheckBox ID="cboxQueueStatus" runat="server" /></td></tr>
            <tr><td><label for="txtOpenSubject">Open subject</label></td><td><asp:TextBox ID="txtOpenSubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtOpenMessage">Open message</label></td><td><asp:TextBox ID="txtOpenMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="cboxOpenConfirmationOnAutoLog">Open confirmation on auto log</label></td><td><asp:CheckBox ID="cboxOpenConfirmationOnAutoLog" runat="server" /></td></tr>
            <tr><td><label for="txtClosedSubject">Closed subject</label></td><td><asp:TextBox ID="txtClosedSubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtClosedMessage">Closed message</label></td><td><asp:TextBox ID="txtClosedMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtQWSubject">Qw subject</label></td><td><asp:TextBox ID="txtQWSubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtQWMessage">Qw message</label></td><td><asp:TextBox ID="txtQWMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtGWSubject">Gw subject</label></td><td><asp:TextBox ID="txtGWSubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtGWMessage">Gw message</label></td><td><asp:TextBox ID="txtGWMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtCWSubject">Cw subject</label></td><td><asp:TextBox ID="txtCWSubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtCWMessage">Cw message</label></td><td><asp:TextBox ID="txtCWMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtCAASubject">Caa subject</label></td><td><asp:TextBox ID="txtCAASubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtCAAMessage">Caa message</label></td><td><asp:TextBox ID="txtCAAMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtDDASubject">Dda subject</label></td><td><asp:TextBox ID="txtDDASubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtDDAMessage">Dda message</label></td><td><asp:TextBox ID="txtDDAMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="lstDDAlert">Dd alert</label></td><td><asp:DropDownList ID="lstDDAlert" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtESDASubject">Esda subject</label></td><td><asp:TextBox ID="txtESDASubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtESDAMessage">Esda message</label></td><td><asp:TextBox ID="txtESDAMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="lstESDAlert">Esd alert</label></td><td><asp:DropDownList ID="lstESDAlert" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtDDNSubject">Ddn subject</label></td><td><asp:TextBox ID="txtDDNSubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtDDNMessage">Ddn message</label></td><td><asp:TextBox ID="txtDDNMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtESubject">E subject</label></td><td><asp:TextBox ID="txtESubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtEMessage">E message</label></td><td><asp:TextBox ID="txtEMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="lstAlert1">Alert1</label></td><td><asp:DropDownList ID="lstAlert1" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="lblUnit1">Unit1</label></td><td><asp:Label ID="lblUnit1" runat="server" /></td></tr>
            <tr><td><label for="txtAlert1Colour">Alert1 colour</label></td><td><asp:TextBox ID="txtAlert1Colour" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="lstAlert2">Alert2</label></td><td><asp:DropDownList ID="lstAlert2" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="lblUnit2">Unit2</label></td><td><asp:Label ID="lblUnit2" runat="server" /></td></tr>
            <tr><td><label for="txtAlert2Colour">Alert2 colour</label></td><td><asp:TextBox ID="txtAlert2Colour" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="lstAlert3">Alert3</label></td><td><asp:DropDownList ID="lstAlert3" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="lblUnit3">Unit3</label></td><td><asp:Label ID="lblUnit3" runat="server" /></td></tr>
            <tr><td><label for="txtAlert3Colour">Alert3 colour</label></td><td><asp:TextBox ID="txtAlert3Colour" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="lstAlert4">Alert4</label></td><td><asp:DropDownList ID="lstAlert4" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="lblUnit4">Unit4</label></td><td><asp:Label ID="lblUnit4" runat="server" /></td></tr>
            <tr><td><label for="txtAlert4Colour">Alert4 colour</label></td><td><asp:TextBox ID="txtAlert4Colour" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="lstAlert5">Alert5</label></td><td><asp:DropDownList ID="lstAlert5" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="lblUnit5">Unit5</label></td><td><asp:Label ID="lblUnit5" runat="server" /></td></tr>
            <tr><td><label for="txtAlert5Colour">Alert5 colour</label></td><td><asp:TextBox ID="txtAlert5Colour" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="lstAlert6">Alert6</label></td><td><asp:DropDownList ID="lstAlert6" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="lblUnit6">Unit6</label></td><td><asp:Label ID="lblUnit6" runat="server" /></td></tr>
            <tr><td><label for="txtAlert6Colour">Alert6 colour</label></td><td><asp:TextBox ID="txtAlert6Colour" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="lstAlert7">Alert7</label></td><td><asp:DropDownList ID="lstAlert7" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="lblUnit7">Unit7</label></td><td><asp:Label ID="lblUnit7" runat="server" /></td></tr>
            <tr><td><label for="txtAlert7Colour">Alert7 colour</label></td><td><asp:TextBox ID="txtAlert7Colour" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="lstAlert8">Alert8</label></td><td><asp:DropDownList ID="lstAlert8" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="lblUnit8">Unit8</label></td><td><asp:Label ID="lblUnit8" runat="server" /></td></tr>
            <tr><td><label for="txtAlert8Colour">Alert8 colour</label></td><td><asp:TextBox ID="txtAlert8Colour" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="lstAlert9">Alert9</label></td><td><asp:DropDownList ID="lstAlert9" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="lblUnit9">Unit9</label></td><td><asp:Label ID="lblUnit9" runat="server" /></td></tr>
            <tr><td><label for="txtAlert9Colour">Alert9 colour</label></td><td><asp:TextBox ID="txtAlert9Colour" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="lstAlert10">Alert10</label></td><td><asp:DropDownList ID="lstAlert10" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="lblUnit10">Unit10</label></td><td><asp:Label ID="lblUnit10" runat="server" /></td></tr>
            <tr><td><label for="txtAlert10Colour">Alert10 colour</label></td><td><asp:TextBox ID="txtAlert10Colour" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="lstStartHour">Start hour</label></td><td><asp:DropDownList ID="lstStartHour" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="lstStartMin">Start min</label></td><td><asp:DropDownList ID="lstStartMin" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="lstEndHour">End hour</label></td><td><asp:DropDownList ID="lstEndHour" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="lstEndMin">End min</label></td><td><asp:DropDownList ID="lstEndMin" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="cboxOnlyWeekdays">Only weekdays</label></td><td><asp:CheckBox ID="cboxOnlyWeekdays" runat="server" /></td></tr>
            <tr><td><label for="txtDisplayLabel1">Display label1</label></td><td><input type="text" id="txtDisplayLabel1" runat="server" class="form-control" /></td></tr>
            <tr><td><label for="txtNumMins1">Num mins1</label></td><td><input type="text" id="txtNumMins1" runat="server" class="form-control" /></td></tr>
            <tr><td><label for="cboxAbsolute1">Absolute1</label></td><td><input type="checkbox" id="cboxAbsolute1" runat="server" /></td></tr>
            <tr><td><label for="txtDisplayLabel2">Display label2</label></td><td><input type="text" id="txtDisplayLabel2" runat="server" class="form-control" /></td></tr>
            <tr><td><label for="txtNumMins2">Num mins2</label></td><td><input type="text" id="txtNumMins2" runat="server" class="form-control" /></td></tr>
            <tr><td><label for="cboxAbsolute2">Absolute2</label></td><td><input type="checkbox" id="cboxAbsolute2" runat="server" /></td></tr>
            <tr><td><label for="txtDisplayLabel3">Display label3</label></td><td><input type="text" id="txtDisplayLabel3" runat="server" class="form-control" /></td></tr>
            <tr><td><label for="txtNumMins3">Num mins3</label></td><td><input type="text" id="txtNumMins3" runat="server" class="form-control" /></td></tr>
            <tr><td><label for="cboxAbsolute3">Absolute3</label></td><td><input type="checkbox" id="cboxAbsolute3" runat="server" /></td></tr>
            <tr><td><label for="txtDisplayLabel4">Display label4</label></td><td><input type="text" id="txtDisplayLabel4" runat="server" class="form-control" /></td></tr>
            <tr><td><label for="txtNumMins4">Num mins4</label></td><td><input type="text" id="txtNumMins4" runat="server" class="form-control" /></td></tr>
            <tr><td><label for="cboxAbsolute4">Absolute4</label></td><td><input type="checkbox" id="cboxAbsolute4" runat="server" /></td></tr>
            <tr><td><label for="txtDisplayLabel5">Display label5</label></td><td><input type="text" id="txtDisplayLabel5" runat="server" class="form-control" /></td></tr>
            <tr><td><label for="txtNumMins5">Num mins5</label></td><td><input type="text" id="txtNumMins5" runat="server" class="form-control" /></td></tr>
            <tr><td><label for="cboxAbsolute5">Absolute5</label></td><td><input type="checkbox" id="cboxAbsolute5" runat="server" /></td></tr>
            <tr><td><label for="txtDisplayLabel6">Display label6</label></td><td><input type="text" id="txtDisplayLabel6" runat="server" class="form-control" /></td></tr>
            <tr><td><label for="txtNumMins6">Num mins6</label></td><td><input type="text" id="txtNumMins6" runat="server" class="form-control" /></td></tr>
            <tr><td><label for="cboxAbsolute6">Absolute6</label></td><td><input type="checkbox" id="cboxAbsolute6" runat="server" /></td></tr>
            <tr><td><label for="txtDisplayLabel7">Display label7</label></td><td><input type="text" id="txtDisplayLabel7" runat="server" class="form-control" /></td></tr>
            <tr><td><label for="txtNumMins7">Num mins7</label></td><td><input type="text" id="txtNumMins7" runat="server" class="form-control" /></td></tr>
            <tr><td><label for="cboxAbsolute7">Absolute7</label></td><td><input type="checkbox" id="cboxAbsolute7" runat="server" /></td></tr>
            <tr><td><label for="txtDisplayLabel8">Display label8</label></td><td><input type="text" id="txtDisplayLabel8" runat="server" class="form-control" /></td></tr>
            <tr><td><label for="txtNumMins8">Num mins8</label></td><td><input type="text" id="txtNumMins8" runat="server" class="form-control" /></td></tr>
            <tr><td><label for="cboxAbsolute8">Absolute8</label></td><td><input type="checkbox" id="cboxAbsolute8" runat="server" /></td></tr>
            <tr><td><label for="txtDisplayLabel9">Display label9</label></td><td><input type="text" id="txtDisplayLabel9" runat="server" class="form-control" /></td></tr>
            <tr><td><label for="txtNumMins9">Num mins9</label></td><td><input type="text" id="txtNumMins9" runat="server" class="form-control" /></td></tr>
            <tr><td><label for="cboxAbsolute9">Absolute9</label></td><td><input type="checkbox" id="cboxAbsolute9" runat="server" /></td></tr>
            <tr><td><label for="txtDisplayLabel10">Display label10</label></td><td><input type="text" id="txtDisplayLabel10" runat="server" class="form-control" /></td></tr>
            <tr><td><label for="txtNumMins10">Num mins10</label></td><td><input type="text" id="txtNumMins10" runat="server" class="form-control" /></td></tr>
            <tr><td><label for="cboxAbsolute10">Absolute10</label></td><td><input type="checkbox" id="cboxAbsolute10" runat="server" /></td></tr>
            <tr><td><label for="txtEAlertTime1">E alert time1</label></td><td><input type="text" id="txtEAlertTime1" runat="server" class="form-control" /></td></tr>
            <tr><td><label for="txtERecipients1">E recipients1</label></td><td><asp:TextBox ID="txtERecipients1" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtEAlertTime2">E alert time2</label></td><td><input type="text" id="txtEAlertTime2" runat="server" class="form-control" /></td></tr>
            <tr><td><label for="txtERecipients2">E recipients2</label></td><td><asp:TextBox ID="txtERecipients2" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtEAlertTime3">E alert time3</label></td><td><input type="text" id="txtEAlertTime3" runat="server" class="form-control" /></td></tr>
            <tr><td><label for="txtERecipients3">E recipients3</label></td><td><asp:TextBox ID="txtERecipients3" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtEAlertTime4">E alert time4</label></td><td><input type="text" id="txtEAlertTime4" runat="server" class="form-control" /></td></tr>
            <tr><td><label for="txtERecipients4">E recipients4</label></td><td><asp:TextBox ID="txtERecipients4" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtEAlertTime5">E alert time5</label></td><td><input type="text" id="txtEAlertTime5" runat="server" class="form-control" /></td></tr>
            <tr><td><label for="txtERecipients5">E recipients5</label></td><td><asp:TextBox ID="txtERecipients5" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtEAlertTime6">E alert time6</label></td><td><input type="text" id="txtEAlertTime6" runat="server" class="form-control" /></td></tr>
            <tr><td><label for="txtERecipients6">E recipients6</label></td><td><asp:TextBox ID="txtERecipients6" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtEAlertTime7">E alert time7</label></td><td><input type="text" id="txtEAlertTime7" runat="server" class="form-control" /></td></tr>
            <tr><td><label for="txtERecipients7">E recipients7</label></td><td><asp:TextBox ID="txtERecipients7" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtEAlertTime8">E alert time8</label></td><td><input type="text" id="txtEAlertTime8" runat="server" class="form-control" /></td></tr>
            <tr><td><label for="txtERecipients8">E recipients8</label></td><td><asp:TextBox ID="txtERecipients8" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtEAlertTime9">E alert time9</label></td><td><input type="text" id="txtEAlertTime9" runat="server" class="form-control" /></td></tr>
            <tr><td><label for="txtERecipients9">E recipients9</label></td><td><asp:TextBox ID="txtERecipients9" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtEAlertTime10">E alert time10</label></td><td><input type="text" id="txtEAlertTime10" runat="server" class="form-control" /></td></tr>
            <tr><td><label for="txtERecipients10">E recipients10</label></td><td><asp:TextBox ID="txtERecipients10" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtANSubject">An subject</label></td><td><asp:TextBox ID="txtANSubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtANMessage">An message</label></td><td><asp:TextBox ID="txtANMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtWNSubject">Wn subject</label></td><td><asp:TextBox ID="txtWNSubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtWNMessage">Wn message</label></td><td><asp:TextBox ID="txtWNMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtAENSubject">Aen subject</label></td><td><asp:TextBox ID="txtAENSubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtAENMessage">Aen message</label></td><td><asp:TextBox ID="txtAENMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtAWPNSubject">Awpn subject</label></td><td><asp:TextBox ID="txtAWPNSubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtAWPNMessage">Awpn message</label></td><td><asp:TextBox ID="txtAWPNMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtAWRPNSubject">Awrpn subject</label></td><td><asp:TextBox ID="txtAWRPNSubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtAWRPNMessage">Awrpn message</label></td><td><asp:TextBox ID="txtAWRPNMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtProblemOpenSubject">Problem open subject</label></td><td><asp:TextBox ID="txtProblemOpenSubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtProblemOpenMessage">Problem open message</label></td><td><asp:TextBox ID="txtProblemOpenMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtProblemClosedSubject">Problem closed subject</label></td><td><asp:TextBox ID="txtProblemClosedSubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtProblemClosedMessage">Problem closed message</label></td><td><asp:TextBox ID="txtProblemClosedMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtProblemQWSubject">Problem qw subject</label></td><td><asp:TextBox ID="txtProblemQWSubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtProblemQWMessage">Problem qw message</label></td><td><asp:TextBox ID="txtProblemQWMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtProblemGWSubject">Problem gw subject</label></td><td><asp:TextBox ID="txtProblemGWSubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtProblemGWMessage">Problem gw message</label></td><td><asp:TextBox ID="txtProblemGWMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtProblemPWSubject">Problem pw subject</label></td><td><asp:TextBox ID="txtProblemPWSubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtProblemPWMessage">Problem pw message</label></td><td><asp:TextBox ID="txtProblemPWMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtProblemAASubject">Problem aa subject</label></td><td><asp:TextBox ID="txtProblemAASubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtProblemAAMessage">Problem aa message</label></td><td><asp:TextBox ID="txtProblemAAMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtProblemDDASubject">Problem dda subject</label></td><td><asp:TextBox ID="txtProblemDDASubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtProblemDDAMessage">Problem dda message</label></td><td><asp:TextBox ID="txtProblemDDAMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="lstProblemDDAlert">Problem dd alert</label></td><td><asp:DropDownList ID="lstProblemDDAlert" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtProblemESDASubject">Problem esda subject</label></td><td><asp:TextBox ID="txtProblemESDASubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtProblemESDAMessage">Problem esda message</label></td><td><asp:TextBox ID="txtProblemESDAMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="lstProblemESDAlert">Problem esd alert</label></td><td><asp:DropDownList ID="lstProblemESDAlert" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtProblemDDNSubject">Problem ddn subject</label></td><td><asp:TextBox ID="txtProblemDDNSubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtProblemDDNMessage">Problem ddn message</label></td><td><asp:TextBox ID="txtProblemDDNMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtProblemESubject">Problem e subject</label></td><td><asp:TextBox ID="txtProblemESubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtProblemEMessage">Problem e message</label></td><td><asp:TextBox ID="txtProblemEMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtRFCOpenSubject">Rfc open subject</label></td><td><asp:TextBox ID="txtRFCOpenSubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtRFCOpenMessage">Rfc open message</label></td><td><asp:TextBox ID="txtRFCOpenMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtRFCClosedSubject">Rfc closed subject</label></td><td><asp:TextBox ID="txtRFCClosedSubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtRFCClosedMessage">Rfc closed message</label></td><td><asp:TextBox ID="txtRFCClosedMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtRFCQWSubject">Rfcqw subject</label></td><td><asp:TextBox ID="txtRFCQWSubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtRFCQWMessage">Rfcqw message</label></td><td><asp:TextBox ID="txtRFCQWMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtRFCGWSubject">Rfcgw subject</label></td><td><asp:TextBox ID="txtRFCGWSubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtRFCGWMessage">Rfcgw message</label></td><td><asp:TextBox ID="txtRFCGWMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtRFCRFCWSubject">Rfcrfcw subject</label></td><td><asp:TextBox ID="txtRFCRFCWSubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtRFCRFCWMessage">Rfcrfcw message</label></td><td><asp:TextBox ID="txtRFCRFCWMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtRFCAASubject">Rfcaa subject</label></td><td><asp:TextBox ID="txtRFCAASubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtRFCAAMessage">Rfcaa message</label></td><td><asp:TextBox ID="txtRFCAAMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtRFCDDASubject">Rfcdda subject</label></td><td><asp:TextBox ID="txtRFCDDASubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtRFCDDAMessage">Rfcdda message</label></td><td><asp:TextBox ID="txtRFCDDAMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="lstRFCDDAlert">Rfcdd alert</label></td><td><asp:DropDownList ID="lstRFCDDAlert" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtRFCESDASubject">Rfcesda subject</label></td><td><asp:TextBox ID="txtRFCESDASubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtRFCESDAMessage">Rfcesda message</label></td><td><asp:TextBox ID="txtRFCESDAMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="lstRFCESDAlert">Rfcesd alert</label></td><td><asp:DropDownList ID="lstRFCESDAlert" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtRFCDDNSubject">Rfcddn subject</label></td><td><asp:TextBox ID="txtRFCDDNSubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtRFCDDNMessage">Rfcddn message</label></td><td><asp:TextBox ID="txtRFCDDNMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtRFCESubject">Rfce subject</label></td><td><asp:TextBox ID="txtRFCESubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtRFCEMessage">Rfce message</label></td><td><asp:TextBox ID="txtRFCEMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="txtRFCApproverSubject">Rfc approver subject</label></td><td><asp:TextBox ID="txtRFCApproverSubject" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="txtRFCApproverMessage">Rfc approver message</label></td><td><asp:TextBox ID="txtRFCApproverMessage" runat="server" CssClass="form-control" TextMode="MultiLine" Rows="3" /></td></tr>
            <tr><td><label for="lstUpdateTemplate">Update template</label></td><td><asp:DropDownList ID="lstUpdateTemplate" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="lstReplyTemplate">Reply template</label></td><td><asp:DropDownList ID="lstReplyTemplate" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="lstForwardTemplate">Forward template</label></td><td><asp:DropDownList ID="lstForwardTemplate" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="lstCloseTemplate">Close template</label></td><td><asp:DropDownList ID="lstCloseTemplate" runat="server" CssClass="form-control" /></td></tr>
            <tr><td><label for="gvWatcherType">Watcher type</label></td><td><asp:GridView ID="gvWatcherType" runat="server" CssClass="table" AutoGenerateColumns="false">
                <Columns>
                    <asp:BoundField DataField="ActionName" HeaderText="Action" />
                    <asp:TemplateField HeaderText="Watchers"><ItemTemplate><input type="hidden" id="hdnActionID" runat="server" /><asp:CheckBox ID="chkWatcher" runat="server" /></ItemTemplate></asp:TemplateField>
                    <asp:TemplateField HeaderText="Primary"><ItemTemplate><asp:CheckBox ID="chkPrimaryWatcher" runat="server" /></ItemTemplate></asp:TemplateField>
                    <asp:TemplateField HeaderText="Secondary"><ItemTemplate><asp:CheckBox ID="chkSecondaryWatcher" runat="server" /></ItemTemplate></asp:TemplateField>
                    <asp:TemplateField HeaderText="Template"><ItemTemplate><asp:DropDownList ID="lstUpdateTemplate" runat="server" /></ItemTemplate></asp:TemplateField>
                </Columns>
            </asp:GridView></td></tr>
            <tr><td><label for="gvTaskWatcherType">Task watcher type</label></td><td><asp:GridView ID="gvTaskWatcherType" runat="server" CssClass="table" AutoGenerateColumns="false">
                <Columns>
                    <asp:BoundField DataField="ActionName" HeaderText="Task action" />
                    <asp:TemplateField HeaderText="Watchers"><ItemTemplate><input type="hidden" id="hdnTaskActionID" runat="server" /><asp:CheckBox ID="chkTaskWatcher" runat="server" /></ItemTemplate></asp:TemplateField>
                </Columns>
            </asp:GridView></td></tr>
            <tr><td><label for="chkSMTPStatus">Smtp status</label></td><td><input type="checkbox" id="chkSMTPStatus" runat="server" /></td></tr>
            <tr><td><label for="txtSMTPServers">Smtp servers</label></td><td><input type="text" id="txtSMTPServers" runat="server" class="form-control" /></td></tr>
            <tr><td><label for="txtSMTPPort">Smtp port</label></td><td><input type="text" id="txtSMTPPort" runat="server" class="form-control" /></td></tr>
            <tr><td><label for="lstMailOutProtocol">Mail out protocol</label></td><td><select id="lstMailOutProtocol" runat="server" class="form-control"><option value="1">SMTP</option><option value="3">Exchange Web Services</option></select></td></tr>
            <tr><td><label for="txtSMTPAccount">Smtp account</label></td><td><input type="text" id="txtSMTPAccount" runat="server" class="form-control" /></td></tr>
            <tr><td><label for="txtSMTPPassword">Smtp password</label></td><td><input type="password" id="txtSMTPPassword" runat="server" class="form-control" onchange="cmdPWDChange();" /></td></tr>
            <tr><td><label for="lstSMTPAuthentication">Smtp authentication</label></td><td><select id="lstSMTPAuthentication" runat="server" class="form-control"><option value="0">None</option><option value="1">Login</option><option value="2">CRAM-MD5</option><option value="4">Plain</option></select></td></tr>
            <tr><td><label for="lstSMTPSSLTLS">Smtpssltls</label></td><td><select id="lstSMTPSSLTLS" runat="server" class="form-control"><option value="0">None</option><option value="1">SSL</option><option value="2">TLS (any)</option><option value="3">SSL 3</option><option value="4">TLS 1.0</option><option value="5">TLS 1.1 / 1.2</option></select></td></tr>
            <tr><td><label for="chkSMTPStartTLS">Smtp start tls</label></td><td><input type="checkbox" id="chkSMTPStartTLS" runat="server" /></td></tr>
            <tr><td><label for="txtSMTPDateHeaderFormat">Smtp date header format</label></td><td><input type="text" id="txtSMTPDateHeaderFormat" runat="server" class="form-control" /></td></tr>
            <tr><td><label for="txtSMTPDateHeaderTimezone">Smtp date header timezone</label></td><td><input type="text" id="txtSMTPDateHeaderTimezone" runat="server" class="form-control" /></td></tr>
            <tr><td></td><td><input type="button" id="btnOK" runat="server" class="btn btn-primary" value="OK" onclick="cmdOK();" /></td></tr>
            <tr><td></td><td><input type="button" id="btnCancel" runat="server" class="btn" value="Cancel" onclick="window.close();" /></td></tr>
        </table>
        </div>
    </form>
</body>
</html>
