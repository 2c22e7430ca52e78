<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.SelectionBasis" %>
<%@ Register TagPrefix="uc" TagName="ObjectInfo" Src="controls/SecurityObjectInfo.ascx" %>
<%@ Register TagPrefix="uc" TagName="SelectionBasisControl" Src="SelectionBasisControl.ascx" %>
<html>
<head runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
    <uc:ObjectInfo ID="ObjectInfo1" runat="server" />
    <uc:SelectionBasisControl ID="AddressControl1" runat="server" />
</form>
</body>
</html>
