namespace Renmenex.Contact.UI.tool.Address
{
    public partial class ContactProductCategories
    {
        protected global::System.Web.UI.HtmlControls.HtmlHead Head1;

        protected global::System.Web.UI.HtmlControls.HtmlForm form1;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;

        protected global::Renmenex.Contact.UI.Address.controls.TabBar TabBar1;

        protected global::Activity_infocontrols_AddressInfo AddressInfo1;

        protected global::Renmenex.Contact.UI.tool.Address.controls.ContactProductCategoriesControl ProdCats;
    }
}
