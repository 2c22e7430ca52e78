<%@ Control Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.tool_ImageCategoriesManager" %>
<%@ Register TagPrefix="uc" TagName="FtpUpload" Src="tool_FileFtpUpload.ascx" %>
<asp:UpdatePanel ID="CategoriesListPanel" runat="server" UpdateMode="Conditional"><ContentTemplate>
<h3 id="FolderHeader" runat="server"></h3>
<asp:TreeView ID="DirectoriesTreeView" runat="server" />
<h3 id="CategoriesHeader" runat="server"></h3>
<asp:Repeater ID="CategoriesList" runat="server" OnItemDataBound="CategoriesList_ItemDataBound">
<ItemTemplate><input id="CategoriesBox" type="checkbox" runat="server" /><span id="CategoryLabel" runat="server"></span><br /></ItemTemplate>
</asp:Repeater>
<asp:Label ID="output" runat="server" />
</ContentTemplate></asp:UpdatePanel>
<asp:UpdatePanel ID="ImageListPanel" runat="server" UpdateMode="Conditional"><ContentTemplate>
<h3 id="ImagesHeader" runat="server"></h3>
<div id="IconBar" runat="server" visible="false">
<asp:DropDownList ID="ShowFilterDropDownList" runat="server" />
<asp:Button ID="ShowImagesButton" runat="server" OnClick="ShowImagesButton_Click" />
<asp:Button ID="ImageUploadButton" runat="server" OnClick="ImageUploadButton_Click" />
</div>
<asp:Literal ID="SelectedImage" runat="server" />
<div id="ImageList" runat="server">
<asp:Repeater ID="Imagerepeater" runat="server" OnItemDataBound="Imagerepeater_ItemDataBound">
<HeaderTemplate></HeaderTemplate>
<ItemTemplate><div runat="server" class="imglistCategories"><input id="ImageBox" type="checkbox" runat="server" /><asp:LinkButton ID="linkbutton1" runat="server" OnClick="ImgLink_Click"><asp:Image ID="imgButton" runat="server" /></asp:LinkButton></div></ItemTemplate>
</asp:Repeater>
</div>
<asp:Button ID="SaveButton" runat="server" />
</ContentTemplate></asp:UpdatePanel>
<asp:UpdatePanel ID="DeleteButtonPanel" runat="server" UpdateMode="Conditional"><ContentTemplate><asp:Button ID="DeleteButton" runat="server" Visible="false" /></ContentTemplate></asp:UpdatePanel>
<asp:UpdatePanel ID="DeleteConfirmPanel" runat="server" UpdateMode="Conditional"><ContentTemplate>
<div id="DeletePanel" runat="server" visible="false">
<span id="DeleteTitleLabel" runat="server"></span><asp:ImageButton ID="DeleteCloseImageButton" runat="server" ImageUrl="img/close.gif" OnClick="DeleteImageCancelButton_Click" />
<p id="DeleteTextLabel" runat="server"></p>
<asp:Button ID="DeleteDeleteButton" runat="server" OnClick="DeleteDeleteButton_Click" /><asp:Button ID="DeleteCancelButton" runat="server" OnClick="DeleteCancelButton_Click" />
</div>
</ContentTemplate></asp:UpdatePanel>
<uc:FtpUpload ID="FtpUpload" runat="server" />
