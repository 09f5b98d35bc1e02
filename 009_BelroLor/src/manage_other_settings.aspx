<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="manage_other_settings.aspx.vb" Inherits="BelroLor.manage_other_settings" ValidateRequest="false" %>
<%-- Other settings (tbl_Other_Settings), as modules/GlobalSettings/OtherSettings.xml describes them (administrators
     only); a setting the file names that is not stored yet is marked new and stored on the next save. Editing a
     value copies it to the row's hdnPropertyValue1..4 and marks the row changed; Save posts the form and the
     changed rows are written. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Other Settings</title>
    <script type="text/javascript">
        var gSelectedRow = null;
        function CmdSelectProperty(row) { gSelectedRow = row; }
        function CmdRecordClick(row) { }

        // A value box changed: its row's hidden value n takes it and the row is marked changed.
        function cmdValueChange(ctl, n) {
            var row = ctl.parentNode;
            while (row && row.tagName != "TR") row = row.parentNode;
            var inputs = row.getElementsByTagName("input");
            for (var i = 0; i < inputs.length; i++) {
                var name = inputs[i].name || "";
                if (name.match(new RegExp("hdnPropertyValue" + n + "$"))) inputs[i].value = ctl.value;
                if (name.match(/hdnPropertyChanged$/)) inputs[i].value = "1";
            }
        }

        // Settings with choices get a list in place of their value box.
        function init() {
            var boxes = document.querySelectorAll("input[data-choiceid]");
            for (var i = 0; i < boxes.length; i++) {
                var ids = boxes[i].getAttribute("data-choiceid").split("|"), texts = boxes[i].getAttribute("data-choicetext").split("|");
                if (ids.length < 2) continue;
                var lst = document.createElement("select");
                lst.className = "form-control";
                for (var j = 0; j < ids.length - 1; j++) {
                    lst.options[j] = new Option(texts[j], ids[j]);
                    if (ids[j] == boxes[i].value) lst.selectedIndex = j;
                }
                lst.onchange = function () { cmdValueChange(this, 1); };
                boxes[i].parentNode.replaceChild(lst, boxes[i]);
            }
        }

        function cmdSave() { document.form1.submit(); }
    </script>
</head>
<body onload="init();">
    <form id="form1" runat="server">
        <input type="hidden" id="hdnTypeID" runat="server" />
        <input type="hidden" id="hdnTabID" runat="server" />
        <input type="hidden" id="hdnMaxTabs" runat="server" />
        <input type="hidden" id="hdnAddInstance" runat="server" />
        <input type="hidden" id="hdnClose" runat="server" />
        <input type="hidden" id="hdnConnect" runat="server" />
        <input type="hidden" id="hdnMailboxProtocol" runat="server" />
        <div class="panel">
            <asp:Literal ID="ltrContentSummary" runat="server" />
            <input type="button" class="btn btn-primary" value="Save" onclick="cmdSave();" />
            <asp:GridView ID="gvGlobalSettings" runat="server" AutoGenerateColumns="false" CssClass="table">
                <Columns>
                    <asp:TemplateField HeaderText="Setting">
                        <ItemTemplate>
                            <asp:Image ID="imgNew" runat="server" AlternateText="new" ImageUrl="images/new.gif" />
                            <div id="divPropertyName" runat="server" title='<%# Eval("Description") %>'><%# Server.HtmlEncode(Convert.ToString(Eval("Label"))) %></div>
                            <input type="hidden" id="hdnPropertyID" runat="server" value='<%# Eval("ID") %>' />
                            <input type="hidden" id="hdnPropertyName" runat="server" value='<%# Eval("Name") %>' />
                            <input type="hidden" id="hdnPropertyDataType" runat="server" value='<%# Eval("DataTypeID") %>' />
                            <input type="hidden" id="hdnPropertyDisplayType" runat="server" value='<%# Eval("DisplayType") %>' />
                            <input type="hidden" id="hdnPropertyValue1" runat="server" value='<%# Eval("Value1") %>' />
                            <input type="hidden" id="hdnPropertyValue2" runat="server" value='<%# Eval("Value2") %>' />
                            <input type="hidden" id="hdnPropertyValue3" runat="server" value='<%# Eval("Value3") %>' />
                            <input type="hidden" id="hdnPropertyValue4" runat="server" value='<%# Eval("Value4") %>' />
                            <input type="hidden" id="hdnPropertyChanged" runat="server" value="0" />
                            <input type="hidden" id="hdnNewProperty" runat="server" value='<%# Eval("NewProperty") %>' />
                        </ItemTemplate>
                    </asp:TemplateField>
                    <asp:TemplateField HeaderText="Value">
                        <ItemTemplate>
                            <input type='<%# If(Convert.ToString(Eval("DisplayType")).ToLower = "password", "password", "text") %>' class="form-control" value='<%# HttpUtility.HtmlAttributeEncode(Convert.ToString(Eval("Value1"))) %>'
                                data-choiceid='<%# HttpUtility.HtmlAttributeEncode(Convert.ToString(Eval("ChoiceID"))) %>' data-choicetext='<%# HttpUtility.HtmlAttributeEncode(Convert.ToString(Eval("ChoiceText"))) %>' onchange="cmdValueChange(this, 1);" />
                            <asp:PlaceHolder runat="server" Visible='<%# Convert.ToString(Eval("DataTypeID")) = "6" %>'>
                                database <input type="text" class="form-control" value='<%# HttpUtility.HtmlAttributeEncode(Convert.ToString(Eval("Value2"))) %>' onchange="cmdValueChange(this, 2);" />
                                user <input type="text" class="form-control" value='<%# HttpUtility.HtmlAttributeEncode(Convert.ToString(Eval("Value3"))) %>' onchange="cmdValueChange(this, 3);" />
                                password <input type="password" class="form-control" value='<%# HttpUtility.HtmlAttributeEncode(Convert.ToString(Eval("Value4"))) %>' onchange="cmdValueChange(this, 4);" />
                            </asp:PlaceHolder>
                        </ItemTemplate>
                    </asp:TemplateField>
                </Columns>
            </asp:GridView>
        </div>
    </form>
</body>
</html>
