<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.CubFileCategoriesForm" %>
<%@ Register TagPrefix="cu" Namespace="Renmenex.ContentUpdate.UI.EditorControls" Assembly="RenmenexContentUpdateUIEditorCon" %>
<%@ Register TagPrefix="uc" TagName="CubFileCategories" Src="CubFileCategoriesControl.ascx" %>
<html>
<head runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
<h1 id="TitleLabel" runat="server"></h1>
<cu:TabBar ID="Tabbar" runat="server" />
<uc:CubFileCategories ID="FileCat1" runat="server" />
</form>
</body>
</html>
