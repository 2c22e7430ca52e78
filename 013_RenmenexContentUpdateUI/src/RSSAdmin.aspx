<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.RSSAdmin" %>
<html>
<head><title></title>
<script type="text/javascript">
function preview(file, id, lang, web) { window.open('RSS.aspx?Page_id=' + id + '&Lang=' + lang + '&WebID=' + web); }
</script>
</head>
<body>
<form id="Form1" runat="server">
    <asp:Literal ID="TabLiteral" runat="server" />
    <fieldset><legend id="RSSPathLegend" runat="server"><asp:Literal ID="FeedPropertiesLiteral" runat="server" /></legend>
        <asp:Literal ID="PropertyLiteral" runat="server" />
        <label id="CaptionLabel" runat="server"></label> <asp:TextBox ID="CaptionTextBox" runat="server" /><br />
        <label id="LinkLabel" runat="server"></label> <asp:TextBox ID="LinkTextBox" runat="server" /><br />
        <label id="DescriptionLabel" runat="server"></label> <asp:TextBox ID="DescriptionTextBox" runat="server" /><br />
        <label id="CopyrightLabel" runat="server"></label> <asp:TextBox ID="CopyrightTextBox" runat="server" /><br />
        <label id="AuthorLabel" runat="server"></label><label id="AutorLabel" runat="server"></label> <asp:TextBox ID="AuthorTextBox" runat="server" /><br />
        <label id="ImageURLLabel" runat="server"></label> <asp:TextBox ID="ImageURLTextBox" runat="server" /><br />
        <label id="FileNameLabel" runat="server"></label> <asp:TextBox ID="FileNameTextBox" runat="server" />
    </fieldset>
    <fieldset><legend><asp:Literal ID="ItemPropertiesLiteral" runat="server" /></legend>
        <h3><asp:Literal ID="ItemCategoryLiteral" runat="server" /></h3>
        <label id="ItemCategoryLabel" runat="server"></label> <asp:DropDownList ID="ItemCategoryDropDown" runat="server" AutoPostBack="true" />
        <asp:Literal ID="ltrCategoryValueDropDown" runat="server" />
        <h3><asp:Literal ID="ItemTitleLiteral" runat="server" /></h3>
        <label id="ItemTitleLabel" runat="server"></label> <asp:DropDownList ID="ItemTitleDropDown" runat="server" />
        <h3><asp:Literal ID="ItemDescriptionLiteral" runat="server" /></h3>
        <%= strDescription %>
        <h3><asp:Literal ID="ItemLinkLiteral" runat="server" /></h3>
        <label id="ItemLinkLabel" runat="server"></label> <asp:DropDownList ID="ItemLinkDropDown" runat="server" />
        <h3><asp:Literal ID="ItemDateLiteral" runat="server" /></h3>
        <label id="ItemDateLabel" runat="server"></label> <asp:DropDownList ID="ItemDateDropDown" runat="server" />
        <h3><asp:Literal ID="ItemAuthorLiteral" runat="server" /></h3>
        <label id="ItemAuthorLabel" runat="server"></label> <asp:DropDownList ID="ItemAuthorDropDown" runat="server" />
        <h3><asp:Literal ID="ItemOutputCategoryLiteral" runat="server" /></h3>
        <%= strOutputCategory %>
    </fieldset>
    <asp:Button ID="SaveButton" runat="server" /> <input type="button" id="PreviewSubmit" runat="server" />
    <asp:Literal ID="ContainerInfo" runat="server" />
</form>
</body>
</html>
