<%@ Control Language="C#" AutoEventWireup="true" Inherits="infocontrols_CategoryOverview" %>
<script type="text/javascript">
function SetCategory(id) {
    var f = document.getElementById('<asp:Literal ID="ScriptLiteral" runat="server" />');
    var v = f.value || '?';
    f.value = v.indexOf('?' + id + '?') >= 0 ? v.replace('?' + id + '?', '?') : v + id + '?';
}
</script>
<input type="hidden" id="SelectedValues" runat="server" />
<asp:Repeater ID="CatR" runat="server" OnItemDataBound="CategoryRepeater_ItemDataBound" OnItemCommand="RepeaterCommand" OnDataBinding="CategoryRepeater_DataBinding">
    <HeaderTemplate><ul></HeaderTemplate>
    <ItemTemplate><li><asp:CheckBox ID="SelBox" runat="server" /><asp:ImageButton ID="SelBut" runat="server" CommandName="SelectButton" ImageUrl="~/tool/img/select.gif" CausesValidation="false" />
        <asp:Literal ID="CategoryLiteral" runat="server" />
        <asp:Repeater ID="CatR" runat="server" OnItemDataBound="CategoryRepeater_ItemDataBound" OnItemCommand="RepeaterCommand">
        <HeaderTemplate><ul></HeaderTemplate>
        <ItemTemplate><li><asp:CheckBox ID="SelBox" runat="server" /><asp:ImageButton ID="SelBut" runat="server" CommandName="SelectButton" ImageUrl="~/tool/img/select.gif" CausesValidation="false" />
            <asp:Literal ID="CategoryLiteral" runat="server" />
            <asp:Repeater ID="CatR" runat="server" OnItemDataBound="CategoryRepeater_ItemDataBound" OnItemCommand="RepeaterCommand">
            <HeaderTemplate><ul></HeaderTemplate>
            <ItemTemplate><li><asp:CheckBox ID="SelBox" runat="server" /><asp:ImageButton ID="SelBut" runat="server" CommandName="SelectButton" ImageUrl="~/tool/img/select.gif" CausesValidation="false" />
                <asp:Literal ID="CategoryLiteral" runat="server" />
                <asp:Repeater ID="CatR" runat="server" /></li></ItemTemplate>
            <FooterTemplate></ul></FooterTemplate>
            </asp:Repeater></li></ItemTemplate>
        <FooterTemplate></ul></FooterTemplate>
        </asp:Repeater></li></ItemTemplate>
    <FooterTemplate></ul></FooterTemplate>
    </asp:Repeater>
