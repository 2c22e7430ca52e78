<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.RelationManagement.UI.Controls.NewsletterOverview" %>
<%@ Register TagPrefix="cu" Namespace="Renmenex.ContentUpdate.UI" Assembly="RenmenexContentUpdateUI" %>
<asp:DropDownList ID="ddl_type" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddl_type_SelectedIndexChanged" />
<asp:GridView ID="dgdDelivery" runat="server" AutoGenerateColumns="false" AllowPaging="false">
    <Columns>
        <asp:TemplateField><ItemTemplate><span id="spnChildDelivery" runat="server"></span></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><span id="spnDelivery" runat="server"></span></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><span id="spnNewsletter" runat="server"></span></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><span id="spnOutbox" runat="server"></span></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><span id="spnTitle" runat="server"></span></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><span id="spnPreview" runat="server"></span></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><span id="spnStatistic" runat="server"></span></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><span id="spnDate" runat="server"></span></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><span id="spnDateOpen" runat="server"></span></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><span id="spnStatus" runat="server"></span></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><span id="spnClick" runat="server"></span></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><span id="spnErrormessage" runat="server"></span></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate></ItemTemplate></asp:TemplateField>
    </Columns>
</asp:GridView>
<cu:Paginator ID="pageDelivery" runat="server" />
