<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="manage_multi_mailbox.aspx.vb" Inherits="BelroLor.manage_multi_mailbox" EnableEventValidation="false" %>
<%-- The mailboxes the mail-in service reads (administrators only): per mailbox its queue, protocol (1 POP3,
     2 IMAP, 3 EWS), server, port, profile, password (hdnPasswordChange=1 once typed), SSL, authentication,
     timeout and status. "Add New" posts hdnAdd=1; a row's Edit / Save / Cancel / Remove are grid commands;
     hdnAlertMsg carries the save's complaint. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Mailboxes</title>
    <script type="text/javascript">
        function CmdRecordClick(row) { }
        function cmdAddNew() {
            document.form1.hdnAdd.value = "1";
            document.form1.submit();
        }
        function cmdPasswordChange() { document.form1.hdnPasswordChange.value = "1"; }
        function cmdOpenEmailConfig(intMailboxID) { window.open("sysinfo.aspx?mailboxid=" + intMailboxID, "_blank"); }

        // The authentication choices of the chosen protocol.
        function onMailProtocolChange(lst, strAuthID) {
            var modes = { "1": [["0", "None"], ["1", "APOP (POP3)"], ["2", "Plain (POP3)"], ["3", "Degrade (POP3)"], ["4", "AuthLogin (POP3)"], ["8", "CramMD5 (POP3)"]],
                          "2": [["0", "None"], ["2", "AuthLogin (IMAP)"], ["4", "CramMD5 (IMAP)"]],
                          "3": [["2", "AuthLogin (EWS)"]] }[lst.value] || [["0", "None"]];
            var auth = document.getElementById(strAuthID);
            auth.options.length = 0;
            for (var i = 0; i < modes.length; i++) auth.options[i] = new Option(modes[i][1], modes[i][0]);
        }
        function init() {
            var msg = document.form1.hdnAlertMsg.value;
            if (msg != "") document.getElementById("divMessage").innerHTML = msg;
        }
    </script>
</head>
<body onload="init();">
    <form id="form1" runat="server">
        <input type="hidden" id="hdnAdd" runat="server" />
        <input type="hidden" id="hdnAlertMsg" runat="server" />
        <input type="hidden" id="hdnPasswordChange" runat="server" value="0" />
        <div class="panel">
            <p class="headingText">Mailboxes</p>
            <p id="divMessage" class="errortext"></p>
            <asp:GridView ID="gvMailboxes" runat="server" AutoGenerateColumns="false" CssClass="table" ShowFooter="true" DataKeyNames="MailboxID"
                OnRowEditing="DoItemEdit" OnRowCancelingEdit="DoItemCancel" OnRowUpdating="DoItemUpdate" OnRowDeleting="DoItemDelete">
                <Columns>
                    <asp:TemplateField>
                        <ItemTemplate><asp:LinkButton ID="btnEdit" runat="server" CommandName="Edit" Text="Edit" /></ItemTemplate>
                        <EditItemTemplate><asp:LinkButton ID="btnUpdate" runat="server" CommandName="Update" Text="Save" /> <asp:LinkButton ID="btnCancel" runat="server" CommandName="Cancel" Text="Cancel" /></EditItemTemplate>
                    </asp:TemplateField>
                    <asp:TemplateField><ItemTemplate><asp:Image ID="imgSetting" runat="server" AlternateText="Test" ImageUrl="images/settings.png" /></ItemTemplate></asp:TemplateField>
                    <asp:BoundField DataField="MailboxID" HeaderText="ID" ReadOnly="true" />
                    <asp:TemplateField HeaderText="Queue">
                        <ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("QueueName"))) %></ItemTemplate>
                        <EditItemTemplate><input type="hidden" id="hdnQueueID" runat="server" value='<%# Eval("QueueID") %>' /><asp:DropDownList ID="lstQueue" runat="server" AppendDataBoundItems="true"><asp:ListItem Value="0" Text="{ Select Below }" /></asp:DropDownList></EditItemTemplate>
                    </asp:TemplateField>
                    <asp:TemplateField HeaderText="Protocol">
                        <ItemTemplate><%# Eval("MailProtocol") %></ItemTemplate>
                        <EditItemTemplate><input type="hidden" id="hdnMailProtocol" runat="server" value='<%# Eval("MailProtocolID") %>' /><select id="lstMailProtocol" runat="server"></select></EditItemTemplate>
                    </asp:TemplateField>
                    <asp:TemplateField HeaderText="Server">
                        <ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("MailServer"))) %></ItemTemplate>
                        <EditItemTemplate><asp:TextBox ID="txtMailServer" runat="server" Text='<%# Eval("MailServer") %>' /></EditItemTemplate>
                    </asp:TemplateField>
                    <asp:TemplateField HeaderText="Port">
                        <ItemTemplate><%# Eval("MailboxPort") %></ItemTemplate>
                        <EditItemTemplate><asp:TextBox ID="txtMailboxPort" runat="server" Columns="5" Text='<%# Eval("MailboxPort") %>' /></EditItemTemplate>
                    </asp:TemplateField>
                    <asp:TemplateField HeaderText="Profile">
                        <ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("MailboxProfile"))) %></ItemTemplate>
                        <EditItemTemplate><asp:TextBox ID="txtMailboxProfile" runat="server" Text='<%# Eval("MailboxProfile") %>' /></EditItemTemplate>
                    </asp:TemplateField>
                    <asp:TemplateField HeaderText="Password">
                        <EditItemTemplate><asp:TextBox ID="txtMailboxPassword" runat="server" TextMode="Password" onchange="cmdPasswordChange();" /></EditItemTemplate>
                    </asp:TemplateField>
                    <asp:TemplateField HeaderText="SSL">
                        <ItemTemplate><%# If(Convert.ToString(Eval("MailboxSSL")) = "1", "Yes", "No") %></ItemTemplate>
                        <EditItemTemplate><asp:CheckBox ID="chkMailboxSSL" runat="server" Checked='<%# Convert.ToString(Eval("MailboxSSL")) = "1" %>' /></EditItemTemplate>
                    </asp:TemplateField>
                    <asp:TemplateField HeaderText="Authentication">
                        <ItemTemplate><%# Eval("MailboxAuthMode") %></ItemTemplate>
                        <EditItemTemplate><input type="hidden" id="hdnMailboxAuthMode" runat="server" value='<%# Eval("MailboxAuthModeID") %>' /><select id="lstMailboxAuthMode" runat="server"></select></EditItemTemplate>
                    </asp:TemplateField>
                    <asp:TemplateField HeaderText="Timeout">
                        <ItemTemplate><%# Eval("MailServerTimeout") %></ItemTemplate>
                        <EditItemTemplate><asp:TextBox ID="txtMailServerTimeout" runat="server" Columns="5" Text='<%# Eval("MailServerTimeout") %>' /></EditItemTemplate>
                    </asp:TemplateField>
                    <asp:TemplateField HeaderText="Active">
                        <ItemTemplate><%# If(Convert.ToString(Eval("Status")) = "1", "Yes", "No") %></ItemTemplate>
                        <EditItemTemplate><asp:CheckBox ID="chkMailboxStatus" runat="server" Checked='<%# Convert.ToString(Eval("Status")) = "1" %>' /></EditItemTemplate>
                    </asp:TemplateField>
                    <asp:TemplateField><ItemTemplate><asp:LinkButton ID="btnDelete" runat="server" CommandName="Delete" Text="Remove" /></ItemTemplate></asp:TemplateField>
                </Columns>
                <EmptyDataTemplate><a href="javascript:cmdAddNew();">Add New</a></EmptyDataTemplate>
            </asp:GridView>
        </div>
    </form>
</body>
</html>
