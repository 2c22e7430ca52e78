<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.SelectionDefinition" %>
<%@ Register TagPrefix="uc" TagName="TabBar" Src="controls/TabBar.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Selektionen</title></head>
<body>
    <form id="form1" runat="server">
        <h1 id="TitleLabel" runat="server"></h1>
        <uc:TabBar ID="TabBar1" runat="server" />
        <span id="lblMessage" runat="server"></span>
        <fieldset><legend id="FieldSetLegend" runat="server"></legend>
        <asp:GridView ID="grdDefinition" runat="server" AutoGenerateColumns="false">
            <Columns>
                <asp:TemplateField>
                    <ItemTemplate><asp:ImageButton ID="imgUpdate" runat="server" ImageUrl="~/tool/img/edit.gif" CommandArgument='<%# Eval("nl_selection_definition_id") %>' OnClick="imgUpdate_Click" /></ItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField>
                    <HeaderTemplate><asp:LinkButton ID="lnkID" runat="server" OnClick="Sort_Click" /></HeaderTemplate>
                    <ItemTemplate><%# Eval("nl_selection_definition_id") %></ItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField>
                    <HeaderTemplate><asp:LinkButton ID="lnkDefinitionName" runat="server" OnClick="Sort_Click" /></HeaderTemplate>
                    <ItemTemplate><%# Eval("definition_name") %></ItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField>
                    <HeaderTemplate><asp:LinkButton ID="lnkStatus" runat="server" OnClick="Sort_Click" /></HeaderTemplate>
                    <ItemTemplate><span id="spnStatus" runat="server"></span></ItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField>
                    <ItemTemplate><asp:ImageButton ID="imgDelete" runat="server" ImageUrl="~/tool/img/delete.gif" OnClick="imgDelete_Click" /></ItemTemplate>
                </asp:TemplateField>
            </Columns>
        </asp:GridView>
        <asp:Button ID="btnAddNew" runat="server" />
        </fieldset>
        <asp:Panel ID="pnlQuestion" runat="server">
            <span id="spnDeleteTitleLabel" runat="server"></span> <asp:ImageButton ID="imgClose" runat="server" ImageUrl="~/tool/img/close.gif" />
            <p id="lblDeleteQuestion" runat="server"></p>
            <asp:Button ID="btnYesDelete" runat="server" /> <asp:Button ID="btnNoDelete" runat="server" />
        </asp:Panel>
    </form>
</body>
</html>
