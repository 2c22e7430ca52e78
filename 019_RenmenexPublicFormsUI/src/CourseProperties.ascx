<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.CourseProperties" %>
<div id="IntroLabel" runat="server"></div>
<div id="MessageInfo" runat="server"><div id="MessageLabel" runat="server"></div></div>
<div id="IntervalUL" runat="server"></div>
<asp:Label ID="IntervalLabel" runat="server"></asp:Label>
<asp:DropDownList ID="IntervalDropDown" runat="server" DataValueField="ID" DataTextField="Description"></asp:DropDownList>
<div id="HourLi" runat="server"></div>
<asp:Label ID="HourLabel" runat="server"></asp:Label>
<asp:DropDownList ID="HourDropDown" runat="server" DataValueField="ID" DataTextField="Description"></asp:DropDownList>
<asp:Button ID="SaveButton" runat="server" OnClick="SaveButton_Click"></asp:Button>
<asp:Button ID="DeleteButton" runat="server" OnClick="DeleteButton_Click"></asp:Button>
<asp:Panel ID="DischargePanel" runat="server" Visible="false"></asp:Panel>
<div id="DischargeTitleLabel" runat="server"></div>
<div id="DischargeQuestionLabel" runat="server"></div>
<asp:Button ID="DischargeOKButton" runat="server" OnClick="DischargeOKButton_Click"></asp:Button>
<asp:Button ID="DischargeNOKButton" runat="server" OnClick="DischargeNOKButton_Click"></asp:Button>
