<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.LockedObjects" %>
<%@ Register TagPrefix="cu" Namespace="Renmenex.ContentUpdate.UI.EditorControls" Assembly="RenmenexContentUpdateUIEditorCon" %>
<%@ Register TagPrefix="uc" TagName="LockedObjects" Src="UCLockedObjects.ascx" %>
<html>
<head><title></title></head>
<body>
<form id="form1" runat="server">
    <h1 id="TitleLabel" runat="server"></h1>
    <cu:TabBar ID="Tabbar" runat="server" />
    <uc:LockedObjects ID="UCLockedObjects" runat="server" />
</form>
</body>
</html>
