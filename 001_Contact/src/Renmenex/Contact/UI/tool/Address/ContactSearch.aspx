<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.tool.Address.ContactSearch" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ContactSearch</title></head>
<body>
    <form id="form1" runat="server">
        <h1 id="TitleLabel" runat="server"></h1>
        <asp:Literal ID="TabLiteral" runat="server" />
        <asp:Label ID="ErrorLabel" runat="server" />
        <asp:Label ID="SerialLabel" runat="server" /> <asp:TextBox ID="SerialTextBox" runat="server" />
        <asp:Label ID="LicenceLabel" runat="server" /> <asp:TextBox ID="LicenceTextBox" runat="server" />
        <asp:Label ID="CommentLabel" runat="server" /> <asp:TextBox ID="CommentTextBox" runat="server" />
        <asp:Button ID="SearchButton" runat="server" OnClick="SearchButton_Click" />
        <asp:GridView ID="CompaniesGrid" runat="server" AutoGenerateColumns="false" OnSelectedIndexChanged="CompaniesGrid_SelectedIndexChanged">
            <Columns><asp:BoundField DataField="Company" /><asp:BoundField DataField="Address1" /><asp:BoundField DataField="City" /><asp:CommandField ShowSelectButton="true" /></Columns>
        </asp:GridView>
        <asp:GridView ID="PeopleGrid" runat="server" AutoGenerateColumns="false" OnSelectedIndexChanged="PeopleGrid_SelectedIndexChanged">
            <Columns><asp:BoundField DataField="SurName" /><asp:BoundField DataField="FirstName" /><asp:BoundField DataField="City" /><asp:BoundField DataField="Email" /><asp:CommandField ShowSelectButton="true" /></Columns>
        </asp:GridView>
    </form>
</body>
</html>
