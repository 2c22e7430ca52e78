<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.controls.FormCategoriesMandatory" %>
<h2 id="lblFormulareTitle" runat="server"></h2>
<div><span id="lblID" runat="server"></span> <input type="text" id="txtID" runat="server" readonly="readonly" /></div>
<div><span id="lblCategories" runat="server"></span> <asp:DropDownList ID="drpCategoriesTopics" runat="server" /></div>
<div><span id="lblFromIDs" runat="server"></span> <input type="text" id="txtFromIDs" runat="server" />
    <asp:CustomValidator ID="custFormIDs" runat="server" /></div>
<asp:Button ID="btnSave" runat="server" />
<asp:Button ID="btnDelete" runat="server" CausesValidation="false" />
<asp:Button ID="btnCancel" runat="server" CausesValidation="false" />
<div id="lblMessage" runat="server"></div>
<asp:GridView ID="grdCategoriesMandatory" runat="server" AutoGenerateColumns="false">
    <Columns>
        <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkID" runat="server" OnClick="Sort_Click" CausesValidation="false" /></HeaderTemplate><ItemTemplate><%# Eval("categories_mandatory_formfield_id") %></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkTopic" runat="server" OnClick="Sort_Click" CausesValidation="false" /></HeaderTemplate><ItemTemplate><%# Eval("topics") %></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkFormID" runat="server" OnClick="Sort_Click" CausesValidation="false" /></HeaderTemplate><ItemTemplate><%# Eval("fk_form_id") %></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkFormFieldIDs" runat="server" OnClick="Sort_Click" CausesValidation="false" /></HeaderTemplate><ItemTemplate><%# Eval("formfield_ids") %></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate>
            <asp:ImageButton ID="imgUpdate" runat="server" AlternateText="Bearbeiten" CommandArgument='<%# Eval("categories_mandatory_formfield_id") %>' OnClick="imgUpdate_Click" CausesValidation="false" />
            <asp:ImageButton ID="imgDelete" runat="server" AlternateText="Löschen" CommandArgument='<%# Eval("categories_mandatory_formfield_id") %>' OnClick="imgDelete_Click" CausesValidation="false" /></ItemTemplate></asp:TemplateField>
    </Columns>
</asp:GridView>
<asp:Panel ID="pnlQuestion" runat="server">
    <span id="spnDeleteTitleLabel" runat="server"></span>
    <asp:ImageButton ID="imgClose" runat="server" CausesValidation="false" />
    <p id="lblDeleteQuestion" runat="server"></p>
    <asp:Button ID="btnYesDelete" runat="server" CausesValidation="false" />
    <asp:Button ID="btnNoDelete" runat="server" CausesValidation="false" />
</asp:Panel>
