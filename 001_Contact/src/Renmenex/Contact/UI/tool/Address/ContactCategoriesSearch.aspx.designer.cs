namespace Renmenex.Contact.UI.tool.Address
{
    public partial class ContactCategoriesSearch
    {
        protected global::System.Web.UI.HtmlControls.HtmlHead Head2;

        protected global::System.Web.UI.HtmlControls.HtmlForm form1;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;

        protected global::System.Web.UI.WebControls.Literal TabLiteral;

        protected global::Renmenex.Contact.UI.tool.Address.controls.ContactCategoriesSearchControl ContactCategoriesSearchControl1;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl CUContainerInfo;
    }
}
