<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.NLThanks" %>
<div id="TextLabel" runat="server"></div>
