namespace Renmenex.Contact.UI.Address
{
    public partial class FormCategoriesMandatory
    {
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
        protected global::Renmenex.Contact.UI.Address.controls.TabBar TabBar2;
        protected global::Renmenex.Contact.UI.Address.controls.FormCategoriesMandatory ucCategoriesMandatory;
    }
}
