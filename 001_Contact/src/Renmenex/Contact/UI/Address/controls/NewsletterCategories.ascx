<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.controls.NewsletterCategories" %>
<%= HiddenFields %>
<div <asp:Literal ID="VisibleLiteral" runat="server" />>
    <asp:Panel ID="pnlPage" runat="server">
        <input type="checkbox" name="bequeathcheckbox" value="1" <%= DisabledBlockCategoryInheritance %> /> <span id="bequeaththispagelabel" runat="server"></span>
        <input type="checkbox" name="bequeathcheckbox" value="2" <%= DisabledBlockCategoryInheritance %> /> <span id="bequeathsubpagelabel" runat="server"></span>
    </asp:Panel>
    <asp:Panel ID="pnlChildEntry" runat="server">
        <input type="checkbox" name="bequeathcheckbox" value="3" <%= DisabledBlockCategoryInheritance %> /> <span id="bequeathchildentrylabel" runat="server"></span>
    </asp:Panel>
</div>
<asp:Repeater ID="Category" runat="server">
    <ItemTemplate>
        <div id="divCondition" runat="server"><div id="AndOrDiv" runat="server"></div><h3 id="HeaderItem" runat="server"></h3></div>
        <asp:DataGrid ID="TopicGrid" runat="server" AutoGenerateColumns="false" Visible="false">
            <Columns>
                <asp:BoundColumn DataField="Topic" />
                <asp:BoundColumn />
                <asp:BoundColumn />
                <asp:BoundColumn DataField="categories_topics_id" Visible="false" />
                <asp:BoundColumn DataField="checked" Visible="false" />
                <asp:BoundColumn DataField="visible" Visible="false" />
            </Columns>
        </asp:DataGrid>
    </ItemTemplate>
</asp:Repeater>
