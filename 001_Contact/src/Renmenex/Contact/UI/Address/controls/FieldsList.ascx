<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.controls.FieldsList" %>
<asp:TextBox ID="txbFormID" runat="server" Visible="false" />
<asp:Panel ID="pnlPerson" runat="server">
<asp:DataGrid ID="dgdPerson" runat="server" AutoGenerateColumns="false" DataKeyField="formfield_id">
    <Columns>
        <asp:BoundColumn DataField="formfield" />
        <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="ckbField1" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="ckbObligatory1" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn><ItemTemplate><asp:DropDownList ID="drpOverWrite1" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="ckbMandatoryField" runat="server" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
</asp:DataGrid>
</asp:Panel>
<asp:Panel ID="pnlAddress" runat="server">
<asp:DataGrid ID="dgdAddress" runat="server" AutoGenerateColumns="false" DataKeyField="formfield_id">
    <Columns>
        <asp:BoundColumn DataField="formfield" />
        <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="ckbField2" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="ckbObligatory2" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn><ItemTemplate><asp:DropDownList ID="drpOverWrite2" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="ckbMandatoryField" runat="server" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
</asp:DataGrid>
</asp:Panel>
<asp:Panel ID="pnlContact" runat="server">
<asp:DataGrid ID="dgdContact" runat="server" AutoGenerateColumns="false" DataKeyField="formfield_id">
    <Columns>
        <asp:BoundColumn DataField="formfield" />
        <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="ckbField3" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="ckbObligatory3" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn><ItemTemplate><asp:DropDownList ID="drpOverWrite3" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="ckbMandatoryField" runat="server" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
</asp:DataGrid>
</asp:Panel>
<asp:Panel ID="pnlInfo" runat="server">
<asp:DataGrid ID="dgdInfo" runat="server" AutoGenerateColumns="false" DataKeyField="formfield_id">
    <Columns>
        <asp:BoundColumn DataField="formfield" />
        <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="ckbField4" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="ckbObligatory4" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn><ItemTemplate><asp:DropDownList ID="drpOverWrite4" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="ckbMandatoryField" runat="server" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
</asp:DataGrid>
</asp:Panel>
<asp:Panel ID="pnlPanel" runat="server">
<asp:DataGrid ID="dgdPanel" runat="server" AutoGenerateColumns="false" DataKeyField="formfield_id">
    <Columns>
        <asp:BoundColumn DataField="formfield" />
        <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="ckbField5" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="ckbObligatory5" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn><ItemTemplate><asp:DropDownList ID="drpOverWrite5" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn><ItemTemplate></ItemTemplate></asp:TemplateColumn>
    </Columns>
</asp:DataGrid>
</asp:Panel>
<asp:Button ID="butSave" runat="server" OnClick="butSave_Click" />
<asp:Button ID="butClear" runat="server" OnClick="butClear_Click" />
