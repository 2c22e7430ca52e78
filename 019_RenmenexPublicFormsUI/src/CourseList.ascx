<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.CourseList" %>
<div id="IntroLabel" runat="server"></div>
<asp:Literal ID="LinkLiteral" runat="server"></asp:Literal>
