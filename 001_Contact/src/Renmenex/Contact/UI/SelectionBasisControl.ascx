<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.SelectionBasisControl" %>
<script type="text/javascript">
// a category's row (catN) checks or unchecks the topics under it, a template's row (outN) its outboxes: the boxes of
// its class
function chkCategory_Click(className, checkBoxId) {
    var checked = document.getElementById(checkBoxId).checked, boxes = document.getElementsByTagName('input');
    for (var i = 0; i < boxes.length; i++) if (boxes[i].className == className) boxes[i].checked = checked;
}
function chkOutbox_Click(className, checkBoxId) { chkCategory_Click(className, checkBoxId); }
</script>
<span id="lblMessage" runat="server"></span>
<fieldset><legend id="FieldSetLegend" runat="server"></legend>
    <input type="text" id="txtDefinitionID" runat="server" style="display:none" />
    <label id="lblActive" runat="server"></label> <input type="checkbox" id="chkStatus" runat="server" />
    <label id="lblDefinitionName" runat="server"></label> <input type="text" id="txtDefinitionName" runat="server" maxlength="50" />
    <asp:CustomValidator ID="custDefinitionName" runat="server" Display="Dynamic" />
    <asp:Panel ID="pnlAddressField" runat="server">
        <h2 id="h2AddressField" runat="server"></h2><span id="lblSelectAllFields" runat="server"></span>
        <table><asp:Repeater ID="repAddressField" runat="server"><ItemTemplate>
            <tr id="trRow" runat="server"><td><input type="checkbox" id="chkField" runat="server" /> <span id="spnLabel" runat="server"></span></td></tr>
        </ItemTemplate></asp:Repeater></table>
    </asp:Panel>
    <asp:Panel ID="pnlCategoryField" runat="server">
        <h2 id="h2CategoryField" runat="server"></h2><span id="lblSelectAllDimensions" runat="server"></span>
        <table><asp:Repeater ID="repCategories" runat="server"><ItemTemplate>
            <tr id="trRow" runat="server"><td id="tdChildrent" runat="server"><input type="checkbox" id="chkId" runat="server" /> <span id="spnLabel" runat="server"></span></td></tr>
        </ItemTemplate></asp:Repeater></table>
    </asp:Panel>
    <asp:Panel ID="pnlNewsletterOutbox" runat="server">
        <h2 id="h2NewsletterOutbox" runat="server"></h2><span id="lblSelectAllOutboxes" runat="server"></span>
        <table><asp:Repeater ID="repOutboxes" runat="server"><ItemTemplate>
            <tr id="trRow" runat="server"><td id="tdOutboxChild" runat="server"><input type="checkbox" id="chkOutboxId" runat="server" /> <span id="spnOutbox" runat="server"></span></td></tr>
        </ItemTemplate></asp:Repeater></table>
    </asp:Panel>
    <asp:Button ID="btnSave" runat="server" /> <asp:Button ID="btnCancel" runat="server" CausesValidation="false" /> <asp:Button ID="btnDelete" runat="server" CausesValidation="false" />
</fieldset>
<asp:Panel ID="pnlQuestion" runat="server">
    <span id="spnDeleteTitleLabel" runat="server"></span> <asp:ImageButton ID="imgClose" runat="server" ImageUrl="~/tool/img/close.gif" CausesValidation="false" />
    <p id="lblDeleteQuestion" runat="server"></p>
    <asp:Button ID="btnYesDelete" runat="server" CausesValidation="false" /> <asp:Button ID="btnNoDelete" runat="server" CausesValidation="false" />
</asp:Panel>
