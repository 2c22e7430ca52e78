<%@ Control Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.tool_FileFtpUpload" %>
<asp:UpdatePanel ID="UploadFtpPanel" runat="server" UpdateMode="Conditional"><ContentTemplate>
<div id="UploadFtpDiv" runat="server" visible="false">
<h3 id="UploadTitleHeader" runat="server"></h3>
<div id="UploadHeaderPart" runat="server"><span id="UploadTitle" runat="server"></span><asp:ImageButton ID="UploadCloseImage" runat="server" ImageUrl="img/close.gif" /></div>
<asp:Literal ID="HelpLiteral" runat="server" />
<fieldset id="CategoriesFieldSet" runat="server"><legend id="Legend1" runat="server"></legend>
<asp:Label ID="NewCategoryLabel" runat="server" /> <asp:TextBox ID="NewCategoryTextBox" runat="server" />
<asp:Repeater ID="CategoriesList" runat="server" OnItemDataBound="CategoriesList_ItemDataBound">
<ItemTemplate><input id="CategoriesBox" type="checkbox" runat="server" /><span id="CategoryLabel" runat="server"></span><br /></ItemTemplate>
</asp:Repeater>
</fieldset>
<div id="LogDiv" runat="server"></div>
<asp:Button ID="SaveButton" runat="server" /> <asp:Button ID="CancelButton" runat="server" /> <input id="ClientCancelButton" type="button" runat="server" visible="false" />
</div>
</ContentTemplate></asp:UpdatePanel>
