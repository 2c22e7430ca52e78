namespace Renmenex.Reporting.UI.tool.Reporting.controls {
    public partial class SearchProjectForm {
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl WarningLI;
        protected global::System.Web.UI.WebControls.Label NoResultLabel;
        protected global::System.Web.UI.WebControls.Label ProjektLabel;
        protected global::System.Web.UI.WebControls.TextBox ProjektBox;
        protected global::System.Web.UI.WebControls.Label KundeLabel;
        protected global::System.Web.UI.WebControls.TextBox KundeBox;
        protected global::System.Web.UI.WebControls.Label OrtLabel;
        protected global::System.Web.UI.WebControls.TextBox OrtBox;
        protected global::System.Web.UI.WebControls.Label DauerVonLabel;
        protected global::System.Web.UI.WebControls.TextBox DauerVonSearchBox;
        protected global::System.Web.UI.WebControls.ImageButton DauerVonButton;
        protected global::AjaxControlToolkit.CalendarExtender CalendarExtender1;
        protected global::System.Web.UI.WebControls.Label DauerBisLabel;
        protected global::System.Web.UI.WebControls.TextBox DauerBisSearchBox;
        protected global::System.Web.UI.WebControls.ImageButton DauerBisButton;
        protected global::AjaxControlToolkit.CalendarExtender CalendarExtender2;
        protected global::System.Web.UI.WebControls.Label SaldoLabel;
        protected global::System.Web.UI.WebControls.TextBox SaldoBox;
        protected global::System.Web.UI.WebControls.LinkButton SearchButton;
    }
}
