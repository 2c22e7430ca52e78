<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.StatisticUI.StatSelection" %>
<asp:Literal ID="ltLabelJavascript" runat="server" />
<asp:Literal ID="ltCategoryList" runat="server" />
<h2><asp:Literal ID="lbStatisticsSelection" runat="server" /></h2>
<fieldset><legend><asp:Literal ID="lbSelectionGroup" runat="server" /></legend>
    <asp:Repeater ID="rptMainSelection" runat="server">
        <ItemTemplate><div>
            <label><%# HttpUtility.HtmlEncode(Eval("SelectionName")) %></label>
            <asp:HiddenField ID="statID" runat="server" Value='<%# Eval("fk_STAT_Statistic_id") %>' />
            <asp:HiddenField ID="selID" runat="server" Value='<%# Eval("STAT_Data_Statistic_Selection_id") %>' />
            <asp:HiddenField ID="categoryTopicID" runat="server" Value='<%# Eval("fk_categories_topics_id") %>' />
            <asp:TextBox ID="selValue" runat="server" Text='<%# txtValueOutput(Container.DataItem, "SelectionValue") %>'
                CssClass='<%# txtCssOutput(Container.DataItem) %>' Visible='<%# txtVisible(Container.DataItem) %>' />
            <asp:CheckBox ID="chkCategoryTopic" runat="server" Text='<%# Eval("TopicName") %>'
                Visible='<%# checkboxVisible(Container.DataItem) %>' Checked='<%# checkboxChecked(Container.DataItem) %>' />
        </div></ItemTemplate>
    </asp:Repeater>
    <ul>
    <asp:Repeater ID="rptCategoryList" runat="server">
        <ItemTemplate><li id="chkValues" runat="server" data-selection-id='<%# Eval("STAT_Data_Statistic_Selection_id") %>'>
            <asp:CheckBox ID="chkCategoryTopicDef" runat="server" Value='<%# Eval("categories_id") %>' Text='<%# Eval("categories") %>'
                Checked='<%# defChecked(Container.DataItem) %>' /></li></ItemTemplate>
    </asp:Repeater>
    </ul>
    <asp:Button ID="btnApplyCategory" runat="server" Text="OK" OnClick="btnApplyCategory_Click" />
</fieldset>
<fieldset><legend><asp:Literal ID="lbStatisticsProperties" runat="server" /></legend>
    <asp:HiddenField ID="CurrentStatID" runat="server" />
    <span id="lbTitle" runat="server"></span> <asp:TextBox ID="txtStatTitle" runat="server" /><br />
    <span id="lbNote" runat="server"></span> <asp:TextBox ID="txtStatNote" runat="server" TextMode="MultiLine" /><br />
    <span id="OutputTypeLabel" runat="server"></span> <asp:DropDownList ID="ddlFileType" runat="server" /><br />
    <span id="lbNotification" runat="server"></span> <asp:CheckBox ID="cboSwitch" runat="server" />
    <asp:Literal ID="lbNoticeTo" runat="server" /> <asp:TextBox ID="txtRecipients" runat="server" /><br />
    <asp:Button ID="btnGenerate" runat="server" OnClick="btnGenerate_Click" />
    <asp:Button ID="btnClose" runat="server" OnClick="btnClose_Click" />
    <asp:Button ID="btnReset" runat="server" OnClick="btnReset_Click" />
</fieldset>
<asp:Literal ID="ltOutput" runat="server" />
