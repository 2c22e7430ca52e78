<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.CourseAbsence" %>
<div id="IntroLabel" runat="server"></div>
<div id="MessageInfo" runat="server" Visible="false"><div id="MessageLabel" runat="server"></div></div>
<asp:Label ID="FromLabel" runat="server"></asp:Label>
<asp:TextBox ID="FromTextBox" runat="server"></asp:TextBox>
<asp:CustomValidator ID="cusvDateFrom" runat="server" Enabled="false" Display="Dynamic"></asp:CustomValidator>
<asp:Label ID="ToLabel" runat="server"></asp:Label>
<asp:TextBox ID="ToTextBox" runat="server"></asp:TextBox>
<asp:CustomValidator ID="cusvDateTo" runat="server" Enabled="false" Display="Dynamic"></asp:CustomValidator>
<asp:Button ID="SaveButton" runat="server" OnClick="SaveButton_Click"></asp:Button>
<asp:Button ID="DeleteButton" runat="server" OnClick="DeleteButton_Click"></asp:Button>
