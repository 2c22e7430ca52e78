<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.StatisticUI.StartPage" %>
<%@ Register TagPrefix="stat" TagName="StartStats" Src="StartStats.ascx" %>
<%@ Register TagPrefix="stat" TagName="StatSelection" Src="UCStatSelection.ascx" %>
<%@ Register TagPrefix="stat" TagName="StatRights" Src="StatRights.ascx" %>
<html>
<head runat="server"><title></title>
<script type="text/javascript">function popupWindow(msg) { alert(msg.replace(/<br \/>/g, '\n')); }</script>
</head>
<body>
<form id="form1" runat="server">
    <a id="lbStat" runat="server" href="ListStats.aspx"></a> &gt; <a id="lbStatStart" runat="server" href="StartPage.aspx"></a>
    <h1 id="lbStatH1" runat="server"></h1>
    <fieldset><legend id="lbStatStartLegend" runat="server"></legend>
    <table><tr>
        <td><a id="lbStatDef" runat="server" href="StartPage.aspx"></a></td>
        <td id="tabSelection" runat="server"><a id="lbStatSelection" runat="server" href="#StatSelection"></a></td>
        <td id="tabRights" runat="server"><asp:Literal ID="ltTabRights" runat="server" /></td>
    </tr></table>
    <stat:StartStats ID="StartStats1" runat="server" />
    <div id="StatSelection"><stat:StatSelection ID="StatSelection1" runat="server" /></div>
    <stat:StatRights ID="StatRights1" runat="server" />
    </fieldset>
    <div id="footer" runat="server"></div>
</form>
</body>
</html>
