<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.tool.Address.controls.ContactProductCategoriesControl" %>
<script type="text/javascript">
    function AddCategory(id) {
        document.getElementById('AssignedFrame').src = 'AssignedContactProductCategories.aspx?cid=<asp:Literal ID="contactidliteral" runat="server" />&add=' + id + '&lang=<asp:Literal ID="languageliteral" runat="server" />';
    }
</script>
<h2 id="TitleLabel" runat="server"></h2>
<h3 id="AddKatTitle" runat="server"></h3>
<asp:Repeater ID="AddableCatRepeater" runat="server" OnItemDataBound="BindCategories">
    <ItemTemplate>
        <span id="CatLabel" runat="server"></span>
        <asp:Repeater ID="AddableCatRepeater" runat="server" OnItemDataBound="BindCategories">
            <ItemTemplate><a id="CatAddLink" runat="server"></a></ItemTemplate>
        </asp:Repeater>
    </ItemTemplate>
</asp:Repeater>
<h3 id="RemoveKatTitle" runat="server"></h3>
<iframe id="AssignedFrame" src="<asp:Literal ID="FrameSrc" runat="server" />"></iframe>
