<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="manage-survey.aspx.vb" Inherits="BelroLor.manage_survey" ValidateRequest="false" %>
<%-- Design a survey (?FormID, none for a new one) as formedit.aspx designs a form, with its header and footer templates
     and notes: Save (hdnCancelQ empty) saves the survey; the question editor adds or updates a question (hdnCancelQ=1)
     through survey_service.AddQuestionToForm, Delete removes one (hdnCancelQ=2), the order lists reorder them
     (survey_service.asmx/ChangeQuestionOrder), a double-click loads one (survey_service.asmx/GetQuestionDetails);
     Responses opens its answers (survey_responses.aspx). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Survey</title>
    <script type="text/javascript">
        var objRow = null;
        function f() { return document.Form1; }
        function CmdRecordClick(o) { if (objRow) objRow.style.backgroundColor = ""; objRow = o; o.style.backgroundColor = "#ddeeff"; }
        function cmdShowType() {
            var t = f().selResponseType.value;
            for (var i = 2; i <= 8; i++) { var d = document.getElementById("divType" + i); if (d) d.style.display = (t == i) ? "" : "none"; }
        }
        function cmdSaveQuestion() {
            if (f().txtQuestion.value.replace(/\s/g, "") == "") { alert("Enter the question."); return; }
            f().hdnCancelQ.value = "1"; f().submit();
        }
        function cmdCancelQuestion() {
            var a = ["hdnQuestionID", "txtQuestion", "txtErrorMessage", "txtMaxChars2", "txtDefault2", "txtStyle2", "txtStyle3", "txtChoices4", "txtStyle4",
                     "txtMin5", "txtMax5", "txtDefault5", "txtStyle5", "txtMin6", "txtMax6", "txtDefault6", "txtStyle6", "txtDefault7", "txtStyle7", "txtMin7", "txtMax7"];
            for (var i = 0; i < a.length; i++) if (f()[a[i]]) f()[a[i]].value = "";
            f().chkRequired.checked = false;
        }
        function cmdDeleteRecord(intQuestionID) {
            if (!confirm("Delete this question?")) return;
            f().hdnQuestionID.value = intQuestionID; f().hdnCancelQ.value = "2"; f().submit();
        }
        function post(strMethod, strBody) {
            var req = new XMLHttpRequest();
            req.open("POST", "survey_service.asmx/" + strMethod, false);
            req.setRequestHeader("Content-Type", "application/x-www-form-urlencoded");
            req.send(strBody);
            return req.responseXML;
        }
        // A question's new place: the list of question numbers in their new order.
        function cmdChangeOrder(lst) {
            var rows = document.getElementById("dgQuestions").rows, ids = [], intFrom = -1;
            for (var i = 0; i < rows.length; i++) { var m = /CmdEditRecord\((\d+)\)/.exec(rows[i].getAttribute("ondblclick") || ""); if (m) { ids.push(m[1]); if (rows[i].contains(lst)) intFrom = ids.length - 1; } }
            var id = ids.splice(intFrom, 1)[0]; ids.splice(parseInt(lst.value, 10) - 1, 0, id);
            post("ChangeQuestionOrder", "FormID=" + f().hdnFormID.value + "&SeqOrder=" + ids.join(","));
            location.href = "manage-survey.aspx?FormID=" + f().hdnFormID.value;
        }
        function CmdEditRecord(intQuestionID) {
            var x = post("GetQuestionDetails", "FormID=" + f().hdnFormID.value + "&QuestionID=" + intQuestionID);
            var v = function (n) { var e = x.getElementsByTagName(n)[0]; return e ? e.textContent : ""; };
            var t = v("ResponseTypeID");
            f().hdnQuestionID.value = intQuestionID;
            f().txtQuestion.value = v("Question");
            f().selResponseType.value = t;
            f().chkRequired.checked = v("RequiredResponse") == "true";
            f().txtErrorMessage.value = v("ErrorMessage");
            if (f()["txtStyle" + t]) f()["txtStyle" + t].value = v("ResponseStyle");
            if (f()["txtDefault" + t]) f()["txtDefault" + t].value = v("DefaultValue");
            if (f()["txtMin" + t]) f()["txtMin" + t].value = v("MinValue");
            if (f()["txtMax" + t]) f()["txtMax" + t].value = v("MaxValue");
            if (t == 2) f().txtMaxChars2.value = v("MaxCharacters");
            if (t == 4) { f().txtChoices4.value = v("Choices"); f().radCheck.checked = v("ChoiceFormat") == "CHECKBOX"; f().radRadio.checked = v("ChoiceFormat") == "RADIO"; f().radSelect.checked = v("ChoiceFormat") == "SELECT"; }
            cmdShowType();
        }
        // A question's Delete button posts through cmdDeleteRecord alone.
        document.addEventListener("click", function (e) { if (e.target.id && e.target.id.indexOf("btnDelete") >= 0) e.preventDefault(); });
        function cmdView() { if (f().hdnFormID.value != "0") window.open("survey_responses.aspx?formid=" + f().hdnFormID.value, "_blank"); }
        function cmdCancel() { if (window.opener && window.opener.cmdRefresh) window.opener.cmdRefresh(); window.close(); }
    </script>
</head>
<body onload="cmdShowType();">
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnTabID" runat="server" />
        <input type="hidden" id="hdnFormID" runat="server" value="0" />
        <input type="hidden" id="hdnQuestionID" runat="server" />
        <input type="hidden" id="hdnCancelQ" runat="server" />
        <div id="divErrors" runat="server" class="error"><asp:Label ID="lblErrorMessage" runat="server" /></div>
        <table class="form">
            <tr><td>Name</td><td><input type="text" id="txtName" runat="server" maxlength="255" /></td></tr>
            <tr><td>Description</td><td><textarea id="txtDescription" runat="server" rows="3" cols="50"></textarea></td></tr>
            <tr><td>Created</td><td><input type="text" id="txtCreated" runat="server" readonly="readonly" /> Updated <input type="text" id="txtUpdated" runat="server" readonly="readonly" /></td></tr>
            <tr><td>Publish</td><td><input type="checkbox" id="chkPublish" runat="server" />
                <label><input type="checkbox" id="chkSecure" runat="server" /> Secure</label>
                <label><input type="checkbox" id="chkDisplayUser" runat="server" /> Show the user</label>
                <label><input type="checkbox" id="chkAllowMultiple" runat="server" /> Multiple responses</label></td></tr>
            <tr><td>Notes</td><td><textarea id="txtNotes" runat="server" rows="2" cols="50"></textarea></td></tr>
            <tr><td>Header</td><td><textarea id="txtHeaderTemplate" runat="server" rows="3" cols="50"></textarea></td></tr>
            <tr><td>Footer</td><td><textarea id="txtFooterTemplate" runat="server" rows="3" cols="50"></textarea></td></tr>
        </table>
        <input type="submit" id="btnSave" runat="server" class="btn" value="Save" />
        <input type="button" id="btnCancel" runat="server" class="btn" value="Cancel" onclick="cmdCancel();" />
        <input type="button" id="btnView" runat="server" class="btn" value="Responses" onclick="cmdView();" />
        <fieldset>
            <legend>Question</legend>
            <p><input type="text" id="txtQuestion" runat="server" size="60" />
                <select id="selResponseType" runat="server" onchange="cmdShowType();"></select>
                <label><input type="checkbox" id="chkRequired" runat="server" /> Required</label></p>
            <p>Error message <textarea id="txtErrorMessage" runat="server" rows="2" cols="40"></textarea></p>
            <div id="divType2">Max characters <input type="text" id="txtMaxChars2" runat="server" size="5" /> Default <input type="text" id="txtDefault2" runat="server" /> Style <input type="text" id="txtStyle2" runat="server" /></div>
            <div id="divType3"><label><input type="checkbox" id="chkHTML3" runat="server" /> HTML</label> Style <input type="text" id="txtStyle3" runat="server" /></div>
            <div id="divType4">
                <label><input type="radio" id="radCheck" name="radChoice" runat="server" /> Check boxes</label>
                <label><input type="radio" id="radSelect" name="radChoice" runat="server" /> List</label>
                <label><input type="radio" id="radRadio" name="radChoice" runat="server" /> Radio buttons</label><br />
                Choices (one a line) <textarea id="txtChoices4" runat="server" rows="4" cols="40"></textarea>
                <label><input type="checkbox" id="chkOptional4" runat="server" /> Other (text)</label> <input type="text" id="txtOtherText4" runat="server" />
                <label><input type="checkbox" id="chkHorizontal" runat="server" /> Across</label> Style <input type="text" id="txtStyle4" runat="server" /></div>
            <div id="divType5">Min <input type="text" id="txtMin5" runat="server" size="6" /> Max <input type="text" id="txtMax5" runat="server" size="6" />
                Decimals <select id="selDecimals5" runat="server"><option>0</option><option>1</option><option>2</option><option>3</option><option>4</option></select>
                Default <input type="text" id="txtDefault5" runat="server" size="6" /> <label><input type="checkbox" id="chkPercent5" runat="server" /> Percent</label> Style <input type="text" id="txtStyle5" runat="server" /></div>
            <div id="divType6">Min <input type="text" id="txtMin6" runat="server" size="6" /> Max <input type="text" id="txtMax6" runat="server" size="6" />
                Decimals <select id="selDecimals6" runat="server"><option>0</option><option>1</option><option>2</option></select>
                Default <input type="text" id="txtDefault6" runat="server" size="6" /> Format <select id="selCurrencyFormat6" runat="server"></select> Style <input type="text" id="txtStyle6" runat="server" /></div>
            <div id="divType7"><label><input type="checkbox" id="chkDateOnly7" runat="server" /> Date only</label> Default <input type="text" id="txtDefault7" runat="server" />
                <label><input type="checkbox" id="chkCurrent7" runat="server" /> Now</label> Min <input type="text" id="txtMin7" runat="server" size="10" /> Max <input type="text" id="txtMax7" runat="server" size="10" />
                Decimals <select id="selDecimals7" runat="server"><option>0</option></select> Style <input type="text" id="txtStyle7" runat="server" /></div>
            <div id="divType8">Default <select id="selDefault8" runat="server"><option value="">{ none }</option></select></div>
            <input type="button" id="btnQuestion" runat="server" class="btn" value="Save Question" onclick="cmdSaveQuestion();" />
            <input type="button" id="btnCancelQ" runat="server" class="btn" value="Clear" onclick="cmdCancelQuestion();" />
        </fieldset>
        <asp:DataGrid ID="dgQuestions" runat="server" AutoGenerateColumns="false" CssClass="table">
            <Columns>
                <asp:TemplateColumn HeaderText="Order"><ItemTemplate><asp:DropDownList ID="selOrder" runat="server" onchange="cmdChangeOrder(this);" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Question"><ItemTemplate><asp:Label ID="lblQuestion" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="ResponseType" HeaderText="Type" />
                <asp:TemplateColumn><ItemTemplate><asp:Button ID="btnDelete" runat="server" CssClass="btn" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
        <iframe id="ifmPreview" runat="server" src="about:blank" style="display: none"></iframe>
    </form>
</body>
</html>
