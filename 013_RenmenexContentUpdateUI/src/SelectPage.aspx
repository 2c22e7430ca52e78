<%@ Page AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.SelectPage" %>
<%@ Register TagPrefix="cu" Namespace="Renmenex.ContentUpdate.UI.EditorControls" Assembly="RenmenexContentUpdateUIEditorCon" %>
<html>
<head id="Head1" runat="server"><title></title>
<script type="text/javascript" src="js/cu.js"></script>
<%-- jQuery and jQuery UI (Debian's, served at /javascript/): the workflow task forms' calendars (005 ProcessBase) --%>
<link rel="stylesheet" href="/javascript/jquery-ui/themes/base/all.css" />
<script type="text/javascript" src="/javascript/jquery/jquery.min.js"></script>
<script type="text/javascript" src="/javascript/jquery-ui/jquery-ui.min.js"></script>
</head>
<body>
<form id="form1" runat="server">
    <span id="TitleLabel" runat="server"></span>
    <asp:Label ID="TabLabel" runat="server" />
    <fieldset id="AddPageFieldset" runat="server">
        <legend id="AddLegend" runat="server"></legend>
        <label id="AddDropDownLabel" runat="server"></label>
        <asp:DropDownList ID="AddDropDown" runat="server" AutoPostBack="true" />
        <label id="AddTextBoxLabel" runat="server"></label>
        <asp:TextBox ID="AddTextBox" runat="server" />
    </fieldset>
    <cu:WorkflowEditor ID="wfeditor" runat="server" Visible="false" />
    <asp:Button ID="CancelButton" runat="server" Visible="false" />
    <asp:Button ID="AddButton" runat="server" />
</form>
</body>
</html>
