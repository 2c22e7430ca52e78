<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.tool.Address.AssignedContactProductCategories" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>AssignedContactProductCategories</title></head>
<body>
    <form id="form1" runat="server">
        <asp:Repeater ID="RemovableCatRepeater" runat="server" OnItemDataBound="BindRemovableCategories">
            <ItemTemplate>
                <span id="CatLabel" runat="server"></span>
                <asp:Repeater ID="AddableCatRepeater" runat="server" OnItemDataBound="BindRemovableCategories">
                    <ItemTemplate><a id="CatLink" runat="server"></a></ItemTemplate>
                </asp:Repeater>
            </ItemTemplate>
        </asp:Repeater>
    </form>
</body>
</html>
