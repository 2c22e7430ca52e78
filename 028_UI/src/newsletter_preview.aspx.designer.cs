public partial class Newsletter_Preview
{
    protected global::System.Web.UI.HtmlControls.HtmlHead Head1;
    protected global::System.Web.UI.HtmlControls.HtmlForm Form1;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
    protected global::System.Web.UI.HtmlControls.HtmlTableCell Tab1;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitlePartLabel;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl StatisticLabel;
    protected global::System.Web.UI.WebControls.RadioButtonList SelectRadioButtonList;
    protected global::System.Web.UI.WebControls.Button GenerateButton;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl ContainerInfoPanel;
}
