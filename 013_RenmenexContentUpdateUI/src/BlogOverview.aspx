<%@ Page AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.BlogOverview" %>
<html>
<head id="Head1" runat="server"><title></title>
<script type="text/javascript">
// a row of the overview: its entry in the page editor
function editBlog(folderId, entryId, blogId, lang) { location.href = 'page.aspx?parent_id=' + folderId + '&page_id=' + entryId + '&Lang=' + lang; }
</script>
</head>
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
    <table>
    <asp:Repeater ID="RptOverviews" runat="server">
        <HeaderTemplate><tr>
            <th><asp:LinkButton ID="lkPHeader" runat="server" CommandName="sort" CommandArgument="1" /></th>
            <th><asp:LinkButton ID="lkBlogDateHeader" runat="server" CommandName="sort" CommandArgument="0" /></th>
            <th><asp:LinkButton ID="lkTitleHeader" runat="server" CommandName="sort" CommandArgument="2" /></th>
            <th><asp:LinkButton ID="lkAuthorHeader" runat="server" CommandName="sort" CommandArgument="3" /></th>
            <th><asp:LinkButton ID="lkThemeHeader" runat="server" CommandName="sort" CommandArgument="4" /></th>
            <th><asp:LinkButton ID="lkTagHeader" runat="server" CommandName="sort" CommandArgument="5" /></th>
            <th><asp:LinkButton ID="lkLanguageHeader" runat="server" CommandName="sort" CommandArgument="6" /></th>
        </tr></HeaderTemplate>
        <ItemTemplate><tr><td id="blogRow" runat="server">
            <%# ShowIsGuestString(Convert.ToBoolean(Eval("IsGuestAuthor"))) %></td>
            <td><%# ParseBlogDateOnList(Convert.ToString(Eval("BlogDateTime"))) %></td>
            <td><%# Eval("BlogTitle") %></td><td><%# Eval("Author") %></td><td><%# Eval("Theme") %></td>
            <td><%# Eval("Tag") %></td><td><%# Eval("Language") %></td>
        </tr></ItemTemplate>
    </asp:Repeater>
    </table>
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
