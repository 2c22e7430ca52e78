<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.FileTrash" %>
<html>
<head runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
<h1 id="TitleLabel" runat="server"></h1>
<asp:Label ID="lblMsgInfo" runat="server" />
<asp:GridView ID="DocumentGrid" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:BoundField DataField="Filename" />
<asp:BoundField DataField="Path" />
<asp:CommandField ShowSelectButton="true" />
</Columns>
</asp:GridView>
<asp:Button ID="ClearButton" runat="server" />
<div id="YesNoPopUp" runat="server" visible="false">
<span id="YesNoPopUpTitle" runat="server"></span>
<asp:ImageButton ID="ImageButton1" runat="server" ImageUrl="img/close.gif" OnClick="YesNoCloseImage_Click" />
<p id="QuestionText" runat="server"></p>
<asp:Button ID="OKButton" runat="server" OnClick="YesButton_Click" /><asp:Button ID="NoButton" runat="server" OnClick="NoButton_Click" />
</div>
</form>
</body>
</html>
