public partial class Newsletter_Send
{
    protected global::System.Web.UI.HtmlControls.HtmlHead Head1;
    protected global::System.Web.UI.HtmlControls.HtmlForm Form1;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
    protected global::System.Web.UI.HtmlControls.HtmlTableCell Tab4;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitlePartLabel;
    protected global::System.Web.UI.WebControls.Button GenerateButton;
    protected global::System.Web.UI.WebControls.CheckBox FromCheckBox;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl DateFromLb;
    protected global::System.Web.UI.WebControls.TextBox DateFromTxtBox;
    protected global::System.Web.UI.WebControls.RangeValidator DateValidator;
    protected global::System.Web.UI.WebControls.CheckBox ToCheckBox;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl DateToLb;
    protected global::System.Web.UI.WebControls.TextBox DateToTxtBox;
    protected global::System.Web.UI.WebControls.RangeValidator DateToValidator;
    protected global::System.Web.UI.WebControls.CompareValidator CompareDateValidator;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl PathLabel;
    protected global::System.Web.UI.WebControls.DropDownList NLKatDropDownList;
    protected global::System.Web.UI.WebControls.GridView CompareGrid;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl ContainerInfoPanel;
}
