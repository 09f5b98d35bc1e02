<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="versaTutorial.aspx.vb" Inherits="BelroLor.versaTutorialMain" %>
<%-- Tutorials (guided tours): the list of every tutorial (versaTutorialAgent.asmx GetTutorialList, mode 2) with
     Add / Edit opening manage_versaTutorial.aspx; dmode=1 shows the list alone with Apply. --%>
<!DOCTYPE html>
<html lang="en">
<head>
    <title>Tutorials</title>
    <link href="css/belrolor.css" rel="stylesheet" type="text/css" />
    <script type="text/javascript">
        var gTutorialID = 0;

        function cmdRefresh() {
            var req = new XMLHttpRequest();
            req.open("POST", "versaTutorialAgent.asmx/GetTutorialList", true);
            req.setRequestHeader("Content-Type", "application/x-www-form-urlencoded");
            req.onreadystatechange = function () {
                if (req.readyState != 4 || !req.responseXML) return;
                var rows = req.responseXML.getElementsByTagName("Tutorial"), s = "";
                for (var i = 0; i < rows.length; i++) {
                    var id = rows[i].getElementsByTagName("TutorialID")[0].textContent;
                    var t = rows[i].getElementsByTagName("TutorialTitle")[0];
                    var el = document.createElement("div");
                    el.textContent = t ? t.textContent : "";
                    s += "<div class=\"datagridItem\" onclick=\"cmdSelect(this," + id + ");\" ondblclick=\"cmdEdit();\">" + el.innerHTML + "</div>";
                }
                document.getElementById("divTutorials").innerHTML = s;
            };
            req.send("mode=2");
        }

        function cmdSelect(objRow, intTutorialID) {
            var rows = document.getElementById("divTutorials").childNodes;
            for (var i = 0; i < rows.length; i++) rows[i].style.fontWeight = "";
            objRow.style.fontWeight = "bold";
            gTutorialID = intTutorialID;
        }

        function cmdAdd() { window.open("manage_versaTutorial.aspx?tutorialid=0"); }

        function cmdEdit() { if (gTutorialID > 0) window.open("manage_versaTutorial.aspx?tutorialid=" + gTutorialID); }

        function cmdApply() { if (window.opener && window.opener.cmdShowTutorial) window.opener.cmdShowTutorial(gTutorialID); window.close(); }
    </script>
</head>
<body onload="cmdRefresh();">
    <form id="Form1" method="post" runat="server">
        <input type="hidden" id="hdnQueueID" runat="server" />
        <table width="100%">
            <tr>
                <td id="cellIFRAME" runat="server" valign="top"><div id="divTutorials"></div></td>
                <td id="cellButtons" runat="server" valign="top" width="100">
                    <input type="button" id="btnAdd" runat="server" value="Add" onclick="cmdAdd();" /><br />
                    <input type="button" id="btnEdit" runat="server" value="Edit" onclick="cmdEdit();" /><br />
                    <input type="button" id="btnRemove" runat="server" value="Remove" disabled="disabled" /><br />
                    <input type="button" id="btnRefresh" runat="server" value="Refresh" onclick="cmdRefresh();" />
                </td>
            </tr>
        </table>
        <input type="button" id="btnApply" runat="server" value="Apply" onclick="cmdApply();" />
    </form>
</body>
</html>
