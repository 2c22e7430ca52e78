<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.controls.FormIPRestriction" %>
<asp:TextBox ID="txbFormID" runat="server" Visible="false" />
<asp:TextBox ID="txbStatus" runat="server" Visible="false" />
<div><span id="lblId" runat="server"></span> <asp:TextBox ID="txtID" runat="server" ReadOnly="true" /></div>
<div><span id="lblIP" runat="server"></span> <asp:TextBox ID="txtIP" runat="server" /></div>
<div><span id="lblIPFrom" runat="server"></span> <asp:TextBox ID="txtIPFrom" runat="server" /></div>
<div><span id="lblIPTo" runat="server"></span> <asp:TextBox ID="txtIPTo" runat="server" /></div>
<div><span id="lblValidFrom" runat="server"></span> <asp:TextBox ID="txtValidFrom" runat="server" /></div>
<div><span id="lblValidTo" runat="server"></span> <asp:TextBox ID="txtValidTo" runat="server" /></div>
<div><span id="lblDisabled" runat="server"></span> <asp:CheckBox ID="chkDisabled" runat="server" /></div>
<div id="lblError" runat="server"></div>
<asp:Button ID="butSave" runat="server" OnClick="Save_Click" />
<asp:Button ID="butDelete" runat="server" OnClick="Delete_Click" Enabled="false" />
<asp:Button ID="butClear" runat="server" OnClick="Clear_Click" />
<asp:DataGrid ID="TableGrid" runat="server" AutoGenerateColumns="false">
    <Columns>
        <asp:BoundColumn DataField="FORM_Base_FormIPRestriction_id" />
        <asp:BoundColumn DataField="fk_FORM_Base_Form_id" />
        <asp:BoundColumn DataField="Ip" />
        <asp:BoundColumn DataField="IPFrom" />
        <asp:BoundColumn DataField="IPTo" />
        <asp:BoundColumn DataField="ValidFrom" />
        <asp:BoundColumn DataField="ValidTo" />
        <asp:BoundColumn DataField="Disabled" />
        <asp:ButtonColumn CommandName="Edit" ButtonType="LinkButton" Text="Bearbeiten" />
    </Columns>
</asp:DataGrid>
<asp:Panel ID="Question" runat="server" Visible="false">
    <h3 id="DeleteTitleLabel" runat="server"></h3>
    <asp:ImageButton ID="DeleteCloseImageButton" runat="server" />
    <p id="lblDeleteQuestion" runat="server"></p>
    <asp:Button ID="butYesDelete" runat="server" OnClick="YesDelete_Click" />
    <asp:Button ID="butNoDelete" runat="server" OnClick="butNoDelete_Click" />
</asp:Panel>
