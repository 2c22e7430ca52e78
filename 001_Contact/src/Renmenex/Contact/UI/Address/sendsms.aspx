<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.SendSMS" %>
<%@ Register TagPrefix="uc" TagName="TabBar" Src="controls/TabBar.ascx" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>SMS</title></head>
<body>
    <form id="form1" runat="server">
        <h1 id="TitleLabel" runat="server"></h1>
        <uc:TabBar ID="TabBar1" runat="server" />
        <div id="sendsms" runat="server">
            <h2 id="TitlePartLabel" runat="server"></h2>
            <asp:Label ID="SentLabel" runat="server" />
            <asp:Repeater ID="catRepeater" runat="server" OnItemDataBound="BindCat" ClientIDMode="AutoID">
                <ItemTemplate><h3><asp:Literal ID="CatName" runat="server" /></h3><asp:CheckBoxList ID="TopicList" runat="server" DataTextField="topics" DataValueField="topics_id" /></ItemTemplate>
            </asp:Repeater>
            <asp:Label ID="verbleibendeZeichenLabel" runat="server" />
            <asp:TextBox ID="smstext" runat="server" TextMode="MultiLine" MaxLength="160" />
            <asp:Button ID="SendButton" runat="server" Text="Senden" OnClick="SendButton_Click" />
            <div id="popup" runat="server" visible="false">
                <asp:Label ID="MessageLabel" runat="server" />
                <asp:Button ID="OKButton" runat="server" Text="OK" OnClick="OKButton_Click" />
                <asp:Button ID="CancelButton" runat="server" Text="Abbrechen" OnClick="CancelButton_Click" />
            </div>
        </div>
        <div id="properties" runat="server">
            <asp:Label ID="InfoCodeLabel" runat="server" Text="Info-Code" />
            <asp:TextBox ID="InfoCodeTextBox" runat="server" />
            <asp:Label ID="Anz1Label" runat="server" Text="Empfangene SMS" /> <asp:Label ID="Anz1" runat="server" />
            <asp:Label ID="Anz2Label" runat="server" Text="Diesen Monat" /> <asp:Label ID="Anz2" runat="server" />
            <asp:Button ID="savecode" runat="server" Text="Speichern" OnClick="savecode_Click" />
        </div>
    </form>
</body>
</html>
