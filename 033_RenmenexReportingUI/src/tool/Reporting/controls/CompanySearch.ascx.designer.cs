namespace Renmenex.Reporting.UI.tool.Reporting.controls
{
    public partial class CompanySearch
    {
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl SearchDiv;
        protected global::System.Web.UI.WebControls.LinkButton CloseButton;
        protected global::System.Web.UI.WebControls.LinkButton erweiterteSucheButton;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl title;
        protected global::System.Web.UI.WebControls.Label NoResultMessage;
        protected global::System.Web.UI.WebControls.Label SearchLabel;
        protected global::System.Web.UI.WebControls.TextBox SearchBox;
        protected global::AjaxControlToolkit.TextBoxWatermarkExtender SearchWatermark;
        protected global::System.Web.UI.WebControls.ImageButton SearchImage;
        protected global::System.Web.UI.WebControls.CheckBox KundeBox;
        protected global::System.Web.UI.WebControls.Label KundeLabel;
        protected global::System.Web.UI.WebControls.CheckBox ZusatzBox;
        protected global::System.Web.UI.WebControls.Label ZusatzLabel;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl AdressLI;
        protected global::System.Web.UI.WebControls.CheckBox AdresseBox;
        protected global::System.Web.UI.WebControls.Label AdresseLabel;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl PLZLI;
        protected global::System.Web.UI.WebControls.CheckBox PLZBox;
        protected global::System.Web.UI.WebControls.Label PLZLabel;
        protected global::System.Web.UI.WebControls.CheckBox OrtBox;
        protected global::System.Web.UI.WebControls.Label OrtLabel;
        protected global::System.Web.UI.WebControls.GridView ResultGrid;
    }
}
