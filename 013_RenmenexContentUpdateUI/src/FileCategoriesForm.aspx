<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.FileCategoriesForm" %>
<%@ Register TagPrefix="cu" Namespace="Renmenex.ContentUpdate.UI.EditorControls" Assembly="RenmenexContentUpdateUIEditorCon" %>
<%@ Register TagPrefix="uc" TagName="FileCategories" Src="tool_FilecategoriesControl.ascx" %>
<%@ Register TagPrefix="uc" TagName="ImageCategories" Src="tool_ImageCategoriesManager.ascx" %>
<html>
<head runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<h1 id="TitleLabel" runat="server"></h1>
<cu:TabBar ID="Tabbar" runat="server" />
<uc:FileCategories ID="filecategories1" runat="server" />
<uc:ImageCategories ID="imagecategories1" runat="server" />
<asp:UpdateProgress ID="ProgressPanel" runat="server"><ProgressTemplate>...</ProgressTemplate></asp:UpdateProgress>
</form>
</body>
</html>
