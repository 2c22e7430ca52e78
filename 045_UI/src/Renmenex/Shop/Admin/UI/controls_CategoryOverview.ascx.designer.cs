namespace Renmenex.Shop.Admin.UI
{
    public partial class controls_CategoryOverview
    {
        protected global::System.Web.UI.WebControls.Literal ScriptLiteral;

        protected global::System.Web.UI.WebControls.Repeater CatR;

        protected global::System.Web.UI.HtmlControls.HtmlInputHidden SelectedValues;
    }
}
