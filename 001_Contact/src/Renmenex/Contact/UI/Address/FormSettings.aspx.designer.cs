namespace Renmenex.Contact.UI.Address
{
    public partial class FormSettings
    {
        protected global::System.Web.UI.HtmlControls.HtmlHead Head1;
        protected global::System.Web.UI.HtmlControls.HtmlForm Formulare;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
        protected global::Renmenex.Contact.UI.Address.controls.TabBar TabBar1;
        protected global::Renmenex.Contact.UI.Address.controls.FormSettings formSettings1;
    }
}
