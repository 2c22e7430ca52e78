<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.SelectWorkflow" %>
<%@ Register TagPrefix="uc" TagName="ObjectInfo" Src="controls/SecurityObjectInfo.ascx" %>
<html>
<head runat="server"><title></title></head>
<body>
<form id="Form1" runat="server">
    <uc:ObjectInfo ID="ObjectInfo1" runat="server" />
    <div id="TitleLabel" runat="server"></div>
    <asp:DataGrid ID="EventRoleGrid" runat="server" DataKeyField="RoleID">
        <Columns><asp:EditCommandColumn EditText="Edit" UpdateText="Save" CancelText="Cancel" /></Columns>
    </asp:DataGrid>
    <asp:CheckBox ID="InheritanceCheckBox" runat="server" />
</form>
</body>
</html>
