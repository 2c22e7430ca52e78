<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.CategoriesControl" %>
<asp:Repeater ID="Category" runat="server"><ItemTemplate>
<div id="divCondition" runat="server"></div>
<asp:DataGrid ID="TopicGrid" runat="server" AutoGenerateColumns="false" Visible="false"><Columns>
<asp:BoundColumn DataField="Topic" />
<asp:TemplateColumn /><asp:TemplateColumn />
<asp:BoundColumn DataField="categories_topics_id" Visible="false" />
<asp:BoundColumn DataField="checked" Visible="false" />
<asp:BoundColumn DataField="visible" Visible="false" />
</Columns></asp:DataGrid>
</ItemTemplate></asp:Repeater>
