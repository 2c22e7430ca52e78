<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.StatisticUI.Tools.ListStats" %>
<%@ Register TagPrefix="stat" TagName="ListStatsOverview" Src="controls/ListStatsOverview.ascx" %>
<%@ Register TagPrefix="stat" TagName="ListStatsRunning" Src="controls/ListStatsRunning.ascx" %>
<html>
<head id="Head1" runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
    <a id="lbStat" runat="server" href="ListStats.aspx"></a> &gt; <a id="lbStatStart" runat="server" href="StartPage.aspx"></a>
    <h1 id="lbStatH1" runat="server"></h1>
    <fieldset><legend id="lbStatStartLegend" runat="server"></legend>
    <table><tr>
        <td><a id="lbStatDef" runat="server" href="#ListStatsRunning"></a></td>
        <td id="tabSelection" runat="server"><a id="lbStatSelection" runat="server" href="#ListStatsOverview"></a></td>
    </tr></table>
    <div id="ListStatsOverview"><stat:ListStatsOverview ID="ListStatsOverview1" runat="server" /></div>
    <div id="ListStatsRunning"><stat:ListStatsRunning ID="ListStatsRunning1" runat="server" /></div>
    </fieldset>
    <div id="footer" runat="server"></div>
</form>
</body>
</html>
