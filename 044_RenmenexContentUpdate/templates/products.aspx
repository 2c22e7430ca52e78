<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.CUPage" %>
<%@ Register TagPrefix="prod" Namespace="Renmenex.ProductControls" Assembly="RenmenexProductControls" %>
<%-- The public site's product page template (page "produkte" of the seed's web and its product pages): the product
     pages under the page, the products of the categories its container "productcategory" shows, the data sheets
     (download type 1), and on a product page (one holding a product object, class 71) that product's detail with its
     order information and its variants (each with its duration, participants and prices). --%>
<script runat="server">
    protected override void OnLoad(EventArgs e)
    {
        base.OnLoad(e);
        Renmenex.ContentUpdate.Page page = MyCUPage;
        Overview.CUPage = page;
        Overview.LanguageCode = Category.LanguageCode = Downloads.LanguageCode = Detail.LanguageCode = page.LanguageCode;
        Overview.WebId = Detail.WebId = page.Web.Id;
        foreach (Renmenex.ContentUpdate.Obj o in page.GetChildObjects())
        {
            if (o.ClassId == 4 && o.ObjName == "productcategory") Category.ContainerId = o.Id;
            if (o.ClassId == 71) Detail.ProductId = Convert.ToInt32(o.Properties["Value"].Value);
        }
        Category.Visible = Category.ContainerId != 0;
        Detail.Visible = Detail.ProductId != 0;
    }
    // the name of the variant's value (its DurationKey or ParticipatorKey) among those its variant type offers
    protected static string Choice(object variant, string list, string key)
    {
        foreach (Renmenex.ProductManagement.Core.Models.ProductVariantSpecificationItem s in (System.Collections.IEnumerable)DataBinder.Eval(variant, list))
            if (s.ProductVariant_SpecificationValueId.ToString() == (string)DataBinder.Eval(variant, key)) return s.Specification;
        return "";
    }
</script>
<!DOCTYPE html>
<html>
<head><title>Produkte</title></head>
<body>
<form id="form1" runat="server">
  <prod:CUProductOverview ID="Overview" runat="server">
    <ul class="products"><asp:Repeater ID="BindPages" runat="server">
      <ItemTemplate><li><a href='<%# Eval("Link") %>'><%# Eval("Caption") %></a></li></ItemTemplate>
    </asp:Repeater></ul>
  </prod:CUProductOverview>
  <prod:CUProductCategory ID="Category" runat="server">
    <div id="BindFilterPanel" runat="server"><select id="BindProductType" runat="server" /><select id="BindProductBrand" runat="server" /></div>
    <asp:Repeater ID="BindCategories" runat="server"><ItemTemplate><h2><%# Eval("Name") %></h2></ItemTemplate></asp:Repeater>
    <asp:Repeater ID="BindProducts" runat="server">
      <ItemTemplate><p class="product"><a id="BindDetailPageLink" runat="server"><asp:Literal ID="BindName" runat="server" /></a>
        <asp:Literal ID="BindProductNr" runat="server" /> <asp:Literal ID="BindXSpecificationName" runat="server" />: <asp:Literal ID="BindXSpecification" runat="server" /></p></ItemTemplate>
    </asp:Repeater>
  </prod:CUProductCategory>
  <prod:CUProductDetail ID="Detail" runat="server">
    <h1><asp:Literal ID="BindName" runat="server" /></h1>
    <p><asp:Literal ID="BindProductNr" runat="server" /> <asp:Literal ID="BindShortDescription" runat="server" /></p>
    <div><asp:Literal ID="BindDescription" runat="server" /></div>
    <prod:CUProductSpecifications ID="BindSpecifications" runat="server">
      <ItemTemplate><p class="specification"><%# Eval("Name") %>: <%# Eval("Value") %></p></ItemTemplate>
    </prod:CUProductSpecifications>
    <prod:CUProductDocument ID="BindDocumentsOfProduct" runat="server">
      <ItemTemplate><p class="document"><a href='<%# Eval("FilePath") %>'><%# Eval("Name") %></a></p></ItemTemplate>
    </prod:CUProductDocument>
    <prod:CUProductConfiguration ID="BindConfiguration" runat="server">
      <ItemTemplate><p class="configuration"><%# Eval("Name") %>:
        <asp:Repeater ID="configValue" runat="server"><ItemTemplate> <%# Eval("ConfigurationDetailValue") %></ItemTemplate></asp:Repeater></p></ItemTemplate>
    </prod:CUProductConfiguration>
    <asp:Repeater ID="BindAccessories" runat="server">
      <ItemTemplate><p class="accessory"><a id="BindDetailPageLink" runat="server"><%# Eval("Name") %></a></p></ItemTemplate>
    </asp:Repeater>
    <asp:Repeater ID="BindCertificate" runat="server"><ItemTemplate><p class="certificate"><%# Eval("CertificateName") %></p></ItemTemplate></asp:Repeater>
    <asp:Repeater ID="BindArticle" runat="server"><ItemTemplate><p class="article"><%# Eval("Nr") %> <%# Eval("Name") %></p></ItemTemplate></asp:Repeater>
    <asp:Repeater ID="BindOrderInformation" runat="server"><ItemTemplate><p class="orderinformation"><%# Eval("Name") %>: <%# Eval("Description") %></p></ItemTemplate></asp:Repeater>
    <asp:Repeater ID="BindProductVariants" runat="server">
      <ItemTemplate><p class="variant"><%# Eval("ProductNr") %> <%# Eval("Name") %>, <%# Choice(Container.DataItem, "Durations", "DurationKey") %>,
        <%# Choice(Container.DataItem, "Participators", "ParticipatorKey") %>:<asp:Repeater ID="Prices" runat="server" DataSource='<%# Eval("Prices") %>'>
        <ItemTemplate> <%# Eval("Currency") %> <%# Eval("Price", "{0:0.00}") %> <%# Eval("PricePeriod") %></ItemTemplate></asp:Repeater></p></ItemTemplate>
    </asp:Repeater>
  </prod:CUProductDetail>
  <prod:CUProductDownload ID="Downloads" runat="server" DownloadTypeId="1">
    <asp:Repeater ID="BindDocuments" runat="server">
      <ItemTemplate><p class="download"><a href='<%# Eval("FilePath") %>'><%# Eval("Name") %></a></p></ItemTemplate>
    </asp:Repeater>
  </prod:CUProductDownload>
</form>
</body>
</html>
