namespace Renmenex.PublicForms.UI
{
    public partial class NLDisclaimer
    {
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl TextLabel;
    }
}
