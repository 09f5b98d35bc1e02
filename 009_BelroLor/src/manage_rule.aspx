<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="manage_rule.aspx.vb" Inherits="BelroLor.manage_rule" %>
<%-- A mail routing rule (?ruleid=N; none: a new rule), opened from routingrulemain.aspx; module 2 (Routing).
     The mail-in service 011 routes a mail that meets the rule's conditions (To address, From address, words of
     the subject) to the call template, or else to the queue, assignee and classification chosen here.
     OK (administrators) posts the form; the page saves and closes (close.htm). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Mail Routing Rule</title>
    <script type="text/javascript">
        function cmdAddWord() {
            var t = document.getElementById("txtWord"), w = t.value.replace(/,/g, " ").replace(/^\s+|\s+$/g, "");
            if (w == "") return;
            var lst = document.Form1.lstWords;
            lst.options[lst.options.length] = new Option(w, w);
            t.value = "";
        }
        function cmdRemoveWord() {
            var lst = document.Form1.lstWords;
            if (lst.selectedIndex >= 0) lst.remove(lst.selectedIndex);
        }
        function cmdSave() {
            var f = document.Form1, a = [];
            if (f.txtName.value.replace(/\s/g, "") == "") { alert("Enter a name for the rule."); f.txtName.focus(); return; }
            for (var i = 0; i < f.lstWords.options.length; i++) a.push(f.lstWords.options[i].value);
            f.hdnRule3.value = a.join(",");
            f.submit();
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnRuleID" runat="server" />
        <input type="hidden" id="hdnRule3" runat="server" />
        <div class="panel">
            <table><tr><td id="tab1_2" runat="server" class="tabSelected">Mail Routing Rule</td></tr></table>
            <table class="table">
                <tr><td>Name</td><td><input type="text" id="txtName" runat="server" maxlength="100" class="form-control" /></td></tr>
                <tr><td></td><td><asp:CheckBox ID="cbApplyRule" runat="server" Text="Apply this rule" /></td></tr>
                <tr><th colspan="2">Conditions</th></tr>
                <tr><td><asp:CheckBox ID="cbRule1" runat="server" Text="To address contains" /></td><td><input type="text" id="txtRule1" runat="server" class="form-control" /></td></tr>
                <tr><td><asp:CheckBox ID="cbRule2" runat="server" Text="From address contains" /></td><td><input type="text" id="txtRule2" runat="server" class="form-control" /></td></tr>
                <tr><td><asp:CheckBox ID="cbRule3" runat="server" Text="Subject contains one of" /></td>
                    <td><select id="lstWords" runat="server" size="4" class="form-control"></select>
                        <input type="text" id="txtWord" class="form-control" />
                        <input type="button" class="btn" value="Add word" onclick="cmdAddWord();" />
                        <input type="button" class="btn" value="Remove word" onclick="cmdRemoveWord();" /></td></tr>
                <tr><th colspan="2">Route to</th></tr>
                <tr><td>Call template</td><td><select id="lstCallTemplates" runat="server" class="form-control"></select> (or the choices below)</td></tr>
                <tr><td><%# oGlobalSettings.SysLabels("SysLabel8") %></td><td><asp:DropDownList ID="lstQueue" runat="server" CssClass="form-control" /></td></tr>
                <tr><td>Skill group</td><td><asp:DropDownList ID="lstGroup" runat="server" CssClass="form-control" /></td></tr>
                <tr><td>User</td><td><asp:DropDownList ID="lstUser" runat="server" CssClass="form-control" /></td></tr>
                <tr><td>Category 1</td><td><asp:DropDownList ID="lstKey1" runat="server" CssClass="form-control" /></td></tr>
                <tr><td>Category 2</td><td><asp:DropDownList ID="lstKey2" runat="server" CssClass="form-control" /></td></tr>
                <tr><td>Category 3</td><td><asp:DropDownList ID="lstKey3" runat="server" CssClass="form-control" /></td></tr>
                <tr><td>Type</td><td><asp:DropDownList ID="lstCallType" runat="server" CssClass="form-control" /></td></tr>
                <tr><td>Priority</td><td><asp:DropDownList ID="lstPriority" runat="server" CssClass="form-control" /></td></tr>
                <tr><td>Urgency</td><td><asp:DropDownList ID="lstUrgency" runat="server" CssClass="form-control" /></td></tr>
                <tr><td>Impact</td><td><asp:DropDownList ID="lstImpact" runat="server" CssClass="form-control" /></td></tr>
                <tr><td>Risk</td><td><asp:DropDownList ID="lstRisk" runat="server" CssClass="form-control" /></td></tr>
                <tr><td>Product type</td><td><asp:DropDownList ID="lstProductType" runat="server" CssClass="form-control" /></td></tr>
                <tr><td>Product</td><td><asp:DropDownList ID="lstProduct" runat="server" CssClass="form-control" /></td></tr>
                <tr><td>Service area</td><td><asp:DropDownList ID="lstServiceArea" runat="server" CssClass="form-control" /></td></tr>
                <tr><td>Symptom code</td><td><asp:DropDownList ID="lstSymptomCode" runat="server" CssClass="form-control" /></td></tr>
                <tr><td>Cause code</td><td><asp:DropDownList ID="lstCauseCode" runat="server" CssClass="form-control" /></td></tr>
                <tr><td></td><td><asp:CheckBox ID="cbOpenConfirmation" runat="server" Text="Send the opening confirmation" /></td></tr>
            </table>
            <input type="button" id="btnOK" runat="server" class="btn btn-primary" value="OK" onclick="cmdSave();" />
            <input type="button" class="btn" value="Cancel" onclick="window.close();" />
        </div>
    </form>
</body>
</html>
