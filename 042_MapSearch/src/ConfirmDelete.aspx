<%@ Page Language="C#" AutoEventWireup="true" Inherits="MapSearch.ConfirmDelete" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>MapSearch</title></head>
<body>
<form id="form1" runat="server">
<h1><asp:Label ID="MapSearchTitleLabel" runat="server" /></h1>
<p><asp:Label ID="LabelCategories" runat="server" /></p>
<asp:CheckBox ID="CheckBoxKat0" runat="server" /> <asp:CheckBox ID="CheckBoxKat1" runat="server" /> <asp:CheckBox ID="CheckBoxKat2" runat="server" />
<asp:CheckBox ID="CheckBoxKat3" runat="server" /> <asp:CheckBox ID="CheckBoxKat4" runat="server" /> <asp:CheckBox ID="CheckBoxKat5" runat="server" />
<p><asp:Button ID="ButtonDelete" runat="server" OnClick="ButtonDelete_Click" /> <asp:Button ID="ButtonAbort" runat="server" OnClick="ButtonAbort_Click" /></p>
<div id="FinalConfirm" runat="server">
<p><asp:Label ID="LabelConfirmDelete" runat="server" /></p>
<asp:Button ID="ButtonDeleteFinal" runat="server" OnClick="ButtonDeleteFinal_Click" /> <asp:Button ID="ButtonAbortFinal" runat="server" OnClick="ButtonAbortFinal_Click" />
</div>
</form>
</body>
</html>
