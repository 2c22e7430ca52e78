namespace Renmenex.Contact.UI.Address
{
    public partial class FormCategories
    {
        protected global::System.Web.UI.HtmlControls.HtmlHead Head1;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
        protected global::Renmenex.Contact.UI.Address.controls.TabBar TabBar1;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl lblFormCategoriesTitle;
        protected global::Renmenex.Contact.UI.Address.controls.FormCategories Categories1;
        protected global::System.Web.UI.WebControls.Button butSave;
    }
}
