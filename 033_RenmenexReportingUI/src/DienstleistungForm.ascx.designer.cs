namespace Renmenex.Reporting.UI
{
    public partial class DienstleistungsForm
    {
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
        protected global::System.Web.UI.WebControls.Label DLLabel;
        protected global::System.Web.UI.WebControls.TextBox DLBox;
        protected global::System.Web.UI.WebControls.Label StatusLabel;
        protected global::System.Web.UI.WebControls.CheckBox StatusCheckbox;
        protected global::System.Web.UI.WebControls.Label DescriptionLabel;
        protected global::System.Web.UI.WebControls.Label ZeichenLabel;
        protected global::System.Web.UI.WebControls.Label ZeichenCounter;
        protected global::System.Web.UI.WebControls.TextBox DescriptionBox;
        protected global::System.Web.UI.WebControls.LinkButton CancelButton;
        protected global::System.Web.UI.WebControls.LinkButton SaveButton;
    }
}
