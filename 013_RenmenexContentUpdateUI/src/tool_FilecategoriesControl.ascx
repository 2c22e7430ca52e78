<%@ Control Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.tool_FilecategoriesControl" %>
<h2 id="CategoryTitleLabel" runat="server"></h2>
<span id="IDLabel" runat="server"></span> <asp:Literal ID="IDLiteral" runat="server" />
<asp:Label ID="NameLabel" runat="server" /> <asp:TextBox ID="NameTextBox" runat="server" />
<asp:Label ID="StatusLabel" runat="server" /> <asp:DropDownList ID="StatusDropDownList" runat="server" />
<asp:Label ID="MandatoryLabel" runat="server" /> <asp:CheckBox ID="MandatoryCheckbox" runat="server" />
<asp:Button ID="SaveButton" runat="server" /> <asp:Button ID="CancelButton" runat="server" />
<asp:GridView ID="CategoriesGrid" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:ButtonField DataTextField="Bezeichnung" CommandName="Select" />
</Columns>
</asp:GridView>
