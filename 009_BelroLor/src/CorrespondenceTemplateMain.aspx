<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="CorrespondenceTemplateMain.aspx.vb" Inherits="BelroLor.CorrespondenceTemplateMain" %>
<%-- CRM correspondence templates [?dmode=1: chooser from ManageCorrespondence, Apply hands the template to it]:
     the list (CorrespondenceTemplateList.aspx) and Add / Edit (ManageCorrespondence.aspx?TemplateID=), Remove,
     Refresh. Apply reads the template through CRM-Correspondence.asmx/GetCorrespondenceTemplate. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Correspondence templates</title>
    <script type="text/javascript">
        function listFrame() { return frames["frmList"]; }
        function cmdAdd() { listFrame().cmdNew(); }
        function cmdEdit() { listFrame().cmdEdit(); }
        function cmdRemove() { listFrame().cmdDelete(); }
        function cmdRefresh() { listFrame().location.reload(); }
        function cmdApply() {
            var intTemplateID = listFrame().intTemplateID;
            if (!intTemplateID) { alert("Please select a template."); return; }
            var x = new XMLHttpRequest();
            x.open("POST", "CRM-Correspondence.asmx/GetCorrespondenceTemplate", false);
            x.setRequestHeader("Content-Type", "application/x-www-form-urlencoded");
            x.send("TemplateID=" + intTemplateID);
            var t = x.responseXML ? x.responseXML.getElementsByTagName("Table")[0] : null;
            if (!t) { alert("The template was not found."); return; }
            var o = {};
            for (var n = t.firstChild; n; n = n.nextSibling) if (n.nodeType == 1) o[n.nodeName] = n.textContent;
            if (window.opener && window.opener.cmdApplyTemplate) window.opener.cmdApplyTemplate(intTemplateID, o);
            window.close();
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <div class="panel">
            <p class="headingText">Correspondence templates</p>
            <table class="table">
                <tr>
                    <td id="cellIFRAME" runat="server"><iframe name="frmList" class="mainframe" src="CorrespondenceTemplateList.aspx?alpha=27" width="100%" height="400"></iframe></td>
                    <td id="cellButtons" runat="server" style="vertical-align:top">
                        <input type="button" id="btnAdd" runat="server" class="btn" value="Add" onclick="cmdAdd();" /><br />
                        <input type="button" id="btnEdit" runat="server" class="btn" value="Edit" onclick="cmdEdit();" /><br />
                        <input type="button" id="btnRemove" runat="server" class="btn" value="Remove" onclick="cmdRemove();" /><br />
                        <input type="button" id="btnRefresh" runat="server" class="btn" value="Refresh" onclick="cmdRefresh();" />
                    </td>
                </tr>
            </table>
            <input type="button" id="btnApply" runat="server" class="btn btn-primary" value="Apply" onclick="cmdApply();" />
        </div>
    </form>
</body>
</html>
