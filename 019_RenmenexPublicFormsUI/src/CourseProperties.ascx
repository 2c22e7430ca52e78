<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.CourseProperties" %>
<div id="IntroLabel" runat="server"></div>
<div id="MessageInfo" runat="server"><div id="MessageLabel" runat="server"></div></div>
<ul id="IntervalUL" runat="server">
  <li><asp:Label ID="IntervalLabel" runat="server"></asp:Label>
  <asp:DropDownList ID="IntervalDropDown" runat="server" DataValueField="ID" DataTextField="Description"></asp:DropDownList></li>
  <li id="HourLi" runat="server"><asp:Label ID="HourLabel" runat="server"></asp:Label>
  <asp:DropDownList ID="HourDropDown" runat="server" DataValueField="ID" DataTextField="Description"></asp:DropDownList></li>
</ul>
<asp:Button ID="SaveButton" runat="server" OnClick="SaveButton_Click"></asp:Button>
<asp:Button ID="DeleteButton" runat="server" OnClick="DeleteButton_Click"></asp:Button>
<asp:Panel ID="DischargePanel" runat="server" Visible="false">
  <div id="DischargeTitleLabel" runat="server"></div>
  <div id="DischargeQuestionLabel" runat="server"></div>
  <asp:Button ID="DischargeOKButton" runat="server" OnClick="DischargeOKButton_Click"></asp:Button>
  <asp:Button ID="DischargeNOKButton" runat="server" OnClick="DischargeNOKButton_Click"></asp:Button>
</asp:Panel>
