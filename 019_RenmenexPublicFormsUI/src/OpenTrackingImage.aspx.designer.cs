namespace Renmenex.PublicForms.UI
{
    public partial class OpenTrackingImage
    {
        protected global::System.Web.UI.HtmlControls.HtmlHead head;
        protected global::System.Web.UI.HtmlControls.HtmlForm Form1;
    }
}
