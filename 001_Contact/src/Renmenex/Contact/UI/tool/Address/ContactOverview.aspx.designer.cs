namespace Renmenex.Contact.UI.tool.Address
{
    public partial class ContactOverview
    {
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl divLanguageContainer;

        protected global::System.Web.UI.WebControls.Literal litLanguageList;

        protected global::System.Web.UI.WebControls.Image imgLogo;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl lblHeaderText;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl lblHeaderDesciption;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl divContactOverview;

        protected global::Renmenex.Contact.UI.Address.controls.ContactOverviewControl ctrlOverview;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl divCategories;

        protected global::Renmenex.Contact.UI.Address.controls.ContactCategories ucContactCategories;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl divNewsletterOverview;

        protected global::Renmenex.Contact.RelationManagement.UI.Controls.NewsletterOverview NewsletterOverview1;
    }
}
