<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.ContactCategories" %>
<%@ Register TagPrefix="uc" TagName="TabBar" Src="controls/TabBar.ascx" %>
<%@ Register TagPrefix="uc" TagName="ContactCategories" Src="controls/ContactCategories.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ContactCategories</title>
<%-- jQuery and jQuery UI (Debian's, served at /javascript/): the calendars of a topic's validity (controls/ContactCategories) --%>
<link rel="stylesheet" href="/javascript/jquery-ui/themes/base/all.css" />
<script type="text/javascript" src="/javascript/jquery/jquery.min.js"></script>
<script type="text/javascript" src="/javascript/jquery-ui/jquery-ui.min.js"></script>
</head>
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
