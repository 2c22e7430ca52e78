namespace Renmenex.Reporting.UI.tool.Reporting.controls
{
    public partial class Tagesuebersicht
    {
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
        protected global::System.Web.UI.WebControls.Literal TitleLiteral;
        protected global::System.Web.UI.WebControls.Label dailyTotalLabel;
        protected global::System.Web.UI.WebControls.Label dailyTotal;
        protected global::System.Web.UI.WebControls.GridView ReportGrid;
    }
}
