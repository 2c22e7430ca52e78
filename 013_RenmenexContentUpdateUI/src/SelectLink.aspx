<%@ Page AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.SelectLink" %>
<html>
<head id="Head1" runat="server"><title></title>
<script type="text/javascript" src="js/cu.js"></script>
</head>
<body>
<form id="form1" runat="server">
    <asp:Literal ID="LinkId" runat="server" />
    <asp:Literal ID="LinkText" runat="server" />
    <asp:Literal ID="ActiveTabLiteral" runat="server" />
    <div id="Validation" runat="server">
        <div id="MessageText" runat="server"></div>
    </div>
    <label id="LegendLabel" runat="server"></label>
    <label id="OriginLabel" runat="server"></label>
    <asp:RadioButton ID="InternRadioButton" runat="server" GroupName="LinkType" AutoPostBack="true" />
    <label id="InternLabel" runat="server"></label>
    <asp:RadioButton ID="ExternRadiobutton" runat="server" GroupName="LinkType" AutoPostBack="true" />
    <label id="ExternLabel" runat="server"></label>
    <label id="CaptionLabel" runat="server"></label>
    <asp:TextBox ID="CaptionTextBox" runat="server" />
    <div id="URLDiv" runat="server">
        <label id="URLLabel" runat="server"></label>
        <asp:TextBox ID="URLTextBox" runat="server" />
    </div>
    <div id="PageDiv" runat="server">
        <label id="PageLabel" runat="server"></label>
        <asp:TextBox ID="PageCaption" runat="server" />
    </div>
    <label id="TargetLabel" runat="server"></label>
    <asp:DropDownList ID="TargetDropDown" runat="server" />
    <asp:TextBox ID="TargetTextBox" runat="server" />
    <asp:Button ID="SaveButton" runat="server" />
    <asp:Button ID="DeleteButton" runat="server" />
    <input type="button" id="CloseButton" runat="server" />
    <input type="button" id="UrlPreviewButton" runat="server" />
    <iframe id="ExplorerIFrame" runat="server"></iframe>
    <input type="hidden" id="PreviewURL" runat="server" />
    <input type="hidden" id="PageID" runat="server" />
    <asp:Label ID="message" runat="server" />
    <input type="button" id="Save" runat="server" />
    <asp:Literal ID="TitleLiteral" runat="server" />
    <span id="Legend1" runat="server"></span>
    <asp:TextBox ID="PageTextBox" runat="server" />
    <input type="button" id="PagePreviewButton" runat="server" />
</form>
</body>
</html>
