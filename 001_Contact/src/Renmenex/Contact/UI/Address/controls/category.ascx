<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.controls.FormCategories" %>
<%= HiddenFields %>
<div id="dimensionRelation" runat="server" visible="false">
    <asp:Literal ID="dimensionRelationLabel" runat="server" />
    <asp:RadioButton ID="rbDimensionOr" runat="server" GroupName="DimensionRelation" />
    <asp:RadioButton ID="rbDimensionAnd" runat="server" GroupName="DimensionRelation" />
    <asp:CheckBox ID="cbDimensionRelation" runat="server" />
</div>
<asp:Repeater ID="Category" runat="server">
    <ItemTemplate>
        <div id="divCondition" runat="server"></div>
        <asp:DataGrid ID="TopicGrid" runat="server" AutoGenerateColumns="false" Visible="false">
            <Columns>
                <asp:BoundColumn DataField="Topic" />
                <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="CatTopicVisibleID" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="CatTopicID" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="categories_topics_id" Visible="false" />
                <asp:BoundColumn DataField="checked" Visible="false" />
                <asp:BoundColumn DataField="visible" Visible="false" />
                <asp:BoundColumn DataField="mandatory" Visible="false" />
                <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="CatTopicMandatory" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkLockVisible" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkPasswordCheck" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkLoginCheck" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </ItemTemplate>
</asp:Repeater>
