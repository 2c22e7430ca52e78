namespace Renmenex.StatisticUI.Tools.STAT
{
    public partial class StatRights
    {
        protected global::System.Web.UI.WebControls.Literal lbStatisticsRights;
        protected global::System.Web.UI.WebControls.Literal ltInfo;
        protected global::System.Web.UI.WebControls.TextBox txtSearchAll;
        protected global::System.Web.UI.WebControls.TextBox txtSearchDefined;
        protected global::System.Web.UI.WebControls.Literal ltUpdateSearch1;
        protected global::System.Web.UI.WebControls.Literal ltUpdateSearch2;
        protected global::System.Web.UI.WebControls.Literal ltAllHeader;
        protected global::System.Web.UI.WebControls.Repeater rptAllRights;
        protected global::System.Web.UI.WebControls.Literal ltDefineHeader;
        protected global::System.Web.UI.WebControls.Literal lbStatisticsProperties;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl lbTitle;
        protected global::System.Web.UI.WebControls.HiddenField CurrentStatID;
        protected global::System.Web.UI.WebControls.TextBox txtStatTitle;
        protected global::System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator1;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl lbNote;
        protected global::System.Web.UI.WebControls.TextBox txtStatNote;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl OutputTypeLabel;
        protected global::System.Web.UI.WebControls.DropDownList ddlFileType;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl lbNotification;
        protected global::System.Web.UI.WebControls.CheckBox cboSwitch;
        protected global::System.Web.UI.WebControls.Literal lbNoticeTo;
        protected global::System.Web.UI.WebControls.TextBox txtRecipients;
        protected global::System.Web.UI.WebControls.Button btnGenerate;
        protected global::System.Web.UI.WebControls.Button btnClose;
        protected global::System.Web.UI.WebControls.Button btnReset;
    }
}
