<%@ Page AutoEventWireup="false" EnableEventValidation="false" Inherits="Renmenex.ContentUpdate.UI.ArchiveNewsletter" %>
<html>
<head id="Head1" runat="server"><title></title></head>
<body>
<form id="Form1" runat="server">
    <span id="TitleLabel" runat="server"></span>
    <asp:Label ID="TabLabel" runat="server" />
    <span id="TitlePartLabel" runat="server"></span>
    <div id="FolderEntry" runat="server">
        <asp:Label ID="FolderLabel" runat="server" />
        <asp:DropDownList ID="FolderDropDownList" runat="server" />
    </div>
    <asp:Label ID="FileNameLabel" runat="server" />
    <asp:TextBox ID="FileNameTextBox" runat="server" />
    <asp:Label ID="DateLabel" runat="server" />
    <asp:DropDownList ID="DateFromDropDownList" runat="server" />
    <asp:DropDownList ID="DateToDropDownList" runat="server" />
    <asp:Button ID="SearchButton" runat="server" />
    <div id="ResultInfo" runat="server"></div>
    <asp:Literal ID="ResultTextLiteral" runat="server" />
    <asp:Literal ID="ResultValueLiteral" runat="server" />
    <asp:GridView ID="NewsletterGrid" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
        <Columns>
            <asp:BoundField SortExpression="0 Caption" />
            <asp:BoundField SortExpression="1 CreateDate" />
            <asp:BoundField />
        </Columns>
    </asp:GridView>
    <div id="ContainerInfoPanel" runat="server"></div>
</form>
</body>
</html>
