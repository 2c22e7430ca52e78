namespace Renmenex.PublicForms.UI
{
    public partial class NLDischarge
    {
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl TextLabel;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl MessageInfo;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl MessageLabel;
        protected global::System.Web.UI.WebControls.Literal CheckOutList;
        protected global::System.Web.UI.WebControls.MultiView DischargeView;
        protected global::System.Web.UI.WebControls.View StatusView;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl CategoriesInfoLabel;
        protected global::System.Web.UI.WebControls.Button CategoriesButton;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl NewsletterInfoLabel;
        protected global::System.Web.UI.WebControls.Button NewsletterButton;
        protected global::System.Web.UI.WebControls.TextBox ContactIDTextBox;
        protected global::System.Web.UI.WebControls.Panel DischargePanel;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl DischargeTitleLabel;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl DischargeQuestionLabel;
        protected global::System.Web.UI.WebControls.Button DischargeOKButton;
        protected global::System.Web.UI.WebControls.Button DischargeNOKButton;
        protected global::System.Web.UI.WebControls.View CategoriesView;
        protected global::Renmenex.Contact.UI.Controls.ObjCategories ObjCategories1;
        protected global::System.Web.UI.WebControls.Button SaveButton;
        protected global::System.Web.UI.WebControls.Button CancelButton;
    }
}
