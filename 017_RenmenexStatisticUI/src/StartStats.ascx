<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.StatisticUI.StartStats" %>
<asp:HiddenField ID="CurrentStatID" runat="server" />
<h2 id="StatisticsSelectionLabelH2" runat="server"></h2>
<fieldset><legend id="StatisticsSelectionLabel" runat="server"></legend>
    <asp:TextBox ID="txtStatsName" runat="server" /> <asp:ImageButton ID="searchByName" runat="server" ImageUrl="../img/STAT/search.gif" OnClick="searchStart_Click" /><br />
    <span id="StatisticsGroupLabel" runat="server"></span> <asp:TextBox ID="txtStatsGroup" runat="server" /> <asp:ImageButton ID="searchByGroup" runat="server" ImageUrl="../img/STAT/search.gif" OnClick="searchStart_Click" /><br />
    <span id="CreatorLabel" runat="server"></span> <asp:TextBox ID="txtContact" runat="server" /> <asp:ImageButton ID="searchByContact" runat="server" ImageUrl="../img/STAT/search.gif" OnClick="searchStart_Click" /><br />
    <span id="AddedLabel" runat="server"></span> <asp:TextBox ID="txtCreatedDate" runat="server" /> <asp:ImageButton ID="searchByCreatedDate" runat="server" ImageUrl="../img/STAT/search.gif" OnClick="searchStart_Click" />
</fieldset>
<fieldset><legend id="StatisticsPropertiesLabel" runat="server"></legend>
    <span id="StatisticsTitleLabel" runat="server"></span> <asp:TextBox ID="txtStatTitleStart" runat="server" />
    <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="txtStatTitleStart" ValidationGroup="StartStats" Text="*" /><br />
    <span id="DesNoteLabel" runat="server"></span> <asp:TextBox ID="txtStatNote" runat="server" TextMode="MultiLine" /><br />
    <span id="OutputTypeLabel" runat="server"></span> <asp:DropDownList ID="ddlFileType" runat="server" /><br />
    <span id="NotificationLabel" runat="server"></span> <asp:CheckBox ID="cboSwitch" runat="server" />
    <asp:Literal ID="lbNoticeTo" runat="server" /> <asp:TextBox ID="txtRecipients" runat="server" /><br />
    <asp:Button ID="btnGenerate" runat="server" Text="OK" ValidationGroup="StartStats" OnClick="btnGenerate_Click" />
    <asp:Button ID="btnClose" runat="server" Text="X" CausesValidation="false" OnClick="btnClose_Click" />
    <asp:Button ID="btnReset" runat="server" Text="Reset" CausesValidation="false" OnClick="btnReset_Click" />
</fieldset>
<div id="result" runat="server" visible="false">
    <asp:ImageButton ID="btnCloseSearchX" runat="server" ImageUrl="../img/STAT/close.gif" OnClick="btnCloseSearch_Click" />
    <h3 id="SearchStatisticsLabel" runat="server"></h3>
    <asp:LinkButton ID="btnSearch" runat="server" />
    <asp:GridView ID="gvStatsDef" runat="server" DataSourceID="odsStats" AutoGenerateColumns="false" AllowPaging="true" PageSize="10"
        OnRowDataBound="gvStatsDef_RowDataBound" OnSelectedIndexChanged="gvStatsDef_SelectedIndexChanged"
        OnPreRender="gvStatsDef_PreRender" OnRowCreated="gvStatsDef_RowCreated">
        <Columns>
            <asp:ButtonField CommandName="Select" Text="&raquo;" />
            <asp:BoundField DataField="StatisticName" />
            <asp:BoundField DataField="StatisicGroup" />
            <asp:BoundField DataField="Creator" />
            <asp:BoundField DataField="Date_Created" DataFormatString="{0:dd.MM.yyyy}" />
        </Columns>
    </asp:GridView>
    <asp:PlaceHolder ID="phdDataEmpty" runat="server">-</asp:PlaceHolder>
    <asp:LinkButton ID="btnSearch3" runat="server" /> <asp:LinkButton ID="btnSearch2" runat="server" />
    <asp:Button ID="btnCloseSearch" runat="server" Text="X" CausesValidation="false" OnClick="btnCloseSearch_Click" />
</div>
<asp:ObjectDataSource ID="odsStats" runat="server" TypeName="Renmenex.StatisticUI.StatsDefSearchList"
    SelectMethod="GetResults" SelectCountMethod="GetRowsCount" EnablePaging="true"
    StartRowIndexParameterName="StartRow" MaximumRowsParameterName="PageSize" SortParameterName="sortByField">
    <SelectParameters>
        <asp:ControlParameter Name="iStatisticName" ControlID="txtStatsName" PropertyName="Text" Type="String" />
        <asp:ControlParameter Name="iStatisticGroup" ControlID="txtStatsGroup" PropertyName="Text" Type="String" />
        <asp:ControlParameter Name="iStatisticCreator" ControlID="txtContact" PropertyName="Text" Type="String" />
        <asp:ControlParameter Name="iStatisticCreateDate" ControlID="txtCreatedDate" PropertyName="Text" Type="String" />
    </SelectParameters>
</asp:ObjectDataSource>
