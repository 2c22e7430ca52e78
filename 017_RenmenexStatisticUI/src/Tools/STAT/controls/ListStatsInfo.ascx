<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.StatisticUI.Tools.STAT.controls.ListStatsInfo" %>
<div id="divInfo" runat="server" class="statInfo">
    <ul>
        <li><label id="lblId" runat="server"></label> <span id="liId" runat="server"></span></li>
        <li><label id="lblStatsName" runat="server"></label> <span id="liStatsName" runat="server"></span></li>
        <li><label id="lblStatsGroup" runat="server"></label> <span id="liStatsGroup" runat="server"></span></li>
        <li><label id="lblStatsTitle" runat="server"></label> <span id="liStatsTitle" runat="server"></span></li>
        <li><label id="lblStatsDescription" runat="server"></label> <span id="liStatsDescription" runat="server"></span></li>
        <li><label id="lblStartedBy" runat="server"></label> <span id="liStartedBy" runat="server"></span></li>
        <li><label id="lblStartedDate" runat="server"></label> <span id="liStartedDate" runat="server"></span></li>
        <li><label id="lblEndDate" runat="server"></label> <span id="liEndDate" runat="server"></span></li>
    </ul>
    <h2 id="h2Selection" runat="server"></h2>
    <asp:Literal ID="liSelection" runat="server" />
</div>
