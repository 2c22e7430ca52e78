<%@ Page AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.CUPage" %>
<%-- A content page's "only content" sub-page: its container "content" without a page around it (011's preview lists
     show it as an entry of their list). --%>
<cu:CUContainer ID="content" runat="server" Name="content"><h2><cu:CUField runat="server" Name="title" /></h2></cu:CUContainer>
