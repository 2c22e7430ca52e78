<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.StatisticUI.Tools.STAT.controls.ListStatsRunning" %>
<h2 id="StatisticsProducedHisLabel" runat="server"></h2>
<h3 id="ListCurStatisticsLabel" runat="server"></h3>
<p><asp:Literal ID="StstisticNotice" runat="server" /></p>
<asp:LinkButton ID="btnMyOwn" runat="server" OnClick="btnMyOwn_Click" /> | <asp:LinkButton ID="btnAll" runat="server" OnClick="btnAll_Click" />
<asp:LinkButton ID="btnSearch" runat="server" OnClick="btnSearch_Click" />
<asp:GridView ID="gvStatsDef" runat="server" AutoGenerateColumns="false" OnRowDataBound="gvStatsDef_RowDataBound">
    <Columns>
        <asp:TemplateField><ItemTemplate><asp:ImageButton ID="btnDelete" runat="server" ImageUrl="../img/STAT/delete.gif" AlternateText="x" CommandArgument='<%# Eval("STAT_Data_Statistic_Id") %>' OnClick="btnDelete_Click" /></ItemTemplate></asp:TemplateField>
        <asp:BoundField DataField="STAT_Data_Statistic_Id" />
        <asp:TemplateField><ItemTemplate><a href="#" class="statInfoToggle" data-id='<%# Eval("STAT_Data_Statistic_Id") %>'>i</a></ItemTemplate></asp:TemplateField>
        <asp:BoundField DataField="StatisticDescription" />
        <asp:BoundField DataField="StatisticTitle" />
        <asp:BoundField DataField="StatisticName" />
        <asp:BoundField DataField="StatisicGroup" />
        <asp:BoundField DataField="Creator" />
        <asp:BoundField DataField="Date_Start" DataFormatString="{0:dd.MM.yyyy HH:mm}" />
    </Columns>
</asp:GridView>
<asp:PlaceHolder ID="plhInfo" runat="server" />
<div id="divBottomSearch" runat="server"><asp:LinkButton ID="btnSearch2" runat="server" OnClick="btnSearch_Click" /></div>
<asp:Panel ID="pnlComfirmDelete" runat="server" Visible="false">
    <asp:Label ID="lblConfirmDelete" runat="server" />
    <asp:ImageButton ID="ImageButton4" runat="server" ImageUrl="../img/STAT/close.gif" AlternateText="x" OnClick="btnComfirmDelete_Cancel_Click" />
    <p><asp:Literal ID="lblConfirmDeleteEntry" runat="server" /></p>
    <asp:Button ID="btnComfirmDelete_Delete" runat="server" OnClick="btnComfirmDelete_Delete_Click" />
    <asp:Button ID="btnComfirmDelete_Cancel" runat="server" OnClick="btnComfirmDelete_Cancel_Click" />
</asp:Panel>
