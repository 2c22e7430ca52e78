<%@ Control Language="C#" AutoEventWireup="true" Inherits="Activity_infocontrols_CategoriesInfo" %>
<h3><a id="TitleLink" runat="server"></a></h3>
<asp:Literal ID="CategoriesLiteral" runat="server" />
