namespace Renmenex.Contact.UI.Address
{
    public partial class AddressLabelling
    {
        protected global::System.Web.UI.HtmlControls.HtmlHead Head1;
        protected global::System.Web.UI.HtmlControls.HtmlForm FormCategories;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
        protected global::Renmenex.Contact.UI.Address.controls.LabellingAddress LabellingAddress1;
    }
}
