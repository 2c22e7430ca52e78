namespace Renmenex.Contact.UI.Address
{
    public partial class FormFields
    {
        protected global::System.Web.UI.HtmlControls.HtmlHead Head1;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
        protected global::Renmenex.Contact.UI.Address.controls.TabBar TabBar2;
        protected global::Renmenex.Contact.UI.Address.controls.FieldsList FieldsList2;
    }
}
