<%@ Page AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.BlogOverview" %>
<html>
<head id="Head1" runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
    <asp:Label ID="lblBlogOverview" runat="server" />
    <span id="spanAddNewBlog" runat="server"></span>
    <asp:Label ID="lblTotalText" runat="server" />
    <asp:Label ID="lblTotalEntries" runat="server" />
    <asp:Label ID="lblFoundText" runat="server" />
    <asp:Label ID="lblTotalFound" runat="server" />
    <div id="lblFilter" runat="server"></div>
    <asp:DropDownList ID="ddlIsPublished" runat="server" />
    <input type="text" id="txtDateFromFilter" runat="server" />
    <input type="text" id="txtDateToFilter" runat="server" />
    <input type="text" id="txtTitleFilter" runat="server" />
    <input type="text" id="txtAuthorFilter" runat="server" />
    <input type="text" id="txtThemeFilter" runat="server" />
    <input type="text" id="txtTagFilter" runat="server" />
    <input type="text" id="txtLanguageFilter" runat="server" />
    <asp:LinkButton ID="lbkExcuteFilter" runat="server" />
    <div id="lblExcuteFilterButton" runat="server"></div>
    <asp:LinkButton ID="lbkResetFilter" runat="server" />
    <div id="lblResetFilterButton" runat="server"></div>
    <asp:HiddenField ID="hfObjBlogId" runat="server" />
    <asp:HiddenField ID="hfPageIndex" runat="server" />
    <asp:HiddenField ID="hfPageSize" runat="server" />
    <asp:HiddenField ID="hfSortField" runat="server" />
    <asp:HiddenField ID="hfSortDirection" runat="server" />
    <asp:HiddenField ID="hfLanguageId" runat="server" />
    <asp:HiddenField ID="hfIsFirstPageLoad" runat="server" />
    <asp:Repeater ID="RptOverviews" runat="server"><ItemTemplate></ItemTemplate></asp:Repeater>
    <asp:Button ID="btnDisplayMore" runat="server" />
    <label id="myModalLabel" runat="server"></label>
    <div id="lblCaption" runat="server"></div>
    <asp:TextBox ID="txtNewCaption" runat="server" />
    <div id="lblBlogPage" runat="server"></div>
    <asp:DropDownList ID="ddlBlogPage" runat="server" />
    <asp:Button ID="btnCopy" runat="server" />
</form>
</body>
</html>
