<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.CubImageCategoriesForm" %>
<%@ Register TagPrefix="cu" Namespace="Renmenex.ContentUpdate.UI.EditorControls" Assembly="RenmenexContentUpdateUIEditorCon" %>
<%@ Register TagPrefix="uc" TagName="CubImageCategories" Src="CubImageCategoriesControl.ascx" %>
<html>
<head runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
<h1 id="TitleLabel" runat="server"></h1>
<cu:TabBar ID="Tabbar" runat="server" />
<uc:CubImageCategories ID="ImageCat1" runat="server" />
</form>
</body>
</html>
