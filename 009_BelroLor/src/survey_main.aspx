<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="survey_main.aspx.vb" Inherits="BelroLor.survey_main" %>
<%-- Surveys (module 10): the published surveys (versasurvey-list.aspx); Add / Edit open manage-survey.aspx, a survey's
     responses open from its designer. ?dmode=1: pop-up picker, Apply hands the chosen survey to the opener. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Surveys</title>
    <script type="text/javascript">
        var gID = 0, gTitle = "";
        function cmdItemSelected(intID, strTitle) { gID = intID; gTitle = strTitle; }
        function cmdAdd() { window.open("manage-survey.aspx", "_blank"); }
        function cmdEdit() { if (gID != 0) window.open("manage-survey.aspx?FormID=" + gID, "_blank"); }
        function cmdRemove() { if (gID != 0) window.open("survey_responses.aspx?formid=" + gID, "_blank"); }
        function cmdRefresh() { frames["frmList"].location.reload(); }
        function cmdApply() {
            if (gID != 0 && window.opener && window.opener.cmdSurveySelected) window.opener.cmdFormSelected(gID, gTitle);
            window.close();
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnFormID" runat="server" />
        <input type="hidden" id="hdnCloneAnswers" runat="server" value="0" />
        <table style="width: 100%">
            <tr>
                <td id="cellIFRAME" runat="server"><iframe name="frmList" class="mainframe" src="versasurvey-list.aspx?alpha=27"></iframe></td>
                <td id="cellButtons" runat="server">
                    <input type="button" id="btnAdd" runat="server" class="btn" value="Add" onclick="cmdAdd();" /><br />
                    <input type="button" id="btnEdit" runat="server" class="btn" value="Edit" onclick="cmdEdit();" /><br />
                    <input type="button" id="btnRemove" runat="server" class="btn" value="Responses" onclick="cmdRemove();" /><br />
                    <input type="button" id="btnClone" runat="server" class="btn" value="Clone" disabled="disabled" title="Surveys are not cloned here" /><br />
                    <input type="button" id="btnRefresh" runat="server" class="btn" value="Refresh" onclick="cmdRefresh();" />
                </td>
            </tr>
        </table>
        <input type="button" id="btnApply" runat="server" class="btn" value="Apply" onclick="cmdApply();" />
    </form>
</body>
</html>
