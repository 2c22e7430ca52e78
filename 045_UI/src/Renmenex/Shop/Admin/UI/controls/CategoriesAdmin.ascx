<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Shop.Admin.UI.controls_CategoriesAdmin" %>
<%@ Register TagPrefix="shop" TagName="CategoryOverview" Src="CategoryOverview.ascx" %>
<h2 id="CategoryHeader" runat="server"></h2>
<p><span id="CatNrLabel" runat="server"></span> <asp:Literal ID="CatNrLiteral" runat="server" /></p>
<p><asp:Label ID="CatNameLabel" runat="server" AssociatedControlID="CatNameTextBox" /> <asp:TextBox ID="CatNameTextBox" runat="server" /></p>
<p><asp:Label ID="StatusLabel" runat="server" AssociatedControlID="StatusDropDownList" /> <asp:DropDownList ID="StatusDropDownList" runat="server" /></p>
<p><asp:Label ID="ParentCategoryLabel" runat="server" AssociatedControlID="ParentCategoryTextBox" />
    <asp:TextBox ID="ParentCategoryTextBox" runat="server" ReadOnly="true" OnDataBinding="ParentCategoryTextBox_DataBinding" />
    <asp:TextBox ID="CatIDTextBox" runat="server" style="display:none" />
    <asp:ImageButton ID="ShowParentCategoriesPopUp" runat="server" ImageUrl="~/tool/img/select.gif" OnClick="ShowParentCategoriesPopUp_Click" /></p>
<p><asp:Label ID="LanguageLabel" runat="server" AssociatedControlID="LanguageDropDownList" />
    <asp:DropDownList ID="LanguageDropDownList" runat="server" AutoPostBack="true" OnSelectedIndexChanged="LanguageDropDownList_SelectedIndexChanged" /></p>
<p><asp:TextBox ID="CatTextTextBox" runat="server" TextMode="MultiLine" /></p>
<asp:Button ID="SaveButton" runat="server" OnClick="SaveButton_Click" />
<asp:Button ID="CancelButton" runat="server" OnClick="CancelButton_Click" />
<asp:Button ID="DeleteButton" runat="server" OnClick="DeleteButton_Click" />
<h3 id="CategoryOverviewLabel" runat="server"></h3>
<shop:CategoryOverview ID="CategoryOverviewControl" runat="server" />
<div id="CategoryPopUp" runat="server" visible="false" class="popup">
    <asp:Literal ID="CategoryPopUpTitle" runat="server" /> <asp:ImageButton ID="ParentCategoryClose" runat="server" ImageUrl="~/tool/img/close.gif" OnClick="ClosePopup_Click" />
    <shop:CategoryOverview ID="ParentCategoryOverviewControl" runat="server" />
</div>
<div id="DeletePopUp" runat="server" visible="false" class="popup">
    <asp:Literal ID="DeleteLiteral" runat="server" /> <asp:ImageButton ID="DeleteClose" runat="server" ImageUrl="~/tool/img/close.gif" OnClick="CloseDeletePopup_Click" />
    <p><asp:Literal ID="DeleteMessage" runat="server" /></p>
    <asp:Button ID="DeleteOKButton" runat="server" OnClick="DeleteOKButton_Click" />
    <asp:Button ID="DeleteCancelButton" runat="server" OnClick="DeleteCancelButton_Click" />
</div>
