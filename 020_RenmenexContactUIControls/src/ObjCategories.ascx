<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Controls.ObjCategories" %>
<script type="text/javascript">
// a topic offered in several languages is posted (its box catN, hidden) while one of its language boxes (class cat_N)
// is checked
function checkParentCat(box, className) {
    var topic = document.getElementById('cat' + className.substring(4)), boxes = document.getElementsByTagName('input'), any = false;
    for (var i = 0; i < boxes.length; i++) if (boxes[i] != topic && boxes[i].className == className && boxes[i].checked) any = true;
    if (topic) topic.checked = any;
}
</script>
<asp:Repeater ID="CategoriesRepeater" runat="server" OnItemDataBound="CategoriesRepeater_ItemDataBound">
<ItemTemplate>
<asp:Literal ID="CategoryTitle" runat="server" />
<asp:Literal ID="CategoryClassOL" runat="server" />
<asp:Repeater ID="TopicsRepeaterLevel1" runat="server" OnItemDataBound="TopicsRepeaterLevel1_ItemDataBound">
<ItemTemplate>
<asp:Literal ID="Topic1" runat="server" /><asp:Literal ID="TopicTitle1" runat="server" /><asp:Literal ID="Topic1Text" runat="server" /><asp:Literal ID="TopicHiddenLevel1" runat="server" /><asp:Literal ID="ltRadioClass" runat="server" />
<asp:Repeater ID="RepeaterListLanguages" runat="server" OnItemDataBound="RepeaterListLanguages_ItemDataBound">
<ItemTemplate><asp:Literal ID="Topic2" runat="server" /></ItemTemplate>
</asp:Repeater>
<asp:Repeater ID="TopicsRepeaterLevel2" runat="server" OnItemDataBound="TopicsRepeaterLevel2_ItemDataBound">
<ItemTemplate>
<asp:Literal ID="Topic2" runat="server" /><asp:Literal ID="TopicTitle2" runat="server" /><asp:Literal ID="Topic2Text" runat="server" /><asp:Literal ID="TopicHiddenLevel2" runat="server" />
<asp:Repeater ID="RepeaterListLanguagesLevel2" runat="server" OnItemDataBound="RepeaterListLanguages_ItemDataBound">
<ItemTemplate><asp:Literal ID="Topic2" runat="server" /></ItemTemplate>
</asp:Repeater>
</ItemTemplate>
</asp:Repeater>
</ItemTemplate>
</asp:Repeater>
<asp:Literal ID="CategoryClassOLEndling" runat="server" />
</ItemTemplate>
</asp:Repeater>
<asp:Repeater ID="HiddenTopicRepeater" runat="server" OnItemDataBound="HiddenTopicRepeater_ItemDataBound">
<ItemTemplate><asp:Literal ID="HiddenTopic" runat="server" /></ItemTemplate>
</asp:Repeater>
