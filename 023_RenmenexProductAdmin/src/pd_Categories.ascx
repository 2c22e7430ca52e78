<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.ProductAdmin.pd_Categories" %>
<h3><asp:Literal ID="ltCategoryProduct" runat="server" /></h3>
<asp:TreeView ID="trvCategories" runat="server" />
<h3><asp:Literal ID="ltCategoryAccessories" runat="server" /></h3>
<asp:TreeView ID="trvCategoriesAccessories" runat="server" />
