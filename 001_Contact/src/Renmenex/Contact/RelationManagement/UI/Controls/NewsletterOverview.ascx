<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.RelationManagement.UI.Controls.NewsletterOverview" %>
<%@ Register TagPrefix="cu" Namespace="Renmenex.ContentUpdate.UI" Assembly="RenmenexContentUpdateUI" %>
<style type="text/css">.NewsletterOverview_InVisibleRow { display: none; }</style>
<script type="text/javascript">
// the icon (tr_ and its group) of a delivery with clicks opens and closes the rows of its sub-entries (MainRow = its group)
function ShowDeliverySubEntry(group, iconId) {
    var rows = document.getElementsByTagName('tr'), hidden = ' NewsletterOverview_InVisibleRow';
    for (var i = 0; i < rows.length; i++) {
        if (rows[i].getAttribute('MainRow') != group) continue;
        if (rows[i].className.indexOf(hidden) >= 0) rows[i].className = rows[i].className.replace(hidden, '');
        else rows[i].className += hidden;
    }
}
// a delivery's preview as the contact received it (the public site's cp.aspx: language, delivery, contact)
function previewNewsletter(url) { window.open(url, 'previewNewsletter'); }
</script>
<asp:DropDownList ID="ddl_type" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddl_type_SelectedIndexChanged" />
<asp:GridView ID="dgdDelivery" runat="server" AutoGenerateColumns="false" AllowPaging="false">
    <Columns>
        <asp:TemplateField><ItemTemplate><span id="spnChildDelivery" runat="server"></span></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkDelivery" runat="server" OnClick="Sort_Click" /></HeaderTemplate><ItemTemplate><span id="spnDelivery" runat="server"></span></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkNewsletter" runat="server" OnClick="Sort_Click" /></HeaderTemplate><ItemTemplate><span id="spnNewsletter" runat="server"></span></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkOutbox" runat="server" OnClick="Sort_Click" /></HeaderTemplate><ItemTemplate><span id="spnOutbox" runat="server"></span></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkTitle" runat="server" OnClick="Sort_Click" /></HeaderTemplate><ItemTemplate><span id="spnTitle" runat="server"></span></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><span id="spnPreview" runat="server"></span></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><span id="spnStatistic" runat="server"></span></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkDate" runat="server" OnClick="Sort_Click" /></HeaderTemplate><ItemTemplate><span id="spnDate" runat="server"></span></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkDateOpen" runat="server" OnClick="Sort_Click" /></HeaderTemplate><ItemTemplate><span id="spnDateOpen" runat="server"></span></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkStatus" runat="server" OnClick="Sort_Click" /></HeaderTemplate><ItemTemplate><span id="spnStatus" runat="server"></span></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkClick" runat="server" OnClick="Sort_Click" /></HeaderTemplate><ItemTemplate><span id="spnClick" runat="server"></span></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkErrormessage" runat="server" OnClick="Sort_Click" /></HeaderTemplate><ItemTemplate><span id="spnErrormessage" runat="server"></span></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate></ItemTemplate></asp:TemplateField>
    </Columns>
</asp:GridView>
<cu:Paginator ID="pageDelivery" runat="server" />
