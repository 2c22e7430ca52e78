<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.ContactCategories" %>
<%@ Register TagPrefix="uc" TagName="TabBar" Src="controls/TabBar.ascx" %>
<%@ Register TagPrefix="uc" TagName="ContactCategories" Src="controls/ContactCategories.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ContactCategories</title></head>
<body>
    <form id="FormCategories" runat="server">
        <h1 id="TitleLabel" runat="server"></h1>
        <uc:TabBar ID="TabBar1" runat="server" />
        <h2 id="HeaderItem" runat="server"></h2>
        <asp:DataGrid ID="MediaGrid" runat="server" AutoGenerateColumns="false" DataKeyField="media_id">
            <Columns>
                <asp:BoundColumn DataField="media" />
                <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="ckbMedia" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
        <uc:ContactCategories ID="ContactCategories1" runat="server" />
        <asp:Button ID="Save" runat="server" OnClick="Save_Click" />
    </form>
</body>
</html>
