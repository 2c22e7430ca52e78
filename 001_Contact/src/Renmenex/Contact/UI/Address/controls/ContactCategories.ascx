<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.controls.ContactCategories" %>
<style type="text/css">.TopicTextAdmin { display: none; }</style>
<script type="text/javascript">
// a topic's text (TopicText and the id of its topic) shows while the mouse is on its info icon; a click keeps it shown,
// a second hides it
function Show(id) { document.getElementById(id).style.display = 'block'; }
function Hide(id) { var text = document.getElementById(id); if (!text.pinned) text.style.display = 'none'; }
function ClickToShowHide(id) { var text = document.getElementById(id); text.pinned = !text.pinned; text.style.display = text.pinned ? 'block' : 'none'; }
</script>
<input type="hidden" id="hidContactID" runat="server" />
<input type="hidden" name="LangFormName" value="<%= LangFormName %>" />
<%= HiddenFields %>
<div <asp:Literal ID="VisibleLiteral" runat="server" />><input type="checkbox" name="bequeathcheckbox" /> <span id="bequeathlabel" runat="server"></span></div>
<asp:Repeater ID="Category" runat="server">
    <ItemTemplate>
        <h3 id="HeaderItem" runat="server"></h3>
        <div id="AndOrDiv" runat="server"></div>
        <div id="divCondition" runat="server"></div>
        <asp:DataGrid ID="TopicGrid" runat="server" AutoGenerateColumns="false">
            <Columns>
                <asp:TemplateColumn><ItemTemplate>
                    <asp:Literal ID="TopicTitle" runat="server" /><asp:Literal ID="TopicText" runat="server" />
                    <asp:Repeater ID="RepeaterListLanguages" runat="server" OnItemDataBound="RepeaterListLanguages_ItemDataBound">
                        <ItemTemplate><asp:Literal ID="Topic2" runat="server" /><asp:Literal ID="Topic2CheckBox" runat="server" /></ItemTemplate>
                    </asp:Repeater>
                    <asp:Literal ID="Right" runat="server" />
                </ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn /><asp:TemplateColumn />
                <asp:BoundColumn DataField="categories_topics_id" /><asp:BoundColumn DataField="checked" /><asp:BoundColumn DataField="visible" />
            </Columns>
        </asp:DataGrid>
    </ItemTemplate>
</asp:Repeater>
