<%@ Page AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.PartHistory" %>
<%@ Register TagPrefix="cu" Namespace="Renmenex.ContentUpdate.UI.EditorControls" Assembly="RenmenexContentUpdateUIEditorCon" %>
<html>
<head id="Head1" runat="server"><title></title>
<script type="text/javascript" src="js/cu.js"></script>
<%-- jQuery and jQuery UI (Debian's, served at /javascript/): the workflow task forms' calendars (005 ProcessBase) and the
survey questions' answer boxes (039 ContainerEditorHistory) --%>
<link rel="stylesheet" href="/javascript/jquery-ui/themes/base/all.css" />
<script type="text/javascript" src="/javascript/jquery/jquery.min.js"></script>
<script type="text/javascript" src="/javascript/jquery-ui/jquery-ui.min.js"></script>
</head>
<body>
<form id="form1" runat="server">
    <span id="TitleLabel" runat="server"></span>
    <asp:Button ID="btnChangeTimestamp" runat="server" OnClick="btnChangeTimestamp_Click" />
    <asp:Button ID="btnBack" runat="server" OnClick="btnBack_Click" />
    <input type="hidden" id="BackUrl" runat="server" />
    <asp:Literal ID="lblPartHistory" runat="server" />
    <asp:Label ID="lblPartName" runat="server" />
    <asp:Literal ID="lblLanguage" runat="server" />
    <asp:Literal ID="lblActiveLang" runat="server" />
    <asp:Literal ID="lblTimestampInfo" runat="server" />
    <cu:ContainerEditorHistory ID="MaskContainer1" runat="server" />
    <div id="InFrame" runat="server"></div>
    <asp:Panel ID="PartHistoryPanel" runat="server" Visible="false">
        <span id="ShowHistoryTitle" runat="server"></span>
        <label id="TimestampLabel" runat="server"></label>
        <asp:DropDownList ID="HistoryTimestampsDropDown" runat="server" />
        <asp:Button ID="btnShow" runat="server" OnClick="btnShow_Click" />
        <asp:Button ID="btnCloseShowHistoryPanel" runat="server" OnClick="btnClosePartHistory_Click" />
    </asp:Panel>
</form>
</body>
</html>
