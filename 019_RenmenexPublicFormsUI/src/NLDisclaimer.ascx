<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.NLDisclaimer" %>
<div id="TextLabel" runat="server"></div>
