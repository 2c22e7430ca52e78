namespace Renmenex.Shop.Admin.UI
{
    public partial class controls_CategoriesAdmin
    {
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl CategoryHeader;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl CatNrLabel;

        protected global::System.Web.UI.WebControls.Literal CatNrLiteral;

        protected global::System.Web.UI.WebControls.Label CatNameLabel;

        protected global::System.Web.UI.WebControls.TextBox CatNameTextBox;

        protected global::System.Web.UI.WebControls.Label StatusLabel;

        protected global::System.Web.UI.WebControls.DropDownList StatusDropDownList;

        protected global::System.Web.UI.WebControls.Label ParentCategoryLabel;

        protected global::System.Web.UI.WebControls.TextBox ParentCategoryTextBox;

        protected global::System.Web.UI.WebControls.TextBox CatIDTextBox;

        protected global::System.Web.UI.WebControls.ImageButton ShowParentCategoriesPopUp;

        protected global::System.Web.UI.WebControls.Label LanguageLabel;

        protected global::System.Web.UI.WebControls.DropDownList LanguageDropDownList;

        protected global::System.Web.UI.WebControls.TextBox CatTextTextBox;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl CategoryOverviewLabel;

        protected global::Renmenex.Shop.Admin.UI.controls_CategoryOverview CategoryOverviewControl;

        protected global::System.Web.UI.WebControls.Button SaveButton;

        protected global::System.Web.UI.WebControls.Button CancelButton;

        protected global::System.Web.UI.WebControls.Button DeleteButton;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl CategoryPopUp;

        protected global::System.Web.UI.WebControls.Literal CategoryPopUpTitle;

        protected global::System.Web.UI.WebControls.ImageButton ParentCategoryClose;

        protected global::Renmenex.Shop.Admin.UI.controls_CategoryOverview ParentCategoryOverviewControl;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl DeletePopUp;

        protected global::System.Web.UI.WebControls.Literal DeleteLiteral;

        protected global::System.Web.UI.WebControls.ImageButton DeleteClose;

        protected global::System.Web.UI.WebControls.Literal DeleteMessage;

        protected global::System.Web.UI.WebControls.Button DeleteOKButton;

        protected global::System.Web.UI.WebControls.Button DeleteCancelButton;
    }
}
