<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ChatRoom.aspx.vb" Inherits="BelroLor.ChatRoom" %>
<%-- versaChat (module 17; main.aspx's chat link): the user signs in to chat with a number of conversations at
     once (tbl_ChatAvailableUsers), then sees the open chat rooms of the chat service (versaChatWebAPI, refreshed by
     Timer1) and the other users signed in; Sign out posts hdnLogout 1. The chat service itself is not part of
     this installation. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>versaChat</title>
    <style type="text/css">
        .newChat { background-color: #ffeb9c; }
        .newChatText { font-weight: bold; }
        .chatRoomOver { background-color: #e8eef4; }
    </style>
    <script type="text/javascript">

        function cmdLogin() {
            var f = document.form1;
            f.hdnLogout.value = "0";
            f.submit();
        }

        function cmdLogout() {
            document.form1.hdnLogout.value = "1";
            document.form1.submit();
        }

        function CmdOpenUserList() {
            document.form1.hdnActiveList.value = "2";
            var d = document.getElementById("divUserList");
            if (d) d.style.display = "";
        }

        function CmdCloseUserList() {
            document.form1.hdnActiveList.value = "1";
            var d = document.getElementById("divUserList");
            if (d) d.style.display = "none";
        }

        function chatServiceMissing() {
            alert("The versaChat service (" + document.form1.hdnWebServicePath.value + ") is not part of this installation.");
        }

        // A user of the list double-clicked: a chat with that user (through the chat service).
        function initiateChatSysUser(strFirstName, strLastName, strEmail, intUserID) {
            chatServiceMissing();
        }

        var versaChat = {
            OnChatRoomOver: function (objRow) { objRow.className += " chatRoomOver"; },
            OnChatRoomOut: function (objRow) { objRow.className = objRow.className.replace(/ ?chatRoomOver/g, ""); },
            // A new chat: the window's title flashes until it is looked at.
            AlertChatRoom: function (intCount) {
                var strTitle = document.title, i = 0;
                var t = window.setInterval(function () {
                    document.title = (i++ % 2 == 0) ? "New chat" : strTitle;
                    if (i > 10) { window.clearInterval(t); document.title = strTitle; }
                }, 500);
            },
            TerminateRoom: function (strSessionID) { chatServiceMissing(); },
            JoinActiveRoom: function (strRoomCode, blnPrivate) { chatServiceMissing(); },
            GotoChatRoom: function (strSessionID) { chatServiceMissing(); }
        };

    </script>
</head>
<body>
    <form id="form1" runat="server">
        <input type="hidden" id="hdnTabID" runat="server" value="0" />
        <input type="hidden" id="hdnLoggedIn" runat="server" value="0" />
        <input type="hidden" id="hdnLogout" runat="server" value="0" />
        <input type="hidden" id="hdnMaxRooms" runat="server" value="0" />
        <input type="hidden" id="hdnWebServicePath" runat="server" />
        <input type="hidden" id="hdnUserFN" runat="server" />
        <input type="hidden" id="hdnUserLN" runat="server" />
        <input type="hidden" id="hdnUserEmail" runat="server" />
        <input type="hidden" id="hdnActiveList" runat="server" value="1" />
        <div id="divLogon" runat="server" class="panel">
            <p class="headingText">versaChat</p>
            <label for="txtFirstName">First name</label> <input type="text" id="txtFirstName" runat="server" readonly="readonly" />
            <label for="txtLastName">Last name</label> <input type="text" id="txtLastName" runat="server" readonly="readonly" />
            <label for="txtEmail">E-mail</label> <input type="text" id="txtEmail" runat="server" readonly="readonly" />
            <label for="lstMaxConvo">Conversations at once</label>
            <select id="lstMaxConvo" runat="server">
                <option value="1">1</option>
                <option value="2">2</option>
                <option value="3">3</option>
                <option value="4">4</option>
                <option value="5">5</option>
            </select>
            <input type="checkbox" id="chkAutoSignin" runat="server" /> <label for="chkAutoSignin">Sign in automatically</label>
            <input type="button" id="btnLogin" runat="server" value="Sign in" onclick="cmdLogin();" />
        </div>
        <div id="divConversations" runat="server" visible="false" class="panel">
            <p>
                <input type="button" value="Users" onclick="CmdOpenUserList();" />
                <input type="button" value="Sign out" onclick="cmdLogout();" />
            </p>
            <asp:ScriptManager ID="ScriptManager1" runat="server" />
            <asp:UpdateProgress ID="UpdateProgress1" runat="server" AssociatedUpdatePanelID="UpdatePanel1">
                <ProgressTemplate>Refreshing...</ProgressTemplate>
            </asp:UpdateProgress>
            <asp:Timer ID="Timer1" runat="server" Interval="10000" />
            <asp:UpdatePanel ID="UpdatePanel1" runat="server">
                <Triggers><asp:AsyncPostBackTrigger ControlID="Timer1" EventName="Tick" /></Triggers>
                <ContentTemplate>
                    <asp:GridView ID="gvChatRooms" runat="server" AutoGenerateColumns="false" GridLines="None" ShowHeader="false" Width="100%">
                        <Columns>
                            <asp:TemplateField>
                                <ItemTemplate>
                                    <div id="divChatStatus" runat="server">
                                        <asp:Label ID="lblName" runat="server" /> <asp:Label ID="lblDateCreated" runat="server" />
                                        <asp:Image ID="imgJoinPrivately" runat="server" ImageUrl="images/contact.png" ToolTip="Join privately" Visible="false" style="cursor:pointer" />
                                        <asp:Image ID="imgTerminate" runat="server" ImageUrl="images/false1.png" ToolTip="End the chat" Visible="false" style="cursor:pointer" />
                                    </div>
                                    <input type="hidden" id="hdnFirstName" runat="server" />
                                    <input type="hidden" id="hdnLastName" runat="server" />
                                    <input type="hidden" id="hdnDrawRoom" runat="server" />
                                    <input type="hidden" id="hdnChatStatus" runat="server" />
                                    <input type="hidden" id="hdnSessionID" runat="server" />
                                    <input type="hidden" id="hdnSessionCode" runat="server" />
                                    <input type="hidden" id="hdnEmail" runat="server" />
                                    <input type="hidden" id="hdnIPAddress" runat="server" />
                                    <input type="hidden" id="hdnClientCountry" runat="server" />
                                </ItemTemplate>
                            </asp:TemplateField>
                        </Columns>
                    </asp:GridView>
                    <asp:Label ID="lblChatListMessage" runat="server" Visible="false" />
                </ContentTemplate>
            </asp:UpdatePanel>
            <div id="divUserList" runat="server" style="display:none">
                <p class="headingText">Users <a href="javascript:CmdCloseUserList();">[close]</a></p>
                <asp:GridView ID="gvUserList" runat="server" AutoGenerateColumns="false" GridLines="None" ShowHeader="false">
                    <Columns>
                        <asp:TemplateField>
                            <ItemTemplate><asp:Label ID="lblFullName" runat="server" /></ItemTemplate>
                        </asp:TemplateField>
                    </Columns>
                </asp:GridView>
                <asp:Label ID="lblUserListMessage" runat="server" />
            </div>
        </div>
    </form>
</body>
</html>
