<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.CourseForward" %>
<%@ Register TagPrefix="sys" Namespace="System.Web.UI" Assembly="System.Web" %>
<sys:UserControl ID="ClickCounter" runat="server" />
<div id="IntroLabel" runat="server"></div>
<div id="MessageInfo" runat="server" Visible="false"><div id="MessageLabel" runat="server"></div></div>
<asp:ValidationSummary ID="ValidationSummary1" runat="server"></asp:ValidationSummary>
<asp:Label ID="Recipient1Label" runat="server"></asp:Label>
<asp:Literal ID="RecipientLabel" runat="server"></asp:Literal>
<asp:RequiredFieldValidator ID="RecipientValidator" runat="server" ControlToValidate="RecipientTextBox" Display="Dynamic"></asp:RequiredFieldValidator>
<asp:RegularExpressionValidator ID="revEmail" runat="server" ControlToValidate="RecipientTextBox" ValidationExpression="\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*" Display="Dynamic"></asp:RegularExpressionValidator>
<asp:TextBox ID="RecipientTextBox" runat="server"></asp:TextBox>
<asp:Label ID="Subject1Label" runat="server"></asp:Label>
<asp:Literal ID="SubjectLabel" runat="server"></asp:Literal>
<asp:RequiredFieldValidator ID="SubjectValidator" runat="server" ControlToValidate="SubjectTextBox" Display="Dynamic"></asp:RequiredFieldValidator>
<asp:TextBox ID="SubjectTextBox" runat="server"></asp:TextBox>
<asp:Label ID="Comment1Label" runat="server"></asp:Label>
<asp:Literal ID="CommentLabel" runat="server"></asp:Literal>
<asp:TextBox ID="CommentTextBox" runat="server"></asp:TextBox>
<asp:Button ID="SendButton" runat="server" OnClick="SendButton_Click"></asp:Button>
