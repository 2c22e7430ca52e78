<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.NLCategories" %>
<%@ Register TagPrefix="cc" TagName="ObjCategories" Src="~/ObjCategories.ascx" %>
<div id="TitleLabel" runat="server" Visible="false"></div>
<div id="TextLabel" runat="server"></div>
<asp:Panel ID="MessageInfo" runat="server" Visible="false">
  <div id="CheckInLabel" runat="server" Visible="false"></div>
  <asp:Literal ID="CheckInList" runat="server"></asp:Literal>
  <div id="CheckOutLabel" runat="server" Visible="false"></div>
  <asp:Literal ID="CheckOutList" runat="server"></asp:Literal>
</asp:Panel>
<cc:ObjCategories ID="ObjCategories1" runat="server" />
<asp:Button ID="SaveButton" runat="server" OnClick="SaveButton_Click"></asp:Button>
<asp:Button ID="CancelButton" runat="server" OnClick="CancelButton_Click"></asp:Button>
<asp:Literal ID="ltJsFunctionCheckParent" runat="server"></asp:Literal>
